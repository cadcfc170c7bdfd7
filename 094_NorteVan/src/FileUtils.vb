''' <summary>
''' Wraps the Windows Forms folder and file pickers and two existence checks as shared functions, so
''' callers need no instance. Each picker checks its starting folder with FolderExists before
''' showing the dialog, then returns the chosen path, or Nothing if the user cancels, so callers
''' must test for Nothing.
''' </summary>
Public Class FileUtils


    Public Class File

        ' Raises Folder Browser dialog allowing user to select folder
        Public Shared Function folderBrowser(ByVal initPath As String, _
                                              ByVal newFolderButton As Boolean) As String

            Dim folderDlg As New System.Windows.Forms.FolderBrowserDialog()

            If newFolderButton Then
                folderDlg.ShowNewFolderButton = True
            End If

            ' VB treats a Nothing string as equal to "", so both a missing and an empty path keep
            ' the dialog's default start folder.
            If initPath <> "" AndAlso FolderExists(initPath) Then
                folderDlg.SelectedPath = initPath
            End If

            If (folderDlg.ShowDialog = Windows.Forms.DialogResult.OK) Then
                Return folderDlg.SelectedPath
            End If

            Return Nothing

        End Function


        ' Raises File Browser dialog allowing user to select file
        Public Shared Function fileBrowser(ByVal folderName As String, ByVal filterString As String) As String

            Dim fileDlg As New System.Windows.Forms.OpenFileDialog()
            fileDlg.Multiselect = False

            If folderName <> "" Then
                If FolderExists(folderName) Then
                    fileDlg.InitialDirectory = folderName
                End If
            End If

            ' The filter uses display|pattern pairs, such as "Text|*.txt". An empty string leaves
            ' all files visible.
            If filterString <> "" Then
                fileDlg.Filter = filterString
            End If

            If (fileDlg.ShowDialog = Windows.Forms.DialogResult.OK) Then
                Return fileDlg.FileName
            End If

            Return Nothing

        End Function

        Public Shared Function FileExists(ByVal filename As String) As Boolean

            ' Exists gives False, not an error, when the file is absent; a folder path also gives
            ' False.
            Dim fi As New System.IO.FileInfo(filename)

            If fi.Exists Then
                Return True
            End If

            Return False

        End Function


        Public Shared Function FolderExists(ByVal foldername As String) As Boolean

            ' A path that names a file rather than a folder gives False.
            Dim di As New System.IO.DirectoryInfo(foldername)

            If di.Exists Then
                Return True
            End If

            Return False

        End Function

    End Class


End Class
