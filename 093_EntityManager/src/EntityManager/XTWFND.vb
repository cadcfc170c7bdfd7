Imports System.IO
Imports System.Xml

Namespace EntityManager
Public Class XTWFND
    Inherits System.Xml.XmlTextWriter

    Public Sub New(ByVal w As System.IO.TextWriter)
        MyBase.New(w)

        Formatting = System.Xml.Formatting.Indented 'turn on formatting
    End Sub

    ''' <summary>
    ''' Left empty so the output begins at the root element with no XML declaration.
    ''' </summary>
    Public Overrides Sub WriteStartDocument()
        'stop the XML declaration from being written
    End Sub

End Class
End Namespace
