' Checks a project's `_meta_info` folder by loading `manifest.xml`, loading the signature files it
' lists, and then cross-checking four sources against each other: manifest entries, signature
' entries, the files on disk in `slAllProjectFiles`, and the sheets in the project index. Every
' comparison keys on a lowercased full path and compares SHA-1 strings. Each check fills a pair of
' ListViews: the "All" view gets every row and the other gets only flagged rows, colored green for
' OK, goldenrod for a warning and red for an error. `ProcessManifestFile` fills `slManifestFiles`,
' and `ProcessSignatureFiles` fills `slSignatoryFiles` and `slIndexFiles`. The later checks read
' those lists, so `LoadPeddsFiles` must run the steps in its fixed order.
Option Strict On
Option Explicit On
Imports QCStandards
Imports System.IO

Module modPeddsFiles
    ''' <summary>
    ''' Replaced by `LoadManifestFile`. `ProcessManifestFile` reads its `Project_Files`, and
    ''' `LoadSignatureFiles` reads its `Header.Signature_Files`, so both see whichever manifest was
    ''' loaded last.
    ''' </summary>
    Private Manifest As New Manifest
    ''' <summary>
    ''' Holds `SignatureFile` objects and is rebuilt by each `LoadSignatureFiles` call. The
    ''' manifest-listed signatures come first, then any added from unlisted `.pwd` files.
    ''' </summary>
    Friend Signatures As New ArrayList
    ''' <summary>
    ''' Used only to call `Read` for each signature file that is loaded.
    ''' </summary>
    Private Signature As New Signature
    ''' <summary>
    ''' Maps each manifest entry's lowercased full path to its manifest SHA-1 string. `Add` rejects
    ''' a second copy of a path, which is how duplicate manifest entries are detected.
    ''' </summary>
    Private slManifestFiles As New SortedList
    ''' <summary>
    ''' Maps each file named in any signature, as a lowercased full path, to the SHA-1 from the
    ''' first signature that lists it. Later listings of the same path are dropped.
    ''' </summary>
    Private slSignatoryFiles As New SortedList
    ''' <summary>
    ''' Postscript specs from the project index, trimmed and lowercased. Only the keys are used; the
    ''' value is always "1".
    ''' </summary>
    Private slIndexFiles As New SortedList
    ''' <summary>
    ''' `ProcessSignatureFiles` tests whether a row's message starts with this text to choose
    ''' goldenrod over red. That happens only when the index warning is the first problem appended
    ''' for that row.
    ''' </summary>
    Private Const _NOT_IN_INDEX_ As String = "Not in ProjectIndex.xml, but in "

    ''' <summary>
    ''' Runs the whole check sequence and returns True only if every step succeeded. A failing step
    ''' sets the result to False but the later steps still run, so all lists get filled as far as
    ''' possible.
    ''' </summary>
    Friend Function LoadPeddsFiles() As Boolean
        LoadPeddsFiles = True
        Dim sigdone As Integer = 0
        ' Lets pending UI messages run before the lists are emptied.
        Application.DoEvents()
        ' All ten views are cleared so that a second run does not append to the rows from the
        ' previous one.
        fmain.ListViewPedds.Items.Clear()
        fmain.ListViewPeddsAll.Items.Clear()
        fmain.ListViewSignatureFiles.Items.Clear()
        fmain.ListViewSignatureFilesAll.Items.Clear()
        fmain.ListViewDiskFiles.Items.Clear()
        fmain.ListViewDiskFilesAll.Items.Clear()
        fmain.ListViewIndexFiles.Items.Clear()
        fmain.ListViewIndexFilesAll.Items.Clear()
        fmain.ListViewNotSignedSealed.Items.Clear()
        fmain.ListViewNotSignedSealedAll.Items.Clear()

        Try
            ' See if the project has a _meta_info folder
            Dim dimeta As New DirectoryInfo(ProjectPath & "\_meta_info")
            If dimeta.Exists Then
                ' Yes - now see if it contains a manifest file
                Dim fimanifest As New FileInfo(ProjectPath & "\_meta_info\manifest.xml")
                If fimanifest.Exists Then
                    fmain.StatusBar1.Text = "Loading Pedds manifest file."
                    Application.DoEvents()
                    ' Use xml serialization to load the manifest data from file
                    If LoadManifestFile(fimanifest) Then
                        fmain.Cursor = Cursors.WaitCursor
                        Try
                            fAbort = New frmAbort
                            ' Centers the abort dialog on the main form. For example, with `fmain`
                            ' Left = 100, Width = 800 and a dialog Width of 300, x = 100 + 400 −
                            ' 150 = 350. Any failure to show it is ignored.
                            fAbort.Show(fmain.Left + CInt(fmain.Width / 2) - CInt(fAbort.Width / 2), _
                                        fmain.Top + CInt(fmain.Height / 2) - CInt(fAbort.Height / 2), _
                                        AppName, "Processing Pedds files...")
                        Catch
                        End Try
                        ' Load the signature files listed in the manifest file.
                        fmain.StatusBar1.Text = "Loading Pedds signature file(s)."
                        Application.DoEvents()
                        ' `sigdone` is the number of signature files loaded. When it is zero, the
                        ' signature and not-signed checks are skipped, but the manifest, disk and
                        ' index checks still run.
                        sigdone = LoadSignatureFiles(dimeta)
                        If sigdone < 1 Then
                            fmain.StatusBar1.Text = "Error reading Pedds signature file(s)."
                            MsgBox("No Pedds signature files read from  """ & _
                                   ProjectPath & "\_meta_info\"".", _
                                   MsgBoxStyle.OkOnly)
                            LoadPeddsFiles = False
                        End If
                        ' `ProcessManifestFile` must come before the other checks because it
                        ' builds `slManifestFiles`, which they all look up.
                        fmain.StatusBar1.Text = ("Processing Pedds manifest secured files.")
                        Application.DoEvents()
                        ' See if everything listed in the manifest file
                        ' is actually there, and appears to be unaltered.
                        If Not ProcessManifestFile() Then LoadPeddsFiles = False
                        ' See what each of the signature signs and seals
                        If sigdone > 0 Then
                            ' Also fills `slSignatoryFiles` and `slIndexFiles`, which
                            ' `ProcessNonSignatoryFiles` and `ProcessIndexFiles` read afterwards.
                            If Not ProcessSignatureFiles(fcProject) Then
                                LoadPeddsFiles = False
                            End If
                        End If
                        ' Check the project disk files against the manifest.
                        fmain.StatusBar1.Text = "Processing Project Disk files."
                        Application.DoEvents()
                        ' Walks every file in `slAllProjectFiles` and flags those missing from the
                        ' manifest or differing from its SHA.
                        If Not ProcessDiskFiles() Then
                            LoadPeddsFiles = False
                        End If

                        ' Now see if every file in the manifest ended up signed or sealed
                        fmain.StatusBar1.Text = "Processing Extended Pedds files."
                        If sigdone > 0 Then
                            ' Needs `slSignatoryFiles` from `ProcessSignatureFiles`, which is why
                            ' it shares the same `sigdone` guard.
                            If Not ProcessNonSignatoryFiles() Then
                                LoadPeddsFiles = False
                            End If
                        End If
                        fmain.StatusBar1.Text = "Processing Project Index files."
                        Application.DoEvents()
                        ' The return value is ignored, so index problems show in the lists but
                        ' never make `LoadPeddsFiles` return False.
                        If Not fcProject Is Nothing Then ProcessIndexFiles(fcProject)

                        ' Closing the abort dialog is attempted even if it never opened; any error
                        ' is ignored.
                        Try
                            fAbort.Close()
                            fAbort.Dispose()
                        Catch
                        End Try

                        fmain.Cursor = Cursors.Default
                        ' A stop request turns the result False here, after the remaining steps
                        ' have already run.
                        If StopProcessing = True Then LoadPeddsFiles = False : Exit Try
                    Else
                        fmain.StatusBar1.Text = "Error reading Pedds manifest file."
                        MsgBox("Error reading Pedds manifest file, """ & _
                               Path.Combine(ProjectPath, "_meta_info\manifest.xml") & _
                               """.", MsgBoxStyle.OkOnly)
                        LoadPeddsFiles = False
                    End If
                Else
                    fmain.StatusBar1.Text = "No Pedds manifest file."
                    MsgBox("The Pedds Manifest file does not exist, """ & _
                           Path.Combine(ProjectPath, "_meta_info\manifest.xml") & _
                           """.", MsgBoxStyle.OkOnly)
                    LoadPeddsFiles = False
                End If
            ElseIf ProjectPath.Trim = "" Then
                LoadPeddsFiles = False
            Else
                fmain.StatusBar1.Text = "No Pedds folder."
                MsgBox("The Pedds Meta Info folder does not exist, """ & _
                       Path.Combine(ProjectPath, "_meta_info") & _
                       """.", MsgBoxStyle.OkOnly)
                LoadPeddsFiles = False
            End If
        Catch exc As Exception
            ' Any exception not caught inside a step ends the sequence at that point, and the
            ' result becomes False.
            MsgBox("LoadPeddsFiles Function general exception. " & _
                   "Reason: " & exc.Message)
            LoadPeddsFiles = False
        End Try
        ' Each view is handed to `NothingToReport` on every path, including after an error or an
        ' early failure.
        NothingToReport(fmain.ListViewPedds)
        NothingToReport(fmain.ListViewPeddsAll)
        NothingToReport(fmain.ListViewSignatureFiles)
        NothingToReport(fmain.ListViewSignatureFilesAll)
        NothingToReport(fmain.ListViewDiskFiles)
        NothingToReport(fmain.ListViewDiskFilesAll)
        NothingToReport(fmain.ListViewIndexFiles)
        NothingToReport(fmain.ListViewIndexFilesAll)
        NothingToReport(fmain.ListViewNotSignedSealed)
        NothingToReport(fmain.ListViewNotSignedSealedAll)
    End Function

    ''' <summary>
    ''' Builds one row per sheet in the project index, using only the first `SheetInfo` of each
    ''' sheet. Columns are name, extension, relative path, sheet number, override, complete and
    ''' status. The disk SHA from `slAllProjectFiles` is checked against both `slManifestFiles` and
    ''' `slSignatoryFiles`.
    ''' </summary>
    Private Function ProcessIndexFiles(ByVal p As PELTELINProjectIndex) As Boolean
        ProcessIndexFiles = True
        Dim errtext As String = ""
        Dim fifile As FileInfo
        Dim xFileSig, xsp As String
        Dim sha, slsha, slxshaString As String
        Dim sp As String
        Dim lvi As ListViewItem, lvierr As Boolean
        ' Stays green unless the postscript path had to be rebuilt from an absolute path, which
        ' turns the row goldenrod.
        Dim tClr As Color = Color.Green

        slsha = ""
        xsp = ""

        Try
            Dim Sh As PROJECTFileSheetInfo
            For Each Sh In p.FileSheetInfo

                ' Get a reference to the current filesys obj
                errtext = ""
                tClr = Color.Green
                Try
                    ' Assumes the postscript spec is relative to `ProjectPath`. An absolute spec
                    ' joined this way, for example "C:\proj" & "D:\x.ps", puts a colon mid-path,
                    ' which makes the `FileInfo` constructor throw and sends control to the
                    ' fallback.
                    fifile = New FileInfo(ProjectPath & Sh.SheetInfo(0).Postscript)
                Catch
                    errtext = "PS path not relative in ProjectIndex.xml; "
                    tClr = Color.Goldenrod
                    Try
                        ' Fallback path: the spec is treated as absolute and its folder is
                        ' re-based through `SubstitutePath` and `MakeRelative` onto `ProjectPath`.
                        ' If that also fails, the absolute spec is used as it stands.
                        fifile = New FileInfo(Sh.SheetInfo(0).Postscript)
                        Dim fiPath As String = MakeRelative(fifile.DirectoryName, SubstitutePath(fifile.DirectoryName).ToLower) _
                                              & "\" & fifile.Name
                        fifile = New FileInfo(ProjectPath & fiPath)
                    Catch
                        fifile = New FileInfo(Sh.SheetInfo(0).Postscript)
                    End Try
                End Try

                ' Get the ListView Item spec ready
                ' Column 0  file name minus extension
                If Trim(Sh.SheetInfo(0).Postscript) = "" Then
                    ' With no postscript name, the row label depends on whether the design file
                    ' name is still available.
                    If Trim(Sh.Name) = "" Then
                        lvi = New ListViewItem("Missing - No file data available.")
                        errtext = "Postscript and design file name missing from ProjectIndex; "
                        lvi.SubItems.Add("Not available")  ' Extension
                    Else
                        lvi = New ListViewItem("Missing - DGN Name = " & Sh.Name & "." & Sh.Extension)
                        errtext = "Postscript file name missing from ProjectIndex.xml; "
                        lvi.SubItems.Add(Sh.Path)  ' Extension
                    End If
                Else
                    ' Lowercased so that it matches the lowercased keys in the sorted lists.
                    lvi = New ListViewItem(System.IO.Path.GetFileNameWithoutExtension(fifile.Name.ToLower))
                    ' Column 1  file extension minus leading period
                    Try
                        ' `Mid` from position 2 drops the period, so ".PS" becomes "ps". A file
                        ' with no extension gives "".
                        lvi.SubItems.Add(Mid(fifile.Extension.ToLower, 2))
                    Catch ex As Exception
                        lvi.SubItems.Add("")
                    End Try
                    ' Column 2  relative path
                    lvi.SubItems.Add(MakeRelative(fifile.DirectoryName.ToLower, ""))
                End If

                ' Column 3  Sheet number
                If Trim(Sh.SheetInfo(0).Number) = "" Then
                    ' Missing values still add a cell, so every row keeps the same column
                    ' positions.
                    lvi.SubItems.Add("Missing")
                    errtext = errtext & "Sheet number missing; "
                Else
                    lvi.SubItems.Add(Sh.SheetInfo(0).Number)
                End If

                ' Column 4  Override number
                If Trim(Sh.SheetInfo(0).Override) = "" Then
                    lvi.SubItems.Add("Missing")
                    errtext = errtext & "Override number missing; "
                Else
                    lvi.SubItems.Add(Sh.SheetInfo(0).Override)
                End If

                ' Column 5  Complete
                lvi.SubItems.Add(Sh.SheetInfo(0).Complete)

                ' Now the sha data
                xFileSig = fifile.FullName.ToLower

                ' The disk SHA is read only for files that exist. Otherwise `slsha` keeps whatever
                ' the previous sheet left in it.
                If fifile.Exists Then
                    lvi.ForeColor = tClr
                    Try
                        ' If Returns empty string, has not been calculated yet
                        slsha = CStr(slAllProjectFiles.Item(xFileSig))
                    Catch
                        errtext = errtext & "Error obtaining on disk SHA code."
                        lvi.ForeColor = Color.Red
                    End Try
                Else
                    errtext = errtext & "File not on disk; "
                    lvi.ForeColor = Color.Red
                End If

                ' Having found the path to the disk file and the shacode
                ' associated with that file, check the disk file shacode
                ' against the manifest and the signatory files.

                ' Search project folder spec in the manifest
                If NotInManifest(xFileSig) Then
                    lvi.ForeColor = Color.Red
                    errtext = errtext & "Not in manifest; "
                Else
                    ' The manifest SHA is compared as a plain string with the disk SHA, so any
                    ' difference in text, including case, counts as a mismatch.
                    xsp = CStr(slManifestFiles.Item(xFileSig))
                    If slsha <> xsp Then
                        lvi.ForeColor = Color.Red
                        errtext = errtext & "On disk SHA does not match manifest; "
                    End If
                End If

                ' Search project folder spec in the signatory file
                If NotInSignatories(xFileSig) Then
                    lvi.ForeColor = Color.Red
                    errtext = errtext & "Not in signatory; "
                Else
                    ' Same comparison as above, against the SHA recorded by the first signature
                    ' that listed this file.
                    xsp = CStr(slSignatoryFiles.Item(xFileSig))
                    If slsha <> xsp Then
                        lvi.ForeColor = Color.Red
                        errtext = errtext & "On disk SHA does not match signatorie(s); "
                    End If
                End If

                ' Add the error reasons
                If errtext = "" Then
                    ' Otherwise the trailing "; " becomes a period; "Sheet number missing; Not in
                    ' manifest; " becomes "Sheet number missing; Not in manifest."
                    lvi.SubItems.Add("OK")
                Else
                    lvi.SubItems.Add(Mid(errtext, 1, Len(errtext) - 2) & ".")
                End If

                ' Store the ListView item
                fmain.ListViewIndexFilesAll.Items.Add(lvi)
                ' Add only items with errors or warnings to the ListView
                If errtext <> "" Then fmain.ListViewIndexFiles.Items.Add(CType(lvi.Clone, ListViewItem))
            Next Sh

            ' Returns True even when rows were flagged; False means only that an exception stopped
            ' the loop.
            ProcessIndexFiles = True

        Catch exc As Exception
            MsgBox("ProcessIndexFiles Function exception. " & _
                   "Reason: " & exc.Message)
            ProcessIndexFiles = False
        End Try
    End Function

    ''' <summary>
    ''' Callers must pass a lowercased full path, because every key was stored lowercased. An
    ''' exception, such as a `Nothing` key, counts as "not in manifest".
    ''' </summary>
    Private Function NotInManifest(ByVal fspec As String) As Boolean
        ' Check the file just processed against the manifest.
        Try
            Return Not slManifestFiles.ContainsKey(fspec)
        Catch exc As Exception
            Return True
        End Try
    End Function

    ''' <summary>
    ''' Same rule as `NotInManifest`, applied to the paths gathered from the signature files.
    ''' </summary>
    Private Function NotInSignatories(ByVal fspec As String) As Boolean
        Try
            NotInSignatories = Not slSignatoryFiles.ContainsKey(fspec)
        Catch exc As Exception
            NotInSignatories = True
        End Try
    End Function

    ''' <summary>
    ''' Lists every manifest entry and marks it goldenrod when no loaded signature names the same
    ''' lowercased full path. Only goldenrod rows go to the filtered view, and the result is False
    ''' only on an exception.
    ''' </summary>
    Private Function ProcessNonSignatoryFiles() As Boolean
        Dim fi As FileInfo
        Dim ft As String
        Dim lvi As ListViewItem
        ProcessNonSignatoryFiles = True
        Try
            For Each entry As DictionaryEntry In slManifestFiles
                ' The key is the lowercased full path stored by `ProcessManifestFile`, so the name
                ' and extension columns come out lowercase.
                fi = New FileInfo(entry.Key.ToString)
                ' Name of the file without an extension.
                lvi = New ListViewItem(System.IO.Path.GetFileNameWithoutExtension(fi.Name))
                ' Extension without the leading period
                Try
                    lvi.SubItems.Add(Mid(fi.Extension, 2))
                Catch exc As Exception
                    lvi.SubItems.Add("")
                End Try
                ' Path relative to the project
                lvi.SubItems.Add(MakeRelative(fi.DirectoryName, ""))
                ' On a `SortedList`, `Contains` checks keys exactly as `ContainsKey` does.
                If slSignatoryFiles.Contains(entry.Key) Then
                    ft = "OK"
                    lvi.ForeColor = Color.Green
                Else
                    lvi.ForeColor = Color.Goldenrod
                    ft = "Not found in signatories"
                End If
                lvi.SubItems.Add(ft)
                fmain.ListViewNotSignedSealedAll.Items.Add(lvi)
                ' Add only items with errors or warnings
                If lvi.ForeColor.Equals(Color.Goldenrod) Then fmain.ListViewNotSignedSealed.Items.Add(CType(lvi.Clone, ListViewItem))
            Next
        Catch exg As Exception
            MsgBox("ProcessNonSignatoryFiles Function general exception. " & _
                   "Reason: " & exg.Message)
            ProcessNonSignatoryFiles = False
        End Try
    End Function

    ''' <summary>
    ''' Checks each file in `slAllProjectFiles` against the manifest. Files directly inside a folder
    ''' named `_meta_info` pass without a check. Others need a manifest entry with the same SHA, and
    ''' only red rows go to the filtered view.
    ''' </summary>
    Private Function ProcessDiskFiles() As Boolean
        ProcessDiskFiles = True
        Dim fp As String
        Dim lf As ListViewItem
        Dim ft, sCode As String
        Dim fi As FileInfo
        Try
            For Each entry As DictionaryEntry In slAllProjectFiles
                fp = entry.Key.ToString
                fi = New FileInfo(fp)
                lf = New ListViewItem(System.IO.Path.GetFileNameWithoutExtension(fi.Name).ToLower)
                ' Add the extension
                Try
                    lf.SubItems.Add(Mid(fi.Extension, 2).ToLower)
                Catch exc As Exception
                    lf.SubItems.Add("")
                End Try
                ' Add the relative path
                lf.SubItems.Add(MakeRelative(fi.DirectoryName, "").ToLower)
                lf.ForeColor = Color.Green
                ' Only the immediate parent folder's name is tested, so a `_meta_info` folder at
                ' any depth is treated this way.
                If fi.Directory.Name.ToLower = "_meta_info" Then
                    ' The meta info files themselves are not listed in the manifest.
                    ft = "OK"
                Else
                    If Not slManifestFiles.ContainsKey(fp) Then
                        ft = "Not in Manifest."
                        lf.ForeColor = Color.Red
                    Else
                        sCode = entry.Value.ToString
                        ' The placeholder text marks a SHA that is computed lazily. It is computed
                        ' here and written back into `slAllProjectFiles` so later lookups see the
                        ' real value.
                        If sCode = "SHA-1 not computed" Then
                            Try
                                sCode = GetSHA(fi)
                                slAllProjectFiles(fp) = sCode
                            Catch exGS As Exception
                                MsgBox("ProcessDiskFiles Function GetSHA exception. " & _
                                       "Reason: " & exGS.Message)
                            End Try
                        End If
                        If slManifestFiles(fp).ToString <> entry.Value.ToString Then
                            ft = "SHA mismatch in Manifest."
                            lf.ForeColor = Color.Red
                        Else
                            ft = "OK"
                        End If
                    End If
                End If
                lf.SubItems.Add(ft)
                fmain.ListViewDiskFilesAll.Items.Add(lf)
                ' Add only items with errors or warnings
                If lf.ForeColor.Equals(Color.Red) Then fmain.ListViewDiskFiles.Items.Add(CType(lf.Clone, ListViewItem))
            Next
        Catch exd As Exception
            MsgBox("ProcessDiskFiles Function general exception. " & _
                   "Reason: " & exd.Message)
            ProcessDiskFiles = False
        End Try

    End Function

    ''' <summary>
    ''' Collects the postscript specs from every sheet into `slIndexFiles`. A duplicate spec makes
    ''' `Add` throw, and that entry is silently skipped.
    ''' </summary>
    Private Sub LoadIndexFiles(ByVal p As PELTELINProjectIndex)
        Dim sp As String
        Try
            Dim Sh As PROJECTFileSheetInfo
            For Each Sh In p.FileSheetInfo
                sp = Sh.SheetInfo(0).Postscript.Trim
                If sp <> "" Then
                    Try
                        ' Collect the postscript file specs listed in the project index.
                        slIndexFiles.Add(sp.ToLower, "1")
                    Catch exap As Exception
                    End Try
                End If
            Next
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Works in two passes over `Signatures`. The first lists each signature file itself. The
    ''' second lists every file each signature names, checking it against the manifest, the disk and
    ''' the project index. Both views receive the rows.
    ''' </summary>
    Private Function ProcessSignatureFiles(ByVal p As PELTELINProjectIndex) As Boolean
        ProcessSignatureFiles = True
        Dim fi As FileInfo
        Dim lvi As ListViewItem
        Dim spec, ft As String
        ' Both sets are rebuilt from scratch so that a rerun does not keep paths from an earlier
        ' project.
        slSignatoryFiles.Clear()
        slIndexFiles.Clear()
        Application.DoEvents()
        Try
            ' `LoadIndexFiles` already swallows its own errors; this guard also covers a `Nothing`
            ' index.
            LoadIndexFiles(p)
        Catch
        End Try

        Try

            ' Now go find out whether all the files 
            ' that should be sealed or signed are signed 
            ' or sealed, and if not, list them as errors
            Dim sf As SignatureFile

            ' First list the signature files themselves.
            For Each sf In Signatures
                ' `spec` collects problems for this signature file. It is passed to
                ' `TestSignatoryName`, and if it is still empty afterwards the row is OK.
                spec = ""
                ' Verify that the file exists on disk
                If sf.FileInfo.Exists Then
                    ' Check the signatory names against the manifest
                    TestSignatoryName(spec, sf.FileInfo.Name)
                Else
                    spec = "File does not exist on disk; "
                End If

                ' Add the data to the list views
                Try
                    ' Add the file name minus the extension.
                    lvi = fmain.ListViewSignatureFilesAll.Items.Add(System.IO.Path.GetFileNameWithoutExtension(sf.FileInfo.Name).ToLower)
                    ' Add the extension without the leading period
                    Try
                        lvi.SubItems.Add(Mid(sf.FileInfo.Extension, 2).ToLower)
                    Catch ex As Exception
                        lvi.SubItems.Add("")
                    End Try
                    ' Add the relative spec
                    lvi.SubItems.Add(MakeRelative(sf.FileInfo.DirectoryName.ToLower, ""))
                    If spec = "" Then
                        spec = "OK"
                        lvi.ForeColor = Color.Green
                    Else
                        ' Drops the trailing "; " and ends the message with a period, matching the
                        ' other views.
                        spec = Mid(spec, 1, spec.Length - 2) & "."
                        lvi.ForeColor = Color.Red
                    End If
                    lvi.SubItems.Add(spec)
                    If spec <> "OK" Then fmain.ListViewSignatureFiles.Items.Add(CType(lvi.Clone, ListViewItem))

                Catch exl As Exception
                    ' The abort dialog is hidden while the message box is up and shown again
                    ' afterwards; the same pattern repeats in each handler below.
                    fAbort.Visible = False
                    MsgBox("ProcessSignatureFiles Function adding/cloning listitem, color coding and adding subitems from, " & _
                           sf.FileInfo.FullName & ". Reason: " & exl.Message)
                    fAbort.Visible = True
                End Try
            Next
            Dim shac As String
            Dim slset, slral, avasta As String
            Dim Ppp As cFile
            For Each sf In Signatures
                Try
                    If sf.FileInfo.Exists Then
                        ' A signature with no file list is reported once and skipped; the outer
                        ' Try only catches exceptions.
                        If sf.File.ProjectFiles.Files Is Nothing Then
                            fAbort.Visible = False
                            MsgBox("Note: Empty signatory. No files signed or sealed in file, " & _
                                   sf.FileInfo.FullName)
                            fAbort.Visible = True
                            Continue For
                        End If

                        For Each Ppp In sf.File.ProjectFiles.Files
                            Try
                                ' Line feeds are removed from the URL and the result goes through
                                ' `FlipSlash` before being joined to `ProjectPath`, the same way
                                ' manifest URLs are resolved. That lets the full paths match the
                                ' manifest keys.
                                slset = FlipSlash(Ppp.URL.Replace(vbLf, ""))
                                fi = New FileInfo(ProjectPath & slset)

                                spec = ""
                                ' A missing SHA becomes "Unknown-SHA1", which will not equal a
                                ' real digest, so the file is then reported as a mismatch.
                                Try
                                    shac = Ppp.SHA_1.Replace(vbLf, "")
                                Catch xx As Exception
                                    shac = "Unknown-SHA1"
                                End Try

                                ' `inManifest` is False only for signatures loaded through the
                                ' `.pwd` fallback in `LoadSignatureFiles`, so their files are not
                                ' compared with the manifest.
                                If sf.inManifest Then
                                    spec = ManifestResults(fi.FullName.ToLower, shac, sf.FileInfo)
                                Else
                                    Try
                                        spec = "Signatory " & _
                                               sf.FileInfo.Name & _
                                               " NOT found in Manifest; "
                                    Catch
                                        ' Sometimes get file names with no name
                                        spec = "Signatory Name error, NOT found in Manifest; "
                                    End Try
                                End If
                                ' Disk results are appended after the manifest results. Because
                                ' the index warning comes last, a row turns goldenrod only when
                                ' neither of these found a problem.
                                spec = spec & ProjectResults(fi.FullName.ToLower, shac, sf.FileInfo)
                                Try
                                    ' Not in ProjectIndex.xml
                                    If MakeRelative(fi.DirectoryName.ToLower, "") <> "." Then
                                        ' Only *.pdf, *.tif, *.ps, *.jpg files are checked
                                        Select Case fi.Extension.ToLower
                                            ' The index check applies only to these extensions and
                                            ' only to files outside the project root, where
                                            ' `MakeRelative` returns ".".
                                            Case ".ps", ".pdf", ".tif", ".jpg"
                                                ' `slset` is the URL after `FlipSlash`, lowercased.
                                                ' It matches only when the index spec, trimmed and
                                                ' lowercased, is exactly the same string.
                                                spec = spec & CheckProjectIndex(slset.ToLower, sf.FileInfo)
                                        End Select
                                    End If
                                Catch       ' Skip this test
                                End Try

                                Try
                                    ' The first signature to list a path sets its SHA; a second
                                    ' `Add` of the same path throws and is ignored.
                                    slSignatoryFiles.Add(fi.FullName.ToLower, shac)
                                Catch
                                    ' May already exist, try next entry
                                End Try
                                Try
                                    ' Add the file name without the extension
                                    lvi = fmain.ListViewSignatureFilesAll.Items.Add(System.IO.Path.GetFileNameWithoutExtension(fi.Name).ToLower)

                                    ' Add the extension without the leading period
                                    Try
                                        lvi.SubItems.Add(Mid(fi.Extension, 2).ToLower)
                                    Catch ex As Exception
                                        lvi.SubItems.Add("")
                                    End Try

                                    ' Add the relative spec
                                    lvi.SubItems.Add(MakeRelative(fi.DirectoryName.ToLower, ""))
                                    ' For example, a `spec` of "Not in ProjectIndex.xml, but in
                                    ' abc.xml; " gives goldenrod. "Manifest SHA mismatch in
                                    ' abc.xml; Not in ProjectIndex.xml, but in abc.xml; " gives
                                    ' red.
                                    If spec = "" Then
                                        spec = "OK"
                                        lvi.ForeColor = Color.Green
                                    ElseIf Left(spec, _NOT_IN_INDEX_.Length) = _NOT_IN_INDEX_ Then
                                        spec = Mid(spec, 1, spec.Length - 2) & "."
                                        lvi.ForeColor = Color.Goldenrod
                                    Else
                                        spec = Mid(spec, 1, spec.Length - 2) & "."
                                        lvi.ForeColor = Color.Red
                                    End If
                                    lvi.SubItems.Add(spec)
                                    If spec <> "OK" Then fmain.ListViewSignatureFiles.Items.Add(CType(lvi.Clone, ListViewItem))

                                Catch exl As Exception
                                    fAbort.Visible = False
                                    MsgBox("Error - ProcessSignatureFiles Function adding/cloning listitem, color coding and adding subitems from, " & _
                                           sf.FileInfo.FullName & ". Reason: " & exl.Message)
                                    fAbort.Visible = True
                                End Try
                            Catch ex As Exception
                                fAbort.Visible = False
                                MsgBox("Error - ProcessSignatureFiles Function extracting filename from, " & _
                                       sf.FileInfo.FullName & ". Reason: " & ex.Message)
                                fAbort.Visible = True
                            End Try
                        Next
                    End If
                Catch exi As Exception
                    fAbort.Visible = False
                    MsgBox("Error - ProcessSignatureFiles Function reiterating project files found in, " & _
                           sf.FileInfo.FullName & ". Reason: " & exi.Message)
                    fAbort.Visible = True
                End Try
            Next

        Catch exc As Exception
            fAbort.Visible = False
            MsgBox("Error - ProcessSignatureFiles Function reiterating signature files. Reason: " & exc.Message)
            fAbort.Visible = True
        End Try

    End Function

    ''' <summary>
    ''' Returns a warning that starts with `_NOT_IN_INDEX_` when `rp` is not a key of
    ''' `slIndexFiles`, and "" otherwise, including on any exception.
    ''' </summary>
    Private Function CheckProjectIndex(ByVal rp As String, ByVal fi As FileInfo) As String
        Try
            ' Looking for files in the signature file,
            ' that are not in the ProjectIndex.xml file.
            If Not slIndexFiles.ContainsKey(rp) Then
                Return _NOT_IN_INDEX_ & fi.Name & "; "
            End If
        Catch
        End Try
        Return ""
    End Function

    ''' <summary>
    ''' Returns "" when the manifest has `key` with exactly this SHA string, or a message otherwise.
    ''' Messages end with "; " so the caller can chain them and trim the tail.
    ''' </summary>
    Private Function ManifestResults(ByVal key As String, _
                                     ByVal SHA As String, _
                                     ByVal fi As FileInfo) As String
        Try
            If Not slManifestFiles.ContainsKey(key) Then
                Return "Not in Manifest, but in " & fi.Name & "; "
            ElseIf slManifestFiles(key).ToString <> SHA Then
                Return "Manifest SHA mismatch in " & fi.Name & "; "
            End If
        Catch
            Return "Error searching Manifest, while processing " & fi.Name & "; "
        End Try
        Return ""
    End Function

    ''' <summary>
    ''' Compares with whatever `slAllProjectFiles` holds. `FindInProjectList`, which runs earlier
    ''' from `ProcessManifestFile`, has already replaced the placeholder SHA for existing files that
    ''' the manifest lists.
    ''' </summary>
    Private Function ProjectResults(ByVal key As String, _
                                    ByVal SHA As String, _
                                    ByVal fi As FileInfo) As String
        Try
            If Not slAllProjectFiles.ContainsKey(key) Then
                Return "Not found on disk, but in " & fi.Name & "; "
            ElseIf slAllProjectFiles(key).ToString <> SHA Then
                Return "Disk file SHA mismatch in " & fi.Name & "; "
            End If
        Catch
            Return "Error searching disk files, while processing " & fi.Name & "; "
        End Try
        Return ""
    End Function

    ''' <summary>
    ''' Builds one row per manifest entry via `FindInProjectList` and records each path and SHA in
    ''' `slManifestFiles`. Rows that repeat a path are marked as duplicates. Returns False for a
    ''' missing SHA, a row error or a stop request.
    ''' </summary>
    Private Function ProcessManifestFile() As Boolean
        ProcessManifestFile = True
        Dim spec As String
        Dim lv As New ListViewItem
        slManifestFiles.Clear()
        Application.DoEvents()
        Try
            ' The bar's maximum is the manifest entry count. If the file list is missing, the
            ' error is ignored here and the loop below fails inside its own Try.
            With fmain.ProgressBar1
                .Value = 0
                .Maximum = Manifest.Project_Files.Files.Length
                .Visible = True
            End With
        Catch
        End Try

        Try
            ' Go through the manifest file, check every listed file
            ' against the disk files and collect the manifest SHA codes.
            Dim fi As FileInfo
            Dim Ppp As cFile
            For Each Ppp In Manifest.Project_Files.Files
                ' Obtain the FileInfo object for a file
                fi = New FileInfo(ProjectPath & FlipSlash(Ppp.URL.Replace(vbLf, "")))

                Application.DoEvents()
                Try
                    ' Inform user which folder is being examined
                    With fmain.ProgressBar1
                        ' Advances one step per entry, so it reaches `Maximum` exactly when the
                        ' last entry is handled.
                        .Value += 1
                    End With
                    fAbort.CaptionText = "Folder - " & fi.DirectoryName.ToLower
                Catch
                End Try

                fmain.StatusBar1.Text = "Processing - " & fi.Name.ToLower
                Try
                    ' A missing SHA gives "Unknown-SHA1" and marks the whole run as failed, but
                    ' the entry is still listed.
                    spec = Ppp.SHA_1.Replace(vbLf, "")
                Catch
                    spec = "Unknown-SHA1"
                    ProcessManifestFile = False
                End Try

                Try
                    lv = FindInProjectList(fi, spec)
                Catch exi As Exception
                    ProcessManifestFile = False
                    MsgBox("ProcessManifestFile Function FindInProjectList Item Assignment exception. " & _
                           "Reason: " & exi.Message)
                End Try

                ' The stop check comes before the row is stored, so the entry being processed is
                ' not added to any list.
                If StopProcessing Then ProcessManifestFile = False : Exit For

                Try
                    ' If the file is listed more than once in the manifest, it will
                    ' produce an error, unless accounted for.
                    slManifestFiles.Add(fi.FullName.ToLower, spec)
                Catch
                    ' A row that was OK has its "OK" cleared before the duplicate note is
                    ' appended. For example, a green row becomes red with "Duplicate file in
                    ' Manifest." A red "Disk file SHA mismatch; " becomes "Disk file SHA mismatch;
                    ' Duplicate file in Manifest."
                    If lv.ForeColor.Equals(Color.Green) Then
                        lv.ForeColor = Color.Red
                        ' `SubItems(3)` is the status column after name, extension and path.
                        lv.SubItems(3).Text = ""
                    End If
                    lv.SubItems(3).Text = lv.SubItems(3).Text & "Duplicate file in Manifest; "
                End Try

                Try
                    ' Every status other than "OK" ends in "; ", and here it becomes a period.
                    If lv.SubItems(3).Text <> "OK" Then lv.SubItems(3).Text = Mid(lv.SubItems(3).Text, 1, Len(lv.SubItems(3).Text) - 2) & "."
                    ' Store the ListView item
                    If Not lv.ForeColor.Equals(Color.Green) Then

                        ' Items with error info go into both ListViews.
                        fmain.ListViewPedds.Items.Add(lv)
                        ' A `ListViewItem` can belong to only one `ListView` at a time, so the
                        ' second view gets a clone.
                        fmain.ListViewPeddsAll.Items.Add(CType(lv.Clone, ListViewItem))

                    Else

                        ' Not an error, do not append to the error ListView
                        fmain.ListViewPeddsAll.Items.Add(lv)

                    End If

                Catch exx As Exception
                    MsgBox("ProcessManifestFile Function general exception. " & _
                           "Reason: " & exx.Message)
                    ProcessManifestFile = False
                End Try
            Next

        Catch
        End Try
        ' Hidden on every path, including after an exception in the loop.
        fmain.ProgressBar1.Visible = False
    End Function

    ''' <summary>
    ''' Builds a four-column row: name, extension, relative path and status. It is green "OK" only
    ''' when the file exists, is a key in `slAllProjectFiles`, and its SHA equals `SHA1`; a SHA
    ''' mismatch is red.
    ''' </summary>
    Private Function FindInProjectList(ByVal fi As FileInfo, _
                                       ByVal SHA1 As String) As ListViewItem
        Dim rp As String
        ' Build a ListView item for the manifest file entry.

        ' Name of the file without an extension.
        FindInProjectList = New ListViewItem(System.IO.Path.GetFileNameWithoutExtension(fi.Name).ToLower)
        ' Extension without the leading period
        Try
            FindInProjectList.SubItems.Add(Mid(fi.Extension, 2).ToLower)
        Catch ex As Exception
            FindInProjectList.SubItems.Add("")
        End Try
        ' Path relative to the project
        Try
            FindInProjectList.SubItems.Add(MakeRelative(fi.DirectoryName.ToLower, ""))
        Catch ex As Exception
            MsgBox("FindInProjectList Function Add Item exception. " & _
                   "Reason: " & ex.Message)
        End Try

        ' Both conditions must hold for the early return below. An existing file with no entry in
        ' `slAllProjectFiles` falls through to "Not Found on Disk".
        If fi.Exists Then
            rp = fi.FullName.ToLower
            If slAllProjectFiles.ContainsKey(rp) Then
                Dim SHA As String = slAllProjectFiles.Item(rp).ToString
                ' The file is on disk.
                FindInProjectList.ForeColor = Color.Green
                FindInProjectList.SubItems.Add("OK")
                ' The placeholder is replaced by a computed SHA, and the result is cached back
                ' into `slAllProjectFiles`. If `GetSHA` fails, the placeholder stays and is
                ' compared as it is.
                If SHA = "SHA-1 not computed" Then
                    ' Do a SHA calculation to see if it matches the manifest file.
                    Try
                        SHA = GetSHA(fi)
                        slAllProjectFiles(rp) = SHA
                    Catch ex As Exception
                        MsgBox("FindInProjectList Function GetSHA exception. " & _
                               "Reason: " & ex.Message)
                    End Try
                End If
                ' A mismatch overwrites the "OK" already written to the status column.
                If SHA <> SHA1 Then
                    ' The disk file does not match the manifest
                    FindInProjectList.SubItems(3).Text = "Disk file SHA mismatch; "
                    FindInProjectList.ForeColor = Color.Red
                End If
                Return FindInProjectList
            End If
        End If
        ' The file was not found On disk
        FindInProjectList.ForeColor = Color.Red
        ' The trailing "; " is turned into a period later by `ProcessManifestFile`.
        FindInProjectList.SubItems.Add("Not Found on Disk; ")
    End Function

    ''' <summary>
    ''' Returns the parsed index, or `Nothing`. A missing file is thrown into the outer handler,
    ''' which shows a message; a file that exists but cannot be read gives `Nothing` with no
    ''' message.
    ''' </summary>
    Friend Function LoadProjectIndex() As PELTELINProjectIndex
        Try
            ' Read project index file from QC_CONTROL NOT PEDDS_FILES
            Dim fip As New FileInfo(ProjectPath & "ProjectIndex.xml")
            If fip.Exists Then
                ' Read the project index file; a file that can't be read gives Nothing, as before
                Try
                    Return PELTELINProjectIndex.Read(fip.FullName)
                Catch
                    Return Nothing
                End Try
            Else
                Throw New FileNotFoundException("Unable to find the specified file: " & fip.FullName)
            End If
        Catch exp As Exception
            MsgBox("Project Index file read error. " & exp.Message)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' `Manifest` is replaced only when `Read` succeeds; on failure it keeps its earlier value and
    ''' False is returned.
    ''' </summary>
    Friend Function LoadManifestFile(ByVal fi As FileInfo) As Boolean
        Try
            ' Attempt to read the manifest file data
            Manifest = Manifest.Read(fi.FullName)
            Return True
        Catch exm As Exception
            MsgBox("Manifest file read error. " & exm.Message)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Rebuilds `Signatures` from two sources: each signature file named in the manifest header,
    ''' then the `.xml` partner of each `.pwd` file whose base name matches no loaded signature.
    ''' Returns how many were loaded.
    ''' </summary>
    Friend Function LoadSignatureFiles(ByVal di As DirectoryInfo) As Integer

        If Signatures.Count > 0 Then Signatures.Clear()

        Try
            ' Read each signature file into the signatures collection based on 
            ' the file names listed in the manifest file.
            Dim fn As String
            ' Has an instance of each file name 
            ' been added to the processing list?
            Dim isDone As Integer
            ' Does the .xml file exist in the _meta_info folder?
            Dim fiXML As FileInfo
            ' The .xml file spec matching a password file
            Dim xmlPath As String
            ' Full spec of the password file
            Dim pwdPath As String
            Dim sealed As Boolean
            Dim cf As cFile
            Dim fifile As FileInfo, pwdFile As FileInfo
            For Each cf In Manifest.Header.Signature_Files.Files
                Try
                    ' Only the file-name part of the URL is used, and the file is looked up
                    ' directly in `di` whatever folder the URL names.
                    fn = Path.GetFileName(cf.URL.Replace(vbLf, ""))

                    fifile = New FileInfo(di.FullName & "\" & fn)
                    ' The sealed flag comes only from the file name's first two letters; see
                    ' `isSealed`.
                    sealed = isSealed(fn)

                    ' A signature that fails to read is reported and skipped, so the count can be
                    ' lower than the number of manifest entries.
                    Signatures.Add(New SignatureFile(Signature.Read(fifile.FullName), sealed, fifile))
                Catch exsf As Exception
                    MsgBox("Signature file read error. " & exsf.Message)
                End Try
            Next

            ' Look for password files whose signatory was not loaded from the
            ' manifest file, and add the matching .xml signature file, if any.
            For Each pwdFile In di.GetFiles("*.pwd")
                ' For example, if no loaded signature has base name "abc", then "abc.pwd" causes
                ' "abc.xml" in the same folder to be loaded with `inManifest` = False. If that
                ' `.xml` file is missing, nothing is added.
                If Not isSignatureInManifest(pwdFile) Then
                    Try
                        ' We have found a file that is missing from the manifest, 
                        ' so load the xml version of that file so we can view it.
                        pwdPath = pwdFile.FullName
                        xmlPath = Path.Combine(pwdFile.DirectoryName, Path.GetFileNameWithoutExtension(pwdPath) & ".xml")
                        fiXML = New FileInfo(xmlPath)
                        If fiXML.Exists Then

                            Signatures.Add(New SignatureFile(Signature.Read(xmlPath), isSealed(Path.GetFileName(xmlPath)), fiXML, False))

                        End If
                    Catch exsig As Exception
                        MsgBox("Signature file error. Password or Signatory not in Manifest. " & exsig.Message)
                    End Try
                End If
            Next

            ' The count includes both manifest-listed signatures and `.pwd` fallbacks.
            LoadSignatureFiles = Signatures.Count

        Catch exc As Exception
            ' An exception outside the per-file handlers, such as a missing `Signature_Files`
            ' list, gives 0. `LoadPeddsFiles` reports that as no signature files read.
            LoadSignatureFiles = 0
        End Try
        ' Return a count of loaded signature files.
    End Function

    ''' <summary>
    ''' True when the first two characters, compared case-insensitively, are one of the listed
    ''' prefixes. Any exception gives False.
    ''' </summary>
    Private Function isSealed(ByVal sfName As String) As Boolean
        Try
            Select Case Mid(sfName, 1, 2).ToLower
                Case "pe", "ps", "ss", "id", "ra", "ge"
                    isSealed = True
                Case Else
                    isSealed = False
            End Select
            Return isSealed
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Compares base names case-insensitively against everything already in `Signatures`. That
    ''' includes `.xml` files added earlier in the same `.pwd` loop, so a second `.pwd` with the
    ''' same base name adds nothing.
    ''' </summary>
    Private Function isSignatureInManifest(ByVal pwf As FileInfo) As Boolean
        '    Compare the file name without its extension with the
        '    file names of the loaded signature files
        Try
            For Each Ssig As SignatureFile In Signatures
                If Path.GetFileNameWithoutExtension(pwf.FullName).ToLower = Path.GetFileNameWithoutExtension(Ssig.FileInfo.FullName).ToLower Then
                    Return True
                End If
            Next
        Catch exd As Exception
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Pairs a parsed `Signature` with its `FileInfo`, its sealed flag and whether the manifest
    ''' listed it. The parameterless constructor leaves the data and `FileInfo` as `Nothing`, and
    ''' both flags False.
    ''' </summary>
    Friend Class SignatureFile
        Private mvarSealed As Boolean
        Private mvarData As Signature
        Private mvarFileInfo As FileInfo
        Private mvarinManifest As Boolean

        Public Sub New()
        End Sub

        ''' <summary>
        ''' `inManifest` defaults to True; `LoadSignatureFiles` passes False only for signatures
        ''' found through unlisted `.pwd` files.
        ''' </summary>
        Public Sub New(ByVal Data As Signature, ByVal Sealed As Boolean, ByVal fi As FileInfo, Optional ByVal inManifest As Boolean = True)
            mvarSealed = Sealed
            mvarData = Data
            mvarFileInfo = fi
            mvarinManifest = inManifest
        End Sub

        Public Property FileInfo() As FileInfo
            Get
                Return mvarFileInfo
            End Get
            Set(ByVal value As FileInfo)
                mvarFileInfo = value
            End Set
        End Property

        Public Property Sealed() As Boolean
            Get
                Return mvarSealed
            End Get
            Set(ByVal value As Boolean)
                mvarSealed = value
            End Set
        End Property

        Public Property File() As Signature
            Get
                Return mvarData
            End Get
            Set(ByVal value As Signature)
                mvarData = value
            End Set
        End Property

        ''' <summary>
        ''' Read-only, so it can be set only through the constructor.
        ''' </summary>
        Public ReadOnly Property inManifest As Boolean
            Get
                inManifest = mvarinManifest
            End Get
        End Property
    End Class


End Module
