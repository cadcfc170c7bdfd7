' Maps a manifest XML document. Its header holds the project file's URL and key, the signature
' files, and who processed it and when. The list of project files follows, each a cFile. Read
' ignores the current instance and returns a newly deserialized Manifest, or Nothing when the file
' cannot be opened or parsed.
Imports System.Xml.Serialization
Imports System.IO

<XmlRoot("Manifest")> _
Public Class Manifest
    Public Header As New cHeader

    Public Class cHeader
        ''' <summary>
        ''' VB identifiers cannot hold a dot, so the field uses an underscore and XmlElement
        ''' supplies the dotted element name.
        ''' </summary>
        <XmlElement("ProjectID.File")> Public ProjectID_File As New cProjectID_File
        Public Class cProjectID_File
            Public URL As String
            Public PeddsKey As String
        End Class

        Public Class cProcessed
            Public By As New cBy
            Public Class cBy
                Public Name As String
                Public Title As String
            End Class
            ''' <summary>
            ''' Date and time are kept as raw text and never parsed.
            ''' </summary>
            <XmlElement("Date")> Public sDate As String
            <XmlElement("Time")> Public sTime As String
            Public Description As String
        End Class

        <XmlElement("Signature.Files")> Public Signature_Files As New cSignature_Files
        Public Processed As New cProcessed

        Public Class cSignature_Files
            <XmlElement("File")>
            Public Files() As cFile
        End Class
    End Class

    <XmlElement("Project.Files")> Public Project_Files As New cProject_Files

    Public Class cProject_Files
        <XmlElement("File")>
        Public Files() As cFile
    End Class

    Public Function Read(ByVal fname As String) As Manifest

        Try
            Dim fs As New FileStream(fname, FileMode.Open, FileAccess.Read)
            Try
                Dim x As New XmlSerializer(GetType(Manifest))
                Return CType(x.Deserialize(fs), Manifest)
            Catch ex As Exception
            Finally
                Try
                    ' Close runs in Finally, and parse errors fall through the empty catch to the
                    ' final Return Nothing.
                    fs.Close()
                Catch
                End Try
            End Try

        Catch ex As Exception
        End Try
        Return Nothing
    End Function
End Class
