Namespace EntityManagerCore
''' <summary>
''' Sets the values of one entity's unlocked markup and ad hoc parameters: the dialog moduleSetParms opens for each
''' entity (written here; the project named it and declared it nowhere). A row per unlocked parameter; OK keeps each
''' changed value in the adhoc's Tag and lists the adhoc in ModifiedAdhocs, which the database save copies into Value.
''' </summary>
Public Class formSetAllParms
    Inherits Form

    Private ReadOnly _ea As EntityAttributes
    Friend WithEvents DataGridViewParms As DataGridView
    Friend WithEvents ButtonOK As Button
    Friend WithEvents ButtonCancel As Button

    Public Sub New(ea As EntityAttributes)
        _ea = ea
        Text = "Set parameters: " & Unquote(ea.PayItem)
        Size = New Size(420, 300)
        StartPosition = FormStartPosition.CenterParent
        DataGridViewParms = New DataGridView With {.Dock = DockStyle.Top, .Height = 210, .AllowUserToAddRows = False,
            .AllowUserToDeleteRows = False, .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill}
        DataGridViewParms.Columns.Add("ParmName", "Name")
        DataGridViewParms.Columns.Add("ParmValue", "Value")
        DataGridViewParms.Columns(0).ReadOnly = True
        ButtonOK = New Button With {.Text = "OK", .DialogResult = DialogResult.OK, .Location = New Point(230, 225)}
        ButtonCancel = New Button With {.Text = "Cancel", .DialogResult = DialogResult.Cancel, .Location = New Point(315, 225)}
        Controls.AddRange(New Control() {DataGridViewParms, ButtonOK, ButtonCancel})
        AcceptButton = ButtonOK
        CancelButton = ButtonCancel
        For Each adhoc As EntityAttributes.Adhoc In ea.Adhocs
            Select Case adhoc.Type
                Case EntityAttributes.AttributeTypes.types.Markup, EntityAttributes.AttributeTypes.types.Adhoc
                    If Unquote(adhoc.Locked) = "0" Then
                        Dim row As Integer = DataGridViewParms.Rows.Add(Unquote(adhoc.Name), Unquote(If(adhoc.Tag, adhoc.Value)))
                        DataGridViewParms.Rows(row).Tag = adhoc
                    End If
            End Select
        Next
    End Sub

    Private Sub ButtonOK_Click(sender As Object, e As EventArgs) Handles ButtonOK.Click
        DataGridViewParms.EndEdit()
        For Each row As DataGridViewRow In DataGridViewParms.Rows
            Dim adhoc As EntityAttributes.Adhoc = row.Tag
            Dim value As String = Quote(If(row.Cells(1).Value, "").ToString())
            If value <> If(adhoc.Tag, adhoc.Value) Then
                adhoc.Tag = value
                If Not ModifiedAdhocs.Contains(adhoc) Then ModifiedAdhocs.Add(adhoc)
            End If
        Next
    End Sub
End Class
End Namespace
