' Reads PELTELINScales.xml into objects through XmlSerializer. The root holds a roadway list and a
' structures list, each an array of named scales whose paper and drawing units are kept as text.
' Read is the single entry point; it reports failures itself and returns Nothing.
Imports System.IO
Imports System.Xml
Imports System.Xml.XPath
Imports System.Xml.Serialization
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.Runtime

''' <summary>
''' Expected shape: PELTELINScales holding RoadwayScales and StructuresScales, each holding repeated
''' Scale elements.
''' </summary>
<System.Xml.Serialization.XmlRoot("PELTELINScales")>
Public Class PELTELINScales
    <System.Xml.Serialization.XmlElement("RoadwayScales")> _
    Public rdwyScales As RoadwayScales
    <System.Xml.Serialization.XmlElement("StructuresScales")> _
    Public strScales As StructuresScales

    'Setting up the XMLFile Items
    Public Shared Function Read(ByVal fname As String) As PELTELINScales
        ' Declared outside Try so that Catch and Finally can see it; it stays Nothing when opening
        ' the file fails.
        Dim respectedFileStream As FileStream
        Try
            Dim x As New XmlSerializer(GetType(PELTELINScales))
            respectedFileStream = New FileStream(fname, FileMode.Open, FileAccess.Read)
            ' Finally still closes the stream after Deserialize returns and before the caller
            ' receives the result.
            Return x.Deserialize(respectedFileStream)
        Catch ex As System.Exception
            Dim fileName As String = If(respectedFileStream IsNot Nothing, respectedFileStream.Name, fname)
            ' The inner exception's message is shown when present, because XmlSerializer reports
            ' XML problems as an inner exception of its own.
            Dim errorText As String = If(ex.InnerException IsNot Nothing, ex.InnerException.Message.ToString, ex.Message)
            MsgBox("Error in PELTELINScales Read routine" + vbLf + "File: " + fileName + vbLf + errorText, MsgBoxStyle.Critical)
        Finally
            Try
                ' Close on a Nothing stream throws, and the empty Catch absorbs it, so a failed
                ' open still reaches Return Nothing.
                respectedFileStream.Close()
            Catch
            End Try
        End Try
        Return Nothing
    End Function
End Class

Public Class RoadwayScales
    ''' <summary>
    ''' Scale elements repeat directly under the list element with no wrapper. Both list classes
    ''' share this shape, so the two sections deserialize alike.
    ''' </summary>
    <System.Xml.Serialization.XmlElement("Scale")> _
    Public scl() As Scale
End Class
Public Class StructuresScales
    <System.Xml.Serialization.XmlElement("Scale")> _
    Public scl() As Scale
End Class
Public Class Scale
    ''' <summary>
    ''' Units stay strings here; addScale converts them to numbers when it sets the AnnotationScale.
    ''' </summary>
    <System.Xml.Serialization.XmlElement("Scalename")> _
    Public Scalename As String
    <System.Xml.Serialization.XmlElement("PaperUnits")> _
    Public PaperUnits As String
    <System.Xml.Serialization.XmlElement("DrawingUnits")> _
    Public DrawingUnits As String
End Class
