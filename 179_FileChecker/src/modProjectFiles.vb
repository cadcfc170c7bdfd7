' Builds the project-file report in the main form's list views. LoadProjectFiles clears every
' list, shows a progress window, checks the required deliverables, then walks every file in
' slAllProjectFiles. For digital delivery the required set is the PLANS, SPECS and COMPBOOK PDFs.
' Otherwise it is the indexed sheet, project and revision set, followed by LoadSheetNDX.
' Required-file rows are colored green, goldenrod or red, and their reasons are joined into a
' status column. The file walk adds each file to the all-duplicates lists with its SHA-1, then
' flags repeated name.extension keys and repeated hashes. The module field RFS carries the
' required set from LoadEDClassicRequiredFiles to RequiredEDFiles, and StopProcessing is polled to
' abandon the walk.
Imports FileChecker.modDeltaNDX
Imports FileChecker.modProjectTypes
Imports QCStandards

Module modProjectFiles

#Region "Variable Declarations"

    ''' <summary>
    ''' Required-file set built by LoadEDClassicRequiredFiles and read by RequiredEDFiles. It holds
    ''' the file names, their dependencies and the delta index suffix in Index, and is replaced on
    ''' every load.
    ''' </summary>
    Dim RFS As RequiredFiles

#End Region

#Region "Functions"

#Region "Load Project Files"

    ''' <summary>
    ''' Each stage runs in its own Try, so a failure in one stage shows a message and the later
    ''' stages still run. Each stage assigns Result in turn, so the value returned is the one from
    ''' ProcessFiles unless StopProcessing forces False.
    ''' </summary>
    Friend Function LoadProjectFiles() As Boolean
        Dim Result As Boolean = True

        fmain.ListViewProjectFiles.Items.Clear()
        ' Sorting is switched off before loading so rows keep their insertion order. ProcessFiles
        ' stores row indexes in lookup tables and reads rows back by those indexes, and the
        ' explicit sorts run only after that.
        fmain.ListViewProjectFiles.Sorting = SortOrder.None
        fmain.ListViewProjectFilesAll.Items.Clear()
        fmain.ListViewProjectFilesAll.Sorting = SortOrder.None

        fmain.ListViewDuplicateFileNamesAll.Items.Clear()
        fmain.ListViewDuplicateFileNamesAll.Sorting = SortOrder.None

        fmain.ListViewDuplicateFileNames.Items.Clear()
        fmain.ListViewDuplicateFileNames.Sorting = SortOrder.None

        fmain.ListViewDuplicateFileDataAll.Items.Clear()
        fmain.ListViewDuplicateFileDataAll.Sorting = SortOrder.None

        fmain.ListViewDuplicateFileData.Items.Clear()
        fmain.ListViewDuplicateFileData.Sorting = SortOrder.None

        fmain.ListViewRequiredEDFiles.Items.Clear()
        fmain.ListViewRequiredEDFiles.Sorting = SortOrder.None

        fmain.ListViewSheetNDXAll.Items.Clear()
        fmain.ListViewSheetNDXAll.Sorting = SortOrder.None

        fmain.ListViewSheetNDX.Items.Clear()
        fmain.ListViewSheetNDX.Sorting = SortOrder.None

        fmain.ListViewMiscellaneous.Items.Clear()
        fmain.ListViewMiscellaneous.Sorting = SortOrder.None

        Try
            ' Centers the progress window over the main form. For example, a form at Left 100 and
            ' width 800 with a 300-wide abort window gives 100 + 400 - 150 = 350. Any failure to
            ' show it is ignored, and the close below is guarded the same way.
            fAbort = New frmAbort
            fAbort.Show(fmain.Left + CInt(fmain.Width / 2) - CInt(fAbort.Width / 2), fmain.Top + CInt(fmain.Height / 2) - CInt(fAbort.Height / 2), AppName, "Processing project files...")
        Catch
        End Try

        ' Digital delivery checks only the three PDF groups. The other branch builds the indexed
        ' required set and also loads the sheet index before the common file walk.
        If modProjectType.DigitalDelivery Then
            Try
                Result = RequiredDigitalFiles()
            Catch ex As Exception
                MsgBox(ex.Message)
                Result = False

            End Try
        Else
            Try
                Result = RequiredEDFiles()
            Catch ex As Exception
                MsgBox(ex.Message)
                Result = False

            End Try

            ' Lets pending window messages run between stages so the form and progress window
            ' repaint during the long checks.
            System.Windows.Forms.Application.DoEvents()

            Try
                Result = LoadSheetNDX()
            Catch ex As Exception
                MsgBox(ex.Message)
                Result = False

            End Try
        End If

        System.Windows.Forms.Application.DoEvents()

        Try
            ' The walk over all project files fills the duplicate and miscellaneous lists. It
            ' returns False when there are no project files or when processing is stopped.
            Result = ProcessFiles()
        Catch ex As Exception
            MsgBox(ex.Message)
            Result = False

        End Try

        Try
            fAbort.Close()
            fAbort.Dispose()
        Catch
        End Try

        ' A stop request marks the whole load as failed even when every stage returned True.
        If StopProcessing Then Result = False

        fmain.ProgressBar1.Visible = False

        ' NothingToReport is applied to the filtered lists and the miscellaneous list, not to the
        ' All lists or the required-files list.
        NothingToReport(fmain.ListViewProjectFiles)
        NothingToReport(fmain.ListViewDuplicateFileNames)
        NothingToReport(fmain.ListViewDuplicateFileData)
        NothingToReport(fmain.ListViewSheetNDX)
        NothingToReport(fmain.ListViewMiscellaneous)

        fmain.ProgressBar1.Visible = False

        Return Result

    End Function

    ''' <summary>
    ''' Builds RFS for the indexed layout. With no delta index file, the set is projectindex.xml,
    ''' sheetndx.htm, project.pdf and projectfiles.htm. With one, the names carry the highest delta
    ''' index, and revision.pdf is added depending on the delta index.
    ''' </summary>
    Private Sub LoadEDClassicRequiredFiles()

        Dim rf As RequiredFile
        Dim di As New IO.DirectoryInfo(ProjectPath)
        ' The search looks only in the project root, not in subfolders.
        Dim DeltaFiles As IO.FileInfo() = di.GetFiles("Deltandx??.htm")

        ' In this set, the sheet index and project PDF each depend on projectindex.xml, so
        ' RequiredEDFiles flags them when the XML is newer or missing.
        If DeltaFiles.Length = 0 Then
            RFS = New RequiredFiles

            rf = RFS.AddFile("projectindex.xml")
            rf = RFS.AddFile("sheetndx.htm")
            rf.AddDependency("projectindex.xml")

            rf = RFS.AddFile("project.pdf")
            rf.AddDependency("projectindex.xml")

            rf = RFS.AddFile("projectfiles.htm")

        Else
            ' For example, if deltandx12.htm is the highest match, Index becomes "12". The
            ' required names are then deltandx12.htm, sheetndx12.htm, project12.pdf and
            ' revision12.pdf. revision12.pdf depends on deltandx12.htm.
            Dim DiIndex As Integer = 1
            DiIndex = getDeltaIndex(DeltaFiles)
            RFS = New RequiredFiles
            RFS.Index = DiIndex.ToString.Trim()
            rf = RFS.AddFile("deltandx" & RFS.Index & ".htm")
            rf = RFS.AddFile("projectindex.xml")
            rf = RFS.AddFile("sheetndx" & RFS.Index & ".htm")
            rf.AddDependency("projectindex.xml")

            rf = RFS.AddFile("project" & RFS.Index & ".pdf")
            rf.AddDependency("projectindex.xml")

            rf = RFS.AddFile("revision" & RFS.Index & ".pdf")
            rf.AddDependency("deltandx" & RFS.Index & ".htm")

            rf = RFS.AddFile("projectfiles.htm")
        End If

    End Sub

    ''' <summary>
    ''' Returns the largest numeric suffix among the delta index files, never less than 1. For
    ''' example, deltandx04.htm and deltandx11.htm give 11. A suffix with no leading digits reads as
    ''' 0 through Val and so leaves the result at 1.
    ''' </summary>
    Public Function getDeltaIndex(ByVal files() As IO.FileInfo) As Integer
        Dim result As Integer = 1
        Dim numCheck As String = ""
        Dim fi As IO.FileInfo

        For Each fi In files
            ' "deltandx" is 8 characters, so Substring(8) keeps whatever follows it in the base
            ' name. An empty remainder is skipped.
            numCheck = IO.Path.GetFileNameWithoutExtension(fi.Name).Substring(8)
            If Not numCheck = "" Then
                If CInt(Val(numCheck)) > result Then result = CInt(Val(numCheck))
            End If
        Next
        getDeltaIndex = result
    End Function

    ''' <summary>
    ''' Builds the five standard columns for a file row: base name, extension without its dot,
    ''' relative folder, size text and modification date. Callers append the status column. The row
    ''' starts green so later checks can downgrade it.
    ''' </summary>
    Private Function CreateLineItem(fi As IO.FileInfo) As ListViewItem
        Dim lvi As New ListViewItem(IO.Path.GetFileNameWithoutExtension(fi.Name).ToLower)
        Try
            lvi.SubItems.Add(Mid(fi.Extension, 2).ToLower)
        Catch ex As Exception
            lvi.SubItems.Add("")
        End Try
        lvi.SubItems.Add(MakeRelative(fi.DirectoryName, "").ToLower)
        lvi.SubItems.Add(getSize(fi.FullName))
        Dim ModDate As String = getModDate(fi.FullName)
        lvi.SubItems.Add(ModDate)
        lvi.ForeColor = Color.Green

        Return lvi
    End Function

    ''' <summary>
    ''' Turns the color that getSize reports through its second argument into status text appended
    ''' to errMessage, and a row color. Unknown or zero size gives red. Sizes over 100 MB or 200 MB,
    ''' PDF/PS over 30 MB, or PDF/PS under 5 KB give goldenrod. Anything else gives green.
    ''' </summary>
    Friend Function ProcessSize(ByRef errMessage As String, fi As IO.FileInfo) As System.Drawing.Color
        Dim SizeColor As System.Drawing.Color
        Dim size As String = getSize(fi.FullName, SizeColor)
        ProcessSize = Color.Green

        ' getSize's size text "?" separates an unreadable size from a zero-length file, since both
        ' come back as red.
        If SizeColor.Equals(Drawing.Color.Red) Then
            If size = "?" Then
                errMessage &= "File size unknown; "
            Else
                errMessage &= "Zero length file; "
            End If
        End If

        ' If any error message is flagged, set ForeColor to Red.
        If Not errMessage = "" Then
            ProcessSize = Color.Red
        End If

        ' If any size is suspect put it in the error list and flag it Goldenrod.
        If SizeColor.Equals(Drawing.Color.Orange) Then
            ' The size warnings return goldenrod even when errMessage already held text, so this
            ' result takes precedence over the red set just above.
            errMessage &= "File size > 100 MB; "
            ProcessSize = Color.Goldenrod
        ElseIf SizeColor.Equals(Drawing.Color.OrangeRed) Then
            errMessage &= "File size > 200 MB; "
            ProcessSize = Color.Goldenrod
        ElseIf SizeColor.Equals(Drawing.Color.Purple) Then
            errMessage &= "PDF/PS File size > 30 MB; "
            ProcessSize = Color.Goldenrod
        ElseIf SizeColor.Equals(Drawing.Color.Violet) Then
            errMessage &= "PDF/PS File size < 5 KB (Empty?); "
            ProcessSize = Color.Goldenrod
        End If
    End Function

    ''' <summary>
    ''' Checks the digital deliverables. Each group is found by the pattern project-folder-name +
    ''' delimiter + PLANS/SPECS/COMPBOOK + anything + .pdf, searched through all subfolders. Every
    ''' match gets a row with its size and location checks. A group with no match gets one
    ''' placeholder row at the expected path. The function always returns True.
    ''' </summary>
    Private Function RequiredDigitalFiles() As Boolean
        Dim sizeColor As Drawing.Color
        Dim errMessage As String
        Dim lvi As ListViewItem
        Dim Result As Boolean = True
        Dim TotalFiles As Integer = 0
        Dim prjName As String = New IO.DirectoryInfo(ProjectPath).Name

        ' prjName is the last folder name of ProjectPath. With a delimiter of "_" and a folder
        ' named 1234, the pattern is 1234_PLANS*.pdf.
        Dim PlansFiles() As IO.FileInfo = (New IO.DirectoryInfo(ProjectPath)).GetFiles(prjName & My.Settings.PROJ_NAME_DELIMETER & "PLANS*.pdf", IO.SearchOption.AllDirectories)
        TotalFiles += PlansFiles.Count

        Dim SpecsFiles() As IO.FileInfo = (New IO.DirectoryInfo(ProjectPath)).GetFiles(prjName & My.Settings.PROJ_NAME_DELIMETER & "SPECS*.pdf", IO.SearchOption.AllDirectories)
        TotalFiles += SpecsFiles.Count

        Dim CompbookFiles() As IO.FileInfo = (New IO.DirectoryInfo(ProjectPath)).GetFiles(prjName & My.Settings.PROJ_NAME_DELIMETER & "COMPBOOK*.pdf", IO.SearchOption.AllDirectories)
        TotalFiles += CompbookFiles.Count

        sizeColor = Drawing.Color.Red

        Try
            With fmain.ProgressBar1
                .Value = 0
                .Maximum = TotalFiles
                .Visible = True
            End With
        Catch
        End Try

