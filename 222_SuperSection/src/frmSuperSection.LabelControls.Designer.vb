Partial Class frmSuperSection
    Inherits System.Windows.Forms.Form

    Friend WithEvents Label58 As System.Windows.Forms.Label
    Friend WithEvents btnSeedFile As System.Windows.Forms.Button
    Friend WithEvents txtSeedFile As System.Windows.Forms.TextBox
    Friend WithEvents Label60 As System.Windows.Forms.Label
    Friend WithEvents cbSaveConfiguration As System.Windows.Forms.CheckBox
    Friend WithEvents cboxScale As System.Windows.Forms.ComboBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents Label61 As System.Windows.Forms.Label
    Friend WithEvents txtInsertBarLength As System.Windows.Forms.TextBox
    Friend WithEvents lblDistribution1 As System.Windows.Forms.Label
    Friend WithEvents Label65 As System.Windows.Forms.Label
    Friend WithEvents Label67 As System.Windows.Forms.Label
    Friend WithEvents Label66 As System.Windows.Forms.Label
    Friend WithEvents lblDistribution2 As System.Windows.Forms.Label
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents Label69 As System.Windows.Forms.Label
    Friend WithEvents Label68 As System.Windows.Forms.Label
    Friend WithEvents Label64 As System.Windows.Forms.Label
    Friend WithEvents Label63 As System.Windows.Forms.Label
    Friend WithEvents Label62 As System.Windows.Forms.Label
    Friend WithEvents Label21 As System.Windows.Forms.Label
    Friend WithEvents txtDistributionBarLabel As System.Windows.Forms.TextBox
    Friend WithEvents txtLongitutinalBarLabel2 As System.Windows.Forms.TextBox
    Friend WithEvents txtLongitutinalBarLabel As System.Windows.Forms.TextBox
    Friend WithEvents txtTransverseBarLabel As System.Windows.Forms.TextBox
    Friend WithEvents txtContinuityBarLabel As System.Windows.Forms.TextBox
    Friend WithEvents txtContinuityBarQty As System.Windows.Forms.TextBox
    Friend WithEvents txtLongBarQty As System.Windows.Forms.TextBox
    Friend WithEvents txtCenterlineLabel As System.Windows.Forms.TextBox
    Friend WithEvents txtSectionTitleLabel As System.Windows.Forms.TextBox
    Friend WithEvents Label71 As System.Windows.Forms.Label
    Friend WithEvents Label70 As System.Windows.Forms.Label
End Class
