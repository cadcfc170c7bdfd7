Imports System.IO

Module modSheetNDX

    ''' <summary>
    ''' Returns True only when the chosen index file was found and read to the end. Returns False if
    ''' the file is absent or reading fails.
    ''' </summary>
    Public Function LoadSheetNDX() As Boolean
        LoadSheetNDX = False
        Dim FilePath As String
        ' Defaults to Sheetndx.Htm unless there is a deltandx??.htm file where ?? are digits.
        ' In that case it will be sheetndx??.htm
        FilePath = "sheetndx.htm"
        ' First find any Delta indexes. There may be more than one.
        Dim di As New IO.DirectoryInfo(ProjectPath)
        ' When a delta index exists, sheets are read from a numbered sheetndx file rather than
        ' from the delta file itself.
        Dim DeltaIndexes() As FileInfo = di.GetFiles("Deltandx??.htm")
        If DeltaIndexes.Length = 0 Then
            FilePath = Path.Combine(ProjectPath, FilePath)
        Else
            ' Get a delta index
            Dim di1 As Integer = 1
            di1 = getDeltaIndex(DeltaIndexes)
            FilePath = Path.Combine(ProjectPath, "sheetndx" & di1.ToString.Trim & ".htm")
        End If
        Try
            Dim f As New FileInfo(FilePath)
            If f.Exists Then
                Dim sr As New StreamReader(FilePath)
                Try
                    Dim s As String = sr.ReadToEnd
                    ' Splitting at each <br puts every link on its own line even when the page has
                    ' no line breaks.
                    s = s.Replace("<br", vbLf & "<br")
                    Dim sa() As String = Split(s, vbLf)
                    Dim ln As String
                    For Each ln In sa
                        If ln <> "" Then
                            ' We expect lines like: <a href="1234.e01">Sheet No. 1</a><br>Title: Quantities
                            ' We just want link name and link target. Title is no longer being used
                            Dim hrefPos As Integer = InStr(ln, "<a href", CompareMethod.Text)
                            ' An error on one line, such as a negative Substring length, skips
                            ' only that line.
                            Try
                                If hrefPos > 0 Then
                                    Dim spos As Integer = InStr(ln, ">Sheet No.", CompareMethod.Text)
                                    ' InStr is 1-based and Substring is 0-based. For <a
                                    ' href="1234.e01">Sheet No. 1, hrefPos=1 and spos=19, so the name
                                    ' starts at 9 with length 8.
                                    If spos > 0 Then
                                        ' Get the filename
                                        Dim fn As String = ln.Substring(hrefPos + 8, spos - hrefPos - 10)
                                        ' check it exists and get date and size
                                        Dim f1 As System.IO.FileInfo
                                        f1 = New System.IO.FileInfo(System.IO.Path.Combine(ProjectPath, fn))
                                        Dim li As New ListViewItem(Path.GetFileNameWithoutExtension(f1.Name))
                                        li.SubItems.Add(Path.GetExtension(f1.Name).Replace(".", ""))
                                        li.SubItems.Add(MakeRelative(f1.DirectoryName, SubstitutePath(f1.DirectoryName).ToLower))
                                        li.SubItems.Add(getSize(f1.FullName))
                                        li.SubItems.Add(getModDate(f1.FullName))
                                        ' A missing file goes into both lists. A ListViewItem can
                                        ' belong to only one ListView, so the missing list gets a
                                        ' copy.
                                        If Not f1.Exists Then
                                            li.ForeColor = Color.Red
                                            li.SubItems.Add("File not found.")
                                            frmMain.ListViewSheetNDX.Items.Add(CType(li.Clone(), ListViewItem))
                                        Else
                                            li.ForeColor = Color.DarkGreen
                                            li.SubItems.Add("OK")
                                        End If
                                        frmMain.ListViewSheetNDXAll.Items.Add(li)
                                    End If
                                End If
                            Catch ex As Exception
                            End Try
                        End If
                    Next
                    LoadSheetNDX = True
                Catch ex As Exception
                Finally
                    sr.Close()
                End Try
            End If
        Catch ex As Exception
        End Try
    End Function
End Module
