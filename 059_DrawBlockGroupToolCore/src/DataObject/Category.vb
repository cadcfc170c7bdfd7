' Typed collections of AutoCAD blocks and of categories, plus a category that ties a name to
' nested categories and a block collection. GetAllBlocks looks up a folder through an environment
' variable and passes each .dwg file in it to GetBlocks. GetBlocks opens each drawing as a side
' database, without an open document, and appends the named blocks it finds to this same
' collection. Because every file adds to one shared list, a block name already loaded from an
' earlier file is not added again.
Imports System.IO
Imports System.Linq
Imports DrawBlockToolUserControlsCore.ViewModels

Namespace DataObject
    Public Class Blocks
        Inherits CollectionBase

        ''' <summary>
        ''' Reads and writes go through CollectionBase's list, so an index outside 0 to Count-1
        ''' throws, and the getter casts the stored item to Block.
        ''' </summary>
        Default Public Property Item(ByVal index As Integer) As Block
            Get
                Return CType(List(index), Block)
            End Get
            Set(ByVal value As Block)
                List(index) = value
            End Set
        End Property

        ''' <summary>
        ''' Returns the zero-based position at which the block was appended.
        ''' </summary>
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
        ''' Returns the first block whose name matches exactly, including case and spaces, or
        ''' Nothing if none does. This is stricter than the trimmed, lower-case check GetBlocks uses
        ''' to skip duplicates.
        ''' </summary>
        Public Function GetBlockByBlockName(ByVal value As String) As Block
            For Each item As Object In List
                If (CType(item, Block).BlockName = value) Then
                    Return CType(item, Block)
                End If
            Next

            Return Nothing
        End Function

        Public Function GetAllBlocks() As Blocks
            ' Blocks are read from the Data\Blocks subfolder of the path held in this environment
            ' variable.
            Dim blocksPath As String = IO.Path.Combine(Environment.GetEnvironmentVariable("PELTELIN2019.C3D.Local"), "Data\Blocks")
            Try
                Dim directoryInfo As New DirectoryInfo(blocksPath)
                For Each filePath As FileInfo In directoryInfo.GetFiles("*.dwg")
                    GetBlocks(filePath.FullName)
                Next

                ' List is this collection itself, so the cast returns the instance now filled from
                ' every file.
                Return CType(List, Blocks)
            Catch ex As Exception
                ' Any failure returns Nothing, such as an unset variable, a missing folder or an
                ' unreadable drawing. Blocks added from files read before the failure stay in the
                ' collection.
                Return Nothing
            End Try
        End Function

        Public Function GetBlocks(ByVal filePath As String) As Blocks
            Try
                ' The database is built without a default drawing and without a document, so a
                ' file can be read without opening it in the editor.
                Using objDb As Autodesk.AutoCAD.DatabaseServices.Database = New Autodesk.AutoCAD.DatabaseServices.Database(False, True)
                Dim objTm As Autodesk.AutoCAD.DatabaseServices.TransactionManager = Nothing

                '2. Read DWG and Block Table (if drawing not open in AutoCAD)
                objDb.ReadDwgFile(filePath, FileShare.Read, True, "")
                objTm = objDb.TransactionManager

                Using objTr As Autodesk.AutoCAD.DatabaseServices.Transaction = objTm.StartTransaction
                    Dim objBt As Autodesk.AutoCAD.DatabaseServices.BlockTable
                    objBt = CType(objTm.GetObject(objDb.BlockTableId, Autodesk.AutoCAD.DatabaseServices.OpenMode.ForRead, False), Autodesk.AutoCAD.DatabaseServices.BlockTable)

                    For Each objId As Autodesk.AutoCAD.DatabaseServices.ObjectId In objBt
                        Using objBtr As Autodesk.AutoCAD.DatabaseServices.BlockTableRecord = CType(objTm.
                                                                GetObject(objId, Autodesk.AutoCAD.DatabaseServices.OpenMode.ForRead, False),
                                                                            Autodesk.AutoCAD.DatabaseServices.BlockTableRecord)
                            ' This reference at the origin is built only to measure the block's
                            ' extents. It is never added to the database and is disposed after
                            ' each record.
                            Using br As New Autodesk.AutoCAD.DatabaseServices.BlockReference(New Autodesk.AutoCAD.Geometry.Point3d(0, 0, 0), objBtr.Id)
                                ' Anonymous blocks and layout blocks such as model and paper space
                                ' are skipped, so only named user blocks are listed.
                                If Not (objBtr.IsAnonymous = True) And Not (objBtr.IsLayout = True) Then
                                    Dim blockKey As String = objBtr.Name.Trim.ToLower
                                    ' Names are compared trimmed and in lower case, so "Valve "
                                    ' and "valve" count as the same block, and the first one
                                    ' loaded wins.
                                    If Not List.Cast(Of Block)().Any(Function(existing) existing IsNot Nothing AndAlso existing.BlockName IsNot Nothing AndAlso existing.BlockName.Trim.ToLower = blockKey) Then
                                        Dim block As Block = New Block(objBtr.Name, filePath, objBtr.PreviewIcon)

                                        ' Bounds has no value for a block with no measurable
                                        ' geometry, and then BlockExtents is left unset.
                                        If br.Bounds.HasValue Then
                                            block.BlockExtents = br.Bounds.Value
                                        End If

                                        Me.Add(block)
                                    End If
                                End If
                            End Using
                        End Using
                    Next
                End Using
                End Using

                Return CType(List, Blocks)
            Catch ex As Exception
                ' The original exception is replaced by a generic message, and blocks added before
                ' the error stay in the collection.
                Throw New Exception("Error retrieving blocks.")
            End Try
        End Function
    End Class

    Public Class Categories
        Inherits CollectionBase

        Default Public Property Item(ByVal index As Integer) As Category
            Get
                Return CType(List(index), Category)
            End Get
            Set(ByVal value As Category)
                List(index) = value
            End Set
        End Property

        Public Sub New()
        End Sub

        ''' <summary>
        ''' Only this overload calls PopulateCategories. The argument itself is ignored.
        ''' </summary>
        Public Sub New(ByVal obj As Object)
            PopulateCategories()
        End Sub

        Public Function Add(ByVal value As Category) As Integer
            Return (List.Add(value))
        End Function

        Public Sub Remove(ByVal value As Category)
            List.Remove(value)
        End Sub

        Public Sub Insert(ByVal index As Integer, ByVal value As Category)
            List.Insert(index, value)
        End Sub

        Public Function Contains(ByVal value As Category) As Boolean
            Return (List.Contains(value))
        End Function

        Public Function IndexOf(ByVal value As Category) As Integer
            Return (List.IndexOf(value))
        End Function

        Private Sub PopulateCategories()

        End Sub

    End Class

    Public Class Category
        Private _categoryName As String
        ''' <summary>
        ''' Holds nested categories, so categories can form a tree of any depth.
        ''' </summary>
        Private _subCategory As Categories
        Private _blocks As Blocks

        Sub New()
        End Sub

        Public Property CategoryName() As String
            Get
                Return _categoryName
            End Get
            Set(ByVal value As String)
                _categoryName = value
            End Set
        End Property

        Public Property SubCategory() As Categories
            Get
                Return _subCategory
            End Get
            Set(ByVal value As Categories)
                _subCategory = value
            End Set
        End Property

        Public Property Blocks() As Blocks
            Get
                Return _blocks
            End Get
            Set(ByVal value As Blocks)
                _blocks = value
            End Set
        End Property

    End Class

End Namespace
