' Reads XML while reporting every node's namespace as empty, with no resolver for external
' resources.
Imports System.Xml

Namespace EntityManager
Public Class NamespaceIgnore
    Inherits XmlTextReader

    Public Sub New(ByVal reader As IO.TextReader)
        MyBase.New(reader)
        Me.XmlResolver = Nothing
    End Sub

    Public Overrides ReadOnly Property NamespaceURI() As String
        Get
            Return ""
        End Get
    End Property

End Class
End Namespace
