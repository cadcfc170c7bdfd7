' Bundles a picked object with a message and the flag that SelectEntity reads.
Imports Autodesk.AutoCAD.DatabaseServices

Public Class classSelectedEntity
    Property Message As String
    Property SelectedObject As DBObject
    Property Remove As Boolean
End Class