#Region "Plans files"
        If PlansFiles.Count = 0 Then
            ' The placeholder row is built from the path where the file is expected, so the report
            ' shows the name and folder that should exist.
            Dim newPlansFi As New IO.FileInfo(IO.Path.Combine(ProjectPath, prjName & My.Settings.PROJ_NAME_DELIMETER & "PLANS.pdf"))
            lvi = CreateLineItem(newPlansFi)
            lvi.ForeColor = Color.Red
            lvi.SubItems.Add("Not found in root folder; Not found in project.")
            fmain.ListViewRequiredEDFiles.Items.Add(lvi)
        Else
            For Each PlansFi In PlansFiles
                errMessage = ""

                lvi = CreateLineItem(PlansFi)

                Try
                    sizeColor = ProcessSize(errMessage, PlansFi)

                    ' Only folder names are compared, not full paths. A PLANS file passes when its
                    ' parent folder has the same name as the project folder.
                    If Not PlansFi.Directory.Name.ToLower = (New IO.DirectoryInfo(ProjectPath)).Name.ToLower Then
                        lvi.ForeColor = Drawing.Color.Goldenrod
                        errMessage &= "Not in root folder; "
                    End If

                    ' Merges the two checks. A red size wins over everything. Otherwise a
                    ' goldenrod location stays, and a green row takes the size color. For example,
                    ' a 150 MB PLANS file in a subfolder is goldenrod with "File size > 100 MB;
                    ' Not in root folder; ".
                    If lvi.ForeColor = Color.Green OrElse sizeColor = Drawing.Color.Red Then
                        lvi.ForeColor = sizeColor
                    End If

                Catch ex As Exception
                    MsgBox("Error processing required files data for " & PlansFi.Name & ". Reason: " & ex.Message)
                End Try

                If errMessage = "" Then
                    lvi.SubItems.Add("OK")
                Else
                    ' Drops the trailing "; " and ends with a period. "Zero length file; Not in
                    ' root folder; " becomes "Zero length file; Not in root folder.".
                    lvi.SubItems.Add(Mid(errMessage, 1, Len(errMessage) - 2) & ".")
                End If

                fmain.ListViewRequiredEDFiles.Items.Add(lvi)
            Next
        End If
