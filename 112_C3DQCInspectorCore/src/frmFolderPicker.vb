Option Strict On
Option Explicit On

Imports System.Environment
Imports System.IO

Public Class frmFolderPicker

    Public x As Integer
    Public y As Integer

    Private Sub OK_Button_Click(sender As Object, e As EventArgs) Handles OK_Button.Click
        ' The position is recorded on every OK click, before validation, even when the dialog then
        ' stays open.
        x = Me.Location.X
        y = Me.Location.Y
        ' Validate user input here before closing the dialog
        ' Check that a folder has been entered
        If txtFolder.Text <> "" Then
            'check that the entered folder exists
            Dim dir As DirectoryInfo = New DirectoryInfo(txtFolder.Text)
            ' OK_Button has no DialogResult in the designer, so the form stays open unless the
            ' folder exists.
            If dir.Exists = True Then
                ' If the text box contains an appropriate file name, 
                'set the DialogResult property of the form to an
                ' appropriate DialogResult value. 
                'Does nothing but indicate that the system has given some input
                Me.DialogResult = System.Windows.Forms.DialogResult.OK

                ' Close the current form, which closes the dialog. 
                Me.Close()
            Else
                MsgBox("Selected folder does not exist, please select again", MsgBoxStyle.Information)
            End If
        Else
            MsgBox("Selected folder does not exist, please select again", MsgBoxStyle.Information)
        End If

    End Sub

    Private Sub Cancel_Button_Click(sender As Object, e As EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel

        Me.Close()
    End Sub

    Public Sub listFiles()

        Dim thisUser As String = ""
        Dim Found As Boolean = False

        'insert the possible file lists from helper methods
        Dim possibleFileList As New List(Of String)
        If addFiles(txtFolder.Text, possibleFileList, cbSubFolders.Checked) Then
            buildListBoxForPossibleFiles(possibleFileList)
        End If


        updateFileCounts()

    End Sub

    Private Sub btnBrowse_Click(sender As Object, e As EventArgs) Handles btnBrowse.Click

        Dim thisUser As String = ""
        Dim Found As Boolean = False

        Dim defaultpath As String
        Dim proceed As Boolean = False

        Try
            If txtFolder.Text <> "" Then
                Dim dirInfo As DirectoryInfo = New DirectoryInfo(txtFolder.Text)

                proceed = dirInfo.Exists

                defaultpath = dirInfo.FullName

            Else
                ' If this variable is unset, the DirectoryInfo below throws, the outer Catch
                ' swallows it, and proceed stays False.
                defaultpath = System.Environment.GetEnvironmentVariable("PELTELIN2010_Projects")

                'set intial folder selection to project folder
                Dim designFile As String = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Name

                Try
                    Dim designInfo As New FileInfo(designFile)
                    Dim dirs() As String
                    dirs = Directory.GetDirectories(designInfo.DirectoryName, "*", SearchOption.TopDirectoryOnly)
                Catch ex As Exception
                    'file doesn't exist
                End Try

                Dim dirInfo As DirectoryInfo = New DirectoryInfo(defaultpath)

                proceed = dirInfo.Exists
            End If
        Catch ex As Exception

        End Try

        Dim fd As FolderBrowserDialog = New FolderBrowserDialog
        fd.RootFolder = Environment.SpecialFolder.MyComputer

        fd.Description = "Select Folder to QC"

        ' SelectedPath is preset only when the start folder exists. Otherwise the browser opens at
        ' My Computer.
        If proceed = True Then
            If defaultpath <> "" Then
                fd.RootFolder = Environment.SpecialFolder.MyComputer
                fd.SelectedPath = defaultpath
            End If
        End If

        fd.ShowNewFolderButton = False

        If fd.ShowDialog() = Windows.Forms.DialogResult.OK Then
            txtFolder.Text = fd.SelectedPath
        End If

        ' Runs whether or not the browser was confirmed, so Cancel still rescans whatever folder
        ' is already in txtFolder.
        listFiles()

    End Sub

    Private Sub buildListBoxForPossibleFiles(filelist As List(Of String))

        ' BeginUpdate/EndUpdate suppress repainting while a possibly long list is refilled.
        lbPossibleFiles.BeginUpdate()

        lbPossibleFiles.Items.Clear()

        For Each line As String In filelist


            lbPossibleFiles.Items.Add(line)

        Next

        lbPossibleFiles.EndUpdate()

    End Sub

    ''' <summary>
    ''' Fills filelist with .dwg paths, shared ByRef across the recursion so every level appends to
    ''' one list. Returns False only for an empty path or when GetFiles fails. A missing folder, or
    ''' one with no matching files, still returns True, so callers rebuild the list box and show it
    ''' empty.
    ''' </summary>
    Private Shared Function addFiles(sPath As String, ByRef filelist As List(Of String), ByRef includeSubfolders As Boolean) As Boolean

        Dim Result As Boolean

        If sPath <> "" Then
            Dim info As DirectoryInfo = New DirectoryInfo(sPath)
            If info.Exists Then

                'add the sub folders
                'SEARCH FOR SUBFILES
                Try

                    If includeSubfolders Then

                        Dim thisDirectory As DirectoryInfo

                        ' Subfolders are scanned before this folder's own files. The recursive
                        ' result is ignored, so a failing subfolder only shows a message and the
                        ' scan carries on.
                        For Each thisDirectory In info.GetDirectories()
                            'recurseive call here
                            addFiles(thisDirectory.FullName, filelist, includeSubfolders)
                        Next

                    End If


                Catch ex As Exception
                    MsgBox("Error in addFiles routine: Cannot Process Folder: " & sPath & vbLf & ex.Message, MsgBoxStyle.Critical)
                End Try


                Dim files() As FileInfo
                Dim thisFile As FileInfo

                Try
                    files = info.GetFiles()
                    For Each thisFile In files
                        If thisFile.Extension.ToLower = ".dwg" Then
                            filelist.Add(thisFile.FullName())
                        End If
                    Next
                Catch ex As Exception
                    MsgBox("Error trying to get filelist for folder: " + ex.Message)
                    Result = False
                    Exit Function
                End Try


            End If

            If filelist.Count > 0 Then
                Result = True
            Else
                Result = True
            End If
        End If

        addFiles = Result

    End Function

    Private Sub chkBtnDefaultFolder_CheckedChanged(sender As Object, e As EventArgs) Handles chkBtnDefaultFolder.CheckedChanged
        'check state of the checkbox and disable/enable the manual report browse button accordingly.
        If chkBtnDefaultFolder.Checked = True Then

            lblReportName.Visible = False
            lblReportName.Enabled = False

            txtReportName.Visible = False
            ' The text is cleared so a name chosen earlier does not survive switching back to the
            ' Eng_Data default.
            txtReportName.Text = ""
            txtReportName.Enabled = False

            btnReportBrowse.Visible = False
            btnReportBrowse.Enabled = False


        Else

            lblReportName.Visible = True
            lblReportName.Enabled = True

            txtReportName.Visible = True
            txtReportName.Enabled = True


            btnReportBrowse.Visible = True
            btnReportBrowse.Enabled = True


        End If

    End Sub

    Private Sub btnReportBrowse_Click(sender As Object, e As EventArgs) Handles btnReportBrowse.Click

        Dim sd As SaveFileDialog = New SaveFileDialog()

        sd.Filter = "Report Files (*.txt)|*.txt|All Files (*.*)|*.*"
        sd.FilterIndex = 1
        sd.DefaultExt = "*.txt"
        sd.OverwritePrompt = True

        If txtFolder.Text <> "" Then
            Try
                Dim dirinfo As DirectoryInfo = New DirectoryInfo(txtFolder.Text)
                ' An eng_data subfolder of the chosen folder is preferred as the starting
                ' directory. Any exception from the path leaves the dialog's own default.
                Dim engDataInfo As DirectoryInfo = New DirectoryInfo(txtFolder.Text & "\eng_data")
                If engDataInfo.Exists Then
                    sd.InitialDirectory = txtFolder.Text & "\eng_data"
                ElseIf dirinfo.Exists Then
                    sd.InitialDirectory = txtFolder.Text
                End If

            Catch ex As Exception

            End Try
        End If

        If sd.ShowDialog() = Windows.Forms.DialogResult.OK Then
            txtReportName.Text = sd.FileName

        End If

    End Sub

    Private Sub cbSubFolders_CheckedChanged(sender As Object, e As EventArgs)

        'insert the possible file lists from helper methods
        Dim possibleFileList As New List(Of String)
        If addFiles(txtFolder.Text, possibleFileList, cbSubFolders.Checked) Then
            buildListBoxForPossibleFiles(possibleFileList)
        End If

    End Sub

    Private Sub btnAddAllFiles_Click(sender As Object, e As EventArgs) Handles btnAddAllFiles.Click

        For Each item As String In lbPossibleFiles.Items
            ' The Contains check keeps duplicates out of the target list. Both lists are Sorted,
            ' so moved items land in alphabetical order.
            If Not lbFilesToProcess.Items.Contains(item) Then
                lbFilesToProcess.Items.Add(item)
            End If
        Next
        ' Cleared after the loop, not inside it, because changing Items during For Each throws.
        lbPossibleFiles.Items.Clear()

        updateFileCounts()

    End Sub

    Private Sub btnRemoveAllFiles_Click(sender As Object, e As EventArgs) Handles btnRemoveAllFiles.Click
        For Each item As String In lbFilesToProcess.Items
            If Not lbPossibleFiles.Items.Contains(item) Then
                lbPossibleFiles.Items.Add(item)
            End If
        Next
        ' Cleared after the loop for the same reason as in btnAddAllFiles_Click.
        lbFilesToProcess.Items.Clear()

        updateFileCounts()
    End Sub

    Private Sub btnAddFiles_Click(sender As Object, e As EventArgs) Handles btnAddFiles.Click

        addFiles()

    End Sub

    Private Sub BtnRemoveFiles_Click(sender As Object, e As EventArgs) Handles BtnRemoveFiles.Click

        removefiles()

    End Sub

    Private Sub lbPossibleFiles_MouseDoubleClick(sender As Object, e As MouseEventArgs) Handles lbPossibleFiles.MouseDoubleClick

        addFiles()

    End Sub

    Private Sub lbFilesToProcess_MouseDoubleClick(sender As Object, e As MouseEventArgs) Handles lbFilesToProcess.MouseDoubleClick
        removefiles()
    End Sub

    Private Sub addFiles()

        If lbPossibleFiles.SelectedItems.Count > 0 Then

            ' Indexes are collected first and the items removed afterwards, because removing while
            ' enumerating SelectedItems would change that collection mid-loop. Removal then runs
            ' from the last collected index down, so the lower indexes still point at the right
            ' items.
            Dim indexlist As New List(Of Integer)
            For Each item As String In lbPossibleFiles.SelectedItems
                If Not lbFilesToProcess.Items.Contains(item) Then
                    lbFilesToProcess.Items.Add(item)
                End If
                Dim index = lbPossibleFiles.Items.IndexOf(item)
                indexlist.Add(index)
            Next

            'reverse through the index list 
            For n = indexlist.Count - 1 To 0 Step -1
                lbPossibleFiles.Items.RemoveAt(indexlist(n))
            Next

            updateFileCounts()

        End If

    End Sub

    Private Sub removefiles()

        If lbFilesToProcess.SelectedItems.Count > 0 Then
            Dim indexlist As New List(Of Integer)

            For Each item As String In lbFilesToProcess.SelectedItems
                If Not lbPossibleFiles.Items.Contains(item) Then
                    lbPossibleFiles.Items.Add(item)
                End If
                Dim index = lbFilesToProcess.Items.IndexOf(item)
                indexlist.Add(index)
            Next

            'reverse through the index list 
            For n = indexlist.Count - 1 To 0 Step -1
                lbFilesToProcess.Items.RemoveAt(indexlist(n))
            Next

            updateFileCounts()

        End If

    End Sub

    Private Sub updateFileCounts()

        lblPossibleFiles.Text = "Select Files To Process: " + lbPossibleFiles.Items.Count.ToString + " files"
        lblFilesToProcess.Text = "Files To Process: " + lbFilesToProcess.Items.Count.ToString + " files"

    End Sub

    Private Sub btnUpdateList_Click(sender As Object, e As EventArgs) Handles btnUpdateList.Click

        Dim possibleFileList As New List(Of String)
        ' Cleared here as well, because buildListBoxForPossibleFiles is skipped when addFiles
        ' returns False.
        lbPossibleFiles.Items.Clear()
        If addFiles(txtFolder.Text, possibleFileList, cbSubFolders.Checked) Then
            buildListBoxForPossibleFiles(possibleFileList)
        End If
        updateFileCounts()

    End Sub

    Private Sub frmFolderPicker_Load(sender As Object, e As EventArgs) Handles Me.Load

        Dim toolTip1 = New ToolTip()
        toolTip1.SetToolTip(txtFolder, txtFolder.Text)
        Dim toolTip2 = New ToolTip()
        toolTip2.SetToolTip(txtReportName, txtReportName.Text)
    End Sub

    Private Sub txtFolder_MouseHover(sender As Object, e As EventArgs)
        Static tip4 As New ToolTip()
        tip4.SetToolTip(Me.txtFolder, txtFolder.Text)
    End Sub

    Private Sub txtReportName_MouseHover(sender As Object, e As EventArgs) Handles txtReportName.MouseHover
        Static tip5 As New ToolTip()
        tip5.SetToolTip(Me.txtReportName, txtReportName.Text)
    End Sub

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.MinimumSize = New Size(665, 657)
        ' Overrides the designer's 5000 maximum height. With the minimum of 657, the form can only
        ' be resized horizontally, between 665 and 1280 wide.
        Me.MaximumSize = New Size(1280, 657)
    End Sub
End Class
