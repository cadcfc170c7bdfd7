' Holds a pick result: the object, a remove flag and a message.
Imports Autodesk.AutoCAD.DatabaseServices

Public Class classSelectedEntity
    Public Property Message As String
    Public Property SelectedObject As DBObject
    Public Property Remove As Boolean

End Class
