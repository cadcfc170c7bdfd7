' Fills two list views on the main form with PostScript sheet rows for the loaded project, and
' checks each row against the Index.xml metadata held in PAI and against the files on disk.
' LoadProjectSheetInfo1 starts from the SheetInfo entries in fcProject. It matches each entry to
' an Index.xml sheet by regenerating the expected file name with getPostscriptFilename and
' comparing the two through PostscriptMatches, and it can flag files listed in signature files
' whose sheet has no signature text. LoadProjectSheetInfo2 lists every Index.xml sheet and only
' checks whether its file is on disk. Both colour rows, add a status column and a sort key built
' by AlphaNumericFormatted, then sort on that key, reading the shared ProjectPath, PAI, fcProject,
' Signatures and the naming-option menu items of fmain.
Option Compare Text
Option Explicit On
Option Strict Off
Imports Microsoft.Win32
Imports System.IO
Imports System.Xml
Imports QCStandards

Module modSheetInfo

    ''' <summary>
    ''' Classifies a single character for the sheet-number sort key: digits are Numeric, letters a
    ''' to z Alphabet, "-" Delimeter and anything else Unknown. None marks a failed classification
    ''' of empty or null input. Determine is never a result; it asks SheetSort's constructor to
    ''' classify its string.
    ''' </summary>
    Public Enum TypeASCIINumeric
        None = 0
        Numeric = 1
        Alphabet = 2
        Delimeter = 3
        Unknown = 4
        Determine = 5
    End Enum

