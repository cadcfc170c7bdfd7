''' <summary>
''' Help › Readme: shows the program's readme (the embedded Readme.htm) in a browser window.
''' </summary>
Public Class formBrowser
    Inherits System.Windows.Forms.Form

    Friend WithEvents WebBrowser1 As New WebBrowser With {.Dock = DockStyle.Fill, .MinimumSize = New Size(20, 20)}

    Public Sub New()
        Me.ClientSize = New Size(782, 464)
        Me.Controls.Add(WebBrowser1)
        Me.Text = "Readme"
    End Sub

    Private Sub formBrowser_Load(sender As Object, e As EventArgs) Handles Me.Load
        WebBrowser1.DocumentStream = GetType(formBrowser).Assembly.GetManifestResourceStream("LandXMLVisualizer.Readme.htm")
    End Sub

End Class
