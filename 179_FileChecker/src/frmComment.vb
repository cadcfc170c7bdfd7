''' <summary>
''' Edits the comment of one list row. The comment is the row's Tag (frmMain's UpdateSortedList
''' stores it by the row's key); a row with a comment gets the comment back colour.
''' </summary>
Public Class frmComment
    Inherits System.Windows.Forms.Form

    Friend WithEvents TextBoxComment As System.Windows.Forms.TextBox
    Friend WithEvents ButtonOK As System.Windows.Forms.Button
    Friend WithEvents ButtonCancel As System.Windows.Forms.Button

    Public Sub New()
        MyBase.New()
        ' The controls are built in code, and the buttons' DialogResult values end the dialog, so
        ' neither button needs a Click handler.
        Me.TextBoxComment = New System.Windows.Forms.TextBox
        Me.ButtonOK = New System.Windows.Forms.Button
        Me.ButtonCancel = New System.Windows.Forms.Button
        Me.TextBoxComment.Name = "TextBoxComment"
        Me.ButtonOK.Name = "ButtonOK"
        Me.ButtonCancel.Name = "ButtonCancel"
        Me.TextBoxComment.Multiline = True
        Me.TextBoxComment.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.TextBoxComment.SetBounds(12, 12, 396, 120)
        Me.ButtonOK.SetBounds(252, 140, 75, 23)
        Me.ButtonOK.Text = "OK"
        ' OK is the only result that writes the edited comment back to the row.
        Me.ButtonOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.ButtonCancel.SetBounds(333, 140, 75, 23)
        Me.ButtonCancel.Text = "Cancel"
        Me.ButtonCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        ' Esc acts as Cancel and leaves the row untouched.
        Me.CancelButton = Me.ButtonCancel
        Me.ClientSize = New System.Drawing.Size(420, 175)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.TextBoxComment, Me.ButtonOK, Me.ButtonCancel})
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Name = "frmComment"
        Me.Text = "Comment"
    End Sub

    ''' <summary>
    ''' Overloads ShowDialog so that it takes the row being edited: the row's Tag fills the box, and
    ''' on OK the trimmed text goes back into Tag.
    ''' </summary>
    Public Overloads Function ShowDialog(ByVal Item As System.Windows.Forms.ListViewItem) As System.Windows.Forms.DialogResult
        Me.Text = "Comment - " & Item.Text
        ' A row with no comment starts with an empty box.
        If Item.Tag Is Nothing Then
            Me.TextBoxComment.Text = ""
        Else
            Me.TextBoxComment.Text = Item.Tag.ToString
        End If
        Dim result As System.Windows.Forms.DialogResult = MyBase.ShowDialog()
        If result = System.Windows.Forms.DialogResult.OK Then
            ' Blank or white-space-only text clears the comment, so no empty comment is kept. Tag
            ' is set to Nothing and the row takes the list's back colour again.
            If Me.TextBoxComment.Text.Trim = "" Then
                Item.Tag = Nothing
                Item.BackColor = Item.ListView.BackColor
            Else
                Item.Tag = Me.TextBoxComment.Text.Trim
                ' A commented row gets the comment back colour that marks it in the list.
                Item.BackColor = System.Drawing.Color.FromArgb(0, 230, 255, 255)
            End If
        End If
        ' After Cancel, Tag and BackColor are not changed, so the caller can use the result to
        ' tell whether the row was edited.
        Return result
    End Function

End Class
