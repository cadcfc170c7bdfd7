''' <summary>
''' Form class whose FormClosing handler is empty, so closing keeps the default form behaviour.
''' </summary>
Public Class CreateAnnotationScaleForm

    Private Sub CreateAnnotationScaleForm_FormClosing(sender As Object, e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

    End Sub

End Class
