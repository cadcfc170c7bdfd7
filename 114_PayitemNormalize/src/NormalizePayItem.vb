''' <summary>
''' Turns a pay item code into a fixed-column form: an optional leading letter, then up to three
''' groups separated by spaces or hyphens, each padded to a set width so the code after the letter
''' ends by column 10. Normalize splits the input and sends the groups through PayItemPart1,
''' PayItemPart2 and PayItemPart3. It passes each helper the length built so far, so later parts can
''' refuse input that would overflow. Any exception from these helpers is caught in Normalize, which
''' then returns the input unchanged.
''' </summary>
Public Class NormalizePayItem


    Public Shared Function Normalize(ByVal PayItemId As String) As String
        Try
            If PayItemId Is Nothing Then Throw New System.Exception("Null Pay Item string")
            ' Hyphens count as group separators, so "A-12-5" and "A 12 5" give the same result.
            Dim _Normalized As String = Compress(PayItemId.Replace("-", " ").Trim)
            Do While InStr(_Normalized, "  ") > 0
                _Normalized = _Normalized.Replace("  ", " ")
            Loop
            ' Guards the first-character test below, which needs at least one character.
            If _Normalized = "" Then Throw New System.Exception("Empty Pay Item string after compression")
            Dim alpha As String = ""
            Dim SplitArray() As String = Split(_Normalized, " ")
            ' A single leading letter is held apart as a prefix and counts toward no width; for "A
            ' 123" the first group becomes empty, fails IsNumeric, and the original is returned.
            If Char.IsLetter(SplitArray(0).Substring(0, 1)) Then
                alpha = SplitArray(0).Substring(0, 1)
                SplitArray(0) = SplitArray(0).Substring(1)
            End If
            ' More than three groups, or a non-numeric first or second group, falls through to
            ' return the input as given.
            Select Case SplitArray.Count
                Case 1
                    If IsNumeric(SplitArray(0)) Then
                        Return alpha + PayItemPart1(SplitArray(0))
                    End If
                Case 2
                    If IsNumeric(SplitArray(0)) Then
                        Dim Part1 As String = PayItemPart1(SplitArray(0))
                        Dim LengthSoFar As Integer = Part1.Length
                        ' Example: "A12 5" gives "A" + "0012" + "  5" = "A0012  5".
                        Return alpha + Part1 + PayItemPart2(SplitArray(1), LengthSoFar)
                    End If
                Case 3
                    If IsNumeric(SplitArray(0)) And IsNumeric(SplitArray(1)) Then
                        Dim Part1 As String = PayItemPart1(SplitArray(0))
                        Dim LengthSoFar As Integer = Part1.Length
                        Dim Part2 As String = PayItemPart2(SplitArray(1), LengthSoFar)
                        ' The third part's limit depends on the combined width of the first two
                        ' parts, not just the first.
                        LengthSoFar = Part1.Length + Part2.Length
                        Return alpha + Part1 + Part2 + PayItemPart3(SplitArray(2), LengthSoFar)
                    End If
            End Select

        Catch ex As Exception
        End Try

        ' Also reached for a Nothing input, which comes back as Nothing.
        Return PayItemId 'unable to normalize, return original
    End Function

    ''' <summary>
    ''' Collapses runs of spaces to one by replacing double spaces until none remain; on any error
    ''' the input is returned as is.
    ''' </summary>
    Private Shared Function Compress(ByVal input As String) As String
        Dim retVal As String = input
        Try

            Do While InStr(retVal, "  ") > 0
                retVal = retVal.Replace("  ", " ")
            Loop
        Catch ex As Exception
            retVal = input
        End Try
        Return retVal
    End Function

    Private Shared Function PayItemPart1(ByVal _p As String) As String
        Dim len As Integer = 0
        len = _p.Length
        If len = 0 Then Throw New System.Exception("Empty Pay Item string")

        ' Up to 4 characters are zero-padded on the left, "12" → "0012"; 5–7 get spaces after the
        ' fourth to reach 7, "12345" → "1234  5"; 8–10 get spaces after the seventh to reach 10.
        If len <= 4 Then Return "0000".Substring(0, 4 - len) + _p
        If len <= 7 Then Return _p.Substring(0, 4) + "   ".Substring(0, 7 - len) + _p.Substring(4)
        If len <= 10 Then Return _p.Substring(0, 7) + "   ".Substring(0, 10 - len) + _p.Substring(7)

        Throw New System.Exception("Pay Item length too long.")

    End Function


    Private Shared Function PayItemPart2(ByVal _p As String, ByVal _l As Integer) As String
        Dim len As Integer = 0
        len = _p.Length
        If len = 0 Then Return ""

        If len <= 3 Then
            ' A 3-wide group fits only after at most 7 characters, and a 6-wide group only after
            ' at most 4, so the total never exceeds 10.
            If _l > 7 Then Throw New System.Exception("Pay Item length too long or invalid.")
            Return "   ".Substring(0, 3 - len) + _p
        End If
        If len <= 6 Then
            If _l > 4 Then Throw New System.Exception("Pay Item length too long or invalid.")
            Return "   ".Substring(0, 6 - len) + _p
        End If

        Throw New System.Exception("Pay Item length too long or invalid.")

    End Function
    ''' <summary>
    ''' Same widths and limits as PayItemPart2, applied to the third group against the combined
    ''' length of the first two.
    ''' </summary>
    Private Shared Function PayItemPart3(ByVal _p As String, ByVal _l As Integer) As String
        Dim len As Integer = 0
        len = _p.Length
        If len = 0 Then Return ""

        If len <= 3 Then
            If _l > 7 Then Throw New System.Exception("Pay Item length too long or invalid.")
            Return "   ".Substring(0, 3 - len) + _p
        End If
        If len <= 6 Then
            If _l > 4 Then Throw New System.Exception("Pay Item length too long or invalid.")
            Return "   ".Substring(0, 6 - len) + _p
        End If
        Throw New System.Exception("Pay Item length too long or invalid.")
    End Function

End Class
