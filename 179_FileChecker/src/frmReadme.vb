''' <summary>
''' The ReadMe notes (Help menu): what each page of the program checks.
''' </summary>
Public Class frmReadme
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' One read-only text box holds the whole ReadMe; the form has no other controls.
    ''' </summary>
    Friend WithEvents TextBoxReadme As System.Windows.Forms.TextBox

    Public Sub New()
        MyBase.New()
        Me.TextBoxReadme = New System.Windows.Forms.TextBox
        Me.TextBoxReadme.Name = "TextBoxReadme"
        ' Multiline is needed for the vbCrLf line breaks to show, and the vertical scroll bar lets
        ' text longer than the window be read.
        Me.TextBoxReadme.Multiline = True
        Me.TextBoxReadme.ReadOnly = True
        Me.TextBoxReadme.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        ' Dock Fill keeps the text box the size of the client area. The form keeps its default
        ' sizable border, so resizing the window rewraps the text.
        Me.TextBoxReadme.Dock = System.Windows.Forms.DockStyle.Fill
        ' The lines are joined with vbCrLf because a Windows text box breaks lines on CR LF. The
        ' empty strings become blank lines that set off the list of pages from the text around it.
        Me.TextBoxReadme.Text = String.Join(vbCrLf, New String() {
            "FileChecker checks a project folder.",
            "",
            "Directory Structure: the project's folders against the standard folder template (missing, non-standard and invalid folder names).",
            "Project Files: required files, sheet index files, invalid file names and sizes, duplicate file names and data, miscellaneous files.",
            "MicroStation Files: design file names against the compliance rules, QC reports and critical files.",
            "Sheet Info: sheets of the project index.",
            "Pedds Files: manifest, signature, disk and index files, and files not signed or sealed.",
            "File Search: files by name, type and text (plain text or regular expressions).",
            "Reports: an HTML report of the checked pages.",
            "",
            "Comments: double-click a row to comment on it; comments are saved with the project (FileChecker.cmt)."})
        Me.ClientSize = New System.Drawing.Size(520, 300)
        Me.Controls.Add(Me.TextBoxReadme)
        ' CenterParent places the window over its owner when it is shown with one.
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Name = "frmReadme"
        Me.Text = "ReadMe Notes"
    End Sub

End Class
