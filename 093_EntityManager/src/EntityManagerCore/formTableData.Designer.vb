Namespace EntityManagerCore
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class formTableData
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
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
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        components = New ComponentModel.Container()
        Dim resources As ComponentModel.ComponentResourceManager = New ComponentModel.ComponentResourceManager(GetType(formTableData))
        ListViewRegAppTable = New ListView()
        ColumnHeader9 = New ColumnHeader()
        ColumnHeader10 = New ColumnHeader()
        ColumnHeader11 = New ColumnHeader()
        ColumnHeader12 = New ColumnHeader()
        ListViewModalSpace = New ListView()
        ColumnHeader1 = New ColumnHeader()
        ColumnHeader7 = New ColumnHeader()
        ColumnHeader2 = New ColumnHeader()
        ColumnHeader3 = New ColumnHeader()
        ListViewSelectionSet = New ListView()
        ColumnHeader8 = New ColumnHeader()
        ColumnHeader4 = New ColumnHeader()
        ColumnHeader5 = New ColumnHeader()
        ColumnHeader6 = New ColumnHeader()
        TabControlMain = New TabControl()
        TabPageSelectionSetObjects = New TabPage()
        TabPageAllObjects = New TabPage()
        TabPageRegisteredApplicationObjects = New TabPage()
        MenuStripMain = New MenuStrip()
        DrawingToolStripMenuItem = New ToolStripMenuItem()
        LoadSelectionSetToolStripMenuItem = New ToolStripMenuItem()
        ReloadModelSpaceToolStripMenuItem = New ToolStripMenuItem()
        ReloadApplicationTableToolStripMenuItem = New ToolStripMenuItem()
        ToolStripMenuItem1 = New ToolStripSeparator()
        ZoomFactorToolStripMenuItem = New ToolStripMenuItem()
        ToolStripMenuItemZoom1 = New ToolStripMenuItem()
        ToolStripMenuItemZoom2 = New ToolStripMenuItem()
        ToolStripMenuItemZoom3 = New ToolStripMenuItem()
        ToolStripMenuItemZoom4 = New ToolStripMenuItem()
        StatusStripMain = New StatusStrip()
        ToolStripStatusLabel1 = New ToolStripStatusLabel()
        ToolTip1 = New ToolTip(components)
        TabControlMain.SuspendLayout()
        TabPageSelectionSetObjects.SuspendLayout()
        TabPageAllObjects.SuspendLayout()
        TabPageRegisteredApplicationObjects.SuspendLayout()
        MenuStripMain.SuspendLayout()
        StatusStripMain.SuspendLayout()
        SuspendLayout()
        ' 
        ' ListViewRegAppTable
        ' 
        ListViewRegAppTable.Columns.AddRange(New ColumnHeader() {ColumnHeader9, ColumnHeader10, ColumnHeader11, ColumnHeader12})
        ListViewRegAppTable.Dock = DockStyle.Fill
        ListViewRegAppTable.FullRowSelect = True
        ListViewRegAppTable.GridLines = True
        ListViewRegAppTable.Location = New Point(3, 3)
        ListViewRegAppTable.Name = "ListViewRegAppTable"
        ListViewRegAppTable.Size = New Size(575, 296)
        ListViewRegAppTable.TabIndex = 1
        ListViewRegAppTable.UseCompatibleStateImageBehavior = False
        ListViewRegAppTable.View = View.Details
        ' 
        ' ColumnHeader9
        ' 
        ColumnHeader9.DisplayIndex = 1
        ColumnHeader9.Text = "Registered Application"
        ColumnHeader9.Width = 300
        ' 
        ' ColumnHeader10
        ' 
        ColumnHeader10.DisplayIndex = 0
        ColumnHeader10.Text = "Index"
        ColumnHeader10.Width = 40
        ' 
        ' ColumnHeader11
        ' 
        ColumnHeader11.Text = "Object ID"
        ColumnHeader11.Width = 130
        ' 
        ' ColumnHeader12
        ' 
        ColumnHeader12.Text = "Handle"
        ColumnHeader12.Width = 100
        ' 
        ' ListViewModalSpace
        ' 
        ListViewModalSpace.Columns.AddRange(New ColumnHeader() {ColumnHeader1, ColumnHeader7, ColumnHeader2, ColumnHeader3})
        ListViewModalSpace.Dock = DockStyle.Fill
        ListViewModalSpace.FullRowSelect = True
        ListViewModalSpace.GridLines = True
        ListViewModalSpace.Location = New Point(3, 3)
        ListViewModalSpace.MultiSelect = False
        ListViewModalSpace.Name = "ListViewModalSpace"
        ListViewModalSpace.Size = New Size(575, 296)
        ListViewModalSpace.TabIndex = 0
        ToolTip1.SetToolTip(ListViewModalSpace, "Double-Click to Zoom to Object.")
        ListViewModalSpace.UseCompatibleStateImageBehavior = False
        ListViewModalSpace.View = View.Details
        ' 
        ' ColumnHeader1
        ' 
        ColumnHeader1.DisplayIndex = 1
        ColumnHeader1.Text = "DXF Name"
        ColumnHeader1.Width = 293
        ' 
        ' ColumnHeader7
        ' 
        ColumnHeader7.DisplayIndex = 0
        ColumnHeader7.Text = "Index"
        ColumnHeader7.Width = 40
        ' 
        ' ColumnHeader2
        ' 
        ColumnHeader2.Text = "Object ID"
        ColumnHeader2.Width = 130
        ' 
        ' ColumnHeader3
        ' 
        ColumnHeader3.Text = "Handle"
        ColumnHeader3.Width = 100
        ' 
        ' ListViewSelectionSet
        ' 
        ListViewSelectionSet.Columns.AddRange(New ColumnHeader() {ColumnHeader8, ColumnHeader4, ColumnHeader5, ColumnHeader6})
        ListViewSelectionSet.Dock = DockStyle.Fill
        ListViewSelectionSet.FullRowSelect = True
        ListViewSelectionSet.GridLines = True
        ListViewSelectionSet.Location = New Point(3, 3)
        ListViewSelectionSet.MultiSelect = False
        ListViewSelectionSet.Name = "ListViewSelectionSet"
        ListViewSelectionSet.Size = New Size(575, 296)
        ListViewSelectionSet.TabIndex = 0
        ToolTip1.SetToolTip(ListViewSelectionSet, "Double-Click to Zoom to Object.")
        ListViewSelectionSet.UseCompatibleStateImageBehavior = False
        ListViewSelectionSet.View = View.Details
        ' 
        ' ColumnHeader8
        ' 
        ColumnHeader8.Text = "Index"
        ColumnHeader8.Width = 40
        ' 
        ' ColumnHeader4
        ' 
        ColumnHeader4.Text = "DXF Name"
        ColumnHeader4.Width = 200
        ' 
        ' ColumnHeader5
        ' 
        ColumnHeader5.Text = "Object ID"
        ColumnHeader5.Width = 130
        ' 
        ' ColumnHeader6
        ' 
        ColumnHeader6.Text = "Handle"
        ColumnHeader6.Width = 100
        ' 
        ' TabControlMain
        ' 
        TabControlMain.Controls.Add(TabPageSelectionSetObjects)
        TabControlMain.Controls.Add(TabPageAllObjects)
        TabControlMain.Controls.Add(TabPageRegisteredApplicationObjects)
        TabControlMain.Dock = DockStyle.Fill
        TabControlMain.Location = New Point(0, 24)
        TabControlMain.Name = "TabControlMain"
        TabControlMain.SelectedIndex = 0
        TabControlMain.Size = New Size(589, 328)
        TabControlMain.TabIndex = 6
        ' 
        ' TabPageSelectionSetObjects
        ' 
        TabPageSelectionSetObjects.Controls.Add(ListViewSelectionSet)
        TabPageSelectionSetObjects.Location = New Point(4, 22)
        TabPageSelectionSetObjects.Name = "TabPageSelectionSetObjects"
        TabPageSelectionSetObjects.Padding = New Padding(3)
        TabPageSelectionSetObjects.Size = New Size(581, 302)
        TabPageSelectionSetObjects.TabIndex = 0
        TabPageSelectionSetObjects.Text = "Selection Set"
        TabPageSelectionSetObjects.UseVisualStyleBackColor = True
        ' 
        ' TabPageAllObjects
        ' 
        TabPageAllObjects.Controls.Add(ListViewModalSpace)
        TabPageAllObjects.Location = New Point(4, 22)
        TabPageAllObjects.Name = "TabPageAllObjects"
        TabPageAllObjects.Padding = New Padding(3)
        TabPageAllObjects.Size = New Size(581, 302)
        TabPageAllObjects.TabIndex = 1
        TabPageAllObjects.Text = "All Objects"
        TabPageAllObjects.UseVisualStyleBackColor = True
        ' 
        ' TabPageRegisteredApplicationObjects
        ' 
        TabPageRegisteredApplicationObjects.Controls.Add(ListViewRegAppTable)
        TabPageRegisteredApplicationObjects.Location = New Point(4, 22)
        TabPageRegisteredApplicationObjects.Name = "TabPageRegisteredApplicationObjects"
        TabPageRegisteredApplicationObjects.Padding = New Padding(3)
        TabPageRegisteredApplicationObjects.Size = New Size(581, 302)
        TabPageRegisteredApplicationObjects.TabIndex = 2
        TabPageRegisteredApplicationObjects.Text = "Registered Applications"
        TabPageRegisteredApplicationObjects.UseVisualStyleBackColor = True
        ' 
        ' MenuStripMain
        ' 
        MenuStripMain.Items.AddRange(New ToolStripItem() {DrawingToolStripMenuItem})
        MenuStripMain.Location = New Point(0, 0)
        MenuStripMain.Name = "MenuStripMain"
        MenuStripMain.Size = New Size(589, 24)
        MenuStripMain.TabIndex = 7
        MenuStripMain.Text = "MenuStrip1"
        ' 
        ' DrawingToolStripMenuItem
        ' 
        DrawingToolStripMenuItem.DropDownItems.AddRange(New ToolStripItem() {LoadSelectionSetToolStripMenuItem, ReloadModelSpaceToolStripMenuItem, ReloadApplicationTableToolStripMenuItem, ToolStripMenuItem1, ZoomFactorToolStripMenuItem})
        DrawingToolStripMenuItem.Name = "DrawingToolStripMenuItem"
        DrawingToolStripMenuItem.Size = New Size(45, 20)
        DrawingToolStripMenuItem.Text = "&Load"
        ' 
        ' LoadSelectionSetToolStripMenuItem
        ' 
        LoadSelectionSetToolStripMenuItem.Name = "LoadSelectionSetToolStripMenuItem"
        LoadSelectionSetToolStripMenuItem.Size = New Size(198, 22)
        LoadSelectionSetToolStripMenuItem.Text = "&Selection Set"
        ' 
        ' ReloadModelSpaceToolStripMenuItem
        ' 
        ReloadModelSpaceToolStripMenuItem.Name = "ReloadModelSpaceToolStripMenuItem"
        ReloadModelSpaceToolStripMenuItem.Size = New Size(198, 22)
        ReloadModelSpaceToolStripMenuItem.Text = "&All Objects"
        ' 
        ' ReloadApplicationTableToolStripMenuItem
        ' 
        ReloadApplicationTableToolStripMenuItem.Name = "ReloadApplicationTableToolStripMenuItem"
        ReloadApplicationTableToolStripMenuItem.Size = New Size(198, 22)
        ReloadApplicationTableToolStripMenuItem.Text = "&Registered Applications"
        ' 
        ' ToolStripMenuItem1
        ' 
        ToolStripMenuItem1.Name = "ToolStripMenuItem1"
        ToolStripMenuItem1.Size = New Size(195, 6)
        ' 
        ' ZoomFactorToolStripMenuItem
        ' 
        ZoomFactorToolStripMenuItem.DropDownItems.AddRange(New ToolStripItem() {ToolStripMenuItemZoom1, ToolStripMenuItemZoom2, ToolStripMenuItemZoom3, ToolStripMenuItemZoom4})
        ZoomFactorToolStripMenuItem.Name = "ZoomFactorToolStripMenuItem"
        ZoomFactorToolStripMenuItem.Size = New Size(198, 22)
        ZoomFactorToolStripMenuItem.Text = "&Zoom Factor"
        ' 
        ' ToolStripMenuItemZoom1
        ' 
        ToolStripMenuItemZoom1.Name = "ToolStripMenuItemZoom1"
        ToolStripMenuItemZoom1.Size = New Size(152, 22)
        ToolStripMenuItemZoom1.Text = "1:1"
        ' 
        ' ToolStripMenuItemZoom2
        ' 
        ToolStripMenuItemZoom2.Checked = True
        ToolStripMenuItemZoom2.CheckState = CheckState.Checked
        ToolStripMenuItemZoom2.Name = "ToolStripMenuItemZoom2"
        ToolStripMenuItemZoom2.Size = New Size(152, 22)
        ToolStripMenuItemZoom2.Text = "1:2"
        ' 
        ' ToolStripMenuItemZoom3
        ' 
        ToolStripMenuItemZoom3.Name = "ToolStripMenuItemZoom3"
        ToolStripMenuItemZoom3.Size = New Size(152, 22)
        ToolStripMenuItemZoom3.Text = "1:3"
        ' 
        ' ToolStripMenuItemZoom4
        ' 
        ToolStripMenuItemZoom4.Name = "ToolStripMenuItemZoom4"
        ToolStripMenuItemZoom4.Size = New Size(152, 22)
        ToolStripMenuItemZoom4.Text = "1:4"
        ' 
        ' StatusStripMain
        ' 
        StatusStripMain.Items.AddRange(New ToolStripItem() {ToolStripStatusLabel1})
        StatusStripMain.Location = New Point(0, 352)
        StatusStripMain.Name = "StatusStripMain"
        StatusStripMain.Size = New Size(589, 22)
        StatusStripMain.TabIndex = 8
        StatusStripMain.Text = "StatusStrip1"
        ' 
        ' ToolStripStatusLabel1
        ' 
        ToolStripStatusLabel1.ForeColor = Color.DarkGreen
        ToolStripStatusLabel1.Name = "ToolStripStatusLabel1"
        ToolStripStatusLabel1.Size = New Size(223, 17)
        ToolStripStatusLabel1.Text = "Note: Green text denotes XData attached."
        ' 
        ' formTableData
        ' 
        AutoScaleDimensions = New SizeF(6F, 13F)
        AutoScaleMode = AutoScaleMode.Font
        ClientSize = New Size(589, 374)
        Controls.Add(TabControlMain)
        Controls.Add(StatusStripMain)
        Controls.Add(MenuStripMain)
        Icon = CType(resources.GetObject("$this.Icon"), Icon)
        MainMenuStrip = MenuStripMain
        Name = "formTableData"
        Text = "Drawing Table Records"
        TabControlMain.ResumeLayout(False)
        TabPageSelectionSetObjects.ResumeLayout(False)
        TabPageAllObjects.ResumeLayout(False)
        TabPageRegisteredApplicationObjects.ResumeLayout(False)
        MenuStripMain.ResumeLayout(False)
        MenuStripMain.PerformLayout()
        StatusStripMain.ResumeLayout(False)
        StatusStripMain.PerformLayout()
        ResumeLayout(False)
        PerformLayout()
    End Sub
    Friend WithEvents ListViewModalSpace As ListView
    Friend WithEvents ListViewSelectionSet As ListView
    Friend WithEvents ColumnHeader1 As ColumnHeader
    Friend WithEvents ColumnHeader2 As ColumnHeader
    Friend WithEvents ColumnHeader3 As ColumnHeader
    Friend WithEvents ColumnHeader4 As ColumnHeader
    Friend WithEvents ColumnHeader5 As ColumnHeader
    Friend WithEvents ColumnHeader6 As ColumnHeader
    Friend WithEvents ColumnHeader7 As ColumnHeader
    Friend WithEvents ColumnHeader8 As ColumnHeader
    Friend WithEvents ListViewRegAppTable As ListView
    Friend WithEvents ColumnHeader9 As ColumnHeader
    Friend WithEvents ColumnHeader10 As ColumnHeader
    Friend WithEvents ColumnHeader11 As ColumnHeader
    Friend WithEvents ColumnHeader12 As ColumnHeader
    Friend WithEvents TabControlMain As TabControl
    Friend WithEvents TabPageSelectionSetObjects As TabPage
    Friend WithEvents TabPageAllObjects As TabPage
    Friend WithEvents TabPageRegisteredApplicationObjects As TabPage
    Friend WithEvents MenuStripMain As MenuStrip
    Friend WithEvents DrawingToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ReloadApplicationTableToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ReloadModelSpaceToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents LoadSelectionSetToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents StatusStripMain As StatusStrip
    Friend WithEvents ToolStripStatusLabel1 As ToolStripStatusLabel
    Friend WithEvents ToolTip1 As ToolTip
    Friend WithEvents ToolStripMenuItem1 As ToolStripSeparator
    Friend WithEvents ZoomFactorToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItemZoom1 As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItemZoom2 As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItemZoom3 As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItemZoom4 As ToolStripMenuItem
End Class
End Namespace
