''' <summary>
''' Holds string helpers for settings values: expanding a bracketed environment variable in a path
''' with a trailing # description, adding a trailing backslash, quoting and unquoting, and
''' collapsing repeated spaces. GetSettingVariablePath calls AppendSlash to join a variable's value
''' to the rest of the path.
''' </summary>
Module moduleUtilities

    ''' <summary>
    ''' This function can be used to retrieve the path for a variable that is stored in the settings as something like:
    ''' [EnvironmentVariable]\path,  #Description
    ''' </summary>
    ''' <param name="inPath"></param>
    ''' <returns></returns>
    Public Function GetSettingVariablePath(inPath As String) As String
        Dim NewPath As String
        Dim lastPartOfPath, VariablePath As String
        NewPath = Trim(inPath)
        Try
            If Len(NewPath) = 0 Then Return ""

            'Get rid of the description after the #
            Dim hashLocation As Integer
            ' Only the text before the first '#' is kept.
            hashLocation = InStr(NewPath, "#")
            If hashLocation > 0 Then
                NewPath = Trim(Left(NewPath, hashLocation - 1))
            End If

            If NewPath = "" Then Return ""
            Dim endBracketLocation As Integer

            'Convert [EnvVariable] to environment variable value
            Dim startBracketLocation As Integer = InStr(NewPath, "[")
            If startBracketLocation > 0 Then
                endBracketLocation = InStr(NewPath, "]")
                ' The name is the text between the first '[' and the first ']', and any text
                ' before '[' is dropped; with no ']' the length goes negative, Mid throws, and the
                ' path comes back with its description removed but not expanded.
                VariablePath = Mid(NewPath, startBracketLocation + 1, endBracketLocation - (startBracketLocation + 1))
                lastPartOfPath = Mid(NewPath, endBracketLocation + 1)
                ' e.g. "[TEMP]logs" with TEMP = "C:\Tmp" gives "C:\Tmp\logs".
                NewPath = IO.Path.Combine(AppendSlash(Environment.GetEnvironmentVariable(VariablePath)), lastPartOfPath)
            End If

        Catch ex As Exception

        End Try
        Return NewPath
    End Function

    Public Function AppendSlash(fs As String) As String
        Dim fs2 As String = Trim(fs)
        If fs2 Is Nothing Then Return fs2
        If fs2.Length = 0 Then Return fs2
        If Mid(fs2, fs2.Length, 1) = "\" Then
            Return fs2
        Else
            Return fs2 + "\"
        End If
    End Function

    Public Function Unquote(s As String) As String
        ' Removes every double quote, including inner ones.
        Unquote = Trim(s).Replace(Chr(34), "")
    End Function

    Public Function Quote(s As String) As String
        Quote = Chr(34) + Trim(s) + Chr(34)
    End Function

    Public Function Compress(ByRef s1 As String) As String
        Dim a1() As String
        Dim s2 As String = ""
        Try
            a1 = Split(s1, " ")
            For Each s As String In a1
                ' Skipping the empty pieces that Split makes for extra spaces collapses them, e.g.
                ' "a   b " becomes "a b".
                If Not s = "" Then s2 = s2 + s + " "
            Next
            Return Trim(s2)
        Catch ex As Exception
            Return s1
        End Try
    End Function


End Module
