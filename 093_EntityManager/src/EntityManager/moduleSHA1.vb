' Produces SHA-1 digests as upper-case hex text for objects, streams, files and strings. Each
' overload creates its own SHA1CryptoServiceProvider and passes the raw digest to ToHexString.
' Objects and strings are hashed through their BinaryFormatter serialization, so the digest
' depends on the serialized form, not only on the characters or field values. Every entry point
' swallows exceptions and returns an empty string both when there is nothing to hash and when
' hashing fails, so a caller cannot tell these apart.
Imports System.IO
Imports System.Security.Cryptography
Imports System.Runtime.Serialization.Formatters.Binary

Namespace EntityManager
Module moduleSHA1
    ''' <summary>
    ''' Hashes the BinaryFormatter serialization of value. Nothing, or a type that can't be
    ''' serialized, gives an empty string. A String argument goes to the file overload instead.
    ''' </summary>
    Public Function GetHexSHA1(ByVal value As Object) As String
        If value IsNot Nothing Then
            Try
                Dim sha As HashAlgorithm
                sha = New SHA1CryptoServiceProvider
                Return ToHexString(sha.ComputeHash(ToByteArray(value)))
            Catch ex As Exception
                'do nothing
            End Try
        End If
        Return ""
    End Function
    ''' <summary>
    ''' Hashes from the stream's current position to its end and leaves the stream open for the
    ''' caller.
    ''' </summary>
    Public Function GetHexSHA1(ByVal sr As Stream) As String
        If sr IsNot Nothing Then
            Try
                Dim sha As HashAlgorithm
                sha = New SHA1CryptoServiceProvider
                Return ToHexString(sha.ComputeHash(sr))
            Catch ex As Exception
                'do nothing
            End Try
        End If
        Return ""
    End Function
    Public Function GetHexSHA1(ByVal fname As String) As String
        If fname IsNot Nothing Or fname <> "" Then
            Try
                Dim sha As HashAlgorithm
                sha = New SHA1CryptoServiceProvider
                Dim fi As FileInfo = New FileInfo(fname)
                ' A missing file falls through to the empty string, and the Using closes the file
                ' even though Return happens inside it.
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
    ''' The text is hashed in its BinaryFormatter form, so the result differs from a digest of its
    ''' plain encoded characters.
    ''' </summary>
    Public Function GetStringSHA1(ByVal text As String) As String
        If text IsNot Nothing Then
            Try
                Dim buffer() As Byte = ToByteArray(text)
                Dim sha As HashAlgorithm
                sha = New SHA1CryptoServiceProvider
                Return ToHexString(sha.ComputeHash(buffer))
            Catch ex As Exception
                'do nothing
            End Try
        End If
        Return ""
    End Function
    Public Function GetObjectSHA1(ByVal root As Object) As String
        If root IsNot Nothing Then
            Try
                Using stream As New MemoryStream
                    Dim formatter As New BinaryFormatter
                    formatter.Serialize(stream, root)
                    Dim sha2 As HashAlgorithm = New SHA1CryptoServiceProvider
                    ' ComputeHash reads from the current position, and Serialize leaves the
                    ' position at the end. Without the rewind, the digest would be that of zero
                    ' bytes.
                    stream.Seek(0, SeekOrigin.Begin)
                    Return ToHexString(sha2.ComputeHash(stream))
                End Using
            Catch
            End Try
        End If
        Return ""
    End Function
    Private Function ToHexString(ByVal bytes() As Byte) As String
        If bytes IsNot Nothing Then
            Dim s As String
            Try
                s = ""
                Dim item As String
                For n = 0 To bytes.Length - 1
                    ' Inserts a dash before every fourth byte after the first group. A 20-byte
                    ' SHA-1 digest becomes five groups of eight hex digits with four dashes, 44
                    ' characters in all.
                    If n >= 4 And n Mod 4 = 0 Then
                        s = s & "-"
                    End If
                    ' Hex gives upper-case digits without a leading zero, so byte 10 yields "A",
                    ' which the next step pads to "0A".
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

    Private Function ToByteArray(ByVal value As Object) As Byte()
        If value IsNot Nothing Then
            Dim ms As MemoryStream = New MemoryStream
            Dim bf As BinaryFormatter = New BinaryFormatter
            bf.Serialize(ms, value)
            Return ms.ToArray
        Else
            Return New Byte() {""}
        End If
    End Function
End Module
End Namespace
