Imports Autodesk.AutoCAD.Runtime

''' <summary>Opens the block-library checker.</summary>
Public Class Commands
    <CommandMethod("CheckBlocks")>
    Public Sub CheckBlocks()
        ' Modeless, so the drawing stays usable while it is open; each run opens a new form.
        Autodesk.AutoCAD.ApplicationServices.Application.ShowModelessDialog(New formMain)
    End Sub
End Class
