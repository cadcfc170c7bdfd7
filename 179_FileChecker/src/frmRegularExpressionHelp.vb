''' <summary>
''' Help on the regular expressions the File Search page accepts (shown beside the search, not
''' modal).
''' </summary>
Public Class frmRegularExpressionHelp
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' A read-only text box carries the help; the form is only a window around it.
    ''' </summary>
    Friend WithEvents TextBoxHelp As System.Windows.Forms.TextBox

    Public Sub New()
        MyBase.New()
        Me.TextBoxHelp = New System.Windows.Forms.TextBox
        Me.TextBoxHelp.Name = "TextBoxHelp"
        Me.TextBoxHelp.Multiline = True
        Me.TextBoxHelp.ReadOnly = True
        Me.TextBoxHelp.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.TextBoxHelp.Dock = System.Windows.Forms.DockStyle.Fill
        ' Each entry becomes one line through vbCrLf. The empty entries leave blank lines between
        ' an operator and the next, keeping each example with its rule.
        Me.TextBoxHelp.Text = String.Join(vbCrLf, New String() {
            "Plain text matches anywhere in the file name.",
            "Example: UM matches all file names containing UM.",
            "",
            "^  Matches the beginning of the file name.",
            "Example: ^RD matches all file names beginning with RD.",
            "",
            "$  Matches the end of file name.",
            "Example: 02$ matches all file names ending with 02.",
            "",
            ".  Matches any one character; .* matches any run of characters.",
            "[abc]  Matches one of the characters listed; [0-9] one digit.",
            "|  Matches either side: ^RD|^DR."})
        ' At 420 by 260 the help is small enough to sit beside the search page while it is used.
        Me.ClientSize = New System.Drawing.Size(420, 260)
        Me.Controls.Add(Me.TextBoxHelp)
        ' CenterParent takes effect only when the form is shown with an owner.
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Name = "frmRegularExpressionHelp"
        Me.Text = "Regular Expression Help"
    End Sub

End Class
