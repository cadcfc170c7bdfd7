Imports LandXMLNamespace

''' <summary>
''' String helpers for the conversions: point lists in LandXML text are runs of names or numbers
''' separated by white space.
''' </summary>
Module modStringUtilities

    ''' <summary>
    ''' Collapses every run of white space (spaces, tabs, line breaks) to one space and trims both
    ''' ends, so "  CP1   CP2" & vbLf & " CP3 " gives "CP1 CP2 CP3". Nothing gives "".
    ''' </summary>
    Friend Function Compress(ByVal s1 As String) As String
        If s1 Is Nothing Then Return ""
        Return System.Text.RegularExpressions.Regex.Replace(s1, "\s+", " ").Trim()
    End Function

    ''' <summary>
    ''' Shortens a compressed, space separated point list by writing runs of consecutive numbers
    ''' with the same prefix as one ChainRange: "CP10 CP11 CP12 CP15" gives "CP10-12 CP15". A name
    ''' that has no prefix stays as written, and so does one with no trailing number or a number
    ''' with a leading zero, since ChainRange would not give it back unchanged.
    ''' </summary>
    Friend Function Condense(ByVal s1 As String) As String
        Dim parts As New List(Of String)
        Dim cr As PointValue.ChainRange = Nothing
        For Each p As String In Split(Compress(s1), " ")
            If p = "" Then Continue For
            If Not IsRangeName(p) Then
                If cr IsNot Nothing Then parts.Add(cr.Range)
                cr = Nothing
                parts.Add(p)
            ElseIf cr Is Nothing OrElse cr.Break(p) Then
                If cr IsNot Nothing Then parts.Add(cr.Range)
                cr = New PointValue.ChainRange(p)
            End If
        Next
        If cr IsNot Nothing Then parts.Add(cr.Range)
        Return Join(parts.ToArray, " ")
    End Function

    ''' <summary>
    ''' True for a prefix followed by a number that ChainRange gives back unchanged: "CP10" but not
    ''' "101", "CP" or "CP007".
    ''' </summary>
    Private Function IsRangeName(ByVal s As String) As Boolean
        Return System.Text.RegularExpressions.Regex.IsMatch(s, "^.*\D([1-9]\d{0,8}|0)$")
    End Function

    ''' <summary>
    ''' Number of times c occurs in s; Nothing counts none.
    ''' </summary>
    Friend Function CountCharacter(ByVal s As String, ByVal c As Char) As Integer
        If s Is Nothing Then Return 0
        Dim n As Integer = 0
        For Each ch As Char In s
            If ch = c Then n += 1
        Next
        Return n
    End Function

End Module
