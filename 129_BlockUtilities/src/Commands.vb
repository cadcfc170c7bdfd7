Imports Autodesk.AutoCAD.Runtime

''' <summary>Opens the block browser (modMain.frmMain is the form the module's routines use).</summary>
Public Class Commands
    <CommandMethod("BlockUtilities")>
    Public Sub ShowBlocks()
        frmMain = New frmShowBlocks
        Autodesk.AutoCAD.ApplicationServices.Application.ShowModelessDialog(frmMain)
    End Sub
End Class
