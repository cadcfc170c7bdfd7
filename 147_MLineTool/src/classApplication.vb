' Carries one curve and a list of object ids as plain properties.
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Runtime
Public Class classApplication
    Public Property CurveEntity As Curve
    Public Property ExternalCollection As List(Of ObjectId)

End Class
