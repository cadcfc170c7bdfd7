' Registers a new annotation scale from a user-entered name and paper and drawing unit values by
' calling Scales.AddAnnotationScale. Loading binds the buttons to OK and Cancel and presets a 1:1
' ratio.
Imports DrawBlockGroupToolLibrary

Public Class CreateAnnotationScaleControl

    Private _result As String

    Dim index As Integer = 0

    Public Property Result() As String
        Get
            Return _result
        End Get
        Set(ByVal value As String)
            _result = value
        End Set
    End Property

    Private Sub NewAnnotationScaleControl_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        ButtonOK.DialogResult = DialogResult.OK
        ButtonCancel.DialogResult = DialogResult.Cancel

        TextBoxPaperUnits.Text = "1"
        TextBoxDrawingUnits.Text = "1"
    End Sub

    Private Sub ButtonOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonOK.Click
        Try
            ' CDbl throws on empty or non-numeric text, so bad input reaches the Catch before any
            ' scale is added.
            Scales.AddAnnotationScale(TextBoxScaleName.Text, CDbl(TextBoxPaperUnits.Text), CDbl(TextBoxDrawingUnits.Text))
            Form.ActiveForm.Close()
        Catch ex As System.Exception
            Dim host As Form = Me.FindForm()
            ' ButtonOK already set the host's result to OK, so clearing it keeps a modal host open
            ' for corrections.
            If host IsNot Nothing Then host.DialogResult = DialogResult.None
            System.Windows.Forms.MessageBox.Show("Error: " & ex.Message)
        End Try
    End Sub

    Private Sub ButtonCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonCancel.Click
        Try
            ' Closes whichever form is active.
            Form.ActiveForm.Close()
        Catch ex As System.Exception
            System.Windows.Forms.MessageBox.Show("Error: " & ex.Message)
        End Try
    End Sub
End Class
