''' <summary>
''' Empty class declaration; the shown code gives it no members.
''' </summary>
Public Class ucLayers
End Class
