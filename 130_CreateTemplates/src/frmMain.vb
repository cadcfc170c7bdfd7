''' <summary>
''' Gathers file and folder paths for building templates. Each file button passes its text box's
''' current text to browseFileName, which opens a file dialog with its own title and filter. The
''' dialog returns the chosen path, or the text it was given if nothing is picked, so cancelling
''' leaves the box as it was. Two folder buttons fill the destination boxes from a folder browser.
''' OK and Cancel set DialogResult before closing, so a ShowDialog call on this form returns that
''' value.
''' </summary>
Public Class frmMain

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        ' DialogResult is set before Close so the value is already in place when the form shuts.
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub btnLayerDefinition_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnLayerDefinition.Click
        Me.txtBoxLayerDefinitionFile.Text = browseFileName("Select File That Contains Layer Symbology Definitions", Me.txtBoxLayerDefinitionFile.Text, "txt files (*.txt)|*.txt|All files (*.*)|*.*")
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Me.textBoxCaddLookup.Text = browseFileName("Select File That Contains Rule Lookup Definitions", Me.textBoxCaddLookup.Text, "XML files (*.xml)|*.xml|All files (*.*)|*.*")
    End Sub

    Private Sub btnRuleFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRuleFile.Click
        Me.txtBoxRuleFileList.Text = browseFileName("Select File That Contains Rule File Layer Definitions", Me.txtBoxRuleFileList.Text, "XML files (*.xml)|*.xml|All files (*.*)|*.*")
    End Sub

    Private Sub btnSeedTemplate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSeedTemplate.Click
        Me.txtBoxSeedTemplateFile.Text = browseFileName("Select Seed Template File", Me.txtBoxSeedTemplateFile.Text, "Autocad Template dwt files (*.dwt)|*.dwt|All files (*.*)|*.*")
    End Sub

    Private Sub btnStyleTemplate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnStyleTemplate.Click
        Me.txtStyleTemplate.Text = browseFileName("Select Style Template File", Me.txtStyleTemplate.Text, "Autocad Template dwt files (*.dwt)|*.dwt|All files (*.*)|*.*")
    End Sub

    Private Sub btnRuleStyleList_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRuleStyleList.Click
        Me.txtRuleStyleList.Text = browseFileName("Rule File/Style List", Me.txtRuleStyleList.Text, "Excel 2007 files (*.xlsx)|*.xlsx|All files (*.*)|*.*")
    End Sub

    ''' <summary>
    ''' Filter uses the standard "label|pattern|label|pattern" pairs, and the first pair is selected
    ''' by default. For example, "txt files (*.txt)|*.txt|All files (*.*)|*.*" offers .txt first and
    ''' all files second.
    ''' </summary>
    Private Function browseFileName(ByVal title As String, ByVal origFilename As String, ByVal fileExt As String) As String

        Dim openFileDialog1 As New OpenFileDialog

        With openFileDialog1
            .Title = title
            .Filter = fileExt
        End With

        ' Passing Me makes this form the dialog's owner, so the dialog stays modal over it.
        If (openFileDialog1.ShowDialog(Me) = Windows.Forms.DialogResult.OK) Then

            Return openFileDialog1.FileName

        End If

        ' Reached on Cancel or when the dialog is closed, so the caller writes back its own text
        ' and the box looks unchanged.
        Return origFilename

    End Function

    Private Sub btnDestination_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDestination.Click

        Dim folderDlg As FolderBrowserDialog = New FolderBrowserDialog

        folderDlg.Description = "Select Folder To Store Newly Created Template Files"
        ' Lets the user create the destination folder from inside the dialog.
        folderDlg.ShowNewFolderButton = True

        Try

            ' The box is only updated on OK. Any exception raised while showing the dialog is
            ' caught and discarded, so the box keeps its old value.
            If (folderDlg.ShowDialog() = DialogResult.OK) Then
                Me.txtBoxDestinationFolder.Text = folderDlg.SelectedPath
            End If

        Catch ex As Exception

        End Try

    End Sub

    Private Sub btnDWTDestination_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDWTDestination.Click

        Dim folderDlg As FolderBrowserDialog = New FolderBrowserDialog

        folderDlg.Description = "Select Folder To Store Newly Created Standard Files"
        folderDlg.ShowNewFolderButton = True

        Try

            If (folderDlg.ShowDialog() = DialogResult.OK) Then
                ' The result goes to the DWS destination box, the same way the handler above fills
                ' the template destination box.
                Me.txtBoxDWSDestinationFolder.Text = folderDlg.SelectedPath
            End If

        Catch ex As Exception

        End Try

    End Sub

End Class
