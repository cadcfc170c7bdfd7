Imports System.IO
Imports System.Xml.Linq
Imports System.Xml.Serialization

''' <summary>
''' The signs data file (Peltelin.Signs.xml): an ApplicationSettings root whose child sections (RootFolder,
''' ServerRootFolder, Blocks, LineType, AssemblyLayout, SignPanelApplications, SignPanels, SignPosts) are the Items,
''' in file order. SignPanels and SignPosts are read into their classes; the other sections stay as read.
''' </summary>
Public Class ApplicationSettings
    Public Property Items As Object()

    Public Shared Function Read(FileName As String) As ApplicationSettings
        Dim root As XElement = XDocument.Load(FileName).Root
        Dim list As New List(Of Object)
        For Each el As XElement In root.Elements()
            Select Case el.Name.LocalName
                Case "SignPanels"
                    list.Add(New XmlSerializer(GetType(ApplicationSettingsSignPanels), New XmlRootAttribute("SignPanels")).Deserialize(el.CreateReader()))
                Case "SignPosts"
                    list.Add(New XmlSerializer(GetType(ApplicationSettingsSignPosts), New XmlRootAttribute("SignPosts")).Deserialize(el.CreateReader()))
                Case Else
                    list.Add(el)
            End Select
        Next
        Return New ApplicationSettings With {.Items = list.ToArray()}
    End Function
End Class

''' <summary>The SignPanels section: the sign classes.</summary>
Public Class ApplicationSettingsSignPanels
    <XmlElement("Class")> Public Property [Class] As ApplicationSettingsSignPanelsClass()
End Class

''' <summary>A sign class: its block library (a .dwg file name) and its panels.</summary>
Public Class ApplicationSettingsSignPanelsClass
    <XmlAttribute()> Public Property name As String
    <XmlAttribute()> Public Property library As String
    <XmlElement("Panel")> Public Property Panel As ApplicationSettingsSignPanelsClassPanel()
End Class

''' <summary>A sign panel and the block drawn for it.</summary>
Public Class ApplicationSettingsSignPanelsClassPanel
    <XmlAttribute()> Public Property name As String
    <XmlAttribute()> Public Property block As String
    <XmlAttribute()> Public Property description As String
End Class

''' <summary>The SignPosts section: post pay items by block library.</summary>
Public Class ApplicationSettingsSignPosts
    <XmlElement("PayItems")> Public Property PayItems As ApplicationSettingsSignPostsPayItems()
End Class

''' <summary>The sign-post pay items of one block library.</summary>
Public Class ApplicationSettingsSignPostsPayItems
    <XmlAttribute()> Public Property library As String
    <XmlElement("PayItem")> Public Property PayItem As PayItem()
End Class

''' <summary>A sign-post pay item and its block.</summary>
Public Class PayItem
    <XmlAttribute()> Public Property name As String
    <XmlAttribute()> Public Property block As String
    <XmlAttribute()> Public Property description As String
End Class
