' Scans the visible pay item list view rows in order, stopping at the row whose text equals
' FDOTAECCategoryTitle, and picks out rows tagged with EntityAttributes.
Imports System.Collections
Imports System.Collections.Generic
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Runtime
Imports System.Windows.Forms

Namespace EntityManagerCore
Module modulePayitems

    Private lvis As New System.Collections.Generic.List(Of System.Windows.Forms.ListViewItem)

    Public Sub AECMergePayItemsOnly()
        Dim ea As EntityAttributes
        For Each aLVI As System.Windows.Forms.ListViewItem In frmMain.ListViewPayitems.Items
            ' Rows below the title row are never examined.
            If aLVI.Text = FDOTAECCategoryTitle Then Exit For
            ' TryCast yields Nothing for other tags, so those rows are skipped rather than
            ' throwing.
            ea = TryCast(aLVI.Tag, EntityAttributes)
            If ea IsNot Nothing Then
                If ea.ListViewItemAlternate Is Nothing Then
                End If
            End If
        Next
    End Sub

End Module
End Namespace
