''' <summary>
''' Stores the platform picked in this dialog in moduleMain.PlatformType when OK is clicked, which
''' LoadCommands reads after ShowDialog returns; anything other than the AutoCAD radio button means
''' MicroStation.
''' </summary>
Public Class formPlatformType
    Private Sub ButtonOK_Click(sender As Object, e As EventArgs) Handles ButtonOK.Click
        If RadioButtonAutoCAD.Checked Then
            moduleMain.PlatformType = ItemsChoiceType.AutoCAD
        Else
            moduleMain.PlatformType = ItemsChoiceType.MicroStation
        End If
    End Sub
End Class
