Imports System.IO

' The start of the form (Load), the report tree and the file distribution header that the other
' frmMain parts call, and the fields they use that no part declares.
Partial Public Class frmMain

    Private cDistribution As Control
    Private ShowNote As Boolean
    Private Note1 As String
    Private fRegExpHelp As frmRegularExpressionHelp

    Private Sub frmMain_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        fmain = Me
        MainStartup()
        ' The project folder found by MainStartup (command line or the last one opened) is opened
        ' at once only when the setting asks for it.
        If My.Settings.OPEN_CURRENT_PROJECT AndAlso CurrentProject IsNot Nothing AndAlso CurrentProject.Trim <> "" Then
            If Directory.Exists(ProjectPath) Then OpenProject(ProjectPath)
        End If
    End Sub

    ''' <summary>
    ''' Builds the report tree: one node per section and report, keyed by the TK name and titled
    ''' from Titles, all unchecked.
    ''' </summary>
    Friend Sub LoadReportTreeView()
        With TreeViewReports
            .BeginUpdate()
            .Nodes.Clear()
            .CheckBoxes = True
            Dim root As TreeNode = AddReportNode(.Nodes, TK.Reports)
            Dim n As TreeNode = AddReportNode(root.Nodes, TK.Directory_Structure)
            AddReportNode(n.Nodes, TK.Missing_Folders)
            AddReportNode(n.Nodes, TK.Non_Standard_Folder_Names)
            AddReportNode(n.Nodes, TK.Invalid_Folder_Names)
            n = AddReportNode(root.Nodes, TK.Project_Files)
            AddReportNode(n.Nodes, TK.Required_ED_Files)
            AddReportNode(n.Nodes, TK.SheetNDX_Files)
            AddReportNode(n.Nodes, TK.Invalid_File_Names)
            AddReportNode(n.Nodes, TK.Duplicate_File_Names)
            AddReportNode(n.Nodes, TK.Duplicate_File_Data)
            AddReportNode(n.Nodes, TK.Miscellaneous)
            n = AddReportNode(root.Nodes, TK.MicroStation_Files)
            AddReportNode(n.Nodes, TK.Non_Standard_File_Names)
            AddReportNode(n.Nodes, TK.Quality_Control_Reports)
            AddReportNode(n.Nodes, TK.Critical_Files)
            AddReportNode(n.Nodes, TK.Design_Attributes)
            AddReportNode(root.Nodes, TK.Sheet_Info)
            n = AddReportNode(root.Nodes, TK.Pedds_Files)
            AddReportNode(n.Nodes, TK.Manifest_Files)
            AddReportNode(n.Nodes, TK.Signature_Files)
            AddReportNode(n.Nodes, TK.Disk_Files)
            AddReportNode(n.Nodes, TK.Index_Files)
            AddReportNode(n.Nodes, TK.Not_Signed_or_Sealed_Files)
            AddReportNode(root.Nodes, TK.File_Search)
            .ExpandAll()
            .EndUpdate()
        End With
    End Sub

    Private Function AddReportNode(ByVal nodes As TreeNodeCollection, ByVal key As TK) As TreeNode
        Dim tn As TreeNode = nodes.Add(key.ToString, Titles(key))
        tn.Tag = False
        Return tn
    End Function

    ''' <summary>
    ''' Unchecks every report and marks none as available until its page has been loaded.
    ''' </summary>
    Friend Sub ResetReportTreeView()
        For Each tn As TreeNode In TreeViewReports.Nodes
            ResetReportNode(tn)
        Next
        ButtonCreateReport.Enabled = False
    End Sub

    Private Sub ResetReportNode(ByVal tn As TreeNode)
        tn.Checked = False
        tn.Tag = False
        For Each child As TreeNode In tn.Nodes
            ResetReportNode(child)
        Next
    End Sub

    ''' <summary>
    ''' Creates the header row of the distribution page (the project root's label, bar, percent
    ''' and count) and the total line, which LoadFileDistribution lays the folder rows under.
    ''' </summary>
    Private Sub SetupDistributionTab()
        Dim vTop As Integer = 40
        Dim rowHeight As Integer = 20
        Dim caption As New Label
        caption.Text = "Folder"
        caption.Location = New Point(8, vTop - rowHeight - 4)
        caption.Size = New Size(200, rowHeight)
        Dim captionPercent As New Label
        captionPercent.Text = "%"
        captionPercent.Location = New Point(516, vTop - rowHeight - 4)
        captionPercent.Size = New Size(50, rowHeight)
        captionPercent.TextAlign = ContentAlignment.MiddleRight
        Dim captionFiles As New Label
        captionFiles.Text = "Files"
        captionFiles.Location = New Point(570, vTop - rowHeight - 4)
        captionFiles.Size = New Size(60, rowHeight)
        captionFiles.TextAlign = ContentAlignment.MiddleRight

        LabelFileFD = New Label
        LabelFileFD.BorderStyle = BorderStyle.Fixed3D
        LabelFileFD.Location = New Point(8, vTop)
        LabelFileFD.Size = New Size(200, rowHeight)
        LabelFileFD.TextAlign = ContentAlignment.MiddleLeft
        LabelFileFD.Name = "LabelFileFD"

        ProgressBarFD = New ProgressBar
        ProgressBarFD.Location = New Point(212, vTop)
        ProgressBarFD.Size = New Size(300, rowHeight)
        ProgressBarFD.Name = "ProgressBarFD"

        LabelFilePercentFD = New Label
        LabelFilePercentFD.BorderStyle = BorderStyle.Fixed3D
        LabelFilePercentFD.Location = New Point(516, vTop)
        LabelFilePercentFD.Size = New Size(50, rowHeight)
        LabelFilePercentFD.TextAlign = ContentAlignment.MiddleRight
        LabelFilePercentFD.Name = "LabelFilePercentFD"

        LabelFilesFD = New Label
        LabelFilesFD.BorderStyle = BorderStyle.Fixed3D
        LabelFilesFD.Location = New Point(570, vTop)
        LabelFilesFD.Size = New Size(60, rowHeight)
        LabelFilesFD.TextAlign = ContentAlignment.MiddleRight
        LabelFilesFD.Name = "LabelFilesFD"

        LabelTotalFiles = New Label
        LabelTotalFiles.Text = "Total Files"
        LabelTotalFiles.Location = New Point(440, vTop + rowHeight + 3)
        LabelTotalFiles.Size = New Size(126, rowHeight)
        LabelTotalFiles.TextAlign = ContentAlignment.MiddleRight
        LabelTotalFiles.Name = "LabelTotalFiles"

        LabelNumFiles = New Label
        LabelNumFiles.BorderStyle = BorderStyle.Fixed3D
        LabelNumFiles.Location = New Point(570, vTop + rowHeight + 3)
        LabelNumFiles.Size = New Size(60, rowHeight)
        LabelNumFiles.TextAlign = ContentAlignment.MiddleRight
        LabelNumFiles.Name = "LabelNumFiles"

        TabPageFileDistribution.Controls.AddRange(New Control() {caption, captionPercent, captionFiles, LabelFileFD, ProgressBarFD,
                                                                 LabelFilePercentFD, LabelFilesFD, LabelTotalFiles, LabelNumFiles})
    End Sub

End Class
