Namespace EntityManager
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class formTableData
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(formTableData))
        Me.ListViewRegAppTable = New System.Windows.Forms.ListView()
        Me.ColumnHeader9 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader10 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader11 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader12 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ListViewModalSpace = New System.Windows.Forms.ListView()
        Me.ColumnHeader1 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader7 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader2 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader3 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ListViewSelectionSet = New System.Windows.Forms.ListView()
        Me.ColumnHeader8 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader4 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader5 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader6 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.TabControlMain = New System.Windows.Forms.TabControl()
        Me.TabPageSelectionSetObjects = New System.Windows.Forms.TabPage()
        Me.TabPageAllObjects = New System.Windows.Forms.TabPage()
        Me.TabPageRegisteredApplicationObjects = New System.Windows.Forms.TabPage()
        Me.MenuStripMain = New System.Windows.Forms.MenuStrip()
        Me.DrawingToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.LoadSelectionSetToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ReloadModelSpaceToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ReloadApplicationTableToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem1 = New System.Windows.Forms.ToolStripSeparator()
        Me.ZoomFactorToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItemZoom1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItemZoom2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItemZoom3 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItemZoom4 = New System.Windows.Forms.ToolStripMenuItem()
        Me.StatusStripMain = New System.Windows.Forms.StatusStrip()
        Me.ToolStripStatusLabel1 = New System.Windows.Forms.ToolStripStatusLabel()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.TabControlMain.SuspendLayout()
        Me.TabPageSelectionSetObjects.SuspendLayout()
        Me.TabPageAllObjects.SuspendLayout()
        Me.TabPageRegisteredApplicationObjects.SuspendLayout()
        Me.MenuStripMain.SuspendLayout()
        Me.StatusStripMain.SuspendLayout()
        Me.SuspendLayout()
        '
        'ListViewRegAppTable
        '
        Me.ListViewRegAppTable.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader9, Me.ColumnHeader10, Me.ColumnHeader11, Me.ColumnHeader12})
        Me.ListViewRegAppTable.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ListViewRegAppTable.FullRowSelect = True
        Me.ListViewRegAppTable.GridLines = True
        Me.ListViewRegAppTable.Location = New System.Drawing.Point(3, 3)
        Me.ListViewRegAppTable.Name = "ListViewRegAppTable"
        Me.ListViewRegAppTable.Size = New System.Drawing.Size(575, 296)
        Me.ListViewRegAppTable.TabIndex = 1
        Me.ListViewRegAppTable.UseCompatibleStateImageBehavior = False
        Me.ListViewRegAppTable.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader9
        '
        Me.ColumnHeader9.DisplayIndex = 1
        Me.ColumnHeader9.Text = "Registered Application"
        Me.ColumnHeader9.Width = 300
        '
        'ColumnHeader10
        '
        Me.ColumnHeader10.DisplayIndex = 0
        Me.ColumnHeader10.Text = "Index"
        Me.ColumnHeader10.Width = 40
        '
        'ColumnHeader11
        '
        Me.ColumnHeader11.Text = "Object ID"
        Me.ColumnHeader11.Width = 130
        '
        'ColumnHeader12
        '
        Me.ColumnHeader12.Text = "Handle"
        Me.ColumnHeader12.Width = 100
        '
        'ListViewModalSpace
        '
        Me.ListViewModalSpace.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader1, Me.ColumnHeader7, Me.ColumnHeader2, Me.ColumnHeader3})
        Me.ListViewModalSpace.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ListViewModalSpace.FullRowSelect = True
        Me.ListViewModalSpace.GridLines = True
        Me.ListViewModalSpace.Location = New System.Drawing.Point(3, 3)
        Me.ListViewModalSpace.MultiSelect = False
        Me.ListViewModalSpace.Name = "ListViewModalSpace"
        Me.ListViewModalSpace.Size = New System.Drawing.Size(575, 296)
        Me.ListViewModalSpace.TabIndex = 0
        Me.ToolTip1.SetToolTip(Me.ListViewModalSpace, "Double-Click to Zoom to Object.")
        Me.ListViewModalSpace.UseCompatibleStateImageBehavior = False
        Me.ListViewModalSpace.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader1
        '
        Me.ColumnHeader1.DisplayIndex = 1
        Me.ColumnHeader1.Text = "DXF Name"
        Me.ColumnHeader1.Width = 293
        '
        'ColumnHeader7
        '
        Me.ColumnHeader7.DisplayIndex = 0
        Me.ColumnHeader7.Text = "Index"
        Me.ColumnHeader7.Width = 40
        '
        'ColumnHeader2
        '
        Me.ColumnHeader2.Text = "Object ID"
        Me.ColumnHeader2.Width = 130
        '
        'ColumnHeader3
        '
        Me.ColumnHeader3.Text = "Handle"
        Me.ColumnHeader3.Width = 100
        '
        'ListViewSelectionSet
        '
        Me.ListViewSelectionSet.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader8, Me.ColumnHeader4, Me.ColumnHeader5, Me.ColumnHeader6})
        Me.ListViewSelectionSet.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ListViewSelectionSet.FullRowSelect = True
        Me.ListViewSelectionSet.GridLines = True
        Me.ListViewSelectionSet.Location = New System.Drawing.Point(3, 3)
        Me.ListViewSelectionSet.MultiSelect = False
        Me.ListViewSelectionSet.Name = "ListViewSelectionSet"
        Me.ListViewSelectionSet.Size = New System.Drawing.Size(575, 296)
        Me.ListViewSelectionSet.TabIndex = 0
        Me.ToolTip1.SetToolTip(Me.ListViewSelectionSet, "Double-Click to Zoom to Object.")
        Me.ListViewSelectionSet.UseCompatibleStateImageBehavior = False
        Me.ListViewSelectionSet.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader8
        '
        Me.ColumnHeader8.Text = "Index"
        Me.ColumnHeader8.Width = 40
        '
        'ColumnHeader4
        '
        Me.ColumnHeader4.Text = "DXF Name"
        Me.ColumnHeader4.Width = 200
        '
        'ColumnHeader5
        '
        Me.ColumnHeader5.Text = "Object ID"
        Me.ColumnHeader5.Width = 130
        '
        'ColumnHeader6
        '
        Me.ColumnHeader6.Text = "Handle"
        Me.ColumnHeader6.Width = 100
        '
        'TabControlMain
        '
        Me.TabControlMain.Controls.Add(Me.TabPageSelectionSetObjects)
        Me.TabControlMain.Controls.Add(Me.TabPageAllObjects)
        Me.TabControlMain.Controls.Add(Me.TabPageRegisteredApplicationObjects)
        Me.TabControlMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TabControlMain.Location = New System.Drawing.Point(0, 24)
        Me.TabControlMain.Name = "TabControlMain"
        Me.TabControlMain.SelectedIndex = 0
        Me.TabControlMain.Size = New System.Drawing.Size(589, 328)
        Me.TabControlMain.TabIndex = 6
        '
        'TabPageSelectionSetObjects
        '
        Me.TabPageSelectionSetObjects.Controls.Add(Me.ListViewSelectionSet)
        Me.TabPageSelectionSetObjects.Location = New System.Drawing.Point(4, 22)
        Me.TabPageSelectionSetObjects.Name = "TabPageSelectionSetObjects"
        Me.TabPageSelectionSetObjects.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPageSelectionSetObjects.Size = New System.Drawing.Size(581, 302)
        Me.TabPageSelectionSetObjects.TabIndex = 0
        Me.TabPageSelectionSetObjects.Text = "Selection Set"
        Me.TabPageSelectionSetObjects.UseVisualStyleBackColor = True
        '
        'TabPageAllObjects
        '
        Me.TabPageAllObjects.Controls.Add(Me.ListViewModalSpace)
        Me.TabPageAllObjects.Location = New System.Drawing.Point(4, 22)
        Me.TabPageAllObjects.Name = "TabPageAllObjects"
        Me.TabPageAllObjects.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPageAllObjects.Size = New System.Drawing.Size(581, 302)
        Me.TabPageAllObjects.TabIndex = 1
        Me.TabPageAllObjects.Text = "All Objects"
        Me.TabPageAllObjects.UseVisualStyleBackColor = True
        '
        'TabPageRegisteredApplicationObjects
        '
        Me.TabPageRegisteredApplicationObjects.Controls.Add(Me.ListViewRegAppTable)
        Me.TabPageRegisteredApplicationObjects.Location = New System.Drawing.Point(4, 22)
        Me.TabPageRegisteredApplicationObjects.Name = "TabPageRegisteredApplicationObjects"
        Me.TabPageRegisteredApplicationObjects.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPageRegisteredApplicationObjects.Size = New System.Drawing.Size(581, 302)
        Me.TabPageRegisteredApplicationObjects.TabIndex = 2
        Me.TabPageRegisteredApplicationObjects.Text = "Registered Applications"
        Me.TabPageRegisteredApplicationObjects.UseVisualStyleBackColor = True
        '
        'MenuStripMain
        '
        Me.MenuStripMain.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.DrawingToolStripMenuItem})
        Me.MenuStripMain.Location = New System.Drawing.Point(0, 0)
        Me.MenuStripMain.Name = "MenuStripMain"
        Me.MenuStripMain.Size = New System.Drawing.Size(589, 24)
        Me.MenuStripMain.TabIndex = 7
        Me.MenuStripMain.Text = "MenuStrip1"
        '
        'DrawingToolStripMenuItem
        '
        Me.DrawingToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.LoadSelectionSetToolStripMenuItem, Me.ReloadModelSpaceToolStripMenuItem, Me.ReloadApplicationTableToolStripMenuItem, Me.ToolStripMenuItem1, Me.ZoomFactorToolStripMenuItem})
        Me.DrawingToolStripMenuItem.Name = "DrawingToolStripMenuItem"
        Me.DrawingToolStripMenuItem.Size = New System.Drawing.Size(45, 20)
        Me.DrawingToolStripMenuItem.Text = "&Load"
        '
        'LoadSelectionSetToolStripMenuItem
        '
        Me.LoadSelectionSetToolStripMenuItem.Name = "LoadSelectionSetToolStripMenuItem"
        Me.LoadSelectionSetToolStripMenuItem.Size = New System.Drawing.Size(198, 22)
        Me.LoadSelectionSetToolStripMenuItem.Text = "&Selection Set"
        '
        'ReloadModelSpaceToolStripMenuItem
        '
        Me.ReloadModelSpaceToolStripMenuItem.Name = "ReloadModelSpaceToolStripMenuItem"
        Me.ReloadModelSpaceToolStripMenuItem.Size = New System.Drawing.Size(198, 22)
        Me.ReloadModelSpaceToolStripMenuItem.Text = "&All Objects"
        '
        'ReloadApplicationTableToolStripMenuItem
        '
        Me.ReloadApplicationTableToolStripMenuItem.Name = "ReloadApplicationTableToolStripMenuItem"
        Me.ReloadApplicationTableToolStripMenuItem.Size = New System.Drawing.Size(198, 22)
        Me.ReloadApplicationTableToolStripMenuItem.Text = "&Registered Applications"
        '
        'ToolStripMenuItem1
        '
        Me.ToolStripMenuItem1.Name = "ToolStripMenuItem1"
        Me.ToolStripMenuItem1.Size = New System.Drawing.Size(195, 6)
        '
        'ZoomFactorToolStripMenuItem
        '
        Me.ZoomFactorToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripMenuItemZoom1, Me.ToolStripMenuItemZoom2, Me.ToolStripMenuItemZoom3, Me.ToolStripMenuItemZoom4})
        Me.ZoomFactorToolStripMenuItem.Name = "ZoomFactorToolStripMenuItem"
        Me.ZoomFactorToolStripMenuItem.Size = New System.Drawing.Size(198, 22)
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
        'StatusStripMain
        '
        Me.StatusStripMain.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripStatusLabel1})
        Me.StatusStripMain.Location = New System.Drawing.Point(0, 352)
        Me.StatusStripMain.Name = "StatusStripMain"
        Me.StatusStripMain.Size = New System.Drawing.Size(589, 22)
        Me.StatusStripMain.TabIndex = 8
        Me.StatusStripMain.Text = "StatusStrip1"
        '
        'ToolStripStatusLabel1
        '
        Me.ToolStripStatusLabel1.ForeColor = System.Drawing.Color.DarkGreen
        Me.ToolStripStatusLabel1.Name = "ToolStripStatusLabel1"
        Me.ToolStripStatusLabel1.Size = New System.Drawing.Size(223, 17)
        Me.ToolStripStatusLabel1.Text = "Note: Green text denotes XData attached."
        '
        'formTableData
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(589, 374)
        Me.Controls.Add(Me.TabControlMain)
        Me.Controls.Add(Me.StatusStripMain)
        Me.Controls.Add(Me.MenuStripMain)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MainMenuStrip = Me.MenuStripMain
        Me.Name = "formTableData"
        Me.Text = "Drawing Table Records"
        Me.TabControlMain.ResumeLayout(False)
        Me.TabPageSelectionSetObjects.ResumeLayout(False)
        Me.TabPageAllObjects.ResumeLayout(False)
        Me.TabPageRegisteredApplicationObjects.ResumeLayout(False)
        Me.MenuStripMain.ResumeLayout(False)
        Me.MenuStripMain.PerformLayout()
        Me.StatusStripMain.ResumeLayout(False)
        Me.StatusStripMain.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ListViewModalSpace As System.Windows.Forms.ListView
    Friend WithEvents ListViewSelectionSet As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeader1 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader2 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader3 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader4 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader5 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader6 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader7 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader8 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ListViewRegAppTable As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeader9 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader10 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader11 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader12 As System.Windows.Forms.ColumnHeader
    Friend WithEvents TabControlMain As System.Windows.Forms.TabControl
    Friend WithEvents TabPageSelectionSetObjects As System.Windows.Forms.TabPage
    Friend WithEvents TabPageAllObjects As System.Windows.Forms.TabPage
    Friend WithEvents TabPageRegisteredApplicationObjects As System.Windows.Forms.TabPage
    Friend WithEvents MenuStripMain As System.Windows.Forms.MenuStrip
    Friend WithEvents DrawingToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ReloadApplicationTableToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ReloadModelSpaceToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents LoadSelectionSetToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents StatusStripMain As System.Windows.Forms.StatusStrip
    Friend WithEvents ToolStripStatusLabel1 As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents ToolStripMenuItem1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ZoomFactorToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItemZoom1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItemZoom2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItemZoom3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItemZoom4 As System.Windows.Forms.ToolStripMenuItem
End Class
End Namespace
