' Turns objects, strings, streams and files into SHA-1 hex digests. Each public function hashes
' its input and passes the 20-byte result to ToHexString, which gives uppercase hex split into
' dash-separated groups of four bytes. Text is first run through ToByteArray, which writes it with
' a BinaryWriter, so the hashed bytes include a length prefix. A Nothing input or any exception
' makes a public function return "" instead of throwing, so callers must treat "" as no hash.
Option Explicit On
Option Strict On

Imports System
Imports System.IO
Imports System.Security.Cryptography
Imports System.Runtime.Serialization.Formatters.Binary

Namespace EntityManagerCore
Module moduleSHA1
    ''' <summary>
    ''' SHA1 an object
    ''' </summary>
    ''' <param name="value"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetHexSHA1(ByVal value As Object) As String
        ' Hashes the text form of value via CStr, not its serialized contents. If CStr fails, "" is
        ' returned, just as for Nothing.
        If value IsNot Nothing Then
            Try
                Dim SHA As SHA1CryptoServiceProvider = New SHA1CryptoServiceProvider()
                ' Text goes through ToByteArray here too, so the value 5 hashes the bytes of "5"
                ' with its length prefix and matches GetStringSHA1("5").
                Dim hash() As Byte = SHA.ComputeHash(ToByteArray(CStr(value)))
                Return ToHexString(hash)
            Catch
            End Try
        End If
        Return ""
    End Function

    ''' <summary>
    ''' SHA1 a stream
    ''' </summary>
    ''' <param name="sr"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetHexSHA1(ByVal sr As Stream) As String
        If sr IsNot Nothing Then
            Try
                Dim SHA1 As New SHA1CryptoServiceProvider
                ' ComputeHash reads from the stream's current position to its end and leaves the
                ' stream open, so a stream that was partly read must be rewound first or only the
                ' rest is hashed.
                Dim Hash() As Byte = SHA1.ComputeHash(sr)
                Return ToHexString(Hash)
            Catch
            End Try
        End If
        Return ""
    End Function

    ''' <summary>
    ''' SHA1 the contents of a file
    ''' </summary>
    ''' <param name="fname"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetHexSHA1(ByVal fname As String) As String
        If fname IsNot Nothing OrElse fname <> "" Then
            Try
                Dim SHA1 As New SHA1CryptoServiceProvider
                Dim f As New System.IO.FileInfo(fname)
                ' A missing file returns "" without being opened, and open errors such as no
                ' access are swallowed by the Catch, which also gives "".
                If f.Exists Then
                    ' Using closes the file handle even though the Return inside leaves the block
                    ' early.
                    Using sr As Stream = New FileStream(fname, FileMode.Open, FileAccess.Read)
                        Dim Hash() As Byte = SHA1.ComputeHash(sr)
                        Return ToHexString(Hash)
                    End Using
                End If
            Catch
            End Try
        End If
        Return ""
    End Function

    ''' <summary>
    ''' SHA1 a string
    ''' </summary>
    ''' <param name="text"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetStringSHA1(ByVal text As String) As String
        If text IsNot Nothing Then
            Try
                ' ToByteArray puts the length before the UTF-8 bytes, so "abc" hashes the four
                ' bytes 03 61 62 63 and the result differs from a plain SHA-1 of the text.
                Dim Bytes() As Byte = ToByteArray(text)

                Dim SHA1 As New SHA1CryptoServiceProvider
                Dim Hash() As Byte = SHA1.ComputeHash(Bytes)
                Return ToHexString(Hash)
            Catch
            End Try
        End If
        Return ""
    End Function

    ''' <summary>
    ''' SHA1 an object
    ''' </summary>
    ''' <param name="root"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetObjectSHA1(ByVal root As Object) As String
        If root IsNot Nothing Then
            Try
                Using stream As New MemoryStream()
                    Dim formatter As New BinaryFormatter()
                    ' BinaryFormatter needs every object in the graph to be serializable; if one
                    ' is not, Serialize throws and "" is returned.
                    formatter.Serialize(stream, root)

                    Dim SHA1 As New SHA1CryptoServiceProvider
                    ' Serialize leaves the position at the end, so without this rewind ComputeHash
                    ' would read no bytes and every object would get the hash of empty input.
                    stream.Seek(0, SeekOrigin.Begin)
                    Dim Hash() As Byte = SHA1.ComputeHash(stream)
                    Return ToHexString(Hash)
                End Using
            Catch
            End Try
        End If
        Return ""
    End Function
    ''' <summary>
    ''' SHA1 an object
    ''' </summary>
    ''' <param name="root"></param>
    ''' <returns></returns>
    ''' <remarks>not used?</remarks>
    Private Function GetObjectSHA12(ByVal root As Object) As String
        If root IsNot Nothing Then
            Try
                Using stream As New MemoryStream
                    Using bw As New BinaryWriter(stream)

                    End Using

                    Dim SHA1 As New SHA1CryptoServiceProvider
                    stream.Seek(0, SeekOrigin.Begin)
                    Dim Hash() As Byte = SHA1.ComputeHash(stream)
                    Return ToHexString(Hash)
                End Using
            Catch
            End Try
        End If
        Return ""
    End Function

    Private Function ToHexString(ByVal bytes() As Byte) As String
        If bytes IsNot Nothing Then
            Try
                Dim s As String = ""
                Dim h As String
                Dim i As Integer
                For i = 0 To bytes.Length - 1
                    ' A dash goes before every fourth byte after the first group, so a 20-byte
                    ' SHA-1 becomes five groups of eight hex digits, 44 characters in all.
                    If i >= 4 And i Mod 4 = 0 Then
                        s = s & "-"
                    End If
                    h = Hex(bytes(i))
                    ' Hex drops leading zeros, so byte 10 gives "A" and is padded to "0A" to keep
                    ' two digits per byte.
                    If Len(h) = 1 Then
                        s = s & "0" & h
                    Else
                        s = s & h
                    End If
                Next
                Return s
            Catch
            End Try
        End If
        Return ""
    End Function

    Private Function ToByteArray(ByVal value As String) As Byte()
        If value IsNot Nothing Then
            Using s As New MemoryStream
                ' Disposing the writer flushes it and closes the MemoryStream, and ToArray still
                ' returns the buffer of a closed MemoryStream.
                Using sw As New BinaryWriter(s)
                    sw.Write(value)
                End Using
                Return s.ToArray()
            End Using
        End If
        Return New Byte() {}
    End Function

End Module
End Namespace