#End Region

#Region "Specs files"
        If SpecsFiles.Count = 0 Then
            ' The expected SPECS location is a "specs" folder under the project. Found files pass
            ' the location check only when their parent folder is named specs, in any case.
            Dim prjPath As String = IO.Path.Combine(ProjectPath, "specs/")
            Dim FName As String = prjName & My.Settings.PROJ_NAME_DELIMETER & "SPECS.pdf"
            Dim newSpecsFi As New IO.FileInfo(IO.Path.Combine(prjPath, FName))

            lvi = CreateLineItem(newSpecsFi)
            lvi.ForeColor = Color.Red
            lvi.SubItems.Add("Not found in Specs folder. Not found in project.")
            fmain.ListViewRequiredEDFiles.Items.Add(lvi)
        Else
            For Each SpecsFi In SpecsFiles
                errMessage = ""

                lvi = CreateLineItem(SpecsFi)

                Try
                    sizeColor = ProcessSize(errMessage, SpecsFi)

                    If Not SpecsFi.Directory.Name.ToLower = "specs" Then
                        lvi.ForeColor = Drawing.Color.Goldenrod
                        errMessage &= "Not in Specs folder; "
                    End If

                    If lvi.ForeColor = Color.Green OrElse sizeColor = Drawing.Color.Red Then
                        lvi.ForeColor = sizeColor
                    End If

                Catch ex As Exception
                    MsgBox("Error processing required files data for " & SpecsFi.Name & ". Reason: " & ex.Message)
                End Try

                If errMessage = "" Then
                    lvi.SubItems.Add("OK")
                Else
                    lvi.SubItems.Add(Mid(errMessage, 1, Len(errMessage) - 2) & ".")
                End If

                fmain.ListViewRequiredEDFiles.Items.Add(lvi)
            Next
        End If
#End Region

#Region "Compbook Files"
        ' A missing COMPBOOK is reported goldenrod, while missing PLANS and SPECS are red.
        If CompbookFiles.Count = 0 Then
            Dim prjPath As String = IO.Path.Combine(ProjectPath, "roadway/")
            Dim FName As String = prjName & My.Settings.PROJ_NAME_DELIMETER & "COMPBOOK.pdf"
            Dim newCompbookFi As New IO.FileInfo(IO.Path.Combine(prjPath, FName))

            lvi = CreateLineItem(newCompbookFi)
            lvi.ForeColor = Color.Goldenrod
            lvi.SubItems.Add("Not found in Roadway folder. Not found in project.")
            fmain.ListViewRequiredEDFiles.Items.Add(lvi)
        Else
            For Each CompbookFi In CompbookFiles
                errMessage = ""

                lvi = CreateLineItem(CompbookFi)

                Try
                    sizeColor = ProcessSize(errMessage, CompbookFi)

                    If Not CompbookFi.Directory.Name.ToLower = "roadway" Then
                        lvi.ForeColor = Drawing.Color.Goldenrod
                        errMessage &= "Not in Roadway folder; "
                    End If

                    If lvi.ForeColor = Color.Green OrElse sizeColor = Drawing.Color.Red Then
                        lvi.ForeColor = sizeColor
                    End If

                Catch ex As Exception
                    MsgBox("Error processing required files data for " & CompbookFi.Name & ". Reason: " & ex.Message)
                End Try

                If errMessage = "" Then
                    lvi.SubItems.Add("OK")
                Else
                    lvi.SubItems.Add(Mid(errMessage, 1, Len(errMessage) - 2) & ".")
                End If

                fmain.ListViewRequiredEDFiles.Items.Add(lvi)
            Next
        End If