#Region "SheetInfo1"
    ''' <summary>
    ''' Fills ListViewSheetInfo with one row per SheetInfo entry of fcProject. It checks each listed
    ''' PostScript file on disk and looks for an Index.xml sheet whose generated name matches it. A
    ''' row ends green only when the file exists, a match is found and no signature warning applies;
    ''' it is red when the file is missing and goldenrod otherwise. Returns False for a project
    ''' without Index.xml, or when an exception escapes the loop; rows added before the exception
    ''' remain in the list.
    ''' </summary>
    Friend Function LoadProjectSheetInfo1() As Boolean 'ListView 1
        LoadProjectSheetInfo1 = True

        Dim f As FileInfo
        Dim fn As String
        fmain.ListViewSheetInfo.Items.Clear()

        fmain.ListViewSheetInfo.Sorting = SortOrder.Ascending
        fmain.ListViewSheetInfo.Tag = "unknown"

        Dim i As Integer = 0
        Dim dgnFileSpec As String
        Dim s As String
        Dim ourField As String
        Dim errField As String
        Dim dpath As String
        Dim pfsi As PROJECTFileSheetInfo
        Dim lvi As ListViewItem
        Dim fs As FileInfo

        Dim psi As PROJECTFileSheetInfoSheetInfo
        Dim si As KeySheetFiles.cDgnMetadata.cSheetMetadata

        Dim Seq As String
        Dim idx2 As Integer
        Dim sheet As Sheet
        Dim olddir As String
        Dim FirstMatch As Boolean

        Try
            Try
                ' The bar advances once per FileSheetInfo entry inside the loop; these small Try
                ' blocks keep a missing list, or a Value that runs past Maximum, from stopping the
                ' load.
                fmain.ProgressBar1.Maximum = fcProject.FileSheetInfo.Length
                fmain.ProgressBar1.Value = 0
                fmain.ProgressBar1.Visible = True
            Catch
            End Try
            ' Lets the form show the progress bar before the long synchronous loop starts.
            Application.DoEvents()

            ' Signature files are read only when the _meta_info folder and its manifest.xml both
            ' exist and the manifest loads.
            Dim DigSigDir As New DirectoryInfo(ProjectPath + "\_meta_info")
            If DigSigDir.Exists Then
                Dim fDigSig As New FileInfo(ProjectPath + "\_meta_info\manifest.xml")
                If fDigSig.Exists Then
                    If LoadManifestFile(fDigSig) Then
                        ' i holds the count returned by LoadSignatureFiles and stays 0 otherwise;
                        ' the signed-sheet check further down runs only while it is above zero.
                        i = LoadSignatureFiles(DigSigDir)
                    End If
                End If
            End If

            ' Paired with the EndUpdate at the end of the function, which sits outside the Try so
            ' the list is re-enabled even after an error.
            fmain.ListViewSheetInfo.BeginUpdate()
            fn = System.IO.Path.Combine(ProjectPath, "Index.xml")
            f = New FileInfo(fn)
            ' Whether Index.xml exists in the project folder is what selects the 2004+ handling;
            ' without it the other branch only shows a message.
            If f.Exists Then 'peltelin2004 or greater version--------------------
                fmain.StatusBar1.Text = "Processing " & fn & " as PELTELIN2004+ project"
                fmain.ListViewSheetInfoAll.Tag = "PELTELIN2004"
                dgnFileSpec = ""
                FirstMatch = False
                For Each pfsi In fcProject.FileSheetInfo
                    Try
                        fmain.ProgressBar1.Value += 1
                    Catch
                    End Try
                    For Each psi In pfsi.SheetInfo
                        ' Reset per entry so a match found for the previous entry cannot carry
                        ' over.
                        FirstMatch = False
                        lvi = New ListViewItem(System.IO.Path.GetFileName(psi.Postscript))
                        ourField = ""
                        ' Despite its name, this is the full path of the PostScript file listed in
                        ' the SheetInfo entry; if psi.Postscript is rooted, Path.Combine returns
                        ' it unchanged and ProjectPath is ignored. fs keeps this FileInfo for the
                        ' signature comparison below.
                        dgnFileSpec = System.IO.Path.Combine(ProjectPath, psi.Postscript)
                        'file exists on disk?
                        fs = New FileInfo(dgnFileSpec)
                        If fs.Exists Then
                            ' Goldenrod is provisional: a successful Index.xml match turns it
                            ' green, while red for a missing file is never overridden by the
                            ' match.
                            lvi.ForeColor = Color.Goldenrod
                        Else
                            lvi.ForeColor = Color.Red
                            ourField = ourField & "File not found on disk; "
                        End If
                        dpath = ""
                        si = Nothing

                        Try 'find in Index.xml
                            Dim fai As FolderAttributeInfo
                            ' Linear search over every folder, every file with a FileLocation file
                            ' name, and every sheet of that file; the first sheet whose generated
                            ' name matches ends the whole search, so cost grows with SheetInfo
                            ' entries times Index.xml sheets.
                            For Each fai In PAI.Folders
                                If fai.Files IsNot Nothing Then
                                    Dim afi As AttributeInfo2004
                                    For Each afi In fai.Files
                                        If Not afi.DgnMetadata.FileLocation.FileName Is Nothing Then
                                            s = afi.NAME
                                            ' After the search dpath holds this value for the
                                            ' matching file, or for the last file visited when
                                            ' nothing matched, or stays "" when no file was
                                            ' visited.
                                            dpath = System.IO.Path.GetDirectoryName(s) & "\eng_data"

                                            ' idx2 is the sheet's zero-based position within its
                                            ' DGN file; getPostscriptFilename uses it to build
                                            ' fallback numbers and Void names.
                                            idx2 = -1
                                            If Not afi.DgnMetadata.SheetMetadata Is Nothing Then
                                                For Each si In afi.DgnMetadata.SheetMetadata
                                                    sheet = New Sheet
                                                    sheet.Description = ""
                                                    sheet.DGNFileName = ""
                                                    sheet.Model = ""
                                                    sheet.Obsolete = ""
                                                    sheet.Plot = ""
                                                    sheet.PSFileName = ""
                                                    sheet.Revision = ""
                                                    sheet.Sequence = 0
                                                    sheet.SheetNo = ""

                                                    idx2 += 1
                                                    ' Produces the file name this sheet is expected to
                                                    ' have under the naming option checked in the menu.
                                                    sheet = getPostscriptFilename(s, si, idx2)

                                                    ' Example: NAME "roadway\plan01.dgn" with generated
                                                    ' name "02_C12_plan01.PS" matches a SheetInfo entry
                                                    ' "roadway\eng_data\02_C12_plan01.PS", compared
                                                    ' without regard to case.
                                                    If PostscriptMatches(psi, sheet) Then
                                                        FirstMatch = True
                                                        ' Green only replaces goldenrod, so a missing file
                                                        ' stays red even when its sheet is found in
                                                        ' Index.xml.
                                                        lvi.ForeColor = IIf(lvi.ForeColor.Equals(Color.Goldenrod), Color.Green, lvi.ForeColor)

                                                        ' *** check for more Index.xml errors and for digital signature
                                                        '-----------------------------------------------------
                                                        If si.DigitalSignature = "" Then
                                                            ' Runs only for a matched sheet with no
                                                            ' DigitalSignature value, and only when signature
                                                            ' files were loaded; it warns when the same file
                                                            ' appears in a signature file's project file list.
                                                            If i > 0 Then
                                                                Try

                                                                    Dim aFile As SignatureFile
                                                                    For Each aFile In Signatures
                                                                        If aFile.File.ProjectFiles.Files Is Nothing Then
                                                                            ' A signature file with no project file list ends
                                                                            ' the scan of all remaining signature files, not
                                                                            ' just this one.
                                                                            Exit For
                                                                        End If
                                                                        For Each pf As cFile In aFile.File.ProjectFiles.Files
                                                                            ' Each URL has its line feeds removed, goes through
                                                                            ' FlipSlash and is appended to ProjectPath by plain
                                                                            ' concatenation with no separator inserted; FullName
                                                                            ' then gives a full path to compare with the sheet's
                                                                            ' file.
                                                                            olddir = pf.URL.Replace(vbLf, "")
                                                                            olddir = FlipSlash(olddir)
                                                                            f = New FileInfo(ProjectPath & olddir)
                                                                            If f.FullName = fs.FullName Then
                                                                                ' Red stays red; any other colour, including the
                                                                                ' green just set, drops back to goldenrod.
                                                                                lvi.ForeColor = IIf(lvi.ForeColor.Equals(Color.Red), lvi.ForeColor, Color.Goldenrod)
                                                                                ourField = ourField & "Signed/Sealed sheet does not have electronic note; "
                                                                                ' Exit Try ends the scan at the first listed copy,
                                                                                ' so the warning is added once.
                                                                                Exit Try
                                                                            End If
                                                                        Next
                                                                    Next
                                                                Catch ex As Exception
                                                                End Try
                                                            End If
                                                        End If

                                                        ' Jumps out of every search loop and the Try, so the
                                                        ' not-found text below is reached only when no sheet
                                                        ' matched.
                                                        GoTo NewNamingCheck
                                                    End If
                                                Next 'sheet
                                            End If
                                        End If
                                    Next
                                End If
                            Next

                            ' Reached only after every folder, file and sheet was tried without a
                            ' match.
                            ourField = ourField & "Not found in Index.xml; "

                            'third level check
                            Select Case True 'default case
                                ' Select Case True takes the first checked naming menu item; each
                                ' case only adds a note to the status text, because the naming
                                ' itself is applied inside getPostscriptFilename.
                                Case fmain.MenuItemPSNamingNew.Checked
                                    ourField = ourField & "Searching for NEW naming convention; "
                                    GoTo NewNamingCheck
                                Case fmain.MenuItemPSNamingBoth.Checked
                                    ourField = ourField & "Searching for NEW then OLD naming convention; "
                                Case fmain.MenuItemPSNamingOld.Checked
                                    ourField = ourField & "Searching for OLD naming convention; "
                            End Select
                        Catch ex As Exception
                            ' Any exception during the search, such as a missing folder list,
                            ' lands here; the row is still built and added after the label.
                            ourField = ourField & "Error reading Index.xml; "
                        End Try
