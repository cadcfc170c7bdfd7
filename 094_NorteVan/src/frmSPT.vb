''' <summary>
''' Collects a bores-per-sheet count and the path of an existing project file, then loads that file
''' into gmlData and closes with OK. Validating handlers on the two text boxes keep focus on bad
''' input and mark it through errorProv1, and the Validated handlers clear those marks. Button1
''' repeats both checks because Validating fires only for a control that is losing focus. If the
''' read fails, gmlData becomes Nothing and the dialog stays open.
''' </summary>
Public Class frmSPT
    ''' <summary>
    ''' The caller should read this only after an OK result, because a failed read sets it to
    ''' Nothing.
    ''' </summary>
    Public gmlData As New TorsaLia.GML

    Private Sub frmSPT_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Browse and Cancel must work while an input box still holds an invalid value.
        btnBrowse.CausesValidation = False
        btnCancel.CausesValidation = False
    End Sub

    Private Sub btnBrowse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBrowse.Click
        ' An empty return means the browse was cancelled, so the current path is kept.
        Dim fname As String = FileUtils.File.fileBrowser("", "xml files (*.xml)|*.xml|All files (*.*)|*.*")
        If fname <> "" Then
            txtFilename.Text = fname
        End If
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        ' Setting DialogResult on a modal form closes it, and gmlData is left as it was.
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Return
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        '--- valid # bores per sheet?
        Dim bprVal As Integer
        ' A box the user never entered is never validated, so it is checked again here. For
        ' example, "abc" fails the parse and "0" parses but fails the lower bound.
        If Not Integer.TryParse(txtNumBoresPerSheet.Text, bprVal) Then
            errorProv1.SetError(txtNumBoresPerSheet, "Number of Bores Per Sheet must be a positive integer value")
            Return
        End If
        If bprVal < 1 Then
            MsgBox("Number of Bores Per Sheet must be a positive integer value", MsgBoxStyle.Exclamation Or MsgBoxStyle.OkOnly, "Input Error")
            errorProv1.SetError(txtNumBoresPerSheet, "Number of Bores Per Sheet must be a positive integer value")
            Return
        End If

        ' AndAlso keeps FileExists from being called with an empty path.
        If txtFilename.Text <> "" AndAlso FileUtils.File.FileExists(txtFilename.Text) Then
            '-- attempt to open the project data file
            Try
                ' The path can exist and still fail to parse, so the read is kept inside the Try.
                gmlData = TorsaLia.GML.Read(txtFilename.Text)
                errorProv1.SetError(txtFilename, "")
                Me.DialogResult = Windows.Forms.DialogResult.OK
                Me.Close()
            Catch ex As Exception
                gmlData = Nothing
                MsgBox("Error reading project file: " & txtFilename.Text & """" & ex.Message, MsgBoxStyle.Exclamation Or MsgBoxStyle.OkOnly, "File Read Error")
            End Try
        Else
            errorProv1.SetError(txtFilename, "File Must Exist")
        End If
    End Sub

    Private Sub txtNumBoresPerSheet_Validating(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtNumBoresPerSheet.Validating
        Dim bprVal As Integer
        If Not Integer.TryParse(txtNumBoresPerSheet.Text, bprVal) Then
            ' Cancelling keeps focus in the box, and selecting its text lets the user type
            ' straight over the bad value.
            e.Cancel = True
            txtNumBoresPerSheet.Select(0, txtNumBoresPerSheet.Text.Length)
            errorProv1.SetError(txtNumBoresPerSheet, "Positive Integer Values Only")
            Return
        End If
        If bprVal < 1 Then
            e.Cancel = True
            txtNumBoresPerSheet.Select(0, txtNumBoresPerSheet.Text.Length)
            errorProv1.SetError(txtNumBoresPerSheet, "Positive Integer Values Only")
            Return
        End If
    End Sub

    Private Sub txtNumBoresPerSheet_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtNumBoresPerSheet.Validated
        ' Validated runs only when Validating did not cancel, so any earlier error mark is cleared
        ' here.
        errorProv1.SetError(txtNumBoresPerSheet, "")
    End Sub

    Private Sub txtFilename_Validating(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtFilename.Validating
        ' Applies the same focus-holding rule to the path, and also rejects an empty path.
        If txtFilename.Text = "" OrElse Not FileUtils.File.FileExists(txtFilename.Text) Then
            e.Cancel = True
            txtFilename.Select(0, txtFilename.Text.Length)
            errorProv1.SetError(txtFilename, "Selected File Does Not Exist")
            Return
        End If
    End Sub

    Private Sub txtFilename_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtFilename.Validated
        errorProv1.SetError(txtFilename, "")
    End Sub
End Class
