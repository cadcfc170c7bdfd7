' Reduces DGN file paths to name patterns used for matching. Both functions drop the final
' extension and any folder part, then rewrite or remove a leading "b"+digits sheet prefix and
' trailing digits. Any exception along the way returns an empty string instead of propagating.
Option Explicit On

Imports System.IO
Imports System.Text.RegularExpressions
Imports MicroStationDGN
Imports System.Text

Public Class Utilities
    Public Shared Function StripFilename(ByVal filename As String) As String
        Try
            'remove any extensions for this strip
            Dim fInfo As New FileInfo(filename)
            ' Any exception from here on, such as FileInfo rejecting a malformed path, ends in the
            ' Catch and yields "".
            If Not fInfo.Extension Is Nothing AndAlso fInfo.Extension <> "" Then
                filename = fInfo.FullName.Substring(0, fInfo.FullName.Length - fInfo.Extension.Length)
            End If
            ' Only backslashes are treated as separators; the last piece is the bare name.
            Dim fileparts() As String = filename.Split("\"c)
            filename = fileparts(fileparts.Length - 1)

            Dim sheetnumber As String
            ' Worked example: "b12Plan03" becomes "B#Plan03", then "B#Plan*". The prefix rules
            ' match only at the start and ignore case.
            sheetnumber = System.Text.RegularExpressions.Regex.Replace(filename, "^b\d+", "B#",
              RegexOptions.IgnoreCase)
            sheetnumber = System.Text.RegularExpressions.Regex.Replace(sheetnumber, "^w\d+", "W#",
            RegexOptions.IgnoreCase)
            sheetnumber = System.Text.RegularExpressions.Regex.Replace(sheetnumber, "\d+\z", "*")

            Return sheetnumber

        Catch ex As Exception
            Return ""
        End Try
    End Function

    Public Shared Function GetLayoutName(ByVal ent As Object) As String
        Return String.Empty
    End Function

    Public Shared Function StripToBaseFilename(ByVal filename As String) As String
        filename = filename.Replace("*", "")
        Try
            'remove any extensions for this strip
            Dim fInfo As New FileInfo(filename)
            ' Only the final extension is cut; names with no extension skip this.
            If Not fInfo.Extension Is Nothing AndAlso fInfo.Extension <> "" Then
                filename = fInfo.FullName.Substring(0, fInfo.FullName.Length - fInfo.Extension.Length)
            End If

            Dim fileparts() As String = filename.Split("\"c)
            filename = fileparts(fileparts.Length - 1)

            Dim sheetnumber As String
            sheetnumber = System.Text.RegularExpressions.Regex.Replace(filename, "^b\d+", "",
              RegexOptions.IgnoreCase)
            ' Trailing digits are kept only when the whole remainder is numeric. So "b12Plan03"
            ' gives "Plan", "1234" stays "1234", and "b12" gives "".
            If Not IsNumeric(sheetnumber) Then
                sheetnumber = System.Text.RegularExpressions.Regex.Replace(sheetnumber, "\d+\z", "")
            End If
            Return sheetnumber
        Catch ex As Exception
            Return ""
        End Try
    End Function
End Class
