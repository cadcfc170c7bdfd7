''' <summary>
''' Text helpers for adhoc names and values: quote removal, a loose number test and space
''' collapsing.
''' </summary>
Module moduleUtilities
    Public Function Unquote(s As String) As String
        ' Trims before removing double quotes, so spaces inside quotes survive.
        Return Trim(s).Replace(Chr(34), "")
    End Function
    Public Function isNotNumber(value As String) As Boolean
        Return Not isNumber(value)
    End Function
    Public Function isNumber(value As String) As Boolean
        ' Spaces, hyphens and periods are ignored anywhere before requiring digits: "-1.5" and
        ' "1-2.3" pass, "1e3" fails, and "-" alone passes.
        Dim ts As String = Trim(value).Replace(" ", "").Replace("-", "").Replace(".", "")
        Dim x As Integer
        For x = 0 To ts.Length - 1
            If Char.IsDigit(ts(x)) = False Then Return False
        Next
        Return True
    End Function
    ''' <summary>
    ''' Collapses runs of spaces to one and trims. Tabs are kept, and value is not changed.
    ''' </summary>
    Public Function Compress(ByRef value As String) As String
        Dim newString As String = ""
        Try
            For Each s As String In Split(value, " ")
                If s <> "" Then
                    newString = newString & s & " "
                End If
            Next
            Return Trim(newString)
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Return value
        Catch ex As Exception
            Return value
        End Try

    End Function
End Module
