' One file entry in Manifest and Signature documents: a description, a SHA-1 value written as a
' SHA-1 element, and a URL.
Imports System.Xml.Serialization

Public Class cFile

    Public Description As String

    <XmlElement("SHA-1")> Public SHA_1 As String

    Public URL As String

    ''' <summary>
    ''' XmlSerializer needs this parameterless constructor when reading entries.
    ''' </summary>
    Sub New()

    End Sub
    Sub New(ByVal strURL As String, ByVal strSHA As String)
        URL = strURL
        SHA_1 = strSHA

    End Sub

End Class
