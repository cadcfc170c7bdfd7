' Registers the AutoCAD command CreateFile. With the Session flag it runs in the application
' context, and it opens MainWindow modally, waiting until the window closes. Initialize and
' Terminate do nothing when the extension loads and unloads.
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.Civil.ApplicationServices
Imports Autodesk.Civil.DatabaseServices
Imports Autodesk.AutoCAD.ApplicationServices.Core.Application
Public Class CreateFileC3D
    Implements IExtensionApplication

    <CommandMethod("CreateFile", CommandFlags.Session)>
    Public Sub CreateC3DFile()
        Dim activeWindow As MainWindow
        activeWindow = New MainWindow(True)
        activeWindow.ShowDialog()
    End Sub

    Public Sub Initialize() Implements IExtensionApplication.Initialize
    End Sub

    Public Sub Terminate() Implements IExtensionApplication.Terminate
    End Sub
End Class
