' Writes an HTML report of the checks shown on the main form: the user picks the output file, then
' a fixed sequence of sections is written, each included only when its node in the report tree is
' checked. Each section's rows come from a list view on the main form and are written through
' StartTable, WriteFormattedHeader, WriteFormattedData (or WriteQCFormattedData) and EndTable in
' that order, so every table's opening and closing tags pair up. All helpers write to the
' module-level StreamWriter, which CreateReport opens first and closes at the end or on failure.
' Cell text from list items passes through Cvt2Html before it reaches the page.
Option Strict On
Option Explicit On

Imports System.IO

Module modReport
    ''  Replace tabs with 4 spaces
    Private Const vbSpc As String = "    "

    ''' <summary>
    ''' Shared writer for the report file; the helper routines assume CreateReport has already
    ''' opened it, and they never open or close it themselves.
    ''' </summary>
    Private fs As StreamWriter
    Friend Sub CreateReport()
        Dim Node As TreeNode
        Dim fname As String
        Dim lv As ListView
        ' Six progress steps of 17 fill the bar exactly: 6 × 17 = 102, the Maximum set below.
        Const deltaProgress As Integer = 17
        ' Used only for the Empty QC Report row, and overwritten with the hex form of green before
        ' that use.
        Dim kolor As String = "Black"
        Dim ofd As OpenFileDialog

        Try
            ofd = New OpenFileDialog
            With ofd
                ' Existence is not required because the dialog picks a new report file name, not
                ' an existing file.
                .CheckFileExists = False
                .DefaultExt = "htm"
                .FileName = "FileChecker.htm"
                .Filter = "Html files|*.htm|All files|*.*"
                .Title = "Create Report File"
                .InitialDirectory = ProjectPath
                ' Cancelling the dialog ends the routine before any file is created.
                If Not .ShowDialog(fmain) = Windows.Forms.DialogResult.OK Then Exit Sub
                fname = .FileName
            End With
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.OkOnly)
            Exit Sub
        End Try

        Try
            ' Passing False overwrites any existing file of that name rather than appending to it.
            fs = New StreamWriter(fname, False)
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.OkOnly)
            Exit Sub
        End Try

        Try
            fmain.StatusBar1.Text = "Report - Writing Header"
            Try
                ' Progress bar errors are swallowed so a display problem never stops the report
                ' from being written.
                fmain.ProgressBar1.Value = 0
                fmain.ProgressBar1.Maximum = 102
                fmain.ProgressBar1.Visible = True
            Catch
            End Try
            fmain.Cursor = Cursors.WaitCursor
            ' If the tree lacks this key, ReportNode is Nothing and the first section lookup
            ' throws into the outer Catch, which closes the writer.
            Dim ReportNode As TreeNode = fmain.TreeViewReports.Nodes(TK.Reports.ToString)
            fs.WriteLine("<html>")
            fs.WriteLine("<body>")
            fs.WriteLine("  <font face=""Arial"" color=""Navy"">")
            fs.WriteLine("    <center>")
            fs.WriteLine("      <h1>FileChecker Report</h1>")
            fs.WriteLine("      <h2>Project Path " & ProjectPath.ToUpper & "</h2>")
            ' The timestamp uses Now.ToString, so its format follows the current culture.
            fs.WriteLine("      <h2>" & Now.ToString & "</h2>")
            fs.WriteLine("    </center>")
            fs.WriteLine("  </font>")
            fs.WriteLine("  <table border=0 align=center width=80%>")
            fs.WriteLine("    <tr>")
            fs.WriteLine("      <td>")
            fs.WriteLine("        <font size=""1"" face=""Arial"" >")
            fs.WriteLine("Please Note: This report flags suspected inconsistencies in an Electronic Delivery project, but does not replace a thorough technical review by a qualified professional or eliminate the responsibility of the user. ")
            fs.WriteLine("A report with few or no status errors is a good sign, but does not guarantee an error free project. Likewise a report with many status warning or errors cannot be assumed to indicate an invalid project. ")
            If DigitalDelivery Then
                fs.WriteLine("The user or reviewer of this report must carefully consider the standards applicable to the project at the time of development for a Digital Delivery. ")
            Else
                fs.WriteLine("The user or reviewer of this report must carefully consider the standards applicable to the project at the time of development for a Classical Electronic Delivery. ")
            End If
            fs.WriteLine("        </font>")
            fs.WriteLine("      </td>")
            fs.WriteLine("    </tr>")
            fs.WriteLine("    </table>")
            fs.WriteLine("<font face=""Arial"" size=""1"" color=""Black"">")

            'update progress bar 
            Try
                ' DoEvents lets the form repaint the bar and status text between sections, since
                ' the report is written on the UI thread.
                fmain.ProgressBar1.Value += deltaProgress
                Application.DoEvents()
            Catch
            End Try

            'Directory structure results
            If NodeExists(ReportNode.Nodes(TK.Directory_Structure.ToString)).Checked Then
                fmain.StatusBar1.Text = "Report - Directory Structure"
                Node = ReportNode.Nodes(TK.Directory_Structure.ToString)
                WriteSectionHeader(Node.Text & "(Non-Standard PELTELIN Directory Structure)")
                If NodeExists(Node.Nodes(TK.Missing_Folders.ToString)).Checked Then
                    fmain.StatusBar1.Text = "Report - Missing Folders"
                    lv = fmain.ListViewMissing
                    ' Each sub-table follows the same order: open the table, write the title and
                    ' caption rows, write the data rows, then close the table with a trailing
                    ' break.
                    StartTable()
                    WriteFormattedHeader(Node.Nodes(TK.Missing_Folders.ToString).Text, lv.Columns)
                    WriteFormattedData(lv)
                    EndTable()
                End If
                If NodeExists(Node.Nodes(TK.Non_Standard_Folder_Names.ToString)).Checked Then
                    fmain.StatusBar1.Text = "Report - Non-Standard Folders"
                    lv = fmain.ListViewExtraneous
                    StartTable()
                    WriteFormattedHeader(Node.Nodes(TK.Non_Standard_Folder_Names.ToString).Text, lv.Columns)
                    WriteFormattedData(lv)
                    EndTable()
                End If
                If NodeExists(Node.Nodes(TK.Invalid_Folder_Names.ToString)).Checked Then
                    fmain.StatusBar1.Text = "Report - Invalid Folder Names"
                    lv = fmain.ListViewInvalidFolderNames
                    StartTable()
                    WriteFormattedHeader(Node.Nodes(TK.Invalid_Folder_Names.ToString).Text, lv.Columns)
                    WriteFormattedData(lv)
                    EndTable()
                End If
            End If

            'update progress bar 
            Try
                fmain.ProgressBar1.Value += deltaProgress
                Application.DoEvents()
            Catch
            End Try

            If NodeExists(ReportNode.Nodes(TK.Project_Files.ToString)).Checked Then
                fmain.StatusBar1.Text = "Report - Project Files"
                Node = ReportNode.Nodes(TK.Project_Files.ToString)
                WriteSectionHeader(Node.Text)
                If NodeExists(Node.Nodes(TK.Required_ED_Files.ToString)).Checked Then
                    fmain.StatusBar1.Text = "Report - Required Files"
                    lv = fmain.ListViewRequiredEDFiles
                    StartTable()
                    WriteFormattedHeader(Node.Nodes(TK.Required_ED_Files.ToString).Text, lv.Columns)
                    WriteFormattedData(lv)
                    EndTable()
                End If
                If NodeExists(Node.Nodes(TK.SheetNDX_Files.ToString)).Checked Then
                    fmain.StatusBar1.Text = "Report - SheetNDX Files"
                    lv = fmain.ListViewSheetNDX
                    StartTable()
                    WriteFormattedHeader(Node.Nodes(TK.SheetNDX_Files.ToString).Text, lv.Columns)
                    WriteFormattedData(lv)
                    EndTable()
                End If
                If NodeExists(Node.Nodes(TK.Invalid_File_Names.ToString)).Checked Then
                    fmain.StatusBar1.Text = "Report - Invalid File Names"
                    lv = fmain.ListViewProjectFiles
                    StartTable()
                    WriteFormattedHeader(Node.Nodes(TK.Invalid_File_Names.ToString).Text, lv.Columns)
                    WriteFormattedData(lv)
                    EndTable()
                End If
                If NodeExists(Node.Nodes(TK.Duplicate_File_Names.ToString)).Checked Then
                    fmain.StatusBar1.Text = "Report - Duplicate File Names"
                    lv = fmain.ListViewDuplicateFileNames
                    StartTable()
                    ' The asterisk in the title points to the footnote written after the table.
                    ' EndTable(False) leaves out the break so the note sits directly beneath the
                    ' table, and the note ends with its own two breaks.
                    WriteFormattedHeader(Node.Nodes(TK.Duplicate_File_Names.ToString).Text & "*", lv.Columns)
                    WriteFormattedData(lv)
                    EndTable(False)
                    fs.WriteLine("*Some duplicate names will be present. PELTELIN2004+ software applications will produce duplicate files. ")
                    fs.WriteLine("These files are not considered invalid. However design files should not have duplicate names and will be shown in Red. ")
                    fs.WriteLine("The user must review this list to determine which files should be removed. ")
                    fs.WriteLine("<br/><br/>")
                End If
                If NodeExists(Node.Nodes(TK.Duplicate_File_Data.ToString)).Checked Then
                    fmain.StatusBar1.Text = "Report - Duplicate File Data"
                    lv = fmain.ListViewDuplicateFileData
                    StartTable()
                    WriteFormattedHeader(Node.Nodes(TK.Duplicate_File_Data.ToString).Text & "*", lv.Columns)
                    WriteFormattedData(lv)
                    EndTable(False)
                    fs.WriteLine("*Some duplicate data will be present. PELTELIN2004+ software applications will produce duplicate files. ")
                    fs.WriteLine("These files are not considered invalid. However design files should not have duplicate data and will be shown in Red. ")
                    fs.WriteLine("The user must review this list to determine which files should be removed. ")
                    fs.WriteLine("<br/><br/>")
                End If
                If NodeExists(Node.Nodes(TK.Miscellaneous.ToString)).Checked Then
                    fmain.StatusBar1.Text = "Report - Miscellaneous Files"
                    lv = fmain.ListViewMiscellaneous
                    StartTable()
                    WriteFormattedHeader(Node.Nodes(TK.Miscellaneous.ToString).Text, lv.Columns)
                    WriteFormattedData(lv)
                    EndTable()
                End If
            End If

            'update progress bar 
            Try
                fmain.ProgressBar1.Value += deltaProgress
                Application.DoEvents()
            Catch
            End Try

            If NodeExists(ReportNode.Nodes(TK.MicroStation_Files.ToString)).Checked Then
                fmain.StatusBar1.Text = "Report - MicroStation Files"
                Node = ReportNode.Nodes(TK.MicroStation_Files.ToString)
                WriteSectionHeader(Node.Text)
                If Node.Nodes(TK.Non_Standard_File_Names.ToString).Checked Then
                    fmain.StatusBar1.Text = "Report - Non-Standard File Names"
                    lv = fmain.ListViewMSFileNames
                    StartTable()
                    WriteFormattedHeader(Node.Nodes(TK.Non_Standard_File_Names.ToString).Text & " (MicroStation Graphics Standards)", lv.Columns)
                    WriteFormattedData(lv)
                    EndTable()
                End If
                If Node.Nodes(TK.Quality_Control_Reports.ToString).Checked Then
                    lv = fmain.ListViewQCReport
                    ' The QC tables are written only when SearchForQCReports returns True;
                    ' otherwise a red failure row is written in their place.
                    If SearchForQCReports() Then
                        fmain.StatusBar1.Text = "Report - Quality Control Reports"
                        StartTable()
                        ' HeaderOnly writes just the title row of the outer table; each QC file
                        ' then gets its own nested table inside a single cell of that outer table.
                        WriteFormattedHeader(Node.Nodes(TK.Quality_Control_Reports.ToString).Text, lv.Columns, True)
                        fs.WriteLine("<tr><td>")
                        Dim n As Integer = 0
                        ' Each entry in the QC file list becomes one nested table, titled with the
                        ' trimmed entry text and using the QC list view's columns.
                        For Each Item As Object In fmain.ComboBoxQCFileList.Items
                            n += 1
                            fmain.Refresh()
                            StartTable()
                            WriteFormattedHeader(Item.ToString.Trim, lv.Columns)

                            'select item in QC file list 
                            'so the following list view will be filled out from the correct qc report
                            fmain.ComboBoxQCFileList.SelectedItem = Item

                            'write data from qc report
                            If QCReportStatus Then
                                ' WriteQCFormattedData returns True for an empty item collection,
                                ' and a single green row spanning every column then marks that QC
                                ' report as empty.
                                If WriteQCFormattedData(lv.Items) Then
                                    kolor = getHexColor(Color.Green)
                                    fs.WriteLine("<tr>")
                                    fs.WriteLine("   <td align=""center"" colspan=""" & lv.Columns.Count.ToString & """><font size=""1"" color=""" & kolor & """>Empty QC Report</font></td>")
                                    fs.WriteLine("</tr>")
                                End If
                            End If

                            ' n counts the files processed so far, so only the last nested table
                            ' is closed without a break. With three files, tables one and two get
                            ' a break, and table three is followed directly by the closing of the
                            ' outer cell.
                            If n < fmain.ComboBoxQCFileList.Items.Count Then
                                'break across multiple qc reports to help fit into page width
                                EndTable()
                            Else
                                EndTable(False)
                            End If
                        Next
                        ' Closes the single cell that holds the nested tables, then the outer
                        ' table opened before the loop.
                        fs.WriteLine("</td></tr>")
                        EndTable()
                    Else
                        'there was an issue with processing the Microstation file
                        fs.WriteLine("<tr><td><font size=""1"" color=""red"">Failed to process file</font></td></tr>")
                    End If
                End If
                If NodeExists(Node.Nodes(TK.Critical_Files.ToString)).Checked Then
                    fmain.StatusBar1.Text = "Report - Critical Files"
                    lv = fmain.ListViewCriticalFileReport
                    StartTable()
                    WriteFormattedHeader(Node.Nodes(TK.Critical_Files.ToString).Text, lv.Columns)
                    WriteFormattedData(lv)
                    EndTable()
                End If
                If NodeExists(Node.Nodes(TK.Design_Attributes.ToString)).Checked Then
                    ' The note written before the Design Attributes table states which source the
                    ' attribute data depends on, chosen by whether index data was loaded.
                    If EDIndexLoaded Then
                        fs.WriteLine("  <table border=0 align=center width=50%>")
                        fs.WriteLine("    <tr>")
                        fs.WriteLine("      <td>")
                        fs.WriteLine("        <font size=""1"" face=""Arial"" >")
                        fs.WriteLine("Please Note: FileChecker determined this to be a project with Index.xml data. ")
                        fs.WriteLine("Therefore the Design Attribute data depends on up-to-date project index data.")
                        fs.WriteLine("        </font>")
                        fs.WriteLine("      </td>")
                        fs.WriteLine("    </tr>")
                        fs.WriteLine("    </table>")
                        fs.Write("<br/>")
                    Else
                        fs.WriteLine("  <table border=0 align=center width=50%>")
                        fs.WriteLine("    <tr>")
                        fs.WriteLine("      <td>")
                        fs.WriteLine("        <font size=""1"" face=""Arial"" >")
                        fs.WriteLine("Please Note: FileChecker determined this to be a PELTELIN2002 project. ")
                        fs.WriteLine("The Design Attribute data depends on up-to-date individual design file attribute data files.")
                        fs.WriteLine("        </font>")
                        fs.WriteLine("      </td>")
                        fs.WriteLine("    </tr>")
                        fs.WriteLine("    </table>")
                        fs.Write("<br/>")
                    End If
                    fmain.StatusBar1.Text = "Report - Design Attributes Report"
                    lv = fmain.ListViewAttributeData
                    StartTable()
                    WriteFormattedHeader(Node.Nodes(TK.Design_Attributes.ToString).Text, lv.Columns)
                    WriteFormattedData(lv)
                    EndTable()
                End If
            End If

            'update progress bar 
            Try
                fmain.ProgressBar1.Value += deltaProgress
                Application.DoEvents()
            Catch
            End Try

            ' Sheet information has no sub-sections, so the section node's own text serves as both
            ' the section heading and the table title.
            If NodeExists(ReportNode.Nodes(TK.Sheet_Info.ToString)).Checked Then
                fmain.StatusBar1.Text = "Report - Sheet Information"
                Node = ReportNode.Nodes(TK.Sheet_Info.ToString)
                WriteSectionHeader(Node.Text)
                lv = fmain.ListViewSheetInfo
                StartTable()
                WriteFormattedHeader(Node.Text, lv.Columns)
                WriteFormattedData(lv)
                EndTable()
            End If

            'update progress bar 
            Try
                fmain.ProgressBar1.Value += deltaProgress
                Application.DoEvents()
            Catch
            End Try

            If NodeExists(ReportNode.Nodes(TK.Pedds_Files.ToString)).Checked Then
                fmain.StatusBar1.Text = "Report - Pedds Files"
                Node = ReportNode.Nodes(TK.Pedds_Files.ToString)
                WriteSectionHeader(Node.Text)
                If NodeExists(Node.Nodes(TK.Manifest_Files.ToString)).Checked Then
                    fmain.StatusBar1.Text = "Report - Pedds Manifest Files"
                    lv = fmain.ListViewPedds
                    StartTable()
                    WriteFormattedHeader(Node.Nodes(TK.Manifest_Files.ToString).Text, lv.Columns)
                    WriteFormattedData(lv)
                    EndTable()
                End If
                If NodeExists(Node.Nodes(TK.Signature_Files.ToString)).Checked Then
                    fmain.StatusBar1.Text = "Report - Pedds Signature Files"
                    lv = fmain.ListViewSignatureFiles
                    StartTable()
                    WriteFormattedHeader(Node.Nodes(TK.Signature_Files.ToString).Text, lv.Columns)
                    WriteFormattedData(lv)
                    EndTable()
                End If
                If NodeExists(Node.Nodes(TK.Disk_Files.ToString)).Checked Then
                    fmain.StatusBar1.Text = "Report - Pedds Disk Files"
                    lv = fmain.ListViewDiskFiles
                    StartTable()
                    WriteFormattedHeader(Node.Nodes(TK.Disk_Files.ToString).Text, lv.Columns)
                    WriteFormattedData(lv)
                    EndTable()
                End If
                If NodeExists(Node.Nodes(TK.Index_Files.ToString)).Checked Then
                    fmain.StatusBar1.Text = "Report - Pedds Index Files"
                    lv = fmain.ListViewIndexFiles
                    StartTable()
                    WriteFormattedHeader(Node.Nodes(TK.Index_Files.ToString).Text, lv.Columns)
                    WriteFormattedData(lv)
                    EndTable()
                End If
                ' Errors in this last sub-section are swallowed so the later sections and the
                ' footer are still written.
                Try
                    If NodeExists(Node.Nodes(TK.Not_Signed_or_Sealed_Files.ToString)).Checked Then
                        fmain.StatusBar1.Text = "Report - Pedds Extended, Not Signed/Sealed Files"
                        lv = fmain.ListViewNotSignedSealed
                        StartTable()
                        WriteFormattedHeader(Node.Nodes(TK.Not_Signed_or_Sealed_Files.ToString).Text, lv.Columns)
                        WriteFormattedData(lv)
                        EndTable()
                    End If
                Catch
                End Try
            End If

            'update progress bar 
            Try
                fmain.ProgressBar1.Value += deltaProgress
                Application.DoEvents()
            Catch
            End Try

            If NodeExists(ReportNode.Nodes(TK.File_Search.ToString)).Checked Then
                ' This section is written only when there are search results. A criteria table
                ' showing the filters and search text as typed comes first, followed by the
                ' results table.
                If fmain.ListViewSearchResults.Items.Count > 0 Then
                    fmain.StatusBar1.Text = "Report - File Search"
                    Node = ReportNode.Nodes(TK.File_Search.ToString)
                    WriteSectionHeader(Node.Text)
                    StartTable()
                    fs.WriteLine("<tr><td bgcolor=""silver""><font size=""2""><b>Search Criteria</b></font></td></tr>")
                    fs.WriteLine("<tr><td><font size=""1""><b>Name Filter = </b><i>" & fmain.TextBoxNameFilter.Text & "</i></font></td></tr>")
                    fs.WriteLine("<tr><td><font size=""1""><b>Type Filter = </b><i>" & fmain.ComboBoxTypeFilter.Text & "</i></font></td></tr>")
                    ' The label comes from the case-sensitive check box, so the report shows how
                    ' the search text was matched.
                    If fmain.CheckBoxCaseSensitive.Checked Then
                        fs.WriteLine("<tr><td><font size=""1""><b>Case Sensitive Search Text = </b><i>" & fmain.TextBoxSearchText.Text & "</i></font></td></tr>")
                    Else
                        fs.WriteLine("<tr><td><font size=""1""><b>Search Text = </b><i>" & fmain.TextBoxSearchText.Text & "</i></font></td></tr>")
                    End If
                    EndTable()
                    StartTable()
                    lv = fmain.ListViewSearchResults
                    ' The first column is skipped in both the header and the data call, so
                    ' captions and cells stay aligned one for one.
                    WriteFormattedHeader(Node.Text & " List", lv.Columns, False, True)
                    WriteFormattedData(lv, True)
                    EndTable()
                End If
            End If

            Dim AppName As String = Reflection.Assembly.GetExecutingAssembly().GetName().Name
            ' The version is built from the file version's major, minor and build parts; for
            ' example, parts 3, 1 and 250 give "v3.1.250".
            Dim Ver As String = "v" & FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly.Location).FileMajorPart & "." _
            & FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly.Location).FileMinorPart & "." _
            & FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly.Location).FileBuildPart
            Dim Year As String = ""
            Dim Copyright As String
            Try
                Copyright = FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly.Location).LegalCopyright & ", " & FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly.Location).CompanyName & ". All rights reserved."
                Year = "Copyright &copy;" & Copyright.Substring(InStr(Copyright, "©", CompareMethod.Text))
            Catch ex As Exception
                Year = "Copyright &copy; 2004-2013 Northwind Road Authority, All rights reserved."
            End Try

            fs.WriteLine("      <font size=""1"">" & AppName & " " & Ver & " - " & Year & "</font>")
            fs.WriteLine("    </font>")
            fs.WriteLine("  </body>")
            fs.WriteLine("</html>")

            ' The writer is closed before the file is opened externally, so its content is flushed
            ' to disk first. The status returns to Ready only when OpenFileCommand reports
            ' success.
            ReportNode = Nothing
            fs.Close()
            fmain.StatusBar1.Text = "External file open for, " & fname
            Application.DoEvents()
            If OpenFileCommand(fname) Then fmain.StatusBar1.Text = "Ready"

        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.OkOnly)
            ' Closing is wrapped in its own Try because the failure may have come from the writer
            ' itself.
            Try
                fs.Close()
            Catch
            End Try
            Exit Sub
        Finally
            ' Runs on every exit from the Try, including the Exit Sub in the Catch, so the cursor
            ' and progress bar are reset even after an error.
            fmain.Cursor = Cursors.Default
            fmain.ProgressBar1.Visible = False
        End Try

    End Sub

    ''' <summary>
    ''' Key lookups in a TreeNodeCollection yield Nothing for an unknown key. In that case a fresh
    ''' unchecked node is returned, so callers can read Checked without a null test and the section
    ''' is simply skipped.
    ''' </summary>
    Private Function NodeExists(ByVal node As TreeNode) As TreeNode
        If node Is Nothing Then
            Dim tempNode As New TreeNode("EmptyNode")
            tempNode.Checked = False
            Return tempNode
        Else
            Return node
        End If
    End Function

    ''' <summary>
    ''' Writes a centred, underlined navy heading that opens a report section. The title goes out as
    ''' given, without passing through Cvt2Html.
    ''' </summary>
    Private Sub WriteSectionHeader(ByVal Title As String)
        Try
            fs.WriteLine("<br/>")
            fs.WriteLine("<font color=""Navy"">")
            fs.WriteLine("    <center>")
            fs.WriteLine("        <h3>")
            fs.WriteLine("            <u>")
            fs.WriteLine("                " & Title)
            fs.WriteLine("            </u>")
            fs.WriteLine("        </h3>")
            fs.WriteLine("    </center>")
            fs.WriteLine("</font>")
        Catch ex As Exception
            MsgBox("Failed to write HTML section header. Reason: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Opens a full-width bordered table; each call must be matched by an EndTable call after the
    ''' rows are written.
    ''' </summary>
    Private Sub StartTable()
        Try
            fs.WriteLine("<table width=""100%"" border=""1"" bordercolor=""D1D9EC"" cellpadding=""2"" cellspacing=""0"">")
        Catch ex As Exception
            MsgBox("Failed to start HTML table. Reason: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Writes a title row spanning all columns, then a row of bold column captions aligned as in
    ''' the list view. With HeaderOnly, only the title row is written. SkipFirstColumn drops column
    ''' 0 so the captions match WriteFormattedData called with the same flag.
    ''' </summary>
    Private Sub WriteFormattedHeader(ByVal title As String, ByVal Cols As ListView.ColumnHeaderCollection, Optional ByVal HeaderOnly As Boolean = False, Optional ByVal SkipFirstColumn As Boolean = False)
        Dim align As String
        Dim colTitle As String
        Dim font As Integer
        Dim spc As String
        Dim n As Integer

        Try
            n = Cols.Count
            If HeaderOnly Then
                ' The colspan is the full column count, even when the first column is later
                ' skipped.
                fs.WriteLine("<tr><td bgcolor=""#C4DCFB"" colspan=""" & n & """ align=""center""><font size=""2""><b>" & title & "</b></font></td></tr><tr/>")
                Exit Sub
            Else
                fs.WriteLine("<tr><td bgcolor=""#C4DCFB"" colspan=""" & n & """ align=""center""><font size=""2""><b>" & title & "</b></font></td></tr><tr/>")
                fs.WriteLine("<tr>")
            End If
        Catch ex As Exception
            MsgBox("Could not output HTML data. Reason: " & ex.Message)
            Exit Sub
        End Try

        font = 1
        spc = vbSpc
        Try
            For Each col As ColumnHeader In Cols
                ' The empty branch leaves column 0 out when SkipFirstColumn is set.
                If SkipFirstColumn And col.Index = 0 Then

                Else
                    ' TextAlign names such as Left, Right and Center are written straight into the
                    ' HTML align attribute.
                    align = col.TextAlign.ToString
                    colTitle = col.Text
                    fs.WriteLine(spc & "<td align=""" & align & """ nowrap="""">")
                    fs.WriteLine(spc & spc & "<font size=""" & font & """>")
                    fs.WriteLine(spc & spc & spc & "<b>")
                    fs.WriteLine(spc & spc & spc & spc & colTitle)
                    fs.WriteLine(spc & spc & spc & "</b>")
                    fs.WriteLine(spc & spc & "</font>")
                    fs.WriteLine(spc & "</td>")
                End If
            Next
        Catch ex As Exception
            MsgBox("Failed to write HTML column header data. Reason: " & ex.Message)
        Finally
            ' The caption row is closed even when writing a caption fails, which keeps the row's
            ' tags paired.
            fs.WriteLine("</tr>")
        End Try
    End Sub

    ''' <summary>
    ''' Writes one table row per list item, carrying over the item's foreground and background
    ''' colours, with one cell per subitem aligned like its column. An item with a Tag gets an extra
    ''' full-width row showing the tag text as a comment.
    ''' </summary>
    Private Sub WriteFormattedData(ByVal lv As ListView, Optional ByVal SkipFirstColumn As Boolean = False)
        Dim align As String
        Dim font As Integer = 1
        Dim fgClr As String = "Black"
        Dim bgClr As String = "White"
        Dim ColIdx As Integer
        Dim commentClr As String

        Try
            For Each item As ListViewItem In lv.Items
                ColIdx = 0
                ' getHexColor turns the item's colours into strings for the bgcolor and color
                ' attributes, and every cell of the row shares them.
                fgClr = getHexColor(item.ForeColor)
                bgClr = getHexColor(item.BackColor)
                fs.WriteLine("<tr>")
                For Each subitem As ListViewItem.ListViewSubItem In item.SubItems
                    If SkipFirstColumn And ColIdx = 0 Then

                    Else
                        Try
                            ' A subitem beyond the list view's column count has no column to read,
                            ' so the lookup throws and the rest of that item's subitems are
                            ' dropped.
                            align = item.ListView.Columns(ColIdx).TextAlign.ToString
                        Catch
                            Exit For
                        End Try
                        fs.WriteLine("    <td bgcolor=""" & bgClr & """ align=""" & align & """ nowrap="""">")
                        fs.WriteLine("        <font size=""" & font & """ color=""" & fgClr & """>")
                        ' Blank text is written as &nbsp; so the cell still renders with its
                        ' border and background colour.
                        If subitem.Text.Trim = "" Then fs.WriteLine("&nbsp;") Else fs.WriteLine("            " & Cvt2Html(subitem.Text))
                        fs.WriteLine("        </font>")
                        fs.WriteLine("    </td>")
                    End If
                    ColIdx += 1
                Next

                Try
                    ' Items with fewer subitems than columns are padded with blank cells. For
                    ' example, 2 subitems and 4 columns leave ColIdx at 2, so i runs from 3 to 4
                    ' and two cells are added.
                    If ColIdx < lv.Columns.Count Then
                        For i As Integer = ColIdx + 1 To lv.Columns.Count
                            fs.WriteLine("    <td bgcolor=""" & bgClr & """>")
                            fs.WriteLine("        <font size=""" & font & """ color=""" & fgClr & """>")
                            fs.WriteLine("            &nbsp;")
                            fs.WriteLine("        </font>")
                            fs.WriteLine("    </td>")
                        Next
                    End If
                Catch
                End Try

                ' The Tag text is escaped like cell text and shown on its own row, so the comment
                ' never shifts the data columns.
                If item.Tag IsNot Nothing Then
                    'output associated comment
                    fs.WriteLine("<tr>")
                    commentClr = "#E6FFFF"
                    ' The comment cell spans every column. commentClr is reused, first as the pale
                    ' background and then as the dark green text colour.
                    fs.WriteLine("    <td bgcolor=""" & commentClr & """ colspan=""" & lv.Columns.Count.ToString & """>")
                    commentClr = "#008800"
                    fs.WriteLine("        <font size=""" & font & """ color=""" & commentClr & """>")
                    fs.WriteLine("            Comment: " & Cvt2Html(item.Tag.ToString))
                    fs.WriteLine("        </font>")
                    fs.WriteLine("    </td>")
                    fs.WriteLine("</tr>")
                End If
            Next
        Catch ex As Exception
            MsgBox("Failed to write Formatted data. Reason: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Writes the rows of one QC report in the same way as WriteFormattedData, but gives the fixed
    ''' pale background only to rows that carry a comment Tag. The result starts True; for an empty
    ''' collection the loop never runs and True is returned, which the caller turns into an Empty QC
    ''' Report row.
    ''' </summary>
    Private Function WriteQCFormattedData(ByVal Items As ListView.ListViewItemCollection) As Boolean
        Dim boolPass As Boolean = True
        Dim align As String
        Dim font As Integer = 1
        Dim fgClr As String = "Black"
        Dim ColIdx As Integer

        Try
            For Each item As ListViewItem In Items
                ColIdx = 0
                fgClr = getHexColor(item.ForeColor)
                If Not fgClr.Equals(Color.Green) Then boolPass = False
                fs.WriteLine("<tr>")
                ' Reset for each item because the comment row below reuses bgClr as its text
                ' colour.
                Dim bgClr As String = "#E6FFFF"
                For Each subitem As ListViewItem.ListViewSubItem In item.SubItems
                    align = item.ListView.Columns(ColIdx).TextAlign.ToString
                    ' After the loop, ColIdx equals the number of subitems written, and it becomes
                    ' the comment row's colspan.
                    ColIdx += 1
                    If item.Tag IsNot Nothing Then
                        fs.WriteLine("    <td  bgcolor=""" & bgClr & """ align=""" & align & """>")
                    Else
                        fs.WriteLine("    <td align=""" & align & """>")
                    End If
                    fs.WriteLine("        <font size=""" & font & """ color=""" & fgClr & """>")
                    fs.WriteLine("            " & Cvt2Html(subitem.Text))
                    fs.WriteLine("        </font>")
                    fs.WriteLine("    </td>")
                Next

                fs.WriteLine("</tr>")
                If item.Tag IsNot Nothing Then
                    'output associated comment
                    fs.WriteLine("<tr>")
                    fs.WriteLine("    <td bgcolor=""" & bgClr & """ colspan=""" & ColIdx & """>")
                    bgClr = "#008800"
                    fs.WriteLine("        <font size=""" & font & """ color=""" & bgClr & """>")
                    fs.WriteLine("            Comment: " & Cvt2Html(item.Tag.ToString))
                    fs.WriteLine("        </font>")
                    fs.WriteLine("    </td>")
                    fs.WriteLine("</tr>")
                End If
            Next
        Catch ex As Exception
            MsgBox("Failed to write HTML column header data. Reason: " & ex.Message)
        End Try

        Return boolPass
    End Function

    ''' <summary>
    ''' Closes the table opened by StartTable. LineBreak adds a break after it unless the caller
    ''' wants the following text placed directly below.
    ''' </summary>
    Private Sub EndTable(Optional ByVal LineBreak As Boolean = True)
        Try
            fs.WriteLine("</table>")
            If LineBreak Then fs.WriteLine("<br/>")
        Catch ex As Exception
            MsgBox("Failed to close HTML table. Reason: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Escapes text for HTML by building a new string one character at a time: &lt;, &gt;, the
    ''' double quote and the apostrophe become entities, and a bare &amp; becomes &amp;amp;. An
    ''' &amp; that already starts one of these five entities is kept, so escaped text is not escaped
    ''' twice; for example, "a&lt;b &amp; c&amp;lt;" becomes "a&amp;lt;b &amp;amp; c&amp;lt;".
    ''' </summary>
    Private Function Cvt2Html(ByVal text As String) As String
        Dim ReturnString As String = ""
        For i As Integer = 1 To Len(text)
            Select Case Mid(text, i, 1)
                Case "&"
                    'test for valid xml char
                    If InStr(i, text, "&amp;", CompareMethod.Text) = i Then
                        ReturnString = ReturnString & Mid(text, i, 1)
                    ElseIf InStr(i, text, "&lt;", CompareMethod.Text) = i Then
                        ReturnString = ReturnString & Mid(text, i, 1)
                    ElseIf InStr(i, text, "&gt;", CompareMethod.Text) = i Then
                        ReturnString = ReturnString & Mid(text, i, 1)
                    ElseIf InStr(i, text, "&quot;", CompareMethod.Text) = i Then
                        ReturnString = ReturnString & Mid(text, i, 1)
                    ElseIf InStr(i, text, "&apos;", CompareMethod.Text) = i Then
                        ReturnString = ReturnString & Mid(text, i, 1)
                    Else
                        ReturnString = ReturnString & "&amp;"
                    End If
                Case "<" : ReturnString = ReturnString & "&lt;"
                Case ">" : ReturnString = ReturnString & "&gt;"
                Case """" : ReturnString = ReturnString & "&quot;"
                Case "'" : ReturnString = ReturnString & "&apos;"
                ' All other characters are copied unchanged; an empty string gives an empty result
                ' because the loop never runs.
                Case Else
                    ReturnString = ReturnString & Mid(text, i, 1)
            End Select
        Next

        Return ReturnString
    End Function
End Module
