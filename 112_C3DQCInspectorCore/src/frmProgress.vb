' OK and Cancel handlers set DialogResult and close, while btnCancel only raises the public
' cancelScan flag and leaves the form open.
Imports System.Windows.Forms

Public Class frmProgress

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    ''' <summary>
    ''' Once set to True, nothing here resets it.
    ''' </summary>
    Public cancelScan As Boolean = False

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        cancelScan = True
    End Sub
End Class
