''' <summary>
''' Shows a modal window with a caller-supplied title and message, split on line feeds into separate
''' lines, which its button closes.
''' </summary>
Public Class frmMessage

    Public Overloads Sub ShowDialog(ByVal Title As String, ByVal Message As String)
        Me.Text = Title
        Me.Message.Lines = Split(Message, vbLf)
        MyBase.ShowDialog()
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Me.Close()
    End Sub
End Class
