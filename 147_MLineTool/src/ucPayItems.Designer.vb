<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucPayItems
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
        Me.textboxSearch = New System.Windows.Forms.TextBox()
        Me.treeviewPayItems = New System.Windows.Forms.TreeView()
        Me.buttonOk = New System.Windows.Forms.Button()
        Me.buttonCancel = New System.Windows.Forms.Button()
        Me.buttonBrowse = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'textboxSearch
        '
        Me.textboxSearch.Location = New System.Drawing.Point(4, 3)
        Me.textboxSearch.Name = "textboxSearch"
        Me.textboxSearch.Size = New System.Drawing.Size(269, 20)
        Me.textboxSearch.TabIndex = 0
        '
        'treeviewPayItems
        '
        Me.treeviewPayItems.Location = New System.Drawing.Point(4, 29)
        Me.treeviewPayItems.Name = "treeviewPayItems"
        Me.treeviewPayItems.Size = New System.Drawing.Size(269, 266)
        Me.treeviewPayItems.TabIndex = 1
        '
        'buttonOk
        '
        Me.buttonOk.Location = New System.Drawing.Point(20, 301)
        Me.buttonOk.Name = "buttonOk"
        Me.buttonOk.Size = New System.Drawing.Size(75, 23)
        Me.buttonOk.TabIndex = 2
        Me.buttonOk.Text = "Ok"
        Me.buttonOk.UseVisualStyleBackColor = True
        '
        'buttonCancel
        '
        Me.buttonCancel.Location = New System.Drawing.Point(101, 301)
        Me.buttonCancel.Name = "buttonCancel"
        Me.buttonCancel.Size = New System.Drawing.Size(75, 23)
        Me.buttonCancel.TabIndex = 3
        Me.buttonCancel.Text = "Cancel"
        Me.buttonCancel.UseVisualStyleBackColor = True
        '
        'buttonBrowse
        '
        Me.buttonBrowse.Location = New System.Drawing.Point(182, 301)
        Me.buttonBrowse.Name = "buttonBrowse"
        Me.buttonBrowse.Size = New System.Drawing.Size(75, 23)
        Me.buttonBrowse.TabIndex = 4
        Me.buttonBrowse.Text = "Browse"
        Me.buttonBrowse.UseVisualStyleBackColor = True
        '
        'ucPayItems
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.buttonBrowse)
        Me.Controls.Add(Me.buttonCancel)
        Me.Controls.Add(Me.buttonOk)
        Me.Controls.Add(Me.treeviewPayItems)
        Me.Controls.Add(Me.textboxSearch)
        Me.Name = "ucPayItems"
        Me.Size = New System.Drawing.Size(276, 331)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents textboxSearch As System.Windows.Forms.TextBox
    Friend WithEvents treeviewPayItems As System.Windows.Forms.TreeView
    Friend WithEvents buttonOk As System.Windows.Forms.Button
    Friend WithEvents buttonCancel As System.Windows.Forms.Button
    Friend WithEvents buttonBrowse As System.Windows.Forms.Button

End Class