NewNamingCheck:
                        ' Same column order as the rows built for ListViewSheetInfoAll: folder,
                        ' twelve detail columns, status text, sort key.
                        lvi.SubItems.Add(dpath)

                        Dim sn As String = ""
                        Seq = ""
                        ' Detail columns are added for every row.
                        ' After an unsuccessful search, si still holds the last visited entry, so
                        ' FirstMatch, not si, picks the source of the columns.
                        If si IsNot Nothing OrElse Not FirstMatch Then

                            ' On a match the columns come from the matched Index.xml sheet; sn,
                            ' its sheet number, later feeds the sort key.
                            If FirstMatch Then
                                lvi.SubItems.Add(si.Obsolete)
                                lvi.SubItems.Add(si.Plot)
                                lvi.SubItems.Add(si.SheetRevision)
                                lvi.SubItems.Add(si.SheetComponent.Text)
                                lvi.SubItems.Add(si.DigitalSignature)
                                lvi.SubItems.Add(si.SheetNumber)
                                sn = si.SheetNumber
                                lvi.SubItems.Add(si.SheetDescription.Text)
                                lvi.SubItems.Add(si.FPI1)
                                lvi.SubItems.Add(si.FPI2)
                                lvi.SubItems.Add(si.County1)
                                lvi.SubItems.Add(si.County2)
                                lvi.SubItems.Add(si.StateRoadNumber)
                            Else
                                ' Without a match, only the component name (resolved from
                                ' SheetOrder through getComponentText), the number and the
                                ' Complete value come from the SheetInfo entry; the other columns
                                ' stay empty so the column count does not change.
                                lvi.SubItems.Add("")
                                lvi.SubItems.Add("")
                                lvi.SubItems.Add("")
                                lvi.SubItems.Add(getComponentText(psi.SheetOrder))
                                lvi.SubItems.Add("")
                                lvi.SubItems.Add(psi.Number)
                                sn = psi.Number
                                lvi.SubItems.Add(psi.Complete)
                                lvi.SubItems.Add("")
                                lvi.SubItems.Add("")
                                lvi.SubItems.Add("")
                                lvi.SubItems.Add("")
                                lvi.SubItems.Add("")
                            End If
                        End If

                        ' SheetOrder becomes the component number in the sort key, even when the
                        ' sheet number came from Index.xml.
                        Seq = psi.SheetOrder
                        If lvi.ForeColor.Equals(Color.Green) Then
                            errField = "OK"
                        Else
                            ' Drops the trailing "; " and ends with a period, e.g. "File not found
                            ' on disk; Not found in Index.xml; " becomes "File not found on disk;
                            ' Not found in Index.xml.".
                            errField = Mid(ourField, 1, ourField.Length - 2) & "."
                        End If

                        lvi.SubItems.Add(errField)

                        Dim AlphaNumeric As String = ""
                        Try
                            ' A SheetOrder that CInt cannot convert, such as an empty string,
                            ' leaves the sort key empty.
                            AlphaNumeric = AlphaNumericFormatted(sn, CInt(Seq))
                        Catch ex As Exception
                        End Try
                        lvi.SubItems.Add(AlphaNumeric)
                        fmain.ListViewSheetInfo.Items.Add(lvi) '////////////////////////////////////////////////////////////////
                    Next 'pfsi sheet
                Next 'pfsi
            Else 'peltelin2002 version---------------------------------------
                fn = System.IO.Path.Combine(ProjectPath, "SheetIndex.xml")
                f = New FileInfo(fn)
                fmain.StatusBar1.Text = "Processing " & fn & " as PELTELIN2002 project"
                fmain.ListViewSheetInfoAll.Tag = "PELTELIN2002"
                ' For a 2002 project no rows are listed; the user is told so and the function
                ' returns False.
                Dim msg As String = "The Project Index.xml file does not exist (PELTELIN2004+ projects). If this is a PELTELIN2002 project, " & vbLf &
                   "no processing is currently available for this release (Not yet implemented)."
                MsgBox(msg, , "Valid for PELTELIN2004+ Projects Only")
                LoadProjectSheetInfo1 = False
            End If
        Catch ex As Exception
            ' Any exception that escapes the per-entry handling ends the whole load here.
            MsgBox("Error: Load Project SheetInfo 1 failed to finish processing. Reason: " & ex.Message)
            LoadProjectSheetInfo1 = False
        Finally
            ' Hides the progress bar on every exit path.
            fmain.ProgressBar1.Visible = False
        End Try

        Try
            fmain.ListViewSheetInfo.Sorting = SortOrder.Descending
            ' The last column holds the AlphaNumericFormatted key, so rows are ordered by
            ' component and then sheet number; a failure here leaves the rows in their current
            ' order.
            SortListview(fmain.ListViewSheetInfo, fmain.ListViewSheetInfo.Columns.Count - 1, SortOrder.None)

        Catch ex As Exception
        End Try
        fmain.LoadComments(fmain.ListViewSheetInfo)

        fmain.ListViewSheetInfo.EndUpdate()

    End Function
