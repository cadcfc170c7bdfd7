' Loads an XML scale list into an object tree: a PELTELINScales root with roadway and structures
' groups, each holding repeated Scale elements of name, paper-unit and drawing-unit strings. Read
' is the only entry point. It returns the deserialized root, or shows a message box and returns
' Nothing on any failure.
Imports System.IO
Imports System.Xml.Serialization
Imports System.Xml

''' <summary>
''' The root element must be named PELTELINScales. It holds separate roadway and structures lists of
''' Scale entries.
''' </summary>
<XmlRoot("PELTELINScales")> _
Public Class PELTELINScales
    'Xml specific items
    <XmlElement("RoadwayScales")> _
    Public rdwyScales As RoadwayScales

    <XmlElement("StructuresScales")> _
    Public strScales As StructuresScales

    Public Shared Function Read(ByVal fname As String) As PELTELINScales
        Dim fs As FileStream = Nothing
        Try
            Dim s As XmlSerializer = New XmlSerializer(GetType(PELTELINScales))
            fs = New FileStream(fname, FileMode.Open, FileAccess.Read)
            Dim p As PELTELINScales = CType(s.Deserialize(fs), PELTELINScales)
            Return p
        Catch ex As Exception
            ' Deserialize wraps XML errors in an InvalidOperationException, so the inner message
            ' is preferred when one is present.
            Dim msg As String = If(ex.InnerException IsNot Nothing, ex.InnerException.Message, ex.Message)
            MsgBox("Error in PELTELINScales Read routine" & vbLf & _
            "File: " & fname & vbLf & msg, MsgBoxStyle.Critical)
        Finally
            Try
                ' If opening the FileStream failed, fs is still Nothing here, and the empty Catch
                ' absorbs the resulting error.
                fs.Close()
            Catch
            End Try


        End Try
        Return Nothing
    End Function
End Class

Public Class RoadwayScales
    <XmlElement("Scale")> _
    Public scl() As Scale
End Class
Public Class StructuresScales
    <XmlElement("Scale")> _
    Public scl() As Scale
End Class


Public Class Scale
    <XmlElement("Scalename")> _
    Public Scalename As String
    <XmlElement("PaperUnits")> _
    Public PaperUnits As String
    <XmlElement("DrawingUnits")> _
    Public DrawingUnits As String
End Class
