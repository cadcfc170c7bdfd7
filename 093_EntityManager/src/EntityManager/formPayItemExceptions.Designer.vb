Namespace EntityManager
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class formPayItemExceptions
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.ListViewSelectedPayitems = New System.Windows.Forms.ListView()
        Me.ColumnHeaderPayItemId = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeaderDescription = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeaderLayer = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeaderBlock = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip()
        Me.ButtonClose = New System.Windows.Forms.Button()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.MenuStripMain = New System.Windows.Forms.MenuStrip()
        Me.ProcessToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.RemovePayItemToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ReplacePayItemToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.EditToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.CheckAllToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.CheckNoneToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.CheckInverseToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ZoomFactorToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItemZoom1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItemZoom2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItemZoom3 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItemZoom4 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ColumnHeaderWarnings = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeaderObjectID = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ToolStripStatusLabelStatus = New System.Windows.Forms.ToolStripStatusLabel()
        Me.ToolStripMenuItem1 = New System.Windows.Forms.ToolStripSeparator()
        Me.RefreshToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.StatusStrip1.SuspendLayout()
        Me.MenuStripMain.SuspendLayout()
        Me.SuspendLayout()
        '
        'ListViewSelectedPayitems
        '
        Me.ListViewSelectedPayitems.AllowDrop = True
        Me.ListViewSelectedPayitems.CheckBoxes = True
        Me.ListViewSelectedPayitems.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeaderObjectID, Me.ColumnHeaderPayItemId, Me.ColumnHeaderDescription, Me.ColumnHeaderLayer, Me.ColumnHeaderBlock, Me.ColumnHeaderWarnings})
        Me.ListViewSelectedPayitems.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ListViewSelectedPayitems.ForeColor = System.Drawing.Color.DarkGreen
        Me.ListViewSelectedPayitems.FullRowSelect = True
        Me.ListViewSelectedPayitems.GridLines = True
        Me.ListViewSelectedPayitems.HideSelection = False
        Me.ListViewSelectedPayitems.Location = New System.Drawing.Point(0, 24)
        Me.ListViewSelectedPayitems.Name = "ListViewSelectedPayitems"
        Me.ListViewSelectedPayitems.Size = New System.Drawing.Size(784, 312)
        Me.ListViewSelectedPayitems.TabIndex = 3
        Me.ListViewSelectedPayitems.UseCompatibleStateImageBehavior = False
        Me.ListViewSelectedPayitems.View = System.Windows.Forms.View.Details
        '
        'ColumnHeaderPayItemId
        '
        Me.ColumnHeaderPayItemId.Text = "Pay Item Id"
        Me.ColumnHeaderPayItemId.Width = 80
        '
        'ColumnHeaderDescription
        '
        Me.ColumnHeaderDescription.Text = "Description"
        Me.ColumnHeaderDescription.Width = 300
        '
        'ColumnHeaderLayer
        '
        Me.ColumnHeaderLayer.Text = "Layer"
        Me.ColumnHeaderLayer.Width = 90
        '
        'ColumnHeaderBlock
        '
        Me.ColumnHeaderBlock.Text = "Block"
        Me.ColumnHeaderBlock.Width = 90
        '
        'StatusStrip1
        '
        Me.StatusStrip1.AutoSize = False
        Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripStatusLabelStatus})
        Me.StatusStrip1.Location = New System.Drawing.Point(0, 336)
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.StatusStrip1.RenderMode = System.Windows.Forms.ToolStripRenderMode.Professional
        Me.StatusStrip1.Size = New System.Drawing.Size(784, 25)
        Me.StatusStrip1.TabIndex = 5
        Me.StatusStrip1.Text = "StatusStrip1"
        '
        'ButtonClose
        '
        Me.ButtonClose.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonClose.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.ButtonClose.Location = New System.Drawing.Point(686, 338)
        Me.ButtonClose.Name = "ButtonClose"
        Me.ButtonClose.Size = New System.Drawing.Size(75, 22)
        Me.ButtonClose.TabIndex = 7
        Me.ButtonClose.Text = "Close"
        Me.ButtonClose.UseVisualStyleBackColor = True
        '
        'MenuStripMain
        '
        Me.MenuStripMain.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ProcessToolStripMenuItem, Me.EditToolStripMenuItem, Me.ToolsToolStripMenuItem})
        Me.MenuStripMain.Location = New System.Drawing.Point(0, 0)
        Me.MenuStripMain.Name = "MenuStripMain"
        Me.MenuStripMain.Size = New System.Drawing.Size(784, 24)
        Me.MenuStripMain.TabIndex = 8
        Me.MenuStripMain.Text = "MenuStrip1"
        '
        'ProcessToolStripMenuItem
        '
        Me.ProcessToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.RemovePayItemToolStripMenuItem, Me.ReplacePayItemToolStripMenuItem, Me.ToolStripMenuItem1, Me.RefreshToolStripMenuItem})
        Me.ProcessToolStripMenuItem.Name = "ProcessToolStripMenuItem"
        Me.ProcessToolStripMenuItem.Size = New System.Drawing.Size(59, 20)
        Me.ProcessToolStripMenuItem.Text = "&Process"
        '
        'RemovePayItemToolStripMenuItem
        '
        Me.RemovePayItemToolStripMenuItem.Image = My.Resources.Resources.RemovePayitems
        Me.RemovePayItemToolStripMenuItem.Name = "RemovePayItemToolStripMenuItem"
        Me.RemovePayItemToolStripMenuItem.Size = New System.Drawing.Size(166, 22)
        Me.RemovePayItemToolStripMenuItem.Text = "&Remove Pay Item"
        Me.RemovePayItemToolStripMenuItem.ToolTipText = "Remove invalid pay item from entities"
        '
        'ReplacePayItemToolStripMenuItem
        '
        Me.ReplacePayItemToolStripMenuItem.Image = My.Resources.Resources.ReplacePayitems
        Me.ReplacePayItemToolStripMenuItem.Name = "ReplacePayItemToolStripMenuItem"
        Me.ReplacePayItemToolStripMenuItem.Size = New System.Drawing.Size(166, 22)
        Me.ReplacePayItemToolStripMenuItem.Text = "Re&place Pay Item"
        Me.ReplacePayItemToolStripMenuItem.ToolTipText = "Replace invalid pay items on entities with current pay item"
        '
        'EditToolStripMenuItem
        '
        Me.EditToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.CheckAllToolStripMenuItem, Me.CheckNoneToolStripMenuItem, Me.CheckInverseToolStripMenuItem})
        Me.EditToolStripMenuItem.Name = "EditToolStripMenuItem"
        Me.EditToolStripMenuItem.Size = New System.Drawing.Size(39, 20)
        Me.EditToolStripMenuItem.Text = "&Edit"
        '
        'CheckAllToolStripMenuItem
        '
        Me.CheckAllToolStripMenuItem.Name = "CheckAllToolStripMenuItem"
        Me.CheckAllToolStripMenuItem.Size = New System.Drawing.Size(152, 22)
        Me.CheckAllToolStripMenuItem.Text = "Check &All"
        '
        'CheckNoneToolStripMenuItem
        '
        Me.CheckNoneToolStripMenuItem.Name = "CheckNoneToolStripMenuItem"
        Me.CheckNoneToolStripMenuItem.Size = New System.Drawing.Size(152, 22)
        Me.CheckNoneToolStripMenuItem.Text = "Check &None"
        '
        'CheckInverseToolStripMenuItem
        '
        Me.CheckInverseToolStripMenuItem.Name = "CheckInverseToolStripMenuItem"
        Me.CheckInverseToolStripMenuItem.Size = New System.Drawing.Size(152, 22)
        Me.CheckInverseToolStripMenuItem.Text = "Check &Inverse"
        '
        'ToolsToolStripMenuItem
        '
        Me.ToolsToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ZoomFactorToolStripMenuItem})
        Me.ToolsToolStripMenuItem.Name = "ToolsToolStripMenuItem"
        Me.ToolsToolStripMenuItem.Size = New System.Drawing.Size(48, 20)
        Me.ToolsToolStripMenuItem.Text = "&Tools"
        '
        'ZoomFactorToolStripMenuItem
        '
        Me.ZoomFactorToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripMenuItemZoom1, Me.ToolStripMenuItemZoom2, Me.ToolStripMenuItemZoom3, Me.ToolStripMenuItemZoom4})
        Me.ZoomFactorToolStripMenuItem.Name = "ZoomFactorToolStripMenuItem"
        Me.ZoomFactorToolStripMenuItem.Size = New System.Drawing.Size(152, 22)
        Me.ZoomFactorToolStripMenuItem.Text = "&Zoom Factor"
        '
        'ToolStripMenuItemZoom1
        '
        Me.ToolStripMenuItemZoom1.Name = "ToolStripMenuItemZoom1"
        Me.ToolStripMenuItemZoom1.Size = New System.Drawing.Size(152, 22)
        Me.ToolStripMenuItemZoom1.Text = "1:1"
        '
        'ToolStripMenuItemZoom2
        '
        Me.ToolStripMenuItemZoom2.Checked = True
        Me.ToolStripMenuItemZoom2.CheckState = System.Windows.Forms.CheckState.Checked
        Me.ToolStripMenuItemZoom2.Name = "ToolStripMenuItemZoom2"
        Me.ToolStripMenuItemZoom2.Size = New System.Drawing.Size(152, 22)
        Me.ToolStripMenuItemZoom2.Text = "1:2"
        '
        'ToolStripMenuItemZoom3
        '
        Me.ToolStripMenuItemZoom3.Name = "ToolStripMenuItemZoom3"
        Me.ToolStripMenuItemZoom3.Size = New System.Drawing.Size(152, 22)
        Me.ToolStripMenuItemZoom3.Text = "1:3"
        '
        'ToolStripMenuItemZoom4
        '
        Me.ToolStripMenuItemZoom4.Name = "ToolStripMenuItemZoom4"
        Me.ToolStripMenuItemZoom4.Size = New System.Drawing.Size(152, 22)
        Me.ToolStripMenuItemZoom4.Text = "1:4"
        '
        'ColumnHeaderWarnings
        '
        Me.ColumnHeaderWarnings.Text = "Warning(s)"
        Me.ColumnHeaderWarnings.Width = 500
        '
        'ColumnHeaderObjectID
        '
        Me.ColumnHeaderObjectID.Text = "Object ID"
        Me.ColumnHeaderObjectID.Width = 140
        '
        'ToolStripStatusLabelStatus
        '
        Me.ToolStripStatusLabelStatus.Name = "ToolStripStatusLabelStatus"
        Me.ToolStripStatusLabelStatus.Size = New System.Drawing.Size(39, 20)
        Me.ToolStripStatusLabelStatus.Text = "Ready"
        '
        'ToolStripMenuItem1
        '
        Me.ToolStripMenuItem1.Name = "ToolStripMenuItem1"
        Me.ToolStripMenuItem1.Size = New System.Drawing.Size(163, 6)
        '
        'RefreshToolStripMenuItem
        '
        Me.RefreshToolStripMenuItem.Name = "RefreshToolStripMenuItem"
        Me.RefreshToolStripMenuItem.Size = New System.Drawing.Size(166, 22)
        Me.RefreshToolStripMenuItem.Text = "&Refresh"
        '
        'formPayItemExceptions
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(784, 361)
        Me.Controls.Add(Me.ListViewSelectedPayitems)
        Me.Controls.Add(Me.ButtonClose)
        Me.Controls.Add(Me.StatusStrip1)
        Me.Controls.Add(Me.MenuStripMain)
        Me.MainMenuStrip = Me.MenuStripMain
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(790, 330)
        Me.Name = "formPayItemExceptions"
        Me.Text = "Pay Item Exceptions - Removal/Replacement"
        Me.StatusStrip1.ResumeLayout(False)
        Me.StatusStrip1.PerformLayout()
        Me.MenuStripMain.ResumeLayout(False)
        Me.MenuStripMain.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ListViewSelectedPayitems As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeaderPayItemId As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeaderDescription As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeaderLayer As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeaderBlock As System.Windows.Forms.ColumnHeader
    Friend WithEvents StatusStrip1 As System.Windows.Forms.StatusStrip
    Friend WithEvents ButtonClose As System.Windows.Forms.Button
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents MenuStripMain As System.Windows.Forms.MenuStrip
    Friend WithEvents ProcessToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents RemovePayItemToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ReplacePayItemToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents EditToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CheckAllToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CheckNoneToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CheckInverseToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ZoomFactorToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItemZoom1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItemZoom2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItemZoom3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItemZoom4 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ColumnHeaderWarnings As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeaderObjectID As System.Windows.Forms.ColumnHeader
    Friend WithEvents ToolStripStatusLabelStatus As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents ToolStripMenuItem1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents RefreshToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
End Class
End Namespace
