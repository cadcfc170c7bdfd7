' Resolves settings path values by cutting off a trailing "#" comment and expanding a leading
' bracketed environment variable name, which it joins with AppendSlash and Path.Combine. The other
' functions trim, quote, unquote, or collapse runs of spaces.
Imports System.IO

Module moduleUtilities
    Public Function GetSettingVariablePath(inPath As String) As String
        Dim location As String = Trim(inPath)
        Try
            If Len(location) = 0 Then Return ""
            ' Everything from the first "#" on is dropped, so "C:\Data # note" becomes "C:\Data".
            Dim pos As Integer = InStr(location, "#")
            If pos > 0 Then
                location = Trim(Left(location, pos - 1))
            End If
            If location = "" Then Return ""
            Dim pos1 = InStr(location, "[")
            If pos1 > 0 Then
                Dim pos2 = InStr(location, "]")
                ' For "[TEMP]logs" the name is TEMP and the rest is "logs".
                Dim enVar = Mid(location, pos1 + 1, pos2 - pos1 - 1)
                Dim rest As String = Mid(location, pos2 + 1)
                location = Path.Combine(AppendSlash(Environment.GetEnvironmentVariable(enVar)), rest)
            End If
        Catch ex As Exception

        End Try
        ' If an exception occurs, the location as processed so far is returned.
        Return location
    End Function
    Public Function AppendSlash(fs As String) As String
        Dim path As String = Trim(fs)
        If path Is Nothing Then
            Return path
        End If
        If path.Length = 0 Then
            Return path
        End If
        If Mid(path, path.Length, 1) = "\" Then
            Return path
        End If

        Return path & "\"
    End Function
    Public Function Unquote(s As String) As String
        ' Removes every quote character, not only those at the ends.
        Return Trim(s).Replace("""", "")
    End Function
    Public Function Quote(s As String) As String
        Return """" & Trim(s) & """"
    End Function
    Public Function Compress(ByRef value As String) As String
        Dim result As String = ""
        Try
            ' Runs of spaces give empty parts, which are skipped, so "a   b" becomes "a b".
            Dim parts() = Split(value, " ")
            For Each p In parts
                If p <> "" Then
                    result = result & p & " "
                End If
            Next

            Return Trim(result)
        Catch ex As Exception

        End Try
        Return value
    End Function
 
 
End Module
