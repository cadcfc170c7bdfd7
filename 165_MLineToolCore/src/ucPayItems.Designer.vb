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
        textboxSearch = New TextBox()
        treeviewPayItems = New TreeView()
        buttonOk = New Button()
        buttonCancel = New Button()
        buttonBrowse = New Button()
        SuspendLayout()
        ' 
        ' textboxSearch
        ' 
        textboxSearch.Location = New Point(4, 3)
        textboxSearch.Name = "textboxSearch"
        textboxSearch.Size = New Size(269, 20)
        textboxSearch.TabIndex = 0
        ' 
        ' treeviewPayItems
        ' 
        treeviewPayItems.Location = New Point(4, 29)
        treeviewPayItems.Name = "treeviewPayItems"
        treeviewPayItems.Size = New Size(269, 266)
        treeviewPayItems.TabIndex = 1
        ' 
        ' buttonOk
        ' 
        buttonOk.Location = New Point(20, 301)
        buttonOk.Name = "buttonOk"
        buttonOk.Size = New Size(75, 23)
        buttonOk.TabIndex = 2
        buttonOk.Text = "Ok"
        buttonOk.UseVisualStyleBackColor = True
        ' 
        ' buttonCancel
        ' 
        buttonCancel.Location = New Point(101, 301)
        buttonCancel.Name = "buttonCancel"
        buttonCancel.Size = New Size(75, 23)
        buttonCancel.TabIndex = 3
        buttonCancel.Text = "Cancel"
        buttonCancel.UseVisualStyleBackColor = True
        ' 
        ' buttonBrowse
        ' 
        buttonBrowse.Location = New Point(182, 301)
        buttonBrowse.Name = "buttonBrowse"
        buttonBrowse.Size = New Size(75, 23)
        buttonBrowse.TabIndex = 4
        buttonBrowse.Text = "Browse"
        buttonBrowse.UseVisualStyleBackColor = True
        ' 
        ' ucPayItems
        ' 
        AutoScaleDimensions = New SizeF(6F, 13F)
        AutoScaleMode = AutoScaleMode.Font
        Controls.Add(buttonBrowse)
        Controls.Add(buttonCancel)
        Controls.Add(buttonOk)
        Controls.Add(treeviewPayItems)
        Controls.Add(textboxSearch)
        Name = "ucPayItems"
        Size = New Size(276, 331)
        ResumeLayout(False)
        PerformLayout()
    End Sub

    Friend WithEvents textboxSearch As TextBox
    Friend WithEvents treeviewPayItems As TreeView
    Friend WithEvents buttonOk As Button
    Friend WithEvents buttonCancel As Button
    Friend WithEvents buttonBrowse As Button
End Class
