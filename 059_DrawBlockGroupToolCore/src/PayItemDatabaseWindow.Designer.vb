<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class PayItemDatabaseWindow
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
        Me.TreeViewPayItems = New System.Windows.Forms.TreeView()
        Me.ButtonOK = New System.Windows.Forms.Button()
        Me.ButtonCancel = New System.Windows.Forms.Button()
        Me.ButtonBrowse = New System.Windows.Forms.Button()
        Me.TextBoxSearch = New System.Windows.Forms.TextBox()
        Me.ButtonSearch = New System.Windows.Forms.Button()
        Me.ButtonExpand = New System.Windows.Forms.Button()
        Me.ButtonCollapse = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'TreeViewPayItems
        '
        Me.TreeViewPayItems.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.TreeViewPayItems.Location = New System.Drawing.Point(0, 55)
        Me.TreeViewPayItems.Name = "TreeViewPayItems"
        Me.TreeViewPayItems.Size = New System.Drawing.Size(330, 227)
        Me.TreeViewPayItems.TabIndex = 0
        '
        'ButtonOK
        '
        Me.ButtonOK.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.ButtonOK.Location = New System.Drawing.Point(27, 297)
        Me.ButtonOK.Name = "ButtonOK"
        Me.ButtonOK.Size = New System.Drawing.Size(75, 23)
        Me.ButtonOK.TabIndex = 1
        Me.ButtonOK.Text = "OK"
        Me.ButtonOK.UseVisualStyleBackColor = True
        '
        'ButtonCancel
        '
        Me.ButtonCancel.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.ButtonCancel.Location = New System.Drawing.Point(106, 297)
        Me.ButtonCancel.Name = "ButtonCancel"
        Me.ButtonCancel.Size = New System.Drawing.Size(75, 23)
        Me.ButtonCancel.TabIndex = 2
        Me.ButtonCancel.Text = "Cancel"
        Me.ButtonCancel.UseVisualStyleBackColor = True
        '
        'ButtonBrowse
        '
        Me.ButtonBrowse.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.ButtonBrowse.Location = New System.Drawing.Point(189, 297)
        Me.ButtonBrowse.Name = "ButtonBrowse"
        Me.ButtonBrowse.Size = New System.Drawing.Size(114, 23)
        Me.ButtonBrowse.TabIndex = 3
        Me.ButtonBrowse.Text = "Browse for Blocks"
        Me.ButtonBrowse.UseVisualStyleBackColor = True
        '
        'TextBoxSearch
        '
        Me.TextBoxSearch.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TextBoxSearch.Location = New System.Drawing.Point(4, 2)
        Me.TextBoxSearch.Name = "TextBoxSearch"
        Me.TextBoxSearch.Size = New System.Drawing.Size(241, 20)
        Me.TextBoxSearch.TabIndex = 4
        '
        'ButtonSearch
        '
        Me.ButtonSearch.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonSearch.Location = New System.Drawing.Point(251, 0)
        Me.ButtonSearch.Name = "ButtonSearch"
        Me.ButtonSearch.Size = New System.Drawing.Size(75, 23)
        Me.ButtonSearch.TabIndex = 5
        Me.ButtonSearch.Text = "Search"
        Me.ButtonSearch.UseVisualStyleBackColor = True
        '
        'ButtonExpand
        '
        Me.ButtonExpand.Location = New System.Drawing.Point(4, 29)
        Me.ButtonExpand.Name = "ButtonExpand"
        Me.ButtonExpand.Size = New System.Drawing.Size(75, 23)
        Me.ButtonExpand.TabIndex = 6
        Me.ButtonExpand.Text = "Expand All"
        Me.ButtonExpand.UseVisualStyleBackColor = True
        '
        'ButtonCollapse
        '
        Me.ButtonCollapse.Location = New System.Drawing.Point(83, 29)
        Me.ButtonCollapse.Name = "ButtonCollapse"
        Me.ButtonCollapse.Size = New System.Drawing.Size(75, 23)
        Me.ButtonCollapse.TabIndex = 7
        Me.ButtonCollapse.Text = "Collapse All"
        Me.ButtonCollapse.UseVisualStyleBackColor = True
        '
        'PayItemDatabaseWindow
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(330, 332)
        Me.Controls.Add(Me.ButtonCollapse)
        Me.Controls.Add(Me.ButtonExpand)
        Me.Controls.Add(Me.ButtonSearch)
        Me.Controls.Add(Me.TextBoxSearch)
        Me.Controls.Add(Me.ButtonBrowse)
        Me.Controls.Add(Me.ButtonCancel)
        Me.Controls.Add(Me.ButtonOK)
        Me.Controls.Add(Me.TreeViewPayItems)
        Me.ForeColor = System.Drawing.SystemColors.ControlText
        Me.MinimumSize = New System.Drawing.Size(300, 300)
        Me.Name = "PayItemDatabaseWindow"
        Me.ShowIcon = False
        Me.Text = "Pay Item Database"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents TreeViewPayItems As Windows.Forms.TreeView
    Friend WithEvents ButtonOK As Windows.Forms.Button
    Friend WithEvents ButtonCancel As Windows.Forms.Button
    Friend WithEvents ButtonBrowse As Windows.Forms.Button
    Friend WithEvents TextBoxSearch As Windows.Forms.TextBox
    Friend WithEvents ButtonSearch As Windows.Forms.Button
    Friend WithEvents ButtonExpand As Windows.Forms.Button
    Friend WithEvents ButtonCollapse As Windows.Forms.Button
End Class
