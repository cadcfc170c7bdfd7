''' <summary>
''' Small string helpers for stripping quotes, testing number-like text and collapsing repeated
''' spaces.
''' </summary>
Module moduleUtilities

    Public Function Unquote(ByVal s As String) As String
        ' Removes every double quote, including inner ones, so "a"b becomes ab.
        Return Trim(s).Replace("""", "")
    End Function

    Public Function isNotNumber(ByVal value As String) As Boolean
        ' Because isNumber passes empty text, this returns False for it.
        Return Not isNumber(value)
    End Function

    ''' <summary>
    ''' Passes if only digits remain after removing spaces, '-' and '.': "12-3.4" and "1.2.3" pass,
    ''' "1e5" fails. Empty or Nothing text passes.
    ''' </summary>
    Public Function isNumber(ByVal value As String) As Boolean
        Dim val As String = Trim(value).Replace(" ", "").Replace("-", "").Replace(".", "")
        For Each ch As Char In val
            If Not Char.IsDigit(ch) Then Return False
        Next
        Return True

    End Function

    Public Function Compress(ByRef value As String) As String
        Dim s As String = ""
        Try

            For Each t As String In Split(value, " ")
                ' Consecutive spaces give empty tokens, and skipping them collapses "a  b" to "a
                ' b".
                If Not t = "" Then s = s & t & " "
            Next

            ' Drops the trailing space the loop appends after the last token.
            Return Trim(s)

        Catch ex As Autodesk.AutoCAD.Runtime.Exception

        Catch ex As Exception

        End Try
        ' Reached only when an exception was caught, so the input comes back unchanged.
        Return value

    End Function


End Module
