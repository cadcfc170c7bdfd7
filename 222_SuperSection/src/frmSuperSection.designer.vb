Partial Class frmSuperSection
    Inherits System.Windows.Forms.Form

    Private Sub InitializeComponent()
        Me.tbPageBeams = New System.Windows.Forms.TabPage()
        Me.cbFlatSlab = New System.Windows.Forms.CheckBox()
        Me.lblBeamTooltip = New System.Windows.Forms.Label()
        Me.pbBeams = New System.Windows.Forms.PictureBox()
        Me.gbBeamSpacing = New System.Windows.Forms.GroupBox()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.txtBeamSpace15 = New System.Windows.Forms.TextBox()
        Me.cbConstantBeamSpacing = New System.Windows.Forms.CheckBox()
        Me.txtBeamSpace1 = New System.Windows.Forms.TextBox()
        Me.Label34 = New System.Windows.Forms.Label()
        Me.Label36 = New System.Windows.Forms.Label()
        Me.txtBeamSpace7 = New System.Windows.Forms.TextBox()
        Me.txtBeamSpace6 = New System.Windows.Forms.TextBox()
        Me.txtBeamSpace14 = New System.Windows.Forms.TextBox()
        Me.Label33 = New System.Windows.Forms.Label()
        Me.Label35 = New System.Windows.Forms.Label()
        Me.Label37 = New System.Windows.Forms.Label()
        Me.txtBeamSpace8 = New System.Windows.Forms.TextBox()
        Me.txtBeamSpace5 = New System.Windows.Forms.TextBox()
        Me.txtBeamSpace13 = New System.Windows.Forms.TextBox()
        Me.Label32 = New System.Windows.Forms.Label()
        Me.Label30 = New System.Windows.Forms.Label()
        Me.Label38 = New System.Windows.Forms.Label()
        Me.txtBeamSpace9 = New System.Windows.Forms.TextBox()
        Me.Label26 = New System.Windows.Forms.Label()
        Me.txtBeamSpace4 = New System.Windows.Forms.TextBox()
        Me.txtNumberOfBeams = New System.Windows.Forms.TextBox()
        Me.Label23 = New System.Windows.Forms.Label()
        Me.txtBeamSpace12 = New System.Windows.Forms.TextBox()
        Me.Label31 = New System.Windows.Forms.Label()
        Me.Label27 = New System.Windows.Forms.Label()
        Me.Label29 = New System.Windows.Forms.Label()
        Me.Label39 = New System.Windows.Forms.Label()
        Me.txtBeamSpace10 = New System.Windows.Forms.TextBox()
        Me.txtBeamSpace2 = New System.Windows.Forms.TextBox()
        Me.txtBeamSpace3 = New System.Windows.Forms.TextBox()
        Me.txtBeamSpace11 = New System.Windows.Forms.TextBox()
        Me.Label40 = New System.Windows.Forms.Label()
        Me.Label28 = New System.Windows.Forms.Label()
        Me.gbBeamDefinition = New System.Windows.Forms.GroupBox()
        Me.cbDrawBeam = New System.Windows.Forms.CheckBox()
        Me.tabPageBeam = New System.Windows.Forms.TabControl()
        Me.TabLeftBeamPage = New System.Windows.Forms.TabPage()
        Me.lblLeftTopFlangeWidth = New System.Windows.Forms.Label()
        Me.txtLeftTopFlangeWidth = New System.Windows.Forms.TextBox()
        Me.lblLeftTopFlangeThickness = New System.Windows.Forms.Label()
        Me.txtLeftSlabThicknessAtCL = New System.Windows.Forms.TextBox()
        Me.txtLeftTopFlangeThickness = New System.Windows.Forms.TextBox()
        Me.lblLeftSlabThicknessAtCL = New System.Windows.Forms.Label()
        Me.lblLeftWebHeight = New System.Windows.Forms.Label()
        Me.txtLeftBottomFlangeThickness = New System.Windows.Forms.TextBox()
        Me.txtLeftWebHeight = New System.Windows.Forms.TextBox()
        Me.lblLeftBottomFlangeThickness = New System.Windows.Forms.Label()
        Me.lblLeftWebThickness = New System.Windows.Forms.Label()
        Me.txtLeftBottomFlangeWidth = New System.Windows.Forms.TextBox()
        Me.txtLeftWebThickness = New System.Windows.Forms.TextBox()
        Me.lblLeftBottomFlangeWidth = New System.Windows.Forms.Label()
        Me.cboxLeftFasciaBeam = New System.Windows.Forms.ComboBox()
        Me.lblLeftFasciaBeam = New System.Windows.Forms.Label()
        Me.txtFirstBeamOffset = New System.Windows.Forms.Label()
        Me.txtLeftBeamOffset = New System.Windows.Forms.TextBox()
        Me.TabMainBeamPage = New System.Windows.Forms.TabPage()
        Me.cmdMainCopyLeft = New System.Windows.Forms.Button()
        Me.lblMainBeams = New System.Windows.Forms.Label()
        Me.cboxMainBeams = New System.Windows.Forms.ComboBox()
        Me.lblTopFlangeWidth = New System.Windows.Forms.Label()
        Me.txtTopFlangeWidth = New System.Windows.Forms.TextBox()
        Me.lblBottomFlangeWidth = New System.Windows.Forms.Label()
        Me.lblTopFlangeThickness = New System.Windows.Forms.Label()
        Me.txtWebThickness = New System.Windows.Forms.TextBox()
        Me.txtSlabThicknessAtCL = New System.Windows.Forms.TextBox()
        Me.txtBottomFlangeWidth = New System.Windows.Forms.TextBox()
        Me.txtTopFlangeThickness = New System.Windows.Forms.TextBox()
        Me.lblWebThickness = New System.Windows.Forms.Label()
        Me.lblSlabThicknessAtCL = New System.Windows.Forms.Label()
        Me.lblBottomFlangeThickness = New System.Windows.Forms.Label()
        Me.lblWebHeight = New System.Windows.Forms.Label()
        Me.txtWebHeight = New System.Windows.Forms.TextBox()
        Me.txtBottomFlangeThickness = New System.Windows.Forms.TextBox()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.cmdRightCopyLeft = New System.Windows.Forms.Button()
        Me.lblRightTopFlangeWidth = New System.Windows.Forms.Label()
        Me.txtRightTopFlangeWidth = New System.Windows.Forms.TextBox()
        Me.lblRightTopFlangeThickness = New System.Windows.Forms.Label()
        Me.txtRightSlabThicknessAtCL = New System.Windows.Forms.TextBox()
        Me.txtRightTopFlangeThickness = New System.Windows.Forms.TextBox()
        Me.lblRightSlabThicknessAtCL = New System.Windows.Forms.Label()
        Me.lblRightWebHeight = New System.Windows.Forms.Label()
        Me.txtRightBottomFlangeThickness = New System.Windows.Forms.TextBox()
        Me.txtRightWebHeight = New System.Windows.Forms.TextBox()
        Me.lblRightBottomFlangeThickness = New System.Windows.Forms.Label()
        Me.lblRightWebThickness = New System.Windows.Forms.Label()
        Me.txtRightBottomFlangeWidth = New System.Windows.Forms.TextBox()
        Me.txtRightWebThickness = New System.Windows.Forms.TextBox()
        Me.lblRightBottomFlangeWidth = New System.Windows.Forms.Label()
        Me.lblRightFasciaBeam = New System.Windows.Forms.Label()
        Me.cboxRightFasciaBeam = New System.Windows.Forms.ComboBox()
        Me.txtRightBeamOffset = New System.Windows.Forms.TextBox()
        Me.Label24 = New System.Windows.Forms.Label()
        Me.rbSteelGirder = New System.Windows.Forms.RadioButton()
        Me.rbAASHTO = New System.Windows.Forms.RadioButton()
        Me.rbFLBulbT = New System.Windows.Forms.RadioButton()
        Me.tabPageDraw = New System.Windows.Forms.TabControl()
        Me.tbPageSlab = New System.Windows.Forms.TabPage()
        Me.txtDeckWidth = New System.Windows.Forms.TextBox()
        Me.Label47 = New System.Windows.Forms.Label()
        Me.lblToolTip = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.txtUniformDeckSlope = New System.Windows.Forms.TextBox()
        Me.GroupBox7 = New System.Windows.Forms.GroupBox()
        Me.Label25 = New System.Windows.Forms.Label()
        Me.cboxRightSidewalkCurb = New System.Windows.Forms.ComboBox()
        Me.txtRightCoping = New System.Windows.Forms.TextBox()
        Me.txtRightDeckSlope = New System.Windows.Forms.TextBox()
        Me.txtRightSidewalkSlope = New System.Windows.Forms.TextBox()
        Me.txtRightCurb = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.cboxRightPedBikeRailing = New System.Windows.Forms.ComboBox()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.cboxRightTrafficBarrier = New System.Windows.Forms.ComboBox()
        Me.Label46 = New System.Windows.Forms.Label()
        Me.Label49 = New System.Windows.Forms.Label()
        Me.Label45 = New System.Windows.Forms.Label()
        Me.Label48 = New System.Windows.Forms.Label()
        Me.txtSlabThickness = New System.Windows.Forms.TextBox()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.GroupBox8 = New System.Windows.Forms.GroupBox()
        Me.cboxMedianBarrier = New System.Windows.Forms.ComboBox()
        Me.cbDrawMedian = New System.Windows.Forms.CheckBox()
        Me.Label52 = New System.Windows.Forms.Label()
        Me.Label55 = New System.Windows.Forms.Label()
        Me.txtMedianLocation = New System.Windows.Forms.TextBox()
        Me.Label54 = New System.Windows.Forms.Label()
        Me.cboxTrafficSeparator = New System.Windows.Forms.ComboBox()
        Me.txtPGL = New System.Windows.Forms.TextBox()
        Me.Label42 = New System.Windows.Forms.Label()
        Me.cbUniformSlope = New System.Windows.Forms.CheckBox()
        Me.GroupBox6 = New System.Windows.Forms.GroupBox()
        Me.Label22 = New System.Windows.Forms.Label()
        Me.cboxLeftSidewalkCurb = New System.Windows.Forms.ComboBox()
        Me.txtLeftCoping = New System.Windows.Forms.TextBox()
        Me.txtLeftSidewalkSlope = New System.Windows.Forms.TextBox()
        Me.txtLeftDeckSlope = New System.Windows.Forms.TextBox()
        Me.txtLeftCurb = New System.Windows.Forms.TextBox()
        Me.Label44 = New System.Windows.Forms.Label()
        Me.cboxLeftPedBikeRailing = New System.Windows.Forms.ComboBox()
        Me.Label43 = New System.Windows.Forms.Label()
        Me.cboxLeftTrafficBarrier = New System.Windows.Forms.ComboBox()
        Me.Label41 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.pbSlab = New System.Windows.Forms.PictureBox()
        Me.tbPageReinforcing = New System.Windows.Forms.TabPage()
        Me.gbDiaphragmReinforcing = New System.Windows.Forms.GroupBox()
        Me.Label67 = New System.Windows.Forms.Label()
        Me.Label66 = New System.Windows.Forms.Label()
        Me.Label65 = New System.Windows.Forms.Label()
        Me.txtInsertBarLength = New System.Windows.Forms.TextBox()
        Me.cbDiaprhagmType = New System.Windows.Forms.CheckBox()
        Me.cbDrawDiaphragmConcrete = New System.Windows.Forms.CheckBox()
        Me.txtDiaphragmBottomCover = New System.Windows.Forms.TextBox()
        Me.Label20 = New System.Windows.Forms.Label()
        Me.txtSkewAngle = New System.Windows.Forms.TextBox()
        Me.Label19 = New System.Windows.Forms.Label()
        Me.cbDrawDiaphragmReinforcing = New System.Windows.Forms.CheckBox()
        Me.txtDiaphragmVerticalSpacing = New System.Windows.Forms.TextBox()
        Me.txtDiaphragmHorizontalSpacing = New System.Windows.Forms.TextBox()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.gbDistribution = New System.Windows.Forms.GroupBox()
        Me.lblDistribution2 = New System.Windows.Forms.Label()
        Me.txtDistributionSpacing = New System.Windows.Forms.TextBox()
        Me.lblDistributionSpacing = New System.Windows.Forms.Label()
        Me.rbDistributionProportionalSpacing = New System.Windows.Forms.RadioButton()
        Me.lblDistribution1 = New System.Windows.Forms.Label()
        Me.rbDistributionUniformSpacing = New System.Windows.Forms.RadioButton()
        Me.lblDistBarSize = New System.Windows.Forms.Label()
        Me.cboxReinforcingDistribution = New System.Windows.Forms.ComboBox()
        Me.gbContinuity = New System.Windows.Forms.GroupBox()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.cboxContinuityBarSize = New System.Windows.Forms.ComboBox()
        Me.cboxReinforcingContinuity = New System.Windows.Forms.ComboBox()
        Me.lblContinuity = New System.Windows.Forms.Label()
        Me.gbLongitudinal = New System.Windows.Forms.GroupBox()
        Me.cbCantileverBars = New System.Windows.Forms.CheckBox()
        Me.Label56 = New System.Windows.Forms.Label()
        Me.txtLeftCopingSteelCover = New System.Windows.Forms.TextBox()
        Me.Label57 = New System.Windows.Forms.Label()
        Me.txtRightCopingSteelCover = New System.Windows.Forms.TextBox()
        Me.rbLongitudinalNumberOfBars = New System.Windows.Forms.RadioButton()
        Me.rbLongitudinalBarSpacing = New System.Windows.Forms.RadioButton()
        Me.cboxLongitudinalBars = New System.Windows.Forms.ComboBox()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.txtReinforcingTemperature = New System.Windows.Forms.TextBox()
        Me.gbTransverse = New System.Windows.Forms.GroupBox()
        Me.Label50 = New System.Windows.Forms.Label()
        Me.txtLeftCopingCover = New System.Windows.Forms.TextBox()
        Me.Label53 = New System.Windows.Forms.Label()
        Me.txtRightCopingCover = New System.Windows.Forms.TextBox()
        Me.lblTop = New System.Windows.Forms.Label()
        Me.cboxReinforcingMain = New System.Windows.Forms.ComboBox()
        Me.txtReinforcingTopCover = New System.Windows.Forms.TextBox()
        Me.lblBottom = New System.Windows.Forms.Label()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.txtReinforcingBottomCover = New System.Windows.Forms.TextBox()
        Me.cbDrawDeckReinforcing = New System.Windows.Forms.CheckBox()
        Me.rbEmpirical = New System.Windows.Forms.RadioButton()
        Me.rbTraditional = New System.Windows.Forms.RadioButton()
        Me.tbPageLabels = New System.Windows.Forms.TabPage()
        Me.txtDistributionBarLabel = New System.Windows.Forms.TextBox()
        Me.txtLongitutinalBarLabel2 = New System.Windows.Forms.TextBox()
        Me.txtLongitutinalBarLabel = New System.Windows.Forms.TextBox()
        Me.txtTransverseBarLabel = New System.Windows.Forms.TextBox()
        Me.txtContinuityBarLabel = New System.Windows.Forms.TextBox()
        Me.txtContinuityBarQty = New System.Windows.Forms.TextBox()
        Me.txtLongBarQty = New System.Windows.Forms.TextBox()
        Me.txtCenterlineLabel = New System.Windows.Forms.TextBox()
        Me.txtSectionTitleLabel = New System.Windows.Forms.TextBox()
        Me.Label71 = New System.Windows.Forms.Label()
        Me.Label70 = New System.Windows.Forms.Label()
        Me.Label69 = New System.Windows.Forms.Label()
        Me.Label68 = New System.Windows.Forms.Label()
        Me.Label64 = New System.Windows.Forms.Label()
        Me.Label63 = New System.Windows.Forms.Label()
        Me.Label62 = New System.Windows.Forms.Label()
        Me.Label21 = New System.Windows.Forms.Label()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.cboxScale = New System.Windows.Forms.ComboBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.cbBeamDimensions = New System.Windows.Forms.CheckBox()
        Me.cbDeckDimensions = New System.Windows.Forms.CheckBox()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.cmdDGNFilename = New System.Windows.Forms.Button()
        Me.btnSeedFile = New System.Windows.Forms.Button()
        Me.txtDestinationPath = New System.Windows.Forms.TextBox()
        Me.cbSaveConfiguration = New System.Windows.Forms.CheckBox()
        Me.txtSeedFile = New System.Windows.Forms.TextBox()
        Me.Label60 = New System.Windows.Forms.Label()
        Me.Label61 = New System.Windows.Forms.Label()
        Me.btnUserConfig = New System.Windows.Forms.Button()
        Me.Label58 = New System.Windows.Forms.Label()
        Me.txtUserConfig = New System.Windows.Forms.TextBox()
        Me.txtUstation = New System.Windows.Forms.TextBox()
        Me.Label59 = New System.Windows.Forms.Label()
        Me.mtnUstationLocation = New System.Windows.Forms.Button()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.cboxSection = New System.Windows.Forms.ComboBox()
        Me.cboxDimensions = New System.Windows.Forms.ComboBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.cbRightRaisedSidewalk = New System.Windows.Forms.CheckBox()
        Me.cbLeftRaisedSidewalk = New System.Windows.Forms.CheckBox()
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip()
        Me.FileToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.OpenToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SaveToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SaveAsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ExitToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.MicroStationSettingsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.PreferenceFileLoctaToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmdExit = New System.Windows.Forms.Button()
        Me.cmdDraw = New System.Windows.Forms.Button()
        Me.SaveFileDialog1 = New System.Windows.Forms.SaveFileDialog()
        Me.Label51 = New System.Windows.Forms.Label()
        Me.JunkToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.Junk2ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.tbPageBeams.SuspendLayout()
        CType(Me.pbBeams, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gbBeamSpacing.SuspendLayout()
        Me.gbBeamDefinition.SuspendLayout()
        Me.tabPageBeam.SuspendLayout()
        Me.TabLeftBeamPage.SuspendLayout()
        Me.TabMainBeamPage.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        Me.tabPageDraw.SuspendLayout()
        Me.tbPageSlab.SuspendLayout()
        Me.GroupBox7.SuspendLayout()
        Me.GroupBox8.SuspendLayout()
        Me.GroupBox6.SuspendLayout()
        CType(Me.pbSlab, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tbPageReinforcing.SuspendLayout()
        Me.gbDiaphragmReinforcing.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.gbDistribution.SuspendLayout()
        Me.gbContinuity.SuspendLayout()
        Me.gbLongitudinal.SuspendLayout()
        Me.gbTransverse.SuspendLayout()
        Me.tbPageLabels.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.MenuStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'tbPageBeams
        '
        Me.tbPageBeams.Controls.Add(Me.cbFlatSlab)
        Me.tbPageBeams.Controls.Add(Me.lblBeamTooltip)
        Me.tbPageBeams.Controls.Add(Me.pbBeams)
        Me.tbPageBeams.Controls.Add(Me.gbBeamSpacing)
        Me.tbPageBeams.Controls.Add(Me.gbBeamDefinition)
        Me.tbPageBeams.Location = New System.Drawing.Point(4, 22)
        Me.tbPageBeams.Name = "tbPageBeams"
        Me.tbPageBeams.Size = New System.Drawing.Size(651, 509)
        Me.tbPageBeams.TabIndex = 2
        Me.tbPageBeams.Text = "Beams"
        Me.tbPageBeams.UseVisualStyleBackColor = True
        '
        'cbFlatSlab
        '
        Me.cbFlatSlab.AutoSize = True
        Me.cbFlatSlab.Location = New System.Drawing.Point(17, 12)
        Me.cbFlatSlab.Name = "cbFlatSlab"
        Me.cbFlatSlab.Size = New System.Drawing.Size(100, 17)
        Me.cbFlatSlab.TabIndex = 19
        Me.cbFlatSlab.Text = "Flat Slab Bridge"
        Me.cbFlatSlab.UseVisualStyleBackColor = True
        '
        'lblBeamTooltip
        '
        Me.lblBeamTooltip.AutoSize = True
        Me.lblBeamTooltip.Location = New System.Drawing.Point(289, 354)
        Me.lblBeamTooltip.Name = "lblBeamTooltip"
        Me.lblBeamTooltip.Size = New System.Drawing.Size(45, 13)
        Me.lblBeamTooltip.TabIndex = 18
        Me.lblBeamTooltip.Text = "Label50"
        '
        'pbBeams
        '
        Me.pbBeams.BackColor = System.Drawing.Color.Transparent
        Me.pbBeams.InitialImage = Nothing
        Me.pbBeams.Location = New System.Drawing.Point(288, 244)
        Me.pbBeams.Name = "pbBeams"
        Me.pbBeams.Size = New System.Drawing.Size(370, 107)
        Me.pbBeams.TabIndex = 17
        Me.pbBeams.TabStop = False
        '
        'gbBeamSpacing
        '
        Me.gbBeamSpacing.Controls.Add(Me.Label12)
        Me.gbBeamSpacing.Controls.Add(Me.txtBeamSpace15)
        Me.gbBeamSpacing.Controls.Add(Me.cbConstantBeamSpacing)
        Me.gbBeamSpacing.Controls.Add(Me.txtBeamSpace1)
        Me.gbBeamSpacing.Controls.Add(Me.Label34)
        Me.gbBeamSpacing.Controls.Add(Me.Label36)
        Me.gbBeamSpacing.Controls.Add(Me.txtBeamSpace7)
        Me.gbBeamSpacing.Controls.Add(Me.txtBeamSpace6)
        Me.gbBeamSpacing.Controls.Add(Me.txtBeamSpace14)
        Me.gbBeamSpacing.Controls.Add(Me.Label33)
        Me.gbBeamSpacing.Controls.Add(Me.Label35)
        Me.gbBeamSpacing.Controls.Add(Me.Label37)
        Me.gbBeamSpacing.Controls.Add(Me.txtBeamSpace8)
        Me.gbBeamSpacing.Controls.Add(Me.txtBeamSpace5)
        Me.gbBeamSpacing.Controls.Add(Me.txtBeamSpace13)
        Me.gbBeamSpacing.Controls.Add(Me.Label32)
        Me.gbBeamSpacing.Controls.Add(Me.Label30)
        Me.gbBeamSpacing.Controls.Add(Me.Label38)
        Me.gbBeamSpacing.Controls.Add(Me.txtBeamSpace9)
        Me.gbBeamSpacing.Controls.Add(Me.Label26)
        Me.gbBeamSpacing.Controls.Add(Me.txtBeamSpace4)
        Me.gbBeamSpacing.Controls.Add(Me.txtNumberOfBeams)
        Me.gbBeamSpacing.Controls.Add(Me.Label23)
        Me.gbBeamSpacing.Controls.Add(Me.txtBeamSpace12)
        Me.gbBeamSpacing.Controls.Add(Me.Label31)
        Me.gbBeamSpacing.Controls.Add(Me.Label27)
        Me.gbBeamSpacing.Controls.Add(Me.Label29)
        Me.gbBeamSpacing.Controls.Add(Me.Label39)
        Me.gbBeamSpacing.Controls.Add(Me.txtBeamSpace10)
        Me.gbBeamSpacing.Controls.Add(Me.txtBeamSpace2)
        Me.gbBeamSpacing.Controls.Add(Me.txtBeamSpace3)
        Me.gbBeamSpacing.Controls.Add(Me.txtBeamSpace11)
        Me.gbBeamSpacing.Controls.Add(Me.Label40)
        Me.gbBeamSpacing.Controls.Add(Me.Label28)
        Me.gbBeamSpacing.Location = New System.Drawing.Point(303, 12)
        Me.gbBeamSpacing.Name = "gbBeamSpacing"
        Me.gbBeamSpacing.Size = New System.Drawing.Size(337, 218)
        Me.gbBeamSpacing.TabIndex = 13
        Me.gbBeamSpacing.TabStop = False
        Me.gbBeamSpacing.Text = "Beam Spacing"
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.ForeColor = System.Drawing.Color.Red
        Me.Label12.Location = New System.Drawing.Point(18, 176)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(255, 26)
        Me.Label12.TabIndex = 41
        Me.Label12.Text = "First beam offset is measured from left coping" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Beam Spacings are measured in feet fr" & _
            "om left to right"
        '
        'txtBeamSpace15
        '
        Me.txtBeamSpace15.Enabled = False
        Me.txtBeamSpace15.Location = New System.Drawing.Point(269, 143)
        Me.txtBeamSpace15.Name = "txtBeamSpace15"
        Me.txtBeamSpace15.Size = New System.Drawing.Size(58, 20)
        Me.txtBeamSpace15.TabIndex = 40
        Me.txtBeamSpace15.Text = "0.000"
        '
        'cbConstantBeamSpacing
        '
        Me.cbConstantBeamSpacing.AutoSize = True
        Me.cbConstantBeamSpacing.Checked = True
        Me.cbConstantBeamSpacing.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cbConstantBeamSpacing.Location = New System.Drawing.Point(18, 19)
        Me.cbConstantBeamSpacing.Name = "cbConstantBeamSpacing"
        Me.cbConstantBeamSpacing.Size = New System.Drawing.Size(140, 17)
        Me.cbConstantBeamSpacing.TabIndex = 12
        Me.cbConstantBeamSpacing.Text = "Constant Beam Spacing"
        Me.cbConstantBeamSpacing.UseVisualStyleBackColor = True
        '
        'txtBeamSpace1
        '
        Me.txtBeamSpace1.Enabled = False
        Me.txtBeamSpace1.Location = New System.Drawing.Point(45, 44)
        Me.txtBeamSpace1.Name = "txtBeamSpace1"
        Me.txtBeamSpace1.Size = New System.Drawing.Size(58, 20)
        Me.txtBeamSpace1.TabIndex = 12
        Me.txtBeamSpace1.Text = "0.000"
        '
        'Label34
        '
        Me.Label34.AutoSize = True
        Me.Label34.Location = New System.Drawing.Point(126, 73)
        Me.Label34.Name = "Label34"
        Me.Label34.Size = New System.Drawing.Size(20, 13)
        Me.Label34.TabIndex = 23
        Me.Label34.Text = "#7"
        '
        'Label36
        '
        Me.Label36.AutoSize = True
        Me.Label36.Location = New System.Drawing.Point(239, 148)
        Me.Label36.Name = "Label36"
        Me.Label36.Size = New System.Drawing.Size(26, 13)
        Me.Label36.TabIndex = 39
        Me.Label36.Text = "#15"
        '
        'txtBeamSpace7
        '
        Me.txtBeamSpace7.Enabled = False
        Me.txtBeamSpace7.Location = New System.Drawing.Point(156, 68)
        Me.txtBeamSpace7.Name = "txtBeamSpace7"
        Me.txtBeamSpace7.Size = New System.Drawing.Size(58, 20)
        Me.txtBeamSpace7.TabIndex = 24
        Me.txtBeamSpace7.Text = "0.000"
        '
        'txtBeamSpace6
        '
        Me.txtBeamSpace6.Enabled = False
        Me.txtBeamSpace6.Location = New System.Drawing.Point(156, 44)
        Me.txtBeamSpace6.Name = "txtBeamSpace6"
        Me.txtBeamSpace6.Size = New System.Drawing.Size(58, 20)
        Me.txtBeamSpace6.TabIndex = 22
        Me.txtBeamSpace6.Text = "0.000"
        '
        'txtBeamSpace14
        '
        Me.txtBeamSpace14.Enabled = False
        Me.txtBeamSpace14.Location = New System.Drawing.Point(269, 118)
        Me.txtBeamSpace14.Name = "txtBeamSpace14"
        Me.txtBeamSpace14.Size = New System.Drawing.Size(58, 20)
        Me.txtBeamSpace14.TabIndex = 38
        Me.txtBeamSpace14.Text = "0.000"
        '
        'Label33
        '
        Me.Label33.AutoSize = True
        Me.Label33.Location = New System.Drawing.Point(126, 98)
        Me.Label33.Name = "Label33"
        Me.Label33.Size = New System.Drawing.Size(20, 13)
        Me.Label33.TabIndex = 25
        Me.Label33.Text = "#8"
        '
        'Label35
        '
        Me.Label35.AutoSize = True
        Me.Label35.Location = New System.Drawing.Point(126, 49)
        Me.Label35.Name = "Label35"
        Me.Label35.Size = New System.Drawing.Size(20, 13)
        Me.Label35.TabIndex = 21
        Me.Label35.Text = "#6"
        '
        'Label37
        '
        Me.Label37.AutoSize = True
        Me.Label37.Location = New System.Drawing.Point(239, 123)
        Me.Label37.Name = "Label37"
        Me.Label37.Size = New System.Drawing.Size(26, 13)
        Me.Label37.TabIndex = 37
        Me.Label37.Text = "#14"
        '
        'txtBeamSpace8
        '
        Me.txtBeamSpace8.Enabled = False
        Me.txtBeamSpace8.Location = New System.Drawing.Point(156, 93)
        Me.txtBeamSpace8.Name = "txtBeamSpace8"
        Me.txtBeamSpace8.Size = New System.Drawing.Size(58, 20)
        Me.txtBeamSpace8.TabIndex = 26
        Me.txtBeamSpace8.Text = "0.000"
        '
        'txtBeamSpace5
        '
        Me.txtBeamSpace5.Enabled = False
        Me.txtBeamSpace5.Location = New System.Drawing.Point(45, 143)
        Me.txtBeamSpace5.Name = "txtBeamSpace5"
        Me.txtBeamSpace5.Size = New System.Drawing.Size(58, 20)
        Me.txtBeamSpace5.TabIndex = 20
        Me.txtBeamSpace5.Text = "0.000"
        '
        'txtBeamSpace13
        '
        Me.txtBeamSpace13.Enabled = False
        Me.txtBeamSpace13.Location = New System.Drawing.Point(269, 93)
        Me.txtBeamSpace13.Name = "txtBeamSpace13"
        Me.txtBeamSpace13.Size = New System.Drawing.Size(58, 20)
        Me.txtBeamSpace13.TabIndex = 36
        Me.txtBeamSpace13.Text = "0.000"
        '
        'Label32
        '
        Me.Label32.AutoSize = True
        Me.Label32.Location = New System.Drawing.Point(126, 123)
        Me.Label32.Name = "Label32"
        Me.Label32.Size = New System.Drawing.Size(20, 13)
        Me.Label32.TabIndex = 27
        Me.Label32.Text = "#9"
        '
        'Label30
        '
        Me.Label30.AutoSize = True
        Me.Label30.Location = New System.Drawing.Point(15, 148)
        Me.Label30.Name = "Label30"
        Me.Label30.Size = New System.Drawing.Size(20, 13)
        Me.Label30.TabIndex = 19
        Me.Label30.Text = "#5"
        '
        'Label38
        '
        Me.Label38.AutoSize = True
        Me.Label38.Location = New System.Drawing.Point(239, 98)
        Me.Label38.Name = "Label38"
        Me.Label38.Size = New System.Drawing.Size(26, 13)
        Me.Label38.TabIndex = 35
        Me.Label38.Text = "#13"
        '
        'txtBeamSpace9
        '
        Me.txtBeamSpace9.Enabled = False
        Me.txtBeamSpace9.Location = New System.Drawing.Point(156, 118)
        Me.txtBeamSpace9.Name = "txtBeamSpace9"
        Me.txtBeamSpace9.Size = New System.Drawing.Size(58, 20)
        Me.txtBeamSpace9.TabIndex = 28
        Me.txtBeamSpace9.Text = "0.000"
        '
        'Label26
        '
        Me.Label26.AutoSize = True
        Me.Label26.Location = New System.Drawing.Point(15, 49)
        Me.Label26.Name = "Label26"
        Me.Label26.Size = New System.Drawing.Size(20, 13)
        Me.Label26.TabIndex = 11
        Me.Label26.Text = "#1"
        '
        'txtBeamSpace4
        '
        Me.txtBeamSpace4.Enabled = False
        Me.txtBeamSpace4.Location = New System.Drawing.Point(45, 118)
        Me.txtBeamSpace4.Name = "txtBeamSpace4"
        Me.txtBeamSpace4.Size = New System.Drawing.Size(58, 20)
        Me.txtBeamSpace4.TabIndex = 18
        Me.txtBeamSpace4.Text = "0.000"
        '
        'txtNumberOfBeams
        '
        Me.txtNumberOfBeams.Location = New System.Drawing.Point(255, 18)
        Me.txtNumberOfBeams.Name = "txtNumberOfBeams"
        Me.txtNumberOfBeams.Size = New System.Drawing.Size(72, 20)
        Me.txtNumberOfBeams.TabIndex = 5
        Me.txtNumberOfBeams.Text = "0"
        '
        'Label23
        '
        Me.Label23.AutoSize = True
        Me.Label23.Location = New System.Drawing.Point(182, 19)
        Me.Label23.Name = "Label23"
        Me.Label23.Size = New System.Drawing.Size(61, 13)
        Me.Label23.TabIndex = 4
        Me.Label23.Text = "# of Beams"
        '
        'txtBeamSpace12
        '
        Me.txtBeamSpace12.Enabled = False
        Me.txtBeamSpace12.Location = New System.Drawing.Point(269, 68)
        Me.txtBeamSpace12.Name = "txtBeamSpace12"
        Me.txtBeamSpace12.Size = New System.Drawing.Size(58, 20)
        Me.txtBeamSpace12.TabIndex = 34
        Me.txtBeamSpace12.Text = "0.000"
        '
        'Label31
        '
        Me.Label31.AutoSize = True
        Me.Label31.Location = New System.Drawing.Point(119, 148)
        Me.Label31.Name = "Label31"
        Me.Label31.Size = New System.Drawing.Size(26, 13)
        Me.Label31.TabIndex = 29
        Me.Label31.Text = "#10"
        '
        'Label27
        '
        Me.Label27.AutoSize = True
        Me.Label27.Location = New System.Drawing.Point(15, 73)
        Me.Label27.Name = "Label27"
        Me.Label27.Size = New System.Drawing.Size(20, 13)
        Me.Label27.TabIndex = 13
        Me.Label27.Text = "#2"
        '
        'Label29
        '
        Me.Label29.AutoSize = True
        Me.Label29.Location = New System.Drawing.Point(15, 123)
        Me.Label29.Name = "Label29"
        Me.Label29.Size = New System.Drawing.Size(20, 13)
        Me.Label29.TabIndex = 17
        Me.Label29.Text = "#4"
        '
        'Label39
        '
        Me.Label39.AutoSize = True
        Me.Label39.Location = New System.Drawing.Point(239, 73)
        Me.Label39.Name = "Label39"
        Me.Label39.Size = New System.Drawing.Size(26, 13)
        Me.Label39.TabIndex = 33
        Me.Label39.Text = "#12"
        '
        'txtBeamSpace10
        '
        Me.txtBeamSpace10.Enabled = False
        Me.txtBeamSpace10.Location = New System.Drawing.Point(156, 143)
        Me.txtBeamSpace10.Name = "txtBeamSpace10"
        Me.txtBeamSpace10.Size = New System.Drawing.Size(58, 20)
        Me.txtBeamSpace10.TabIndex = 30
        Me.txtBeamSpace10.Text = "0.000"
        '
        'txtBeamSpace2
        '
        Me.txtBeamSpace2.Enabled = False
        Me.txtBeamSpace2.Location = New System.Drawing.Point(45, 68)
        Me.txtBeamSpace2.Name = "txtBeamSpace2"
        Me.txtBeamSpace2.Size = New System.Drawing.Size(58, 20)
        Me.txtBeamSpace2.TabIndex = 14
        Me.txtBeamSpace2.Text = "0.000"
        '
        'txtBeamSpace3
        '
        Me.txtBeamSpace3.Enabled = False
        Me.txtBeamSpace3.Location = New System.Drawing.Point(45, 93)
        Me.txtBeamSpace3.Name = "txtBeamSpace3"
        Me.txtBeamSpace3.Size = New System.Drawing.Size(58, 20)
        Me.txtBeamSpace3.TabIndex = 16
        Me.txtBeamSpace3.Text = "0.000"
        '
        'txtBeamSpace11
        '
        Me.txtBeamSpace11.Enabled = False
        Me.txtBeamSpace11.Location = New System.Drawing.Point(269, 44)
        Me.txtBeamSpace11.Name = "txtBeamSpace11"
        Me.txtBeamSpace11.Size = New System.Drawing.Size(58, 20)
        Me.txtBeamSpace11.TabIndex = 32
        Me.txtBeamSpace11.Text = "0.000"
        '
        'Label40
        '
        Me.Label40.AutoSize = True
        Me.Label40.Location = New System.Drawing.Point(239, 49)
        Me.Label40.Name = "Label40"
        Me.Label40.Size = New System.Drawing.Size(26, 13)
        Me.Label40.TabIndex = 31
        Me.Label40.Text = "#11"
        '
        'Label28
        '
        Me.Label28.AutoSize = True
        Me.Label28.Location = New System.Drawing.Point(15, 98)
        Me.Label28.Name = "Label28"
        Me.Label28.Size = New System.Drawing.Size(20, 13)
        Me.Label28.TabIndex = 15
        Me.Label28.Text = "#3"
        '
        'gbBeamDefinition
        '
        Me.gbBeamDefinition.Controls.Add(Me.cbDrawBeam)
        Me.gbBeamDefinition.Controls.Add(Me.tabPageBeam)
        Me.gbBeamDefinition.Controls.Add(Me.rbSteelGirder)
        Me.gbBeamDefinition.Controls.Add(Me.rbAASHTO)
        Me.gbBeamDefinition.Location = New System.Drawing.Point(8, 35)
        Me.gbBeamDefinition.Name = "gbBeamDefinition"
        Me.gbBeamDefinition.Size = New System.Drawing.Size(275, 399)
        Me.gbBeamDefinition.TabIndex = 1
        Me.gbBeamDefinition.TabStop = False
        Me.gbBeamDefinition.Text = "Beam/Girder Definition"
        '
        'cbDrawBeam
        '
        Me.cbDrawBeam.AutoSize = True
        Me.cbDrawBeam.Location = New System.Drawing.Point(9, 19)
        Me.cbDrawBeam.Name = "cbDrawBeam"
        Me.cbDrawBeam.Size = New System.Drawing.Size(86, 17)
        Me.cbDrawBeam.TabIndex = 3
        Me.cbDrawBeam.Text = "Draw Beams"
        Me.cbDrawBeam.UseVisualStyleBackColor = True
        '
        'tabPageBeam
        '
        Me.tabPageBeam.Controls.Add(Me.TabLeftBeamPage)
        Me.tabPageBeam.Controls.Add(Me.TabMainBeamPage)
        Me.tabPageBeam.Controls.Add(Me.TabPage2)
        Me.tabPageBeam.Location = New System.Drawing.Point(9, 76)
        Me.tabPageBeam.Name = "tabPageBeam"
        Me.tabPageBeam.SelectedIndex = 0
        Me.tabPageBeam.Size = New System.Drawing.Size(266, 317)
        Me.tabPageBeam.TabIndex = 2
        '
        'TabLeftBeamPage
        '
        Me.TabLeftBeamPage.Controls.Add(Me.lblLeftTopFlangeWidth)
        Me.TabLeftBeamPage.Controls.Add(Me.txtLeftTopFlangeWidth)
        Me.TabLeftBeamPage.Controls.Add(Me.lblLeftTopFlangeThickness)
        Me.TabLeftBeamPage.Controls.Add(Me.txtLeftSlabThicknessAtCL)
        Me.TabLeftBeamPage.Controls.Add(Me.txtLeftTopFlangeThickness)
        Me.TabLeftBeamPage.Controls.Add(Me.lblLeftSlabThicknessAtCL)
        Me.TabLeftBeamPage.Controls.Add(Me.lblLeftWebHeight)
        Me.TabLeftBeamPage.Controls.Add(Me.txtLeftBottomFlangeThickness)
        Me.TabLeftBeamPage.Controls.Add(Me.txtLeftWebHeight)
        Me.TabLeftBeamPage.Controls.Add(Me.lblLeftBottomFlangeThickness)
        Me.TabLeftBeamPage.Controls.Add(Me.lblLeftWebThickness)
        Me.TabLeftBeamPage.Controls.Add(Me.txtLeftBottomFlangeWidth)
        Me.TabLeftBeamPage.Controls.Add(Me.txtLeftWebThickness)
        Me.TabLeftBeamPage.Controls.Add(Me.lblLeftBottomFlangeWidth)
        Me.TabLeftBeamPage.Controls.Add(Me.cboxLeftFasciaBeam)
        Me.TabLeftBeamPage.Controls.Add(Me.lblLeftFasciaBeam)
        Me.TabLeftBeamPage.Controls.Add(Me.txtFirstBeamOffset)
        Me.TabLeftBeamPage.Controls.Add(Me.txtLeftBeamOffset)
        Me.TabLeftBeamPage.Location = New System.Drawing.Point(4, 22)
        Me.TabLeftBeamPage.Name = "TabLeftBeamPage"
        Me.TabLeftBeamPage.Padding = New System.Windows.Forms.Padding(3)
        Me.TabLeftBeamPage.Size = New System.Drawing.Size(258, 291)
        Me.TabLeftBeamPage.TabIndex = 0
        Me.TabLeftBeamPage.Text = "Left Beam"
        Me.TabLeftBeamPage.UseVisualStyleBackColor = True
        '
        'lblLeftTopFlangeWidth
        '
        Me.lblLeftTopFlangeWidth.AutoSize = True
        Me.lblLeftTopFlangeWidth.Location = New System.Drawing.Point(7, 109)
        Me.lblLeftTopFlangeWidth.Name = "lblLeftTopFlangeWidth"
        Me.lblLeftTopFlangeWidth.Size = New System.Drawing.Size(107, 13)
        Me.lblLeftTopFlangeWidth.TabIndex = 26
        Me.lblLeftTopFlangeWidth.Text = "Top Flange Width (ft)"
        '
        'txtLeftTopFlangeWidth
        '
        Me.txtLeftTopFlangeWidth.Location = New System.Drawing.Point(166, 102)
        Me.txtLeftTopFlangeWidth.Name = "txtLeftTopFlangeWidth"
        Me.txtLeftTopFlangeWidth.Size = New System.Drawing.Size(72, 20)
        Me.txtLeftTopFlangeWidth.TabIndex = 3
        '
        'lblLeftTopFlangeThickness
        '
        Me.lblLeftTopFlangeThickness.AutoSize = True
        Me.lblLeftTopFlangeThickness.Location = New System.Drawing.Point(7, 134)
        Me.lblLeftTopFlangeThickness.Name = "lblLeftTopFlangeThickness"
        Me.lblLeftTopFlangeThickness.Size = New System.Drawing.Size(130, 13)
        Me.lblLeftTopFlangeThickness.TabIndex = 28
        Me.lblLeftTopFlangeThickness.Text = "Top Flange Thickness (in)"
        '
        'txtLeftSlabThicknessAtCL
        '
        Me.txtLeftSlabThicknessAtCL.Location = New System.Drawing.Point(166, 77)
        Me.txtLeftSlabThicknessAtCL.Name = "txtLeftSlabThicknessAtCL"
        Me.txtLeftSlabThicknessAtCL.Size = New System.Drawing.Size(72, 20)
        Me.txtLeftSlabThicknessAtCL.TabIndex = 2
        '
        'txtLeftTopFlangeThickness
        '
        Me.txtLeftTopFlangeThickness.Location = New System.Drawing.Point(166, 128)
        Me.txtLeftTopFlangeThickness.Name = "txtLeftTopFlangeThickness"
        Me.txtLeftTopFlangeThickness.Size = New System.Drawing.Size(72, 20)
        Me.txtLeftTopFlangeThickness.TabIndex = 4
        '
        'lblLeftSlabThicknessAtCL
        '
        Me.lblLeftSlabThicknessAtCL.AutoSize = True
        Me.lblLeftSlabThicknessAtCL.Location = New System.Drawing.Point(7, 84)
        Me.lblLeftSlabThicknessAtCL.Name = "lblLeftSlabThicknessAtCL"
        Me.lblLeftSlabThicknessAtCL.Size = New System.Drawing.Size(153, 13)
        Me.lblLeftSlabThicknessAtCL.TabIndex = 38
        Me.lblLeftSlabThicknessAtCL.Text = "Slab Thickness @CL Girder (ft)"
        '
        'lblLeftWebHeight
        '
        Me.lblLeftWebHeight.AutoSize = True
        Me.lblLeftWebHeight.Location = New System.Drawing.Point(7, 162)
        Me.lblLeftWebHeight.Name = "lblLeftWebHeight"
        Me.lblLeftWebHeight.Size = New System.Drawing.Size(79, 13)
        Me.lblLeftWebHeight.TabIndex = 30
        Me.lblLeftWebHeight.Text = "Web Height (ft)"
        '
        'txtLeftBottomFlangeThickness
        '
        Me.txtLeftBottomFlangeThickness.Location = New System.Drawing.Point(166, 233)
        Me.txtLeftBottomFlangeThickness.Name = "txtLeftBottomFlangeThickness"
        Me.txtLeftBottomFlangeThickness.Size = New System.Drawing.Size(72, 20)
        Me.txtLeftBottomFlangeThickness.TabIndex = 8
        '
        'txtLeftWebHeight
        '
        Me.txtLeftWebHeight.Location = New System.Drawing.Point(166, 157)
        Me.txtLeftWebHeight.Name = "txtLeftWebHeight"
        Me.txtLeftWebHeight.Size = New System.Drawing.Size(72, 20)
        Me.txtLeftWebHeight.TabIndex = 5
        '
        'lblLeftBottomFlangeThickness
        '
        Me.lblLeftBottomFlangeThickness.AutoSize = True
        Me.lblLeftBottomFlangeThickness.Location = New System.Drawing.Point(7, 236)
        Me.lblLeftBottomFlangeThickness.Name = "lblLeftBottomFlangeThickness"
        Me.lblLeftBottomFlangeThickness.Size = New System.Drawing.Size(144, 13)
        Me.lblLeftBottomFlangeThickness.TabIndex = 36
        Me.lblLeftBottomFlangeThickness.Text = "Bottom Flange Thickness (in)"
        '
        'lblLeftWebThickness
        '
        Me.lblLeftWebThickness.AutoSize = True
        Me.lblLeftWebThickness.Location = New System.Drawing.Point(7, 186)
        Me.lblLeftWebThickness.Name = "lblLeftWebThickness"
        Me.lblLeftWebThickness.Size = New System.Drawing.Size(99, 13)
        Me.lblLeftWebThickness.TabIndex = 32
        Me.lblLeftWebThickness.Text = "Web Thickness (in)"
        '
        'txtLeftBottomFlangeWidth
        '
        Me.txtLeftBottomFlangeWidth.Location = New System.Drawing.Point(166, 207)
        Me.txtLeftBottomFlangeWidth.Name = "txtLeftBottomFlangeWidth"
        Me.txtLeftBottomFlangeWidth.Size = New System.Drawing.Size(72, 20)
        Me.txtLeftBottomFlangeWidth.TabIndex = 7
        '
        'txtLeftWebThickness
        '
        Me.txtLeftWebThickness.Location = New System.Drawing.Point(166, 183)
        Me.txtLeftWebThickness.Name = "txtLeftWebThickness"
        Me.txtLeftWebThickness.Size = New System.Drawing.Size(72, 20)
        Me.txtLeftWebThickness.TabIndex = 6
        '
        'lblLeftBottomFlangeWidth
        '
        Me.lblLeftBottomFlangeWidth.AutoSize = True
        Me.lblLeftBottomFlangeWidth.Location = New System.Drawing.Point(7, 210)
        Me.lblLeftBottomFlangeWidth.Name = "lblLeftBottomFlangeWidth"
        Me.lblLeftBottomFlangeWidth.Size = New System.Drawing.Size(121, 13)
        Me.lblLeftBottomFlangeWidth.TabIndex = 34
        Me.lblLeftBottomFlangeWidth.Text = "Bottom Flange Width (ft)"
        '
        'cboxLeftFasciaBeam
        '
        Me.cboxLeftFasciaBeam.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboxLeftFasciaBeam.FormattingEnabled = True
        Me.cboxLeftFasciaBeam.Location = New System.Drawing.Point(119, 18)
        Me.cboxLeftFasciaBeam.Name = "cboxLeftFasciaBeam"
        Me.cboxLeftFasciaBeam.Size = New System.Drawing.Size(101, 21)
        Me.cboxLeftFasciaBeam.TabIndex = 0
        '
        'lblLeftFasciaBeam
        '
        Me.lblLeftFasciaBeam.AutoSize = True
        Me.lblLeftFasciaBeam.Location = New System.Drawing.Point(7, 26)
        Me.lblLeftFasciaBeam.Name = "lblLeftFasciaBeam"
        Me.lblLeftFasciaBeam.Size = New System.Drawing.Size(93, 13)
        Me.lblLeftFasciaBeam.TabIndex = 0
        Me.lblLeftFasciaBeam.Text = "Left Exterior Beam"
        '
        'txtFirstBeamOffset
        '
        Me.txtFirstBeamOffset.AutoSize = True
        Me.txtFirstBeamOffset.Location = New System.Drawing.Point(7, 52)
        Me.txtFirstBeamOffset.Name = "txtFirstBeamOffset"
        Me.txtFirstBeamOffset.Size = New System.Drawing.Size(101, 13)
        Me.txtFirstBeamOffset.TabIndex = 2
        Me.txtFirstBeamOffset.Text = "Left Beam Offset (ft)"
        '
        'txtLeftBeamOffset
        '
        Me.txtLeftBeamOffset.Location = New System.Drawing.Point(119, 45)
        Me.txtLeftBeamOffset.Name = "txtLeftBeamOffset"
        Me.txtLeftBeamOffset.Size = New System.Drawing.Size(101, 20)
        Me.txtLeftBeamOffset.TabIndex = 1
        '
        'TabMainBeamPage
        '
        Me.TabMainBeamPage.Controls.Add(Me.cmdMainCopyLeft)
        Me.TabMainBeamPage.Controls.Add(Me.lblMainBeams)
        Me.TabMainBeamPage.Controls.Add(Me.cboxMainBeams)
        Me.TabMainBeamPage.Controls.Add(Me.lblTopFlangeWidth)
        Me.TabMainBeamPage.Controls.Add(Me.txtTopFlangeWidth)
        Me.TabMainBeamPage.Controls.Add(Me.lblBottomFlangeWidth)
        Me.TabMainBeamPage.Controls.Add(Me.lblTopFlangeThickness)
        Me.TabMainBeamPage.Controls.Add(Me.txtWebThickness)
        Me.TabMainBeamPage.Controls.Add(Me.txtSlabThicknessAtCL)
        Me.TabMainBeamPage.Controls.Add(Me.txtBottomFlangeWidth)
        Me.TabMainBeamPage.Controls.Add(Me.txtTopFlangeThickness)
        Me.TabMainBeamPage.Controls.Add(Me.lblWebThickness)
        Me.TabMainBeamPage.Controls.Add(Me.lblSlabThicknessAtCL)
        Me.TabMainBeamPage.Controls.Add(Me.lblBottomFlangeThickness)
        Me.TabMainBeamPage.Controls.Add(Me.lblWebHeight)
        Me.TabMainBeamPage.Controls.Add(Me.txtWebHeight)
        Me.TabMainBeamPage.Controls.Add(Me.txtBottomFlangeThickness)
        Me.TabMainBeamPage.Location = New System.Drawing.Point(4, 22)
        Me.TabMainBeamPage.Name = "TabMainBeamPage"
        Me.TabMainBeamPage.Padding = New System.Windows.Forms.Padding(3)
        Me.TabMainBeamPage.Size = New System.Drawing.Size(258, 291)
        Me.TabMainBeamPage.TabIndex = 1
        Me.TabMainBeamPage.Text = "Main Beams"
        Me.TabMainBeamPage.UseVisualStyleBackColor = True
        '
        'cmdMainCopyLeft
        '
        Me.cmdMainCopyLeft.Location = New System.Drawing.Point(146, 264)
        Me.cmdMainCopyLeft.Name = "cmdMainCopyLeft"
        Me.cmdMainCopyLeft.Size = New System.Drawing.Size(92, 21)
        Me.cmdMainCopyLeft.TabIndex = 43
        Me.cmdMainCopyLeft.Text = "Copy Left Girder"
        Me.cmdMainCopyLeft.UseVisualStyleBackColor = True
        '
        'lblMainBeams
        '
        Me.lblMainBeams.AutoSize = True
        Me.lblMainBeams.Location = New System.Drawing.Point(7, 26)
        Me.lblMainBeams.Name = "lblMainBeams"
        Me.lblMainBeams.Size = New System.Drawing.Size(74, 13)
        Me.lblMainBeams.TabIndex = 1
        Me.lblMainBeams.Text = "Interior Beams"
        '
        'cboxMainBeams
        '
        Me.cboxMainBeams.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboxMainBeams.FormattingEnabled = True
        Me.cboxMainBeams.Location = New System.Drawing.Point(119, 18)
        Me.cboxMainBeams.Name = "cboxMainBeams"
        Me.cboxMainBeams.Size = New System.Drawing.Size(101, 21)
        Me.cboxMainBeams.TabIndex = 0
        '
        'lblTopFlangeWidth
        '
        Me.lblTopFlangeWidth.AutoSize = True
        Me.lblTopFlangeWidth.Location = New System.Drawing.Point(7, 109)
        Me.lblTopFlangeWidth.Name = "lblTopFlangeWidth"
        Me.lblTopFlangeWidth.Size = New System.Drawing.Size(107, 13)
        Me.lblTopFlangeWidth.TabIndex = 12
        Me.lblTopFlangeWidth.Text = "Top Flange Width (ft)"
        '
        'txtTopFlangeWidth
        '
        Me.txtTopFlangeWidth.Location = New System.Drawing.Point(166, 105)
        Me.txtTopFlangeWidth.Name = "txtTopFlangeWidth"
        Me.txtTopFlangeWidth.Size = New System.Drawing.Size(72, 20)
        Me.txtTopFlangeWidth.TabIndex = 13
        '
        'lblBottomFlangeWidth
        '
        Me.lblBottomFlangeWidth.AutoSize = True
        Me.lblBottomFlangeWidth.Location = New System.Drawing.Point(7, 210)
        Me.lblBottomFlangeWidth.Name = "lblBottomFlangeWidth"
        Me.lblBottomFlangeWidth.Size = New System.Drawing.Size(121, 13)
        Me.lblBottomFlangeWidth.TabIndex = 20
        Me.lblBottomFlangeWidth.Text = "Bottom Flange Width (ft)"
        '
        'lblTopFlangeThickness
        '
        Me.lblTopFlangeThickness.AutoSize = True
        Me.lblTopFlangeThickness.Location = New System.Drawing.Point(7, 134)
        Me.lblTopFlangeThickness.Name = "lblTopFlangeThickness"
        Me.lblTopFlangeThickness.Size = New System.Drawing.Size(130, 13)
        Me.lblTopFlangeThickness.TabIndex = 14
        Me.lblTopFlangeThickness.Text = "Top Flange Thickness (in)"
        '
        'txtWebThickness
        '
        Me.txtWebThickness.Location = New System.Drawing.Point(166, 185)
        Me.txtWebThickness.Name = "txtWebThickness"
        Me.txtWebThickness.Size = New System.Drawing.Size(72, 20)
        Me.txtWebThickness.TabIndex = 19
        '
        'txtSlabThicknessAtCL
        '
        Me.txtSlabThicknessAtCL.Location = New System.Drawing.Point(166, 76)
        Me.txtSlabThicknessAtCL.Name = "txtSlabThicknessAtCL"
        Me.txtSlabThicknessAtCL.Size = New System.Drawing.Size(72, 20)
        Me.txtSlabThicknessAtCL.TabIndex = 25
        '
        'txtBottomFlangeWidth
        '
        Me.txtBottomFlangeWidth.Location = New System.Drawing.Point(166, 207)
        Me.txtBottomFlangeWidth.Name = "txtBottomFlangeWidth"
        Me.txtBottomFlangeWidth.Size = New System.Drawing.Size(72, 20)
        Me.txtBottomFlangeWidth.TabIndex = 21
        '
        'txtTopFlangeThickness
        '
        Me.txtTopFlangeThickness.Location = New System.Drawing.Point(166, 131)
        Me.txtTopFlangeThickness.Name = "txtTopFlangeThickness"
        Me.txtTopFlangeThickness.Size = New System.Drawing.Size(72, 20)
        Me.txtTopFlangeThickness.TabIndex = 15
        '
        'lblWebThickness
        '
        Me.lblWebThickness.AutoSize = True
        Me.lblWebThickness.Location = New System.Drawing.Point(7, 186)
        Me.lblWebThickness.Name = "lblWebThickness"
        Me.lblWebThickness.Size = New System.Drawing.Size(99, 13)
        Me.lblWebThickness.TabIndex = 18
        Me.lblWebThickness.Text = "Web Thickness (in)"
        '
        'lblSlabThicknessAtCL
        '
        Me.lblSlabThicknessAtCL.AutoSize = True
        Me.lblSlabThicknessAtCL.Location = New System.Drawing.Point(7, 84)
        Me.lblSlabThicknessAtCL.Name = "lblSlabThicknessAtCL"
        Me.lblSlabThicknessAtCL.Size = New System.Drawing.Size(153, 13)
        Me.lblSlabThicknessAtCL.TabIndex = 24
        Me.lblSlabThicknessAtCL.Text = "Slab Thickness @CL Girder (ft)"
        '
        'lblBottomFlangeThickness
        '
        Me.lblBottomFlangeThickness.AutoSize = True
        Me.lblBottomFlangeThickness.Location = New System.Drawing.Point(7, 236)
        Me.lblBottomFlangeThickness.Name = "lblBottomFlangeThickness"
        Me.lblBottomFlangeThickness.Size = New System.Drawing.Size(144, 13)
        Me.lblBottomFlangeThickness.TabIndex = 22
        Me.lblBottomFlangeThickness.Text = "Bottom Flange Thickness (in)"
        '
        'lblWebHeight
        '
        Me.lblWebHeight.AutoSize = True
        Me.lblWebHeight.Location = New System.Drawing.Point(7, 162)
        Me.lblWebHeight.Name = "lblWebHeight"
        Me.lblWebHeight.Size = New System.Drawing.Size(79, 13)
        Me.lblWebHeight.TabIndex = 16
        Me.lblWebHeight.Text = "Web Height (ft)"
        '
        'txtWebHeight
        '
        Me.txtWebHeight.Location = New System.Drawing.Point(166, 160)
        Me.txtWebHeight.Name = "txtWebHeight"
        Me.txtWebHeight.Size = New System.Drawing.Size(72, 20)
        Me.txtWebHeight.TabIndex = 17
        '
        'txtBottomFlangeThickness
        '
        Me.txtBottomFlangeThickness.Location = New System.Drawing.Point(166, 233)
        Me.txtBottomFlangeThickness.Name = "txtBottomFlangeThickness"
        Me.txtBottomFlangeThickness.Size = New System.Drawing.Size(72, 20)
        Me.txtBottomFlangeThickness.TabIndex = 23
        '
        'TabPage2
        '
        Me.TabPage2.Controls.Add(Me.cmdRightCopyLeft)
        Me.TabPage2.Controls.Add(Me.lblRightTopFlangeWidth)
        Me.TabPage2.Controls.Add(Me.txtRightTopFlangeWidth)
        Me.TabPage2.Controls.Add(Me.lblRightTopFlangeThickness)
        Me.TabPage2.Controls.Add(Me.txtRightSlabThicknessAtCL)
        Me.TabPage2.Controls.Add(Me.txtRightTopFlangeThickness)
        Me.TabPage2.Controls.Add(Me.lblRightSlabThicknessAtCL)
        Me.TabPage2.Controls.Add(Me.lblRightWebHeight)
        Me.TabPage2.Controls.Add(Me.txtRightBottomFlangeThickness)
        Me.TabPage2.Controls.Add(Me.txtRightWebHeight)
        Me.TabPage2.Controls.Add(Me.lblRightBottomFlangeThickness)
        Me.TabPage2.Controls.Add(Me.lblRightWebThickness)
        Me.TabPage2.Controls.Add(Me.txtRightBottomFlangeWidth)
        Me.TabPage2.Controls.Add(Me.txtRightWebThickness)
        Me.TabPage2.Controls.Add(Me.lblRightBottomFlangeWidth)
        Me.TabPage2.Controls.Add(Me.lblRightFasciaBeam)
        Me.TabPage2.Controls.Add(Me.cboxRightFasciaBeam)
        Me.TabPage2.Controls.Add(Me.txtRightBeamOffset)
        Me.TabPage2.Controls.Add(Me.Label24)
        Me.TabPage2.Location = New System.Drawing.Point(4, 22)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Size = New System.Drawing.Size(258, 291)
        Me.TabPage2.TabIndex = 2
        Me.TabPage2.Text = "Right Beam"
        Me.TabPage2.UseVisualStyleBackColor = True
        '
        'cmdRightCopyLeft
        '
        Me.cmdRightCopyLeft.Location = New System.Drawing.Point(146, 267)
        Me.cmdRightCopyLeft.Name = "cmdRightCopyLeft"
        Me.cmdRightCopyLeft.Size = New System.Drawing.Size(92, 21)
        Me.cmdRightCopyLeft.TabIndex = 42
        Me.cmdRightCopyLeft.Text = "Copy Left Girder"
        Me.cmdRightCopyLeft.UseVisualStyleBackColor = True
        '
        'lblRightTopFlangeWidth
        '
        Me.lblRightTopFlangeWidth.AutoSize = True
        Me.lblRightTopFlangeWidth.Location = New System.Drawing.Point(8, 109)
        Me.lblRightTopFlangeWidth.Name = "lblRightTopFlangeWidth"
        Me.lblRightTopFlangeWidth.Size = New System.Drawing.Size(107, 13)
        Me.lblRightTopFlangeWidth.TabIndex = 28
        Me.lblRightTopFlangeWidth.Text = "Top Flange Width (ft)"
        '
        'txtRightTopFlangeWidth
        '
        Me.txtRightTopFlangeWidth.Location = New System.Drawing.Point(166, 102)
        Me.txtRightTopFlangeWidth.Name = "txtRightTopFlangeWidth"
        Me.txtRightTopFlangeWidth.Size = New System.Drawing.Size(72, 20)
        Me.txtRightTopFlangeWidth.TabIndex = 29
        '
        'lblRightTopFlangeThickness
        '
        Me.lblRightTopFlangeThickness.AutoSize = True
        Me.lblRightTopFlangeThickness.Location = New System.Drawing.Point(8, 134)
        Me.lblRightTopFlangeThickness.Name = "lblRightTopFlangeThickness"
        Me.lblRightTopFlangeThickness.Size = New System.Drawing.Size(130, 13)
        Me.lblRightTopFlangeThickness.TabIndex = 30
        Me.lblRightTopFlangeThickness.Text = "Top Flange Thickness (in)"
        '
        'txtRightSlabThicknessAtCL
        '
        Me.txtRightSlabThicknessAtCL.Location = New System.Drawing.Point(166, 77)
        Me.txtRightSlabThicknessAtCL.Name = "txtRightSlabThicknessAtCL"
        Me.txtRightSlabThicknessAtCL.Size = New System.Drawing.Size(72, 20)
        Me.txtRightSlabThicknessAtCL.TabIndex = 41
        '
        'txtRightTopFlangeThickness
        '
        Me.txtRightTopFlangeThickness.Location = New System.Drawing.Point(166, 129)
        Me.txtRightTopFlangeThickness.Name = "txtRightTopFlangeThickness"
        Me.txtRightTopFlangeThickness.Size = New System.Drawing.Size(72, 20)
        Me.txtRightTopFlangeThickness.TabIndex = 31
        '
        'lblRightSlabThicknessAtCL
        '
        Me.lblRightSlabThicknessAtCL.AutoSize = True
        Me.lblRightSlabThicknessAtCL.Location = New System.Drawing.Point(7, 84)
        Me.lblRightSlabThicknessAtCL.Name = "lblRightSlabThicknessAtCL"
        Me.lblRightSlabThicknessAtCL.Size = New System.Drawing.Size(153, 13)
        Me.lblRightSlabThicknessAtCL.TabIndex = 40
        Me.lblRightSlabThicknessAtCL.Text = "Slab Thickness @CL Girder (ft)"
        '
        'lblRightWebHeight
        '
        Me.lblRightWebHeight.AutoSize = True
        Me.lblRightWebHeight.Location = New System.Drawing.Point(8, 162)
        Me.lblRightWebHeight.Name = "lblRightWebHeight"
        Me.lblRightWebHeight.Size = New System.Drawing.Size(79, 13)
        Me.lblRightWebHeight.TabIndex = 32
        Me.lblRightWebHeight.Text = "Web Height (ft)"
        '
        'txtRightBottomFlangeThickness
        '
        Me.txtRightBottomFlangeThickness.Location = New System.Drawing.Point(166, 231)
        Me.txtRightBottomFlangeThickness.Name = "txtRightBottomFlangeThickness"
        Me.txtRightBottomFlangeThickness.Size = New System.Drawing.Size(72, 20)
        Me.txtRightBottomFlangeThickness.TabIndex = 39
        '
        'txtRightWebHeight
        '
        Me.txtRightWebHeight.Location = New System.Drawing.Point(166, 158)
        Me.txtRightWebHeight.Name = "txtRightWebHeight"
        Me.txtRightWebHeight.Size = New System.Drawing.Size(72, 20)
        Me.txtRightWebHeight.TabIndex = 33
        '
        'lblRightBottomFlangeThickness
        '
        Me.lblRightBottomFlangeThickness.AutoSize = True
        Me.lblRightBottomFlangeThickness.Location = New System.Drawing.Point(8, 236)
        Me.lblRightBottomFlangeThickness.Name = "lblRightBottomFlangeThickness"
        Me.lblRightBottomFlangeThickness.Size = New System.Drawing.Size(144, 13)
        Me.lblRightBottomFlangeThickness.TabIndex = 38
        Me.lblRightBottomFlangeThickness.Text = "Bottom Flange Thickness (in)"
        '
        'lblRightWebThickness
        '
        Me.lblRightWebThickness.AutoSize = True
        Me.lblRightWebThickness.Location = New System.Drawing.Point(8, 186)
        Me.lblRightWebThickness.Name = "lblRightWebThickness"
        Me.lblRightWebThickness.Size = New System.Drawing.Size(99, 13)
        Me.lblRightWebThickness.TabIndex = 34
        Me.lblRightWebThickness.Text = "Web Thickness (in)"
        '
        'txtRightBottomFlangeWidth
        '
        Me.txtRightBottomFlangeWidth.Location = New System.Drawing.Point(166, 205)
        Me.txtRightBottomFlangeWidth.Name = "txtRightBottomFlangeWidth"
        Me.txtRightBottomFlangeWidth.Size = New System.Drawing.Size(72, 20)
        Me.txtRightBottomFlangeWidth.TabIndex = 37
        '
        'txtRightWebThickness
        '
        Me.txtRightWebThickness.Location = New System.Drawing.Point(166, 183)
        Me.txtRightWebThickness.Name = "txtRightWebThickness"
        Me.txtRightWebThickness.Size = New System.Drawing.Size(72, 20)
        Me.txtRightWebThickness.TabIndex = 35
        '
        'lblRightBottomFlangeWidth
        '
        Me.lblRightBottomFlangeWidth.AutoSize = True
        Me.lblRightBottomFlangeWidth.Location = New System.Drawing.Point(8, 210)
        Me.lblRightBottomFlangeWidth.Name = "lblRightBottomFlangeWidth"
        Me.lblRightBottomFlangeWidth.Size = New System.Drawing.Size(121, 13)
        Me.lblRightBottomFlangeWidth.TabIndex = 36
        Me.lblRightBottomFlangeWidth.Text = "Bottom Flange Width (ft)"
        '
        'lblRightFasciaBeam
        '
        Me.lblRightFasciaBeam.AutoSize = True
        Me.lblRightFasciaBeam.Location = New System.Drawing.Point(7, 26)
        Me.lblRightFasciaBeam.Name = "lblRightFasciaBeam"
        Me.lblRightFasciaBeam.Size = New System.Drawing.Size(97, 13)
        Me.lblRightFasciaBeam.TabIndex = 9
        Me.lblRightFasciaBeam.Text = "Right ExteriorBeam"
        '
        'cboxRightFasciaBeam
        '
        Me.cboxRightFasciaBeam.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboxRightFasciaBeam.FormattingEnabled = True
        Me.cboxRightFasciaBeam.Location = New System.Drawing.Point(119, 18)
        Me.cboxRightFasciaBeam.Name = "cboxRightFasciaBeam"
        Me.cboxRightFasciaBeam.Size = New System.Drawing.Size(101, 21)
        Me.cboxRightFasciaBeam.TabIndex = 8
        '
        'txtRightBeamOffset
        '
        Me.txtRightBeamOffset.Location = New System.Drawing.Point(119, 45)
        Me.txtRightBeamOffset.Name = "txtRightBeamOffset"
        Me.txtRightBeamOffset.Size = New System.Drawing.Size(101, 20)
        Me.txtRightBeamOffset.TabIndex = 27
        '
        'Label24
        '
        Me.Label24.AutoSize = True
        Me.Label24.Location = New System.Drawing.Point(7, 52)
        Me.Label24.Name = "Label24"
        Me.Label24.Size = New System.Drawing.Size(108, 13)
        Me.Label24.TabIndex = 26
        Me.Label24.Text = "Right Beam Offset (ft)"
        '
        'rbSteelGirder
        '
        Me.rbSteelGirder.AutoSize = True
        Me.rbSteelGirder.Location = New System.Drawing.Point(132, 44)
        Me.rbSteelGirder.Name = "rbSteelGirder"
        Me.rbSteelGirder.Size = New System.Drawing.Size(80, 17)
        Me.rbSteelGirder.TabIndex = 1
        Me.rbSteelGirder.TabStop = True
        Me.rbSteelGirder.Text = "Steel Girder"
        Me.rbSteelGirder.UseVisualStyleBackColor = True
        '
        'rbAASHTO
        '
        Me.rbAASHTO.AutoSize = True
        Me.rbAASHTO.Checked = True
        Me.rbAASHTO.Location = New System.Drawing.Point(132, 19)
        Me.rbAASHTO.Name = "rbAASHTO"
        Me.rbAASHTO.Size = New System.Drawing.Size(71, 17)
        Me.rbAASHTO.TabIndex = 0
        Me.rbAASHTO.TabStop = True
        Me.rbAASHTO.Text = "Concrete "
        Me.rbAASHTO.UseVisualStyleBackColor = True
        '
        'rbFLBulbT
        '
        Me.rbFLBulbT.AutoSize = True
        Me.rbFLBulbT.Checked = True
        Me.rbFLBulbT.Location = New System.Drawing.Point(60, 582)
        Me.rbFLBulbT.Name = "rbFLBulbT"
        Me.rbFLBulbT.Size = New System.Drawing.Size(71, 17)
        Me.rbFLBulbT.TabIndex = 2
        Me.rbFLBulbT.TabStop = True
        Me.rbFLBulbT.Text = "FL Bulb-T"
        Me.rbFLBulbT.UseVisualStyleBackColor = True
        Me.rbFLBulbT.Visible = False
        '
        'tabPageDraw
        '
        Me.tabPageDraw.Controls.Add(Me.tbPageSlab)
        Me.tabPageDraw.Controls.Add(Me.tbPageBeams)
        Me.tabPageDraw.Controls.Add(Me.tbPageReinforcing)
        Me.tabPageDraw.Controls.Add(Me.tbPageLabels)
        Me.tabPageDraw.Controls.Add(Me.TabPage1)
        Me.tabPageDraw.Location = New System.Drawing.Point(0, 27)
        Me.tabPageDraw.Name = "tabPageDraw"
        Me.tabPageDraw.SelectedIndex = 0
        Me.tabPageDraw.Size = New System.Drawing.Size(659, 535)
        Me.tabPageDraw.TabIndex = 1
        '
        'tbPageSlab
        '
        Me.tbPageSlab.Controls.Add(Me.txtDeckWidth)
        Me.tbPageSlab.Controls.Add(Me.Label47)
        Me.tbPageSlab.Controls.Add(Me.lblToolTip)
        Me.tbPageSlab.Controls.Add(Me.Label4)
        Me.tbPageSlab.Controls.Add(Me.txtUniformDeckSlope)
        Me.tbPageSlab.Controls.Add(Me.GroupBox7)
        Me.tbPageSlab.Controls.Add(Me.txtSlabThickness)
        Me.tbPageSlab.Controls.Add(Me.Label13)
        Me.tbPageSlab.Controls.Add(Me.GroupBox8)
        Me.tbPageSlab.Controls.Add(Me.txtPGL)
        Me.tbPageSlab.Controls.Add(Me.Label42)
        Me.tbPageSlab.Controls.Add(Me.cbUniformSlope)
        Me.tbPageSlab.Controls.Add(Me.GroupBox6)
        Me.tbPageSlab.Controls.Add(Me.pbSlab)
        Me.tbPageSlab.Location = New System.Drawing.Point(4, 22)
        Me.tbPageSlab.Name = "tbPageSlab"
        Me.tbPageSlab.Padding = New System.Windows.Forms.Padding(3)
        Me.tbPageSlab.Size = New System.Drawing.Size(651, 509)
        Me.tbPageSlab.TabIndex = 0
        Me.tbPageSlab.Text = "Slab"
        Me.tbPageSlab.UseVisualStyleBackColor = True
        '
        'txtDeckWidth
        '
        Me.txtDeckWidth.Location = New System.Drawing.Point(377, 11)
        Me.txtDeckWidth.Name = "txtDeckWidth"
        Me.txtDeckWidth.Size = New System.Drawing.Size(68, 20)
        Me.txtDeckWidth.TabIndex = 19
        '
        'Label47
        '
        Me.Label47.AutoSize = True
        Me.Label47.Location = New System.Drawing.Point(260, 18)
        Me.Label47.Name = "Label47"
        Me.Label47.Size = New System.Drawing.Size(64, 13)
        Me.Label47.TabIndex = 18
        Me.Label47.Text = "Deck Width"
        '
        'lblToolTip
        '
        Me.lblToolTip.AutoSize = True
        Me.lblToolTip.Location = New System.Drawing.Point(262, 421)
        Me.lblToolTip.Name = "lblToolTip"
        Me.lblToolTip.Size = New System.Drawing.Size(0, 13)
        Me.lblToolTip.TabIndex = 17
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.841584!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.ForeColor = System.Drawing.Color.Red
        Me.Label4.Location = New System.Drawing.Point(3, 446)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(365, 13)
        Me.Label4.TabIndex = 15
        Me.Label4.Text = "Slopes - positive rises up left to right, negative falls left to right"
        '
        'txtUniformDeckSlope
        '
        Me.txtUniformDeckSlope.BackColor = System.Drawing.SystemColors.Window
        Me.txtUniformDeckSlope.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtUniformDeckSlope.Location = New System.Drawing.Point(155, 10)
        Me.txtUniformDeckSlope.Name = "txtUniformDeckSlope"
        Me.txtUniformDeckSlope.Size = New System.Drawing.Size(68, 20)
        Me.txtUniformDeckSlope.TabIndex = 1
        '
        'GroupBox7
        '
        Me.GroupBox7.Controls.Add(Me.Label25)
        Me.GroupBox7.Controls.Add(Me.cboxRightSidewalkCurb)
        Me.GroupBox7.Controls.Add(Me.txtRightCoping)
        Me.GroupBox7.Controls.Add(Me.txtRightDeckSlope)
        Me.GroupBox7.Controls.Add(Me.txtRightSidewalkSlope)
        Me.GroupBox7.Controls.Add(Me.txtRightCurb)
        Me.GroupBox7.Controls.Add(Me.Label2)
        Me.GroupBox7.Controls.Add(Me.cboxRightPedBikeRailing)
        Me.GroupBox7.Controls.Add(Me.Label14)
        Me.GroupBox7.Controls.Add(Me.cboxRightTrafficBarrier)
        Me.GroupBox7.Controls.Add(Me.Label46)
        Me.GroupBox7.Controls.Add(Me.Label49)
        Me.GroupBox7.Controls.Add(Me.Label45)
        Me.GroupBox7.Controls.Add(Me.Label48)
        Me.GroupBox7.Location = New System.Drawing.Point(263, 63)
        Me.GroupBox7.Name = "GroupBox7"
        Me.GroupBox7.Size = New System.Drawing.Size(251, 234)
        Me.GroupBox7.TabIndex = 12
        Me.GroupBox7.TabStop = False
        Me.GroupBox7.Text = "Right Deck"
        '
        'Label25
        '
        Me.Label25.AutoSize = True
        Me.Label25.Location = New System.Drawing.Point(5, 155)
        Me.Label25.Name = "Label25"
        Me.Label25.Size = New System.Drawing.Size(88, 13)
        Me.Label25.TabIndex = 12
        Me.Label25.Text = "Sidewalk Buildup"
        '
        'cboxRightSidewalkCurb
        '
        Me.cboxRightSidewalkCurb.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboxRightSidewalkCurb.FormattingEnabled = True
        Me.cboxRightSidewalkCurb.Location = New System.Drawing.Point(111, 149)
        Me.cboxRightSidewalkCurb.Name = "cboxRightSidewalkCurb"
        Me.cboxRightSidewalkCurb.Size = New System.Drawing.Size(129, 21)
        Me.cboxRightSidewalkCurb.TabIndex = 11
        '
        'txtRightCoping
        '
        Me.txtRightCoping.Location = New System.Drawing.Point(112, 100)
        Me.txtRightCoping.Name = "txtRightCoping"
        Me.txtRightCoping.Size = New System.Drawing.Size(115, 20)
        Me.txtRightCoping.TabIndex = 4
        '
        'txtRightDeckSlope
        '
        Me.txtRightDeckSlope.Location = New System.Drawing.Point(112, 46)
        Me.txtRightDeckSlope.Name = "txtRightDeckSlope"
        Me.txtRightDeckSlope.Size = New System.Drawing.Size(115, 20)
        Me.txtRightDeckSlope.TabIndex = 5
        '
        'txtRightSidewalkSlope
        '
        Me.txtRightSidewalkSlope.Location = New System.Drawing.Point(112, 125)
        Me.txtRightSidewalkSlope.Name = "txtRightSidewalkSlope"
        Me.txtRightSidewalkSlope.Size = New System.Drawing.Size(115, 20)
        Me.txtRightSidewalkSlope.TabIndex = 2
        '
        'txtRightCurb
        '
        Me.txtRightCurb.Location = New System.Drawing.Point(114, 21)
        Me.txtRightCurb.Name = "txtRightCurb"
        Me.txtRightCurb.Size = New System.Drawing.Size(115, 20)
        Me.txtRightCurb.TabIndex = 0
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(6, 178)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(87, 13)
        Me.Label2.TabIndex = 8
        Me.Label2.Text = "Ped/Bike Railing"
        '
        'cboxRightPedBikeRailing
        '
        Me.cboxRightPedBikeRailing.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboxRightPedBikeRailing.FormattingEnabled = True
        Me.cboxRightPedBikeRailing.Location = New System.Drawing.Point(112, 172)
        Me.cboxRightPedBikeRailing.Name = "cboxRightPedBikeRailing"
        Me.cboxRightPedBikeRailing.Size = New System.Drawing.Size(129, 21)
        Me.cboxRightPedBikeRailing.TabIndex = 3
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.Location = New System.Drawing.Point(6, 79)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(71, 13)
        Me.Label14.TabIndex = 6
        Me.Label14.Text = "Gutter Railing"
        '
        'cboxRightTrafficBarrier
        '
        Me.cboxRightTrafficBarrier.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboxRightTrafficBarrier.FormattingEnabled = True
        Me.cboxRightTrafficBarrier.Location = New System.Drawing.Point(112, 72)
        Me.cboxRightTrafficBarrier.Name = "cboxRightTrafficBarrier"
        Me.cboxRightTrafficBarrier.Size = New System.Drawing.Size(129, 21)
        Me.cboxRightTrafficBarrier.TabIndex = 1
        '
        'Label46
        '
        Me.Label46.AutoSize = True
        Me.Label46.Location = New System.Drawing.Point(6, 131)
        Me.Label46.Name = "Label46"
        Me.Label46.Size = New System.Drawing.Size(106, 13)
        Me.Label46.TabIndex = 3
        Me.Label46.Text = "Sidewalk Slope (ft/ft)"
        '
        'Label49
        '
        Me.Label49.AutoSize = True
        Me.Label49.Location = New System.Drawing.Point(6, 28)
        Me.Label49.Name = "Label49"
        Me.Label49.Size = New System.Drawing.Size(95, 13)
        Me.Label49.TabIndex = 0
        Me.Label49.Text = "Gutter Location (ft)"
        '
        'Label45
        '
        Me.Label45.AutoSize = True
        Me.Label45.Location = New System.Drawing.Point(6, 105)
        Me.Label45.Name = "Label45"
        Me.Label45.Size = New System.Drawing.Size(99, 13)
        Me.Label45.TabIndex = 4
        Me.Label45.Text = "Coping Location (ft)"
        '
        'Label48
        '
        Me.Label48.AutoSize = True
        Me.Label48.Location = New System.Drawing.Point(6, 54)
        Me.Label48.Name = "Label48"
        Me.Label48.Size = New System.Drawing.Size(89, 13)
        Me.Label48.TabIndex = 1
        Me.Label48.Text = "Deck Slope (ft/ft)"
        '
        'txtSlabThickness
        '
        Me.txtSlabThickness.Location = New System.Drawing.Point(155, 37)
        Me.txtSlabThickness.Name = "txtSlabThickness"
        Me.txtSlabThickness.Size = New System.Drawing.Size(68, 20)
        Me.txtSlabThickness.TabIndex = 2
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Location = New System.Drawing.Point(8, 40)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(142, 13)
        Me.Label13.TabIndex = 2
        Me.Label13.Text = "Slab Thickness Constant (in)"
        '
        'GroupBox8
        '
        Me.GroupBox8.Controls.Add(Me.cboxMedianBarrier)
        Me.GroupBox8.Controls.Add(Me.cbDrawMedian)
        Me.GroupBox8.Controls.Add(Me.Label52)
        Me.GroupBox8.Controls.Add(Me.Label55)
        Me.GroupBox8.Controls.Add(Me.txtMedianLocation)
        Me.GroupBox8.Controls.Add(Me.Label54)
        Me.GroupBox8.Controls.Add(Me.cboxTrafficSeparator)
        Me.GroupBox8.Location = New System.Drawing.Point(6, 303)
        Me.GroupBox8.Name = "GroupBox8"
        Me.GroupBox8.Size = New System.Drawing.Size(250, 131)
        Me.GroupBox8.TabIndex = 9
        Me.GroupBox8.TabStop = False
        Me.GroupBox8.Text = "Median"
        Me.GroupBox8.Visible = False
        '
        'cboxMedianBarrier
        '
        Me.cboxMedianBarrier.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboxMedianBarrier.FormattingEnabled = True
        Me.cboxMedianBarrier.Location = New System.Drawing.Point(106, 74)
        Me.cboxMedianBarrier.Name = "cboxMedianBarrier"
        Me.cboxMedianBarrier.Size = New System.Drawing.Size(124, 21)
        Me.cboxMedianBarrier.TabIndex = 2
        '
        'cbDrawMedian
        '
        Me.cbDrawMedian.AutoSize = True
        Me.cbDrawMedian.Location = New System.Drawing.Point(16, 22)
        Me.cbDrawMedian.Name = "cbDrawMedian"
        Me.cbDrawMedian.Size = New System.Drawing.Size(89, 17)
        Me.cbDrawMedian.TabIndex = 0
        Me.cbDrawMedian.Text = "Draw Median"
        Me.cbDrawMedian.UseVisualStyleBackColor = True
        '
        'Label52
        '
        Me.Label52.AutoSize = True
        Me.Label52.Location = New System.Drawing.Point(6, 50)
        Me.Label52.Name = "Label52"
        Me.Label52.Size = New System.Drawing.Size(63, 13)
        Me.Label52.TabIndex = 6
        Me.Label52.Text = "Location (ft)"
        '
        'Label55
        '
        Me.Label55.AutoSize = True
        Me.Label55.Location = New System.Drawing.Point(6, 80)
        Me.Label55.Name = "Label55"
        Me.Label55.Size = New System.Drawing.Size(75, 13)
        Me.Label55.TabIndex = 12
        Me.Label55.Text = "Median Barrier"
        '
        'txtMedianLocation
        '
        Me.txtMedianLocation.Location = New System.Drawing.Point(106, 47)
        Me.txtMedianLocation.Name = "txtMedianLocation"
        Me.txtMedianLocation.Size = New System.Drawing.Size(111, 20)
        Me.txtMedianLocation.TabIndex = 1
        '
        'Label54
        '
        Me.Label54.AutoSize = True
        Me.Label54.Location = New System.Drawing.Point(4, 107)
        Me.Label54.Name = "Label54"
        Me.Label54.Size = New System.Drawing.Size(86, 13)
        Me.Label54.TabIndex = 11
        Me.Label54.Text = "Traffic Separator"
        '
        'cboxTrafficSeparator
        '
        Me.cboxTrafficSeparator.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboxTrafficSeparator.FormattingEnabled = True
        Me.cboxTrafficSeparator.Location = New System.Drawing.Point(107, 101)
        Me.cboxTrafficSeparator.Name = "cboxTrafficSeparator"
        Me.cboxTrafficSeparator.Size = New System.Drawing.Size(123, 21)
        Me.cboxTrafficSeparator.TabIndex = 3
        '
        'txtPGL
        '
        Me.txtPGL.Location = New System.Drawing.Point(377, 37)
        Me.txtPGL.Name = "txtPGL"
        Me.txtPGL.Size = New System.Drawing.Size(68, 20)
        Me.txtPGL.TabIndex = 3
        '
        'Label42
        '
        Me.Label42.AutoSize = True
        Me.Label42.Location = New System.Drawing.Point(260, 40)
        Me.Label42.Name = "Label42"
        Me.Label42.Size = New System.Drawing.Size(87, 13)
        Me.Label42.TabIndex = 4
        Me.Label42.Text = "PGL Location (ft)"
        '
        'cbUniformSlope
        '
        Me.cbUniformSlope.AutoSize = True
        Me.cbUniformSlope.Location = New System.Drawing.Point(9, 13)
        Me.cbUniformSlope.Name = "cbUniformSlope"
        Me.cbUniformSlope.Size = New System.Drawing.Size(147, 17)
        Me.cbUniformSlope.TabIndex = 0
        Me.cbUniformSlope.Text = "Uniform Deck Slope (ft/ft)"
        Me.cbUniformSlope.UseVisualStyleBackColor = True
        '
        'GroupBox6
        '
        Me.GroupBox6.Controls.Add(Me.Label22)
        Me.GroupBox6.Controls.Add(Me.cboxLeftSidewalkCurb)
        Me.GroupBox6.Controls.Add(Me.txtLeftCoping)
        Me.GroupBox6.Controls.Add(Me.txtLeftSidewalkSlope)
        Me.GroupBox6.Controls.Add(Me.txtLeftDeckSlope)
        Me.GroupBox6.Controls.Add(Me.txtLeftCurb)
        Me.GroupBox6.Controls.Add(Me.Label44)
        Me.GroupBox6.Controls.Add(Me.cboxLeftPedBikeRailing)
        Me.GroupBox6.Controls.Add(Me.Label43)
        Me.GroupBox6.Controls.Add(Me.cboxLeftTrafficBarrier)
        Me.GroupBox6.Controls.Add(Me.Label41)
        Me.GroupBox6.Controls.Add(Me.Label5)
        Me.GroupBox6.Controls.Add(Me.Label1)
        Me.GroupBox6.Controls.Add(Me.Label3)
        Me.GroupBox6.Location = New System.Drawing.Point(6, 63)
        Me.GroupBox6.Name = "GroupBox6"
        Me.GroupBox6.Size = New System.Drawing.Size(250, 234)
        Me.GroupBox6.TabIndex = 5
        Me.GroupBox6.TabStop = False
        Me.GroupBox6.Text = "Left Deck"
        '
        'Label22
        '
        Me.Label22.AutoSize = True
        Me.Label22.Location = New System.Drawing.Point(7, 158)
        Me.Label22.Name = "Label22"
        Me.Label22.Size = New System.Drawing.Size(88, 13)
        Me.Label22.TabIndex = 10
        Me.Label22.Text = "Sidewalk Buildup"
        '
        'cboxLeftSidewalkCurb
        '
        Me.cboxLeftSidewalkCurb.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboxLeftSidewalkCurb.FormattingEnabled = True
        Me.cboxLeftSidewalkCurb.Location = New System.Drawing.Point(113, 152)
        Me.cboxLeftSidewalkCurb.Name = "cboxLeftSidewalkCurb"
        Me.cboxLeftSidewalkCurb.Size = New System.Drawing.Size(129, 21)
        Me.cboxLeftSidewalkCurb.TabIndex = 9
        '
        'txtLeftCoping
        '
        Me.txtLeftCoping.BackColor = System.Drawing.SystemColors.Window
        Me.txtLeftCoping.Location = New System.Drawing.Point(115, 99)
        Me.txtLeftCoping.Name = "txtLeftCoping"
        Me.txtLeftCoping.Size = New System.Drawing.Size(102, 20)
        Me.txtLeftCoping.TabIndex = 2
        '
        'txtLeftSidewalkSlope
        '
        Me.txtLeftSidewalkSlope.Location = New System.Drawing.Point(115, 125)
        Me.txtLeftSidewalkSlope.Name = "txtLeftSidewalkSlope"
        Me.txtLeftSidewalkSlope.Size = New System.Drawing.Size(102, 20)
        Me.txtLeftSidewalkSlope.TabIndex = 3
        '
        'txtLeftDeckSlope
        '
        Me.txtLeftDeckSlope.Location = New System.Drawing.Point(115, 48)
        Me.txtLeftDeckSlope.Name = "txtLeftDeckSlope"
        Me.txtLeftDeckSlope.Size = New System.Drawing.Size(102, 20)
        Me.txtLeftDeckSlope.TabIndex = 4
        '
        'txtLeftCurb
        '
        Me.txtLeftCurb.Location = New System.Drawing.Point(115, 22)
        Me.txtLeftCurb.Name = "txtLeftCurb"
        Me.txtLeftCurb.Size = New System.Drawing.Size(102, 20)
        Me.txtLeftCurb.TabIndex = 0
        '
        'Label44
        '
        Me.Label44.AutoSize = True
        Me.Label44.Location = New System.Drawing.Point(8, 186)
        Me.Label44.Name = "Label44"
        Me.Label44.Size = New System.Drawing.Size(87, 13)
        Me.Label44.TabIndex = 8
        Me.Label44.Text = "Ped/Bike Railing"
        '
        'cboxLeftPedBikeRailing
        '
        Me.cboxLeftPedBikeRailing.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboxLeftPedBikeRailing.FormattingEnabled = True
        Me.cboxLeftPedBikeRailing.Location = New System.Drawing.Point(115, 178)
        Me.cboxLeftPedBikeRailing.Name = "cboxLeftPedBikeRailing"
        Me.cboxLeftPedBikeRailing.Size = New System.Drawing.Size(129, 21)
        Me.cboxLeftPedBikeRailing.TabIndex = 4
        '
        'Label43
        '
        Me.Label43.AutoSize = True
        Me.Label43.Location = New System.Drawing.Point(8, 80)
        Me.Label43.Name = "Label43"
        Me.Label43.Size = New System.Drawing.Size(71, 13)
        Me.Label43.TabIndex = 6
        Me.Label43.Text = "Gutter Railing"
        '
        'cboxLeftTrafficBarrier
        '
        Me.cboxLeftTrafficBarrier.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboxLeftTrafficBarrier.FormattingEnabled = True
        Me.cboxLeftTrafficBarrier.Location = New System.Drawing.Point(115, 72)
        Me.cboxLeftTrafficBarrier.Name = "cboxLeftTrafficBarrier"
        Me.cboxLeftTrafficBarrier.Size = New System.Drawing.Size(129, 21)
        Me.cboxLeftTrafficBarrier.TabIndex = 1
        '
        'Label41
        '
        Me.Label41.AutoSize = True
        Me.Label41.Location = New System.Drawing.Point(8, 105)
        Me.Label41.Name = "Label41"
        Me.Label41.Size = New System.Drawing.Size(99, 13)
        Me.Label41.TabIndex = 4
        Me.Label41.Text = "Coping Location (ft)"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(8, 132)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(106, 13)
        Me.Label5.TabIndex = 3
        Me.Label5.Text = "Sidewalk Slope (ft/ft)"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(8, 28)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(95, 13)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Gutter Location (ft)"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(8, 54)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(89, 13)
        Me.Label3.TabIndex = 1
        Me.Label3.Text = "Deck Slope (ft/ft)"
        '
        'pbSlab
        '
        Me.pbSlab.BackColor = System.Drawing.Color.Transparent
        Me.pbSlab.InitialImage = Nothing
        Me.pbSlab.Location = New System.Drawing.Point(263, 303)
        Me.pbSlab.Name = "pbSlab"
        Me.pbSlab.Size = New System.Drawing.Size(370, 107)
        Me.pbSlab.TabIndex = 16
        Me.pbSlab.TabStop = False
        '
        'tbPageReinforcing
        '
        Me.tbPageReinforcing.Controls.Add(Me.gbDiaphragmReinforcing)
        Me.tbPageReinforcing.Controls.Add(Me.GroupBox1)
        Me.tbPageReinforcing.Location = New System.Drawing.Point(4, 22)
        Me.tbPageReinforcing.Name = "tbPageReinforcing"
        Me.tbPageReinforcing.Padding = New System.Windows.Forms.Padding(3)
        Me.tbPageReinforcing.Size = New System.Drawing.Size(651, 509)
        Me.tbPageReinforcing.TabIndex = 1
        Me.tbPageReinforcing.Text = "Reinforcing"
        Me.tbPageReinforcing.UseVisualStyleBackColor = True
        '
        'gbDiaphragmReinforcing
        '
        Me.gbDiaphragmReinforcing.Controls.Add(Me.Label67)
        Me.gbDiaphragmReinforcing.Controls.Add(Me.Label66)
        Me.gbDiaphragmReinforcing.Controls.Add(Me.Label65)
        Me.gbDiaphragmReinforcing.Controls.Add(Me.txtInsertBarLength)
        Me.gbDiaphragmReinforcing.Controls.Add(Me.cbDiaprhagmType)
        Me.gbDiaphragmReinforcing.Controls.Add(Me.cbDrawDiaphragmConcrete)
        Me.gbDiaphragmReinforcing.Controls.Add(Me.txtDiaphragmBottomCover)
        Me.gbDiaphragmReinforcing.Controls.Add(Me.Label20)
        Me.gbDiaphragmReinforcing.Controls.Add(Me.txtSkewAngle)
        Me.gbDiaphragmReinforcing.Controls.Add(Me.Label19)
        Me.gbDiaphragmReinforcing.Controls.Add(Me.cbDrawDiaphragmReinforcing)
        Me.gbDiaphragmReinforcing.Controls.Add(Me.txtDiaphragmVerticalSpacing)
        Me.gbDiaphragmReinforcing.Controls.Add(Me.txtDiaphragmHorizontalSpacing)
        Me.gbDiaphragmReinforcing.Controls.Add(Me.Label16)
        Me.gbDiaphragmReinforcing.Controls.Add(Me.Label15)
        Me.gbDiaphragmReinforcing.Location = New System.Drawing.Point(6, 390)
        Me.gbDiaphragmReinforcing.Name = "gbDiaphragmReinforcing"
        Me.gbDiaphragmReinforcing.Size = New System.Drawing.Size(575, 113)
        Me.gbDiaphragmReinforcing.TabIndex = 3
        Me.gbDiaphragmReinforcing.TabStop = False
        Me.gbDiaphragmReinforcing.Text = "Diaphragm Reinforcing"
        '
        'Label67
        '
        Me.Label67.AutoSize = True
        Me.Label67.Location = New System.Drawing.Point(392, 55)
        Me.Label67.Name = "Label67"
        Me.Label67.Size = New System.Drawing.Size(65, 13)
        Me.Label67.TabIndex = 24
        Me.Label67.Text = "Intermediate"
        '
        'Label66
        '
        Me.Label66.AutoSize = True
        Me.Label66.Location = New System.Drawing.Point(392, 68)
        Me.Label66.Name = "Label66"
        Me.Label66.Size = New System.Drawing.Size(58, 13)
        Me.Label66.TabIndex = 24
        Me.Label66.Text = "Diaphragm"
        '
        'Label65
        '
        Me.Label65.AutoSize = True
        Me.Label65.Location = New System.Drawing.Point(392, 82)
        Me.Label65.Name = "Label65"
        Me.Label65.Size = New System.Drawing.Size(103, 13)
        Me.Label65.TabIndex = 23
        Me.Label65.Text = "Insert Bar Length (ft)"
        '
        'txtInsertBarLength
        '
        Me.txtInsertBarLength.Location = New System.Drawing.Point(495, 75)
        Me.txtInsertBarLength.Name = "txtInsertBarLength"
        Me.txtInsertBarLength.Size = New System.Drawing.Size(60, 20)
        Me.txtInsertBarLength.TabIndex = 22
        '
        'cbDiaprhagmType
        '
        Me.cbDiaprhagmType.AutoSize = True
        Me.cbDiaprhagmType.Location = New System.Drawing.Point(238, 28)
        Me.cbDiaprhagmType.Name = "cbDiaprhagmType"
        Me.cbDiaprhagmType.Size = New System.Drawing.Size(138, 17)
        Me.cbDiaprhagmType.TabIndex = 21
        Me.cbDiaprhagmType.Text = "Intermediate Diaprhagm"
        Me.cbDiaprhagmType.UseVisualStyleBackColor = True
        '
        'cbDrawDiaphragmConcrete
        '
        Me.cbDrawDiaphragmConcrete.AutoSize = True
        Me.cbDrawDiaphragmConcrete.Location = New System.Drawing.Point(6, 28)
        Me.cbDrawDiaphragmConcrete.Name = "cbDrawDiaphragmConcrete"
        Me.cbDrawDiaphragmConcrete.Size = New System.Drawing.Size(97, 17)
        Me.cbDrawDiaphragmConcrete.TabIndex = 20
        Me.cbDrawDiaphragmConcrete.Text = "Draw Concrete"
        Me.cbDrawDiaphragmConcrete.UseVisualStyleBackColor = True
        '
        'txtDiaphragmBottomCover
        '
        Me.txtDiaphragmBottomCover.Location = New System.Drawing.Point(315, 75)
        Me.txtDiaphragmBottomCover.Name = "txtDiaphragmBottomCover"
        Me.txtDiaphragmBottomCover.Size = New System.Drawing.Size(64, 20)
        Me.txtDiaphragmBottomCover.TabIndex = 19
        '
        'Label20
        '
        Me.Label20.AutoSize = True
        Me.Label20.Location = New System.Drawing.Point(196, 82)
        Me.Label20.Name = "Label20"
        Me.Label20.Size = New System.Drawing.Size(88, 13)
        Me.Label20.TabIndex = 18
        Me.Label20.Text = "Bottom Cover (in)"
        '
        'txtSkewAngle
        '
        Me.txtSkewAngle.Location = New System.Drawing.Point(315, 48)
        Me.txtSkewAngle.Name = "txtSkewAngle"
        Me.txtSkewAngle.Size = New System.Drawing.Size(64, 20)
        Me.txtSkewAngle.TabIndex = 17
        '
        'Label19
        '
        Me.Label19.AutoSize = True
        Me.Label19.Location = New System.Drawing.Point(194, 55)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(111, 13)
        Me.Label19.TabIndex = 16
        Me.Label19.Text = "Skew Angle (degrees)"
        '
        'cbDrawDiaphragmReinforcing
        '
        Me.cbDrawDiaphragmReinforcing.AutoSize = True
        Me.cbDrawDiaphragmReinforcing.Location = New System.Drawing.Point(124, 28)
        Me.cbDrawDiaphragmReinforcing.Name = "cbDrawDiaphragmReinforcing"
        Me.cbDrawDiaphragmReinforcing.Size = New System.Drawing.Size(108, 17)
        Me.cbDrawDiaphragmReinforcing.TabIndex = 15
        Me.cbDrawDiaphragmReinforcing.Text = "Draw Reinforcing"
        Me.cbDrawDiaphragmReinforcing.UseVisualStyleBackColor = True
        '
        'txtDiaphragmVerticalSpacing
        '
        Me.txtDiaphragmVerticalSpacing.Location = New System.Drawing.Point(124, 75)
        Me.txtDiaphragmVerticalSpacing.Name = "txtDiaphragmVerticalSpacing"
        Me.txtDiaphragmVerticalSpacing.Size = New System.Drawing.Size(64, 20)
        Me.txtDiaphragmVerticalSpacing.TabIndex = 14
        '
        'txtDiaphragmHorizontalSpacing
        '
        Me.txtDiaphragmHorizontalSpacing.Location = New System.Drawing.Point(124, 48)
        Me.txtDiaphragmHorizontalSpacing.Name = "txtDiaphragmHorizontalSpacing"
        Me.txtDiaphragmHorizontalSpacing.Size = New System.Drawing.Size(64, 20)
        Me.txtDiaphragmHorizontalSpacing.TabIndex = 13
        '
        'Label16
        '
        Me.Label16.AutoSize = True
        Me.Label16.Location = New System.Drawing.Point(3, 82)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(94, 13)
        Me.Label16.TabIndex = 12
        Me.Label16.Text = "Stirrup Spacing (ft)"
        '
        'Label15
        '
        Me.Label15.AutoSize = True
        Me.Label15.Location = New System.Drawing.Point(3, 55)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(115, 13)
        Me.Label15.TabIndex = 11
        Me.Label15.Text = "Horiz Steel Spacing (ft)"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.gbDistribution)
        Me.GroupBox1.Controls.Add(Me.gbContinuity)
        Me.GroupBox1.Controls.Add(Me.gbLongitudinal)
        Me.GroupBox1.Controls.Add(Me.gbTransverse)
        Me.GroupBox1.Controls.Add(Me.cbDrawDeckReinforcing)
        Me.GroupBox1.Controls.Add(Me.rbEmpirical)
        Me.GroupBox1.Controls.Add(Me.rbTraditional)
        Me.GroupBox1.Location = New System.Drawing.Point(8, 6)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(580, 382)
        Me.GroupBox1.TabIndex = 2
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Slab Reinforcing"
        '
        'gbDistribution
        '
        Me.gbDistribution.Controls.Add(Me.lblDistribution2)
        Me.gbDistribution.Controls.Add(Me.txtDistributionSpacing)
        Me.gbDistribution.Controls.Add(Me.lblDistributionSpacing)
        Me.gbDistribution.Controls.Add(Me.rbDistributionProportionalSpacing)
        Me.gbDistribution.Controls.Add(Me.lblDistribution1)
        Me.gbDistribution.Controls.Add(Me.rbDistributionUniformSpacing)
        Me.gbDistribution.Controls.Add(Me.lblDistBarSize)
        Me.gbDistribution.Controls.Add(Me.cboxReinforcingDistribution)
        Me.gbDistribution.Location = New System.Drawing.Point(6, 281)
        Me.gbDistribution.Name = "gbDistribution"
        Me.gbDistribution.Size = New System.Drawing.Size(275, 95)
        Me.gbDistribution.TabIndex = 16
        Me.gbDistribution.TabStop = False
        Me.gbDistribution.Text = "Distribution Steel"
        '
        'lblDistribution2
        '
        Me.lblDistribution2.AutoSize = True
        Me.lblDistribution2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDistribution2.ForeColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.lblDistribution2.Location = New System.Drawing.Point(6, 46)
        Me.lblDistribution2.Name = "lblDistribution2"
        Me.lblDistribution2.Size = New System.Drawing.Size(262, 13)
        Me.lblDistribution2.TabIndex = 18
        Me.lblDistribution2.Text = "For Non-flat Slab Bridges, Add Bars Manually"
        '
        'txtDistributionSpacing
        '
        Me.txtDistributionSpacing.Location = New System.Drawing.Point(190, 43)
        Me.txtDistributionSpacing.Name = "txtDistributionSpacing"
        Me.txtDistributionSpacing.Size = New System.Drawing.Size(64, 20)
        Me.txtDistributionSpacing.TabIndex = 16
        '
        'lblDistributionSpacing
        '
        Me.lblDistributionSpacing.AutoSize = True
        Me.lblDistributionSpacing.Location = New System.Drawing.Point(6, 42)
        Me.lblDistributionSpacing.Name = "lblDistributionSpacing"
        Me.lblDistributionSpacing.Size = New System.Drawing.Size(80, 13)
        Me.lblDistributionSpacing.TabIndex = 12
        Me.lblDistributionSpacing.Text = "Bar Spacing (ft)"
        '
        'rbDistributionProportionalSpacing
        '
        Me.rbDistributionProportionalSpacing.AutoSize = True
        Me.rbDistributionProportionalSpacing.Location = New System.Drawing.Point(119, 70)
        Me.rbDistributionProportionalSpacing.Name = "rbDistributionProportionalSpacing"
        Me.rbDistributionProportionalSpacing.Size = New System.Drawing.Size(147, 17)
        Me.rbDistributionProportionalSpacing.TabIndex = 11
        Me.rbDistributionProportionalSpacing.Text = "Load Propotional Spacing"
        Me.rbDistributionProportionalSpacing.UseVisualStyleBackColor = True
        '
        'lblDistribution1
        '
        Me.lblDistribution1.AutoSize = True
        Me.lblDistribution1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDistribution1.ForeColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.lblDistribution1.Location = New System.Drawing.Point(8, 24)
        Me.lblDistribution1.Name = "lblDistribution1"
        Me.lblDistribution1.Size = New System.Drawing.Size(258, 13)
        Me.lblDistribution1.TabIndex = 17
        Me.lblDistribution1.Text = "Distribution Steel Is Not Currently Supported"
        '
        'rbDistributionUniformSpacing
        '
        Me.rbDistributionUniformSpacing.AutoSize = True
        Me.rbDistributionUniformSpacing.Checked = True
        Me.rbDistributionUniformSpacing.Location = New System.Drawing.Point(4, 70)
        Me.rbDistributionUniformSpacing.Name = "rbDistributionUniformSpacing"
        Me.rbDistributionUniformSpacing.Size = New System.Drawing.Size(103, 17)
        Me.rbDistributionUniformSpacing.TabIndex = 10
        Me.rbDistributionUniformSpacing.TabStop = True
        Me.rbDistributionUniformSpacing.Text = "Uniform Spacing"
        Me.rbDistributionUniformSpacing.UseVisualStyleBackColor = True
        '
        'lblDistBarSize
        '
        Me.lblDistBarSize.AutoSize = True
        Me.lblDistBarSize.Location = New System.Drawing.Point(6, 19)
        Me.lblDistBarSize.Name = "lblDistBarSize"
        Me.lblDistBarSize.Size = New System.Drawing.Size(46, 13)
        Me.lblDistBarSize.TabIndex = 4
        Me.lblDistBarSize.Text = "Bar Size"
        '
        'cboxReinforcingDistribution
        '
        Me.cboxReinforcingDistribution.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboxReinforcingDistribution.FormattingEnabled = True
        Me.cboxReinforcingDistribution.Items.AddRange(New Object() {"4", "5", "6", "7"})
        Me.cboxReinforcingDistribution.Location = New System.Drawing.Point(190, 16)
        Me.cboxReinforcingDistribution.Name = "cboxReinforcingDistribution"
        Me.cboxReinforcingDistribution.Size = New System.Drawing.Size(64, 21)
        Me.cboxReinforcingDistribution.TabIndex = 9
        '
        'gbContinuity
        '
        Me.gbContinuity.Controls.Add(Me.Label17)
        Me.gbContinuity.Controls.Add(Me.cboxContinuityBarSize)
        Me.gbContinuity.Controls.Add(Me.cboxReinforcingContinuity)
        Me.gbContinuity.Controls.Add(Me.lblContinuity)
        Me.gbContinuity.Location = New System.Drawing.Point(6, 200)
        Me.gbContinuity.Name = "gbContinuity"
        Me.gbContinuity.Size = New System.Drawing.Size(275, 74)
        Me.gbContinuity.TabIndex = 15
        Me.gbContinuity.TabStop = False
        Me.gbContinuity.Text = "Continuity Steel"
        '
        'Label17
        '
        Me.Label17.AutoSize = True
        Me.Label17.Location = New System.Drawing.Point(10, 25)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(46, 13)
        Me.Label17.TabIndex = 11
        Me.Label17.Text = "Bar Size"
        '
        'cboxContinuityBarSize
        '
        Me.cboxContinuityBarSize.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboxContinuityBarSize.FormattingEnabled = True
        Me.cboxContinuityBarSize.Items.AddRange(New Object() {"None", "1", "2"})
        Me.cboxContinuityBarSize.Location = New System.Drawing.Point(190, 17)
        Me.cboxContinuityBarSize.Name = "cboxContinuityBarSize"
        Me.cboxContinuityBarSize.Size = New System.Drawing.Size(64, 21)
        Me.cboxContinuityBarSize.TabIndex = 12
        '
        'cboxReinforcingContinuity
        '
        Me.cboxReinforcingContinuity.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboxReinforcingContinuity.FormattingEnabled = True
        Me.cboxReinforcingContinuity.Items.AddRange(New Object() {"None", "1", "2"})
        Me.cboxReinforcingContinuity.Location = New System.Drawing.Point(190, 44)
        Me.cboxReinforcingContinuity.Name = "cboxReinforcingContinuity"
        Me.cboxReinforcingContinuity.Size = New System.Drawing.Size(64, 21)
        Me.cboxReinforcingContinuity.TabIndex = 8
        '
        'lblContinuity
        '
        Me.lblContinuity.AutoSize = True
        Me.lblContinuity.Location = New System.Drawing.Point(10, 52)
        Me.lblContinuity.Name = "lblContinuity"
        Me.lblContinuity.Size = New System.Drawing.Size(80, 13)
        Me.lblContinuity.TabIndex = 2
        Me.lblContinuity.Text = "Number of Bars"
        '
        'gbLongitudinal
        '
        Me.gbLongitudinal.Controls.Add(Me.cbCantileverBars)
        Me.gbLongitudinal.Controls.Add(Me.Label56)
        Me.gbLongitudinal.Controls.Add(Me.txtLeftCopingSteelCover)
        Me.gbLongitudinal.Controls.Add(Me.Label57)
        Me.gbLongitudinal.Controls.Add(Me.txtRightCopingSteelCover)
        Me.gbLongitudinal.Controls.Add(Me.rbLongitudinalNumberOfBars)
        Me.gbLongitudinal.Controls.Add(Me.rbLongitudinalBarSpacing)
        Me.gbLongitudinal.Controls.Add(Me.cboxLongitudinalBars)
        Me.gbLongitudinal.Controls.Add(Me.Label18)
        Me.gbLongitudinal.Controls.Add(Me.txtReinforcingTemperature)
        Me.gbLongitudinal.Location = New System.Drawing.Point(298, 44)
        Me.gbLongitudinal.Name = "gbLongitudinal"
        Me.gbLongitudinal.Size = New System.Drawing.Size(275, 164)
        Me.gbLongitudinal.TabIndex = 14
        Me.gbLongitudinal.TabStop = False
        Me.gbLongitudinal.Text = "Longitudinal (Temperature) Steel"
        '
        'cbCantileverBars
        '
        Me.cbCantileverBars.AutoSize = True
        Me.cbCantileverBars.Location = New System.Drawing.Point(14, 133)
        Me.cbCantileverBars.Name = "cbCantileverBars"
        Me.cbCantileverBars.Size = New System.Drawing.Size(146, 17)
        Me.cbCantileverBars.TabIndex = 7
        Me.cbCantileverBars.Text = "Additional Cantilever Bars"
        Me.cbCantileverBars.UseVisualStyleBackColor = True
        '
        'Label56
        '
        Me.Label56.AutoSize = True
        Me.Label56.Location = New System.Drawing.Point(11, 84)
        Me.Label56.Name = "Label56"
        Me.Label56.Size = New System.Drawing.Size(109, 13)
        Me.Label56.TabIndex = 18
        Me.Label56.Text = "Left Coping Cover (in)"
        '
        'txtLeftCopingSteelCover
        '
        Me.txtLeftCopingSteelCover.Location = New System.Drawing.Point(191, 77)
        Me.txtLeftCopingSteelCover.Name = "txtLeftCopingSteelCover"
        Me.txtLeftCopingSteelCover.Size = New System.Drawing.Size(64, 20)
        Me.txtLeftCopingSteelCover.TabIndex = 20
        '
        'Label57
        '
        Me.Label57.AutoSize = True
        Me.Label57.Location = New System.Drawing.Point(11, 110)
        Me.Label57.Name = "Label57"
        Me.Label57.Size = New System.Drawing.Size(116, 13)
        Me.Label57.TabIndex = 19
        Me.Label57.Text = "Right Coping Cover (in)"
        '
        'txtRightCopingSteelCover
        '
        Me.txtRightCopingSteelCover.Location = New System.Drawing.Point(191, 103)
        Me.txtRightCopingSteelCover.Name = "txtRightCopingSteelCover"
        Me.txtRightCopingSteelCover.Size = New System.Drawing.Size(64, 20)
        Me.txtRightCopingSteelCover.TabIndex = 21
        '
        'rbLongitudinalNumberOfBars
        '
        Me.rbLongitudinalNumberOfBars.AutoSize = True
        Me.rbLongitudinalNumberOfBars.Location = New System.Drawing.Point(118, 47)
        Me.rbLongitudinalNumberOfBars.Name = "rbLongitudinalNumberOfBars"
        Me.rbLongitudinalNumberOfBars.Size = New System.Drawing.Size(68, 17)
        Me.rbLongitudinalNumberOfBars.TabIndex = 17
        Me.rbLongitudinalNumberOfBars.Text = "# of Bars"
        Me.rbLongitudinalNumberOfBars.UseVisualStyleBackColor = True
        '
        'rbLongitudinalBarSpacing
        '
        Me.rbLongitudinalBarSpacing.AutoSize = True
        Me.rbLongitudinalBarSpacing.Checked = True
        Me.rbLongitudinalBarSpacing.Location = New System.Drawing.Point(14, 47)
        Me.rbLongitudinalBarSpacing.Name = "rbLongitudinalBarSpacing"
        Me.rbLongitudinalBarSpacing.Size = New System.Drawing.Size(98, 17)
        Me.rbLongitudinalBarSpacing.TabIndex = 16
        Me.rbLongitudinalBarSpacing.TabStop = True
        Me.rbLongitudinalBarSpacing.Text = "Bar Spacing (ft)"
        Me.rbLongitudinalBarSpacing.UseVisualStyleBackColor = True
        '
        'cboxLongitudinalBars
        '
        Me.cboxLongitudinalBars.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboxLongitudinalBars.FormattingEnabled = True
        Me.cboxLongitudinalBars.Items.AddRange(New Object() {"None", "1", "2"})
        Me.cboxLongitudinalBars.Location = New System.Drawing.Point(190, 17)
        Me.cboxLongitudinalBars.Name = "cboxLongitudinalBars"
        Me.cboxLongitudinalBars.Size = New System.Drawing.Size(64, 21)
        Me.cboxLongitudinalBars.TabIndex = 14
        '
        'Label18
        '
        Me.Label18.AutoSize = True
        Me.Label18.Location = New System.Drawing.Point(11, 25)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(46, 13)
        Me.Label18.TabIndex = 13
        Me.Label18.Text = "Bar Size"
        '
        'txtReinforcingTemperature
        '
        Me.txtReinforcingTemperature.Enabled = False
        Me.txtReinforcingTemperature.Location = New System.Drawing.Point(190, 44)
        Me.txtReinforcingTemperature.Name = "txtReinforcingTemperature"
        Me.txtReinforcingTemperature.Size = New System.Drawing.Size(64, 20)
        Me.txtReinforcingTemperature.TabIndex = 7
        '
        'gbTransverse
        '
        Me.gbTransverse.Controls.Add(Me.Label50)
        Me.gbTransverse.Controls.Add(Me.txtLeftCopingCover)
        Me.gbTransverse.Controls.Add(Me.Label53)
        Me.gbTransverse.Controls.Add(Me.txtRightCopingCover)
        Me.gbTransverse.Controls.Add(Me.lblTop)
        Me.gbTransverse.Controls.Add(Me.cboxReinforcingMain)
        Me.gbTransverse.Controls.Add(Me.txtReinforcingTopCover)
        Me.gbTransverse.Controls.Add(Me.lblBottom)
        Me.gbTransverse.Controls.Add(Me.Label9)
        Me.gbTransverse.Controls.Add(Me.txtReinforcingBottomCover)
        Me.gbTransverse.Location = New System.Drawing.Point(6, 44)
        Me.gbTransverse.Name = "gbTransverse"
        Me.gbTransverse.Size = New System.Drawing.Size(275, 150)
        Me.gbTransverse.TabIndex = 13
        Me.gbTransverse.TabStop = False
        Me.gbTransverse.Text = "Transverse (Main) Steel"
        '
        'Label50
        '
        Me.Label50.AutoSize = True
        Me.Label50.Location = New System.Drawing.Point(10, 101)
        Me.Label50.Name = "Label50"
        Me.Label50.Size = New System.Drawing.Size(109, 13)
        Me.Label50.TabIndex = 11
        Me.Label50.Text = "Left Coping Cover (in)"
        '
        'txtLeftCopingCover
        '
        Me.txtLeftCopingCover.Location = New System.Drawing.Point(190, 94)
        Me.txtLeftCopingCover.Name = "txtLeftCopingCover"
        Me.txtLeftCopingCover.Size = New System.Drawing.Size(64, 20)
        Me.txtLeftCopingCover.TabIndex = 13
        '
        'Label53
        '
        Me.Label53.AutoSize = True
        Me.Label53.Location = New System.Drawing.Point(10, 127)
        Me.Label53.Name = "Label53"
        Me.Label53.Size = New System.Drawing.Size(116, 13)
        Me.Label53.TabIndex = 12
        Me.Label53.Text = "Right Coping Cover (in)"
        '
        'txtRightCopingCover
        '
        Me.txtRightCopingCover.Location = New System.Drawing.Point(190, 120)
        Me.txtRightCopingCover.Name = "txtRightCopingCover"
        Me.txtRightCopingCover.Size = New System.Drawing.Size(64, 20)
        Me.txtRightCopingCover.TabIndex = 14
        '
        'lblTop
        '
        Me.lblTop.AutoSize = True
        Me.lblTop.Location = New System.Drawing.Point(10, 48)
        Me.lblTop.Name = "lblTop"
        Me.lblTop.Size = New System.Drawing.Size(74, 13)
        Me.lblTop.TabIndex = 0
        Me.lblTop.Text = "Top Cover (in)"
        '
        'cboxReinforcingMain
        '
        Me.cboxReinforcingMain.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboxReinforcingMain.FormattingEnabled = True
        Me.cboxReinforcingMain.Items.AddRange(New Object() {"4", "5", "6", "7"})
        Me.cboxReinforcingMain.Location = New System.Drawing.Point(190, 14)
        Me.cboxReinforcingMain.Name = "cboxReinforcingMain"
        Me.cboxReinforcingMain.Size = New System.Drawing.Size(64, 21)
        Me.cboxReinforcingMain.TabIndex = 9
        '
        'txtReinforcingTopCover
        '
        Me.txtReinforcingTopCover.Location = New System.Drawing.Point(190, 41)
        Me.txtReinforcingTopCover.Name = "txtReinforcingTopCover"
        Me.txtReinforcingTopCover.Size = New System.Drawing.Size(64, 20)
        Me.txtReinforcingTopCover.TabIndex = 4
        '
        'lblBottom
        '
        Me.lblBottom.AutoSize = True
        Me.lblBottom.Location = New System.Drawing.Point(10, 74)
        Me.lblBottom.Name = "lblBottom"
        Me.lblBottom.Size = New System.Drawing.Size(88, 13)
        Me.lblBottom.TabIndex = 1
        Me.lblBottom.Text = "Bottom Cover (in)"
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(8, 22)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(46, 13)
        Me.Label9.TabIndex = 10
        Me.Label9.Text = "Bar Size"
        '
        'txtReinforcingBottomCover
        '
        Me.txtReinforcingBottomCover.Location = New System.Drawing.Point(190, 67)
        Me.txtReinforcingBottomCover.Name = "txtReinforcingBottomCover"
        Me.txtReinforcingBottomCover.Size = New System.Drawing.Size(64, 20)
        Me.txtReinforcingBottomCover.TabIndex = 5
        '
        'cbDrawDeckReinforcing
        '
        Me.cbDrawDeckReinforcing.AutoSize = True
        Me.cbDrawDeckReinforcing.Location = New System.Drawing.Point(15, 19)
        Me.cbDrawDeckReinforcing.Name = "cbDrawDeckReinforcing"
        Me.cbDrawDeckReinforcing.Size = New System.Drawing.Size(108, 17)
        Me.cbDrawDeckReinforcing.TabIndex = 9
        Me.cbDrawDeckReinforcing.Text = "Draw Reinforcing"
        Me.cbDrawDeckReinforcing.UseVisualStyleBackColor = True
        '
        'rbEmpirical
        '
        Me.rbEmpirical.AutoSize = True
        Me.rbEmpirical.Location = New System.Drawing.Point(205, 19)
        Me.rbEmpirical.Name = "rbEmpirical"
        Me.rbEmpirical.Size = New System.Drawing.Size(67, 17)
        Me.rbEmpirical.TabIndex = 1
        Me.rbEmpirical.Text = "Empirical"
        Me.rbEmpirical.UseVisualStyleBackColor = True
        '
        'rbTraditional
        '
        Me.rbTraditional.AutoSize = True
        Me.rbTraditional.Checked = True
        Me.rbTraditional.Location = New System.Drawing.Point(125, 19)
        Me.rbTraditional.Name = "rbTraditional"
        Me.rbTraditional.Size = New System.Drawing.Size(74, 17)
        Me.rbTraditional.TabIndex = 0
        Me.rbTraditional.TabStop = True
        Me.rbTraditional.Text = "Traditional"
        Me.rbTraditional.UseVisualStyleBackColor = True
        '
        'tbPageLabels
        '
        Me.tbPageLabels.Controls.Add(Me.txtDistributionBarLabel)
        Me.tbPageLabels.Controls.Add(Me.txtLongitutinalBarLabel2)
        Me.tbPageLabels.Controls.Add(Me.txtLongitutinalBarLabel)
        Me.tbPageLabels.Controls.Add(Me.txtTransverseBarLabel)
        Me.tbPageLabels.Controls.Add(Me.txtContinuityBarLabel)
        Me.tbPageLabels.Controls.Add(Me.txtContinuityBarQty)
        Me.tbPageLabels.Controls.Add(Me.txtLongBarQty)
        Me.tbPageLabels.Controls.Add(Me.txtCenterlineLabel)
        Me.tbPageLabels.Controls.Add(Me.txtSectionTitleLabel)
        Me.tbPageLabels.Controls.Add(Me.Label71)
        Me.tbPageLabels.Controls.Add(Me.Label70)
        Me.tbPageLabels.Controls.Add(Me.Label69)
        Me.tbPageLabels.Controls.Add(Me.Label68)
        Me.tbPageLabels.Controls.Add(Me.Label64)
        Me.tbPageLabels.Controls.Add(Me.Label63)
        Me.tbPageLabels.Controls.Add(Me.Label62)
        Me.tbPageLabels.Controls.Add(Me.Label21)
        Me.tbPageLabels.Controls.Add(Me.Label10)
        Me.tbPageLabels.Controls.Add(Me.cboxScale)
        Me.tbPageLabels.Controls.Add(Me.Label6)
        Me.tbPageLabels.Controls.Add(Me.cbBeamDimensions)
        Me.tbPageLabels.Controls.Add(Me.cbDeckDimensions)
        Me.tbPageLabels.Location = New System.Drawing.Point(4, 22)
        Me.tbPageLabels.Name = "tbPageLabels"
        Me.tbPageLabels.Size = New System.Drawing.Size(651, 509)
        Me.tbPageLabels.TabIndex = 3
        Me.tbPageLabels.Text = "Labels/Dimensioning"
        Me.tbPageLabels.UseVisualStyleBackColor = True
        '
        'txtDistributionBarLabel
        '
        Me.txtDistributionBarLabel.Location = New System.Drawing.Point(153, 281)
        Me.txtDistributionBarLabel.Name = "txtDistributionBarLabel"
        Me.txtDistributionBarLabel.Size = New System.Drawing.Size(174, 20)
        Me.txtDistributionBarLabel.TabIndex = 25
        '
        'txtLongitutinalBarLabel2
        '
        Me.txtLongitutinalBarLabel2.Location = New System.Drawing.Point(153, 255)
        Me.txtLongitutinalBarLabel2.Name = "txtLongitutinalBarLabel2"
        Me.txtLongitutinalBarLabel2.Size = New System.Drawing.Size(174, 20)
        Me.txtLongitutinalBarLabel2.TabIndex = 24
        '
        'txtLongitutinalBarLabel
        '
        Me.txtLongitutinalBarLabel.Location = New System.Drawing.Point(153, 229)
        Me.txtLongitutinalBarLabel.Name = "txtLongitutinalBarLabel"
        Me.txtLongitutinalBarLabel.Size = New System.Drawing.Size(174, 20)
        Me.txtLongitutinalBarLabel.TabIndex = 23
        '
        'txtTransverseBarLabel
        '
        Me.txtTransverseBarLabel.Location = New System.Drawing.Point(153, 203)
        Me.txtTransverseBarLabel.Name = "txtTransverseBarLabel"
        Me.txtTransverseBarLabel.Size = New System.Drawing.Size(174, 20)
        Me.txtTransverseBarLabel.TabIndex = 22
        '
        'txtContinuityBarLabel
        '
        Me.txtContinuityBarLabel.Location = New System.Drawing.Point(153, 177)
        Me.txtContinuityBarLabel.Name = "txtContinuityBarLabel"
        Me.txtContinuityBarLabel.Size = New System.Drawing.Size(174, 20)
        Me.txtContinuityBarLabel.TabIndex = 21
        '
        'txtContinuityBarQty
        '
        Me.txtContinuityBarQty.Location = New System.Drawing.Point(153, 151)
        Me.txtContinuityBarQty.Name = "txtContinuityBarQty"
        Me.txtContinuityBarQty.Size = New System.Drawing.Size(174, 20)
        Me.txtContinuityBarQty.TabIndex = 20
        '
        'txtLongBarQty
        '
        Me.txtLongBarQty.Location = New System.Drawing.Point(153, 125)
        Me.txtLongBarQty.Name = "txtLongBarQty"
        Me.txtLongBarQty.Size = New System.Drawing.Size(174, 20)
        Me.txtLongBarQty.TabIndex = 19
        '
        'txtCenterlineLabel
        '
        Me.txtCenterlineLabel.Location = New System.Drawing.Point(153, 99)
        Me.txtCenterlineLabel.Name = "txtCenterlineLabel"
        Me.txtCenterlineLabel.Size = New System.Drawing.Size(174, 20)
        Me.txtCenterlineLabel.TabIndex = 18
        '
        'txtSectionTitleLabel
        '
        Me.txtSectionTitleLabel.Location = New System.Drawing.Point(153, 68)
        Me.txtSectionTitleLabel.Name = "txtSectionTitleLabel"
        Me.txtSectionTitleLabel.Size = New System.Drawing.Size(174, 20)
        Me.txtSectionTitleLabel.TabIndex = 17
        '
        'Label71
        '
        Me.Label71.AutoSize = True
        Me.Label71.Location = New System.Drawing.Point(9, 288)
        Me.Label71.Name = "Label71"
        Me.Label71.Size = New System.Drawing.Size(107, 13)
        Me.Label71.TabIndex = 16
        Me.Label71.Text = "Distribution Bar Label"
        '
        'Label70
        '
        Me.Label70.AutoSize = True
        Me.Label70.Location = New System.Drawing.Point(9, 262)
        Me.Label70.Name = "Label70"
        Me.Label70.Size = New System.Drawing.Size(121, 13)
        Me.Label70.TabIndex = 15
        Me.Label70.Text = "Longitudinal Bar Label 2"
        '
        'Label69
        '
        Me.Label69.AutoSize = True
        Me.Label69.Location = New System.Drawing.Point(9, 236)
        Me.Label69.Name = "Label69"
        Me.Label69.Size = New System.Drawing.Size(112, 13)
        Me.Label69.TabIndex = 14
        Me.Label69.Text = "Longitudinal Bar Label"
        '
        'Label68
        '
        Me.Label68.AutoSize = True
        Me.Label68.Location = New System.Drawing.Point(9, 210)
        Me.Label68.Name = "Label68"
        Me.Label68.Size = New System.Drawing.Size(108, 13)
        Me.Label68.TabIndex = 13
        Me.Label68.Text = "Transverse Bar Label"
        '
        'Label64
        '
        Me.Label64.AutoSize = True
        Me.Label64.Location = New System.Drawing.Point(9, 184)
        Me.Label64.Name = "Label64"
        Me.Label64.Size = New System.Drawing.Size(101, 13)
        Me.Label64.TabIndex = 12
        Me.Label64.Text = "Continuity Bar Label"
        '
        'Label63
        '
        Me.Label63.AutoSize = True
        Me.Label63.Location = New System.Drawing.Point(9, 158)
        Me.Label63.Name = "Label63"
        Me.Label63.Size = New System.Drawing.Size(120, 13)
        Me.Label63.TabIndex = 11
        Me.Label63.Text = "Continuity Bar Qty Label"
        '
        'Label62
        '
        Me.Label62.AutoSize = True
        Me.Label62.Location = New System.Drawing.Point(9, 132)
        Me.Label62.Name = "Label62"
        Me.Label62.Size = New System.Drawing.Size(131, 13)
        Me.Label62.TabIndex = 10
        Me.Label62.Text = "Longitudinal Bar Qty Label"
        '
        'Label21
        '
        Me.Label21.AutoSize = True
        Me.Label21.Location = New System.Drawing.Point(9, 106)
        Me.Label21.Name = "Label21"
        Me.Label21.Size = New System.Drawing.Size(114, 13)
        Me.Label21.TabIndex = 9
        Me.Label21.Text = "Center Line-PGL Label"
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(9, 75)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(95, 13)
        Me.Label10.TabIndex = 8
        Me.Label10.Text = "Section Title Label"
        '
        'cboxScale
        '
        Me.cboxScale.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboxScale.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.841584!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cboxScale.FormattingEnabled = True
        Me.cboxScale.Location = New System.Drawing.Point(248, 17)
        Me.cboxScale.Name = "cboxScale"
        Me.cboxScale.Size = New System.Drawing.Size(90, 21)
        Me.cboxScale.TabIndex = 6
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(345, 23)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(58, 13)
        Me.Label6.TabIndex = 7
        Me.Label6.Text = "Text Scale"
        '
        'cbBeamDimensions
        '
        Me.cbBeamDimensions.AutoSize = True
        Me.cbBeamDimensions.Location = New System.Drawing.Point(8, 40)
        Me.cbBeamDimensions.Name = "cbBeamDimensions"
        Me.cbBeamDimensions.Size = New System.Drawing.Size(180, 17)
        Me.cbBeamDimensions.TabIndex = 1
        Me.cbBeamDimensions.Text = "Draw Beam Spacing Dimensions"
        Me.cbBeamDimensions.UseVisualStyleBackColor = True
        '
        'cbDeckDimensions
        '
        Me.cbDeckDimensions.AutoSize = True
        Me.cbDeckDimensions.Location = New System.Drawing.Point(8, 17)
        Me.cbDeckDimensions.Name = "cbDeckDimensions"
        Me.cbDeckDimensions.Size = New System.Drawing.Size(174, 17)
        Me.cbDeckDimensions.TabIndex = 0
        Me.cbDeckDimensions.Text = "Draw Deck/Railing Dimensions"
        Me.cbDeckDimensions.UseVisualStyleBackColor = True
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.GroupBox2)
        Me.TabPage1.Location = New System.Drawing.Point(4, 22)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Size = New System.Drawing.Size(651, 509)
        Me.TabPage1.TabIndex = 4
        Me.TabPage1.Text = "Drawing Options"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.Label11)
        Me.GroupBox2.Controls.Add(Me.cmdDGNFilename)
        Me.GroupBox2.Controls.Add(Me.btnSeedFile)
        Me.GroupBox2.Controls.Add(Me.txtDestinationPath)
        Me.GroupBox2.Controls.Add(Me.cbSaveConfiguration)
        Me.GroupBox2.Controls.Add(Me.txtSeedFile)
        Me.GroupBox2.Controls.Add(Me.Label60)
        Me.GroupBox2.Controls.Add(Me.Label61)
        Me.GroupBox2.Controls.Add(Me.btnUserConfig)
        Me.GroupBox2.Controls.Add(Me.Label58)
        Me.GroupBox2.Controls.Add(Me.txtUserConfig)
        Me.GroupBox2.Controls.Add(Me.txtUstation)
        Me.GroupBox2.Controls.Add(Me.Label59)
        Me.GroupBox2.Controls.Add(Me.mtnUstationLocation)
        Me.GroupBox2.Location = New System.Drawing.Point(16, 304)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(615, 193)
        Me.GroupBox2.TabIndex = 21
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "MicroStation Configuration"
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Location = New System.Drawing.Point(4, 63)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(92, 13)
        Me.Label11.TabIndex = 8
        Me.Label11.Text = "Destination Folder"
        '
        'cmdDGNFilename
        '
        Me.cmdDGNFilename.Location = New System.Drawing.Point(568, 54)
        Me.cmdDGNFilename.Name = "cmdDGNFilename"
        Me.cmdDGNFilename.Size = New System.Drawing.Size(37, 23)
        Me.cmdDGNFilename.TabIndex = 10
        Me.cmdDGNFilename.Text = "..."
        Me.cmdDGNFilename.UseVisualStyleBackColor = True
        '
        'btnSeedFile
        '
        Me.btnSeedFile.Location = New System.Drawing.Point(568, 154)
        Me.btnSeedFile.Name = "btnSeedFile"
        Me.btnSeedFile.Size = New System.Drawing.Size(37, 23)
        Me.btnSeedFile.TabIndex = 19
        Me.btnSeedFile.Text = "..."
        Me.btnSeedFile.UseVisualStyleBackColor = True
        '
        'txtDestinationPath
        '
        Me.txtDestinationPath.Location = New System.Drawing.Point(121, 56)
        Me.txtDestinationPath.Name = "txtDestinationPath"
        Me.txtDestinationPath.Size = New System.Drawing.Size(440, 20)
        Me.txtDestinationPath.TabIndex = 9
        '
        'cbSaveConfiguration
        '
        Me.cbSaveConfiguration.AutoSize = True
        Me.cbSaveConfiguration.Checked = True
        Me.cbSaveConfiguration.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cbSaveConfiguration.Location = New System.Drawing.Point(489, 26)
        Me.cbSaveConfiguration.Name = "cbSaveConfiguration"
        Me.cbSaveConfiguration.Size = New System.Drawing.Size(116, 17)
        Me.cbSaveConfiguration.TabIndex = 20
        Me.cbSaveConfiguration.Text = "Save Configuration"
        Me.cbSaveConfiguration.UseVisualStyleBackColor = True
        '
        'txtSeedFile
        '
        Me.txtSeedFile.Location = New System.Drawing.Point(121, 157)
        Me.txtSeedFile.Name = "txtSeedFile"
        Me.txtSeedFile.Size = New System.Drawing.Size(440, 20)
        Me.txtSeedFile.TabIndex = 18
        '
        'Label60
        '
        Me.Label60.AutoSize = True
        Me.Label60.Location = New System.Drawing.Point(4, 165)
        Me.Label60.Name = "Label60"
        Me.Label60.Size = New System.Drawing.Size(51, 13)
        Me.Label60.TabIndex = 17
        Me.Label60.Text = "Seed File"
        '
        'Label61
        '
        Me.Label61.AutoSize = True
        Me.Label61.Location = New System.Drawing.Point(6, 26)
        Me.Label61.Name = "Label61"
        Me.Label61.Size = New System.Drawing.Size(345, 13)
        Me.Label61.TabIndex = 0
        Me.Label61.Text = "Only used when SuperSection is launched and MicroStation is not open"
        '
        'btnUserConfig
        '
        Me.btnUserConfig.Location = New System.Drawing.Point(568, 122)
        Me.btnUserConfig.Name = "btnUserConfig"
        Me.btnUserConfig.Size = New System.Drawing.Size(37, 23)
        Me.btnUserConfig.TabIndex = 16
        Me.btnUserConfig.Text = "..."
        Me.btnUserConfig.UseVisualStyleBackColor = True
        '
        'Label58
        '
        Me.Label58.AutoSize = True
        Me.Label58.Location = New System.Drawing.Point(4, 100)
        Me.Label58.Name = "Label58"
        Me.Label58.Size = New System.Drawing.Size(110, 13)
        Me.Label58.TabIndex = 11
        Me.Label58.Text = "MicroStation Location"
        '
        'txtUserConfig
        '
        Me.txtUserConfig.Location = New System.Drawing.Point(121, 125)
        Me.txtUserConfig.Name = "txtUserConfig"
        Me.txtUserConfig.Size = New System.Drawing.Size(440, 20)
        Me.txtUserConfig.TabIndex = 15
        '
        'txtUstation
        '
        Me.txtUstation.Location = New System.Drawing.Point(121, 92)
        Me.txtUstation.Name = "txtUstation"
        Me.txtUstation.Size = New System.Drawing.Size(440, 20)
        Me.txtUstation.TabIndex = 12
        '
        'Label59
        '
        Me.Label59.AutoSize = True
        Me.Label59.Location = New System.Drawing.Point(4, 133)
        Me.Label59.Name = "Label59"
        Me.Label59.Size = New System.Drawing.Size(94, 13)
        Me.Label59.TabIndex = 14
        Me.Label59.Text = "User Configuration"
        '
        'mtnUstationLocation
        '
        Me.mtnUstationLocation.Location = New System.Drawing.Point(568, 89)
        Me.mtnUstationLocation.Name = "mtnUstationLocation"
        Me.mtnUstationLocation.Size = New System.Drawing.Size(37, 23)
        Me.mtnUstationLocation.TabIndex = 13
        Me.mtnUstationLocation.Text = "..."
        Me.mtnUstationLocation.UseVisualStyleBackColor = True
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(378, 571)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(89, 13)
        Me.Label8.TabIndex = 7
        Me.Label8.Text = "Draw Dimensions"
        Me.Label8.Visible = False
        '
        'cboxSection
        '
        Me.cboxSection.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboxSection.FormattingEnabled = True
        Me.cboxSection.Items.AddRange(New Object() {"Full", "Left", "Right"})
        Me.cboxSection.Location = New System.Drawing.Point(263, 578)
        Me.cboxSection.Name = "cboxSection"
        Me.cboxSection.Size = New System.Drawing.Size(90, 21)
        Me.cboxSection.TabIndex = 3
        Me.cboxSection.Visible = False
        '
        'cboxDimensions
        '
        Me.cboxDimensions.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboxDimensions.FormattingEnabled = True
        Me.cboxDimensions.Items.AddRange(New Object() {"Full", "None"})
        Me.cboxDimensions.Location = New System.Drawing.Point(348, 568)
        Me.cboxDimensions.Name = "cboxDimensions"
        Me.cboxDimensions.Size = New System.Drawing.Size(90, 21)
        Me.cboxDimensions.TabIndex = 4
        Me.cboxDimensions.Visible = False
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(260, 581)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(82, 13)
        Me.Label7.TabIndex = 6
        Me.Label7.Text = "Type of Section"
        Me.Label7.Visible = False
        '
        'cbRightRaisedSidewalk
        '
        Me.cbRightRaisedSidewalk.AutoSize = True
        Me.cbRightRaisedSidewalk.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.cbRightRaisedSidewalk.Location = New System.Drawing.Point(137, 596)
        Me.cbRightRaisedSidewalk.Name = "cbRightRaisedSidewalk"
        Me.cbRightRaisedSidewalk.Size = New System.Drawing.Size(120, 17)
        Me.cbRightRaisedSidewalk.TabIndex = 5
        Me.cbRightRaisedSidewalk.Text = "Raised Sidewalk     "
        Me.cbRightRaisedSidewalk.UseVisualStyleBackColor = True
        Me.cbRightRaisedSidewalk.Visible = False
        '
        'cbLeftRaisedSidewalk
        '
        Me.cbLeftRaisedSidewalk.AutoSize = True
        Me.cbLeftRaisedSidewalk.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.cbLeftRaisedSidewalk.Location = New System.Drawing.Point(137, 582)
        Me.cbLeftRaisedSidewalk.Name = "cbLeftRaisedSidewalk"
        Me.cbLeftRaisedSidewalk.Size = New System.Drawing.Size(120, 17)
        Me.cbLeftRaisedSidewalk.TabIndex = 5
        Me.cbLeftRaisedSidewalk.Text = "Raised Sidewalk     "
        Me.cbLeftRaisedSidewalk.UseVisualStyleBackColor = True
        Me.cbLeftRaisedSidewalk.Visible = False
        '
        'MenuStrip1
        '
        Me.MenuStrip1.Dock = System.Windows.Forms.DockStyle.None
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.FileToolStripMenuItem, Me.ToolsToolStripMenuItem})
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.MinimumSize = New System.Drawing.Size(10, 10)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Size = New System.Drawing.Size(93, 24)
        Me.MenuStrip1.TabIndex = 0
        Me.MenuStrip1.Text = "MenuStrip1"
        '
        'FileToolStripMenuItem
        '
        Me.FileToolStripMenuItem.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.FileToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.OpenToolStripMenuItem, Me.SaveToolStripMenuItem, Me.SaveAsToolStripMenuItem, Me.ExitToolStripMenuItem})
        Me.FileToolStripMenuItem.Name = "FileToolStripMenuItem"
        Me.FileToolStripMenuItem.Size = New System.Drawing.Size(37, 20)
        Me.FileToolStripMenuItem.Text = "File"
        '
        'OpenToolStripMenuItem
        '
        Me.OpenToolStripMenuItem.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.OpenToolStripMenuItem.Name = "OpenToolStripMenuItem"
        Me.OpenToolStripMenuItem.Size = New System.Drawing.Size(114, 22)
        Me.OpenToolStripMenuItem.Text = "Open"
        '
        'SaveToolStripMenuItem
        '
        Me.SaveToolStripMenuItem.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.SaveToolStripMenuItem.Name = "SaveToolStripMenuItem"
        Me.SaveToolStripMenuItem.Size = New System.Drawing.Size(114, 22)
        Me.SaveToolStripMenuItem.Text = "Save"
        '
        'SaveAsToolStripMenuItem
        '
        Me.SaveAsToolStripMenuItem.Name = "SaveAsToolStripMenuItem"
        Me.SaveAsToolStripMenuItem.Size = New System.Drawing.Size(114, 22)
        Me.SaveAsToolStripMenuItem.Text = "Save As"
        '
        'ExitToolStripMenuItem
        '
        Me.ExitToolStripMenuItem.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.ExitToolStripMenuItem.Name = "ExitToolStripMenuItem"
        Me.ExitToolStripMenuItem.Size = New System.Drawing.Size(114, 22)
        Me.ExitToolStripMenuItem.Text = "Exit"
        '
        'ToolsToolStripMenuItem
        '
        Me.ToolsToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MicroStationSettingsToolStripMenuItem, Me.PreferenceFileLoctaToolStripMenuItem})
        Me.ToolsToolStripMenuItem.Name = "ToolsToolStripMenuItem"
        Me.ToolsToolStripMenuItem.Size = New System.Drawing.Size(48, 20)
        Me.ToolsToolStripMenuItem.Text = "Tools"
        '
        'MicroStationSettingsToolStripMenuItem
        '
        Me.MicroStationSettingsToolStripMenuItem.Name = "MicroStationSettingsToolStripMenuItem"
        Me.MicroStationSettingsToolStripMenuItem.Size = New System.Drawing.Size(200, 22)
        Me.MicroStationSettingsToolStripMenuItem.Text = "MicroStation Settings"
        '
        'PreferenceFileLoctaToolStripMenuItem
        '
        Me.PreferenceFileLoctaToolStripMenuItem.Name = "PreferenceFileLoctaToolStripMenuItem"
        Me.PreferenceFileLoctaToolStripMenuItem.Size = New System.Drawing.Size(200, 22)
        Me.PreferenceFileLoctaToolStripMenuItem.Text = "Preference File Location"
        '
        'cmdExit
        '
        Me.cmdExit.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdExit.Location = New System.Drawing.Point(569, 590)
        Me.cmdExit.Name = "cmdExit"
        Me.cmdExit.Size = New System.Drawing.Size(75, 23)
        Me.cmdExit.TabIndex = 3
        Me.cmdExit.Text = "Exit"
        Me.cmdExit.UseVisualStyleBackColor = True
        '
        'cmdDraw
        '
        Me.cmdDraw.Location = New System.Drawing.Point(476, 590)
        Me.cmdDraw.Name = "cmdDraw"
        Me.cmdDraw.Size = New System.Drawing.Size(75, 23)
        Me.cmdDraw.TabIndex = 4
        Me.cmdDraw.Text = "Draw"
        Me.cmdDraw.UseVisualStyleBackColor = True
        '
        'SaveFileDialog1
        '
        Me.SaveFileDialog1.DefaultExt = "dgn"
        Me.SaveFileDialog1.FileName = "TypicalSectionXX"
        Me.SaveFileDialog1.Title = "Select Destination Folder for Storing MicroStation file."
        '
        'Label51
        '
        Me.Label51.AutoSize = True
        Me.Label51.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.841584!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label51.ForeColor = System.Drawing.Color.Red
        Me.Label51.Location = New System.Drawing.Point(68, 565)
        Me.Label51.Name = "Label51"
        Me.Label51.Size = New System.Drawing.Size(216, 13)
        Me.Label51.TabIndex = 8
        Me.Label51.Text = "All location measurements are in feet"
        Me.Label51.Visible = False
        '
        'JunkToolStripMenuItem
        '
        Me.JunkToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.Junk2ToolStripMenuItem})
        Me.JunkToolStripMenuItem.Name = "JunkToolStripMenuItem"
        Me.JunkToolStripMenuItem.Size = New System.Drawing.Size(41, 20)
        Me.JunkToolStripMenuItem.Text = "Junk"
        '
        'Junk2ToolStripMenuItem
        '
        Me.Junk2ToolStripMenuItem.Name = "Junk2ToolStripMenuItem"
        Me.Junk2ToolStripMenuItem.Size = New System.Drawing.Size(103, 22)
        Me.Junk2ToolStripMenuItem.Text = "junk2"
        '
        'frmSuperSection
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(656, 623)
        Me.Controls.Add(Me.cbRightRaisedSidewalk)
        Me.Controls.Add(Me.cmdDraw)
        Me.Controls.Add(Me.cmdExit)
        Me.Controls.Add(Me.Label8)
        Me.Controls.Add(Me.cbLeftRaisedSidewalk)
        Me.Controls.Add(Me.rbFLBulbT)
        Me.Controls.Add(Me.cboxDimensions)
        Me.Controls.Add(Me.cboxSection)
        Me.Controls.Add(Me.tabPageDraw)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.MenuStrip1)
        Me.Controls.Add(Me.Label51)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = My.Resources.Resources.Icon1
        Me.MainMenuStrip = Me.MenuStrip1
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmSuperSection"
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.Text = "SuperSection Generator - Default File Settings"
        Me.tbPageBeams.ResumeLayout(False)
        Me.tbPageBeams.PerformLayout()
        CType(Me.pbBeams, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gbBeamSpacing.ResumeLayout(False)
        Me.gbBeamSpacing.PerformLayout()
        Me.gbBeamDefinition.ResumeLayout(False)
        Me.gbBeamDefinition.PerformLayout()
        Me.tabPageBeam.ResumeLayout(False)
        Me.TabLeftBeamPage.ResumeLayout(False)
        Me.TabLeftBeamPage.PerformLayout()
        Me.TabMainBeamPage.ResumeLayout(False)
        Me.TabMainBeamPage.PerformLayout()
        Me.TabPage2.ResumeLayout(False)
        Me.TabPage2.PerformLayout()
        Me.tabPageDraw.ResumeLayout(False)
        Me.tbPageSlab.ResumeLayout(False)
        Me.tbPageSlab.PerformLayout()
        Me.GroupBox7.ResumeLayout(False)
        Me.GroupBox7.PerformLayout()
        Me.GroupBox8.ResumeLayout(False)
        Me.GroupBox8.PerformLayout()
        Me.GroupBox6.ResumeLayout(False)
        Me.GroupBox6.PerformLayout()
        CType(Me.pbSlab, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tbPageReinforcing.ResumeLayout(False)
        Me.gbDiaphragmReinforcing.ResumeLayout(False)
        Me.gbDiaphragmReinforcing.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.gbDistribution.ResumeLayout(False)
        Me.gbDistribution.PerformLayout()
        Me.gbContinuity.ResumeLayout(False)
        Me.gbContinuity.PerformLayout()
        Me.gbLongitudinal.ResumeLayout(False)
        Me.gbLongitudinal.PerformLayout()
        Me.gbTransverse.ResumeLayout(False)
        Me.gbTransverse.PerformLayout()
        Me.tbPageLabels.ResumeLayout(False)
        Me.tbPageLabels.PerformLayout()
        Me.TabPage1.ResumeLayout(False)
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
