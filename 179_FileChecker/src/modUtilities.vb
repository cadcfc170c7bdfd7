' Shared helpers that check project files and folders against naming, size and location rules, and
' post the results as coloured rows in the main form's list views. A tree walk fills the
' slAllProjectFiles and slAllProjectFileTypes collections. InValidName then judges single files or
' folders, using getSize for size classes, TestPath for characters and MakeRelative for display
' paths. The remaining routines format paths, dates, sizes, hashes and colours, and sort list
' views by clicked column. Option Compare Text makes every =, <, > and InStr comparison in the
' module case-insensitive, including the character-range tests.
Option Compare Text
Option Strict Off
Option Explicit On

Imports System
Imports System.IO
Imports System.Collections
Imports System.Security
Imports System.Security.Cryptography
Imports System.Math
Imports System.Diagnostics

Module modUtilities
    ''' <summary>
    ''' Maps a value whose text contains "[Red]" to red and "[Green]" to green, checked in that
    ''' order; anything else, or a failed string conversion, gives goldenrod, while Nothing gives
    ''' red.
    ''' </summary>
    Friend Function getColor(ByVal diColor As Object) As Color
        If diColor Is Nothing Then
            Return Color.Red
        End If
        Try
            Dim sColor As String
            sColor = CStr(diColor)
            If InStr(sColor, "[Red]", CompareMethod.Text) > 0 Then
                Return Color.Red
            End If
            If InStr(sColor, "[Green]", CompareMethod.Text) > 0 Then
                Return Color.Green
            End If
            Return Color.Goldenrod
        Catch
            Return Color.Goldenrod
        End Try
    End Function
    ''' <summary>
    ''' Walks the keys of slProjectFolders from the last index down and strips the first key that
    ''' ends the path, returning the leading part; with no match, or on any error, it returns "?".
    ''' </summary>
    Friend Function SubstitutePath(ByVal path As String) As String
        Try
            Dim key As String
            Dim i As Integer
            i = slProjectFolders.Count - 1
            While i >= 0
                key = slProjectFolders.GetKey(i).ToString
                ' Under Option Compare Text this suffix test ignores case, so "C:\A\Docs" matches
                ' a key "docs".
                If Right(path, key.Length) = key Then
                    Return Left(path, path.Length - key.Length)
                End If
                i -= 1
            End While
        Catch
        End Try
        Return "?"
    End Function

    Friend Sub NothingToReport(ByVal lv As ListView)
        NothingToReport(lv, Color.Green)
    End Sub

    ''' <summary>
    ''' Adds a "Nothing to report." row only when the list is empty, so real results are never mixed
    ''' with the placeholder.
    ''' </summary>
    Friend Sub NothingToReport(ByVal lv As ListView, ByVal Co As Color)
        Try
            If lv.Items.Count = 0 Then
                Dim lvi As New ListViewItem("Nothing to report.")
                lvi.ForeColor = Co
                lv.Items.Add(lvi)
            End If
            ' LoadComments runs whether or not the placeholder was added.
            fmain.LoadComments(lv)
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Expands the node and then each ancestor up to the root, so the node ends up visible in the
    ''' tree.
    ''' </summary>
    Friend Sub ExpandNodes(ByVal xNode As TreeNode)
        Try
            While Not xNode Is Nothing
                xNode.Expand()
                xNode = xNode.Parent
            End While
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' An empty RootPath falls back to ProjectPath, and the root always gets a trailing backslash
    ''' before matching.
    ''' </summary>
    Friend Function MakeRelative(ByVal FullPath As String, _
            Optional ByVal RootPath As String = "") As String
        Try
            If RootPath = "" Then
                RootPath = AppendSlash(ProjectPath)
            End If
            If RootPath = "root" Then
                RootPath = RootPath & "\"
            Else
                RootPath = AppendSlash(RootPath)
            End If
            ' InStr returns a position, and any non-zero value counts as True. For example, root
            ' "C:\Proj\" and "C:\Proj\Docs" give ".\Docs", while a path outside the root is
            ' returned unchanged.
            If InStr(AppendSlash(FullPath.ToLower), RootPath.ToLower, CompareMethod.Text) Then
                Return ".\" & Mid(FullPath, Len(RootPath) + 1)
            End If
            Return FullPath
        Catch ex As Exception
            Return FullPath
        End Try
    End Function
    ''' <summary>
    ''' Judges one folder (isFolder True, xNode required) or one file (FullPath). Reasons build up
    ''' as "text; " fragments, and a colour is picked for the row. The row goes to the
    ''' invalid-folder list, or to the file lists, depending on the result.
    ''' </summary>
    Friend Sub InValidName(Optional ByVal xNode As TreeNode = Nothing, _
                        Optional ByVal FullPath As String = "", _
                        Optional ByVal isFolder As Boolean = False)
        Dim lvi As ListViewItem
        Dim Reason As String = ""
        Dim FileName As String
        Dim RelativePath As String = ""
        Dim FolderName As String

        ' When FullPath is empty the node text is used, so xNode must be supplied in that case.
        If FullPath = "" Then FullPath = xNode.Text
        If isFolder Then
            RelativePath = MakeRelative(xNode.FullPath)
            If Len(xNode.FullPath) > 255 Then
                Reason = Reason & "Full path > 255 characters; "
            End If
            FolderName = FullPath
            If Len(FolderName) > 16 Then
                Reason = Reason & "Folder name > 16 characters; "
            End If
            TestPath(Reason, FolderName)
            If Reason <> "" Then
                ' The tree node only moves from green to red, so a goldenrod node already flagged
                ' elsewhere keeps its colour.
                If xNode.ForeColor = Color.Green Then
                    xNode.ForeColor = Color.Red
                End If
            End If
        Else
            FileName = Path.GetFileName(FullPath)
            If Len(FullPath) > 255 Then
                Reason = Reason & "Path > 255 characters; "
            End If
            FileName = Path.GetFileName(FullPath)
            TestPath(Reason, FileName)
        End If
        Dim sColor As Color = Color.Green
        If isFolder Then
            Dim iMeta As Integer
            Dim tPath As String
            If RelativePath = "." Then
                RelativePath = ProjectPath.ToLower
            Else
                ' A position above 3 means "_meta_info" is not directly under the root.
                ' ".\_meta_info" finds it at 3 and passes, while ".\docs\_meta_info" finds it at 8
                ' and is flagged.
                iMeta = InStr(RelativePath, "_meta_info", CompareMethod.Text)
                If iMeta > 3 Then
                    Reason = Reason & "Meta Info is not allowed in this location. " & _
                        "Ref. files attachments may be affected; "
                    sColor = Color.Red
                End If

                Try
                    ' The empty-folder warning only applies in digital-delivery mode, and only
                    ' when nothing red has been found yet. The top-level meta-info folder is
                    ' exempt; any error in the lookup is ignored.
                    If DigitalDelivery Then
                        tPath = Path.Combine(ProjectPath, RelativePath)
                        If New System.IO.DirectoryInfo(tPath).GetFiles.Count = 0 Then
                            If Trim(RelativePath).ToLower <> ".\_meta_info" Then
                                If sColor = Color.Green Then
                                    Reason = Reason & "No files found in folder; "
                                    sColor = Color.Goldenrod
                                    If xNode.ForeColor = Color.Green Then
                                        xNode.ForeColor = Color.Goldenrod
                                    End If
                                End If
                            End If
                        End If
                    End If
                Catch ex As Exception
                End Try
            End If
            lvi = New ListViewItem(RelativePath)
            If Reason <> "" Then
                If sColor = Color.Green Then
                    sColor = Color.Red
                End If
                ' Drops the trailing "; " of the last fragment and closes the text with ". ".
                Reason = Mid(Reason, 1, Len(Reason) - 2) & ". "
            Else
                Reason = "OK"
            End If
        Else
            ' File rows carry these columns in order: lower-cased base name, extension without the
            ' dot, relative folder, size, modified date, then the reason text added at the end.
            Dim tFi As New System.IO.FileInfo(FullPath)
            lvi = New ListViewItem(Path.GetFileNameWithoutExtension(tFi.Name).ToLower)

            Dim sSize As String
            Dim iColor As New Color
            Try
                lvi.SubItems.Add(Mid(tFi.Extension, 2).ToLower)
            Catch ex As Exception
                lvi.SubItems.Add("")
            End Try
            lvi.SubItems.Add(MakeRelative(tFi.DirectoryName).ToLower)
            ' getSize reports a size class through iColor. Red means a zero or unknown size, and
            ' the other colours are warnings that are handled below.
            sSize = getSize(FullPath, iColor)
            lvi.SubItems.Add(sSize)
            If iColor.Equals(Color.Red) Then
                If sSize = "?" Then
                    Reason = Reason & "File size unknown; "
                Else
                    Reason = Reason & "Zero length file; "
                End If
            End If

            ' Any reason so far, whether from path length, characters or size, makes the row red.
            If Reason <> "" Then
                sColor = Color.Red
            End If
            ' The size warnings are checked after the red test, so a large or tiny file sets
            ' goldenrod.
            If iColor.Equals(Color.Orange) Then
                Reason = Reason & "File size > 100 MB; "
                sColor = Color.Goldenrod
            ElseIf iColor.Equals(Color.OrangeRed) Then
                Reason = Reason & "File size > 200 MB; "
                sColor = Color.Goldenrod
            ElseIf iColor.Equals(Color.Purple) Then
                Reason = Reason & "PDF/PS File size > 30 MB; "
                sColor = Color.Goldenrod
            ElseIf iColor.Equals(Color.Violet) Then
                Reason = Reason & "PDF/PS File size < 5 KB (Empty?); "
                sColor = Color.Goldenrod
            End If
            ' A name such as ".txt" has an empty base name and is flagged, but it only downgrades
            ' a green row.
            If Path.GetFileNameWithoutExtension(tFi.Name.Trim) = "" Then
                Reason = Reason & "File name is blank; "
                If sColor.Equals(Color.Green) Then
                    sColor = Color.Goldenrod
                End If
            End If
            If tFi.Extension.Trim = "" Then
                Reason = Reason & "File type is blank; "
                If sColor.Equals(Color.Green) Then
                    sColor = Color.Goldenrod
                End If
            End If
            lvi.SubItems.Add(getModDate(FullPath))
            ' A row that is still green takes the size colour. This only changes anything when
            ' getSize returned a colour not handled above.
            If sColor.Equals(Color.Green) Then
                sColor = iColor
            End If

            If sColor.Equals(Color.Green) Then
                Reason = "OK"
            Else
                ' Cuts the final "; " and ends the text with a full stop; a non-green row always
                ' has at least one fragment here.
                Reason = Mid(Reason, 1, Len(Reason) - 2) & "."
            End If
        End If
        lvi.ForeColor = sColor
        lvi.SubItems.Add(Reason)
        If isFolder Then
            If Reason <> "OK" Then
                fmain.ListViewInvalidFolderNames.Items.Add(lvi)
            End If
        Else
            ' Problem files appear in both file lists. A ListViewItem can belong to only one
            ' ListView, so the second list gets a clone.
            If Reason <> "OK" Then
                fmain.ListViewProjectFiles.Items.Add(lvi)
                fmain.ListViewProjectFilesAll.Items.Add(lvi.Clone)
            Else
                fmain.ListViewProjectFilesAll.Items.Add(lvi)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Returns the file's last-write time as text, or "?" when the file is missing or cannot be
    ''' read.
    ''' </summary>
    Friend Function getModDate(ByVal FullPath As String) As String
        Dim TZ As System.TimeZone = System.TimeZone.CurrentTimeZone
        Try
            Dim tFi As New FileInfo(FullPath)

            If tFi.Exists Then
                ' The time is shifted by an hour when the daylight-saving state at the write time
                ' differs from now. A file written in DST and read outside it loses an hour; the
                ' reverse case gains one.
                Dim bFI As Boolean = TZ.IsDaylightSavingTime(tFi.LastWriteTime)
                Dim bTZ As Boolean = TZ.IsDaylightSavingTime(Now)
                Dim ts As Double = 0
                If bFI Then
                    If bTZ Then
                        Return tFi.LastWriteTime.ToString
                    Else
                        Return tFi.LastWriteTime.AddHours(-1).ToString
                    End If
                Else
                    If bTZ Then
                        Return tFi.LastWriteTime.AddHours(+1).ToString
                    Else
                        Return tFi.LastWriteTime.ToString
                    End If
                End If
            Else
                Return "?"
            End If
        Catch ex As Exception
            Return "?"
        End Try
    End Function
    Public Function FormatDate(ByVal DateTime As String) As String
        Try
            Dim sArr() As String
            sArr = Trim(DateTime).Split(":".ToCharArray)
            Dim sYr As String = sArr(0)
            ' Input must be year, month, day, hour and minute separated by colons, "YYYY:M:D:h:m",
            ' and is rebuilt as "M/D/YYYY hh:mm:00". That text is read with the invariant
            ' culture. Any failure gives "?".
            Dim sMn As String = CInt(sArr(1)).ToString("d")
            Dim sDy As String = CInt(sArr(2)).ToString("d")
            Dim sHr As String = CInt(sArr(3)).ToString("00")
            Dim sMi As String = CInt(sArr(4)).ToString("00")
            DateTime = sMn & "/" & sDy & "/" & sYr & " " & sHr & ":" & sMi & ":00"
            Dim tDT As Date = Date.Parse(DateTime, System.Globalization.CultureInfo.InvariantCulture)
            ' The parsed value is printed with the current culture, so the output layout can
            ' differ from the "M/D/YYYY" text built above.
            Return tDT.ToString
        Catch ex As Exception
            Return "?"
        End Try
    End Function
    ''' <summary>
    ''' Size in whole kilobytes rounded up, so a 1-byte file shows "1 KB" and an empty one "0 KB";
    ''' any error returns "?".
    ''' </summary>
    Friend Function getSize(ByVal FullPath As String) As String
        Try
            Dim tFi As New FileInfo(FullPath)
            Dim tSize As Integer = Ceiling(tFi.Length / 1024)
            Return Format(tSize, "#,##0 KB")
        Catch ex As Exception
            Return "?"
        End Try
    End Function
    ''' <summary>
    ''' Returns the same KB text as the overload above and sets sizColor to a size class. Red means
    ''' empty or unknown, violet a small PDF/PS, purple a large PDF/PS, orange over 99 MB and
    ''' OrangeRed over 199 MB. Green means none of these.
    ''' </summary>
    Friend Function getSize(ByVal FullPath As String, ByRef sizColor As Color) As String
        sizColor = Color.Green
        Dim iMB As Integer
        Try
            Dim tFi As New FileInfo(FullPath)
            Dim tSize As Integer = Ceiling(tFi.Length / 1024)
            ' Files under 1000 KB are only checked for zero size or a PDF/PS below 5 KB; for
            ' example, 3,000 bytes rounds to 3 KB and a PDF of that size is violet.
            If tSize < 1000 Then
                If tSize = 0 Then
                    sizColor = Color.Red
                ElseIf tSize < 5 Then
                    Dim ext As String = tFi.Extension.ToLower
                    If ext = ".ps" OrElse ext = ".pdf" Then
                        sizColor = Color.Violet
                    End If
                End If
                Return Format(tSize, "#,##0 KB")
            Else
                ' Megabytes are also rounded up. A 150 MB file gives 150, which is orange; a 50 MB
                ' PDF gives 50, which is purple; a 50 MB text file stays green. The returned text
                ' is still in KB.
                Dim sz As Double
                sz = tFi.Length / 1024
                sz = sz / 1024
                iMB = Ceiling(sz)
                If iMB > 29 Then
                    If iMB > 199 Then
                        sizColor = Color.OrangeRed
                    ElseIf iMB > 99 Then
                        sizColor = Color.Orange
                    Else
                        Dim ext As String = tFi.Extension.ToLower
                        If ext = ".ps" OrElse ext = ".pdf" Then
                            sizColor = Color.Purple
                        End If
                    End If
                End If

                Return Format(tSize, "#,##0 KB")
            End If
        Catch ex As Exception
            sizColor = Color.Red
            Return "?"
        End Try
    End Function
    ''' <summary>
    ''' Appends at most one space fragment and at most one special-character fragment to errMessage.
    ''' Allowed characters are letters a–z, digits, underscore, backslash, hyphen, dot and space.
    ''' </summary>
    Private Sub TestPath(ByRef errMessage As String, ByVal Path As String)
        Try
            Dim cThis As String
            Dim tStr As String
            tStr = Path
            If InStr(tStr, "  ", CompareMethod.Text) > 0 Then
                errMessage = errMessage & "Consecutive spaces; "
            ElseIf InStr(tStr, " ", CompareMethod.Text) > 0 Then
                errMessage = errMessage & "Space(s); "
            End If

            cThis = ""
            ' A recognised extension is removed first, so characters in an extension listed in
            ' slCAiCEFileTypes are never tested.
            tStr = isValidCAiCEFileType(tStr)
            For i As Integer = 1 To Len(tStr)
                cThis = Mid(tStr, i, 1).ToLower
                If AscW(cThis) <= AscW("z") And AscW(cThis) >= AscW("a") Then
                    'this is a-z
                ElseIf cThis <= "9" And cThis >= "0" Then
                    'this is 0-9
                ElseIf InStr("_\-. ", cThis, CompareMethod.Text) > 0 Then
                    'allowed special characters
                Else
                    ' Stops at the first disallowed character, so the fragment is added once
                    ' however many bad characters there are.
                    errMessage = errMessage & "Special character(s); "
                    Exit Sub
                End If
            Next i

        Catch
        End Try
    End Sub
    ''' <summary>
    ''' Checks the signatory's base name, with any extension dropped. It allows letters, digits,
    ''' underscore, hyphen and space, and requires the first character to be a letter.
    ''' </summary>
    Friend Sub TestSignatoryName(ByRef errMessage As String, ByVal SignatoryName As String)
        Try
            Dim tStr As String
            tStr = Path.GetFileNameWithoutExtension(SignatoryName)
            If InStr(tStr, "  ", CompareMethod.Text) > 0 Then
                errMessage = errMessage & "Consecutive spaces in signatory name; "
            ElseIf InStr(tStr, " ", CompareMethod.Text) > 0 Then
                errMessage = errMessage & "Space(s) in signatory name; "
            End If
            Dim cThis As String = ""
            For i As Integer = 1 To Len(tStr)
                cThis = Mid(tStr, i, 1).ToLower
                If AscW(cThis) <= AscW("z") And AscW(cThis) >= AscW("a") Then
                    'this is a-z
                ElseIf cThis <= "9" And cThis >= "0" Then
                    'this is 0-9
                ElseIf InStr("_- ", cThis, CompareMethod.Text) > 0 Then
                    'allowed special characters
                Else
                    errMessage = errMessage & "Disallowed character(s) in signatory name; "
                    Exit For
                End If
            Next i
            ' An empty name gives an empty first character, which fails the letter test and adds
            ' the prefix fragment.
            cThis = Mid(tStr, 1, 1).ToLower
            If cThis <= "z" And cThis >= "a" Then
                'this is a-z
            Else
                errMessage = errMessage & "Prefix is not A-Z characters in signatory name; "
            End If
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Returns the path without its extension when that extension, dot included, is a key of
    ''' slCAiCEFileTypes; otherwise it returns the path unchanged, including on errors.
    ''' </summary>
    Private Function isValidCAiCEFileType(ByVal TestPath As String) As String
        Try
            Dim tFi As New FileInfo(TestPath)
            Dim Key As String = tFi.Extension

            If slCAiCEFileTypes.ContainsKey(Key) Then
                Return Mid(TestPath, 1, Len(TestPath) - Len(Key))
            End If
        Catch
        End Try
        Return TestPath
    End Function

    ''' <summary>
    ''' Sorts list view rows by the text of one column. The direction is read from the owning
    ''' ListView's Sorting property each time two rows are compared.
    ''' </summary>
    Public Class ListViewItemComparer
        Implements IComparer
        Private col As Integer
        Private bSize As Boolean
        Public Sub New()
            col = 0
        End Sub
        Public Sub New(ByVal lv As System.Windows.Forms.ListView, ByVal column As Integer)
            col = column
            ' A column whose header reads "size" in any case is compared numerically, through
            ' padded digit strings.
            If lv.Columns(col).Text.ToLower = "size" Then
                bSize = True
            Else
                bSize = False
            End If
        End Sub
        Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
            Try
                Dim X1 As String = CType(x, ListViewItem).SubItems(col).Text
                Dim Y1 As String = CType(y, ListViewItem).SubItems(col).Text
                If bSize Then
                    X1 = Cvt2ValStr(X1)
                    Y1 = Cvt2ValStr(Y1)
                End If
                ' Descending order is produced by negating the ascending comparison.
                If CType(x, ListViewItem).ListView.Sorting = SortOrder.Ascending Then
                    Return String.Compare(X1, Y1)
                Else
                    Return (String.Compare(X1, Y1)) * -1
                End If
            Catch ex As Exception
                ' Rows that cannot be compared, for example when a row lacks the column, count as
                ' equal.
                Return 0
            End Try
        End Function
        ''' <summary>
        ''' Keeps only the digits and pads them to nine places, so "1,234 KB" becomes "000001234"
        ''' and text order matches numeric order. Text with no digits becomes all zeros.
        ''' </summary>
        Private Function Cvt2ValStr(ByVal input As String) As String
            Dim tchar As String
            Dim OutChar As String = ""
            For i As Integer = 1 To input.Length
                tchar = Mid(input, i, 1)
                If tchar >= "0" And tchar <= "9" Then OutChar = OutChar & tchar
            Next i
            Return Format(Val(OutChar), "000000000")
        End Function
    End Class

    Friend Sub SortListview(ByVal lv As ListView, ByVal col As Integer, _
                            Optional ByVal SortOrder As SortOrder = SortOrder.None)
        With lv
            ' The sorter is replaced before Sorting is set, so the new column is used when the
            ' ListView re-sorts.
            .ListViewItemSorter = New ListViewItemComparer(lv, col)
            ' With no order given, it toggles: None or Ascending becomes Descending, and
            ' Descending becomes Ascending.
            If SortOrder = SortOrder.None Then
                If .Sorting = System.Windows.Forms.SortOrder.None Then
                    .Sorting = System.Windows.Forms.SortOrder.Descending
                ElseIf .Sorting = System.Windows.Forms.SortOrder.Ascending Then
                    .Sorting = System.Windows.Forms.SortOrder.Descending
                Else
                    .Sorting = System.Windows.Forms.SortOrder.Ascending
                End If
            Else
                .Sorting = SortOrder
            End If
        End With
    End Sub

    ' ---------------------------------------------------------------------------------------
    ' Purpose: Generate a SHA1 hash for a file.
    ' This type of hash is "one-way" and cannot be converted back
    ' to the original data unless another copy of the file exists.
    ' Arguments: System.IO.FileInfo - File to be hashed
    ' Returns:   Hexadecimal string containing the hash data.
    ' ---------------------------------------------------------------------------------------
    Public Function GetSHA(ByVal fi As System.IO.FileInfo) As String
        Return GetSHA(fi.FullName)
    End Function

    ' ---------------------------------------------------------------------------------------
    ' Purpose: Generate a SHA1 hash for a file.
    ' This type of hash is "one-way" and cannot be converted back
    ' to the original data unless another copy of the file exists.
    ' Arguments: fname - File name to be hashed
    ' Returns:   Hexadecimal string containing the hash data.
    ' ---------------------------------------------------------------------------------------
    Public Function GetSHA(ByVal fname As String) As String
        Dim sOut As String
        'Create the hashing algorithm object
        Dim sha1 As New SHA1CryptoServiceProvider

        Try
            Dim reader As System.IO.Stream
            ' The outer Try covers a failed open, and the inner Finally closes the stream once it
            ' is open. Both failure paths return Nothing.
            reader = New System.IO.FileStream(fname, IO.FileMode.Open, IO.FileAccess.Read)
            Try
                'Create a place to store the hash value
                Dim hash() As Byte

                'Create the hash value from the file stream
                hash = sha1.ComputeHash(reader)

                'Convert the hash value to Hex so we can read it
                Dim sHash As String = ToHexString(hash)
                sOut = sHash
                Return sOut
            Catch ex As Exception
                'Return Nothing if something goes wrong
                Return Nothing
            Finally
                'Release the file from our grasp
                reader.Close()
            End Try
        Catch ex As Exception
        End Try
        Return Nothing
    End Function

    ' ---------------------------------------------------------------------------------------
    ' Purpose: Create a hexadecimal string from the value of a byte array.
    ' Arguments: bytes() -- the bytes to convert.
    ' Returns:   Hexadecimal string
    ' ---------------------------------------------------------------------------------------
    Public Function ToHexString(ByVal bytes As Byte()) As String
        ' Output is uppercase with a dash before every fourth byte after the first; a 20-byte
        ' SHA-1 value gives five groups of eight hex digits.
        Dim sout As String
        Dim shex As String = ""
        ' For each byte in the array... 
        For i As Integer = 0 To bytes.Length - 1
            ' Every four bytes put in a dash
            If i >= 4 And i Mod 4 = 0 Then shex &= "-"
            ' Convert the byte to its hexadecimal string and add it to the return value
            sout = Hex(bytes(i))
            If Len(sout) = 1 Then
                shex &= "0" & sout
            Else
                shex &= sout
            End If
        Next i
        ' Return the hex string.
        Return shex
    End Function

    ''' <summary>
    ''' Walks every root of the project tree and fills the file and file-type collections. The walk
    ''' stops as soon as StopProcessing is set.
    ''' </summary>
    Friend Sub InitProjectFiles()
        Dim RootNode As TreeNode
        For Each RootNode In fmain.TreeViewProject.Nodes
            RecurseFiles(RootNode)
            If StopProcessing Then Exit Sub
        Next RootNode
    End Sub

    ''' <summary>
    ''' Collects the files of this node first, then recurses into each child. StopProcessing is
    ''' checked before each child.
    ''' </summary>
    Private Sub RecurseFiles(ByVal xNode As TreeNode)
        getProjectFiles(xNode)
        Dim ChildNode As TreeNode

        For Each ChildNode In xNode.Nodes
            If StopProcessing Then Exit Sub
            fmain.StatusBar1.Text = "Processing - " & xNode.Text.ToLower
            ' DoEvents lets the form repaint and handle an abort during a long walk.
            Windows.Forms.Application.DoEvents()
            Try
                fAbort.CaptionText = "Folder - " & ChildNode.FullPath.ToLower
            Catch ex As Exception
            End Try
            RecurseFiles(ChildNode)
        Next ChildNode
    End Sub

    ''' <summary>
    ''' Treats the node's FullPath as a real directory path. Exceptions from reading the directory
    ''' itself are not caught here.
    ''' </summary>
    Private Sub getProjectFiles(ByVal xNode As TreeNode)
        Dim tdi As New DirectoryInfo(xNode.FullPath)
        Dim tfi As FileInfo

        For Each tfi In tdi.GetFiles
            If StopProcessing Then Exit Sub
            Try
                ' Each file is keyed by its lower-cased full path with a placeholder value. A
                ' second add of the same key throws and is ignored by the Catch.
                slAllProjectFiles.Add(tfi.FullName.ToLower, "SHA-1 not computed")
                If Not slAllProjectFileTypes.Contains(tfi.Extension.ToLower) Then
                    ' Each new extension is stored once, with a "*.ext" pattern as its value.
                    slAllProjectFileTypes.Add(tfi.Extension.ToLower, "*" & tfi.Extension.ToLower)
                End If
            Catch
            End Try
        Next tfi
    End Sub

    ''' <summary>
    ''' Replaces every forward slash with a backslash. An empty input returns Nothing rather than an
    ''' empty string.
    ''' </summary>
    Friend Function FlipSlash(ByVal fs As String) As String
        Dim sRet As String
        Try
            Dim i As Integer
            sRet = Nothing
            For i = 1 To Len(fs)
                If Mid(fs, i, 1) <> "/" Then
                    sRet = sRet & Mid(fs, i, 1)
                Else
                    sRet = sRet & "\"
                End If
            Next i

            Return sRet
        Catch ex As Exception
        End Try
        Return fs
    End Function

    ''' <summary>
    ''' Builds "#RRGGBB" from the colour's channels, except Color.Green, which always maps to
    ''' "#008800"; "#000000" is returned on error.
    ''' </summary>
    Friend Function getHexColor(ByVal fc As Color) As String
        getHexColor = "#000000"

        Try
            If fc.Equals(Color.Green) Then
                getHexColor = "#008800"
            Else
                getHexColor = "#" & fc.R.ToString("X2") & fc.G.ToString("X2") & fc.B.ToString("X2")
            End If
        Catch
        End Try
    End Function

    ''' <summary>
    ''' Opens the name through the shell. If that throws, it opens the same name in Notepad with any
    ''' quotes removed and the whole name re-quoted. If both fail it beeps and shows the first error
    ''' message.
    ''' </summary>
    Public Function OpenFileCommand(ByVal Name As String) As Boolean
        'Opens Explorer for the _cdsspec directory (or whatever Name is passed)

        fmain.StatusBar1.Text = "Opening """ & Name & """, one moment please..."
        Try
            Dim startInfo As ProcessStartInfo = New ProcessStartInfo(Name)
            startInfo.UseShellExecute = True
            Diagnostics.Process.Start(startInfo)
            Return True
        Catch ex As Exception
            Try
                Dim myProcess As Process
                Dim myArg As String
                myProcess = New System.Diagnostics.Process
                With myProcess
                    myArg = """" & Replace(Name, """", "") & """"
                    .StartInfo.FileName = "notepad.exe"
                    .StartInfo.Arguments = myArg
                    .StartInfo.UseShellExecute = False
                    .StartInfo.WindowStyle = ProcessWindowStyle.Normal
                    .Start()
                End With
                Return True
            Catch ex2 As Exception
                Beep()
                fmain.StatusBar1.Text = "Error: Opening file. Reason:" & ex.Message
                Return False
            End Try
        End Try
    End Function
    ''' <summary>
    ''' Returns the index of the first column whose header contains name, ignoring case. When
    ''' nothing matches it returns 0, the same as a match on the first column.
    ''' </summary>
    Public Function GetHeaderIndex(ByVal lv As ListView, ByVal name As String) As Integer
        Try
            Dim ch As ColumnHeader
            For Each ch In lv.Columns
                If InStr(1, ch.Text, name, CompareMethod.Text) Then
                    Return ch.Index
                End If
            Next ch
        Catch ex As Exception
        End Try
        Return 0
    End Function

    ''' <summary>
    ''' Marks the link visited and starts a mail message through the shell.
    ''' </summary>
    Public Sub EMailLink(ByVal ll As LinkLabel)
        ll.LinkVisited = True
        Process.Start("mailto:support@filecheck.example")
    End Sub

    ''' <summary>
    ''' Trims the text and removes one trailing backslash, if present.
    ''' </summary>
    Friend Function StripSlash(ByVal fs As String) As String
        StripSlash = Trim(fs)
        If StripSlash.Length = 0 Then Exit Function
        If Mid(StripSlash, StripSlash.Length, 1) = "\" Then StripSlash = Mid(StripSlash, 1, StripSlash.Length - 1)

    End Function
    ''' <summary>
    ''' Trims the text and adds one trailing backslash unless it already ends with one; empty text
    ''' stays empty.
    ''' </summary>
    Friend Function AppendSlash(ByVal fs As String) As String
        AppendSlash = Trim(fs)
        If AppendSlash Is Nothing Then Exit Function
        If AppendSlash.Length = 0 Then Exit Function
        If Mid(AppendSlash, AppendSlash.Length, 1) = "\" Then Exit Function
        AppendSlash = AppendSlash & "\"
    End Function
    ''' <summary>
    ''' Returns the extension without its leading dot, or "" when there is none or on error.
    ''' </summary>
    Friend Function ExtensionNoDot(ByVal fi As FileInfo) As String
        Try
            Return Mid(fi.Extension, 2)
        Catch ex As Exception
            Return ""
        End Try
    End Function
    Friend Function StripProjectPath(ByVal FileInfo As FileInfo, ByVal PartialPath As String) As String
        Return StripProjectPath(FileInfo.FullName, PartialPath)
    End Function

    Friend Function StripProjectPath(ByVal FileInfo As FileInfo) As String
        Return StripProjectPath(FileInfo.FullName, ProjectPath)
    End Function

    Friend Function StripProjectPath(ByVal FileName As String) As String
        Return StripProjectPath(FileName, ProjectPath)
    End Function

    ''' <summary>
    ''' Returns the part of FilePath after PartialPath only when PartialPath is a case-insensitive
    ''' prefix. For example, "C:\Proj\a.txt" with "C:\Proj" gives "\a.txt". Anything else gives "".
    ''' </summary>
    Friend Function StripProjectPath(ByVal FilePath As String, ByVal PartialPath As String) As String
        Try
            If InStr(FilePath, PartialPath, CompareMethod.Text) = 1 Then
                Return Mid(FilePath, Len(PartialPath) + 1)
            End If
            Return ""
        Catch ex As Exception
        End Try
        Return ""
    End Function
    ''' <summary>
    ''' Builds a four-digit number plus a one-character suffix from sNum, after spaces are removed.
    ''' A trailing letter becomes the suffix; otherwise the suffix is "0". Errors return "".
    ''' </summary>
    Friend Function getNumber(ByVal sNum As String, ByVal DgnName As String) As String
        Try
            Dim sSuffix As String = "0"
            Dim tNum As String = CompressString(sNum)
            Dim sAr() As String
            If tNum <> "" Then
                sSuffix = Mid(tNum, Len(tNum), 1)
                If (sSuffix < "0" Or sSuffix > "9") And (sSuffix.ToUpper >= "A" And sSuffix.ToUpper <= "Z") Then
                    tNum = Mid(tNum, 1, Len(tNum) - 1)
                Else
                    sSuffix = "0"
                End If
            End If
            Dim iNum As Integer
            ' With a hyphen, only the part after the first hyphen is numbered. "12-34 B" becomes
            ' "12-34B", then "0034B", while "7" becomes "00070".
            If InStr(1, tNum, "-") Then
                sAr = Split(tNum, "-")
                iNum = Val(sAr(1))
                Return Format(iNum, "0000") & sSuffix
            Else
                iNum = Val(tNum)
                Return Format(iNum, "0000") & sSuffix
            End If
        Catch ex As Exception
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Removes only space characters; tabs and other whitespace are kept.
    ''' </summary>
    Private Function CompressString(ByVal istr As String) As String
        Dim lstr As String = ""
        Try
            For Ispc As Integer = 1 To Len(istr)
                If Mid(istr, Ispc, 1) <> " " Then
                    lstr = lstr & Mid(istr, Ispc, 1)
                End If
            Next
            Return lstr
        Catch ex As Exception
            Return istr
        End Try
    End Function
End Module
