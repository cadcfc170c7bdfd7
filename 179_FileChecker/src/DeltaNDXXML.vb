' Maps an XML document whose unnamespaced root holds a Files list of File entries. Each entry
' carries type, path, name, extension, component, discipline, sheet number and SHA-1 as text
' elements. The shared Read deserializes a file into this shape and returns Nothing, instead of
' throwing, when the file cannot be opened or parsed.
Imports System.Xml
Imports System.Xml.Serialization
Imports System.IO
<XmlRoot(Namespace:="", IsNullable:=False)> _
Public Class DeltaNDXXML
    ''' <summary>
    ''' With the Unqualified form and an empty root namespace, Files and File are matched by local
    ''' name only.
    ''' </summary>
    <XmlArray("Files", Form:=Schema.XmlSchemaForm.Unqualified), XmlArrayItem("File", GetType(DeltaNDXXMLFilesFile), Form:=Schema.XmlSchemaForm.Unqualified, IsNullable:=False)> _
    Public Files() As DeltaNDXXMLFilesFile

    Friend Shared Function Read(ByVal InputName As String) As DeltaNDXXML
        Dim sr5 As FileStream = Nothing
        Dim Success As Boolean = True
        Try
            Dim xs As New XmlSerializer(GetType(DeltaNDXXML))
            sr5 = New FileStream(InputName, FileMode.Open, FileAccess.Read)

            Return CType(xs.Deserialize(sr5), DeltaNDXXML)
        Catch ex As Exception
            Success = False
            Return Nothing
        Finally
            Try
                ' sr5 is still Nothing when the FileStream constructor failed; Close then throws,
                ' and the empty catch absorbs it so Nothing is returned.
                sr5.Close()
            Catch ex As Exception

            End Try

        End Try
    End Function
End Class

Public Class DeltaNDXXMLFilesFile
    <XmlElement(Form:=Schema.XmlSchemaForm.Unqualified)> _
    Public Type As String

    <XmlElement(Form:=Schema.XmlSchemaForm.Unqualified)> _
    Public Path As String

    <XmlElement(Form:=Schema.XmlSchemaForm.Unqualified)> _
    Public Name As String

    <XmlElement(Form:=Schema.XmlSchemaForm.Unqualified)> _
    Public Extension As String

    <XmlElement(Form:=Schema.XmlSchemaForm.Unqualified)> _
    Public Component As String

    <XmlElement(Form:=Schema.XmlSchemaForm.Unqualified)> _
    Public Discipline As String

    <XmlElement(Form:=Schema.XmlSchemaForm.Unqualified)> _
    Public SheetNumber As String

    <XmlElement(Form:=Schema.XmlSchemaForm.Unqualified)> _
    Public SHA1 As String

End Class
