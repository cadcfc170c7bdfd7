Imports System.IO
Imports System.Security.Cryptography

Module moduleSHA1
    ''' <summary>
    ''' Hashes the file's contents. Nothing, an empty path, a missing file or an unreadable file
    ''' gives an empty string.
    ''' </summary>
    Public Function GetHexSHA1(ByVal fname As String) As String
        If fname IsNot Nothing Or fname <> "" Then
            Try
                Dim sha As HashAlgorithm
                sha = New SHA1CryptoServiceProvider
                Dim fi As FileInfo = New FileInfo(fname)
                If fi.Exists Then
                    Using fs As Stream = New FileStream(fname, FileMode.Open, FileAccess.Read)
                        Return ToHexString(sha.ComputeHash(fs))
                    End Using
                End If
            Catch ex As Exception
                'do nothing
            End Try
        End If
        Return ""
    End Function
    ''' <summary>
    ''' Two upper-case hex digits per byte, with a dash before every fourth byte after the first
    ''' group: a 20-byte SHA-1 hash gives five groups of eight digits.
    ''' </summary>
    Private Function ToHexString(ByVal bytes() As Byte) As String
        If bytes IsNot Nothing Then
            Dim s As String
            Try
                s = ""
                Dim item As String
                For n = 0 To bytes.Length - 1
                    If n >= 4 And n Mod 4 = 0 Then
                        s = s & "-"
                    End If
                    item = Hex(bytes(n))
                    If Len(item) = 1 Then
                        s = s & "0" & item
                    Else
                        s = s & item
                    End If
                Next
                Return s
            Catch ex As Exception
                'do nothing
            End Try
        End If
        Return ""
    End Function
End Module
