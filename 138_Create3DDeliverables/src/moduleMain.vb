' Holds the shared state and steps of a tool that gathers project files by command rules and
' copies them to deliverable folders. Initialize loads the command set from a per-user data file,
' a preconfigured file beside the program, or an embedded resource, and LoadCommands shows one
' platform group in ListViewCommands. OpenProject sets ProjectPath, ListSelectedProjectFiles turns
' the checked commands into source and destination rows in ListViewActions, and ExecuteActions
' copies the checked rows and lists them in ListViewResults. ProjectPath, PlatformType, Commands,
' OutputPaths and SearchFiles carry data between these steps, so commands must be loaded and a
' project chosen before actions are listed.
Imports System.IO
Module moduleMain
  Public Commands As C3DDeliverables
  ''' <summary>
  ''' Full paths of every destination folder of the current platform's commands; wildcard searches
  ''' skip these folders so files already delivered are not gathered again.
  ''' </summary>
  Public OutputPaths As List(Of String)
  ''' <summary>
  ''' Wildcard matches for the current listing run; it is reset once per ListSelectedProjectFiles
  ''' call, not once per command.
  ''' </summary>
  Private SearchFiles As List(Of FileInfo)
  Enum CommandTypes
    Copy
    Rename
  End Enum
  ''' <summary>
  ''' The order matches the subitem indexes of ListViewCommands rows built in LoadCommands and read
  ''' back in ListSelectedProjectFiles: Source 0, Destination 1, Naming 2, Alternate 3, Prefix 4,
  ''' Suffix 5.
  ''' </summary>
  Enum CommandColumns
    Source
    Destination
    Naming
    Alternate
    Prefix
    Suffix
  End Enum
  Public ProjectPath As String = ""
  Public PlatformType As ItemsChoiceType = ItemsChoiceType.AutoCAD
  Public DataPath As String = ""
  Public Update As Boolean = True

  Public Sub Initialize()
    ' Preconfigured file next to the executable, used only when the per-user copy does not exist
    ' yet.
    Dim DataFileName As String = Path.Combine(My.Application.Info.DirectoryPath, My.Application.Info.AssemblyName & "Data.xml")
    'use application data path
    Dim diDAta As New DirectoryInfo(My.Computer.FileSystem.SpecialDirectories.CurrentUserApplicationData)
    If diDAta.Exists = False Then diDAta.Create()
    Dim fiData As New FileInfo(Path.Combine(diDAta.FullName, My.Application.Info.AssemblyName & "Data.xml"))
    DataPath = fiData.FullName
    ' The per-user file wins over the other two sources, so edits saved there persist across runs.
    If fiData.Exists Then
      Commands = C3DDeliverables.Read(fiData.FullName)
      ' False shows the stored groups without asking which platform to use.
      LoadCommands(False)
      CType(formMain, formMain).ToolStripStatusLabel1.Text = "Commands read from " & fiData.FullName & "."
    ElseIf New FileInfo(DataFileName).Exists Then
      Using srData As New StreamReader(DataFileName)
        Commands = C3DDeliverables.Read(srData)
      End Using
      LoadCommands(False)
      Try
        ' Copies the preconfigured commands to the per-user path so that the first branch is taken
        ' at the next start.
        Commands.Write(DataPath)
      Catch ex As Exception
        ' Unsaved, the same commands are read again at the next start.
      End Try
      CType(formMain, formMain).ToolStripStatusLabel1.Text = "Commands read from pre-configured data."
    Else
      Using srData As New StreamReader(Reflection.Assembly.GetAssembly(formMain.GetType).GetManifestResourceStream("Create3DDeliverables.Create3DDeliverablesData.xml"))
        Commands = C3DDeliverables.Read(srData)
      End Using
      ' True asks for the platform first and drops a group of the other platform before the
      ' commands are shown and saved.
      LoadCommands(True)
      Try
        Commands.Write(DataPath)
      Catch ex As Exception
        ' Unsaved, the same commands are read again at the next start.
      End Try
      CType(formMain, formMain).ToolStripStatusLabel1.Text = "Commands read from embedded resource."
    End If
  End Sub
  ''' <summary>
  ''' The folder browser opens at the path in the environment variable whose name comes from
  ''' settings for the current platform; only OK changes ProjectPath and moves to the actions tab.
  ''' </summary>
  Public Sub OpenProject()
    With CType(formMain, formMain)
      .TabControl1.SelectedTab = CType(formMain, formMain).TabPageCommands

      Dim EV As String = ""
      If PlatformType = ItemsChoiceType.AutoCAD Then
        EV = My.Settings.ProjectPathEnvVarAC
      Else
        EV = My.Settings.ProjectPathEnvVarMS
      End If
      With .FolderBrowserDialog1
        .SelectedPath = Environment.GetEnvironmentVariable(EV)
        If .ShowDialog = DialogResult.OK Then
          ProjectPath = .SelectedPath
          Update = True
          CType(formMain, formMain).TabControl1.SelectedTab = CType(formMain, formMain).TabPageActions
        End If
      End With
    End With
  End Sub
  Public Sub ListSelectedProjectFiles()
    With CType(formMain, formMain)
      .ListViewActions.Items.Clear()
      Dim DuplicateWarning As Boolean = False
      Dim fi As FileInfo
      Dim di As DirectoryInfo


      Dim count As Integer = 0
      Dim destPath As String = ""
      Dim lvi As ListViewItem
      Dim duplicate As String = ""
      Dim prefix As String = ""
      Dim tmpname As String = ""
      Dim source As String = ""
      Dim ErrMsg As String = ""


      ' Both lists are rebuilt on each call, so results from an earlier project or command set do
      ' not carry over.
      SearchFiles = New List(Of FileInfo)
      OutputPaths = New List(Of String)
      ' The instance is only used for its type, which selects the command group of the current
      ' platform below.
      Dim Generic As New Object
      If PlatformType = ItemsChoiceType.MicroStation Then
        Generic = New C3DDeliverablesMicroStation
      Else
        Generic = New C3DDeliverablesAutoCAD
      End If
      Dim SourceList As New List(Of String)
      For Each c In Commands.Items
        If c.GetType Is Generic.GetType Then
            'Collect output paths from existing commands
            If c.command IsNot Nothing Then
              ' Output folders are taken from the stored commands of the group, not from the
              ' checked rows, so every destination is excluded from searching even when its
              ' command is unchecked.
              For Each cmd As Command In c.Command
                Dim dio As New DirectoryInfo(Path.Combine(ProjectPath, cmd.Destination))
                If OutputPaths.Contains(dio.FullName) = False Then OutputPaths.Add(dio.FullName)
              Next
              'Now do analysis
        Dim _destinations As New SortedList
        ' Counts output names built for single-spec commands, for the same numbering.
        Dim _duplicates As New SortedList
        ' Hash strings of files already listed; a later file with the same hash is shown unchecked
        ' and marked as duplicate.
        Dim _hashes As New List(Of String)
            ' The checked rows of ListViewCommands drive the analysis, read back by column index;
            ' column 3 only shows the alternate name and is not read.
            For Each itm As ListViewItem In CType(formMain, formMain).ListViewCommands.CheckedItems
                Dim cmd As New Command
                cmd.Source = itm.SubItems(0).Text
                cmd.Destination = itm.SubItems(1).Text
                cmd.Naming = itm.SubItems(2).Text
                cmd.Prefix = itm.SubItems(4).Text
                cmd.Suffix = itm.SubItems(5).Text
                Try
                  ' A source shorter than two characters throws here, and the Catch below records
                  ' the message and moves on to the next row.
                  If cmd.Source.Substring(0, 2) = "*." Then
                    'wild (*.*)

                    Dim di1 As New DirectoryInfo(ProjectPath)
                    'gather lists of all files from subdirectories
                    For Each di In di1.GetDirectories()
                      If OutputPaths.Contains(di.FullName) = False Then
                        GetFilesRecursive(di, cmd.Source)
                      End If
                    Next
                    'Gather files in root project folder
                    Dim di2 As New DirectoryInfo(ProjectPath)
                    ' Root files are searched without recursion, because the subfolders were
                    ' walked above.
                    For Each fi In di2.GetFiles(cmd.Source)
                      ProcessFile(fi, cmd.Source)
                    Next
                    'Now add search results to listview
                    destPath = New DirectoryInfo(Path.Combine(ProjectPath, cmd.Destination)).FullName
                    ' SearchFiles keeps growing across the wildcard commands of one run, so a
                    ' later wildcard command walks earlier matches too; SourceList keeps each file
                    ' on one row, under the first command that reached it.
                    For Each fi In SearchFiles
                      If Not SourceList.Contains(fi.FullName) Then
                        SourceList.Add(fi.FullName)
                        prefix = cmd.Naming
                        ' Example: three files named a.dwg in different folders get a.dwg, a-1.dwg
                        ' and a-2.dwg; the first is added with count 1, the second reads 1 and
                        ' raises it to 2, the third reads 2.
                        If Not _destinations.Contains(fi.Name) Then
                          duplicate = ""
                          _destinations.Add(fi.Name, 1)
                        Else
                          duplicate = "-" & _destinations(fi.Name).ToString
                          _destinations(fi.Name) += 1
                        End If
                        lvi = .ListViewActions.Items.Add(fi.FullName)
                        count += 1
                        If (count Mod 2) <> 0 Then
                          lvi.BackColor = Color.White
                        Else
                          lvi.BackColor = Color.FromArgb(235, 235, 235)
                        End If
                        lvi.SubItems.Add(Path.Combine(destPath, prefix & Path.GetFileNameWithoutExtension(fi.Name) & duplicate & fi.Extension))
                        ' The relative destination is kept so that ExecuteActions can create each
                        ' folder level before copying.
                        lvi.Tag = cmd.Destination

                        ' The hash string is compared with every file already listed in this run;
                        ' a repeat leaves the row unchecked with Yes in the third column, so
                        ' ExecuteActions does not copy it.
                        Dim Hash As String = GetHexSHA1(fi.FullName)
                        If _hashes.Contains(Hash) Then
                          lvi.Checked = False
                          lvi.SubItems.Add("Yes")
                          DuplicateWarning = True

                        Else
                          lvi.Checked = True
                          _hashes.Add(Hash)
                          lvi.SubItems.Add("-")
                        End If


                        lvi.SubItems.Add(Hash)
                      End If
                    Next
                  Else
                    'source spec is single command
                    Dim fis As New List(Of FileInfo)
                    ' The folder part of the source is resolved under the project, while the file
                    ' name part may still hold wildcards for GetFiles.
                    di = New DirectoryInfo(Path.Combine(ProjectPath, Path.GetDirectoryName(cmd.Source)))
                    If di.Exists Then
                      fis.AddRange(di.GetFiles(Path.GetFileName(cmd.Source)))
                      ' With a prefix, files named prefix, base name, suffix and extension are
                      ' also collected from the same folder.
                      If cmd.Prefix <> "" Then
                        Dim Alternate As String = cmd.Prefix & Path.GetFileNameWithoutExtension(cmd.Source) & cmd.Suffix & Path.GetExtension(cmd.Source)
                        fis.AddRange(di.GetFiles(Alternate))
                      End If
                      destPath = New DirectoryInfo(Path.Combine(ProjectPath, cmd.Destination)).FullName
                      For Each fi In fis
                        If Not SourceList.Contains(fi.FullName) Then
                          SourceList.Add(fi.FullName)
                          prefix = cmd.Naming
                          source = Trim(Path.GetFileNameWithoutExtension(cmd.Source)).Replace("*", "")
                          tmpname = Strings.Replace(Strings.Replace(Strings.Replace(Path.GetFileNameWithoutExtension(fi.Name), source, ""), cmd.Prefix, ""), cmd.Suffix, "")
                          lvi = .ListViewActions.Items.Add(fi.FullName)
                          count += 1
                          If (count Mod 2) <> 0 Then
                            lvi.BackColor = Color.White
                          Else
                            lvi.BackColor = Color.FromArgb(235, 235, 235)
                          End If
                          Dim OutFilename As String = prefix & tmpname & fi.Extension
                          ' Numbering is keyed on the output name, so two files that both reduce
                          ' to North.dwg become North.dwg and North-1.dwg.
                          If Not _duplicates.Contains(OutFilename) Then
                            duplicate = ""
                            _duplicates.Add(OutFilename, 1)
                          Else
                            duplicate = "-" & _duplicates(OutFilename).ToString
                            _duplicates(OutFilename) += 1
                          End If

                          lvi.SubItems.Add(Path.Combine(destPath, prefix & tmpname & duplicate & fi.Extension))
                          lvi.Tag = cmd.Destination
                          Dim Hash As String = GetHexSHA1(fi.FullName)
                          If _hashes.Contains(Hash) Then
                            lvi.Checked = False
                            lvi.SubItems.Add("Yes")
                            DuplicateWarning = True
                          Else
                            lvi.Checked = True
                            _hashes.Add(Hash)
                            lvi.SubItems.Add("-")
                          End If
                          lvi.SubItems.Add(Hash)
                        End If
                      Next
                    End If
                  End If

                Catch ex As Exception
                  ' A failing row does not stop the loop; only the last message is kept for the
                  ' status bar.
                  ErrMsg = ex.Message
                End Try
            Next

          End If
        End If
      Next
      ' Errors take priority over the duplicate warning in the status text.
      If ErrMsg <> "" Then
        .ToolStripStatusLabel1.Text = "Error(s) occurred. Last error: " & ErrMsg
      ElseIf DuplicateWarning Then
        .ToolStripStatusLabel1.Text = "Duplicate data found. Not checked for copy operation."
      Else
        .ToolStripStatusLabel1.Text = "Actions up-to-date. Ready to Process Actions."
      End If
    End With
  End Sub
  ''' <summary>
  ''' Depth-first: subfolders are walked before the files of this folder, and output folders are
  ''' skipped at every level.
  ''' </summary>
  Private Sub GetFilesRecursive(di As DirectoryInfo, source As String)
    Dim fi As FileInfo
    Dim div As DirectoryInfo
    For Each div In di.GetDirectories()
      If OutputPaths.Contains(div.FullName) = False Then
        GetFilesRecursive(div, source)
      End If
    Next
    For Each fi In di.GetFiles(source)
      ProcessFile(fi, source)
    Next
  End Sub
  Private Sub ProcessFile(fi As FileInfo, source As String)
    ' For the *.xml pattern only LandXML files are kept; any other pattern keeps every match.
    If Trim(source).ToLower = "*.xml" Then
      If isLANDXML(fi.FullName) Then SearchFiles.Add(fi)
    Else
      SearchFiles.Add(fi)
    End If
  End Sub
  Private Function isLANDXML(fname As String)
    Using sr As New StreamReader(fname)
      ' Only the first 11 lines are checked; past the end ReadLine returns Nothing, for which
      ' InStr gives 0, so short files end in False.
      For idx As Integer = 0 To 10
        Dim line As String = sr.ReadLine
        If InStr(line, "<LandXML", CompareMethod.Text) Then
          Return True
        End If
      Next
    End Using
    Return False
  End Function
  Public Sub LoadCommands(Internal As Boolean)
    Dim count As Integer = 0
    Dim lvi As ListViewItem
    Dim ShowSrcCol As Boolean = False
    With CType(formMain, formMain)
      .ListViewCommands.Items.Clear()
      ' The alternate-name column stays hidden unless some command has a prefix.
      .ListViewCommands.Columns(3).Width = 0
      Try
            Dim GenItm As New Object
            If Internal Then
                Dim fp As New formPlatformType
                fp.ShowDialog()
                If PlatformType = ItemsChoiceType.MicroStation Then
                    GenItm = New C3DDeliverablesMicroStation
                Else
                    GenItm = New C3DDeliverablesAutoCAD
                End If
                ' Only the first group whose type differs from the chosen one gets Remove, and the
                ' loop stops there, so at most one group is removed.
                For Each gen1 In Commands.Items
                    If gen1.GetType IsNot GenItm.GetType Then
                        gen1.Remove()
                        Exit For
                    End If
                Next
            End If
            For Each gen In Commands.Items
                ' Without Internal, GenItm stays a plain Object and OrElse skips the type test, so
                ' the first group holding commands is used whatever its platform.
                If Not Internal OrElse gen.GetType Is GenItm.GetType Then
                    If gen.command IsNot Nothing Then
                        ' PlatformType follows the group that is loaded, replacing the earlier
                        ' value or the dialog choice.
                        If gen.GetType Is GetType(C3DDeliverablesAutoCAD) Then
                            PlatformType = ItemsChoiceType.AutoCAD
                        ElseIf gen.GetType Is GetType(C3DDeliverablesMicroStation) Then
                            PlatformType = ItemsChoiceType.MicroStation
                        End If
                        For Each cmd As Command In gen.Command
                            lvi = .ListViewCommands.Items.Add(cmd.Source)
                            count += 1
                            If (count Mod 2) <> 0 Then
                                lvi.BackColor = Color.White
                            Else
                                lvi.BackColor = Color.FromArgb(235, 235, 235)
                            End If
                            lvi.SubItems.Add(cmd.Destination)
                            lvi.SubItems.Add(cmd.Naming)
                            If cmd.Prefix <> "" Then
                                Dim Alternate As String = cmd.Prefix & Path.GetFileNameWithoutExtension(cmd.Source) & cmd.Suffix & Path.GetExtension(cmd.Source)
                                lvi.SubItems.Add(Alternate)
                                ShowSrcCol = True
                            Else
                                lvi.SubItems.Add("")
                            End If
                            lvi.SubItems.Add(cmd.Prefix)
                            lvi.SubItems.Add(cmd.Suffix)
                            ' Every command starts checked, so all rules apply unless the user
                            ' clears some.
                            lvi.Checked = True
                        Next
                        ' Only one group is displayed: the first that passes the test and has
                        ' commands.
                        Exit For
                    End If
                End If
            Next
            If ShowSrcCol Then
                .ListViewCommands.Columns(3).Width = 180
            End If
      Catch ex As Exception
        ' On failure the list may be partly filled and the hidden column keeps width 0.
        MsgBox("Failed to parse command data. Reason: " & ex.Message, MsgBoxStyle.Critical)
      End Try
    End With
  End Sub

  Public Sub ExecuteActions()
    Dim count As Integer = 0
    Dim lvi As ListViewItem
    Dim Success As Boolean = True
    Dim ErrMsg As String = ""
    With CType(formMain, formMain)
      .ListViewResults.Items.Clear()
      For Each itm As ListViewItem In .ListViewActions.CheckedItems
        Try
          ' Combining a one-element array gives ProjectPath itself, the base for the folder levels
          ' below.
          Dim destPath As String = IO.Path.Combine({ProjectPath})
          Dim fi As FileInfo
          Dim dir As DirectoryInfo
          ' The stored relative destination is split on backslashes and each level is created in
          ' turn when it does not exist.
          Dim elements() As String = Split(itm.Tag, "\")
          For Each element In elements
            destPath = IO.Path.Combine(destPath, element)
            dir = New DirectoryInfo(destPath)
            If dir.Exists = False Then
              MkDir(dir.FullName)
            End If
          Next
          fi = New FileInfo(itm.Text)
          ' An existing file at the destination is overwritten.
          fi.CopyTo(itm.SubItems(1).Text, True)
          ' A row is added to the results only after the copied file is found at the destination.
          If New FileInfo(itm.SubItems(1).Text).Exists Then
            lvi = .ListViewResults.Items.Add(itm.Clone)
            count += 1
            If (count Mod 2) <> 0 Then
              lvi.BackColor = Color.White
            Else
              lvi.BackColor = Color.FromArgb(235, 235, 235)
            End If
          End If
        Catch ex As Exception
          ' One failure marks the whole run as failed, but the remaining rows are still copied.
          Success = False
          ErrMsg = ex.Message
        End Try
      Next
      If Success Then
        .ToolStripStatusLabel1.Text = "Checked files copied/renamed as shown."
      Else
        .ToolStripStatusLabel1.Text = "Error(s) occurred. Last error: " & ErrMsg
      End If
    End With
  End Sub
End Module
