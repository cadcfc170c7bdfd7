''' <summary>
''' Fills a feedback dialog at load time with text taken from the running assembly's name and its
''' file version resource. The OK button closes the form. The email link passes the clicked label to
''' EMailLink inside a Try, and any failure is reported in a message box. The download link opens
''' the software page with the system's default handler and marks that link as visited.
''' </summary>
Public Class frmFeedBack


    ''' <summary>
    ''' The Handles MyBase.Load clause ties this handler to the form's Load event, whatever its
    ''' name, so it runs once before the form is first shown.
    ''' </summary>
    Private Sub frmAbout_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Dim strHelpText As String

        Me.Text = "User Feedback for " + System.Reflection.Assembly.GetExecutingAssembly.GetName.Name

        strHelpText = "Version - " + CStr(FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly.Location).FileMajorPart) + "." _
                                   + CStr(FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly.Location).FileMinorPart) + "." _
                                   + CStr(FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly.Location).FileBuildPart) + "." _
                                   + CStr(FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly.Location).FilePrivatePart)

        Me.ToolTip1.SetToolTip(Me.LabelVersion, strHelpText)

        Me.LabelVersion.Text = "Version - " _
                             + CStr(FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly.Location).FileMajorPart) + "." _
                             + CStr(FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly.Location).FileMinorPart) _
                             + " Build - " _
                             + CStr(FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly.Location).FileBuildPart)

        'Files and Reports Name
        Me.LabelName.Text = System.Reflection.Assembly.GetExecutingAssembly.GetName.Name + " Feedback"

        'Description
        Me.LabelDescription1.Text = "Please use the email link below for comments or suggestions. Your feedback is welcome. FileChecker is updated on a regular basis. Changes are often the result of user input."
        Me.LabelDescription2.Text = "Attach a FileChecker.htm report to demonstrate errors or ommisions. All email will be answered promptly. The goal of FileChecker is to provide the best project checking possible."
        Me.LabelDescription3.Text = "Frequently check the BRIRINIX web site for the latest updates and other important information. See the link below for the latest FileChecker software."

        'Copyright, Company Name
        Me.LabelCopyright.Text = System.Diagnostics.FileVersionInfo.GetVersionInfo(System.Reflection. _
           Assembly.GetExecutingAssembly.Location).LegalCopyright + ", " + System.Diagnostics.FileVersionInfo.GetVersionInfo(System.Reflection. _
           Assembly.GetExecutingAssembly.Location).CompanyName + ". " + "All rights reserved."

    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        Me.Close()
    End Sub

    Private Sub LinkLabel1_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabel1.LinkClicked
        Try
            ' Any exception from EMailLink is caught here, and the user sees only a generic
            ' message without the exception's details.
            EMailLink(CType(sender, LinkLabel))
        Catch ex As Exception
            MessageBox.Show("Unable to open link that was clicked.")
        End Try
    End Sub

    Private Sub LinkLabelBRIRINIXDownloadSoftware_LinkClicked(ByVal sender As Object, ByVal e As LinkLabelLinkClickedEventArgs) Handles LinkLabelBRIRINIXDownloadSoftware.LinkClicked
        ' This call has no Try around it, so a launch failure leaves the handler as an exception
        ' instead of showing a message box.
        System.Diagnostics.Process.Start("http://www.roads.example/cadd/downloads/software/")
        ' The link is marked visited only after Process.Start returns without throwing.
        LinkLabelBRIRINIXDownloadSoftware.LinkVisited = True
    End Sub
End Class
