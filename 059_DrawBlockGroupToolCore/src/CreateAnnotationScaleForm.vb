''' <summary>
''' Handles the form's closing event with an empty handler, so closing proceeds unchanged.
''' </summary>
Public Class CreateAnnotationScaleForm

    Private Sub CreateAnnotationScaleForm_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
    End Sub

End Class
