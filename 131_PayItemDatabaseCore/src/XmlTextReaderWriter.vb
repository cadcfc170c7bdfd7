' Provides an XmlTextWriter that indents output and writes no XML declaration, because
' WriteStartDocument does nothing. Also provides an XmlTextReader that reports every namespace as
' empty.
Imports System.Xml.Serialization
Imports System.IO
Imports System.Xml

Public Class XTWFND
    Inherits XmlTextWriter
    Public Sub New(w As TextWriter)
        MyBase.New(w)
        Formatting = Formatting.Indented
    End Sub
    Public Overrides Sub WriteStartDocument()
    End Sub
End Class
Public Class NamespaceIgnore
    Inherits XmlTextReader

    Public Sub New(reader As TextReader)
        MyBase.New(reader)
    End Sub

    Public Overrides ReadOnly Property NamespaceURI() As String
        Get
            Return ""
        End Get
    End Property
End Class
