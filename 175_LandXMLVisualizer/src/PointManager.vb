' Keeps three separate lookups of DrawPoint objects, named cg, gr and pn, so points can be fetched
' by key later. The cg and gr groups also keep a Z value in a parallel table under the same key,
' so a point and its Z are added together and fetched with the same key. When an add fails, the
' error is written through WriteLog and swallowed rather than raised.
Imports System.Collections
Public Class PointManager
#Region "Private Variables"
    Private cgPoints As New Hashtable
    Private cgPointsZ As New Hashtable
    Private grPoints As New Hashtable
    Private grPointsZ As New Hashtable
    Private pnPoints As New Hashtable
#End Region
#Region "Public Functions"
    ''' <summary>
    ''' The first point added under a PointName wins; later adds with the same name are ignored, and
    ''' so is their Z.
    ''' </summary>
    Public Sub AddCgPoint(ByVal drawPoint As DrawPoint, ByVal Z As Double)
        Try
            If Not cgPoints.Contains(drawPoint.PointName) Then
                cgPoints.Add(drawPoint.PointName, drawPoint)
                cgPointsZ.Add(drawPoint.PointName, Z)
            End If
        Catch ex As Exception
            WriteLog("Exception in: " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " Reason: " & ex.Message, True)
        End Try
    End Sub
    Public Sub AddGrPoint(ByVal drawPoint As DrawPoint, ByVal Z As Double)
        Try
            ' The key joins ParentName and PointName with a dot, so parent "A" and point "7" give
            ' "A.7". Equal point names under different parents stay separate, and GetGrPoint and
            ' GetGrPointZ must be given this combined key.
            If Not grPoints.Contains(drawPoint.ParentName & "." & drawPoint.PointName) Then
                grPoints.Add(drawPoint.ParentName & "." & drawPoint.PointName, drawPoint)
                grPointsZ.Add(drawPoint.ParentName & "." & drawPoint.PointName, Z)
            End If
        Catch ex As Exception
            WriteLog("Exception in: " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " Reason: " & ex.Message, True)
        End Try
    End Sub
    Public Sub AddPnPoint(ByVal drawPoint As DrawPoint)
        Try
            If Not pnPoints.Contains(drawPoint.PointName) Then
                pnPoints.Add(drawPoint.PointName, drawPoint)
            End If
        Catch ex As Exception
            WriteLog("Exception in: " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " Reason: " & ex.Message, True)
        End Try
    End Sub
    ''' <summary>
    ''' Puts fresh tables in place, so every lookup misses until points are added again.
    ''' </summary>
    Public Sub ClearAll()
        cgPoints = New Hashtable()
        cgPointsZ = New Hashtable()
        grPoints = New Hashtable()
        grPointsZ = New Hashtable()
        pnPoints = New Hashtable()
    End Sub
    ''' <summary>
    ''' A name that was never added makes the Hashtable indexer return Nothing, and CType passes
    ''' that through as Nothing.
    ''' </summary>
    Public Function GetCgPoint(ByVal sName As String) As DrawPoint
        Return CType(cgPoints(sName), DrawPoint)
    End Function
    Public Function GetGrPoint(ByVal sName As String) As DrawPoint
        Return CType(grPoints(sName), DrawPoint)
    End Function
    Public Function GetCgPointZ(ByVal sName As String) As Double
        Return DirectCast(cgPointsZ(sName), Double)
    End Function
    Public Function GetGrPointZ(ByVal sName As String) As Double
        Return DirectCast(grPointsZ(sName), Double)
    End Function
    Public Function GetPnPoint(ByVal sName As String) As DrawPoint
        Return CType(pnPoints(sName), DrawPoint)
    End Function
#End Region
End Class
