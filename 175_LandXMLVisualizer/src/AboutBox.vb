''' <summary>
''' Help › About: the program's title, version, copyright, company and description from its
''' assembly information. OK (or Escape) closes it.
''' </summary>
Public NotInheritable Class AboutBox
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The four labels stack 24 pixels apart, at y 12, 36, 60 and 84, with the description box
    ''' below them at 110.
    ''' </summary>
    Friend WithEvents LabelProductName As New Label With {.AutoSize = True, .Location = New Point(12, 12)}
    Friend WithEvents LabelVersion As New Label With {.AutoSize = True, .Location = New Point(12, 36)}
    Friend WithEvents LabelCopyright As New Label With {.AutoSize = True, .Location = New Point(12, 60)}
    Friend WithEvents LabelCompanyName As New Label With {.AutoSize = True, .Location = New Point(12, 84)}
    Friend WithEvents TextBoxDescription As New TextBox With {.Multiline = True, .ReadOnly = True, .Location = New Point(12, 110), .Size = New Size(360, 80)}
    ''' <summary>
    ''' At the default button width of 75, the button's right edge is 297 + 75 = 372, leaving a
    ''' 12-pixel margin in the 384-wide client area.
    ''' </summary>
    Friend WithEvents OKButton As New Button With {.Text = "&OK", .Location = New Point(297, 200), .DialogResult = DialogResult.OK}

    Public Sub New()
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.ShowInTaskbar = False
        Me.StartPosition = FormStartPosition.CenterParent
        Me.ClientSize = New Size(384, 235)
        Me.Controls.AddRange(New Control() {LabelProductName, LabelVersion, LabelCopyright, LabelCompanyName, TextBoxDescription, OKButton})
        ' OKButton is both the accept and the cancel button, so Enter and Escape both press it.
        Me.AcceptButton = OKButton
        Me.CancelButton = OKButton
    End Sub

    Private Sub AboutBox_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim ApplicationTitle As String
        ' An empty Title falls back to the assembly name with any extension removed.
        If My.Application.Info.Title <> "" Then
            ApplicationTitle = My.Application.Info.Title
        Else
            ApplicationTitle = System.IO.Path.GetFileNameWithoutExtension(My.Application.Info.AssemblyName)
        End If
        Me.Text = String.Format("About {0}", ApplicationTitle)
        Me.LabelProductName.Text = My.Application.Info.ProductName
        Me.LabelVersion.Text = String.Format("Version {0}", My.Application.Info.Version.ToString)
        Me.LabelCopyright.Text = My.Application.Info.Copyright
        Me.LabelCompanyName.Text = My.Application.Info.CompanyName
        Me.TextBoxDescription.Text = My.Application.Info.Description
    End Sub

    Private Sub OKButton_Click(sender As Object, e As EventArgs) Handles OKButton.Click
        ' DialogResult alone closes the form only when it is shown with ShowDialog, so Close also
        ' covers a form opened with Show.
        Me.Close()
    End Sub

End Class
