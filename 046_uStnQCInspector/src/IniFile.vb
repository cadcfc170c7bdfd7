Imports System.IO

''' <summary>
''' Reads values from a Windows-style .ini file: [Section] headers and key=value lines. Names
''' compare without case; lines starting with ; or # are comments.
''' </summary>
Public Class IniFile

    Private ReadOnly sections As New Dictionary(Of String, Dictionary(Of String, String))(StringComparer.OrdinalIgnoreCase)

    Public Sub New(ByVal filename As String)
        Dim current As Dictionary(Of String, String) = Nothing
        If Not File.Exists(filename) Then Return
        For Each rawLine As String In File.ReadAllLines(filename)
            Dim line As String = rawLine.Trim
            If line = "" OrElse line.StartsWith(";") OrElse line.StartsWith("#") Then Continue For
            If line.StartsWith("[") AndAlso line.EndsWith("]") Then
                Dim name As String = line.Substring(1, line.Length - 2).Trim
                If Not sections.TryGetValue(name, current) Then
                    current = New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
                    sections.Add(name, current)
                End If
            ElseIf current IsNot Nothing AndAlso line.Contains("=") Then
                Dim eq As Integer = line.IndexOf("="c)
                current(line.Substring(0, eq).Trim) = line.Substring(eq + 1).Trim
            End If
        Next
    End Sub

    ''' <summary>
    ''' The value of key in section, or defaultValue when either is missing.
    ''' </summary>
    Public Function GetString(ByVal section As String, ByVal key As String, ByVal defaultValue As String) As String
        Dim values As Dictionary(Of String, String) = Nothing
        Dim value As String = Nothing
        If sections.TryGetValue(section, values) AndAlso values.TryGetValue(key, value) Then Return value
        Return defaultValue
    End Function

End Class
