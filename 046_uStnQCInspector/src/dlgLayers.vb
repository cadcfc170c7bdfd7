''' <summary>
''' Asks for the layer to move the selected entities to; the caller fills cmbxLayerSelector with
''' "NAME (description)" items and reads SelectedItem after OK.
''' </summary>
Public Class dlgLayers
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The DropDownList style lets the user pick only one of the items the caller added and blocks
    ''' typing a free level name.
    ''' </summary>
    Friend WithEvents cmbxLayerSelector As System.Windows.Forms.ComboBox
    Friend WithEvents OK_Button As System.Windows.Forms.Button
    Friend WithEvents Cancel_Button As System.Windows.Forms.Button

    ''' <summary>
    ''' Builds the dialog in code. SuspendLayout and ResumeLayout(False) around the setup keep
    ''' layout from running after each property change.
    ''' </summary>
    Public Sub New()
        cmbxLayerSelector = New System.Windows.Forms.ComboBox()
        OK_Button = New System.Windows.Forms.Button()
        Cancel_Button = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        cmbxLayerSelector.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        cmbxLayerSelector.Location = New System.Drawing.Point(12, 12)
        cmbxLayerSelector.Size = New System.Drawing.Size(360, 21)
        cmbxLayerSelector.Name = "cmbxLayerSelector"
        OK_Button.Text = "OK"
        OK_Button.Location = New System.Drawing.Point(216, 44)
        OK_Button.Name = "OK_Button"
        Cancel_Button.Text = "Cancel"
        Cancel_Button.Location = New System.Drawing.Point(297, 44)
        Cancel_Button.Name = "Cancel_Button"
        ' With its DialogResult set to Cancel, this button also ends a modal ShowDialog on its
        ' own. CancelButton below does the same for the Escape key.
        Cancel_Button.DialogResult = System.Windows.Forms.DialogResult.Cancel
        ' Enter clicks OK_Button. OK_Button has no DialogResult of its own, so the result comes
        ' only from OK_Button_Click.
        Me.AcceptButton = OK_Button
        Me.CancelButton = Cancel_Button
        Me.ClientSize = New System.Drawing.Size(384, 79)
        Me.Controls.Add(cmbxLayerSelector)
        Me.Controls.Add(OK_Button)
        Me.Controls.Add(Cancel_Button)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Select Level"
        Me.Name = "dlgLayers"
        Me.ResumeLayout(False)
    End Sub

    ''' <summary>
    ''' DialogResult is set before Close so that ShowDialog returns OK to the caller.
    ''' </summary>
    Private Sub OK_Button_Click(sender As Object, e As EventArgs) Handles OK_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(sender As Object, e As EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub
End Class
