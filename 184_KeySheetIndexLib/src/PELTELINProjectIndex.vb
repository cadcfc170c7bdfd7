' Maps the project index XML, rooted at a PROJECT element, onto plain classes for XmlSerializer,
' keeping every value as text for KeysheetData to convert. Read opens the file read-only,
' deserializes it and closes the stream in every case, and errors from opening or parsing reach
' the caller. Components sit in a wrapping element as Component items, while FileSheetInfo and
' SheetInfo elements repeat directly under their parents.
Imports System.Xml.Serialization
<XmlRoot("PROJECT")> _
Public Class PELTELINProjectIndex
    Public Shared Function Read(ByVal fname As String) As PELTELINProjectIndex
        Try
            Dim fs As New System.IO.FileStream(fname, System.IO.FileMode.Open, System.IO.FileAccess.Read)
            Try
                Dim ser As New System.Xml.Serialization.XmlSerializer(GetType(PELTELINProjectIndex))
                ' Deserialize returns Object, which is narrowed implicitly to the return type.
                Return ser.Deserialize(fs)
            Catch ex As Exception
                Throw ex
            Finally
                Try
                    fs.Close()
                Catch
                End Try
            End Try
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    <XmlElement("ComponentMetadata")> _
    Public ComponentMetadata As New PROJECTComponentMetadata
    <XmlElement("FileSheetInfo")> _
    Public FileSheetInfo() As PROJECTFileSheetInfo
    <XmlAttribute()> _
    Public PATH As String
    <XmlAttribute()> _
    Public SUPPORT As String
End Class
Public Class PROJECTComponentMetadata
    <XmlArrayItem("Component", GetType(PROJECTComponentMetadataComponentsComponent))> _
    Public Components() As PROJECTComponentMetadataComponentsComponent
    <XmlAttribute()> _
    Public primary_component As String
End Class
Public Class PROJECTComponentMetadataComponentsComponent
    <XmlAttribute()> _
    Public ref_id As String
    <XmlAttribute()> _
    Public name As String
End Class
Public Class PROJECTFileSheetInfoSheetInfo
    <XmlElement()> _
    Public Number As String
    <XmlElement()> _
    Public NumberOrder As String
    ''' <summary>
    ''' Groups sheets into keysheets and becomes a keysheet's integer ref id, so KeysheetData
    ''' expects numeric text here.
    ''' </summary>
    <XmlElement()> _
    Public SheetOrder As String
    <XmlElement()> _
    Public Complete As String
    <XmlElement()> _
    Public Override As String
    <XmlElement()> _
    Public Postscript As String
End Class
Public Class PROJECTFileSheetInfo
    <XmlElement()> _
    Public Discipline As String
    <XmlElement()> _
    Public Path As String
    <XmlElement()> _
    Public Name As String
    <XmlElement()> _
    Public Extension As String
    <XmlElement("SheetInfo")> _
    Public SheetInfo() As PROJECTFileSheetInfoSheetInfo
End Class
