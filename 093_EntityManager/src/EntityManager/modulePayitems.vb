' Walks the main form's pay item rows in order, stopping at the first whose text equals
' FDOTAECCategoryTitle, and reads the alternate list item of each row whose Tag is
' EntityAttributes.
Imports EntityManager
Namespace EntityManager
Module modulePayitems
    Private lvis As New List(Of ListViewItem)
    Public Sub AECMergePayItemsOnly()
        For Each lvi As ListViewItem In frmMain.ListViewPayitems.Items
            If lvi.Text = FDOTAECCategoryTitle Then
                Exit For
            End If
            Dim ea As EntityAttributes = TryCast(lvi.Tag, EntityAttributes)
            If ea IsNot Nothing Then
                Dim ea1 As ListViewItem = ea.ListViewItemAlternate
            End If
        Next
    End Sub

End Module
End Namespace
