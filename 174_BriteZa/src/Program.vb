' Registers a MicroStation add-in with the task ID BriteZa and opens a form each time it runs. Run
' and the reload event follow the same steps: they send a key-in that clears the active cell, then
' read the workspace's _ENGINENAME configuration variable. If the value is OpenBridgeModeler, the
' structures form opens; any other value opens the notes form. The constructor stores the instance
' in a shared field so other code can reach it.
Imports Bentley.Interop.MicroStationDGN
Imports Bentley.MstnPlatformNET
Imports Bentley.MstnPlatformNET.InteropServices


''' <summary>Addin entry point</summary>
<Bentley.MstnPlatformNET.AddInAttribute(MdlTaskID:="BriteZa")>
Friend NotInheritable Class Program
    Inherits Bentley.MstnPlatformNET.AddIn

    ''' <summary>
    ''' The constructor sets this field, so it stays Nothing until the host creates the add-in.
    ''' </summary>
    Public Shared Addin As Program = Nothing

    Private Sub New(ByVal mdlDesc As IntPtr)
        MyBase.New(mdlDesc)
        Addin = Me
    End Sub

    Protected Overrides Function Run(ByVal commandLine() As String) As Integer

        Utilities.ComApp.CadInputQueue.SendKeyin("active cell clear")

        If (Utilities.ComApp.ActiveWorkspace.ConfigurationVariableValue("_ENGINENAME") = "OpenBridgeModeler") Then
            Dim structuresForm As New FrmMELTARAStructures
            structuresForm.Show()
            ' Returning early here means only one form opens, with the notes form as the fallback.
            Return 0
        End If

        Dim notesForm As New FrmPlaceNotes
        notesForm.Show()

        Return 0
    End Function

    Private Sub BriteZa_ReloadEvent(sender As Bentley.MstnPlatformNET.AddIn, eventArgs As Bentley.MstnPlatformNET.AddIn.ReloadEventArgs) Handles MyBase.ReloadEvent

        Utilities.ComApp.CadInputQueue.SendKeyin("active cell clear")
        ' Repeats the choice made in Run so that a reload reopens the matching form.
        If (Utilities.ComApp.ActiveWorkspace.ConfigurationVariableValue("_ENGINENAME") = "OpenBridgeModeler") Then
            Dim structuresForm As New FrmMELTARAStructures
            structuresForm.Show()
        Else
            Dim notesForm As New FrmPlaceNotes
            notesForm.Show()
        End If

    End Sub

    Protected Sub BriteZa_UnloadedEvent(sender As Bentley.MstnPlatformNET.AddIn, eventArgs As Bentley.MstnPlatformNET.AddIn.UnloadedEventArgs) Handles MyBase.UnloadedEvent

    End Sub

    Protected Overrides Sub OnUnloading(eventArgs As Bentley.MstnPlatformNET.AddIn.UnloadingEventArgs)
        MyBase.OnUnloading(eventArgs)
    End Sub

End Class
