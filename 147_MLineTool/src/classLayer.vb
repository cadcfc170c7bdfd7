' Holds one layer's name, color and lineweight as text, plus a line-type image.
Imports System.Drawing
Imports System.Xml.Serialization

Public Class classLayer
    Public Property Name As String
    Public Property Color As String
    Public Property LineType As Image
    Public Property Lineweight As String
End Class
