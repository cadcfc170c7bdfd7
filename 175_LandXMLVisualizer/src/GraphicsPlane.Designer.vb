<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class GraphicsPlane
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(GraphicsPlane))
        Me.imageListGfx = New System.Windows.Forms.ImageList(Me.components)
        Me.toolBarZoom = New System.Windows.Forms.ToolBar()
        Me.toolBarZoomAll = New System.Windows.Forms.ToolBarButton()
        Me.toolBarZoomDynamic = New System.Windows.Forms.ToolBarButton()
        Me.toolBarZoomOut = New System.Windows.Forms.ToolBarButton()
        Me.toolBarZoomIn = New System.Windows.Forms.ToolBarButton()
        Me.toolBarZoomReCenter = New System.Windows.Forms.ToolBarButton()
        Me.ToolBarButtonLeft = New System.Windows.Forms.ToolBarButton()
        Me.ToolBarButtonRight = New System.Windows.Forms.ToolBarButton()
        Me.ToolBarButtonUp = New System.Windows.Forms.ToolBarButton()
        Me.ToolBarButtonDown = New System.Windows.Forms.ToolBarButton()
        Me.ImageListZoom = New System.Windows.Forms.ImageList(Me.components)
        Me.PanelToolBar = New System.Windows.Forms.Panel()
        Me.LabelDistance = New System.Windows.Forms.Label()
        Me.ContextMenuStrip1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ShowMeasurementToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ShowElevationToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolBarSeparator2 = New System.Windows.Forms.ToolBarButton()
        Me.ToolBarSeparator1 = New System.Windows.Forms.ToolBarButton()
        Me.ToolBarPrevious = New System.Windows.Forms.ToolBarButton()
        Me.ToolBarNext = New System.Windows.Forms.ToolBarButton()
        Me.PanelToolBar.SuspendLayout()
        Me.ContextMenuStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'imageListGfx
        '
        Me.imageListGfx.ImageStream = CType(resources.GetObject("imageListGfx.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.imageListGfx.TransparentColor = System.Drawing.Color.Transparent
        Me.imageListGfx.Images.SetKeyName(0, "")
        Me.imageListGfx.Images.SetKeyName(1, "")
        Me.imageListGfx.Images.SetKeyName(2, "")
        Me.imageListGfx.Images.SetKeyName(3, "")
        Me.imageListGfx.Images.SetKeyName(4, "")
        Me.imageListGfx.Images.SetKeyName(5, "")
        Me.imageListGfx.Images.SetKeyName(6, "")
        Me.imageListGfx.Images.SetKeyName(7, "ruler.ico")
        '
        'toolBarZoom
        '
        Me.toolBarZoom.AutoSize = False
        Me.toolBarZoom.Buttons.AddRange(New System.Windows.Forms.ToolBarButton() {Me.toolBarZoomAll, Me.toolBarZoomDynamic, Me.toolBarZoomReCenter, Me.ToolBarSeparator1, Me.toolBarZoomOut, Me.toolBarZoomIn, Me.ToolBarSeparator2, Me.ToolBarButtonLeft, Me.ToolBarButtonRight, Me.ToolBarButtonUp, Me.ToolBarButtonDown, Me.ToolBarPrevious, Me.ToolBarNext})
        Me.toolBarZoom.ButtonSize = New System.Drawing.Size(16, 16)
        Me.toolBarZoom.Cursor = System.Windows.Forms.Cursors.Arrow
        Me.toolBarZoom.Divider = False
        Me.toolBarZoom.Dock = System.Windows.Forms.DockStyle.Fill
        Me.toolBarZoom.ImageList = Me.ImageListZoom
        Me.toolBarZoom.Location = New System.Drawing.Point(0, 0)
        Me.toolBarZoom.Name = "toolBarZoom"
        Me.toolBarZoom.ShowToolTips = True
        Me.toolBarZoom.Size = New System.Drawing.Size(378, 22)
        Me.toolBarZoom.TabIndex = 2
        '
        'toolBarZoomAll
        '
        Me.toolBarZoomAll.ImageIndex = 0
        Me.toolBarZoomAll.Name = "toolBarZoomAll"
        Me.toolBarZoomAll.ToolTipText = "Zoom to all elements"
        '
        'toolBarZoomDynamic
        '
        Me.toolBarZoomDynamic.ImageIndex = 1
        Me.toolBarZoomDynamic.Name = "toolBarZoomDynamic"
        Me.toolBarZoomDynamic.ToolTipText = "Zoom dynamic"
        '
        'toolBarZoomOut
        '
        Me.toolBarZoomOut.ImageIndex = 2
        Me.toolBarZoomOut.Name = "toolBarZoomOut"
        Me.toolBarZoomOut.ToolTipText = "Zoom Out"
        '
        'toolBarZoomIn
        '
        Me.toolBarZoomIn.ImageIndex = 3
        Me.toolBarZoomIn.Name = "toolBarZoomIn"
        Me.toolBarZoomIn.ToolTipText = "Zoom In"
        '
        'toolBarZoomReCenter
        '
        Me.toolBarZoomReCenter.ImageIndex = 6
        Me.toolBarZoomReCenter.Name = "toolBarZoomReCenter"
        Me.toolBarZoomReCenter.ToolTipText = "Zoom re-center"
        '
        'ToolBarButtonLeft
        '
        Me.ToolBarButtonLeft.ImageIndex = 7
        Me.ToolBarButtonLeft.Name = "ToolBarButtonLeft"
        Me.ToolBarButtonLeft.ToolTipText = "Move Left"
        '
        'ToolBarButtonRight
        '
        Me.ToolBarButtonRight.ImageIndex = 8
        Me.ToolBarButtonRight.Name = "ToolBarButtonRight"
        Me.ToolBarButtonRight.ToolTipText = "Move Right"
        '
        'ToolBarButtonUp
        '
        Me.ToolBarButtonUp.ImageIndex = 9
        Me.ToolBarButtonUp.Name = "ToolBarButtonUp"
        Me.ToolBarButtonUp.ToolTipText = "Move Up"
        '
        'ToolBarButtonDown
        '
        Me.ToolBarButtonDown.ImageIndex = 10
        Me.ToolBarButtonDown.Name = "ToolBarButtonDown"
        Me.ToolBarButtonDown.ToolTipText = "Move Down"
        '
        'ImageListZoom
        '
        Me.ImageListZoom.ImageStream = CType(resources.GetObject("ImageListZoom.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageListZoom.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageListZoom.Images.SetKeyName(0, "Fit.ico")
        Me.ImageListZoom.Images.SetKeyName(1, "Exchange1.ico")
        Me.ImageListZoom.Images.SetKeyName(2, "ZoomOut.ico")
        Me.ImageListZoom.Images.SetKeyName(3, "ZoomIn.ico")
        Me.ImageListZoom.Images.SetKeyName(4, "iPagePrevious.ico")
        Me.ImageListZoom.Images.SetKeyName(5, "iPageNext.ico")
        Me.ImageListZoom.Images.SetKeyName(6, "Center2.ico")
        Me.ImageListZoom.Images.SetKeyName(7, "ArrowLeft0.ico")
        Me.ImageListZoom.Images.SetKeyName(8, "ArrowRight0.ico")
        Me.ImageListZoom.Images.SetKeyName(9, "ICON0505.ico")
        Me.ImageListZoom.Images.SetKeyName(10, "ICON0466.ico")
        '
        'PanelToolBar
        '
        Me.PanelToolBar.Controls.Add(Me.LabelDistance)
        Me.PanelToolBar.Controls.Add(Me.toolBarZoom)
        Me.PanelToolBar.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PanelToolBar.Location = New System.Drawing.Point(0, 167)
        Me.PanelToolBar.Name = "PanelToolBar"
        Me.PanelToolBar.Size = New System.Drawing.Size(378, 22)
        Me.PanelToolBar.TabIndex = 3
        '
        'LabelDistance
        '
        Me.LabelDistance.BackColor = System.Drawing.SystemColors.Control
        Me.LabelDistance.Dock = System.Windows.Forms.DockStyle.Right
        Me.LabelDistance.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelDistance.ForeColor = System.Drawing.Color.Black
        Me.LabelDistance.Location = New System.Drawing.Point(280, 0)
        Me.LabelDistance.Name = "LabelDistance"
        Me.LabelDistance.Size = New System.Drawing.Size(98, 22)
        Me.LabelDistance.TabIndex = 3
        Me.LabelDistance.Text = "100.0000"
        Me.LabelDistance.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'ContextMenuStrip1
        '
        Me.ContextMenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ShowMeasurementToolStripMenuItem, Me.ShowElevationToolStripMenuItem})
        Me.ContextMenuStrip1.Name = "ContextMenuStrip1"
        Me.ContextMenuStrip1.Size = New System.Drawing.Size(180, 48)
        '
        'ShowMeasurementToolStripMenuItem
        '
        Me.ShowMeasurementToolStripMenuItem.Name = "ShowMeasurementToolStripMenuItem"
        Me.ShowMeasurementToolStripMenuItem.Size = New System.Drawing.Size(179, 22)
        Me.ShowMeasurementToolStripMenuItem.Text = "Show Measurement"
        '
        'ShowElevationToolStripMenuItem
        '
        Me.ShowElevationToolStripMenuItem.Name = "ShowElevationToolStripMenuItem"
        Me.ShowElevationToolStripMenuItem.Size = New System.Drawing.Size(179, 22)
        Me.ShowElevationToolStripMenuItem.Text = "Show Elevation"
        '
        'ToolBarSeparator2
        '
        Me.ToolBarSeparator2.Name = "ToolBarSeparator2"
        Me.ToolBarSeparator2.Style = System.Windows.Forms.ToolBarButtonStyle.Separator
        '
        'ToolBarSeparator1
        '
        Me.ToolBarSeparator1.Name = "ToolBarSeparator1"
        Me.ToolBarSeparator1.Style = System.Windows.Forms.ToolBarButtonStyle.Separator
        '
        'ToolBarPrevious
        '
        Me.ToolBarPrevious.ImageIndex = 4
        Me.ToolBarPrevious.Name = "ToolBarPrevious"
        '
        'ToolBarNext
        '
        Me.ToolBarNext.ImageIndex = 5
        Me.ToolBarNext.Name = "ToolBarNext"
        '
        'GraphicsPlane
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.Black
        Me.ContextMenuStrip = Me.ContextMenuStrip1
        Me.Controls.Add(Me.PanelToolBar)
        Me.Cursor = System.Windows.Forms.Cursors.Cross
        Me.ForeColor = System.Drawing.Color.White
        Me.Name = "GraphicsPlane"
        Me.Size = New System.Drawing.Size(378, 189)
        Me.PanelToolBar.ResumeLayout(False)
        Me.ContextMenuStrip1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Private WithEvents imageListGfx As System.Windows.Forms.ImageList
    Private WithEvents toolBarZoom As System.Windows.Forms.ToolBar
    Private WithEvents toolBarZoomAll As System.Windows.Forms.ToolBarButton
    Private WithEvents toolBarZoomDynamic As System.Windows.Forms.ToolBarButton
    Private WithEvents toolBarZoomOut As System.Windows.Forms.ToolBarButton
    Private WithEvents toolBarZoomIn As System.Windows.Forms.ToolBarButton
    Private WithEvents toolBarZoomReCenter As System.Windows.Forms.ToolBarButton
    Friend WithEvents PanelToolBar As System.Windows.Forms.Panel
    Friend WithEvents LabelDistance As System.Windows.Forms.Label
    Friend WithEvents ContextMenuStrip1 As ContextMenuStrip
    Friend WithEvents ShowMeasurementToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ShowElevationToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolBarButtonLeft As ToolBarButton
    Friend WithEvents ToolBarButtonRight As ToolBarButton
    Friend WithEvents ToolBarButtonUp As ToolBarButton
    Friend WithEvents ToolBarButtonDown As ToolBarButton
    Friend WithEvents ImageListZoom As ImageList
    Friend WithEvents ToolBarSeparator2 As ToolBarButton
    Friend WithEvents ToolBarSeparator1 As ToolBarButton
    Friend WithEvents ToolBarPrevious As ToolBarButton
    Friend WithEvents ToolBarNext As ToolBarButton
End Class
