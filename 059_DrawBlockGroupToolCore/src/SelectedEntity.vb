' Result record shared by GetEntity and its prompt-ending handler.
Imports Autodesk.AutoCAD.DatabaseServices

Public Class SelectedEntity

    Public Property Message As String
    Public Property SelectedObject As DBObject
    Public Property Remove As Boolean

End Class
