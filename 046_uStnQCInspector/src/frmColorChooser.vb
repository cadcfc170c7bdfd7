''' <summary>
''' Picks the highlight colour from the ten basic colours the QC grids know (the hilite index 0 to 9).
''' A click on a swatch keeps its colour in hiliteColor and closes with DialogResult.OK.
''' </summary>
Public Class frmColorChooser
    Inherits System.Windows.Forms.Form

    Public hiliteColor As System.Drawing.Color = System.Drawing.Color.Magenta
    Friend swatches As New List(Of System.Windows.Forms.Button)

    Public Sub New()
        Me.SuspendLayout()
        Dim colors() As System.Drawing.Color = {System.Drawing.Color.Black, System.Drawing.Color.Blue, System.Drawing.Color.Green,
            System.Drawing.Color.Cyan, System.Drawing.Color.Red, System.Drawing.Color.Magenta, System.Drawing.Color.Yellow,
            System.Drawing.Color.White, System.Drawing.Color.LightGray, System.Drawing.Color.DarkGray}
        For i As Integer = 0 To colors.Length - 1
            Dim swatch As New System.Windows.Forms.Button With {.BackColor = colors(i), .Name = colors(i).Name,
                .Location = New System.Drawing.Point(6 + (i Mod 5) * 38, 6 + (i \ 5) * 38), .Size = New System.Drawing.Size(32, 32)}
            AddHandler swatch.Click, AddressOf swatch_Click
            swatches.Add(swatch)
            Me.Controls.Add(swatch)
        Next
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.ShowInTaskbar = False
        Me.Text = "Hilite Color"
        Me.Name = "frmColorChooser"
        Me.ResumeLayout(False)
    End Sub

    Private Sub swatch_Click(sender As Object, e As EventArgs)
        hiliteColor = CType(sender, System.Windows.Forms.Button).BackColor
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub
End Class
