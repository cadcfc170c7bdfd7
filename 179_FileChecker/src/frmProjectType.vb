''' <summary>
''' Asks whether the project being opened is a digital delivery or a classic (EDI) delivery
''' project; sets DigitalDelivery, which SetProjectType and the checks read.
''' </summary>
Public Class frmProjectType
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The two radio buttons share the form as their container, so checking one unchecks the other.
    ''' </summary>
    Friend WithEvents RadioButtonDigital As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButtonClassic As System.Windows.Forms.RadioButton
    Friend WithEvents ButtonOK As System.Windows.Forms.Button

    Public Sub New()
        MyBase.New()
        Me.RadioButtonDigital = New System.Windows.Forms.RadioButton
        Me.RadioButtonClassic = New System.Windows.Forms.RadioButton
        Me.ButtonOK = New System.Windows.Forms.Button
        Me.RadioButtonDigital.Name = "RadioButtonDigital"
        Me.RadioButtonClassic.Name = "RadioButtonClassic"
        Me.ButtonOK.Name = "ButtonOK"
        Me.RadioButtonDigital.SetBounds(16, 12, 260, 20)
        Me.RadioButtonDigital.Text = "Digital delivery"
        Me.RadioButtonClassic.SetBounds(16, 36, 260, 20)
        Me.RadioButtonClassic.Text = "Classic (EDI) delivery"
        Me.ButtonOK.SetBounds(201, 66, 75, 23)
        Me.ButtonOK.Text = "OK"
        Me.ButtonOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.AcceptButton = Me.ButtonOK
        Me.ClientSize = New System.Drawing.Size(290, 100)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.RadioButtonDigital, Me.RadioButtonClassic, Me.ButtonOK})
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        ' With no control box there is no title-bar close button, so OK or Enter is the normal way
        ' to leave the dialog.
        Me.ControlBox = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Name = "frmProjectType"
        Me.Text = "Project Type"
    End Sub

    ''' <summary>
    ''' Mirrors the current DigitalDelivery value into the two buttons. Because they are set to
    ''' complementary values, exactly one is checked when the dialog opens.
    ''' </summary>
    Private Sub frmProjectType_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Me.RadioButtonDigital.Checked = DigitalDelivery
        Me.RadioButtonClassic.Checked = Not DigitalDelivery
    End Sub

    ''' <summary>
    ''' Runs on every close, however the form closes, so DigitalDelivery always takes the checked
    ''' button. The fmain menu item is then set to match, keeping the menu tick and the flag in
    ''' step. fmain must already exist when this dialog closes.
    ''' </summary>
    Private Sub frmProjectType_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        DigitalDelivery = Me.RadioButtonDigital.Checked
        fmain.MenuItemDigitalDelivery.Checked = DigitalDelivery
    End Sub

End Class
