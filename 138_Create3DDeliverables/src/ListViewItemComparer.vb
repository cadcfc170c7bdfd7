' Orders ListView items by the text of one subitem column, following the Sorting setting of the
' list it was given; if the string comparison throws, the two items count as equal.
#Region "ListViewItemComparer"

Public Class ListViewItemComparer
    Implements IComparer
    Private col As Integer = 0
    Private lv As ListView


    Public Sub New(ByVal column As Integer _
        , ByVal listview As ListView)

        col = column
        lv = listview
    End Sub


    Public Function Compare(ByVal x As Object _
        , ByVal y As Object) As Integer _
        Implements IComparer.Compare

        Dim Result As Integer
        Dim a As String = CType(x, ListViewItem).SubItems(col).Text
        Dim b As String = CType(y, ListViewItem).SubItems(col).Text
        Try
            ' Reversing the sign of the ordinal result gives descending order without a second
            ' comparison routine.
            If (lv.Sorting = SortOrder.Ascending) Then
                Result = String.Compare(a, b)
            Else
                Result = String.Compare(a, b) * -1
            End If
        Catch exp As Exception
            Return 0
        End Try
        Return Result
    End Function
End Class

#End Region
