Public Class frmAbout

    Private Sub frmAbout_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The title and name label come from the assembly name at run time and replace the
        ' designer text.
        Me.Text = "About " & System.Reflection.Assembly.GetExecutingAssembly().GetName().Name
        ToolTip1.SetToolTip(LabelVersion, "Version - " & FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly().Location).FileMajorPart & "." & FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly().Location).FileMinorPart & "." & FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly().Location).FileBuildPart & "." & FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly().Location).FilePrivatePart)
        ' The visible label drops the private part, so the same version reads "Version - 1.2 Build
        ' - 3".
        LabelVersion.Text = "Version - " & FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly().Location).FileMajorPart & "." & FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly().Location).FileMinorPart & " Build - " & FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly().Location).FileBuildPart
        LabelName.Text = System.Reflection.Assembly.GetExecutingAssembly().GetName().Name
        ' The three description labels get fixed text here, which replaces the designer text on
        ' every load.
        LabelDescription1.Text = "This application flags suspected inconsistencies in an Electronic Delivery project, but does not replace a thorough technical review by a qualified professional or eliminate the responsibility of the user. This application does uncover many common Electronic Delivery problems."
        LabelDescription2.Text = "Navigate to the root of the project to be reviewed using the File->Open command from the main toolbar. Click each tab category as appropriate, and then click the Report tab to create an Html report. "
        LabelDescription3.Text = "A Report with few or no status errors is a good sign, but does not guarantee an error free project. The PELTELIN distributes this application ""as is"" and use of this software implies the user accepts: the PELTELIN will not be held accountable for any results inconsistent with all rules and all policies set forth in project contracts."
        LabelCopyright.Text = FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly().Location).LegalCopyright & ", " & FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly().Location).CompanyName & ". All rights reserved."
    End Sub

    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOK.Click
        ' The control box is hidden, so this button, also bound to Enter, closes the dialog.
        Me.Close()
    End Sub
    Private Sub LinkLabel1_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabel1.LinkClicked
        Try
            ' Any exception is caught here and reported with a generic message.
            Call EMailLink(CType(sender, LinkLabel))
        Catch ex As Exception
            MessageBox.Show("Unable to open link that was clicked.")
        End Try
    End Sub
    
End Class
