' Maps a Signature XML document. Its header holds the processing time and date, the professional's
' type, number and name, and a description. The project files follow as cFile entries. Read
' ignores the current instance and returns a newly deserialized Signature, or Nothing when the
' file cannot be opened or parsed.
Imports System.Xml.Serialization
Imports System.IO

<XmlRoot("Signature")> _
Public Class Signature
    Public Header As New cHeader
    Public Class cHeader
        Public Processed As New cProcessed
        Public Class cProcessed

            <XmlElement("Time")> Public sTime As String
            <XmlElement("Date")> Public sDate As String
        End Class
        Public Professional As New cProfessional
        Public Class cProfessional
            Public Type As String
            Public Number As String
            Public Name As String
        End Class
        Public Description As String
    End Class

    ''' <summary>
    ''' VB identifiers cannot hold a dot, so XmlElement supplies the element name Project.Files.
    ''' </summary>
    <XmlElement("Project.Files")> Public ProjectFiles As New cProjectFiles

    Public Class cProjectFiles
        <XmlElement("File")> Public Files() As cFile
    End Class

    Public Function Read(ByVal fname As String) As Signature

        Try
            Dim fs As New FileStream(fname, FileMode.Open, FileAccess.Read)
            Try
                Dim x As New XmlSerializer(GetType(Signature))
                Return CType(x.Deserialize(fs), Signature)
            Catch ex As Exception
            Finally
                Try
                    fs.Close()
                Catch
                End Try
            End Try

        Catch ex As Exception
        End Try
        Return Nothing
    End Function
End Class
