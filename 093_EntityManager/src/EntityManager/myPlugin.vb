' Maps the SHOWBLOCKS and SHOWCOLOR commands onto one shared MyDrawOverrule instance, so search
' text and highlight color persist between commands.
Imports Autodesk.AutoCAD.Runtime

Namespace EntityManager
Public Class myPlugin

    ' These commands operate on the singleton object.
    <CommandMethod("SHOWBLOCKS")> _
    Public Shared Sub FindText()
        MyDrawOverrule.GetInstance.FindText()
    End Sub
    <CommandMethod("SHOWCOLOR")> _
    Public Shared Sub SetColor()
        MyDrawOverrule.GetInstance.SetColor()
    End Sub


End Class
End Namespace
