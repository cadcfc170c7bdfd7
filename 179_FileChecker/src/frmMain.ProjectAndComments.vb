' Partial form code that loads a project folder, keeps user comments on report rows, and builds
' the file distribution tab. OpenProject first saves any pending comments and picks the delivery
' mode. It then fills the shared Comments list from FileChecker.cmt and calls LoadProject, which
' populates the trees and reports. Comments are keyed by list name plus row text. UpdateSortedList
' writes a row's Tag into Comments, and LoadComments(ListView) copies matching entries back onto
' rows, so both must build identical keys. LoadFileDistribution turns the file counts kept in the
' Tags of the project tree's top-level nodes into one row of bar and labels per folder.
Imports System.IO

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Per-tab flags; OpenProject sets only the directory structure one and clears the rest each
    ''' time a project is opened.
    ''' </summary>
    Private TabDirectoryStructure As Boolean
    Private TabProjectFiles As Boolean
    Private TabMicroStationFiles As Boolean
    Private TabPeddsFiles As Boolean
    Private TabQCReport As Boolean
    Private TabFileSearch As Boolean
    Private TabSheetInfo As Boolean
    Private TabFileDistribution As Boolean

    Friend LabelNumFiles As Label
    Friend WithEvents TabPageFileDistribution As TabPage
    Friend WithEvents MenuItemShowSignedSealed As MenuItem
    Friend LabelFileFD As Label
    ''' <summary>
    ''' The four arrays below are parallel: entry j holds row j's controls for the j-th top-level
    ''' folder, starting at 1, so index 0 stays empty.
    ''' </summary>
    Friend LabelFileFDx As Label()
    Friend ProgressBarFD As ProgressBar
    Friend ProgressBarFDx As ProgressBar()
    Friend LabelFilePercentFD As Label
    Friend LabelFilePercentFDx As Label()
    Friend LabelFilesFD As Label
    Friend LabelFilesFDx As Label()
    Friend LabelTotalFiles As Label

    ''' <summary>
    ''' Maps a row key to its comment text; SortedList keeps keys ordered, so saving writes entries
    ''' in the same order for the same contents.
    ''' </summary>
    Public Comments As SortedList

    Private Function LoadFileDistribution() As Boolean
        Try

            TabPageFileDistribution.SuspendLayout()
            TabPageFileDistribution.Controls.Clear()

            ' The sizes and positions below come from LabelFileFD, ProgressBarFD,
            ' LabelFilePercentFD and LabelFilesFD, so they must be in place once this call
            ' returns, after the page was cleared.
            SetupDistributionTab()

            Dim TotalFiles As Integer = 0
            Dim PercentFiles As Integer = 0
            Dim LabelFileSize As Size = New Size(LabelFileFD.Width, LabelFileFD.Height)
            Dim ProgressBarSize As Size = New Size(ProgressBarFD.Width, ProgressBarFD.Height)
            Dim LabelFilePercentSize As Size = New Size(LabelFilePercentFD.Width, LabelFilePercentFD.Height)
            Dim LabelFilesSize As Size = New Size(LabelFilesFD.Width, LabelFilesFD.Height)
            Dim vSpacing As Integer
            Dim hPosition As Integer
            Dim vPosition As Integer

            ProgressBarFD.Minimum = 0
            ' The root row's bar is scaled to the whole project; if TotalProjectFiles is zero the
            ' percentage division below yields infinity or NaN, CInt throws and the method returns
            ' False.
            ProgressBarFD.Maximum = TotalProjectFiles

            ' The root node's Tag holds its file count as text; a non-numeric Tag throws here and
            ' ends the method with False.
            TotalFiles = CInt(fmain.TreeViewProject.Nodes.Item(0).Tag.ToString)
            ' "/" divides as Double before CInt rounds: 3 of 400 files gives 0.75, which rounds to
            ' 1, while 1 of 400 gives 0.25, which rounds to 0 and is shown as "<1".
            PercentFiles = CInt((TotalFiles * 100) / TotalProjectFiles)
            LabelFileFD.Text = "." & ChrW(92)
            ProgressBarFD.Value = TotalFiles
            If PercentFiles = 0 Then
                LabelFilePercentFD.Text = "<1"
            Else
                LabelFilePercentFD.Text = PercentFiles.ToString
            End If
            LabelFilesFD.Text = TotalFiles.ToString
            Dim j As Integer = 1

            ' LastNode.Index + 1 is the number of child folders; ReDim uses it as the upper bound,
            ' leaving room for rows 1 to DirectoryCount. With no child folders LastNode is Nothing
            ' and the method returns False.
            Dim DirectoryCount As Integer = fmain.TreeViewProject.Nodes(0).LastNode.Index + 1
            ReDim LabelFileFDx(DirectoryCount)
            ReDim ProgressBarFDx(DirectoryCount)
            ReDim LabelFilePercentFDx(DirectoryCount)
            ReDim LabelFilesFDx(DirectoryCount)

            Dim MaxFiles As Integer = 0
            Dim TmpFiles As Integer = 0

            ' Finds the largest child count so every child bar shares one scale; a missing or
            ' non-numeric Tag falls back to the project total and stops the scan.
            For Each Node As TreeNode In fmain.TreeViewProject.Nodes(0).Nodes
                Try
                    TmpFiles = CInt(Node.Tag.ToString)
                    If TmpFiles > MaxFiles Then
                        MaxFiles = TmpFiles
                    End If
                Catch
                    MaxFiles = TotalProjectFiles
                    Exit For
                End Try
            Next Node


            ' Row j sits j row-heights below the template row: with a template top of 40 and
            ' height 20, row 1 is at 60 and row 2 at 80.
            vPosition = LabelFileFD.Top
            vSpacing = LabelFileSize.Height
            hPosition = 0

            ' Lets pending UI messages run before the row controls are created.
            Application.DoEvents()
            For Each node As TreeNode In fmain.TreeViewProject.Nodes(0).Nodes
                LabelFileFDx(j) = New Label
                ProgressBarFDx(j) = New ProgressBar
                LabelFilePercentFDx(j) = New Label
                LabelFilesFDx(j) = New Label

                ' Layout is held on each new control until all rows exist, then resumed in the
                ' loop after this one.
                LabelFileFDx(j).SuspendLayout()
                ProgressBarFDx(j).SuspendLayout()
                LabelFilePercentFDx(j).SuspendLayout()
                LabelFilesFDx(j).SuspendLayout()
                TabPageFileDistribution.Controls.Add(LabelFileFDx(j))
                TabPageFileDistribution.Controls.Add(ProgressBarFDx(j))
                TabPageFileDistribution.Controls.Add(LabelFilePercentFDx(j))
                TabPageFileDistribution.Controls.Add(LabelFilesFDx(j))

                hPosition = LabelFileFD.Left

                'LabelFile
                LabelFileFDx(j).BorderStyle = BorderStyle.Fixed3D
                LabelFileFDx(j).Location = New Point(hPosition, vPosition + (j * vSpacing))
                LabelFileFDx(j).Name = "LabelFileFD" & j.ToString
                LabelFileFDx(j).Size = LabelFileSize
                LabelFileFDx(j).TabStop = False
                LabelFileFDx(j).Text = "." & ChrW(92) & node.Text
                LabelFileFDx(j).TextAlign = ContentAlignment.MiddleLeft

                hPosition = ProgressBarFD.Left

                'ProgressBar
                ProgressBarFDx(j).Location = New Point(hPosition, vPosition + (j * vSpacing))
                ProgressBarFDx(j).Name = "ProgressBarFD" & j.ToString
                ProgressBarFDx(j).Size = ProgressBarSize
                ProgressBarFDx(j).TabStop = False
                ProgressBarFDx(j).Minimum = 0
                ProgressBarFDx(j).Maximum = MaxFiles
                TotalFiles = CInt(node.Tag.ToString)
                ' Value must lie within 0 to MaxFiles; since MaxFiles is the largest child count,
                ' each child's count fits unless the scan above fell back.
                ProgressBarFDx(j).Value = TotalFiles


                hPosition = LabelFilePercentFD.Left

                'PercentLabel
                LabelFilePercentFDx(j).BorderStyle = BorderStyle.Fixed3D
                LabelFilePercentFDx(j).Font = New Font("Microsoft Sans Serif", 8.25!, FontStyle.Regular, GraphicsUnit.Point, CType(0, Byte))
                LabelFilePercentFDx(j).Location = New Point(hPosition, vPosition + (j * vSpacing))
                LabelFilePercentFDx(j).Name = "LabelFilePercentFDx" & j.ToString
                LabelFilePercentFDx(j).Size = LabelFilePercentSize
                LabelFilePercentFDx(j).TabStop = False
                PercentFiles = CInt((TotalFiles * 100) / TotalProjectFiles)
                If PercentFiles = 0 Then
                    LabelFilePercentFDx(j).Text = "<1"
                Else
                    LabelFilePercentFDx(j).Text = PercentFiles.ToString
                End If
                LabelFilePercentFDx(j).TextAlign = ContentAlignment.MiddleRight

                hPosition = LabelFilesFD.Left

                'FilesLabel
                LabelFilesFDx(j).BorderStyle = BorderStyle.Fixed3D
                LabelFilesFDx(j).Font = New Font("Microsoft Sans Serif", 8.25!, FontStyle.Regular, GraphicsUnit.Point, CType(0, Byte))
                LabelFilesFDx(j).Location = New Point(hPosition, vPosition + (j * vSpacing))
                LabelFilesFDx(j).Name = "LabelFilesFDx" & j.ToString
                LabelFilesFDx(j).Size = LabelFilesSize
                LabelFilesFDx(j).TabStop = False
                LabelFilesFDx(j).Text = TotalFiles.ToString
                LabelFilesFDx(j).TextAlign = ContentAlignment.MiddleRight

                j += 1
            Next
            ' After the earlier loop j equals DirectoryCount + 1, and this loop also ends with j
            ' at LabelFileFDx.Length, the same value.
            For j = 1 To LabelFileFDx.Length - 1
                LabelFileFDx(j).ResumeLayout(False)
                ProgressBarFDx(j).ResumeLayout(False)
                LabelFilesFDx(j).ResumeLayout(False)
            Next
            TabPageFileDistribution.ResumeLayout(False)

            ' Places the totals one row below the last folder row: with 5 folders j is 6, so the
            ' label sits six row-heights below the template top, plus 3 pixels.
            LabelTotalFiles.Top = vPosition + (j * vSpacing) + 3
            LabelNumFiles.Top = vPosition + (j * vSpacing) + 3
            LabelNumFiles.Text = ModMain.TotalProjectFiles.ToString

            Return True

        Catch ex As Exception
            ' Any failure while building the tab is reported only through the False result.
            Return False

        End Try

    End Function

    ''' <summary>
    ''' Each menu dialog is shown modally over this form and disposed once it closes.
    ''' </summary>
    Private Sub frmAbout_Click(sender As Object, e As EventArgs) Handles MenuItemAbout.Click
        Dim fAbout As New frmAbout
        fAbout.ShowDialog(Me)
        fAbout.Dispose()
    End Sub

    Private Sub MenuItemUserFeedback_Click(sender As Object, e As EventArgs) Handles MenuItemUserFeedback.Click
        Dim feedback As New frmFeedBack
        feedback.ShowDialog(Me)
        feedback.Dispose()
    End Sub

    Private Sub MenuItemExit_Click(sender As Object, e As EventArgs) Handles MenuItemExit.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Order matters: the directory control is loaded first, then the project folders, then the
    ''' missing and extraneous reports, and last the file lists and project index.
    ''' </summary>
    Private Sub LoadProject()
        LoadDirectoryControl()

        StatusBar1.Text = "Processing - One moment please"
        Me.Cursor = Cursors.WaitCursor

        Try
            fAbort = New frmAbort
            ' Centres the progress window on fmain: with Left 100, Width 800 and a dialog width of
            ' 300 it opens at x = 100 + 400 - 150 = 350. Failure to show it is ignored.
            fAbort.Show(fmain.Left + CInt(fmain.Width / 2) - CInt(fAbort.Width / 2),
                        fmain.Top + CInt(fmain.Height / 2) - CInt(fAbort.Height / 2),
                        AppName, "Processing project folders...")
        Catch
        End Try

        If DigitalDelivery Then
            Text = AppName & " " & ProjectPath & " - DIGITAL DELIVERY"
        Else
            Text = AppName & " " & ProjectPath & " - CLASSIC (EDI) DELIVERY"
        End If
        System.Windows.Forms.Application.DoEvents()

        Try

            ' The index result is stored whatever LoadDirectoryProject returns; the later steps
            ' run only if that load succeeds.
            EDIndexLoaded = LoadEDIndex()
            If LoadDirectoryProject() Then
                ' Missing files are looked for only in classic delivery; extraneous files are
                ' checked in both modes.
                If Not DigitalDelivery Then
                    System.Windows.Forms.Application.DoEvents()
                    ModMissing.LocateMissing()
                End If

                System.Windows.Forms.Application.DoEvents()
                ModExtraneous.LocateExtraneous()

                slAllProjectFiles.Clear()
                slAllProjectFileTypes.Clear()
                ModUtilities.InitProjectFiles()

                ' A fresh empty index is always assigned, and only classic delivery replaces it
                ' with the loaded one.
                fcProject = New PELTELINProjectIndex

                If Not DigitalDelivery Then
                    fcProject = LoadProjectIndex()
                End If
            End If

        Catch ex As Exception
            ' Errors are shown to the user, but the cleanup below still runs so the cursor and
            ' status bar are restored.
            MsgBox(ex.Message, MsgBoxStyle.Exclamation)
        End Try

        Try
            TreeViewFolderTemplate.Nodes.Item(0).EnsureVisible()
            TreeViewProject.Nodes.Item(0).EnsureVisible()
        Catch ex As Exception
        End Try

        ' fAbort may not exist if showing it failed above, so closing it is guarded.
        Try
            fAbort.Close()
            fAbort.Dispose()
        Catch ex As Exception
        End Try

        ' Runs for each of the three report lists after loading, whether or not the load
        ' succeeded.
        ModUtilities.NothingToReport(ListViewMissing)
        ModUtilities.NothingToReport(ListViewExtraneous)
        ModUtilities.NothingToReport(ListViewInvalidFolderNames)

        Me.Cursor = Cursors.Default

        StatusBar1.Text = "Ready"
    End Sub

    ''' <summary>
    ''' Returns True only when Index.xml exists and ProjectAttributeInfo.Read reports success; any
    ''' exception gives False.
    ''' </summary>
    Private Function LoadEDIndex() As Boolean
        Try

            ' ProjectPath is joined by plain concatenation, with no separator added here.
            Dim XMLfile As New FileInfo(ProjectPath & "Index.xml")
            If XMLfile.Exists Then
                ' SheetInfoFile is set before the read is attempted, so it changes even when the
                ' read then fails.
                SheetInfoFile = LocalAppData & "EDISheetInfo.xml"

                Try
                    PAI = New ProjectAttributeInfo
                    Return ProjectAttributeInfo.Read(PAI)
                Catch ex As Exception
                    Return False
                End Try
            Else
                Return False
            End If

        Catch ex As Exception
            Return False
        End Try

    End Function

    ''' <summary>
    ''' CommentsImported skips both saving the current comments and reading FileChecker.cmt, so
    ''' comments already placed in Comments are kept for the new project.
    ''' </summary>
    Private Sub OpenProject(Path As String, Optional CommentsImported As Boolean = False)
        ' Pending comments are saved only when a project is already shown in the tree.
        If Not CommentsImported And TreeViewProject.Nodes.Count > 0 Then SaveComments()

        ProjectPath = AppendSlash(Path)
        ' Without the classic setting the mode is forced to digital delivery and the signed/sealed
        ' menu is hidden; otherwise the project type dialog lets the user choose.
        If Not My.Settings.ENABLE_CLASSIC_ELECTRONIC_DELIVERY Then
            DigitalDelivery = True
            MenuItemShowSignedSealed.Visible = False
            MenuItemDigitalDelivery.Checked = True
        Else
            frmProjectType.ShowDialog(Me)
        End If

        SetProjectType()
        ResetReportTreeView()

        Dim CommentFile As New FileInfo(System.IO.Path.Combine(ProjectPath, "FileChecker.cmt"))

        If Not CommentsImported Then
            LoadComments(CommentFile)
        End If
        LoadProject()

        ' Only the directory structure flag stays set, matching the tab selected here.
        TabDirectoryStructure = True
        TabControlMain.SelectedTab = TabPageDirectoryStructure
        TabControlMicroStation.SelectedTab = TabPageInvalidFilenames
        TabProjectFiles = False
        TabMicroStationFiles = False
        TabPeddsFiles = False
        TabQCReport = False
        TabFileSearch = False
        TabFileDistribution = False
        TabSheetInfo = False
    End Sub

    ''' <summary>
    ''' Serializes the comments to a temp file and compares its SHA with FileChecker.cmt in the
    ''' project folder. Returns False when there is nothing to write or the hashes match, and True
    ''' when the file is missing, differs or an error occurs.
    ''' </summary>
    Private Function CommentsNeedSaving() As Boolean
        CommentsNeedSaving = True
        Dim FileTmp As New FileInfo(System.IO.Path.GetTempFileName())
        Dim sw As New StreamWriter(FileTmp.FullName)

        Try
            SaveComments(sw)
            sw.Close()

            Dim FileTmp2 As New FileInfo(FileTmp.FullName)

            If FileTmp2.Length > 0 Then
                Dim FileCmt As New FileInfo(System.IO.Path.Combine(ProjectPath, "FileChecker.cmt"))

                If FileCmt.Exists Then
                    If ModUtilities.GetSHA(FileCmt) = ModUtilities.GetSHA(FileTmp) Then
                        CommentsNeedSaving = False
                    End If
                End If
            Else
                'no comments to save
                CommentsNeedSaving = False

            End If

        Catch ex As Exception
            CommentsNeedSaving = True

        Finally
            ' The temp file is deleted whether or not the comparison succeeded.
            FileTmp.Delete()

        End Try
    End Function

    ''' <summary>
    ''' With SaveAs the unchanged check is skipped, so the dialog always appears.
    ''' </summary>
    Private Sub SaveComments(Optional ByVal SaveAs As Boolean = False)
        If Not SaveAs Then
            If Not CommentsNeedSaving() Then
                StatusBar1.Text = ("No comments need saving.")
                Exit Sub
            End If
        End If

        With SaveFileDialogComments
            ' Reset clears settings left from an earlier use of the shared dialog before it is
            ' configured again.
            .Reset()
            .DefaultExt = "cmt"
            .FileName = "FileChecker.cmt"
            .Filter = "Comments files|*.cmt|All files|*.*"
            .InitialDirectory = ProjectPath
            .Title = "Save As Project Comment Data"

            If .ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
                Dim FileCmt As New FileInfo(.FileName)

                Try
                    Dim sw As New StreamWriter(FileCmt.FullName)
                    SaveComments(sw)
                    sw.Close()
                    StatusBar1.Text = ("Comments saved to " & FileCmt.FullName)

                Catch ex As Exception
                    StatusBar1.Text = ("Error saving comments. Reason: " & ex.Message)

                End Try
            End If
        End With
    End Sub

    ''' <summary>
    ''' Writes one "key = value" line per entry in key order. An error stops writing silently,
    ''' leaving the lines already written.
    ''' </summary>
    Private Sub SaveComments(ByVal sw As StreamWriter)
        Dim strLine As String = ""

        Try

            For Each DE As DictionaryEntry In Comments
                With DE
                    strLine = .Key.ToString() & " = " & .Value.ToString()
                    sw.WriteLine(strLine)

                End With
            Next

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Builds the row's key and stores its Tag under it. Keys must match those built in
    ''' LoadComments(ListView). Example: row "Plans" in ListViewMissing gives
    ''' "ListViewMissing+Plans".
    ''' </summary>
    Private Sub UpdateSortedList(ByVal lv As ListView, ByVal lvi As ListViewItem)
        Dim strKey As String = ""
        Dim file As String

        Try
            ' QC report keys are prefixed with the relative path of the selected file, so the same
            ' row text can hold separate comments per file.
            If lv Is ListViewQCReport Then
                file = MakeRelative(ComboBoxQCFileList.SelectedItem.ToString, "")
                strKey = file & "+" & lv.Name & "+" & lvi.SubItems.Item(0).Text & "+" & lvi.SubItems.Item(1).Text & "+" & lvi.SubItems.Item(2).Text

            ElseIf lv Is ListViewSheetInfo Then
                strKey = lv.Name & "+" & lvi.SubItems.Item(0).Text & "+" & lvi.SubItems.Item(1).Text

            ElseIf lvi.SubItems.Count > 2 Then
                strKey = lv.Name & "+" & lvi.SubItems.Item(0).Text & "+" & lvi.SubItems.Item(1).Text & "+" & lvi.SubItems.Item(2).Text

            ElseIf lvi.SubItems.Count > 0 Then
                strKey = lv.Name & "+" & lvi.SubItems.Item(0).Text

            End If

            If lvi.Tag IsNot Nothing Then
                ' Spaces become underscores, as LoadComments(ListView) does before its lookup. A
                ' row whose Tag is Nothing leaves any stored comment untouched.
                strKey = strKey.Replace(" ", "_")

                If Comments.Contains(strKey) Then
                    Comments.Item(strKey) = lvi.Tag

                Else
                    Comments.Add(strKey, lvi.Tag)

                End If
            End If

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Replaces all comments with the file's contents. Quotes are removed and each line is split at
    ''' the first "=", keeping both parts trimmed. A duplicate key makes Add throw, which ends
    ''' reading at that line and keeps the entries read so far.
    ''' </summary>
    Private Sub LoadComments(ByVal fi As FileInfo)
        Dim strLine As String = ""
        Dim aryLine As String()

        ' Clearing comes before the existence check, so a missing file leaves Comments empty.
        Comments.Clear()

        If fi.Exists Then
            Try
                Dim sr As New StreamReader(fi.FullName)

                Try
                    ' The loop body runs once even for an empty file; ReadLine then returns
                    ' Nothing, which VB treats as equal to "", so the line is skipped.
                    Do
                        strLine = sr.ReadLine
                        If strLine <> "" Then
                            aryLine = strLine.Replace(ChrW(34), "").Split(New Char() {ChrW(61)}, 2)
                            If aryLine.Length > 1 Then
                                Comments.Add(aryLine(0).Trim(), aryLine(1).Trim())
                            End If
                        End If
                    Loop Until sr.Peek = -1
                Catch ex As Exception
                End Try
                ' Closing here runs after the inner Catch, so the reader is closed even when a
                ' duplicate key ended reading early.
                sr.Close()
            Catch ex As Exception
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Copies stored comments onto the list's rows using the keys UpdateSortedList builds. Rows
    ''' with a blank first column are skipped.
    ''' </summary>
    Public Sub LoadComments(ByVal lv As ListView)
        Dim strKey As String = ""
        Dim file As String

        For Each lvi As ListViewItem In lv.Items
            Try
                If lvi.SubItems(0).Text.Trim <> "" Then
                    If lv Is ListViewQCReport Then
                        file = MakeRelative(ComboBoxQCFileList.SelectedItem.ToString, "")
                        strKey = file & "+" & lv.Name & "+" & lvi.SubItems(0).Text & "+" & lvi.SubItems(1).Text & "+" & lvi.SubItems(2).Text

                    ElseIf lv Is ListViewSheetInfo Then
                        strKey = lv.Name & "+" & lvi.SubItems(0).Text & "+" & lvi.SubItems(1).Text

                    ElseIf lvi.SubItems.Count > 2 Then
                        strKey = lv.Name & "+" & lvi.SubItems(0).Text & "+" & lvi.SubItems(1).Text & "+" & lvi.SubItems(2).Text

                    ElseIf lvi.SubItems.Count > 0 Then
                        strKey = lv.Name & "+" & lvi.SubItems(0).Text

                    Else
                        Continue For
                    End If

                    Try
                        strKey = strKey.Replace(" ", "_")

                        If Comments.Contains(strKey) Then
                            ' A matching row gets the trimmed comment as its Tag and the highlight
                            ' colour; other rows get the list's own back colour, clearing any
                            ' earlier highlight.
                            lvi.Tag = Comments.Item(strKey).ToString.Trim
                            lvi.BackColor = Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
                        Else
                            lvi.BackColor = lvi.ListView.BackColor
                        End If

                    Catch ex As Exception
                    End Try
                End If
            Catch ex As Exception
            End Try
        Next
    End Sub

    ''' <summary>
    ''' Returns True when a project tree exists. Otherwise it switches the sender, which must be a
    ''' TabControl, back to the directory tab and offers to open a project.
    ''' </summary>
    Private Function ProjectIsLoaded(sender As Object) As Boolean
        If TreeViewProject.Nodes.Count = 0 Then
            CType(sender, TabControl).SelectedTab = TabPageDirectoryStructure
            ' Repaints so the tab switch shows before the modal prompt appears.
            Me.Refresh()
            If MsgBox("You must open a project folder first. Open Now?", MsgBoxStyle.OkCancel) = MsgBoxResult.Ok Then
                ' True is returned once the open handler returns, without checking the tree again.
                MenuItemOpen_Click(New Object, New System.EventArgs)
                Return True
            Else
                Return False
            End If
        Else
            Return True
        End If
    End Function

End Class
