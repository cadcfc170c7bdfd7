Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports System.Math
''' <summary>
''' Builds lightweight or 2D polylines in memory; none of the results is added to a database.
''' </summary>
Public Class Pline

#Region "Pline conversion"

    ''' <summary>
    ''' This subroutine gets the starting and ending points of the baseCurve, 
    ''' converts them to polyline vertices, and appends them to the basepoly.
    ''' (Makes a polyline out of a curve entity so it can be put into the offset function)
    ''' </summary>
    ''' <param name="baseCurve"></param>
    ''' <returns></returns>
    ''' <remarks>Created 9/10/2012 for slope intercept</remarks>
    Public Shared Function CurveToPolyline(ByVal baseCurve As Curve) As Polyline
        ' Gives a two-vertex polyline; the start vertex carries the curve's bulge and the end
        ' vertex has bulge zero.
        Dim basePoly As New Polyline
        ' The default plane is the XY plane, so Convert2d drops Z.
        Dim plane As New Plane

        Using tr As Transaction = Core.Application.DocumentManager.MdiActiveDocument.Database.TransactionManager.StartTransaction()
            Try
                basePoly.AddVertexAt(basePoly.NumberOfVertices, baseCurve.StartPoint.Convert2d(plane), BulgeFromCurve(baseCurve, False), 0, 0)
                basePoly.AddVertexAt(basePoly.NumberOfVertices, baseCurve.EndPoint.Convert2d(plane), 0, 0, 0)

                tr.Commit()

            Catch ex As Autodesk.Civil.CivilException
                Throw New Exception("Unable to convert object to polyline: " & ex.Message)
            Catch ex As Autodesk.AutoCAD.Runtime.Exception
                Throw New Exception("Unable to convert object to polyline: " & ex.Message)
            Catch ex As Exception
                Throw New Exception("Unable to convert object to polyline: " & ex.Message)
            End Try
        End Using

        Return basePoly
    End Function

    ''' <summary>
    ''' Creates a polyline from all of the selected objects in a selection set by adding each segment as a vertex
    ''' </summary>
    ''' <param name="selection"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function CreatePolylineFromSelectionSet(ByVal selection As SelectionSet) As Polyline
        ' Each object adds its start and end as two vertices in selection order, so a point shared
        ' by adjacent curves becomes two coincident vertices.
        Dim basePoly As New Polyline
        Dim plane As New Plane

        Using tr As Transaction = Core.Application.DocumentManager.MdiActiveDocument.Database.TransactionManager.StartTransaction()
            Try
                For Each selObj As SelectedObject In selection
                    ' An object that is not a Curve throws here and is rethrown with the
                    ' selection-set message.
                    Dim curveEntity As Curve = DirectCast(tr.GetObject(selObj.ObjectId, OpenMode.ForRead), Curve)

                    basePoly.AddVertexAt(basePoly.NumberOfVertices, curveEntity.StartPoint.Convert2d(plane), BulgeFromCurve(curveEntity, False), 0, 0)
                    basePoly.AddVertexAt(basePoly.NumberOfVertices, curveEntity.EndPoint.Convert2d(plane), 0, 0, 0)
                Next

            Catch ex As Autodesk.Civil.CivilException
                Throw New Exception("Unable to create polyline from selection set: " & ex.Message)
            Catch ex As Autodesk.AutoCAD.Runtime.Exception
                Throw New Exception("Unable to create polyline from selection set: " & ex.Message)
            Catch ex As Exception
                Throw New Exception("Unable to create polyline from selection set: " & ex.Message)
            End Try
        End Using

        Return basePoly
    End Function

    ''' <summary>
    ''' Copies the vertices in order with Z set to 0; the result is an open simple polyline with no
    ''' width.
    ''' </summary>
    Public Shared Function CreatePolylineFromPolyline3d(ByVal poly3d As Polyline3d) As Polyline2d
        Dim basePoly As Polyline2d = Nothing
        Dim points2d As New Point3dCollection
        Using tr As Transaction = Core.Application.DocumentManager.MdiActiveDocument.Database.TransactionManager.StartTransaction()
            For i As Integer = CInt(poly3d.StartParam) To If(poly3d.Closed, CInt(poly3d.EndParam) - 1, CInt(poly3d.EndParam))
                Dim vert3d As Point3d = poly3d.GetPointAtParameter(i)
                points2d.Add(New Point3d(vert3d.X, vert3d.Y, 0))
            Next
            basePoly = New Polyline2d(Poly2dType.SimplePoly, points2d, 0, False, 0, 0, Nothing)
            tr.Commit()
        End Using

        Return basePoly
    End Function

    ''' <summary>
    ''' This subroutine handles the creation of the bulge factor for the position of the polyline and an arc. 
    ''' The bulge factor is the tangent of 1/4 times the included angle of the arc. 
    ''' A negative bulge factor indicates clockwise direction.
    ''' </summary>
    ''' <param name="baseCurve"></param>
    ''' <param name="clockwise"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function BulgeFromCurve(ByVal baseCurve As Curve, ByVal clockwise As Boolean) As Double
        ' A non-arc curve returns 0, which gives a straight segment.
        Dim bulge As Double = 0.0
        Dim arcCurve As Arc = TryCast(baseCurve, Arc)
        If Not arcCurve Is Nothing Then
            Dim arcAngle0 As Double = 0.0
            If arcCurve.StartAngle > arcCurve.EndAngle Then
                ' 8*Atan(1) is 2π. When StartAngle > EndAngle the arc crosses angle 0, so the
                ' start is shifted down one turn to keep the sweep positive.
                arcAngle0 = arcCurve.StartAngle - (8 * Math.Atan(1))
            Else
                arcAngle0 = arcCurve.StartAngle
            End If

            ' Bulge is the tangent of a quarter of the sweep; for example, start 350° and end 10°
            ' sweep 20° and give tan(5°) ≈ 0.0875, and a half circle gives 1.
            bulge = Tan((arcCurve.EndAngle - arcAngle0) / 4)
            If clockwise = True Then 'Invert the bulge sign for clockwise rotation.
                bulge = -bulge
            End If
        End If
        Return bulge
    End Function

#End Region

End Class