#Region "AlphanumericSort"

    ''' <summary>
    ''' Builds a fixed-width key for ordering sheets: two digits of the component number, then four
    ''' 4-character slots holding the sheet number's letter and digit groups. Digit groups are
    ''' left-padded with zeros and letter groups right-padded, so plain string order follows sheet
    ''' order. Example: "12A3" with component 2 has the groups 12, A and 3 and gives
    ''' "020012A00000030000". A group longer than four characters, or more than four groups in a
    ''' number longer than 16 characters, makes Substring throw and the result is "".
    ''' </summary>
    Friend Function AlphaNumericFormatted(ByVal istr As String, Comp As Integer) As String

        Dim t As TypeASCIINumeric
        Dim ss As SheetSort
        Dim sr(3) As SheetSort
        sr(0) = New SheetSort("", TypeASCIINumeric.None)
        sr(1) = New SheetSort("", TypeASCIINumeric.None)
        sr(2) = New SheetSort("", TypeASCIINumeric.None)
        sr(3) = New SheetSort("", TypeASCIINumeric.None)
        Dim j As Integer = 0

        AlphaNumericFormatted = ""
        Dim sheetNumber As String = ""
        Dim i As Integer = 0
        Try
            ' Spaces are removed before grouping; istr itself is still used for the empty test and
            ' for the layout with more than four groups.
            sheetNumber = istr.Replace(" ", "").Trim

            ' An empty number skips setup; with nothing to group, the key is the component digits
            ' followed by sixteen zeros, e.g. component 3 gives "030000000000000000".
            If istr = "" Then GoTo Warn
            ' A number that does not start with a digit loses its first character, and a hyphen
            ' right after it as well, so "C-12" is grouped from "12"; with component 1 it gives
            ' "010000000000120000".
            If Not Char.IsDigit(sheetNumber, 0) Then
                i = 1
                If sheetNumber.Substring(i, 1) = "-" Then i += 1
            End If

            ' t, the type of the first kept character, seeds group 0; a one-character non-digit
            ' number makes Substring throw here, leaving t as None and nothing to group.
            t = ASCIINumeric(sheetNumber.Substring(i, 1))
            ss = New SheetSort("", t)
            sr(0).Type = t


        Catch
        End Try

