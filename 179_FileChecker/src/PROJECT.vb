' Maps a PROJECT XML document: PATH and SUPPORT attributes, a ComponentMetadata block, and
' repeated FileSheetInfo entries. The metadata block lists components by ref_id and name and names
' a primary_component. Each FileSheetInfo gives a file's discipline, path, name and extension with
' its sheet records. The shared Read returns the deserialized object, or Nothing when the file
' cannot be opened or parsed; all values stay as strings.
Imports System.Xml.Serialization
Imports System.IO

<XmlRoot("PROJECT")> _
Public Class PROJECT

    <XmlElement("ComponentMetadata")> Public ComponentMetadata As New PROJECTComponentMetadata
    <XmlElement("FileSheetInfo")> Public FileSheetInfo() As PROJECTFileSheetInfo

    <XmlAttribute()> Public PATH As String
    <XmlAttribute()> Public SUPPORT As String

    Public Shared Function Read(ByVal fname As String) As PROJECT

        Try
            Dim fs As New FileStream(fname, FileMode.Open, FileAccess.Read)
            Try
                Dim x As New XmlSerializer(GetType(PROJECT))
                Return CType(x.Deserialize(fs), PROJECT)
            Catch ex As Exception
                Return Nothing
            Finally
                Try
                    ' Finally closes the stream even after the Return inside the Try.
                    fs.Close()
                Catch
                End Try
            End Try
        Catch ex As Exception

        End Try
        Return Nothing
    End Function
End Class

Public Class PROJECTComponentMetadata

    ''' <summary>
    ''' Without XmlArray, the array is wrapped in an element named after the field, Components, with
    ''' each item named Component.
    ''' </summary>
    <XmlArrayItem("Component", GetType(PROJECTComponentMetadataComponentsComponent))> Public Components() As PROJECTComponentMetadataComponentsComponent

    <XmlAttribute()> Public primary_component As String

End Class

Public Class PROJECTComponentMetadataComponentsComponent
    
    <XmlAttribute()> Public ref_id As String  ' refid="RTF##"
    <XmlAttribute()> Public name As String    ' name="RaceTrack"/>

End Class

Public Class PROJECTFileSheetInfoSheetInfo

    <XmlElement()> Public Number As String
    <XmlElement()> Public NumberOrder As String
    <XmlElement()> Public SheetOrder As String
    <XmlElement()> Public Complete As String
    ''' <summary>
    ''' Override is a VB keyword, so the brackets let it serve as a field name; the element is still
    ''' written as Override.
    ''' </summary>
    <XmlElement()> Public [Override] As String
    <XmlElement()> Public Postscript As String

End Class

Public Class PROJECTFileSheetInfo

    <XmlElement()> Public Discipline As String
    <XmlElement()> Public Path As String
    <XmlElement()> Public Name As String
    <XmlElement()> Public Extension As String
    <XmlElement("SheetInfo")> Public SheetInfo() As PROJECTFileSheetInfoSheetInfo

End Class
