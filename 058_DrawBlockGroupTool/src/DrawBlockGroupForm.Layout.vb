Partial Public Class DrawBlockGroupForm
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.TabControlDrawBlockGroup = New System.Windows.Forms.TabControl()
        Me.TabPageBlocks = New System.Windows.Forms.TabPage()
        Me.btnLoadPattern = New System.Windows.Forms.Button()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.DropDownDownstreamBlockScale = New System.Windows.Forms.ComboBox()
        Me.btnSavePattern = New System.Windows.Forms.Button()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.DropDownCenterBlockScale = New System.Windows.Forms.ComboBox()
        Me.ButtonBrowseForDownstreamBlock = New System.Windows.Forms.Button()
        Me.DropDownUpstreamBlockScale = New System.Windows.Forms.ComboBox()
        Me.ButtonBrowseForCenterBlock = New System.Windows.Forms.Button()
        Me.ButtonBrowseForUpstreamBlock = New System.Windows.Forms.Button()
        Me.PictureBoxDownStreamBlock = New System.Windows.Forms.PictureBox()
        Me.PictureBoxCenterBlock = New System.Windows.Forms.PictureBox()
        Me.PictureBoxUpstreamBlock = New System.Windows.Forms.PictureBox()
        Me.LabelDownstreamBlockOffset = New System.Windows.Forms.Label()
        Me.LabelDownstreamBlockSpacing = New System.Windows.Forms.Label()
        Me.LabelCenterBlockOffset = New System.Windows.Forms.Label()
        Me.LabelUpstreamBlockSpacing = New System.Windows.Forms.Label()
        Me.LabelUpstreamBlockOffset = New System.Windows.Forms.Label()
        Me.TextBoxDownStreamBlockOffset = New System.Windows.Forms.TextBox()
        Me.TextBoxDownstreamBlockSpacing = New System.Windows.Forms.TextBox()
        Me.TextBoxCenterBlockOffset = New System.Windows.Forms.TextBox()
        Me.TextBoxUpstreamBlockSpacing = New System.Windows.Forms.TextBox()
        Me.TextBoxUpstreamBlockOffset = New System.Windows.Forms.TextBox()
        Me.DropDownDownstreamBlockPlacement = New System.Windows.Forms.ComboBox()
        Me.DropDownUpstreamBlockPlacement = New System.Windows.Forms.ComboBox()
        Me.CheckboxEnableDownstreamBlock = New System.Windows.Forms.CheckBox()
        Me.CheckboxEnableUpstreamBlock = New System.Windows.Forms.CheckBox()
        Me.DropDownDownstreamBlock = New System.Windows.Forms.ComboBox()
        Me.DropDownCenterBlock = New System.Windows.Forms.ComboBox()
        Me.DropDownUpstreamBlock = New System.Windows.Forms.ComboBox()
        Me.TabPageLocation = New System.Windows.Forms.TabPage()
        Me.GroupBoxJustification = New System.Windows.Forms.GroupBox()
        Me.DropDownBlockToJustify = New System.Windows.Forms.ComboBox()
        Me.DropDownJustification = New System.Windows.Forms.ComboBox()
        Me.GroupBoxSpacingAndAngle = New System.Windows.Forms.GroupBox()
        Me.LabelSpacing = New System.Windows.Forms.Label()
        Me.DropDownSpacing = New System.Windows.Forms.ComboBox()
        Me.TextBoxSpacingAmount = New System.Windows.Forms.TextBox()
        Me.TextBoxAngle = New System.Windows.Forms.TextBox()
        Me.LabelAngle = New System.Windows.Forms.Label()
        Me.DropDownAngleOrientation = New System.Windows.Forms.ComboBox()
        Me.GroupBoxBlockPlacementRange = New System.Windows.Forms.GroupBox()
        Me.LabelEndPointBufferDistance = New System.Windows.Forms.Label()
        Me.TextBoxBeginPoint = New System.Windows.Forms.TextBox()
        Me.ButtonSelectEndPoint = New System.Windows.Forms.Button()
        Me.TextBoxEndPoint = New System.Windows.Forms.TextBox()
        Me.ButtonSelectBeginPoint = New System.Windows.Forms.Button()
        Me.TextBoxBeginPointBufferDistance = New System.Windows.Forms.TextBox()
        Me.TextBoxEndPointBufferDistance = New System.Windows.Forms.TextBox()
        Me.LabelBeginPoint = New System.Windows.Forms.Label()
        Me.LabelBeginPointBufferDistance = New System.Windows.Forms.Label()
        Me.LabelEndPoint = New System.Windows.Forms.Label()
        Me.GroupBoxSelectEntity = New System.Windows.Forms.GroupBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.LabelAssociateAlignment = New System.Windows.Forms.Label()
        Me.ButtonRefreshAlignments = New System.Windows.Forms.Button()
        Me.ComboBoxAssociateAlignment = New System.Windows.Forms.ComboBox()
        Me.LabelEntitySelected = New System.Windows.Forms.Label()
        Me.ButtonSelectEntity = New System.Windows.Forms.Button()
        Me.DropDownEntityType = New System.Windows.Forms.ComboBox()
        Me.ButtonDrawBlockGroup = New System.Windows.Forms.Button()
        Me.HelpProvider1 = New System.Windows.Forms.HelpProvider()
        Me.CheckBoxGroupingEnabled = New System.Windows.Forms.CheckBox()
        Me.ToolTipUpStreamBlock = New System.Windows.Forms.ToolTip(Me.components)
        Me.ToolTipCenterBlock = New System.Windows.Forms.ToolTip(Me.components)
        Me.ToolTipDownStreamBlock = New System.Windows.Forms.ToolTip(Me.components)
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip()
        Me.FileToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.OpenToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SaveToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ButtonInformation = New System.Windows.Forms.Button()
        Me.CheckBoxEnablePickStyle = New System.Windows.Forms.CheckBox()
        Me.TabControlDrawBlockGroup.SuspendLayout()
        Me.TabPageBlocks.SuspendLayout()
        CType(Me.PictureBoxDownStreamBlock, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBoxCenterBlock, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBoxUpstreamBlock, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabPageLocation.SuspendLayout()
        Me.GroupBoxJustification.SuspendLayout()
        Me.GroupBoxSpacingAndAngle.SuspendLayout()
        Me.GroupBoxBlockPlacementRange.SuspendLayout()
        Me.GroupBoxSelectEntity.SuspendLayout()
        Me.MenuStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'TabControlDrawBlockGroup
        '
        Me.TabControlDrawBlockGroup.Controls.Add(Me.TabPageBlocks)
        Me.TabControlDrawBlockGroup.Controls.Add(Me.TabPageLocation)
        Me.TabControlDrawBlockGroup.Dock = System.Windows.Forms.DockStyle.Top
        Me.TabControlDrawBlockGroup.Location = New System.Drawing.Point(0, 0)
        Me.TabControlDrawBlockGroup.Margin = New System.Windows.Forms.Padding(0)
        Me.TabControlDrawBlockGroup.Name = "TabControlDrawBlockGroup"
        Me.TabControlDrawBlockGroup.Padding = New System.Drawing.Point(82, 3)
        Me.TabControlDrawBlockGroup.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.TabControlDrawBlockGroup.SelectedIndex = 0
        Me.TabControlDrawBlockGroup.Size = New System.Drawing.Size(497, 330)
        Me.TabControlDrawBlockGroup.TabIndex = 16
        '
        'TabPageBlocks
        '
        Me.TabPageBlocks.BackColor = System.Drawing.SystemColors.Menu
        Me.TabPageBlocks.Controls.Add(Me.btnLoadPattern)
        Me.TabPageBlocks.Controls.Add(Me.Label3)
        Me.TabPageBlocks.Controls.Add(Me.DropDownDownstreamBlockScale)
        Me.TabPageBlocks.Controls.Add(Me.btnSavePattern)
        Me.TabPageBlocks.Controls.Add(Me.Label2)
        Me.TabPageBlocks.Controls.Add(Me.Label1)
        Me.TabPageBlocks.Controls.Add(Me.DropDownCenterBlockScale)
        Me.TabPageBlocks.Controls.Add(Me.ButtonBrowseForDownstreamBlock)
        Me.TabPageBlocks.Controls.Add(Me.DropDownUpstreamBlockScale)
        Me.TabPageBlocks.Controls.Add(Me.ButtonBrowseForCenterBlock)
        Me.TabPageBlocks.Controls.Add(Me.ButtonBrowseForUpstreamBlock)
        Me.TabPageBlocks.Controls.Add(Me.PictureBoxDownStreamBlock)
        Me.TabPageBlocks.Controls.Add(Me.PictureBoxCenterBlock)
        Me.TabPageBlocks.Controls.Add(Me.PictureBoxUpstreamBlock)
        Me.TabPageBlocks.Controls.Add(Me.LabelDownstreamBlockOffset)
        Me.TabPageBlocks.Controls.Add(Me.LabelDownstreamBlockSpacing)
        Me.TabPageBlocks.Controls.Add(Me.LabelCenterBlockOffset)
        Me.TabPageBlocks.Controls.Add(Me.LabelUpstreamBlockSpacing)
        Me.TabPageBlocks.Controls.Add(Me.LabelUpstreamBlockOffset)
        Me.TabPageBlocks.Controls.Add(Me.TextBoxDownStreamBlockOffset)
        Me.TabPageBlocks.Controls.Add(Me.TextBoxDownstreamBlockSpacing)
        Me.TabPageBlocks.Controls.Add(Me.TextBoxCenterBlockOffset)
        Me.TabPageBlocks.Controls.Add(Me.TextBoxUpstreamBlockSpacing)
        Me.TabPageBlocks.Controls.Add(Me.TextBoxUpstreamBlockOffset)
        Me.TabPageBlocks.Controls.Add(Me.DropDownDownstreamBlockPlacement)
        Me.TabPageBlocks.Controls.Add(Me.DropDownUpstreamBlockPlacement)
        Me.TabPageBlocks.Controls.Add(Me.CheckboxEnableDownstreamBlock)
        Me.TabPageBlocks.Controls.Add(Me.CheckboxEnableUpstreamBlock)
        Me.TabPageBlocks.Controls.Add(Me.DropDownDownstreamBlock)
        Me.TabPageBlocks.Controls.Add(Me.DropDownCenterBlock)
        Me.TabPageBlocks.Controls.Add(Me.DropDownUpstreamBlock)
        Me.TabPageBlocks.Location = New System.Drawing.Point(4, 22)
        Me.TabPageBlocks.Margin = New System.Windows.Forms.Padding(10)
        Me.TabPageBlocks.Name = "TabPageBlocks"
        Me.TabPageBlocks.Padding = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.TabPageBlocks.Size = New System.Drawing.Size(489, 304)
        Me.TabPageBlocks.TabIndex = 0
        Me.TabPageBlocks.Text = "Block Group"
        '
        'btnLoadPattern
        '
        Me.btnLoadPattern.Location = New System.Drawing.Point(98, 6)
        Me.btnLoadPattern.Name = "btnLoadPattern"
        Me.btnLoadPattern.Size = New System.Drawing.Size(86, 23)
        Me.btnLoadPattern.TabIndex = 26
        Me.btnLoadPattern.Text = "Load Pattern"
        Me.btnLoadPattern.UseVisualStyleBackColor = True
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(246, 242)
        Me.Label3.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(34, 13)
        Me.Label3.TabIndex = 24
        Me.Label3.Text = "Scale"
        Me.Label3.Visible = False
        '
        'DropDownDownstreamBlockScale
        '
        Me.DropDownDownstreamBlockScale.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.DropDownDownstreamBlockScale.FormattingEnabled = True
        Me.DropDownDownstreamBlockScale.Location = New System.Drawing.Point(286, 237)
        Me.DropDownDownstreamBlockScale.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.DropDownDownstreamBlockScale.Name = "DropDownDownstreamBlockScale"
        Me.DropDownDownstreamBlockScale.Size = New System.Drawing.Size(96, 21)
        Me.DropDownDownstreamBlockScale.TabIndex = 2
        Me.DropDownDownstreamBlockScale.Visible = False
        '
        'btnSavePattern
        '
        Me.btnSavePattern.Location = New System.Drawing.Point(8, 6)
        Me.btnSavePattern.Name = "btnSavePattern"
        Me.btnSavePattern.Size = New System.Drawing.Size(86, 23)
        Me.btnSavePattern.TabIndex = 25
        Me.btnSavePattern.Text = "Save Pattern"
        Me.btnSavePattern.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(246, 172)
        Me.Label2.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(34, 13)
        Me.Label2.TabIndex = 23
        Me.Label2.Text = "Scale"
        Me.Label2.Visible = False
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(246, 73)
        Me.Label1.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(34, 13)
        Me.Label1.TabIndex = 22
        Me.Label1.Text = "Scale"
        Me.Label1.Visible = False
        '
        'DropDownCenterBlockScale
        '
        Me.DropDownCenterBlockScale.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.DropDownCenterBlockScale.FormattingEnabled = True
        Me.DropDownCenterBlockScale.Location = New System.Drawing.Point(286, 169)
        Me.DropDownCenterBlockScale.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.DropDownCenterBlockScale.Name = "DropDownCenterBlockScale"
        Me.DropDownCenterBlockScale.Size = New System.Drawing.Size(96, 21)
        Me.DropDownCenterBlockScale.TabIndex = 1
        Me.DropDownCenterBlockScale.Visible = False
        '
        'ButtonBrowseForDownstreamBlock
        '
        Me.ButtonBrowseForDownstreamBlock.Enabled = False
        Me.ButtonBrowseForDownstreamBlock.Image = My.Resources.Resources.Browse
        Me.ButtonBrowseForDownstreamBlock.Location = New System.Drawing.Point(256, 262)
        Me.ButtonBrowseForDownstreamBlock.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.ButtonBrowseForDownstreamBlock.Name = "ButtonBrowseForDownstreamBlock"
        Me.ButtonBrowseForDownstreamBlock.Size = New System.Drawing.Size(24, 25)
        Me.ButtonBrowseForDownstreamBlock.TabIndex = 14
        Me.ButtonBrowseForDownstreamBlock.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.ButtonBrowseForDownstreamBlock.UseVisualStyleBackColor = True
        '
        'DropDownUpstreamBlockScale
        '
        Me.DropDownUpstreamBlockScale.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.DropDownUpstreamBlockScale.FormattingEnabled = True
        Me.DropDownUpstreamBlockScale.Location = New System.Drawing.Point(286, 68)
        Me.DropDownUpstreamBlockScale.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.DropDownUpstreamBlockScale.Name = "DropDownUpstreamBlockScale"
        Me.DropDownUpstreamBlockScale.Size = New System.Drawing.Size(96, 21)
        Me.DropDownUpstreamBlockScale.TabIndex = 0
        Me.DropDownUpstreamBlockScale.Visible = False
        '
        'ButtonBrowseForCenterBlock
        '
        Me.ButtonBrowseForCenterBlock.AutoSize = True
        Me.ButtonBrowseForCenterBlock.Image = My.Resources.Resources.Browse
        Me.ButtonBrowseForCenterBlock.Location = New System.Drawing.Point(256, 139)
        Me.ButtonBrowseForCenterBlock.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.ButtonBrowseForCenterBlock.Name = "ButtonBrowseForCenterBlock"
        Me.ButtonBrowseForCenterBlock.Size = New System.Drawing.Size(24, 25)
        Me.ButtonBrowseForCenterBlock.TabIndex = 8
        Me.ButtonBrowseForCenterBlock.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.ButtonBrowseForCenterBlock.UseVisualStyleBackColor = True
        '
        'ButtonBrowseForUpstreamBlock
        '
        Me.ButtonBrowseForUpstreamBlock.AutoSize = True
        Me.ButtonBrowseForUpstreamBlock.Enabled = False
        Me.ButtonBrowseForUpstreamBlock.Image = My.Resources.Resources.Browse
        Me.ButtonBrowseForUpstreamBlock.Location = New System.Drawing.Point(256, 39)
        Me.ButtonBrowseForUpstreamBlock.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.ButtonBrowseForUpstreamBlock.Name = "ButtonBrowseForUpstreamBlock"
        Me.ButtonBrowseForUpstreamBlock.Size = New System.Drawing.Size(24, 25)
        Me.ButtonBrowseForUpstreamBlock.TabIndex = 3
        Me.ButtonBrowseForUpstreamBlock.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.ButtonBrowseForUpstreamBlock.UseVisualStyleBackColor = True
        '
        'PictureBoxDownStreamBlock
        '
        Me.PictureBoxDownStreamBlock.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PictureBoxDownStreamBlock.Enabled = False
        Me.PictureBoxDownStreamBlock.Location = New System.Drawing.Point(392, 208)
        Me.PictureBoxDownStreamBlock.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.PictureBoxDownStreamBlock.Name = "PictureBoxDownStreamBlock"
        Me.PictureBoxDownStreamBlock.Size = New System.Drawing.Size(80, 80)
        Me.PictureBoxDownStreamBlock.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBoxDownStreamBlock.TabIndex = 20
        Me.PictureBoxDownStreamBlock.TabStop = False
        '
        'PictureBoxCenterBlock
        '
        Me.PictureBoxCenterBlock.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PictureBoxCenterBlock.Location = New System.Drawing.Point(392, 125)
        Me.PictureBoxCenterBlock.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.PictureBoxCenterBlock.Name = "PictureBoxCenterBlock"
        Me.PictureBoxCenterBlock.Size = New System.Drawing.Size(80, 80)
        Me.PictureBoxCenterBlock.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBoxCenterBlock.TabIndex = 19
        Me.PictureBoxCenterBlock.TabStop = False
        '
        'PictureBoxUpstreamBlock
        '
        Me.PictureBoxUpstreamBlock.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PictureBoxUpstreamBlock.Enabled = False
        Me.PictureBoxUpstreamBlock.Location = New System.Drawing.Point(392, 39)
        Me.PictureBoxUpstreamBlock.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.PictureBoxUpstreamBlock.Name = "PictureBoxUpstreamBlock"
        Me.PictureBoxUpstreamBlock.Size = New System.Drawing.Size(80, 80)
        Me.PictureBoxUpstreamBlock.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBoxUpstreamBlock.TabIndex = 18
        Me.PictureBoxUpstreamBlock.TabStop = False
        '
        'LabelDownstreamBlockOffset
        '
        Me.LabelDownstreamBlockOffset.AutoSize = True
        Me.LabelDownstreamBlockOffset.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelDownstreamBlockOffset.Location = New System.Drawing.Point(287, 268)
        Me.LabelDownstreamBlockOffset.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.LabelDownstreamBlockOffset.Name = "LabelDownstreamBlockOffset"
        Me.LabelDownstreamBlockOffset.Size = New System.Drawing.Size(35, 13)
        Me.LabelDownstreamBlockOffset.TabIndex = 17
        Me.LabelDownstreamBlockOffset.Text = "Offset"
        '
        'LabelDownstreamBlockSpacing
        '
        Me.LabelDownstreamBlockSpacing.AutoSize = True
        Me.LabelDownstreamBlockSpacing.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelDownstreamBlockSpacing.Location = New System.Drawing.Point(214, 216)
        Me.LabelDownstreamBlockSpacing.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.LabelDownstreamBlockSpacing.Name = "LabelDownstreamBlockSpacing"
        Me.LabelDownstreamBlockSpacing.Size = New System.Drawing.Size(108, 13)
        Me.LabelDownstreamBlockSpacing.TabIndex = 16
        Me.LabelDownstreamBlockSpacing.Text = "Downstream Spacing"
        '
        'LabelCenterBlockOffset
        '
        Me.LabelCenterBlockOffset.AutoSize = True
        Me.LabelCenterBlockOffset.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelCenterBlockOffset.Location = New System.Drawing.Point(287, 145)
        Me.LabelCenterBlockOffset.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.LabelCenterBlockOffset.Name = "LabelCenterBlockOffset"
        Me.LabelCenterBlockOffset.Size = New System.Drawing.Size(35, 13)
        Me.LabelCenterBlockOffset.TabIndex = 15
        Me.LabelCenterBlockOffset.Text = "Offset"
        '
        'LabelUpstreamBlockSpacing
        '
        Me.LabelUpstreamBlockSpacing.AutoSize = True
        Me.LabelUpstreamBlockSpacing.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelUpstreamBlockSpacing.Location = New System.Drawing.Point(228, 99)
        Me.LabelUpstreamBlockSpacing.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.LabelUpstreamBlockSpacing.Name = "LabelUpstreamBlockSpacing"
        Me.LabelUpstreamBlockSpacing.Size = New System.Drawing.Size(94, 13)
        Me.LabelUpstreamBlockSpacing.TabIndex = 14
        Me.LabelUpstreamBlockSpacing.Text = "Upstream Spacing"
        '
        'LabelUpstreamBlockOffset
        '
        Me.LabelUpstreamBlockOffset.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.LabelUpstreamBlockOffset.AutoSize = True
        Me.LabelUpstreamBlockOffset.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelUpstreamBlockOffset.Location = New System.Drawing.Point(287, 42)
        Me.LabelUpstreamBlockOffset.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.LabelUpstreamBlockOffset.Name = "LabelUpstreamBlockOffset"
        Me.LabelUpstreamBlockOffset.Size = New System.Drawing.Size(35, 13)
        Me.LabelUpstreamBlockOffset.TabIndex = 13
        Me.LabelUpstreamBlockOffset.Text = "Offset"
        '
        'TextBoxDownStreamBlockOffset
        '
        Me.TextBoxDownStreamBlockOffset.Enabled = False
        Me.TextBoxDownStreamBlockOffset.Location = New System.Drawing.Point(328, 265)
        Me.TextBoxDownStreamBlockOffset.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.TextBoxDownStreamBlockOffset.MaxLength = 7
        Me.TextBoxDownStreamBlockOffset.Name = "TextBoxDownStreamBlockOffset"
        Me.TextBoxDownStreamBlockOffset.Size = New System.Drawing.Size(54, 20)
        Me.TextBoxDownStreamBlockOffset.TabIndex = 15
        Me.TextBoxDownStreamBlockOffset.Text = "0.00"
        '
        'TextBoxDownstreamBlockSpacing
        '
        Me.TextBoxDownstreamBlockSpacing.Cursor = System.Windows.Forms.Cursors.Arrow
        Me.TextBoxDownstreamBlockSpacing.Enabled = False
        Me.TextBoxDownstreamBlockSpacing.Location = New System.Drawing.Point(328, 213)
        Me.TextBoxDownstreamBlockSpacing.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.TextBoxDownstreamBlockSpacing.MaxLength = 7
        Me.TextBoxDownstreamBlockSpacing.Name = "TextBoxDownstreamBlockSpacing"
        Me.TextBoxDownstreamBlockSpacing.Size = New System.Drawing.Size(54, 20)
        Me.TextBoxDownstreamBlockSpacing.TabIndex = 11
        Me.TextBoxDownstreamBlockSpacing.Text = "0.00"
        '
        'TextBoxCenterBlockOffset
        '
        Me.TextBoxCenterBlockOffset.Location = New System.Drawing.Point(328, 143)
        Me.TextBoxCenterBlockOffset.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.TextBoxCenterBlockOffset.MaxLength = 7
        Me.TextBoxCenterBlockOffset.Name = "TextBoxCenterBlockOffset"
        Me.TextBoxCenterBlockOffset.Size = New System.Drawing.Size(54, 20)
        Me.TextBoxCenterBlockOffset.TabIndex = 9
        Me.TextBoxCenterBlockOffset.Text = "0.00"
        '
        'TextBoxUpstreamBlockSpacing
        '
        Me.TextBoxUpstreamBlockSpacing.Enabled = False
        Me.TextBoxUpstreamBlockSpacing.Location = New System.Drawing.Point(328, 96)
        Me.TextBoxUpstreamBlockSpacing.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.TextBoxUpstreamBlockSpacing.MaxLength = 7
        Me.TextBoxUpstreamBlockSpacing.Name = "TextBoxUpstreamBlockSpacing"
        Me.TextBoxUpstreamBlockSpacing.Size = New System.Drawing.Size(54, 20)
        Me.TextBoxUpstreamBlockSpacing.TabIndex = 6
        Me.TextBoxUpstreamBlockSpacing.Text = "0.00"
        '
        'TextBoxUpstreamBlockOffset
        '
        Me.TextBoxUpstreamBlockOffset.Enabled = False
        Me.TextBoxUpstreamBlockOffset.Location = New System.Drawing.Point(328, 39)
        Me.TextBoxUpstreamBlockOffset.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.TextBoxUpstreamBlockOffset.MaxLength = 7
        Me.TextBoxUpstreamBlockOffset.Name = "TextBoxUpstreamBlockOffset"
        Me.TextBoxUpstreamBlockOffset.Size = New System.Drawing.Size(54, 20)
        Me.TextBoxUpstreamBlockOffset.TabIndex = 4
        Me.TextBoxUpstreamBlockOffset.Text = "0.00"
        '
        'DropDownDownstreamBlockPlacement
        '
        Me.DropDownDownstreamBlockPlacement.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.DropDownDownstreamBlockPlacement.Enabled = False
        Me.DropDownDownstreamBlockPlacement.FormattingEnabled = True
        Me.DropDownDownstreamBlockPlacement.Location = New System.Drawing.Point(30, 211)
        Me.DropDownDownstreamBlockPlacement.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.DropDownDownstreamBlockPlacement.Name = "DropDownDownstreamBlockPlacement"
        Me.DropDownDownstreamBlockPlacement.Size = New System.Drawing.Size(120, 21)
        Me.DropDownDownstreamBlockPlacement.TabIndex = 10
        '
        'DropDownUpstreamBlockPlacement
        '
        Me.DropDownUpstreamBlockPlacement.BackColor = System.Drawing.SystemColors.Window
        Me.DropDownUpstreamBlockPlacement.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.DropDownUpstreamBlockPlacement.Enabled = False
        Me.DropDownUpstreamBlockPlacement.FormattingEnabled = True
        Me.DropDownUpstreamBlockPlacement.Location = New System.Drawing.Point(30, 94)
        Me.DropDownUpstreamBlockPlacement.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.DropDownUpstreamBlockPlacement.Name = "DropDownUpstreamBlockPlacement"
        Me.DropDownUpstreamBlockPlacement.Size = New System.Drawing.Size(120, 21)
        Me.DropDownUpstreamBlockPlacement.TabIndex = 5
        '
        'CheckboxEnableDownstreamBlock
        '
        Me.CheckboxEnableDownstreamBlock.AutoSize = True
        Me.CheckboxEnableDownstreamBlock.Location = New System.Drawing.Point(8, 268)
        Me.CheckboxEnableDownstreamBlock.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.CheckboxEnableDownstreamBlock.Name = "CheckboxEnableDownstreamBlock"
        Me.CheckboxEnableDownstreamBlock.Size = New System.Drawing.Size(15, 14)
        Me.CheckboxEnableDownstreamBlock.TabIndex = 12
        Me.CheckboxEnableDownstreamBlock.UseVisualStyleBackColor = True
        '
        'CheckboxEnableUpstreamBlock
        '
        Me.CheckboxEnableUpstreamBlock.AutoSize = True
        Me.CheckboxEnableUpstreamBlock.Location = New System.Drawing.Point(8, 45)
        Me.CheckboxEnableUpstreamBlock.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.CheckboxEnableUpstreamBlock.Name = "CheckboxEnableUpstreamBlock"
        Me.CheckboxEnableUpstreamBlock.Size = New System.Drawing.Size(15, 14)
        Me.CheckboxEnableUpstreamBlock.TabIndex = 1
        Me.CheckboxEnableUpstreamBlock.UseVisualStyleBackColor = True
        '
        'DropDownDownstreamBlock
        '
        Me.DropDownDownstreamBlock.Enabled = False
        Me.DropDownDownstreamBlock.FormattingEnabled = True
        Me.DropDownDownstreamBlock.Location = New System.Drawing.Point(30, 263)
        Me.DropDownDownstreamBlock.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.DropDownDownstreamBlock.Name = "DropDownDownstreamBlock"
        Me.DropDownDownstreamBlock.Size = New System.Drawing.Size(220, 21)
        Me.DropDownDownstreamBlock.Sorted = True
        Me.DropDownDownstreamBlock.TabIndex = 13
        '
        'DropDownCenterBlock
        '
        Me.DropDownCenterBlock.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.DropDownCenterBlock.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.CustomSource
        Me.DropDownCenterBlock.FormattingEnabled = True
        Me.DropDownCenterBlock.Location = New System.Drawing.Point(30, 142)
        Me.DropDownCenterBlock.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.DropDownCenterBlock.Name = "DropDownCenterBlock"
        Me.DropDownCenterBlock.Size = New System.Drawing.Size(220, 21)
        Me.DropDownCenterBlock.Sorted = True
        Me.DropDownCenterBlock.TabIndex = 7
        '
        'DropDownUpstreamBlock
        '
        Me.DropDownUpstreamBlock.DropDownWidth = 220
        Me.DropDownUpstreamBlock.Enabled = False
        Me.DropDownUpstreamBlock.FormattingEnabled = True
        Me.DropDownUpstreamBlock.Location = New System.Drawing.Point(30, 42)
        Me.DropDownUpstreamBlock.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.DropDownUpstreamBlock.Name = "DropDownUpstreamBlock"
        Me.DropDownUpstreamBlock.Size = New System.Drawing.Size(220, 21)
        Me.DropDownUpstreamBlock.Sorted = True
        Me.DropDownUpstreamBlock.TabIndex = 2
        '
        'TabPageLocation
        '
        Me.TabPageLocation.BackColor = System.Drawing.SystemColors.Menu
        Me.TabPageLocation.Controls.Add(Me.GroupBoxJustification)
        Me.TabPageLocation.Controls.Add(Me.GroupBoxSpacingAndAngle)
        Me.TabPageLocation.Controls.Add(Me.GroupBoxBlockPlacementRange)
        Me.TabPageLocation.Controls.Add(Me.GroupBoxSelectEntity)
        Me.TabPageLocation.Location = New System.Drawing.Point(4, 22)
        Me.TabPageLocation.Margin = New System.Windows.Forms.Padding(10)
        Me.TabPageLocation.Name = "TabPageLocation"
        Me.TabPageLocation.Size = New System.Drawing.Size(489, 304)
        Me.TabPageLocation.TabIndex = 1
        Me.TabPageLocation.Text = "Location"
        '
        'GroupBoxJustification
        '
        Me.GroupBoxJustification.Controls.Add(Me.DropDownBlockToJustify)
        Me.GroupBoxJustification.Controls.Add(Me.DropDownJustification)
        Me.GroupBoxJustification.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBoxJustification.ForeColor = System.Drawing.SystemColors.HotTrack
        Me.GroupBoxJustification.Location = New System.Drawing.Point(6, 215)
        Me.GroupBoxJustification.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.GroupBoxJustification.Name = "GroupBoxJustification"
        Me.GroupBoxJustification.Padding = New System.Windows.Forms.Padding(0)
        Me.GroupBoxJustification.Size = New System.Drawing.Size(475, 53)
        Me.GroupBoxJustification.TabIndex = 25
        Me.GroupBoxJustification.TabStop = False
        Me.GroupBoxJustification.Text = "Justification"
        '
        'DropDownBlockToJustify
        '
        Me.DropDownBlockToJustify.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.DropDownBlockToJustify.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.DropDownBlockToJustify.FormattingEnabled = True
        Me.DropDownBlockToJustify.Location = New System.Drawing.Point(6, 22)
        Me.DropDownBlockToJustify.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.DropDownBlockToJustify.Name = "DropDownBlockToJustify"
        Me.DropDownBlockToJustify.Size = New System.Drawing.Size(180, 21)
        Me.DropDownBlockToJustify.TabIndex = 27
        '
        'DropDownJustification
        '
        Me.DropDownJustification.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.DropDownJustification.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.DropDownJustification.FormattingEnabled = True
        Me.DropDownJustification.Location = New System.Drawing.Point(282, 22)
        Me.DropDownJustification.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.DropDownJustification.Name = "DropDownJustification"
        Me.DropDownJustification.Size = New System.Drawing.Size(180, 21)
        Me.DropDownJustification.TabIndex = 28
        '
        'GroupBoxSpacingAndAngle
        '
        Me.GroupBoxSpacingAndAngle.Controls.Add(Me.LabelSpacing)
        Me.GroupBoxSpacingAndAngle.Controls.Add(Me.DropDownSpacing)
        Me.GroupBoxSpacingAndAngle.Controls.Add(Me.TextBoxSpacingAmount)
        Me.GroupBoxSpacingAndAngle.Controls.Add(Me.TextBoxAngle)
        Me.GroupBoxSpacingAndAngle.Controls.Add(Me.LabelAngle)
        Me.GroupBoxSpacingAndAngle.Controls.Add(Me.DropDownAngleOrientation)
        Me.GroupBoxSpacingAndAngle.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBoxSpacingAndAngle.ForeColor = System.Drawing.SystemColors.HotTrack
        Me.GroupBoxSpacingAndAngle.Location = New System.Drawing.Point(6, 167)
        Me.GroupBoxSpacingAndAngle.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.GroupBoxSpacingAndAngle.Name = "GroupBoxSpacingAndAngle"
        Me.GroupBoxSpacingAndAngle.Padding = New System.Windows.Forms.Padding(0)
        Me.GroupBoxSpacingAndAngle.Size = New System.Drawing.Size(475, 46)
        Me.GroupBoxSpacingAndAngle.TabIndex = 24
        Me.GroupBoxSpacingAndAngle.TabStop = False
        Me.GroupBoxSpacingAndAngle.Text = "Spacing and Angle"
        '
        'LabelSpacing
        '
        Me.LabelSpacing.AutoSize = True
        Me.LabelSpacing.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelSpacing.ForeColor = System.Drawing.SystemColors.ControlText
        Me.LabelSpacing.Location = New System.Drawing.Point(3, 19)
        Me.LabelSpacing.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.LabelSpacing.Name = "LabelSpacing"
        Me.LabelSpacing.Size = New System.Drawing.Size(46, 13)
        Me.LabelSpacing.TabIndex = 15
        Me.LabelSpacing.Text = "Spacing"
        '
        'DropDownSpacing
        '
        Me.DropDownSpacing.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.DropDownSpacing.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.DropDownSpacing.FormattingEnabled = True
        Me.DropDownSpacing.Location = New System.Drawing.Point(58, 17)
        Me.DropDownSpacing.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.DropDownSpacing.Name = "DropDownSpacing"
        Me.DropDownSpacing.Size = New System.Drawing.Size(100, 21)
        Me.DropDownSpacing.TabIndex = 23
        '
        'TextBoxSpacingAmount
        '
        Me.TextBoxSpacingAmount.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TextBoxSpacingAmount.Location = New System.Drawing.Point(162, 17)
        Me.TextBoxSpacingAmount.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.TextBoxSpacingAmount.MaxLength = 7
        Me.TextBoxSpacingAmount.Name = "TextBoxSpacingAmount"
        Me.TextBoxSpacingAmount.Size = New System.Drawing.Size(50, 20)
        Me.TextBoxSpacingAmount.TabIndex = 24
        Me.TextBoxSpacingAmount.Text = "0.00"
        '
        'TextBoxAngle
        '
        Me.TextBoxAngle.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TextBoxAngle.Location = New System.Drawing.Point(412, 17)
        Me.TextBoxAngle.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.TextBoxAngle.MaxLength = 7
        Me.TextBoxAngle.Name = "TextBoxAngle"
        Me.TextBoxAngle.Size = New System.Drawing.Size(50, 20)
        Me.TextBoxAngle.TabIndex = 26
        Me.TextBoxAngle.Text = "0.00"
        '
        'LabelAngle
        '
        Me.LabelAngle.AutoSize = True
        Me.LabelAngle.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelAngle.ForeColor = System.Drawing.SystemColors.ControlText
        Me.LabelAngle.Location = New System.Drawing.Point(252, 19)
        Me.LabelAngle.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.LabelAngle.Name = "LabelAngle"
        Me.LabelAngle.Size = New System.Drawing.Size(34, 13)
        Me.LabelAngle.TabIndex = 14
        Me.LabelAngle.Text = "Angle"
        '
        'DropDownAngleOrientation
        '
        Me.DropDownAngleOrientation.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.DropDownAngleOrientation.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.DropDownAngleOrientation.FormattingEnabled = True
        Me.DropDownAngleOrientation.Location = New System.Drawing.Point(295, 17)
        Me.DropDownAngleOrientation.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.DropDownAngleOrientation.Name = "DropDownAngleOrientation"
        Me.DropDownAngleOrientation.Size = New System.Drawing.Size(100, 21)
        Me.DropDownAngleOrientation.TabIndex = 25
        '
        'GroupBoxBlockPlacementRange
        '
        Me.GroupBoxBlockPlacementRange.Controls.Add(Me.LabelEndPointBufferDistance)
        Me.GroupBoxBlockPlacementRange.Controls.Add(Me.TextBoxBeginPoint)
        Me.GroupBoxBlockPlacementRange.Controls.Add(Me.ButtonSelectEndPoint)
        Me.GroupBoxBlockPlacementRange.Controls.Add(Me.TextBoxEndPoint)
        Me.GroupBoxBlockPlacementRange.Controls.Add(Me.ButtonSelectBeginPoint)
        Me.GroupBoxBlockPlacementRange.Controls.Add(Me.TextBoxBeginPointBufferDistance)
        Me.GroupBoxBlockPlacementRange.Controls.Add(Me.TextBoxEndPointBufferDistance)
        Me.GroupBoxBlockPlacementRange.Controls.Add(Me.LabelBeginPoint)
        Me.GroupBoxBlockPlacementRange.Controls.Add(Me.LabelBeginPointBufferDistance)
        Me.GroupBoxBlockPlacementRange.Controls.Add(Me.LabelEndPoint)
        Me.GroupBoxBlockPlacementRange.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBoxBlockPlacementRange.ForeColor = System.Drawing.SystemColors.HotTrack
        Me.GroupBoxBlockPlacementRange.Location = New System.Drawing.Point(6, 81)
        Me.GroupBoxBlockPlacementRange.Margin = New System.Windows.Forms.Padding(0)
        Me.GroupBoxBlockPlacementRange.Name = "GroupBoxBlockPlacementRange"
        Me.GroupBoxBlockPlacementRange.Padding = New System.Windows.Forms.Padding(0)
        Me.GroupBoxBlockPlacementRange.Size = New System.Drawing.Size(475, 83)
        Me.GroupBoxBlockPlacementRange.TabIndex = 23
        Me.GroupBoxBlockPlacementRange.TabStop = False
        Me.GroupBoxBlockPlacementRange.Text = "Block Placement Range"
        '
        'LabelEndPointBufferDistance
        '
        Me.LabelEndPointBufferDistance.AutoSize = True
        Me.LabelEndPointBufferDistance.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelEndPointBufferDistance.ForeColor = System.Drawing.SystemColors.ControlText
        Me.LabelEndPointBufferDistance.Location = New System.Drawing.Point(302, 60)
        Me.LabelEndPointBufferDistance.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.LabelEndPointBufferDistance.Name = "LabelEndPointBufferDistance"
        Me.LabelEndPointBufferDistance.Size = New System.Drawing.Size(80, 13)
        Me.LabelEndPointBufferDistance.TabIndex = 13
        Me.LabelEndPointBufferDistance.Text = "Buffer Distance"
        '
        'TextBoxBeginPoint
        '
        Me.TextBoxBeginPoint.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TextBoxBeginPoint.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TextBoxBeginPoint.Location = New System.Drawing.Point(41, 18)
        Me.TextBoxBeginPoint.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.TextBoxBeginPoint.Name = "TextBoxBeginPoint"
        Me.TextBoxBeginPoint.Size = New System.Drawing.Size(228, 20)
        Me.TextBoxBeginPoint.TabIndex = 0
        '
        'ButtonSelectEndPoint
        '
        Me.ButtonSelectEndPoint.Image = My.Resources.Resources.StationPick
        Me.ButtonSelectEndPoint.Location = New System.Drawing.Point(271, 54)
        Me.ButtonSelectEndPoint.Margin = New System.Windows.Forms.Padding(0)
        Me.ButtonSelectEndPoint.Name = "ButtonSelectEndPoint"
        Me.ButtonSelectEndPoint.Size = New System.Drawing.Size(24, 25)
        Me.ButtonSelectEndPoint.TabIndex = 21
        Me.ButtonSelectEndPoint.UseVisualStyleBackColor = True
        '
        'TextBoxEndPoint
        '
        Me.TextBoxEndPoint.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TextBoxEndPoint.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TextBoxEndPoint.Location = New System.Drawing.Point(41, 57)
        Me.TextBoxEndPoint.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.TextBoxEndPoint.Name = "TextBoxEndPoint"
        Me.TextBoxEndPoint.Size = New System.Drawing.Size(228, 20)
        Me.TextBoxEndPoint.TabIndex = 1
        '
        'ButtonSelectBeginPoint
        '
        Me.ButtonSelectBeginPoint.Image = My.Resources.Resources.StationPick
        Me.ButtonSelectBeginPoint.Location = New System.Drawing.Point(271, 15)
        Me.ButtonSelectBeginPoint.Margin = New System.Windows.Forms.Padding(0)
        Me.ButtonSelectBeginPoint.Name = "ButtonSelectBeginPoint"
        Me.ButtonSelectBeginPoint.Size = New System.Drawing.Size(24, 25)
        Me.ButtonSelectBeginPoint.TabIndex = 19
        Me.ButtonSelectBeginPoint.UseVisualStyleBackColor = True
        '
        'TextBoxBeginPointBufferDistance
        '
        Me.TextBoxBeginPointBufferDistance.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TextBoxBeginPointBufferDistance.Location = New System.Drawing.Point(388, 18)
        Me.TextBoxBeginPointBufferDistance.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.TextBoxBeginPointBufferDistance.MaxLength = 7
        Me.TextBoxBeginPointBufferDistance.Name = "TextBoxBeginPointBufferDistance"
        Me.TextBoxBeginPointBufferDistance.Size = New System.Drawing.Size(81, 20)
        Me.TextBoxBeginPointBufferDistance.TabIndex = 20
        Me.TextBoxBeginPointBufferDistance.Text = "0.00"
        '
        'TextBoxEndPointBufferDistance
        '
        Me.TextBoxEndPointBufferDistance.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TextBoxEndPointBufferDistance.Location = New System.Drawing.Point(388, 57)
        Me.TextBoxEndPointBufferDistance.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.TextBoxEndPointBufferDistance.MaxLength = 7
        Me.TextBoxEndPointBufferDistance.Name = "TextBoxEndPointBufferDistance"
        Me.TextBoxEndPointBufferDistance.Size = New System.Drawing.Size(81, 20)
        Me.TextBoxEndPointBufferDistance.TabIndex = 22
        Me.TextBoxEndPointBufferDistance.Text = "0.00"
        '
        'LabelBeginPoint
        '
        Me.LabelBeginPoint.AutoSize = True
        Me.LabelBeginPoint.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelBeginPoint.ForeColor = System.Drawing.SystemColors.ControlText
        Me.LabelBeginPoint.Location = New System.Drawing.Point(3, 21)
        Me.LabelBeginPoint.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.LabelBeginPoint.Name = "LabelBeginPoint"
        Me.LabelBeginPoint.Size = New System.Drawing.Size(34, 13)
        Me.LabelBeginPoint.TabIndex = 10
        Me.LabelBeginPoint.Text = "Begin"
        '
        'LabelBeginPointBufferDistance
        '
        Me.LabelBeginPointBufferDistance.AutoSize = True
        Me.LabelBeginPointBufferDistance.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelBeginPointBufferDistance.ForeColor = System.Drawing.SystemColors.ControlText
        Me.LabelBeginPointBufferDistance.Location = New System.Drawing.Point(302, 21)
        Me.LabelBeginPointBufferDistance.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.LabelBeginPointBufferDistance.Name = "LabelBeginPointBufferDistance"
        Me.LabelBeginPointBufferDistance.Size = New System.Drawing.Size(80, 13)
        Me.LabelBeginPointBufferDistance.TabIndex = 11
        Me.LabelBeginPointBufferDistance.Text = "Buffer Distance"
        '
        'LabelEndPoint
        '
        Me.LabelEndPoint.AutoSize = True
        Me.LabelEndPoint.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelEndPoint.ForeColor = System.Drawing.SystemColors.ControlText
        Me.LabelEndPoint.Location = New System.Drawing.Point(3, 60)
        Me.LabelEndPoint.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.LabelEndPoint.Name = "LabelEndPoint"
        Me.LabelEndPoint.Size = New System.Drawing.Size(26, 13)
        Me.LabelEndPoint.TabIndex = 12
        Me.LabelEndPoint.Text = "End"
        '
        'GroupBoxSelectEntity
        '
        Me.GroupBoxSelectEntity.Controls.Add(Me.Label4)
        Me.GroupBoxSelectEntity.Controls.Add(Me.LabelAssociateAlignment)
        Me.GroupBoxSelectEntity.Controls.Add(Me.ButtonRefreshAlignments)
        Me.GroupBoxSelectEntity.Controls.Add(Me.ComboBoxAssociateAlignment)
        Me.GroupBoxSelectEntity.Controls.Add(Me.LabelEntitySelected)
        Me.GroupBoxSelectEntity.Controls.Add(Me.ButtonSelectEntity)
        Me.GroupBoxSelectEntity.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBoxSelectEntity.ForeColor = System.Drawing.SystemColors.HotTrack
        Me.GroupBoxSelectEntity.Location = New System.Drawing.Point(6, 3)
        Me.GroupBoxSelectEntity.Margin = New System.Windows.Forms.Padding(0)
        Me.GroupBoxSelectEntity.Name = "GroupBoxSelectEntity"
        Me.GroupBoxSelectEntity.Padding = New System.Windows.Forms.Padding(0)
        Me.GroupBoxSelectEntity.Size = New System.Drawing.Size(475, 78)
        Me.GroupBoxSelectEntity.TabIndex = 22
        Me.GroupBoxSelectEntity.TabStop = False
        Me.GroupBoxSelectEntity.Text = "Entity Used for Block Placement"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.0!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label4.Location = New System.Drawing.Point(129, 59)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(104, 13)
        Me.Label4.TabIndex = 25
        Me.Label4.Text = "(for Quantity Takeoff)"
        '
        'LabelAssociateAlignment
        '
        Me.LabelAssociateAlignment.AutoSize = True
        Me.LabelAssociateAlignment.ForeColor = System.Drawing.SystemColors.ControlText
        Me.LabelAssociateAlignment.Location = New System.Drawing.Point(129, 46)
        Me.LabelAssociateAlignment.Name = "LabelAssociateAlignment"
        Me.LabelAssociateAlignment.Size = New System.Drawing.Size(102, 13)
        Me.LabelAssociateAlignment.TabIndex = 24
        Me.LabelAssociateAlignment.Text = "Associate Alignment"
        '
        'ButtonRefreshAlignments
        '
        Me.ButtonRefreshAlignments.Image = My.Resources.Resources.Refresh
        Me.ButtonRefreshAlignments.Location = New System.Drawing.Point(438, 46)
        Me.ButtonRefreshAlignments.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.ButtonRefreshAlignments.Name = "ButtonRefreshAlignments"
        Me.ButtonRefreshAlignments.Size = New System.Drawing.Size(24, 25)
        Me.ButtonRefreshAlignments.TabIndex = 23
        Me.ButtonRefreshAlignments.UseVisualStyleBackColor = True
        '
        'ComboBoxAssociateAlignment
        '
        Me.ComboBoxAssociateAlignment.FormattingEnabled = True
        Me.ComboBoxAssociateAlignment.Location = New System.Drawing.Point(239, 49)
        Me.ComboBoxAssociateAlignment.Name = "ComboBoxAssociateAlignment"
        Me.ComboBoxAssociateAlignment.Size = New System.Drawing.Size(195, 21)
        Me.ComboBoxAssociateAlignment.TabIndex = 22
        '
        'LabelEntitySelected
        '
        Me.LabelEntitySelected.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.LabelEntitySelected.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelEntitySelected.ForeColor = System.Drawing.SystemColors.ControlText
        Me.LabelEntitySelected.Location = New System.Drawing.Point(6, 17)
        Me.LabelEntitySelected.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.LabelEntitySelected.Name = "LabelEntitySelected"
        Me.LabelEntitySelected.Size = New System.Drawing.Size(428, 20)
        Me.LabelEntitySelected.TabIndex = 21
        Me.LabelEntitySelected.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'ButtonSelectEntity
        '
        Me.ButtonSelectEntity.Image = My.Resources.Resources._select
        Me.ButtonSelectEntity.Location = New System.Drawing.Point(438, 15)
        Me.ButtonSelectEntity.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.ButtonSelectEntity.Name = "ButtonSelectEntity"
        Me.ButtonSelectEntity.Size = New System.Drawing.Size(24, 25)
        Me.ButtonSelectEntity.TabIndex = 18
        Me.ButtonSelectEntity.UseVisualStyleBackColor = True
        '
        'DropDownEntityType
        '
        Me.DropDownEntityType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.DropDownEntityType.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.DropDownEntityType.FormattingEnabled = True
        Me.DropDownEntityType.Location = New System.Drawing.Point(18, 389)
        Me.DropDownEntityType.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.DropDownEntityType.Name = "DropDownEntityType"
        Me.DropDownEntityType.Size = New System.Drawing.Size(130, 21)
        Me.DropDownEntityType.TabIndex = 17
        Me.DropDownEntityType.Visible = False
        '
        'ButtonDrawBlockGroup
        '
        Me.ButtonDrawBlockGroup.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ButtonDrawBlockGroup.Location = New System.Drawing.Point(180, 354)
        Me.ButtonDrawBlockGroup.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.ButtonDrawBlockGroup.Name = "ButtonDrawBlockGroup"
        Me.ButtonDrawBlockGroup.Size = New System.Drawing.Size(143, 38)
        Me.ButtonDrawBlockGroup.TabIndex = 30
        Me.ButtonDrawBlockGroup.Text = "Place"
        Me.ButtonDrawBlockGroup.UseVisualStyleBackColor = True
        '
        'CheckBoxGroupingEnabled
        '
        Me.CheckBoxGroupingEnabled.AutoSize = True
        Me.CheckBoxGroupingEnabled.Checked = True
        Me.CheckBoxGroupingEnabled.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CheckBoxGroupingEnabled.Location = New System.Drawing.Point(12, 366)
        Me.CheckBoxGroupingEnabled.Name = "CheckBoxGroupingEnabled"
        Me.CheckBoxGroupingEnabled.Size = New System.Drawing.Size(105, 17)
        Me.CheckBoxGroupingEnabled.TabIndex = 32
        Me.CheckBoxGroupingEnabled.Text = "Enable Grouping"
        Me.CheckBoxGroupingEnabled.UseVisualStyleBackColor = True
        '
        'MenuStrip1
        '
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.FileToolStripMenuItem})
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Size = New System.Drawing.Size(497, 24)
        Me.MenuStrip1.TabIndex = 33
        Me.MenuStrip1.Text = "MenuStrip1"
        Me.MenuStrip1.Visible = False
        '
        'FileToolStripMenuItem
        '
        Me.FileToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.OpenToolStripMenuItem, Me.SaveToolStripMenuItem})
        Me.FileToolStripMenuItem.Name = "FileToolStripMenuItem"
        Me.FileToolStripMenuItem.Size = New System.Drawing.Size(37, 20)
        Me.FileToolStripMenuItem.Text = "File"
        '
        'OpenToolStripMenuItem
        '
        Me.OpenToolStripMenuItem.Name = "OpenToolStripMenuItem"
        Me.OpenToolStripMenuItem.Size = New System.Drawing.Size(103, 22)
        Me.OpenToolStripMenuItem.Text = "Open"
        '
        'SaveToolStripMenuItem
        '
        Me.SaveToolStripMenuItem.Name = "SaveToolStripMenuItem"
        Me.SaveToolStripMenuItem.Size = New System.Drawing.Size(103, 22)
        Me.SaveToolStripMenuItem.Text = "Save"
        '
        'ButtonInformation
        '
        Me.ButtonInformation.Image = My.Resources.Resources.Info
        Me.ButtonInformation.Location = New System.Drawing.Point(452, 361)
        Me.ButtonInformation.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.ButtonInformation.Name = "ButtonInformation"
        Me.ButtonInformation.Size = New System.Drawing.Size(24, 25)
        Me.ButtonInformation.TabIndex = 31
        Me.ButtonInformation.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.ButtonInformation.UseVisualStyleBackColor = True
        '
        'CheckBoxEnablePickStyle
        '
        Me.CheckBoxEnablePickStyle.AutoSize = True
        Me.CheckBoxEnablePickStyle.Checked = True
        Me.CheckBoxEnablePickStyle.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CheckBoxEnablePickStyle.Location = New System.Drawing.Point(12, 343)
        Me.CheckBoxEnablePickStyle.Name = "CheckBoxEnablePickStyle"
        Me.CheckBoxEnablePickStyle.Size = New System.Drawing.Size(104, 17)
        Me.CheckBoxEnablePickStyle.TabIndex = 34
        Me.CheckBoxEnablePickStyle.Text = "Enable Pickstyle"
        Me.CheckBoxEnablePickStyle.UseVisualStyleBackColor = True
        '
        'DrawBlockGroupForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(497, 411)
        Me.Controls.Add(Me.CheckBoxEnablePickStyle)
        Me.Controls.Add(Me.DropDownEntityType)
        Me.Controls.Add(Me.CheckBoxGroupingEnabled)
        Me.Controls.Add(Me.ButtonInformation)
        Me.Controls.Add(Me.ButtonDrawBlockGroup)
        Me.Controls.Add(Me.TabControlDrawBlockGroup)
        Me.Controls.Add(Me.MenuStrip1)
        Me.MainMenuStrip = Me.MenuStrip1
        Me.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.MaximizeBox = False
        Me.MaximumSize = New System.Drawing.Size(513, 450)
        Me.MinimumSize = New System.Drawing.Size(513, 450)
        Me.Name = "DrawBlockGroupForm"
        Me.Text = "PELTELIN Place Block Group Tool"
        Me.TabControlDrawBlockGroup.ResumeLayout(False)
        Me.TabPageBlocks.ResumeLayout(False)
        Me.TabPageBlocks.PerformLayout()
        CType(Me.PictureBoxDownStreamBlock, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBoxCenterBlock, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBoxUpstreamBlock, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabPageLocation.ResumeLayout(False)
        Me.GroupBoxJustification.ResumeLayout(False)
        Me.GroupBoxSpacingAndAngle.ResumeLayout(False)
        Me.GroupBoxSpacingAndAngle.PerformLayout()
        Me.GroupBoxBlockPlacementRange.ResumeLayout(False)
        Me.GroupBoxBlockPlacementRange.PerformLayout()
        Me.GroupBoxSelectEntity.ResumeLayout(False)
        Me.GroupBoxSelectEntity.PerformLayout()
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
