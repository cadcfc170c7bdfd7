Partial Class frmSuperSection
    Inherits System.Windows.Forms.Form

    Friend WithEvents txtFirstBeamOffset As System.Windows.Forms.Label
    Friend WithEvents cboxRightFasciaBeam As System.Windows.Forms.ComboBox
    Friend WithEvents lblLeftFasciaBeam As System.Windows.Forms.Label
    Friend WithEvents cboxLeftFasciaBeam As System.Windows.Forms.ComboBox
    Friend WithEvents cbUniformSlope As System.Windows.Forms.CheckBox
    Friend WithEvents GroupBox6 As System.Windows.Forms.GroupBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label42 As System.Windows.Forms.Label
    Friend WithEvents txtLeftCoping As System.Windows.Forms.TextBox
    Friend WithEvents txtLeftSidewalkSlope As System.Windows.Forms.TextBox
    Friend WithEvents txtLeftDeckSlope As System.Windows.Forms.TextBox
    Friend WithEvents txtLeftCurb As System.Windows.Forms.TextBox
    Friend WithEvents Label44 As System.Windows.Forms.Label
    Friend WithEvents cboxLeftPedBikeRailing As System.Windows.Forms.ComboBox
    Friend WithEvents Label43 As System.Windows.Forms.Label
    Friend WithEvents cboxLeftTrafficBarrier As System.Windows.Forms.ComboBox
    Friend WithEvents Label41 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents txtPGL As System.Windows.Forms.TextBox
    Friend WithEvents GroupBox8 As System.Windows.Forms.GroupBox
    Friend WithEvents cbDrawMedian As System.Windows.Forms.CheckBox
    Friend WithEvents Label54 As System.Windows.Forms.Label
    Friend WithEvents cboxTrafficSeparator As System.Windows.Forms.ComboBox
    Friend WithEvents txtMedianLocation As System.Windows.Forms.TextBox
    Friend WithEvents Label52 As System.Windows.Forms.Label
    Friend WithEvents Label55 As System.Windows.Forms.Label
    Friend WithEvents txtSlabThickness As System.Windows.Forms.TextBox
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents GroupBox7 As System.Windows.Forms.GroupBox
    Friend WithEvents txtRightCoping As System.Windows.Forms.TextBox
    Friend WithEvents txtRightSidewalkSlope As System.Windows.Forms.TextBox
    Friend WithEvents txtRightDeckSlope As System.Windows.Forms.TextBox
    Friend WithEvents txtRightCurb As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents cboxRightPedBikeRailing As System.Windows.Forms.ComboBox
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents cboxRightTrafficBarrier As System.Windows.Forms.ComboBox
    Friend WithEvents Label45 As System.Windows.Forms.Label
    Friend WithEvents Label46 As System.Windows.Forms.Label
    Friend WithEvents Label48 As System.Windows.Forms.Label
    Friend WithEvents Label49 As System.Windows.Forms.Label
End Class
