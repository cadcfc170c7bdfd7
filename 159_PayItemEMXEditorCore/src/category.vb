''' <summary>
''' Tag of a category tree node: the database category and the pay items listed under it. The
''' list is edited by Edit/Add and Remove and copied back into the category's PayItems on update.
''' Serializable, as the tree nodes that carry it go into the database's SHA-1 snapshot.
''' </summary>
<Serializable()>
Public Class category

    Public Sub New(ByVal PayItemCategory As PayitemCategory, ByVal PayItemList As List(Of PayitemCategory.PayItem))
        Me.PayItemCategory = PayItemCategory
        Me.PayItemList = PayItemList
    End Sub

    Public Property PayItemCategory As PayitemCategory

    Public Property PayItemList As List(Of PayitemCategory.PayItem)

End Class
