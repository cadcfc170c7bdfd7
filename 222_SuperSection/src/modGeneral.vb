Option Compare Text

''' <summary>
''' Option Compare Text at the top of this file makes its = and &lt;&gt; string comparisons
''' case-insensitive.
''' </summary>
Module modGeneral
    Public Const EXTDOT = "."
    Public stopErrorEncountered As Boolean
    Public sError As String

#Region "File and Folder helper routines (not error proofed)"
    ''' <summary>
    ''' True only for an existing file; a folder at stPath gives False. An empty path or invalid
    ''' path characters throw from the FileInfo constructor.
    ''' </summary>
    Public Function IsFile(ByRef stPath As String) As Boolean
        Dim Fi As IO.FileInfo

        Fi = New IO.FileInfo(stPath)
        IsFile = Fi.Exists
        Fi = Nothing
    End Function

    ''' <summary>
    ''' True only for an existing folder; a file at sPath gives False.
    ''' </summary>
    Public Function IsFolder(ByRef sPath As Object) As Boolean
        Dim FolderInfo As System.IO.DirectoryInfo

        FolderInfo = New System.IO.DirectoryInfo(CStr(sPath))
        IsFolder = FolderInfo.Exists
        FolderInfo = Nothing
    End Function


    ''' <summary>
    ''' Length is a Long, so a file of 2 GB or more overflows the Integer result and throws. A
    ''' missing file throws when Length is read.
    ''' </summary>
    Public Function GetFileSize(ByRef sFullFileURL As String) As Integer
        ' Create new FileInfo instance
        Dim Fi As New IO.FileInfo(sFullFileURL)
        ' Get the length of file
        Return Fi.Length
    End Function
#End Region

    ''' <summary>
    ''' Remove line termination characters from v10 settings fields.  XML parser does not handle them properly.
    ''' </summary>
    ''' <remarks>
    ''' Date: 2017.12.08
    ''' </remarks>
    Public Function ReplaceReservedXMLCharacters(ByVal str As String) As String
        Dim firstQuote As Integer
        Dim lastQuote As Integer
        Dim a As String()
        a = str.Split(New [Char]() {CType(Microsoft.VisualBasic.Constants.vbCrLf, Char), CType(Microsoft.VisualBasic.Constants.vbLf, Char)}, StringSplitOptions.RemoveEmptyEntries)

        ReplaceReservedXMLCharacters = ""
        For Each stringrow As String In a
            firstQuote = stringrow.IndexOf(""""c)
            lastQuote = stringrow.LastIndexOf(""""c)
            If firstQuote > 0 And firstQuote < lastQuote Then
                stringrow = stringrow.Replace("&", "&amp;")
                stringrow = stringrow.Replace("'", "&apos;")
                stringrow = stringrow.Replace(Chr(34), "&quot;")
                stringrow = stringrow.Replace("<", "&lt;")
                stringrow = stringrow.Replace(">", "&gt;")
            End If
            ReplaceReservedXMLCharacters &= stringrow
        Next

        Return ReplaceReservedXMLCharacters
    End Function

    ''' <summary>
    ''' Determine if one folder is a sub folder of another.
    ''' </summary>
    ''' <remarks>
    ''' Requires that the file system wasn't altered between the two folders.
    ''' </remarks>
    Public Function IsSubDirectory(ByVal dir1 As String, ByVal dir2 As String) As Boolean
        Try
            'Comparing two directory paths and returning whether one path is contained
            'within the other is surprisingly complex.
            '
            'Note that if one were to apply a function like InStr to read if one
            'directory was contained within another, then you run the risk of matching 
            'the innermost dir names e.g. 'C:\defprefs\standards' is contained within 'C:\defprefs\standards\seedfiles'.
            'Both paths are therefore split into their folder names and compared one by one.

            Dim sDirs1() As String
            Dim sDirs2() As String

            ' Both separators are treated alike. A trailing separator is dropped, so "C:\a\" and
            ' "C:\a" split into the same parts.
            sDirs1 = dir1.Replace("/", "\").TrimEnd("\"c).Split(CType("\", Char))
            sDirs2 = dir2.Replace("/", "\").TrimEnd("\"c).Split(CType("\", Char))

            'Any subFolder will have more parts
            If sDirs2.Length < sDirs1.Length Then Return False

            Dim i As Integer
            ' dir1 is the parent and dir2 the candidate child. Equal paths return True, so a
            ' folder counts as its own subfolder.
            For i = 0 To sDirs1.Length - 1
                'Compare to see if folder names are the same
                If sDirs1(i).ToLower <> sDirs2(i).ToLower Then Return False
            Next i

            Return True
        Catch ex As Exception
            ' After the message, the function returns its default value, False.
            MsgBox("Error in IsSubDirectory routine while processing input: " + Environment.NewLine _
                   + "Dir1: " + dir1 + Environment.NewLine _
                   + "Dir2: " + dir2 + Environment.NewLine _
                   + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' SHA-1 of the UTF-8 bytes of str, as 40 uppercase hex digits in five dash-separated groups of
    ''' eight. A null str throws from GetBytes.
    ''' </summary>
    Public Function CalcHash(ByRef str As String) As String
        Dim SHA1CryptoProvider As System.Security.Cryptography.SHA1CryptoServiceProvider = New System.Security.Cryptography.SHA1CryptoServiceProvider
        Dim UTF8 As New System.Text.UTF8Encoding

        Dim Data() As Byte
        Dim Result() As Byte
        Data = UTF8.GetBytes(str)
        If Not Data Is Nothing Then
            Result = SHA1CryptoProvider.ComputeHash(Data)
            CalcHash = UCase(ToHexString(Result))
        Else
            CalcHash = "DA39A3EE-5E6B4B0D-3255BFEF-95601890-AFD80709"

        End If

        CalcHash = UCase(CalcHash)
    End Function

    ''' <summary>
    ''' Writes two hex digits per byte, padding a single digit with 0. A dash goes before every
    ''' fourth byte after the first, so 20 bytes give five groups of 8 digits.
    ''' </summary>
    Private Function ToHexString(ByVal bytes As Byte()) As String
        Dim r As String = ""
        Dim rr As String
        Dim i As Integer
        For i = 0 To bytes.Length - 1
            If i >= 4 And i Mod 4 = 0 Then
                r &= "-"
            End If
            rr = Hex(bytes(i))
            If Len(rr) = 1 Then
                r &= "0" & rr
            Else
                r &= rr
            End If
        Next
        Return (r)
    End Function

#Region "Line Intersection"
    ''' <summary>
    ''' Works in slope-intercept form, with vertical segments handled separately. Two vertical
    ''' segments always return Nothing, even when they overlap.
    ''' </summary>
    Public Function LinesCross(ByVal Line1 As cLine, ByVal Line2 As cLine) As cPoint2D
        ' Determines if two line segments intersect. If so then
        ' returns the point of intersection. Otherwise returns Nothing.

        ' Slopes of the lines
        Dim dy12 As Double
        Dim dy34 As Double
        ' Y intercepts of the lines
        Dim b1 As Double
        Dim b2 As Double

        Dim X As cPoint2D = New cPoint2D()
        Dim pointFound As Boolean = False

        ' Find the slopes of the lines.
        If Not Line1.X2 - Line1.X = 0 Then
            dy12 = (Line1.Y2 - Line1.Y) / (Line1.X2 - Line1.X)
        Else
            ' Line1 is vertical here. X is Line1.X and Y comes from Line2's equation.
            If Line2.X2 - Line2.X = 0 Then
                'Lines are vertical and parallel
                Return Nothing
            End If
            dy34 = (Line2.Y2 - Line2.Y) / (Line2.X2 - Line2.X)
            b2 = (dy34 * Line2.X - Line2.Y) * -1
            'Line1 is vertical: return intersection as Line1.X & dy34*Line1.X - (dy34*Line2.X - Line2.Y)
            X.X = Line1.X
            X.Y = (dy34 * Line1.X - (dy34 * Line2.X - Line2.Y))
            pointFound = True
        End If

        If Not pointFound Then
            If Not Line2.X2 - Line2.X = 0 Then
                dy34 = (Line2.Y2 - Line2.Y) / (Line2.X2 - Line2.X)
            Else
                'Line2 is vertical: return intersection as Line2.X & dy12*Line2.X - (dy12*Line1.X - Line1.Y)
                X.X = Line2.X
                X.Y = (dy12 * Line2.X - (dy12 * Line1.X - Line1.Y))
                pointFound = True
            End If
        End If

        If Not pointFound Then
            b1 = -(dy12 * Line1.X - Line1.Y)
            b2 = -(dy34 * Line2.X - Line2.Y)

            ' If the slopes are equal, the lines are parallel
            If dy12 = dy34 And Not b1 = b2 Then Return Nothing

            ' If the lines are coincident use the start point of the first line
            If Math.Round(dy12, 2) = Math.Round(dy34, 2) And b1 = b2 Then
                X.X = Line1.X
                X.Y = Line1.Y
            Else
                ' Find the point of intersection.
                If dy12 = 0 Then
                    X.Y = Line1.Y
                    X.X = (Line1.Y - b2) / dy34

                ElseIf dy34 = 0 Then
                    X.Y = Line2.Y
                    X.X = (Line2.Y - b1) / dy12
                Else
                    ' Solving y = dy12*x + b1 and y = dy34*x + b2 with r = dy34/dy12 gives y =
                    ' (r*b1 - b2)/(r - 1). For y = x and y = -x + 2: r = -1, y = 1, x = 1.
                    X.Y = (b1 * (dy34 / dy12) - b2) / ((dy34 / dy12) - 1)
                    X.X = (X.Y - b1) / dy12

                End If
            End If
        End If

        ' See if the line segments intersect
        Dim MinX1 As Double
        Dim MaxX1 As Double
        If Line1.X >= Line1.X2 Then
            MaxX1 = Line1.X
            MinX1 = Line1.X2
        Else
            MaxX1 = Line1.X2
            MinX1 = Line1.X
        End If
        Dim MinY1 As Double
        Dim MaxY1 As Double
        If Line1.Y >= Line1.Y2 Then
            MaxY1 = Line1.Y
            MinY1 = Line1.Y2
        Else
            MaxY1 = Line1.Y2
            MinY1 = Line1.Y
        End If

        Dim MinX2 As Double
        Dim MaxX2 As Double
        If Line2.X >= Line2.X2 Then
            MaxX2 = Line2.X
            MinX2 = Line2.X2
        Else
            MaxX2 = Line2.X2
            MinX2 = Line2.X
        End If
        Dim MinY2 As Double
        Dim MaxY2 As Double
        If Line2.Y >= Line2.Y2 Then
            MaxY2 = Line2.Y
            MinY2 = Line2.Y2
        Else
            MaxY2 = Line2.Y2
            MinY2 = Line2.Y
        End If
        ' The point lies on both infinite lines. It is kept only if it falls within both segments'
        ' X and Y ranges, ends included, so segments that touch at an endpoint count as crossing.
        If X.X >= MinX1 And X.X <= MaxX1 And X.X >= MinX2 And X.X <= MaxX2 And X.Y >= MinY1 And X.Y <= MaxY1 And X.Y >= MinY2 And X.Y <= MaxY2 Then Return X Else Return Nothing


    End Function  'LineCross
#End Region

End Module 'modGeneral