Warn:

        Try
            ' Any character whose type equals the current run type t is appended to the current
            ' group; otherwise a hyphen sets t to Delimeter and so ends the run, a letter or digit
            ' opens the next group, and anything else is skipped.
            For i = i To Len(sheetNumber) - 1
                ss = New SheetSort(sheetNumber.Substring(i, 1), TypeASCIINumeric.Determine)
                Select Case ss.Type

                    Case t 'numeric and numeric or alphabetic and alphabetic
                        sr(j).String = sr(j).String & ss.String
                    Case TypeASCIINumeric.Delimeter 'delimeter reset s
                        t = TypeASCIINumeric.Delimeter
                    Case TypeASCIINumeric.Alphabet, TypeASCIINumeric.Numeric
                        t = ss.Type
                        j += 1
                        ' sr holds at most four groups; a fifth leaves j at 4 before anything is
                        ' stored, which selects the fallback layout.
                        If j = 4 Then Exit For
                        sr(j) = ss
                End Select
            Next
        Catch


        End Try

        ' Reset so that any exception while filling the slots returns "".
        AlphaNumericFormatted = ""

        Try
            Dim out(3) As String
            ' j is the index of the last group, so 0 to 3 means one to four groups. With fewer
            ' than four, the last digit group sits in slot 2 and a trailing letter group in slot
            ' 3: "5" gives 0000 0000 0005 0000 and "5B" gives 0000 0000 0005 B000, so "5B" sorts
            ' right after "5".
            Select Case j
                Case 0
                    out(0) = "0000"
                    out(1) = "0000"
                    If sr(0).Type = TypeASCIINumeric.Numeric Then
                        out(2) = "0000".Substring(0, 4 - sr(0).String.Length) & sr(0).String
                    Else    'type = alphabet 
                        out(2) = sr(0).String & "0000".Substring(0, 4 - sr(0).String.Length)
                    End If
                    out(3) = "0000"
                Case 1
                    ' Two groups ending in digits fill slots 1 and 2, e.g. "12-5" gives 0000 0012
                    ' 0005 0000; two groups ending in letters fill slots 2 and 3.
                    If sr(1).Type = TypeASCIINumeric.Numeric Then
                        out(0) = "0000"
                        If sr(0).Type = TypeASCIINumeric.Numeric Then
                            out(1) = "0000".Substring(0, 4 - sr(0).String.Length) & sr(0).String
                        Else    'type = alphabet 
                            out(1) = sr(0).String & "0000".Substring(0, 4 - sr(0).String.Length)
                        End If
                        If sr(1).Type = TypeASCIINumeric.Numeric Then
                            out(2) = "0000".Substring(0, 4 - sr(1).String.Length) & sr(1).String
                        Else    'type = alphabet 
                            out(2) = sr(1).String & "0000".Substring(0, 4 - sr(1).String.Length)
                        End If
                        out(3) = "0000"
                    Else    'type = alphabet 
                        out(0) = "0000"
                        out(1) = "0000"
                        If sr(0).Type = TypeASCIINumeric.Numeric Then
                            out(2) = "0000".Substring(0, 4 - sr(0).String.Length) & sr(0).String
                        Else    'type = alphabet 
                            out(2) = sr(0).String & "0000".Substring(0, 4 - sr(0).String.Length)
                        End If
                        If sr(1).Type = TypeASCIINumeric.Numeric Then
                            out(3) = "0000".Substring(0, 4 - sr(1).String.Length) & sr(1).String
                        Else    'type = alphabet 
                            out(3) = sr(1).String & "0000".Substring(0, 4 - sr(1).String.Length)
                        End If
                    End If
                Case 2
                    ' Three groups ending in digits fill slots 0 to 2; three groups ending in
                    ' letters fill slots 1 to 3.
                    If sr(2).Type = TypeASCIINumeric.Numeric Then
                        If sr(0).Type = TypeASCIINumeric.Numeric Then
                            out(0) = "0000".Substring(0, 4 - sr(0).String.Length) & sr(0).String
                        Else    'type = alphabet 
                            out(0) = sr(0).String & "0000".Substring(0, 4 - sr(0).String.Length)
                        End If
                        If sr(1).Type = TypeASCIINumeric.Numeric Then
                            out(1) = "0000".Substring(0, 4 - sr(1).String.Length) & sr(1).String
                        Else    'type = alphabet 
                            out(1) = sr(1).String & "0000".Substring(0, 4 - sr(1).String.Length)
                        End If
                        If sr(2).Type = TypeASCIINumeric.Numeric Then
                            out(2) = "0000".Substring(0, 4 - sr(2).String.Length) & sr(2).String
                        Else    'type = alphabet 
                            out(2) = sr(2).String & "0000".Substring(0, 4 - sr(2).String.Length)
                        End If
                        out(3) = "0000"
                    Else    'type = alphabet 
                        out(0) = "0000"
                        If sr(0).Type = TypeASCIINumeric.Numeric Then
                            out(1) = "0000".Substring(0, 4 - sr(0).String.Length) & sr(0).String
                        Else    'type = alphabet 
                            out(1) = sr(0).String & "0000".Substring(0, 4 - sr(0).String.Length)
                        End If
                        If sr(1).Type = TypeASCIINumeric.Numeric Then
                            out(2) = "0000".Substring(0, 4 - sr(1).String.Length) & sr(1).String
                        Else    'type = alphabet 
                            out(2) = sr(1).String & "0000".Substring(0, 4 - sr(1).String.Length)
                        End If
                        If sr(2).Type = TypeASCIINumeric.Numeric Then
                            out(3) = "0000".Substring(0, 4 - sr(2).String.Length) & sr(2).String
                        Else    'type = alphabet 
                            out(3) = sr(2).String & "0000".Substring(0, 4 - sr(2).String.Length)
                        End If
                    End If
                ' Four groups fill every slot in order.
                Case 3
                    If sr(0).Type = TypeASCIINumeric.Numeric Then
                        out(0) = "0000".Substring(0, 4 - sr(0).String.Length) & sr(0).String
                    Else    'type = alphabet 
                        out(0) = sr(0).String & "0000".Substring(0, 4 - sr(0).String.Length)
                    End If
                    If sr(1).Type = TypeASCIINumeric.Numeric Then
                        out(1) = "0000".Substring(0, 4 - sr(1).String.Length) & sr(1).String
                    Else    'type = alphabet 
                        out(1) = sr(1).String & "0000".Substring(0, 4 - sr(1).String.Length)
                    End If
                    If sr(2).Type = TypeASCIINumeric.Numeric Then
                        out(2) = "0000".Substring(0, 4 - sr(2).String.Length) & sr(2).String
                    Else    'type = alphabet 
                        out(2) = sr(2).String & "0000".Substring(0, 4 - sr(2).String.Length)
                    End If
                    If sr(3).Type = TypeASCIINumeric.Numeric Then
                        out(3) = "0000".Substring(0, 4 - sr(3).String.Length) & sr(3).String
                    Else    'type = alphabet 
                        out(3) = sr(3).String & "0000".Substring(0, 4 - sr(3).String.Length)
                    End If
                ' More than four groups: istr, spaces included, is right-padded with zeros to 16
                ' characters in slot 3; an istr over 16 characters makes Substring throw.
                Case Else
                    out(0) = ""
                    out(1) = ""
                    out(2) = ""
                    out(3) = istr & "0000000000000000".Substring(0, 16 - istr.Length)
            End Select
            ' The component number leads the key so rows sort by component first; a value of 100
            ' or more gives three digits and shifts the slots.
            AlphaNumericFormatted = Comp.ToString("00") & out(0) & out(1) & out(2) & out(3)
        Catch
        End Try

    End Function

    ''' <summary>
    ''' Classifies the first character of s; letters are tested by comparing the lower-cased
    ''' character with the range "a" to "z" as strings under Option Compare Text. An empty or null s
    ''' makes Substring fail and yields None.
    ''' </summary>
    Private Function ASCIINumeric(ByVal s As String) As TypeASCIINumeric

        Dim c As String
        Try
            c = s.Substring(0, 1)
            If Char.IsDigit(c, 0) Then
                ASCIINumeric = TypeASCIINumeric.Numeric
            Else
                Select Case c.ToLower
                    Case "a" To "z"
                        ASCIINumeric = TypeASCIINumeric.Alphabet
                    Case "-"
                        ASCIINumeric = TypeASCIINumeric.Delimeter
                    Case Else
                        ASCIINumeric = TypeASCIINumeric.Unknown
                End Select
            End If

        Catch ex As Exception
            ASCIINumeric = TypeASCIINumeric.None
        End Try

    End Function


    ''' <summary>
    ''' A group of characters and its TypeASCIINumeric, used as one slot of the sort key; the type
    ''' is set when the object is constructed and is not recomputed when String changes.
    ''' </summary>
    Private Class SheetSort

        'Local variable(s) to hold property value(s)
        Private mvarString As String 'local copy
        Private mvarType As TypeASCIINumeric 'local copy

        Public Sub New()
            mvarString = ""
            mvarType = TypeASCIINumeric.None
        End Sub

        ''' <summary>
        ''' With t left at Determine, the type comes from the first character of s through
        ''' ASCIINumeric, so an empty s gets None.
        ''' </summary>
        Public Sub New(ByVal s As String, Optional ByVal t As TypeASCIINumeric = TypeASCIINumeric.Determine)
            mvarString = s
            If Not t = TypeASCIINumeric.Determine Then
                mvarType = t
            Else
                mvarType = ASCIINumeric(s)
            End If
        End Sub

        Public Property [String]() As String
            Get
                [String] = mvarString
            End Get

            Set(Value As String)
                mvarString = Value
            End Set
        End Property

        Public Property [Type]() As TypeASCIINumeric
            Get
                [Type] = mvarType
            End Get

            Set(Value As TypeASCIINumeric)
                mvarType = Value
            End Set
        End Property

        Public Sub [Set](ByVal s As String, ByVal t As TypeASCIINumeric)
            mvarString = s
            mvarType = t
        End Sub

    End Class

#End Region

    ''' <summary>
    ''' True when the given SheetInfo entry names the same path as the sheet's DGN folder
    ''' plus "eng_data\" plus its plot file name. StrComp follows Option Compare Text here, so case
    ''' is ignored.
    ''' </summary>
    Private Function PostscriptMatches(psi As PROJECTFileSheetInfoSheetInfo, s As Sheet) As Boolean

        ' Any exception while building or comparing the path leaves the result False.
        PostscriptMatches = False
        Try
            If StrComp(psi.Postscript, System.IO.Path.Combine(System.IO.Path.GetDirectoryName(s.DGNFileName), "eng_data\" & s.PSFileName)) = 0 Then 'match
                PostscriptMatches = True
            End If
        Catch ex As Exception
            'ignore
        End Try


    End Function


#End Region

#Region "SheetInfo2"
    ''' <summary>
    ''' Fills ListViewSheetInfoAll with one row per sheet recorded in Index.xml, independent of the
    ''' SheetInfo list. Each row is green when its expected PostScript file exists under ProjectPath
    ''' and red otherwise. Returns False without a message when Index.xml is missing, and after a
    ''' message when an exception escapes.
    ''' </summary>
    Friend Function LoadProjectSheetInfo2() As Boolean 'ListView2

        LoadProjectSheetInfo2 = True

        Dim f As FileInfo
        Dim fn As String
        fmain.ListViewSheetInfoAll.Items.Clear()

        fmain.ListViewSheetInfoAll.Sorting = SortOrder.Ascending
        fmain.ListViewSheetInfoAll.Tag = "unknown"

        Try
            Try
                ' The bar advances once per folder.
                fmain.ProgressBar1.Maximum = PAI.Folders.Length
                fmain.ProgressBar1.Value = 0
                fmain.ProgressBar1.Visible = True
            Catch
            End Try
            Application.DoEvents()
            fn = System.IO.Path.Combine(ProjectPath, "Index.xml")
            f = New FileInfo(fn)
            If f.Exists Then 'peltelin2004 or greater version--------------------
                fmain.StatusBar1.Text = "Processing " & fn & " as PELTELIN2004+ project"
                fmain.ListViewSheetInfoAll.Tag = "PELTELIN2004"
                fmain.ListViewSheetInfoAll.BeginUpdate()
                Dim si As KeySheetFiles.cDgnMetadata.cSheetMetadata

                Dim fParent As FolderAttributeInfo
                Dim fatp As AttributeInfo2004
                Dim pfsheet As String
                Dim idx2 As Integer
                For Each fParent In PAI.Folders
                    Try
                        fmain.ProgressBar1.Value += 1
                    Catch
                    End Try

                    pfsheet = ""
                    ' A folder whose Files is Nothing makes the For Each throw; this Catch skips
                    ' that folder and the loop moves on to the next.
                    Try
                        For Each fatp In fParent.Files
                            ' An error in one file drops that file's remaining sheets; rows
                            ' already added for it stay in the list.
                            Try
                                If fatp.DgnMetadata.FileLocation.FileName IsNot Nothing Then
                                    Dim dgnFileSpec As String = fatp.NAME
                                    ' Zero-based sheet position within the file, counted as in the
                                    ' other list so both lists generate the same names.
                                    idx2 = -1
                                    If fatp.DgnMetadata.SheetMetadata IsNot Nothing Then
                                        For Each si In fatp.DgnMetadata.SheetMetadata
                                            Dim ourField As String = ""
                                            idx2 += 1

                                            ' Uses the menu's naming option; with the Both option
                                            ' it checks the disk for each candidate name.
                                            Dim sheet As Sheet = getPostscriptFilename(dgnFileSpec, si, idx2)

                                            ' pfsheet matches dpath in the other list: the DGN
                                            ' file's folder plus \eng_data.
                                            pfsheet = System.IO.Path.GetDirectoryName(dgnFileSpec) & "\eng_data"
                                            Dim lvi As New ListViewItem(sheet.PSFileName)

                                            lvi.SubItems.Add(pfsheet) 'nothing or eng_data
                                            lvi.SubItems.Add(si.Obsolete)
                                            lvi.SubItems.Add(si.Plot)
                                            lvi.SubItems.Add(si.SheetRevision)
                                            lvi.SubItems.Add(si.SheetComponent.Text)
                                            lvi.SubItems.Add(si.DigitalSignature)
                                            lvi.SubItems.Add(si.SheetNumber)
                                            lvi.SubItems.Add(si.SheetDescription.Text)
                                            lvi.SubItems.Add(si.FPI1)
                                            lvi.SubItems.Add(si.FPI2)
                                            lvi.SubItems.Add(si.County1)
                                            lvi.SubItems.Add(si.County2)
                                            lvi.SubItems.Add(si.StateRoadNumber)

                                            'file exists on disk?
                                            f = New FileInfo(System.IO.Path.Combine(ProjectPath, pfsheet & "\" & sheet.PSFileName))
                                            ' The path checked is ProjectPath combined with the
                                            ' folder and the generated name; if pfsheet is rooted,
                                            ' Path.Combine ignores ProjectPath.
                                            If f.Exists Then
                                                lvi.ForeColor = Color.Green
                                            Else
                                                lvi.ForeColor = Color.Red
                                                ourField = ourField & "File not found on disk; "
                                            End If

                                            ' Only the disk check sets the status here, so the
                                            ' text is either "OK" or "File not found on disk.".
                                            If lvi.ForeColor.Equals(Color.Green) Then
                                                ourField = "OK"
                                            Else
                                                ourField = Mid(ourField, 1, ourField.Length - 2) & "."
                                            End If
                                            lvi.SubItems.Add(ourField)

                                            Dim AlphaNumeric As String = ""
                                            Try
                                                ' The component number comes straight from
                                                ' SheetComponent.sequence, without the
                                                ' primary-component fallback used for the file name,
                                                ' so a sequence of 0 gives a key that starts with
                                                ' "00".
                                                AlphaNumeric = AlphaNumericFormatted(si.SheetNumber, si.SheetComponent.sequence)
                                            Catch ex As Exception
                                            End Try
                                            lvi.SubItems.Add(AlphaNumeric)
                                            fmain.ListViewSheetInfoAll.Items.Add(lvi)
                                        Next
                                    End If
                                End If
                            Catch
                            End Try
                        Next
                    Catch
                    End Try
                Next
            Else
                LoadProjectSheetInfo2 = False
            End If
        Catch ex As Exception
            MsgBox("Error: Load Project SheetInfo 2 failed to finish processing. Reason: " & ex.Message)
            LoadProjectSheetInfo2 = False
        Finally
            fmain.ProgressBar1.Visible = False
        End Try

        Try
            fmain.ListViewSheetInfoAll.Sorting = SortOrder.Descending
            SortListview(fmain.ListViewSheetInfoAll, fmain.ListViewSheetInfoAll.Columns.Count - 1, SortOrder.None)

        Catch
        End Try
        fmain.LoadComments(fmain.ListViewSheetInfoAll)
        fmain.ListViewSheetInfoAll.EndUpdate()

    End Function

#End Region


    ''' <summary>
    ''' Returns a Sheet that carries only the DGN path and the PostScript name expected for sheet si
    ''' at position idx. Old naming joins the 4-digit component, the number, the DGN base name and
    ''' the revision suffix; new naming joins the 2-digit component, the sheet number without spaces
    ''' and the DGN base name with underscores, then the revision suffix. Example: component 2,
    ''' sheet "C 12", "plan01.dgn" and revision "3" give "02_C12_plan01_r03.PS" under new naming.
    ''' </summary>
    Private Function getPostscriptFilename(DGNFileSpec As String, si As KeySheetFiles.cDgnMetadata.cSheetMetadata, idx As Integer) As Sheet
        Dim dpath As String = ""
        Dim nc As New ComplianceData
        Dim engPath As String = ""
        Dim sheetNo As String
        Dim compId As Integer
        Dim revision As String
        Dim sheet As New Sheet
        Dim fid As String
        Dim seq As String
        Dim SEQ2 As String
        Dim number As String
        Dim obs As String
        Dim revString As String

        sheet.DGNFileName = DGNFileSpec

        sheetNo = si.SheetNumber
        revision = si.SheetRevision
        fid = System.IO.Path.GetFileNameWithoutExtension(DGNFileSpec)
        compId = si.SheetComponent.sequence
        ' A sheet without a component sequence falls back to the project's primary component, then
        ' to 1.
        If compId = 0 Then
            compId = PAI.ComponentMetadata.primary_component
            If compId = 0 Then
                compId = 1
            End If
        End If

        seq = Format(compId, "0000")
        SEQ2 = Format(compId, "00")
        ' An empty or "00000" result from getNumber is replaced by 9000 plus the 1-based position
        ' and a trailing 0, e.g. idx 0 gives "90010".
        number = getNumber(sheetNo, DGNFileSpec)

        obs = ""
        If number = "00000" Or number = "" Then
            number = Format(idx + 1 + 9000, "0000") & "0"
        End If
        ' A sheet without a number is named Void plus its 1-based position, e.g. idx 2 gives
        ' "Void003".
        obs = sheetNo.Replace(" ", "").Trim
        If obs = "" Then
            obs = "Void" & Format(idx + 1, "000")
        End If


        ' Only a revision that converts to a positive integer adds a suffix, e.g. "3" gives
        ' "_r03"; "0", negative values and non-numeric text add nothing.
        Try
            Dim v As Integer = 0
            v = CInt(revision)
            If v > 0 Then
                revString = "_r" & Format(v, "00")
            Else
                revString = ""
            End If
        Catch
            revString = ""
        End Try
        ' engPath is combined with ProjectPath for the disk checks below; if engPath is rooted,
        ' Path.Combine ignores ProjectPath.
        engPath = System.IO.Path.GetDirectoryName(DGNFileSpec) & "\eng_data"

        ' Select Case True takes the first checked naming item; if none of the three is checked,
        ' PSFileName is not set here.
        Select Case True
            Case fmain.MenuItemPSNamingOld.Checked
                sheet.PSFileName = seq & number & fid & revString & ".PS"
            Case fmain.MenuItemPSNamingNew.Checked
                sheet.PSFileName = SEQ2 & "_" & obs & "_" & fid & revString & ".PS"
            ' The old-style name is kept if that file exists, otherwise the new-style name if that
            ' file exists; when neither exists, the old-style name is returned.
            Case fmain.MenuItemPSNamingBoth.Checked
                sheet.PSFileName = seq & number & fid & revString & ".PS"
                Dim f As New FileInfo(System.IO.Path.Combine(ProjectPath, engPath & "\" & sheet.PSFileName))
                If f.Exists Then
                Else
                    sheet.PSFileName = SEQ2 & "_" & obs & "_" & fid & revString & ".PS"
                    f = New FileInfo(System.IO.Path.Combine(ProjectPath, engPath & "\" & sheet.PSFileName))
                    If f.Exists Then
                    Else
                        sheet.PSFileName = seq & number & fid & revString & ".PS"
                    End If
                End If
        End Select
        Return sheet
    End Function

    Private Sub PostscriptFileNaming(s As Sheet)
        Dim BaseLetter As String = ""
        Dim Seq2 As String = ""
        Dim Number As String = ""
        Dim Axis As String = ""


        s.PSFileName = BaseLetter & "_" & Seq2 & "_" & Number & Axis & ".PS"

        Dim f As New FileInfo(CurrentFAI.FolderName & "\eng_data\" & s.PSFileName)
        If f.Exists Then
        Else
            s.PSFileName = BaseLetter & "_" & Seq2 & "_" & Number & Axis & ".PS"
        End If

    End Sub

    ''' <summary>
    ''' Maps a component reference given as text to the component's name from PAI. A number with no
    ''' matching ref_id gives ""; text that CInt cannot convert, or missing component metadata,
    ''' returns the input unchanged, e.g. "2" gives the name of the component with ref_id 2 and "x"
    ''' gives "x".
    ''' </summary>
    Friend Function getComponentText(value As String) As String

        Dim ref As Integer = 1
        Dim retVal As String = ""
        Dim cmp As KeySheetFiles.cComponent
        Try
            ref = CInt(value)
            For Each cmp In PAI.ComponentMetadata.Components.Component
                If cmp.ref_id = ref Then
                    retVal = cmp.name
                    Exit For
                End If
            Next
            Return retVal
        Catch ex As Exception
            Return value
        End Try

    End Function

End Module
