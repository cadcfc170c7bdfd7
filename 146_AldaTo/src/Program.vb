' Registers a Bentley platform add-in under task ID AldaTo. When the add-in is run or reloaded, it
' sends key-ins through the COM application's input queue and then opens a new FrmReplaceCells
' window. The constructor publishes the instance in a shared field.
Imports Bentley.MstnPlatformNET
Imports Bentley.MstnPlatformNET.InteropServices
Imports System

<AddIn(MdlTaskID:="AldaTo")> _
Friend NotInheritable Class Program
    Inherits AddIn

    ''' <summary>
    ''' Holds Nothing until the host constructs the add-in.
    ''' </summary>
    Public Shared Addin As Program = Nothing
    Private Sub New(ByVal mdlDesc As System.IntPtr)
        MyBase.New(mdlDesc)
        Addin = Me

    End Sub
    Protected Overrides Function Run(ByVal commandLine() As String) As Integer
        ' Run clears the active cell and resets the active scale to 1 before the form is shown.
        Utilities.ComApp.CadInputQueue.SendKeyin("active cell clear")
        Utilities.ComApp.CadInputQueue.SendKeyin("active scale = 1")
        Dim form As New FrmReplaceCells
        form.Show()

        Return 0
    End Function

    ''' <summary>
    ''' A reload clears the active cell but leaves the active scale as it is.
    ''' </summary>
    Private Sub AldaTo_ReloadEvent(ByVal sender As AddIn, ByVal eventArgs As AddIn.ReloadEventArgs) Handles MyBase.ReloadEvent
        Utilities.ComApp.CadInputQueue.SendKeyin("active cell clear")
        Dim form As New FrmReplaceCells
        form.Show()
    End Sub

    Protected Sub AldaTo_UnloadedEvent(ByVal sender As AddIn, ByVal eventArgs As AddIn.UnloadedEventArgs) Handles MyBase.UnloadedEvent

    End Sub
    Protected Overrides Sub OnUnloading(ByVal eventArgs As AddIn.UnloadingEventArgs)
        MyBase.OnUnloading(eventArgs)
    End Sub
End Class
