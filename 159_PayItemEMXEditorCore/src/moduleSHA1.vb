Imports System.IO
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Security.Cryptography

''' <summary>
''' Computes SHA-1 digests as hex strings.
''' </summary>
Module moduleSHA1
    ''' <summary>
    ''' Returns the hex string of the SHA1 value given an object.
    ''' </summary>
    ''' <param name="obj">An object.</param>
    ''' <returns>String of the value.</returns>
    Public Function GetHexSHA1(ByVal obj As Object) As String
        ' Every overload returns "" for Nothing or for any failure, so "" means no digest, and two
        ' failures compare equal.
        If obj Is Nothing = False Then
            Try
                Dim nsha As New SHA1CryptoServiceProvider
                ' Objects are hashed through BinaryFormatter, so the digest follows the serialized
                ' form, not the object's values alone.
                Dim inHash As Byte() = nsha.ComputeHash(ToByteArray(obj))
                Dim outHex As String = ToHexString(inHash)
                Return outHex
            Catch
            End Try
        End If
        Return ""
    End Function
    ''' <summary>
    ''' Return the SHA-1 File Digest in hex string.
    ''' </summary>
    ''' <param name="sr">A stream object.</param>
    ''' <returns>A hex string of the SHA-1 value.</returns>
    Public Function GetHexSHA1(ByVal sr As Stream) As String
        ' Hashing reads from the stream's current position to its end. The stream is not rewound
        ' or closed.
        If sr Is Nothing = False Then
            Try
                Dim nsha As New SHA1CryptoServiceProvider
                Dim inHash As Byte() = nsha.ComputeHash(sr)
                Dim outHex As String = ToHexString(inHash)
                Return outHex
            Catch
            End Try
        End If
        Return ""
    End Function

    ''' <summary>
    ''' Returns the hex string of the SHA1 value given a filename.
    ''' </summary>
    ''' <param name="fname">Name of the file.</param>
    ''' <returns>String of the value.</returns>
    Public Function GetHexSHA1(ByVal fname As String) As String
        ' Nothing, "" and files that do not exist all end up returning "".
        If fname Is Nothing = False OrElse fname <> "" Then
            Try
                Dim nsha As New SHA1CryptoServiceProvider
                Dim fi As New FileInfo(fname)
                If fi.Exists Then
                    ' Using closes the file before the value is returned.
                    Using sr As Stream = New FileStream(fname, FileMode.Open, FileAccess.Read)
                        Dim inHash As Byte() = nsha.ComputeHash(sr)
                        Dim outHex As String = ToHexString(inHash)
                        Return outHex
                    End Using
                End If
            Catch
            End Try
        End If
        Return ""
    End Function
    ''' <summary>
    ''' Return the SHA-1 String Digest in hex string.
    ''' </summary>
    ''' <param name="text">A string of at least one character.</param>
    ''' <returns>A hex string of the SHA-1 value.</returns>
    Public Function GetStringSHA1(ByVal text As String) As String
        If text Is Nothing = False Then
            Try
                ' The string is serialized, not encoded as text, so this digest differs from SHA-1
                ' over the string's UTF-8 bytes.
                Dim inArray As Byte() = ToByteArray(text)
                Dim nsha As New SHA1CryptoServiceProvider
                Dim inHash As Byte() = nsha.ComputeHash(inArray)
                Dim outHex As String = ToHexString(inHash)
                Return outHex
            Catch
            End Try
        End If
        Return ""
    End Function
    ''' <summary>
    ''' Returns the hex string of the SHA1 value given an object.
    ''' </summary>
    ''' <param name="root">An object.</param>
    ''' <returns>String of the value.</returns>
    Public Function GetObjectSHA1(ByVal root As Object) As String
        If root Is Nothing = False Then
            Try
                Using memStream As New MemoryStream()
                    Dim bFormatter As New BinaryFormatter
                    bFormatter.Serialize(memStream, root)
                    Dim nsha As New SHA1CryptoServiceProvider
                    ' Serialize leaves the position at the end. Without the seek, the digest would
                    ' be of empty input.
                    memStream.Seek(0, SeekOrigin.Begin)
                    Dim inHash As Byte() = nsha.ComputeHash(memStream)
                    Return ToHexString(inHash)
                End Using
            Catch
            End Try
        End If
        Return ""
    End Function
    ''' <summary>
    ''' Returns the hex string of the digest bytes, grouped by four bytes.
    ''' </summary>
    ''' <param name="bytes">Bytes digest array</param>
    ''' <returns>Hex string value</returns>
    Private Function ToHexString(ByVal bytes As Byte()) As String
        ' A 20-byte SHA-1 gives 40 upper-case hex digits in five groups of eight, joined by four
        ' dashes, for 44 characters. 0x0A is padded to "0A".
        If bytes Is Nothing = False Then
            Try
                Dim hexS As String = ""
                Dim pos As Integer
                For pos = 0 To bytes.Length - 1
                    ' add a dash before each group of four bytes, except the first
                    If pos >= 4 And pos Mod 4 = 0 Then hexS += "-"
                    Dim s As String = Hex(bytes(pos))
                    If Len(s) = 1 Then
                        hexS += "0" & s
                    Else
                        hexS += s
                    End If
                Next
                Return hexS
            Catch
            End Try
        End If
        Return ""
    End Function
    ''' <summary>
    ''' Coverts any object into a byte array
    ''' </summary>
    ''' <returns>byte array The byte array</returns>
    ''' <remarks>
    ''' We need this function because SHA1CryptoServiceProvider.ComputeHash 
    ''' does not offer any method to read from a string or object.
    ''' </remarks>
    Private Function ToByteArray(ByVal obj As Object) As Byte()
        If obj Is Nothing = False Then
            Dim stream As New MemoryStream()
            Dim ser As New BinaryFormatter()
            ser.Serialize(stream, obj)
            ' ToArray returns the whole buffer whatever the stream position is.
            Return stream.ToArray()
        End If
        Return New Byte() {CByte("")}
    End Function
End Module
