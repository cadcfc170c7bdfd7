Namespace EntityManagerCore
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class formFavorites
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
        Me.Status = New System.Windows.Forms.Label()
        Me.ButtonCancel = New System.Windows.Forms.Button()
        Me.ButtonOK = New System.Windows.Forms.Button()
        Me.DataGridView1 = New System.Windows.Forms.DataGridView()
        Me.ContextMenuStripFavoritesEdit = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ToolStripMenuItemDelete = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripMenuItemInsert = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItemCopy = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItemPaste = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip()
        Me.FileToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ImportToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ExportToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SaveFileDialog1 = New System.Windows.Forms.SaveFileDialog()
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog()
        Me.Path = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Description = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Image = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colLayer = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colBlock = New System.Windows.Forms.DataGridViewTextBoxColumn()
        CType(Me.DataGridView1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ContextMenuStripFavoritesEdit.SuspendLayout()
        Me.MenuStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'Status
        '
        Me.Status.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Status.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Status.Location = New System.Drawing.Point(4, 234)
        Me.Status.Name = "Status"
        Me.Status.Size = New System.Drawing.Size(511, 23)
        Me.Status.TabIndex = 2
        Me.Status.Text = "Ready"
        Me.Status.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'ButtonCancel
        '
        Me.ButtonCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.ButtonCancel.Location = New System.Drawing.Point(603, 234)
        Me.ButtonCancel.Name = "ButtonCancel"
        Me.ButtonCancel.Size = New System.Drawing.Size(75, 23)
        Me.ButtonCancel.TabIndex = 1
        Me.ButtonCancel.Text = "Cancel"
        Me.ButtonCancel.UseVisualStyleBackColor = True
        '
        'ButtonOK
        '
        Me.ButtonOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonOK.Image = My.Resources.Resources.Save
        Me.ButtonOK.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.ButtonOK.Location = New System.Drawing.Point(523, 234)
        Me.ButtonOK.Name = "ButtonOK"
        Me.ButtonOK.Size = New System.Drawing.Size(75, 23)
        Me.ButtonOK.TabIndex = 0
        Me.ButtonOK.Text = "OK"
        Me.ButtonOK.UseVisualStyleBackColor = True
        '
        'DataGridView1
        '
        Me.DataGridView1.AllowUserToResizeRows = False
        Me.DataGridView1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.DataGridView1.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.Path, Me.Description, Me.Image, Me.colLayer, Me.colBlock})
        Me.DataGridView1.ContextMenuStrip = Me.ContextMenuStripFavoritesEdit
        Me.DataGridView1.Location = New System.Drawing.Point(0, 24)
        Me.DataGridView1.Name = "DataGridView1"
        Me.DataGridView1.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.DataGridView1.Size = New System.Drawing.Size(695, 204)
        Me.DataGridView1.TabIndex = 7
        Me.ToolTip1.SetToolTip(Me.DataGridView1, "Click cell to edit or right-click for menu.")
        '
        'ContextMenuStripFavoritesEdit
        '
        Me.ContextMenuStripFavoritesEdit.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripMenuItemDelete, Me.ToolStripSeparator1, Me.ToolStripMenuItemInsert, Me.ToolStripMenuItemCopy, Me.ToolStripMenuItemPaste})
        Me.ContextMenuStripFavoritesEdit.Name = "ContextMenuStripAdhocsEdit"
        Me.ContextMenuStripFavoritesEdit.Size = New System.Drawing.Size(108, 98)
        '
        'ToolStripMenuItemDelete
        '
        Me.ToolStripMenuItemDelete.Name = "ToolStripMenuItemDelete"
        Me.ToolStripMenuItemDelete.Size = New System.Drawing.Size(152, 22)
        Me.ToolStripMenuItemDelete.Text = "&Delete"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(149, 6)
        '
        'ToolStripMenuItemInsert
        '
        Me.ToolStripMenuItemInsert.Name = "ToolStripMenuItemInsert"
        Me.ToolStripMenuItemInsert.Size = New System.Drawing.Size(152, 22)
        Me.ToolStripMenuItemInsert.Text = "&Insert"
        '
        'ToolStripMenuItemCopy
        '
        Me.ToolStripMenuItemCopy.Name = "ToolStripMenuItemCopy"
        Me.ToolStripMenuItemCopy.Size = New System.Drawing.Size(152, 22)
        Me.ToolStripMenuItemCopy.Text = "&Copy"
        '
        'ToolStripMenuItemPaste
        '
        Me.ToolStripMenuItemPaste.Name = "ToolStripMenuItemPaste"
        Me.ToolStripMenuItemPaste.Size = New System.Drawing.Size(152, 22)
        Me.ToolStripMenuItemPaste.Text = "&Paste"
        '
        'MenuStrip1
        '
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.FileToolStripMenuItem})
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Size = New System.Drawing.Size(695, 24)
        Me.MenuStrip1.TabIndex = 8
        Me.MenuStrip1.Text = "MenuStrip1"
        '
        'FileToolStripMenuItem
        '
        Me.FileToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ImportToolStripMenuItem, Me.ExportToolStripMenuItem})
        Me.FileToolStripMenuItem.Name = "FileToolStripMenuItem"
        Me.FileToolStripMenuItem.Size = New System.Drawing.Size(37, 20)
        Me.FileToolStripMenuItem.Text = "&File"
        '
        'ImportToolStripMenuItem
        '
        Me.ImportToolStripMenuItem.Image = My.Resources.Resources.OpenDatabase
        Me.ImportToolStripMenuItem.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.ImportToolStripMenuItem.Name = "ImportToolStripMenuItem"
        Me.ImportToolStripMenuItem.Size = New System.Drawing.Size(152, 22)
        Me.ImportToolStripMenuItem.Text = "&Import..."
        '
        'ExportToolStripMenuItem
        '
        Me.ExportToolStripMenuItem.Image = My.Resources.Resources.Save
        Me.ExportToolStripMenuItem.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.ExportToolStripMenuItem.Name = "ExportToolStripMenuItem"
        Me.ExportToolStripMenuItem.Size = New System.Drawing.Size(152, 22)
        Me.ExportToolStripMenuItem.Text = "E&xport..."
        '
        'SaveFileDialog1
        '
        Me.SaveFileDialog1.DefaultExt = "xml"
        Me.SaveFileDialog1.FileName = "EMFavorites.xml"
        Me.SaveFileDialog1.Filter = "XML files (*.xml)|*.xml|All files (*.*)|*.*"
        Me.SaveFileDialog1.Title = "Export Entity Manager Favorites"
        '
        'OpenFileDialog1
        '
        Me.OpenFileDialog1.DefaultExt = "xml"
        Me.OpenFileDialog1.FileName = "EMFavorites.xml"
        Me.OpenFileDialog1.Filter = "XML files (*.xml)|*.xml|All files (*.*)|*.*"
        Me.OpenFileDialog1.Title = "Import Entity Manager Favorites"
        '
        'Path
        '
        Me.Path.FillWeight = 253.8071!
        Me.Path.HeaderText = "Pay Item/Category Full Path"
        Me.Path.MinimumWidth = 35
        Me.Path.Name = "Path"
        Me.Path.ReadOnly = True
        Me.Path.Width = 300
        '
        'Description
        '
        Me.Description.FillWeight = 45.60185!
        Me.Description.HeaderText = "Pay Item/Category Description"
        Me.Description.MinimumWidth = 100
        Me.Description.Name = "Description"
        Me.Description.Width = 350
        '
        'Image
        '
        Me.Image.FillWeight = 4.86133!
        Me.Image.HeaderText = "Icon"
        Me.Image.MinimumWidth = 35
        Me.Image.Name = "Image"
        Me.Image.Visible = False
        Me.Image.Width = 35
        '
        'colLayer
        '
        Me.colLayer.FillWeight = 64.88575!
        Me.colLayer.HeaderText = "Layer"
        Me.colLayer.MinimumWidth = 35
        Me.colLayer.Name = "colLayer"
        Me.colLayer.ReadOnly = True
        Me.colLayer.Visible = False
        Me.colLayer.Width = 120
        '
        'colBlock
        '
        Me.colBlock.FillWeight = 130.844!
        Me.colBlock.HeaderText = "Block"
        Me.colBlock.MinimumWidth = 35
        Me.colBlock.Name = "colBlock"
        Me.colBlock.ReadOnly = True
        Me.colBlock.Visible = False
        Me.colBlock.Width = 120
        '
        'formFavorites
        '
        Me.AcceptButton = Me.ButtonOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.ButtonCancel
        Me.ClientSize = New System.Drawing.Size(695, 262)
        Me.Controls.Add(Me.ButtonCancel)
        Me.Controls.Add(Me.Status)
        Me.Controls.Add(Me.ButtonOK)
        Me.Controls.Add(Me.DataGridView1)
        Me.Controls.Add(Me.MenuStrip1)
        Me.MainMenuStrip = Me.MenuStrip1
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(360, 160)
        Me.Name = "formFavorites"
        Me.ShowInTaskbar = False
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Show
        Me.Text = "Organize Favorites"
        Me.TopMost = True
        CType(Me.DataGridView1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ContextMenuStripFavoritesEdit.ResumeLayout(False)
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ButtonCancel As Windows.Forms.Button
    Friend WithEvents ButtonOK As Windows.Forms.Button
    Friend WithEvents DataGridView1 As Windows.Forms.DataGridView
    Friend WithEvents ToolTip1 As Windows.Forms.ToolTip
    Friend WithEvents ContextMenuStripFavoritesEdit As ContextMenuStrip
    Friend WithEvents ToolStripMenuItemInsert As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItemDelete As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItemCopy As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItemPaste As ToolStripMenuItem
    Friend WithEvents MenuStrip1 As MenuStrip
    Friend WithEvents FileToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ExportToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ImportToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents SaveFileDialog1 As SaveFileDialog
    Friend WithEvents OpenFileDialog1 As OpenFileDialog
    Friend WithEvents Status As Label
    Friend WithEvents ToolStripSeparator1 As ToolStripSeparator
    Friend WithEvents Path As DataGridViewTextBoxColumn
    Friend WithEvents Description As DataGridViewTextBoxColumn
    Friend WithEvents Image As DataGridViewTextBoxColumn
    Friend WithEvents colLayer As DataGridViewTextBoxColumn
    Friend WithEvents colBlock As DataGridViewTextBoxColumn
End Class
End Namespace