#End Region

        Try
            With fmain.ProgressBar1
                .Value = 0
                .Maximum = TotalFiles
                .Visible = True
            End With
        Catch
        End Try

        ' Column 4 is the modification date, the fifth column built for each row.
        SortListview(fmain.ListViewRequiredEDFiles, 4, SortOrder.Ascending)
        fmain.ProgressBar1.Visible = False
        fmain.LoadComments(fmain.ListViewRequiredEDFiles)
        Return Result
    End Function

    ''' <summary>
    ''' Checks each file in RFS under the project root, then lists any copy of a required name found
    ''' in another folder. Missing files and missing dependencies are red. Files with newer
    ''' dependencies are goldenrod. The project and revision PDFs turn red when a sheet image or
    ''' revised file is newer or missing. The function always returns True.
    ''' </summary>
    Private Function RequiredEDFiles() As Boolean
        Dim RequiredFilesOK As Boolean = True

        LoadEDClassicRequiredFiles()

        Try
            With fmain.ProgressBar1
                .Value = 0
                .Maximum = RFS.Count
                .Visible = True
            End With
        Catch
        End Try

        Dim projName As String = "project.pdf"
        Dim revName As String = "revision.pdf"

        ' The names compared against must match those LoadEDClassicRequiredFiles put into RFS,
        ' which carry the index suffix in the delta case.
        If Not RFS.Index = "0" Then
            projName = "project" & RFS.Index & ".pdf"
            revName = "revision" & RFS.Index & ".pdf"
        End If

        For Each rf In RFS.f
            Try
                fmain.ProgressBar1.Value += 1
            Catch
            End Try

            Dim errMessage As String = ""
            ' Required files are looked for only directly under ProjectPath. Copies elsewhere are
            ' handled by the non-standard location pass below.
            Dim fi As New IO.FileInfo(IO.Path.Combine(ProjectPath, rf.Name))
            Dim depFi As IO.FileInfo
            Dim lvi As New ListViewItem(IO.Path.GetFileNameWithoutExtension(fi.Name).ToLower)
            Try
                lvi.SubItems.Add(Mid(fi.Extension, 2).ToLower)
            Catch ex As Exception
                lvi.SubItems.Add("")
            End Try
            lvi.SubItems.Add(MakeRelative(fi.DirectoryName, "").ToLower)
            lvi.SubItems.Add(getSize(fi.FullName))

            Dim ModDate As String = getModDate(fi.FullName)

            lvi.SubItems.Add(ModDate)
            lvi.ForeColor = Color.Green

            ' A missing file skips every other check, so its row carries only this one reason.
            If Not fi.Exists Then
                errMessage &= "Not found on disk; "
                lvi.ForeColor = Color.Red
            Else
                Try
                    ' Each dependency is resolved under ProjectPath. A missing dependency sets red
                    ' regardless of the current color. A newer one only moves green to goldenrod,
                    ' so an earlier red is kept.
                    If Not (rf.Dependencies Is Nothing) Then
                        For Each d As String In rf.Dependencies
                            depFi = New IO.FileInfo(IO.Path.Combine(ProjectPath, d))

                            If depFi.Exists Then
                                ' For example, if projectindex.xml was saved after project.pdf,
                                ' project.pdf gets "Depends on younger file" with the XML's full
                                ' path.
                                If depFi.LastWriteTime > fi.LastWriteTime Then
                                    errMessage &= "Depends on younger file, " & depFi.FullName & "; "
                                    If lvi.ForeColor.Equals(Color.Green) Then
                                        lvi.ForeColor = Color.Goldenrod
                                    End If
                                End If
                            Else
                                errMessage &= "Depends on missing file, " & depFi.FullName & "; "
                                lvi.ForeColor = Color.Red
                            End If
                        Next
                    End If

                    Try
                        Dim filePath As String = ""
                        Dim sfi As IO.FileInfo

                        ' Runs only for the project PDF that is not already red. It compares the
                        ' PDF's time with every sheet image listed in fcProject. The first image
                        ' that is newer or missing adds one message, turns the row red and ends
                        ' the scan through Exit Try.
                        If rf.Name = projName Then
                            If Not lvi.ForeColor.Equals(Color.Red) Then
                                Dim FirstRun As Boolean = True
                                For Each FileSheet In fcProject.FileSheetInfo

                                    For Each SheetInfo In FileSheet.SheetInfo
                                        filePath = IO.Path.Combine(ProjectPath, SheetInfo.Postscript)
                                        sfi = New IO.FileInfo(filePath)

                                        If sfi.Exists Then
                                            If sfi.LastWriteTime > fi.LastWriteTime Then
                                                If FirstRun Then
                                                    FirstRun = False
                                                    errMessage &= "At least one sheet image file is younger; "
                                                    lvi.ForeColor = Color.Red
                                                End If
                                                ' Exit Try leaves only this inner Try, so the
                                                ' revision check and status text below still run.
                                                Exit Try
                                            End If
                                        Else
                                            If FirstRun Then
                                                FirstRun = False
                                                errMessage &= "At least one image file not found on disk, the first is: " & IO.Path.GetFullPath(sfi.FullName) & "; "
                                                lvi.ForeColor = Color.Red
                                            End If
                                            Exit Try
                                        End If
                                    Next

                                Next
                            End If
                        End If
                    Catch ex As Exception
                        Throw ex
                    End Try

                    Try
                        If rf.Name = revName Then
                            If Not lvi.ForeColor.Equals(Color.Red) Then
                                Dim FirstRun As Boolean = True
                                ' The revision PDF is compared with the files listed in the delta
                                ' index's embedded XML. The first newer or missing file marks it
                                ' red in the same way as the sheet-image check.
                                Dim file_names As String() = ProcessRevisionData(IO.Path.Combine(ProjectPath, "deltandx" & RFS.Index & ".htm"))
                                For Each file_name In file_names
                                    Dim at_file As IO.FileInfo = New IO.FileInfo(file_name)
                                    If at_file.Exists Then
                                        If at_file.LastWriteTime > fi.LastWriteTime Then
                                            If FirstRun Then
                                                FirstRun = False
                                                errMessage &= "At least one sheet image file is younger; "
                                                lvi.ForeColor = Color.Red
                                            End If
                                            Exit Try
                                        End If
                                    Else
                                        If FirstRun Then
                                            FirstRun = False
                                            errMessage &= "At least one image file not found on disk, the first is: " & IO.Path.GetFullPath(at_file.FullName) & "; "
                                            lvi.ForeColor = Color.Red
                                        End If
                                        Exit Try
                                    End If
                                Next
                            End If
                        End If
                    Catch ex As Exception
                        Throw ex
                    End Try

                Catch ex As Exception
                    MsgBox("Error processing required files data for " & rf.Name & ". Reason: " & ex.Message)

                End Try
            End If

            ' Status is "OK" when no reason was added. Otherwise the reasons are joined and end in
            ' a period, as in the digital check.
            If errMessage = "" Then
                lvi.SubItems.Add("OK")
            Else
                lvi.SubItems.Add(Mid(errMessage, 1, Len(errMessage) - 2) & ".")
            End If

            fmain.ListViewRequiredEDFiles.Items.Add(lvi)

        Next

        SortListview(fmain.ListViewRequiredEDFiles, 4, SortOrder.Ascending)

        ' Check for non-standard file locations
        Try
            With fmain.ProgressBar1
                .Value = 0
                .Maximum = slAllProjectFiles.Count
                .Visible = True
            End With
        Catch
        End Try

        ' Second pass over every project file. A file whose name matches a required name
        ' case-insensitively, but whose folder differs from ProjectPath, gets its own red
        ' "Non-Standard location" row.
        For Each de As DictionaryEntry In slAllProjectFiles
            Try
                fmain.ProgressBar1.Value += 1
            Catch
            End Try

            Dim fi As New IO.FileInfo(de.Key.ToString)

            For Each rf In RFS.f
                If rf.Name.ToLower = fi.Name.ToLower And Not AppendSlash(fi.DirectoryName).ToLower = ProjectPath.ToLower Then
                    Dim lvi As New ListViewItem(IO.Path.GetFileNameWithoutExtension(fi.Name).ToLower)
                    Try
                        lvi.SubItems.Add(Mid(fi.Extension, 2).ToLower)
                    Catch ex As Exception
                        lvi.SubItems.Add("")
                    End Try
                    lvi.SubItems.Add(MakeRelative(fi.DirectoryName, ""))
                    lvi.SubItems.Add(getSize(fi.FullName))
                    lvi.SubItems.Add(getModDate(fi.FullName))
                    lvi.ForeColor = Color.Red
                    lvi.SubItems.Add("File in Non-Standard location.")
                    fmain.ListViewRequiredEDFiles.Items.Add(lvi)
                End If
            Next
        Next

        fmain.ProgressBar1.Visible = False
        fmain.LoadComments(fmain.ListViewRequiredEDFiles)

        Return RequiredFilesOK

    End Function

    ''' <summary>
    ''' Extracts the delta index's embedded XML to a temporary file, deserializes it and returns the
    ''' full paths of the listed files that exist on disk. Deleted and signatory entries are
    ''' skipped, and files that do not exist are left out. When the XML cannot be read or has no
    ''' file list, a message is shown and an empty array is returned.
    ''' </summary>
    Private Function ProcessRevisionData(ByVal fspec As String) As String()
        Dim result As Boolean = True
        Dim at_file As IO.FileInfo
        Dim fix_file_bug_limiter As Integer = 0
        Dim DeltaNDX_file As String = ""
        Dim file_names As String()
        ' ReDim to -1 makes a zero-length array, so callers can loop over the result without a
        ' null check.
        ReDim file_names(-1)

