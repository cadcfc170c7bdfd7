Public Class frmMain

    ' button to close form and set result to OK
    Private Sub OK_Button_Click(sender As Object, e As EventArgs) Handles OK_Button.Click
        ' OK_Button has no DialogResult set in the designer, so it is set here; Enter reaches this
        ' handler too, because the form uses OK_Button as its AcceptButton.
        DialogResult = DialogResult.OK
        Close()
    End Sub

    ' button to close form and set result to Cancel
    Private Sub Cancel_Button_Click(sender As Object, e As EventArgs) Handles Cancel_Button.Click
        ' Cancel_Button already carries DialogResult.Cancel and is the form's CancelButton, so Esc
        ' gives the caller the same result as clicking it.
        DialogResult = DialogResult.Cancel
        Close()
    End Sub

    ' button to show user a dialog to select a file name / path for the definition file
    Private Sub btnLayerDefinition_Click(sender As Object, e As EventArgs) Handles btnLayerDefinition.Click
        Me.txtBoxLayerDefinitionFile.Text = browseFileName("Select File That Contains Layer Symbology Definitions", txtBoxLayerDefinitionFile.Text, "txt files (*.txt)|*.txt|All files (*.*)|*.*")
    End Sub

    ''' <summary>
    ''' Button1 sits beside textBoxCaddLookup and picks the CADD standards lookup XML file.
    ''' </summary>
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Me.textBoxCaddLookup.Text = browseFileName("Select File That Contains Rule Lookup Definitions", textBoxCaddLookup.Text, "XML files (*.xml)|*.xml|All files (*.*)|*.*")
    End Sub
    ' button to show user a dialog to select a file name / path for the definition file
    Private Sub btnRuleFile_Click(sender As Object, e As EventArgs) Handles btnRuleFile.Click
        Me.txtBoxRuleFileList.Text = browseFileName("Select File That Contains Rule File Layer Definitions", txtBoxRuleFileList.Text, "XML files (*.xml)|*.xml|All files (*.*)|*.*")
    End Sub

    ' button to show user a dialog to select a file name / path for the seed template file
    Private Sub btnSeedTemplate_Click(sender As Object, e As EventArgs) Handles btnSeedTemplate.Click
        Me.txtBoxSeedTemplateFile.Text = browseFileName("Select Seed Template File", txtBoxSeedTemplateFile.Text, "Autocad Template dwt files (*.dwt)|*.dwt|All files (*.*)|*.*")
    End Sub
    ' button to show user a dialog to select a file name / path for the style template file
    Private Sub btnStyleTemplate_Click(sender As Object, e As EventArgs) Handles btnStyleTemplate.Click
        Me.txtStyleTemplate.Text = browseFileName("Select Style Template File", txtStyleTemplate.Text, "Autocad Template dwt files (*.dwt)|*.dwt|All files (*.*)|*.*")
    End Sub

    ' button to show user a dialog to select a file name / path for the rule and style db file
    Private Sub btnRuleStyleList_Click(sender As Object, e As EventArgs) Handles btnRuleStyleList.Click
        Me.txtRuleStyleList.Text = browseFileName("Rule File/Style List", txtRuleStyleList.Text, "Excel 2007 files (*.xlsx)|*.xlsx|All files (*.*)|*.*")
    End Sub

    ' show a generic browse file function with three input variables
    Private Function browseFileName(title As String, origFilename As String, fileExt As String) As String
        Dim fDialog As OpenFileDialog = New OpenFileDialog
        fDialog.Title = title
        fDialog.Filter = fileExt

        ' Cancelling returns the current text, so backing out of the dialog never clears a path
        ' already entered.
        If fDialog.ShowDialog(Me) = DialogResult.OK Then
            Return fDialog.FileName
        Else
            Return origFilename
        End If
    End Function

    ' button to show user a folder browser dialog to pick folder to store newly created template files in
    Private Sub btnDestination_Click(sender As Object, e As EventArgs) Handles btnDestination.Click
        Dim folderBD As FolderBrowserDialog = New FolderBrowserDialog
        folderBD.Description = "Select Folder To Store Newly Created Template Files"
        folderBD.ShowNewFolderButton = True

        Try

            ' Cancelling or any exception from the dialog leaves the folder box unchanged.
            If folderBD.ShowDialog() = DialogResult.OK Then
                Me.txtBoxDestinationFolder.Text = folderBD.SelectedPath
            End If
        Catch ex As Exception
            Return
        End Try

    End Sub

    ' button to show user a folder browser dialog to pick folder to store newly created standard files in
    Private Sub btnDWTDestination_Click(sender As Object, e As EventArgs) Handles btnDWTDestination.Click
        ' This button sits beside the DWS destination box and fills that box, not the DWT folder
        ' box.
        Dim folderBD As FolderBrowserDialog = New FolderBrowserDialog
        folderBD.Description = "Select Folder To Store Newly Created Standard Files"
        folderBD.ShowNewFolderButton = True

        Try
            If folderBD.ShowDialog() = DialogResult.OK Then
                Me.txtBoxDWSDestinationFolder.Text = folderBD.SelectedPath
            End If
        Catch ex As Exception
            Return
        End Try

    End Sub

End Class
