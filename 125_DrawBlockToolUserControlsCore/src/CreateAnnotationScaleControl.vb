' Collects a scale name and paper and drawing unit values, registers them through
' Scales.AddAnnotationScale on OK, then closes the active form; any error shows a message and
' leaves the form open.
Imports DrawBlockGroupToolLibraryCore

Public Class CreateAnnotationScaleControl
    Private _result As String
    Public Property Result As String
        Get
            Return _result
        End Get
        Set(value As String)
            _result = value
        End Set
    End Property

    Private index As Integer = 0
    Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    Private Sub NewAnnotationScaleControl_Load(sender As Object, e As EventArgs) Handles Me.Load
        ' None stops OK from closing the form by itself, so the form closes only after the scale
        ' has been added.
        ButtonOK.DialogResult = DialogResult.None
        ButtonCancel.DialogResult = DialogResult.Cancel

        TextBoxPaperUnits.Text = 1
        TextBoxDrawingUnits.Text = 1
    End Sub

    Private Sub ButtonOK_Click(sender As Object, e As EventArgs) Handles ButtonOK.Click
        Try
            ' CDbl throws on non-numeric text such as "abc", so nothing is added.
            Scales.AddAnnotationScale(TextBoxScaleName.Text, CDbl(TextBoxPaperUnits.Text), CDbl(TextBoxDrawingUnits.Text))
            If FindForm() IsNot Nothing Then FindForm().DialogResult = DialogResult.OK
            Form.ActiveForm.Close()
        Catch ex As Exception
            MessageBox.Show("Error: " & ex.Message)
        End Try
    End Sub

    Private Sub ButtonCancel_Click(sender As Object, e As EventArgs) Handles ButtonCancel.Click
        Try
            Form.ActiveForm.Close()
        Catch ex As Exception
            MessageBox.Show("Error: " & ex.Message)
        End Try
    End Sub
End Class
