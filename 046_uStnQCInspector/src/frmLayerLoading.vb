Imports System.Windows.Forms

''' <summary>
''' Cancel only sets this flag; callers poll it to stop.
''' </summary>
Public Class frmLayerLoading

    Public mycancel As Boolean = False
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        mycancel = True
    End Sub
End Class
