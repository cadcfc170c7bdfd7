' Checks that a district is chosen and that the template folder exists, and keeps the result in
' the public validInput flag. OK sets the flag only when both checks pass. Cancel sets it to True,
' and the closing handler refuses to close the form while it is False.
Imports System.IO
Public Class frmCoordinatePicker
    Public validInput As Boolean = False

    Private Sub btnBrowse_Click(sender As Object, e As EventArgs) Handles btnBrowse.Click
        Dim newDialog As New FolderBrowserDialog
        newDialog.Description = "Select Folder To Store Newly Created Template Files"
        newDialog.ShowNewFolderButton = True
        Try
            ' Any exception from the dialog is ignored, and the text box keeps its old value.
            If newDialog.ShowDialog = Windows.Forms.DialogResult.OK Then
                txtTemplateFolder.Text = newDialog.SelectedPath
            End If
        Catch ex As Exception
            'throw away
        End Try
    End Sub

    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        ' The prefix test ignores case, so an item such as "District 5" passes.
        If cboxDistrict.SelectedItem IsNot Nothing AndAlso cboxDistrict.SelectedItem.ToString.ToLower.StartsWith("district") Then
            validInput = True
        Else
            MsgBox("Please select appropriate district and zone", MsgBoxStyle.Information)
            validInput = False
        End If
        ' Keeps the district result so that an existing folder cannot turn a failed district check
        ' into True.
        Dim districtValid As Boolean = validInput
        Try
            Dim tempFolder As New DirectoryInfo(txtTemplateFolder.Text)
            If tempFolder.Exists Then
                validInput = districtValid
            Else
                MsgBox("Please select existing template folder", MsgBoxStyle.Information)
                validInput = False
            End If
        Catch ex As Exception
            ' DirectoryInfo throws on malformed path text, which is handled like a missing folder.
            MsgBox("Please select existing template folder", MsgBoxStyle.Information)
            validInput = False
        End Try
    End Sub

    Private Sub frmCoordinatePicker_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        ' This blocks every close, including the window's close button, until validInput is True.
        If validInput = False Then
            e.Cancel = True
        End If
    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        validInput = True
    End Sub
End Class
