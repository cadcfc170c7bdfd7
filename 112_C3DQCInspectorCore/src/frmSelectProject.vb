' Lets the user browse for a project folder and exposes the choice through selectedFolder.
' Browsing starts at the folder named by the PELTELIN_WORKSETS environment variable when that
' folder exists, and only validated picks are stored and shown in TextBox1. Closing with btnOK
' keeps the stored value, and btnCancel clears it.
Imports System.IO
Imports System.Windows.Forms

Public Class frmSelectProject

    Public selectedFolder As String = String.Empty
    Public isFolderSelected As Boolean
    Private Sub btnProjectBrowse_Click(sender As Object, e As EventArgs) Handles btnProjectBrowse.Click
        Dim folderDlg As New FolderBrowserDialog
        Dim startingFolder As String

        folderDlg.RootFolder = Environment.SpecialFolder.MyComputer
        folderDlg.Description = "Select Project to QC"


        startingFolder = String.Empty
        Try
            ' GetEnvironmentVariable returns Nothing when the variable is unset, so
            ' Directory.Exists returns False and the default root is kept.
            startingFolder = Environment.GetEnvironmentVariable("PELTELIN_WORKSETS")
        Catch ex As Exception

        End Try

        If IO.Directory.Exists(startingFolder) Then
            folderDlg.RootFolder = Environment.SpecialFolder.MyComputer
            folderDlg.SelectedPath = startingFolder
        End If

        folderDlg.ShowNewFolderButton = False

        'only a project folder with a _meta_info subfolder is accepted
        Dim dlgVal As DialogResult = folderDlg.ShowDialog()

        If dlgVal = DialogResult.OK Then
            ' A rejected pick leaves any earlier selection unchanged.
            If Not IO.Directory.Exists(folderDlg.SelectedPath & "\_meta_info") Then
                MessageBox.Show("Selected project is not valid, no _meta_info folder detected", "Project selection warning")
            Else
                selectedFolder = folderDlg.SelectedPath
                TextBox1.Text = selectedFolder
            End If
        End If

    End Sub


    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        Me.Close()
    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        ' An empty string tells the caller that no project was chosen.
        selectedFolder = String.Empty
        Me.Close()
    End Sub
End Class
