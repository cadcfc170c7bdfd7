Imports System.Drawing
Imports PayItemDatabaseCore

Namespace DataObject
    ''' <summary>
    ''' TEMPORARY stand-in of 059_DrawBlockGroupToolCore's DataObject.Block (059/src/DataObject/Block.vb): the block
    ''' data 093's Place Block Group gathers. Only the members 093 sets; goes once 059 builds (issue 26).
    ''' </summary>
    <Serializable>
    Public Class Block
        Public Property BlockId As String
        Public Property BlockName As String
        Public Property BlockDescription As String
        Public Property BlockLibraryFilePath As String
        Public Property BlockPreviewIcon As Bitmap
        Public Property BlockLayer As String
        Public Property BlockScale As Autodesk.AutoCAD.Geometry.Scale3d
        Public Property BlockXData As Autodesk.AutoCAD.DatabaseServices.ResultBuffer
        Public Property PayItem As Payitem
    End Class

    ''' <summary>
    ''' TEMPORARY stand-in of 059's DataObject.Blocks (059/src/DataObject/Category.vb): a list of blocks. Goes once
    ''' 059 builds (issue 26).
    ''' </summary>
    Public Class Blocks
        Inherits CollectionBase

        Default Public Property Item(ByVal index As Integer) As Block
            Get
                Return CType(List(index), Block)
            End Get
            Set(ByVal value As Block)
                List(index) = value
            End Set
        End Property

        Public Function Add(ByVal value As Block) As Integer
            Return List.Add(value)
        End Function
    End Class
End Namespace
