' Dialog that collects a district and zone choice and a folder for new template files, and refuses
' to close until its checks pass. The buttons only set the public validInput flag. The FormClosing
' handler cancels any close while that flag is False, so any new exit path must set the flag
' first.
Imports Autodesk.Civil
Imports Autodesk.Civil.ApplicationServices
Imports Autodesk.Civil.DatabaseServices
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Windows
Imports Autodesk.AutoCAD.Runtime
Imports System.IO
Imports System.Windows.Forms
Public Class frmCoordinatePicker
    ''' <summary>
    ''' Cancel also sets this flag to True, so the flag alone does not tell OK from Cancel.
    ''' </summary>
    Public validInput As Boolean = False

    Private Sub btnBrowse_Click(sender As Object, e As EventArgs) Handles btnBrowse.Click
        Dim fdlg As New FolderBrowserDialog
        fdlg.Description = "Select Folder To Store Newly Created Template Files"
        fdlg.ShowNewFolderButton = True
        Try
            If fdlg.ShowDialog = DialogResult.OK Then
                txtTemplateFolder.Text = fdlg.SelectedPath
            End If
        Catch ex As System.Exception
        End Try
    End Sub

    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        If cboxDistrict.SelectedItem.ToString.ToLower.StartsWith("district") Then
            validInput = True
        Else
            MsgBox("Please select appropriate district and zone", MsgBoxStyle.Information)
            validInput = False
        End If
        ' The folder check runs even after a failed district check, so both messages can appear. A
        ' path that makes DirectoryInfo throw is treated like a missing folder.
        Try
            Dim dirinfo As New DirectoryInfo(txtTemplateFolder.Text)
            If Not dirinfo.Exists Then
                MsgBox("Please select existing template folder", MsgBoxStyle.Information)
                validInput = False
            End If
        Catch ex As System.Exception
            MsgBox("Please select existing template folder", MsgBoxStyle.Information)
            validInput = False
        End Try

    End Sub

    Private Sub frmCoordinatePicker_FormClosing(ByVal sender As System.Object, _
                ByVal e As System.Windows.Forms.FormClosingEventArgs) _
                Handles Me.FormClosing
        If Not validInput Then
            e.Cancel = True
        End If
    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click

        validInput = True

    End Sub

End Class