#Region " Create the temp Xml in order to read in the filenames data from XML file "
        ' WriteDeltaXML writes to the same temporary Delta.xml path read just below, so the two
        ' paths must stay in step.
        WriteDeltaXML(fspec)
        Dim deltanid As New DeltaNDXXML()
        Dim strDeltaNDX As String
        strDeltaNDX = IO.Path.GetTempPath() & "Delta.xml"
        deltanid = DeltaNDXXML.Read(strDeltaNDX)
#End Region

        If Not deltanid Is Nothing Then
            If Not deltanid.Files Is Nothing Then
                Dim df As DeltaNDXXMLFilesFile

#Region " Add filenames to ListView "
                For Each df In deltanid.Files
                    '#1 Some ActionType values (deleted file) do not have path attribute.
                    If df.Type.ToLower = "deleted file" Then Continue For

                    '#2 Some ActionType values (signatory file) do not have correct paths in their path attribute.
                    If df.Type.ToLower = "signatory file" Then Continue For

                    ' Each entry's path attribute is taken as relative to ProjectPath and joined
                    ' with its name and extension. FullName then normalizes it to an absolute
                    ' path.
                    DeltaNDX_file = IO.Path.Combine(ProjectPath, df.Path & "\" & df.Name & "." & df.Extension)
                    at_file = New IO.FileInfo(DeltaNDX_file)
                    DeltaNDX_file = at_file.FullName
                    If at_file.Exists Then
                        ' The array grows by one for each existing file, and fix_file_bug_limiter
                        ' holds the count filled so far.
                        ReDim Preserve file_names(fix_file_bug_limiter)
                        file_names(fix_file_bug_limiter) = DeltaNDX_file
                        fix_file_bug_limiter += 1
                    Else
                        result = False
                    End If
                Next
#End Region

            Else
                MsgBox("No revised file data found in DeltaNDX.  Format may not be correct. Check XML data in DeltaNDX.htm")
            End If
        Else
            MsgBox("DeltaNDX is not in correct format. Check XML data in DeltaNDX.htm")
        End If

        Return file_names

    End Function

    ''' <summary>
    ''' Copies the lines between an opening &lt;xml&gt; or &lt;xml ...&gt; line and the closing
    ''' &lt;/xml&gt; line of the delta index into a temporary Delta.xml, wrapped in a DeltaNDXXML
    ''' root. The marker lines themselves are not copied. Failures show a message and return False.
    ''' </summary>
    Private Function WriteDeltaXML(ByVal Delta As String) As Boolean
        Dim result As Boolean = True
        Try
            Dim textOutC As IO.StreamWriter = New IO.StreamWriter(IO.Path.GetTempPath() & "Delta.xml")
            textOutC.WriteLine("<?xml version=""1.0"" encoding=""utf-8""?>")
            textOutC.WriteLine("<DeltaNDXXML xmlns:xsd=""http://www.w3.org/2001/XMLSchema"" xmlns:xsi=""http://www.w3.org/2001/XMLSchema-instance"">")
            Try
                Dim textInC As IO.StreamReader = New IO.StreamReader(Delta)
                Dim strDelta As String = ""
                Dim strDeltaNDX As String = ""
                ' The first loop only skips lines up to and including the one holding the opening
                ' tag, matched case-insensitively.
                While textInC.Peek >= 0
                    strDelta = textInC.ReadLine
                    If InStr(strDelta, "<xml ", CompareMethod.Text) > 0 OrElse InStr(strDelta, "<xml>", CompareMethod.Text) > 0 Then
                        Exit While
                    End If
                End While
                ' Copies each following line as-is until the closing tag. If no closing tag is
                ' found, everything to the end of the file is copied.
                While textInC.Peek >= 0
                    strDeltaNDX = textInC.ReadLine
                    If InStr(strDeltaNDX, "</xml>", CompareMethod.Text) > 0 Then
                        Exit While
                    Else
                        textOutC.WriteLine(strDeltaNDX)
                    End If
                End While
                ' The root element is closed even when the body is empty, so the temporary file is
                ' still well-formed.
                textOutC.WriteLine("</DeltaNDXXML>")
                textInC.Close()
            Catch ex As Exception
                MsgBox("Writing/Reading DeltaNDX XML data to temporary file," & Delta & " - " & ex.Message)
                result = False
            End Try
            textOutC.Close()
        Catch ex As Exception
            MsgBox("Opening temporary file, " & IO.Path.GetTempPath() & "Delta.xml - " & ex.Message)
            result = False
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Walks every project file, then marks duplicates. Each existing file gets a row in both All
    ''' duplicate lists through LoadDuplicateLists, plus a miscellaneous row by extension. Files
    ''' sharing a name.extension, or sharing a hash, are colored and copied into the filtered
    ''' duplicate lists. Last, the duplicate and miscellaneous lists are sorted.
    ''' </summary>
    Private Function ProcessFiles() As Boolean
        Dim prForeColor As Boolean = True
        Dim prSizeColor As Boolean = True

        ' With no project files there is nothing to process, and the load is reported as failed.
        If slAllProjectFiles.Count < 1 Then Return False

        Try
            With fmain.ProgressBar1
                .Value = 0
                .Maximum = slAllProjectFiles.Count
                .Visible = True
            End With
        Catch
        End Try

        ' The keys are copied into an array because the loop writes new hash values back into
        ' slAllProjectFiles. Iterating the array avoids enumerating the list being changed.
        Dim prFilesKL(slAllProjectFiles.Count - 1) As String

        Try
            slAllProjectFiles.GetKeyList.CopyTo(prFilesKL, 0)
        Catch ex As Exception
            MsgBox("Error copying Project Files list to temporary array. Reason: " & ex.Message)
            Return False
        End Try

        Try
            For Each f In prFilesKL
                Try
                    fmain.ProgressBar1.Value += 1
                Catch
                End Try

                Try
                    Dim fi As New IO.FileInfo(f)
                    ' The value stored per file is its SHA-1 text, or the placeholder "SHA-1 not
                    ' computed" that tells LoadDuplicateLists to compute it.
                    Dim SHA1 As String = slAllProjectFiles(f).ToString

                    Application.DoEvents()
                    ' Checked after DoEvents so a stop request made during the UI pump ends the
                    ' walk at once.
                    If StopProcessing Then Return False

                    If fi.Exists Then
                        Try
                            fAbort.CaptionText = "Folder - " & fi.DirectoryName.ToLower
                        Catch
                        End Try

                        fmain.StatusBar1.Text = "Processing - " & fi.Name.ToLower

                        InValidName(Nothing, fi.FullName, False)

                        ' The hash LoadDuplicateLists used, or computed, is written back so it is
                        ' not computed again.
                        slAllProjectFiles(f) = LoadDuplicateLists(SHA1, fmain.ListViewDuplicateFileNamesAll, fmain.ListViewDuplicateFileDataAll, fi)

                        LoadMiscellaneous(fi)

                    Else
                        ' prForeColor and prSizeColor work as show-once flags, so each kind of
                        ' message appears at most once per run however many files hit it.
                        If prForeColor Then
                            MsgBox("Project file(s) on disk is missing, you should restart application. Results may not be complete.", MsgBoxStyle.Information)
                            prForeColor = False
                        End If
                    End If
                Catch ex As Exception
                    If prSizeColor Then
                        MsgBox("Unexpected error. Please report. Reason: " & ex.Message, MsgBoxStyle.Information)
                        prSizeColor = False
                    End If
                End Try

            Next
        Catch ex As Exception
            MsgBox("Cannot loop, please report this error. Reason: " & ex.Message)
        End Try

        Dim FileNames As New SortedList
        Dim FileData As New SortedList

#Region "Dulicate Filenames"
        fmain.StatusBar1.Text = "Processing duplicate file names."

        Try
            fmain.ProgressBar1.Value = 0
            fmain.ProgressBar1.Maximum = fmain.ListViewDuplicateFileNamesAll.Items.Count
        Catch
        End Try

        Dim key As String = ""

        ' Rows are still in insertion order here, so item.Index matches the index stored in
        ' FileNames.
        For Each item As ListViewItem In fmain.ListViewDuplicateFileNamesAll.Items
            Try
                fmain.ProgressBar1.Value += 1
            Catch
            End Try

            If StopProcessing Then Return False

            Dim itemExt As String = item.SubItems(1).Text.ToLower

            ' Files with these extensions are never reported as duplicate names. They stay green
            ' and are left out of FileNames.
            Select Case itemExt.ToLower
                Case "suf", "plt", "tbl", "pro", "rtf", "log"
                    item.ForeColor = System.Drawing.Color.Green
                    Continue For

                Case Else
            End Select

            Try
                item.ForeColor = System.Drawing.Color.Green
                key = item.SubItems(0).Text & "." & item.SubItems(1).Text
                ' SortedList.Add throws on an existing key, and the Catch below is what handles a
                ' duplicate name.
                FileNames.Add(key, item.Index)
            Catch
                Select Case item.SubItems(1).Text.ToLower
                    Case "dgn", "plg", "shg"
                        item.ForeColor = Color.Red

                    Case Else
                        item.ForeColor = Color.Goldenrod

                End Select

                ' Looks up the first row that had this name.extension. For example, two plan.dgn
                ' files in different folders both end up red and both are copied to the filtered
                ' list.
                Dim fItem As ListViewItem = fmain.ListViewDuplicateFileNamesAll.Items.Item(CInt(FileNames(key)))

                ' The first row is copied only while it is still green, so with three or more
                ' duplicates it appears once and each later duplicate adds just itself.
                If fItem.ForeColor.Equals(Color.Green) Then
                    Select Case fItem.SubItems(1).Text.ToLower
                        Case "dgn", "plg", "shg"
                            fItem.ForeColor = Color.Red

                        Case Else
                            fItem.ForeColor = Color.Goldenrod

                    End Select

                    fmain.ListViewDuplicateFileNames.Items.Add(CType(fItem.Clone, ListViewItem))
                End If
                fmain.ListViewDuplicateFileNames.Items.Add(CType(item.Clone, ListViewItem))
            End Try

        Next
#End Region

#Region "Duplicate Data"
        fmain.StatusBar1.Text = "Processing duplicate file data."

        Dim lvi As ListViewItem
        Try
            fmain.ProgressBar1.Value = 0
            fmain.ProgressBar1.Maximum = fmain.ListViewDuplicateFileDataAll.Items.Count
        Catch
        End Try
        ' Same scheme as the names pass, keyed on column 5, the hash column from
        ' LoadDuplicateLists. Contains is used here instead of a caught Add.
        For Each item As ListViewItem In fmain.ListViewDuplicateFileDataAll.Items
            Try
                fmain.ProgressBar1.Value += 1
            Catch
            End Try

            If StopProcessing Then Return False

            Select Case item.SubItems(1).Text.ToLower
                Case "suf", "plt", "tbl", "pro", "rtf", "log"
                    item.ForeColor = Color.Green
                    Continue For

                Case Else
            End Select

            item.ForeColor = Color.Green

            If Not FileData.Contains(item.SubItems(5).Text) Then
                FileData.Add(item.SubItems(5).Text, item.Index)
            Else
                Select Case item.SubItems(1).Text.ToLower
                    Case "dgn", "plg", "shg"
                        item.ForeColor = Color.Red

                    Case Else
                        item.ForeColor = Color.Goldenrod

                End Select

                ' Looks up the first row seen with this hash. It is copied to the filtered list
                ' only once, while still green.
                lvi = fmain.ListViewDuplicateFileDataAll.Items(CInt(FileData(item.SubItems(5).Text)))
                If lvi.ForeColor.Equals(Color.Green) Then
                    Select Case lvi.SubItems(1).Text.ToLower
                        Case "dgn", "plg", "shg"
                            lvi.ForeColor = Color.Red

                        Case Else
                            lvi.ForeColor = Color.Goldenrod

                    End Select
                    fmain.ListViewDuplicateFileData.Items.Add(CType(lvi.Clone, ListViewItem))
                End If
                fmain.ListViewDuplicateFileData.Items.Add(CType(item.Clone, ListViewItem))
            End If
        Next
#End Region

        Dim lv As ListView = fmain.ListViewDuplicateFileNames

        ' The sort columns are found by header text rather than fixed positions.
        Dim sortCol As Integer = GetHeaderIndex(lv, "file name")

        SortListview(lv, sortCol, SortOrder.Ascending)
        SortListview(fmain.ListViewDuplicateFileNamesAll, sortCol, SortOrder.Ascending)

        lv = fmain.ListViewDuplicateFileData

        sortCol = GetHeaderIndex(lv, "sha")

        SortListview(lv, sortCol, SortOrder.Ascending)
        SortListview(fmain.ListViewDuplicateFileDataAll, sortCol, SortOrder.Ascending)

        lv = fmain.ListViewMiscellaneous

        sortCol = GetHeaderIndex(lv, "status")

        ' The miscellaneous list is sorted on its status column in descending order.
        SortListview(lv, sortCol, SortOrder.Descending)

        Return True
    End Function

    ''' <summary>
    ''' Returns the index of the first column whose header contains name, ignoring case, or 0 when
    ''' no header matches.
    ''' </summary>
    Private Function GetHeaderIndex(lv As System.Windows.Forms.ListView, name As String) As Integer

        For Each col As System.Windows.Forms.ColumnHeader In lv.Columns
            If InStr(1, col.Text, name, CompareMethod.Text) Then
                Return col.Index
            End If
        Next
        Return 0

    End Function

    ''' <summary>
    ''' Adds a miscellaneous row for listed extensions only, and other files are ignored. .gpk and
    ''' .prj files get content-based status. The other listed types are added green with status
    ''' "OK".
    ''' </summary>
    Private Sub LoadMiscellaneous(fi As IO.FileInfo)
        Dim Ext As String = fi.Extension

        Select Case Ext.ToLower
            Case ".dwg"
                LoadListViewItem(fi, Color.Green)

            Case ".gen"
                LoadListViewItem(fi, Color.Green)

            Case ".x", ".xsc", ".tin"
                LoadListViewItem(fi, Color.Green)

            Case ".inp", ".dat"
                LoadListViewItem(fi, Color.Green)

            Case ".gdf"
                LoadListViewItem(fi, Color.Green)

            Case ".gen"
                LoadListViewItem(fi, Color.Green)

            Case ".gpk"
                LoadListViewItemGPK(fi)

            Case ".prj"
                LoadListViewItemPRJ(fi)

        End Select
    End Sub

    ''' <summary>
    ''' Status comes from the first non-blank line of the file. Text starting "err" is red, "Data
    ''' type was not determined." is goldenrod, and a recognized type is green.
    ''' </summary>
    Private Sub LoadListViewItemPRJ(fi As IO.FileInfo)

        Try
            Dim lvi As New ListViewItem(IO.Path.GetFileNameWithoutExtension(fi.Name).ToLower)
            Try
                lvi.SubItems.Add(Mid(fi.Extension, 2).ToLower)
            Catch ex As Exception
                lvi.SubItems.Add("")
            End Try
            lvi.SubItems.Add(MakeRelative(fi.DirectoryName, "").ToLower)
            lvi.SubItems.Add(getSize(fi.FullName))
            lvi.SubItems.Add(getModDate(fi.FullName))

            ' Any failure while building the row drops the row without a message.
            Dim status As String = IdentifyPRJDataType(fi.FullName)
            lvi.SubItems.Add(status)
            If Mid(status.ToLower, 1, 3) = "err" Then
                lvi.ForeColor = Color.Red
            ElseIf Mid(status.ToLower, 1, 4) = "data" Then
                lvi.ForeColor = Color.Goldenrod
            Else
                lvi.ForeColor = Color.Green
            End If
            fmain.ListViewMiscellaneous.Items.Add(lvi)
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Classifies a .prj file by its first non-blank line, checked in order: exactly "[id]", then
    ''' any colon, then ".prj". A line such as "c:\jobs\road.prj" therefore counts as CAICE. Any
    ''' other first line ends the search as undetermined.
    ''' </summary>
    Private Function IdentifyPRJDataType(fspec As String) As String
        Dim result As String = "Data type was not determined."
        Dim sline As String

        Try
            Dim sReader As New IO.StreamReader(fspec)
            Try
                Do
                    ' On an empty file, ReadLine returns Nothing and Trim throws. The result is
                    ' then an "Error parsing data" status, which shows red.
                    sline = sReader.ReadLine.Trim.ToLower
                    If sline = "" Then
                        Continue Do
                    ElseIf sline = "[id]" Then
                        result = "Descartes data."
                        Exit Do
                    ElseIf InStr(sline, ":") Then
                        result = "CAICE data."
                        Exit Do
                    ElseIf InStr(sline, ".prj") Then
                        result = "Geopak data."
                        Exit Do
                    Else
                        result = "Data type was not determined."
                        Exit Do
                    End If
                Loop Until sReader.Peek = -1
            Catch ex As Exception
                result = "Error parsing data. Reason: " & ex.Message
            Finally
                sReader.Close()
            End Try
        Catch ex As Exception
            result = "Error reading data. Reason: " & ex.Message
        End Try

        Return result
    End Function


    ''' <summary>
    ''' fi.Length is read outside any Try. ProcessFiles calls this only after fi.Exists has been
    ''' checked.
    ''' </summary>
    Private Sub LoadListViewItemGPK(fi As IO.FileInfo)
        Dim lvi As New ListViewItem(IO.Path.GetFileNameWithoutExtension(fi.Name).ToLower)
        Dim foreColor As Drawing.Color
        Dim size As Long = 0

        foreColor = Color.Green

        Try
            lvi.SubItems.Add(Mid(fi.Extension, 2).ToLower)
        Catch ex As Exception
            lvi.SubItems.Add("")
        End Try
        lvi.SubItems.Add(MakeRelative(fi.DirectoryName, "").ToLower)

        ' A database of 4096 bytes or less is flagged red as possibly empty.
        If fi.Length <= 4096 Then
            foreColor = Color.Red
        End If

        lvi.SubItems.Add(getSize(fi.FullName))
        lvi.SubItems.Add(getModDate(fi.FullName))
        If foreColor.Equals(Color.Green) Then
            lvi.SubItems.Add("OK")
        Else
            lvi.SubItems.Add("GPK database may be empty.")
        End If
        lvi.ForeColor = foreColor
        fmain.ListViewMiscellaneous.Items.Add(lvi)
    End Sub

    ''' <summary>
    ''' The status text follows the given color: green gives "OK", and any other color gives
    ''' "Non-Standard file type".
    ''' </summary>
    Private Sub LoadListViewItem(fi As IO.FileInfo, SetColor As Drawing.Color)

        Dim lvi As New ListViewItem(IO.Path.GetFileNameWithoutExtension(fi.Name).ToLower)
        Try
            lvi.SubItems.Add(Mid(fi.Extension, 2).ToLower)
        Catch ex As Exception
            lvi.SubItems.Add("")
        End Try
        lvi.SubItems.Add(MakeRelative(fi.DirectoryName, "").ToLower)
        lvi.SubItems.Add(getSize(fi.FullName))
        lvi.SubItems.Add(getModDate(fi.FullName))
        If SetColor.Equals(Color.Green) Then
            lvi.SubItems.Add("OK")
        Else
            lvi.SubItems.Add("Non-Standard file type")
        End If
        lvi.ForeColor = SetColor
        fmain.ListViewMiscellaneous.Items.Add(lvi)

    End Sub

    ''' <summary>
    ''' Adds the same file row, with a hash column, to both lists and returns the hash used. A
    ''' passed-in hash is reused, and the placeholder triggers GetSHA. If GetSHA fails, the
    ''' placeholder stays. Any other failure while building the row leaves both lists unchanged, but
    ''' the hash is still returned.
    ''' </summary>
    Private Function LoadDuplicateLists(SHA1 As String, lv1 As ListView, lv2 As ListView, fi As IO.FileInfo) As String
        Dim usedSHA As String = "SHA-1 not computed"

        Dim lvi As New ListViewItem(IO.Path.GetFileNameWithoutExtension(fi.Name).ToLower)
        Try
            Try
                lvi.SubItems.Add(Mid(fi.Extension, 2).ToLower)
            Catch ex As Exception
                lvi.SubItems.Add("")
            End Try
            lvi.SubItems.Add(MakeRelative(fi.DirectoryName, "").ToLower)
            lvi.SubItems.Add(getSize(fi.FullName))
            lvi.SubItems.Add(getModDate(fi.FullName))
            If SHA1 = "SHA-1 not computed" Then
                Try
                    usedSHA = GetSHA(fi)
                Catch
                End Try
            Else
                usedSHA = SHA1
            End If

            Dim relPath As String = MakeRelative(fi.FullName, "")

            ' Files whose relative path begins with .\3ddeliverables get "-3D" added to their
            ' hash. They can then match only other files in that folder tree in the duplicate-data
            ' pass.
            If Left(relPath.ToLower, 16) = ".\3ddeliverables" Then
                usedSHA &= "-3D"
            End If

            ' This sixth column, index 5, is the key the duplicate-data pass groups on.
            lvi.SubItems.Add(usedSHA)
            lv1.Items.Add(lvi)
            lv2.Items.Add(CType(lvi.Clone, ListViewItem))
        Catch ex As Exception
        End Try

        Return usedSHA
    End Function

#End Region

#End Region

End Module
