' Registers the plug-in's commands and its load and unload hooks. One command prints the assembly
' version to the command line. Six others write a fixed coordinate system code into the active
' Civil document's unit and zone settings. The East, West and North commands first ask for Yes/No
' confirmation and change nothing unless Yes is chosen, while the NP variants set the code at
' once. Initialize and Terminate, which AutoCAD calls when the assembly loads and unloads, attach
' and detach the corridor context menu.
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.Civil.ApplicationServices
Imports Acap = Autodesk.AutoCAD

Namespace SylaNex
Public Class SylaNex
    Implements IExtensionApplication

''' <summary>
''' The version comes from the project's assembly information, not from anything stored in the
''' drawing, and no newline is written after it.
''' </summary>
<CommandMethod("SylaNexVersion")> _
Public Sub SylaNexVersion()
        Dim aDoc As Acap.ApplicationServices.Document = Acap.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        Dim aEd As Acap.EditorInput.Editor = aDoc.Editor
        aEd.WriteMessage("SylaNex Version: " & My.Application.Info.Version.ToString)
End Sub

    <CommandMethod("SetFL-2011-East")> _
    Public Sub SetEastCoordinateSystem()
        ' Any answer other than Yes falls through to the empty Case Else and leaves the settings
        ' untouched.
        Dim msgb As MsgBoxResult = MsgBox("Changing the coordinate system on a file that has existing data is not recommended" & vbCrLf & _
            "Do you want to continue?", MsgBoxStyle.YesNo, "Change Coordinate System")
        Select Case msgb
            Case MsgBoxResult.Yes
                Try
                    ' A failed assignment, for example one with no active Civil document, is
                    ' caught and shown to the user instead of propagating to AutoCAD.
                    CivilApplication.ActiveDocument.Settings. _
                    DrawingSettings.UnitZoneSettings.CoordinateSystemCode = "NSRS11.FL-EF"
                Catch ex As System.Exception
                    MsgBox("Unable to set coordinate system" & vbCrLf & ex.Message, MsgBoxStyle.Exclamation)
                End Try
            Case Else
        End Select

    End Sub

    <CommandMethod("SetFL-2011-West")> _
    Public Sub SetWestCoordinateSystem()
        ' Same flow as the East command; only the code string differs.
        Dim msgb As MsgBoxResult = MsgBox("Changing the coordinate system on a file that has existing data is not recommended" & vbCrLf & _
            "Do you want to continue?", MsgBoxStyle.YesNo, "Change Coordinate System")
        Select Case msgb
            Case MsgBoxResult.Yes
                Try
                    CivilApplication.ActiveDocument.Settings. _
                    DrawingSettings.UnitZoneSettings.CoordinateSystemCode = "NSRS11.FL-WF"
                Catch ex As System.Exception
                    MsgBox("Unable to set coordinate system" & vbCrLf & ex.Message, MsgBoxStyle.Exclamation)
                End Try
            Case Else
        End Select

    End Sub

    <CommandMethod("SetFL-2011-North")> _
    Public Sub SetNorthCoordinateSystem()

        Dim msgb As MsgBoxResult = MsgBox("Changing the coordinate system on a file that has existing data is not recommended" & vbCrLf & _
            "Do you want to continue?", MsgBoxStyle.YesNo, "Change Coordinate System")
        Select Case msgb
            Case MsgBoxResult.Yes
                Try
                    CivilApplication.ActiveDocument.Settings. _
                    DrawingSettings.UnitZoneSettings.CoordinateSystemCode = "NSRS11.FL-NF"
                Catch ex As System.Exception
                    MsgBox("Unable to set coordinate system" & vbCrLf & ex.Message, MsgBoxStyle.Exclamation)
                End Try
            Case Else
        End Select

    End Sub

    ''' <summary>
    ''' Makes the same assignment as SetEastCoordinateSystem but without the confirmation prompt, so
    ''' it runs without any user interaction.
    ''' </summary>
    <CommandMethod("SetFL-2011-EastNP")> _
    Public Sub SetEastCoordinateSystemNP()

        Try
            CivilApplication.ActiveDocument.Settings. _
            DrawingSettings.UnitZoneSettings.CoordinateSystemCode = "NSRS11.FL-EF"
        Catch ex As System.Exception
            MsgBox("Unable to set coordinate system" & vbCrLf & ex.Message, MsgBoxStyle.Exclamation)
        End Try


    End Sub

    <CommandMethod("SetFL-2011-WestNP")> _
    Public Sub SetWestCoordinateSystemNP()

        Try
            CivilApplication.ActiveDocument.Settings. _
            DrawingSettings.UnitZoneSettings.CoordinateSystemCode = "NSRS11.FL-WF"
        Catch ex As System.Exception
            MsgBox("Unable to set coordinate system" & vbCrLf & ex.Message, MsgBoxStyle.Exclamation)
        End Try


    End Sub

    <CommandMethod("SetFL-2011-NorthNP")> _
    Public Sub SetNorthCoordinateSystemNP()

        Try
            CivilApplication.ActiveDocument.Settings. _
            DrawingSettings.UnitZoneSettings.CoordinateSystemCode = "NSRS11.FL-NF"
        Catch ex As System.Exception
            MsgBox("Unable to set coordinate system" & vbCrLf & ex.Message, MsgBoxStyle.Exclamation)
        End Try


    End Sub

    ''' <summary>
    ''' Attaching here keeps the corridor menu entry for the whole session, and Terminate removes it
    ''' through the extension that Attach stored.
    ''' </summary>
    Public Sub Initialize() Implements Autodesk.AutoCAD.Runtime.IExtensionApplication.Initialize
        ' for menu item
        ForceRebuildContextMenu.Attach()

    End Sub

    Public Sub Terminate() Implements Autodesk.AutoCAD.Runtime.IExtensionApplication.Terminate
        ForceRebuildContextMenu.Detach()

    End Sub

End Class
End Namespace
