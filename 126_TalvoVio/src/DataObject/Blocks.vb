' Keeps a typed list of Block items on CollectionBase and fills it from the named block
' definitions of a library drawing. GetBlocks reads the file into a side database, skips anonymous
' and layout records and names already in the list, and records each remaining block's preview
' icon and extents.
Imports System.Drawing.Imaging
Imports System.IO
Imports Autodesk.AutoCAD.ApplicationServices.Core
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.GraphicsInterface

Namespace DataObject
    Public Class Blocks
        Inherits CollectionBase
        Public Sub New()

        End Sub
        Public Default Property Item(ByVal index As Integer) As Block
            Get
                Return List(index)
            End Get
            Set(ByVal value As Block)
                List(index) = value
            End Set
        End Property
        Public Function Add(ByVal value As Block) As Integer
            Return (List.Add(value))
        End Function
        Public Sub Remove(ByVal value As Block)
            List.Remove(value)
        End Sub
        Public Sub Insert(ByVal index As Integer, ByVal value As Block)
            List.Insert(index, value)
        End Sub
        Public Function Contains(ByVal value As Block) As Boolean
            Return (List.Contains(value))
        End Function
        Public Function IndexOf(ByVal value As Block) As Integer
            Return (List.IndexOf(value))
        End Function
        ''' <summary>
        ''' Adds to this same collection and returns it, so repeated calls for several files
        ''' accumulate. A name already present from any file is not added again; names are compared
        ''' trimmed and ignoring case. Any failure is replaced by a generic exception that does not
        ''' carry the original.
        ''' </summary>
        Public Function GetBlocks(ByVal filePath As String) As Blocks
            Dim returnBlocks As Blocks
            Dim libDb As New Database(False, True)
            Dim dbTrMgr As TransactionManager = Nothing
            Dim blkTable As BlockTable

            Try
                libDb.ReadDwgFile(filePath, FileShare.Read, True, "")
                dbTrMgr = libDb.TransactionManager
                Using tr As Transaction = dbTrMgr.StartTransaction
                    blkTable = dbTrMgr.GetObject(libDb.BlockTableId, OpenMode.ForRead, False)

                    For Each objId As ObjectId In blkTable
                        Using blkrd As BlockTableRecord = dbTrMgr.GetObject(objId, OpenMode.ForRead, False)
                            ' A temporary reference at the origin with unit scale and no rotation
                            ' gives Bounds equal to the definition's extents around its base
                            ' point. When Bounds has no value, BlockExtents stays at its default.
                            Using bref As New BlockReference(New Point3d(0, 0, 0), blkrd.Id)
                                If Not blkrd.IsAnonymous And Not blkrd.IsLayout Then
                                    If Not Me.List.Cast(Of Block)().Any(Function(b) b.BlockName.Trim.ToLower = blkrd.Name.Trim.ToLower) Then
                                        Dim newBlock As New Block(blkrd.Name, filePath, blkrd.PreviewIcon)
                                        If bref.Bounds.HasValue Then
                                            newBlock.BlockExtents = bref.Bounds.Value
                                        End If
                                        Me.Add(newBlock)
                                    End If
                                End If
                            End Using
                        End Using
                    Next
                End Using
                Return Me
            Catch ex As System.Exception
                Throw New System.Exception("Error retrieving blocks.")
            Finally
                ' Disposed in Finally so the side database is released both on success and on
                ' failure.
                libDb.Dispose()
            End Try

        End Function
    End Class
End Namespace
