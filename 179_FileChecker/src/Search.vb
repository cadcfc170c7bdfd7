' Narrows a list of file paths in three passes (by base name, by extension, then by text inside
' each file) and returns the survivors as SearchResult objects. Callers set the filters and
' SearchList through the write-only properties, then call SearchFiles, which normalizes the
' filters and chains fNameFilter, fTypeFilter and fTextFilter so each pass sees only the previous
' pass's output. Every pass resets and advances fmain's progress bar, shows files in its status
' bar and calls Application.DoEvents. Each pass returns an empty collection as soon as
' StopProcessing is True.
Option Strict Off
Option Explicit On
Public Class Search
    Private mvarNameFilter As String
    Private mvarTypeFilter As String
    Private mvarTypeFilterRegExp As String
    Private mvarTextFilter As String
    Private mvarFileSpec As String
    Private mvarRegExpName As Boolean
    Private mvarRegExpType As Boolean
    Private mvarRegExpText As Boolean
    Private mvarCaseSensitive As Boolean
    Private mvarSearchList As Collection
    Private mvarAllowMultipleRecords As Boolean

    ''' <summary>
    ''' NameFilter and TextFilter must be set beforehand, and TypeFilter too unless RegExpType is
    ''' on, because Trim is called on them.
    ''' </summary>
    Public Function SearchFiles() As Collection
        Dim lName As String
        Dim lType As String
        Dim lText As String

        lName = mvarNameFilter
        ' Without regex mode, wildcards and spaces are removed so the filter becomes plain text,
        ' e.g. " ab*c? " becomes "abc". A leading asterisk is kept to mark a contains search.
        If mvarRegExpName = False Then
            lName = lName.Trim.Replace("?", "")
            If lName.StartsWith("*") Then
                lName = "*" & lName.Replace("*", "")
            Else
                lName = lName.Replace("*", "")
            End If
            lName = lName.Replace(" ", "")
        End If

        ' In regex mode the separate TypeFilterRegExp is used unchanged. Otherwise wildcards and
        ' spaces are removed, e.g. "*.vb; *.cs" becomes ".vb;.cs".
        If mvarRegExpType = False Then
            lType = mvarTypeFilter
            lType = lType.Trim.Replace("?", "")
            lType = lType.Replace("*", "")
            lType = lType.Replace(" ", "")
        Else
            lType = mvarTypeFilterRegExp
        End If

        lText = mvarTextFilter.Trim
        ' Regex text is left as typed, since RegularExpressionSearch applies IgnoreCase itself
        ' when the search is not case-sensitive.
        If mvarCaseSensitive = False AndAlso mvarRegExpText = False Then
            lText = lText.ToLower
        End If

        ' The innermost call runs first: the name filter's output feeds the type filter, whose
        ' output feeds the text filter.
        SearchFiles = fTextFilter(lText, fTypeFilter(lType, fNameFilter(lName)))

    End Function
    Private Function fNameFilter(ByVal filter As String) As Collection
        Dim colNewSearch As New Collection
        Dim lstr As String
        Dim m As System.Text.RegularExpressions.Match
        Dim rgxp As System.Text.RegularExpressions.Regex

        Try
            fmain.ProgressBar1.Maximum = mvarSearchList.Count
            fmain.ProgressBar1.Value = 0
        Catch
        End Try ' in case I wish to remove the progress bar from the GUI

        ' An empty filter returns mvarSearchList itself rather than a copy; the progress bar has
        ' already been reset by then.
        If filter = "" Then
            fNameFilter = mvarSearchList
            Exit Function
        End If

        Try
            ' A pattern that fails to compile is reported once and yields an empty collection,
            ' which then empties every later pass.
            If mvarRegExpName = True Then rgxp = New System.Text.RegularExpressions.Regex(filter)
        Catch ex As Exception
            MsgBox("Regular expression exception. Reason: " & ex.Message)
            fNameFilter = colNewSearch
            Exit Function
        End Try

        For Each lFile As String In mvarSearchList
            If StopProcessing Then
                Return New Collection
            End If
            ' Only the file name without folder or extension is tested, e.g. "C:\src\abcdef.txt"
            ' gives "abcdef". In regex mode it is lowercased, matching the lowercased NameFilter.
            lstr = IO.Path.GetFileNameWithoutExtension(lFile)
            Try
                fmain.ProgressBar1.Value += 1
            Catch
            End Try ' in case I wish to remove the progress bar from the GUI
            fmain.StatusBar1.Text = "Searching - " & lFile
            Application.DoEvents()

            If mvarRegExpName = True Then
                m = rgxp.Match(lstr.ToLower)
                If m.Success Then
                    colNewSearch.Add(lFile)
                End If
            Else
                ' With a leading asterisk, the rest may appear anywhere ("*cde" keeps "abcdef").
                ' Otherwise it must start the name: "abc" keeps "abcdef", but "bcd" gives InStr 2
                ' and drops it. Both ignore case.
                If Mid(filter, 1, 1) = "*" Then
                    If InStr(lstr, Mid(filter, 2), CompareMethod.Text) Then
                        colNewSearch.Add(lFile)
                    End If
                Else
                    If InStr(lstr, filter, CompareMethod.Text) = 1 Then
                        colNewSearch.Add(lFile)
                    End If
                End If
            End If
        Next

        Return colNewSearch

    End Function
    Private Function fTypeFilter(ByVal filter As String, ByVal Files As Collection) As Collection
        Dim colNewSearch As New Collection
        Dim lstr As String
        Dim m As System.Text.RegularExpressions.Match
        Dim rgxp As System.Text.RegularExpressions.Regex

        Try
            fmain.ProgressBar1.Maximum = Files.Count
            fmain.ProgressBar1.Value = 0
        Catch
        End Try ' in case I wish to remove the progress bar from the GUI

        ' Nothing also equals "" in this comparison, so an unset TypeFilterRegExp in regex mode
        ' passes every file through.
        If filter = "" Then
            Return Files
        End If

        Try
            ' The pattern is compiled in both modes, but only regex mode uses it.
            rgxp = New System.Text.RegularExpressions.Regex(filter)
        Catch ex As Exception
            MsgBox("Regular expression exception. Reason: " & ex.Message)
            fTypeFilter = colNewSearch
            Exit Function
        End Try

        For Each lFile As String In Files
            If StopProcessing Then
                Return New Collection
            End If
            Try
                fmain.ProgressBar1.Value += 1
            Catch
            End Try ' in case I wish to remove the progress bar from the GUI
            fmain.StatusBar1.Text = "Searching - " & lFile
            Application.DoEvents()

            ' The extension is lowercased with its dot, e.g. ".vb"; a file without one gives "".
            lstr = IO.Path.GetExtension(lFile).Trim.ToLower
            If mvarRegExpType = True Then
                ' In regex mode the dot is dropped so the pattern sees "vb". The match is
                ' unanchored, so a pattern "v" also keeps ".vb" files.
                If Mid(lstr, 1, 1) = "." AndAlso lstr.Length > 1 Then
                    lstr = Mid(lstr, 2)
                End If
                m = rgxp.Match(lstr)
                If m.Success Then
                    colNewSearch.Add(lFile)
                End If
            Else
                ' The extension must equal one of the entries in the filter text, e.g. ".vb" is
                ' found in ".cs,.vb" or ".cs;.vb". Files without an extension never pass.
                If lstr <> "" AndAlso InStr("," & filter.Replace(";", ",") & ",", "," & lstr & ",", CompareMethod.Text) Then
                    colNewSearch.Add(lFile)
                End If
            End If
        Next

        Return colNewSearch

    End Function
    ''' <summary>
    ''' Turns each path into a SearchResult. With an empty filter, every file is kept with position
    ''' (-1, -1) and text "na" without being opened. Otherwise each file is read through FindText
    ''' and kept only if it had a hit.
    ''' </summary>
    Private Function fTextFilter(ByVal filter As String, ByVal files As Collection) As Collection
        Dim colFPResults As New Collection

        Try
            fmain.ProgressBar1.Maximum = files.Count
            fmain.ProgressBar1.Value = 0
        Catch
        End Try

        If filter = "" Then
            For Each fname As String In files
                If StopProcessing Then
                    Return New Collection
                End If
                Try
                    fmain.ProgressBar1.Value += 1
                Catch
                End Try
                Dim x As New SearchResult(fname, New FilePosition(-1, -1))
                x.SearchText = filter
                x.Position.Text = "na"
                colFPResults.Add(x)
            Next
        Else
            If mvarRegExpText = True Then
                ' The pattern is compiled here only to reject a bad one before any file is read;
                ' RegularExpressionSearch compiles it again for each line.
                Try
                    Dim rgxp As New System.Text.RegularExpressions.Regex(filter)
                Catch ex As Exception
                    MsgBox("Regular expression exception. Reason: " & ex.Message)
                    Return colFPResults
                End Try
            End If
            For Each fname As String In files
                If StopProcessing Then
                    Return New Collection
                End If
                Try
                    fmain.ProgressBar1.Value += 1
                Catch
                End Try
                fmain.StatusBar1.Text = "Searching - " & fname
                Dim x As New SearchResult(fname, FindText(fname, filter))
                If Not x.Position Is Nothing Then
                    ' FindText returns a position with Col 0 and an empty Records when nothing
                    ' matched, so that case is dropped. It returns Nothing on a read failure.
                    If (x.Position.Col > 1 Or x.Position.Records.Count > 0) Then
                        x.SearchText = filter
                        colFPResults.Add(x)
                    End If
                End If
            Next
        End If

        Return colFPResults

    End Function
    ''' <summary>
    ''' Scans the file line by line with 1-based row and column numbers. Each hit becomes a
    ''' FilePosition with a snippet from BracketText and goes into one collection; unless
    ''' AllowMultipleRecords is set, the scan stops at the first hit. The FilePosition returned is
    ''' the last hit, or the initial empty one if there were none, and its Records holds every hit.
    ''' A file that cannot be opened returns Nothing silently, while a read error shows a message
    ''' and returns Nothing.
    ''' </summary>
    Private Function FindText(ByVal name As String, ByVal text As String) As FilePosition
        Dim sr As IO.StreamReader
        Dim i As New IO.FileInfo(name)
        Dim id As SearchResult
        Dim source As String
        Dim row As Integer
        Dim col As Integer

        fmain.StatusBar1.Text = i.Name
        Application.DoEvents()
        Dim lstr As String
        Dim colFPResults As New Collection

        row = 0
        col = 0
        Try
            sr = New IO.StreamReader(i.FullName)
            Try
                Dim x As New FilePosition
                lstr = ""
                Do
                    row += 1
                    lstr = sr.ReadLine
                    If lstr Is Nothing Then Exit Do
                    If mvarRegExpText = True Then
                        col = RegularExpressionSearch(lstr, text)
                    Else
                        If mvarCaseSensitive = False Then
                            ' CompareMethod.Text ignores case and Binary compares exactly. InStr
                            ' gives a 1-based column, or 0 when the text is absent.
                            col = InStr(lstr, text, CompareMethod.Text)
                        Else
                            col = InStr(lstr, text, CompareMethod.Binary)
                        End If
                    End If
                    If col > 0 Then
                        x = New FilePosition(row, col)
                        ' Len(text) tells BracketText the length of the search string, counted
                        ' from col.
                        x.Text = BracketText(lstr, col, Len(text))
                        colFPResults.Add(x)
                        If mvarAllowMultipleRecords = False Then
                            Exit Do
                        End If
                    End If
                Loop
                If Not x Is Nothing Then
                    x.Records = colFPResults
                End If
                Return x
            Catch ex As Exception
                MsgBox("Read exception: " & ex.Message)
                Return Nothing
            Finally
                sr.Close()
            End Try
        Catch ex As Exception

        End Try
        Return Nothing
    End Function
    ''' <summary>
    ''' Returns the 1-based column of the first match, or -1 when nothing matches or the pattern is
    ''' invalid. The regex is rebuilt on every call, with IgnoreCase unless CaseSensitive is set.
    ''' </summary>
    Private Function RegularExpressionSearch(ByVal buffer As String, ByVal search As String) As Integer
        Dim m As System.Text.RegularExpressions.Match
        Dim rgxp As System.Text.RegularExpressions.Regex
        Dim pos As Integer = -1

        Try
            If mvarCaseSensitive = True Then
                rgxp = New System.Text.RegularExpressions.Regex(search)
            Else
                rgxp = New System.Text.RegularExpressions.Regex(search, System.Text.RegularExpressions.RegexOptions.IgnoreCase)
            End If
            m = rgxp.Match(buffer)

            If m.Success = True Then
                pos = m.Index + 1
            End If
        Catch

        End Try
        Return pos
    End Function
    ''' <summary>
    ''' The name and type filters are lowercased on entry. TextFilter keeps its case because
    ''' SearchFiles decides later whether to lower it.
    ''' </summary>
    Public WriteOnly Property NameFilter() As String
        Set(ByVal Value As String)
            mvarNameFilter = Value.ToLower
        End Set
    End Property
    Public WriteOnly Property TypeFilterRegExp() As String
        Set(ByVal Value As String)
            mvarTypeFilterRegExp = Value.ToLower
        End Set
    End Property
    Public WriteOnly Property TypeFilter() As String
        Set(ByVal Value As String)
            mvarTypeFilter = Value.ToLower
        End Set
    End Property
    Public WriteOnly Property TextFilter() As String
        Set(ByVal Value As String)
            mvarTextFilter = Value
        End Set
    End Property
    Public WriteOnly Property RegExpName() As Boolean
        Set(ByVal Value As Boolean)
            mvarRegExpName = Value
        End Set
    End Property
    Public WriteOnly Property RegExpType() As Boolean
        Set(ByVal Value As Boolean)
            mvarRegExpType = Value
        End Set
    End Property
    Public WriteOnly Property CaseSensitive() As Boolean
        Set(ByVal Value As Boolean)
            mvarCaseSensitive = Value
        End Set
    End Property
    Public WriteOnly Property RegExpText() As Boolean
        Set(ByVal Value As Boolean)
            mvarRegExpText = Value
        End Set
    End Property
    ''' <summary>
    ''' Accepts either a SortedList, whose keys become the path list, or a Collection used as is.
    ''' </summary>
    Public WriteOnly Property SearchList() As Object
        Set(ByVal Value As Object)
            mvarSearchList = getCollection(Value)
        End Set
    End Property
    Public WriteOnly Property AllowMultipleRecords() As Boolean
        Set(ByVal Value As Boolean)
            mvarAllowMultipleRecords = Value
        End Set
    End Property
    ''' <summary>
    ''' A SortedList is converted key by key. Otherwise the late-bound return converts col to a
    ''' Collection, and anything that is not one falls into the inner catch and gives Nothing.
    ''' </summary>
    Private Function getCollection(ByVal col As Object) As Collection
        Try
            Return getCollection(DirectCast(col, System.Collections.SortedList))
        Catch
            Try
                Return col
            Catch
                Return Nothing
            End Try
        End Try
    End Function
    ''' <summary>
    ''' Keys come in the SortedList's sorted order and are converted with ToString. A Nothing list
    ''' throws in the loop and gives Nothing.
    ''' </summary>
    Private Function getCollection(ByVal sl As System.Collections.SortedList) As Collection
        Try
            Dim dir As System.Collections.DictionaryEntry
            Dim col As New Collection
            For Each dir In sl
                col.Add(dir.Key.ToString)
            Next
            Return col
        Catch
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Cuts a line down to a snippet around the hit at column col: at most 35 characters before it,
    ''' with a leading "...", then the line from the hit on, cut to 35 characters with a trailing
    ''' "..." once more than 35 characters follow the stl-long hit.
    ''' </summary>
    Private Function BracketText(ByVal buf As String, ByVal col As Integer, ByVal stl As Integer) As String
        Try
            Dim first As String = Mid(buf, 1, col - 1)
            Dim last As String = Mid(buf, col)
            Dim value As String

            ' Example: with col 50, first holds 49 characters and Mid(first, 15) keeps the last 35
            ' of them.
            If col > 35 Then
                value = "..." & Mid(first, col - 35)
            Else
                value = first
            End If

            ' Example: a 100-character line with col 50 and stl 5 leaves last at 51 characters; 51
            ' - 5 - 35 = 11 > 0, so only its first 35 are kept and "..." is appended.
            If (Len(last) - stl - 35) > 0 Then
                value &= Mid(last, 1, 35) & "..."
            Else
                value &= last
            End If
            Return value
        Catch
            Return buf
        End Try
    End Function
End Class
