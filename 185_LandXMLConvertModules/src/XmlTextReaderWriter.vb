' Provides an XML reader that reports every node as having no namespace, and an indenting XML
' writer that writes no XML declaration.
Imports System.Xml

Public Class NamespaceIgnore
    Inherits XmlTextReader
    Public Sub New(ByVal reader As IO.TextReader)
        MyBase.New(reader)
    End Sub
    Public Overrides ReadOnly Property NamespaceURI() As String
        Get
            Return ""
        End Get
    End Property
End Class

Public Class XTWFND
    Inherits XmlTextWriter
    Public Sub New(ByVal w As IO.TextWriter)
        MyBase.New(w)
        ' Set Formatting property to Indent output... Make it pretty.
        MyBase.Formatting = Formatting.Indented
    End Sub
    ''' <summary>
    ''' This override is empty, so a call to WriteStartDocument writes no XML declaration.
    ''' </summary>
    Public Overrides Sub WriteStartDocument()
    End Sub
End Class
