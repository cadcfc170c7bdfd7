' Runs a file search using the options on the main form, then fills the search results list view
' with one row per matching file, or one row per record position when multiple records are
' allowed. FileSearch copies the filters into a Search object and picks which files to search: all
' project files, every file in the previous results, or only the checked ones. It then calls
' SearchFiles and stores the returned collection in the module-level Results. Results is kept
' between calls, so a later narrowed search can map each list view row back to its SearchResult by
' index. The shared StopProcessing flag is polled while results are shown, and ExitSub resets the
' form when it is set.
Imports System.IO
Imports System.Windows.Forms
Imports System.Reflection

Module modFileSearch
    ''' <summary>
    ''' Holds the last search's results as a 1-based Collection. Its items line up with list view
    ''' rows by position only when each file produced exactly one row.
    ''' </summary>
    Private Results As Collection

    Friend Sub FileSearch()
        Dim sf = New Search
        Try
            'Load search parameters from search options in user interface.
            With fmain
                ' When not narrowing a previous search, old rows are cleared and both narrowing
                ' check boxes are unchecked and disabled, because there are no earlier results to
                ' narrow.
                If Not .CheckBoxSearchPreviousResults.Checked Then
                    'CLear search results and check box states.
                    .ListViewSearchResults.Items.Clear()
                    .CheckBoxSearchCheckedFilesOnly.Checked = False
                    .CheckBoxSearchCheckedFilesOnly.Enabled = False
                    .CheckBoxSearchPreviousResults.Checked = False
                    .CheckBoxSearchPreviousResults.Enabled = False
                End If
                'Get values from user interface.
                If .TextBoxNameFilter.Text.Trim = "[All Names]" Then
                    sf.NameFilter = ""
                Else
                    sf.NameFilter = .TextBoxNameFilter.Text
                End If
                ' With the regular-expression type option on, the free text box supplies the
                ' pattern and the combo box is ignored. Otherwise the combo box value is used as a
                ' plain type filter.
                If fmain.CheckBoxREType.Checked Then
                    sf.TypeFilterRegExp = .TextBoxTypeFilter.Text
                Else
                    If .ComboBoxTypeFilter.Text.Trim = "[All Types]" Then
                        sf.TypeFilter = ""
                    Else
                        sf.TypeFilter = .ComboBoxTypeFilter.Text
                    End If
                End If
                If .TextBoxSearchText.Text.Trim = "[Ignore Text]" Then
                    sf.TextFilter = ""
                Else
                    sf.TextFilter = .TextBoxSearchText.Text
                End If
                sf.RegExpName = .CheckBoxREName.Checked
                sf.RegExpType = .CheckBoxREType.Checked
                sf.RegExpText = .CheckBoxREText.Checked
                sf.CaseSensitive = .CheckBoxCaseSensitive.Checked
                sf.AllowMultipleRecords = .CheckBoxAllowMultipleRecords.Checked

                'Create filelist which will be searched.
                If .CheckBoxSearchPreviousResults.Checked Then
                    If .CheckBoxSearchCheckedFilesOnly.Checked Then
                        'Previous search results and checked only search option were selected.
                        'Create a String List of checked files in search results.
                        Dim cl = New Collection
                        Dim l As System.Windows.Forms.ListViewItem
                        ' Collection indexes start at 1 and ListViewItem.Index starts at 0, hence
                        ' the +1. For example, the row at Index 0 maps to Results item 1.
                        For Each l In .ListViewSearchResults.CheckedItems
                            cl.Add(CType(Results.Item(l.Index + 1), SearchResult).FileSpec)
                        Next
                        sf.SearchList = cl
                    Else
                        'Previous search results and checked only search option were NOT selected.
                        Dim al = New Collection
                        Dim l As System.Windows.Forms.ListViewItem
                        For Each l In .ListViewSearchResults.Items
                            al.Add(CType(Results(l.Index + 1), SearchResult).FileSpec)
                        Next
                        sf.SearchList = al
                    End If
                Else
                    'Not previous search results option, so search all project files.
                    sf.SearchList = slAllProjectFiles
                End If

                'Run search process
                .ListViewSearchResults.Items.Clear()
                Try
                    fmain.ProgressBar1.Visible = True
                Catch
                End Try

                ' SearchFiles replaces Results before anything is shown. A Nothing result is
                ' treated as no files found, and the user hears a beep.
                Results = sf.SearchFiles()
                'Logic to determine if processing should be stopped.
                If StopProcessing = True Then
                    ' Each stop check calls ExitSub and returns at once, leaving the rows added so
                    ' far in place.
                    ExitSub()
                    Return
                End If

                'Start process of displaying search results.
                fmain.StatusBar1.Text = "Processing search results..."
                ' DoEvents lets the form repaint and react to a stop request while the list is
                ' built. This is why the loops below test StopProcessing again after such calls.
                Application.DoEvents()
                Dim idxRecordsCount As Integer = 0
                If Results Is Nothing Then
                    Beep()
                    .StatusBar1.Text = "No files found"
                Else
                    If StopProcessing = True Then
                        ExitSub()
                        Return
                    End If
                    Try
                        ' The progress bar maximum is the number of result files, and it advances
                        ' by one for each file, not for each record row.
                        .ProgressBar1.Maximum = Results.Count
                        .ProgressBar1.Value = 0
                    Catch ex As Exception
                    End Try


                    'Set up listview based on search results.
                    For Each o In Results
                        If StopProcessing = True Then
                            ExitSub()
                            Return
                        End If
                        Try
                            fmain.ProgressBar1.Value += 1
                        Catch
                        End Try
                        Dim sr As SearchResult
                        sr = CType(o, SearchResult)
                        Dim f As New FileInfo(sr.FileSpec)
                        'Create a new listview item based on a file reference.
                        Dim ls As New ListViewItem
                        'Add filename
                        ls.SubItems.Add(Path.GetFileNameWithoutExtension(f.Name).ToLower)
                        'Add type
                        Try
                            ' The type column is the extension without its leading dot,
                            ' lowercased. For example, ".DGN" becomes "dgn".
                            ls.SubItems.Add(Mid(f.Extension, 2).ToLower)
                        Catch
                            ls.SubItems.Add(f.Extension.Trim)
                        End Try
                        'Add path
                        ls.SubItems.Add(MakeRelative(f.DirectoryName, "").ToLower)
                        'Add size
                        ls.SubItems.Add(getSize(f.FullName))
                        'Add date modified
                        ls.SubItems.Add(getModDate(f.FullName))
                        fmain.StatusBar1.Text = "Processing search results - " & f.Name
                        ' In multiple-record mode, each FilePosition in sr.Position.Records yields
                        ' its own row with its row, column and text. Otherwise the single
                        ' sr.Position fills one row for the file.
                        If .CheckBoxAllowMultipleRecords.Checked Then
                            Dim fp As Object
                            'Add a row for each record position found 
                            For Each fp In sr.Position.Records
                                If StopProcessing = True Then
                                    ExitSub()
                                    Return
                                End If
                                Try
                                    ' Adds the nested record count of this position, or 1 when
                                    ' that count cannot be read.
                                    idxRecordsCount = idxRecordsCount + CType(fp, FilePosition).Records.Count
                                Catch
                                    idxRecordsCount = idxRecordsCount + 1
                                End Try
                                Dim ls0 As New ListViewItem
                                ' Cloning ls gives every record row the same file name, type,
                                ' path, size and date columns before its own record columns are
                                ' appended.
                                ls0 = CType(ls.Clone, ListViewItem)
                                'Add record
                                Dim fpmemb As FilePosition = CType(fp, FilePosition)
                                ls0.SubItems.Add(fpmemb.Row.ToString)
                                'Add column
                                ls0.SubItems.Add(fpmemb.Col.ToString)
                                'Add search text
                                ls0.SubItems.Add(sr.SearchText)
                                'Add text
                                ls0.SubItems.Add(fpmemb.Text)
                                .ListViewSearchResults.Items.Add(ls0)
                                Application.DoEvents()
                            Next
                        Else
                            'Add record
                            ls.SubItems.Add(sr.Position.Row.ToString)
                            'Add column
                            ls.SubItems.Add(sr.Position.Col.ToString)
                            'Add search text
                            ls.SubItems.Add(sr.SearchText)
                            'Add text
                            ls.SubItems.Add(sr.Position.Text)
                            .ListViewSearchResults.Items.Add(ls)
                            Application.DoEvents()
                        End If
                    Next
                End If
                'Enable check box to allow user to restrict search next time
                If .ListViewSearchResults.Items.Count > 0 And (.CheckBoxAllowMultipleRecords.Checked = False) Then
                    ' Searching previous results is offered only when rows exist and multiple
                    ' records is off, because narrowing relies on the row index matching the
                    ' Results index.
                    .CheckBoxSearchPreviousResults.Enabled = True
                Else
                    .CheckBoxSearchPreviousResults.Checked = False
                    .CheckBoxSearchPreviousResults.Enabled = False
                    .CheckBoxSearchCheckedFilesOnly.Checked = False
                    .CheckBoxSearchCheckedFilesOnly.Enabled = False

                End If
                'Display number files and records found in status bar.
                Dim m As String = ""
                Dim fc As Integer
                Try
                    fc = .ListViewSearchResults.Items.Count
                Catch ex As Exception
                    fc = 0
                End Try
                ' In multiple-record mode the row count is the record count. For example, 7 rows
                ' from 3 files gives "7 records found in 3 files."
                If .CheckBoxAllowMultipleRecords.Checked Then
                    Dim c As Integer
                    Try
                        c = .ListViewSearchResults.Items.Count
                    Catch ex As Exception
                        c = 0
                    End Try
                    If c = 1 Then
                        m = "1 record found in "
                    ElseIf c > 1 Then
                        m = c.ToString & " records found in "
                    Else
                        m = ""
                    End If
                End If
                ' With multiple records off, m starts empty, so the status reads, for example, "3
                ' files." A single file gives " 1 file." with a leading space.
                If Results IsNot Nothing Then
                    If Results.Count = 1 Then
                        m = m & " 1 file."
                    Else
                        m = m & Results.Count.ToString & " files."
                    End If
                    .StatusBar1.Text = m
                End If
            End With
        Catch ex As Exception
            ' Any unexpected exception ends the search with a message box. The progress bar is
            ' still hidden by the step that follows.
            MsgBox("Unexpected termination. Reason: " & ex.Message)
        End Try
        Try
            fmain.ProgressBar1.Visible = False
        Catch
        End Try
    End Sub
    
    ''' <summary>
    ''' Handles a user stop by clearing StopProcessing so later work can run, then asking the form
    ''' to reset its search state.
    ''' </summary>
    Private Sub ExitSub()
        fmain.StatusBar1.Text = "Search reset by user."
        fmain.ProgressBar1.Visible = False 'Resets progress bar.
        StopProcessing = False 'Lets rest of app resume processing.
        fmain.ResetFileSearch()
    End Sub

End Module
