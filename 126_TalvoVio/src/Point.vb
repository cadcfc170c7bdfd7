' Prompts for a point, putting a line break before the given message, and returns the picked
' point's value directly from the prompt result.
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry

Public Class Point
#Region "Select points"
    Public Function GetPoint(ByVal civilTran As Transaction, ByVal civilEd As Editor, ByVal message As String) As Point3d
        Dim pointOptions As New PromptPointOptions(vbCrLf & message)
        'return the value of the point picked
        Return civilEd.GetPoint(pointOptions).Value
    End Function
#End Region
End Class
