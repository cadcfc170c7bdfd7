<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmFolderPicker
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmFolderPicker))
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.OK_Button = New System.Windows.Forms.Button()
        Me.Cancel_Button = New System.Windows.Forms.Button()
        Me.chkBtnDefaultFolder = New System.Windows.Forms.CheckBox()
        Me.btnReportBrowse = New System.Windows.Forms.Button()
        Me.txtReportName = New System.Windows.Forms.TextBox()
        Me.lblReportName = New System.Windows.Forms.Label()
        Me.cbDetailedReport = New System.Windows.Forms.CheckBox()
        Me.btnUpdateList = New System.Windows.Forms.Button()
        Me.btnBrowse = New System.Windows.Forms.Button()
        Me.btnRemoveAllFiles = New System.Windows.Forms.Button()
        Me.BtnRemoveFiles = New System.Windows.Forms.Button()
        Me.btnAddFiles = New System.Windows.Forms.Button()
        Me.btnAddAllFiles = New System.Windows.Forms.Button()
        Me.lbFilesToProcess = New System.Windows.Forms.ListBox()
        Me.lbPossibleFiles = New System.Windows.Forms.ListBox()
        Me.lblFilesToProcess = New System.Windows.Forms.Label()
        Me.lblPossibleFiles = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.cbSubFolders = New System.Windows.Forms.CheckBox()
        Me.txtFolder = New System.Windows.Forms.TextBox()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TableLayoutPanel1.ColumnCount = 2
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.OK_Button, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.Cancel_Button, 1, 0)
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(545, 622)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 1
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(146, 27)
        Me.TableLayoutPanel1.TabIndex = 0
        '
        'OK_Button
        '
        Me.OK_Button.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.OK_Button.Location = New System.Drawing.Point(3, 3)
        Me.OK_Button.Name = "OK_Button"
        Me.OK_Button.Size = New System.Drawing.Size(67, 21)
        Me.OK_Button.TabIndex = 0
        Me.OK_Button.Text = "OK"
        '
        'Cancel_Button
        '
        Me.Cancel_Button.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Cancel_Button.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel_Button.Location = New System.Drawing.Point(76, 3)
        Me.Cancel_Button.Name = "Cancel_Button"
        Me.Cancel_Button.Size = New System.Drawing.Size(67, 21)
        Me.Cancel_Button.TabIndex = 1
        Me.Cancel_Button.Text = "Cancel"
        '
        'chkBtnDefaultFolder
        '
        Me.chkBtnDefaultFolder.AutoSize = True
        Me.chkBtnDefaultFolder.Checked = True
        Me.chkBtnDefaultFolder.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkBtnDefaultFolder.Location = New System.Drawing.Point(27, 481)
        Me.chkBtnDefaultFolder.Name = "chkBtnDefaultFolder"
        Me.chkBtnDefaultFolder.Size = New System.Drawing.Size(202, 17)
        Me.chkBtnDefaultFolder.TabIndex = 4
        Me.chkBtnDefaultFolder.Text = "Save QC Report to Eng_Data folder?"
        Me.chkBtnDefaultFolder.UseVisualStyleBackColor = True
        '
        'btnReportBrowse
        '
        Me.btnReportBrowse.Location = New System.Drawing.Point(576, 511)
        Me.btnReportBrowse.Name = "btnReportBrowse"
        Me.btnReportBrowse.Size = New System.Drawing.Size(75, 23)
        Me.btnReportBrowse.TabIndex = 7
        Me.btnReportBrowse.Text = "Browse"
        Me.btnReportBrowse.UseVisualStyleBackColor = True
        Me.btnReportBrowse.Visible = False
        '
        'txtReportName
        '
        Me.txtReportName.Location = New System.Drawing.Point(149, 511)
        Me.txtReportName.Name = "txtReportName"
        Me.txtReportName.Size = New System.Drawing.Size(415, 20)
        Me.txtReportName.TabIndex = 6
        Me.txtReportName.Visible = False
        '
        'lblReportName
        '
        Me.lblReportName.AutoSize = True
        Me.lblReportName.Location = New System.Drawing.Point(20, 517)
        Me.lblReportName.Name = "lblReportName"
        Me.lblReportName.Size = New System.Drawing.Size(84, 13)
        Me.lblReportName.TabIndex = 5
        Me.lblReportName.Text = "Report Filename"
        Me.lblReportName.Visible = False
        '
        'cbDetailedReport
        '
        Me.cbDetailedReport.AutoSize = True
        Me.cbDetailedReport.Location = New System.Drawing.Point(354, 481)
        Me.cbDetailedReport.Name = "cbDetailedReport"
        Me.cbDetailedReport.Size = New System.Drawing.Size(134, 17)
        Me.cbDetailedReport.TabIndex = 8
        Me.cbDetailedReport.Text = "Create Detailed Report"
        Me.cbDetailedReport.UseVisualStyleBackColor = True
        '
        'btnUpdateList
        '
        Me.btnUpdateList.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnUpdateList.AutoSize = True
        Me.btnUpdateList.Location = New System.Drawing.Point(593, 21)
        Me.btnUpdateList.Name = "btnUpdateList"
        Me.btnUpdateList.Size = New System.Drawing.Size(76, 23)
        Me.btnUpdateList.TabIndex = 34
        Me.btnUpdateList.Text = "Update List"
        Me.btnUpdateList.UseVisualStyleBackColor = True
        '
        'btnBrowse
        '
        Me.btnBrowse.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnBrowse.Location = New System.Drawing.Point(539, 21)
        Me.btnBrowse.Name = "btnBrowse"
        Me.btnBrowse.Size = New System.Drawing.Size(30, 23)
        Me.btnBrowse.TabIndex = 23
        Me.btnBrowse.Text = "..."
        Me.btnBrowse.UseVisualStyleBackColor = True
        '
        'btnRemoveAllFiles
        '
        Me.btnRemoveAllFiles.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnRemoveAllFiles.Location = New System.Drawing.Point(560, 325)
        Me.btnRemoveAllFiles.Name = "btnRemoveAllFiles"
        Me.btnRemoveAllFiles.Size = New System.Drawing.Size(96, 23)
        Me.btnRemoveAllFiles.TabIndex = 29
        Me.btnRemoveAllFiles.Text = "Remove All"
        Me.btnRemoveAllFiles.UseVisualStyleBackColor = True
        '
        'BtnRemoveFiles
        '
        Me.BtnRemoveFiles.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.BtnRemoveFiles.Location = New System.Drawing.Point(560, 294)
        Me.BtnRemoveFiles.Name = "BtnRemoveFiles"
        Me.BtnRemoveFiles.Size = New System.Drawing.Size(96, 23)
        Me.BtnRemoveFiles.TabIndex = 28
        Me.BtnRemoveFiles.Text = "Remove"
        Me.BtnRemoveFiles.UseVisualStyleBackColor = True
        '
        'btnAddFiles
        '
        Me.btnAddFiles.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnAddFiles.Location = New System.Drawing.Point(560, 96)
        Me.btnAddFiles.Name = "btnAddFiles"
        Me.btnAddFiles.Size = New System.Drawing.Size(96, 23)
        Me.btnAddFiles.TabIndex = 26
        Me.btnAddFiles.Text = "Add"
        Me.btnAddFiles.UseVisualStyleBackColor = True
        '
        'btnAddAllFiles
        '
        Me.btnAddAllFiles.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnAddAllFiles.Location = New System.Drawing.Point(560, 127)
        Me.btnAddAllFiles.Name = "btnAddAllFiles"
        Me.btnAddAllFiles.Size = New System.Drawing.Size(96, 23)
        Me.btnAddAllFiles.TabIndex = 27
        Me.btnAddAllFiles.Text = "Add All"
        Me.btnAddAllFiles.UseVisualStyleBackColor = True
        '
        'lbFilesToProcess
        '
        Me.lbFilesToProcess.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lbFilesToProcess.FormattingEnabled = True
        Me.lbFilesToProcess.HorizontalScrollbar = True
        Me.lbFilesToProcess.Location = New System.Drawing.Point(27, 294)
        Me.lbFilesToProcess.Name = "lbFilesToProcess"
        Me.lbFilesToProcess.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended
        Me.lbFilesToProcess.Size = New System.Drawing.Size(505, 160)
        Me.lbFilesToProcess.Sorted = True
        Me.lbFilesToProcess.TabIndex = 33
        '
        'lbPossibleFiles
        '
        Me.lbPossibleFiles.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lbPossibleFiles.FormattingEnabled = True
        Me.lbPossibleFiles.HorizontalScrollbar = True
        Me.lbPossibleFiles.Location = New System.Drawing.Point(26, 96)
        Me.lbPossibleFiles.Name = "lbPossibleFiles"
        Me.lbPossibleFiles.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended
        Me.lbPossibleFiles.Size = New System.Drawing.Size(506, 160)
        Me.lbPossibleFiles.Sorted = True
        Me.lbPossibleFiles.TabIndex = 32
        '
        'lblFilesToProcess
        '
        Me.lblFilesToProcess.AutoSize = True
        Me.lblFilesToProcess.Location = New System.Drawing.Point(23, 275)
        Me.lblFilesToProcess.Name = "lblFilesToProcess"
        Me.lblFilesToProcess.Size = New System.Drawing.Size(88, 13)
        Me.lblFilesToProcess.TabIndex = 31
        Me.lblFilesToProcess.Text = "Files To Process:"
        '
        'lblPossibleFiles
        '
        Me.lblPossibleFiles.AutoSize = True
        Me.lblPossibleFiles.Location = New System.Drawing.Point(23, 78)
        Me.lblPossibleFiles.Name = "lblPossibleFiles"
        Me.lblPossibleFiles.Size = New System.Drawing.Size(121, 13)
        Me.lblPossibleFiles.TabIndex = 30
        Me.lblPossibleFiles.Text = "Select Files To Process:"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(20, 28)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(69, 13)
        Me.Label1.TabIndex = 25
        Me.Label1.Text = "Select Folder"
        '
        'cbSubFolders
        '
        Me.cbSubFolders.AutoSize = True
        Me.cbSubFolders.Checked = True
        Me.cbSubFolders.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cbSubFolders.Location = New System.Drawing.Point(23, 54)
        Me.cbSubFolders.Name = "cbSubFolders"
        Me.cbSubFolders.Size = New System.Drawing.Size(123, 17)
        Me.cbSubFolders.TabIndex = 24
        Me.cbSubFolders.Text = "Include Sub-folders?"
        Me.cbSubFolders.UseVisualStyleBackColor = True
        '
        'txtFolder
        '
        Me.txtFolder.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtFolder.Location = New System.Drawing.Point(125, 22)
        Me.txtFolder.Name = "txtFolder"
        Me.txtFolder.Size = New System.Drawing.Size(407, 20)
        Me.txtFolder.TabIndex = 22
        '
        'frmFolderPicker
        '
        Me.AcceptButton = Me.OK_Button
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.AutoSize = True
        Me.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.CancelButton = Me.Cancel_Button
        Me.ClientSize = New System.Drawing.Size(697, 661)
        Me.Controls.Add(Me.btnUpdateList)
        Me.Controls.Add(Me.btnBrowse)
        Me.Controls.Add(Me.btnRemoveAllFiles)
        Me.Controls.Add(Me.BtnRemoveFiles)
        Me.Controls.Add(Me.btnAddFiles)
        Me.Controls.Add(Me.btnAddAllFiles)
        Me.Controls.Add(Me.lbFilesToProcess)
        Me.Controls.Add(Me.lbPossibleFiles)
        Me.Controls.Add(Me.lblFilesToProcess)
        Me.Controls.Add(Me.lblPossibleFiles)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.cbSubFolders)
        Me.Controls.Add(Me.txtFolder)
        Me.Controls.Add(Me.chkBtnDefaultFolder)
        Me.Controls.Add(Me.lblReportName)
        Me.Controls.Add(Me.cbDetailedReport)
        Me.Controls.Add(Me.btnReportBrowse)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.Controls.Add(Me.txtReportName)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MaximumSize = New System.Drawing.Size(1280, 5000)
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(665, 657)
        Me.Name = "frmFolderPicker"
        Me.ShowInTaskbar = False
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Show
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "QC Batch version "
        Me.TopMost = True
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents OK_Button As System.Windows.Forms.Button
    Friend WithEvents Cancel_Button As System.Windows.Forms.Button
    Friend WithEvents chkBtnDefaultFolder As System.Windows.Forms.CheckBox
    Friend WithEvents btnReportBrowse As System.Windows.Forms.Button
    Friend WithEvents txtReportName As System.Windows.Forms.TextBox
    Friend WithEvents lblReportName As System.Windows.Forms.Label
    Friend WithEvents cbDetailedReport As System.Windows.Forms.CheckBox
    Friend WithEvents btnUpdateList As System.Windows.Forms.Button
    Friend WithEvents btnBrowse As System.Windows.Forms.Button
    Friend WithEvents btnRemoveAllFiles As System.Windows.Forms.Button
    Friend WithEvents BtnRemoveFiles As System.Windows.Forms.Button
    Friend WithEvents btnAddFiles As System.Windows.Forms.Button
    Friend WithEvents btnAddAllFiles As System.Windows.Forms.Button
    Friend WithEvents lbFilesToProcess As System.Windows.Forms.ListBox
    Friend WithEvents lbPossibleFiles As System.Windows.Forms.ListBox
    Friend WithEvents lblFilesToProcess As System.Windows.Forms.Label
    Friend WithEvents lblPossibleFiles As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents cbSubFolders As System.Windows.Forms.CheckBox
    Friend WithEvents txtFolder As System.Windows.Forms.TextBox

End Class
