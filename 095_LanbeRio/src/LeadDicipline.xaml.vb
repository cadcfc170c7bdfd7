' Builds a MicroStation key sheet for the current project from this window. On the first button,
' each checked discipline picks a design file inside the project folder, which is named by the
' FPID with its dashes removed. CreateNewDesignfile (or the Struct variant) is called when that
' file is missing. MicroStation is then launched on the file using a path found in the registry,
' and after a fixed wait COM commands are sent to the running instance. A tag Sub then pushes the
' main window's shared values into named tags through an EditTag VBA macro, attaching through a
' new Application object, so it depends on the launch having finished first.
Imports System.Windows
Imports System.Threading
Imports Microsoft.Win32
' The main window's shared values and Subs, read unqualified below (a project-wide import would hide Strings.Left
' from ProcessProjectID behind the window's Left).
Imports LanbeRio.LanbeRio

Public Class KeySheetWindow

    ''' <summary>
    ''' Each radio button is tested in its own If, so every checked one runs its branch in order
    ''' from 1 to 8. Each branch sets the label passed along, builds the path, makes sure the file
    ''' exists, launches MicroStation according to process bitness and then fills tags.
    ''' </summary>
    Private Sub Button1_Click(sender As Object, e As RoutedEventArgs) Handles Button1.Click

        ' No separator is inserted between this value and the project number, so it must end in a
        ' backslash for the path to land inside the projects folder. If the variable is unset, the
        ' path begins directly at the project number.
        Dim Seedfile As String = System.Environment.GetEnvironmentVariable("FDOTSS3_Projects")

        Dim pathName As String
        Dim Prj As String
        Dim LSheetCell As String

        Dim strFPID As String = LanbeRio.oFPIDtxt
        ' Example: an FPID of 123456-1-52-01 becomes 12345615201, the folder name used in every
        ' path below.
        Prj = Replace(strFPID, "-", "")

        ProjNo.Text = strFPID

        If RadioButton1.IsChecked = True Then
            LSheetCell = "KSRoadwayFF"
            ' The launch Subs append this string straight after the USTN_USER workspace path in
            ' the argument line, where the leading space separates the design file from that
            ' value.
            pathName = " " & Seedfile & Prj & "\Roadway\keysrd01.dgn"

            '----Check Design File exist---
            If My.Computer.FileSystem.FileExists(pathName) = False Then
                CreateNewDesignfile(pathName)
            End If

            ' IntPtr.Size is 4 in a 32-bit process and 8 in a 64-bit one. The two launch Subs
            ' differ only in which registry branch they search, and any other size calls neither
            ' of them.
            If IntPtr.Size = 4 Then
                MSKeyThirtyTwo(pathName, LSheetCell)
            ElseIf IntPtr.Size = 8 Then
                MSKeySixtyFour(pathName, LSheetCell)
            End If
        End If

        ' Unlike the roadway branch above, this branch and the later discipline branches call
        ' ProcessTags once the launch Sub has returned.
        If RadioButton2.IsChecked = True Then
            LSheetCell = "KSSigningFF"
            pathName = " " & Seedfile & Prj & "\signing\keyssp01.dgn"

            '----Check Design File exist---
            If My.Computer.FileSystem.FileExists(pathName) = False Then
                CreateNewDesignfile(pathName)
            End If
            If IntPtr.Size = 4 Then
                MSKeyThirtyTwo(pathName, LSheetCell)
            ElseIf IntPtr.Size = 8 Then
                MSKeySixtyFour(pathName, LSheetCell)
            End If
            ProcessTags()
        End If

        If RadioButton3.IsChecked = True Then
            LSheetCell = "KSSignalsFF"
            pathName = " " & Seedfile & Prj & "\signals\keyssg01.dgn"

            '----Check Design File exist---
            If My.Computer.FileSystem.FileExists(pathName) = False Then
                CreateNewDesignfile(pathName)
            End If
            If IntPtr.Size = 4 Then
                MSKeyThirtyTwo(pathName, LSheetCell)
            ElseIf IntPtr.Size = 8 Then
                MSKeySixtyFour(pathName, LSheetCell)
            End If
            ProcessTags()
        End If

        If RadioButton4.IsChecked = True Then
            LSheetCell = "KSITSFF"
            pathName = " " & Seedfile & Prj & "\ITS\keysITS01.dgn"


            '----Check Design File exist---
            If My.Computer.FileSystem.FileExists(pathName) = False Then
                CreateNewDesignfile(pathName)
            End If

            If IntPtr.Size = 4 Then
                MSKeyThirtyTwo(pathName, LSheetCell)
            ElseIf IntPtr.Size = 8 Then
                MSKeySixtyFour(pathName, LSheetCell)
            End If
            ProcessTags()
        End If

        If RadioButton5.IsChecked = True Then
            LSheetCell = "KSLightingFF"
            pathName = " " & Seedfile & Prj & "\Lighting\keysLt01.dgn"

            '----Check Design File exist---
            If My.Computer.FileSystem.FileExists(pathName) = False Then
                CreateNewDesignfile(pathName)
            End If

            If IntPtr.Size = 4 Then
                MSKeyThirtyTwo(pathName, LSheetCell)
            ElseIf IntPtr.Size = 8 Then
                MSKeySixtyFour(pathName, LSheetCell)
            End If
            ProcessTags()
        End If

        If RadioButton6.IsChecked = True Then
            LSheetCell = "KSLandScapeFF"
            pathName = " " & Seedfile & Prj & "\Landscp\keysLd01.dgn"

            '----Check Design File exist---
            If My.Computer.FileSystem.FileExists(pathName) = False Then
                CreateNewDesignfile(pathName)
            End If

            If IntPtr.Size = 4 Then
                MSKeyThirtyTwo(pathName, LSheetCell)
            ElseIf IntPtr.Size = 8 Then
                MSKeySixtyFour(pathName, LSheetCell)
            End If
            ProcessTags()
        End If

        If RadioButton7.IsChecked = True Then
            LSheetCell = "KSBuildingFF"
            pathName = " " & Seedfile & Prj & "\Arch\keysAc01.dgn"

            '----Check Design File exist---
            If My.Computer.FileSystem.FileExists(pathName) = False Then
                CreateNewDesignfile(pathName)
            End If

            If IntPtr.Size = 4 Then
                MSKeyThirtyTwo(pathName, LSheetCell)
            ElseIf IntPtr.Size = 8 Then
                MSKeySixtyFour(pathName, LSheetCell)
            End If
            ProcessTags()
        End If

        ' Structures use a different file creator and their own tag list, with the label Sheet-Key
        ' instead of a KS...FF name.
        If RadioButton8.IsChecked = True Then
            LSheetCell = "Sheet-Key"
            pathName = " " & Seedfile & Prj & "\Struct\B1KeySheet01.dgn"

            '----Check Design File exist---
            If My.Computer.FileSystem.FileExists(pathName) = False Then
                CreateNewStructDesignfile(pathName)
            End If

            If IntPtr.Size = 4 Then
                MSKeyThirtyTwo(pathName, LSheetCell)
            ElseIf IntPtr.Size = 8 Then
                MSKeySixtyFour(pathName, LSheetCell)
            End If
            ProcessStructuresTags()
        End If

    End Sub

    ''' <summary>
    ''' Opens the design file in MicroStation from a 32-bit process, then loads two MDL applications
    ''' into it over COM.
    ''' </summary>
    Private Sub MSKeyThirtyTwo(ByVal MSDesignFileName As String, ByVal ActiveCell As String)
        Dim Aplcnpath As String = GetHKEY_HARDWARESoftwareSetting("\Bentley\MicroStation\08.11.07\", "PathName")
        ' An empty result falls back to the PowerGeopak key. If both are empty, Start throws, the
        ' Catch shows it, and MicroStation is never opened.
        If Aplcnpath = "" Then
            Aplcnpath = GetHKEY_HARDWARESoftwareSetting("\Bentley\PowerGeopak\08.11.07\", "PathName")
        End If
        ' If FDOTSS3_Local is unset, this reduces to WorkSpace\Users\ alone. Otherwise its value
        ' must end in a backslash, because nothing is inserted before WorkSpace.
        Dim MstationWorkspacePath As String = System.Environment.GetEnvironmentVariable("FDOTSS3_Local") & "WorkSpace\Users\"
        Try
            ' The Using releases only the Process object when it ends. The started MicroStation
            ' keeps running and is reached afterwards through COM.
            Using MstnProcess As New Process
            With MstnProcess
                .StartInfo.FileName = Aplcnpath
                ' The argument line ends with the workspace path followed directly by the
                ' space-led design path. A design path without that leading space would be glued
                ' onto the workspace path.
                .StartInfo.Arguments = " -wuFDOTSS3 " & " -ws_USTN_USER=" & MstationWorkspacePath & MSDesignFileName
                .StartInfo.UseShellExecute = False
                .Start()
            End With
            End Using
            Dim J As Integer
            For J = 1 To 10
                ' Ten 1000 ms sleeps give a fixed 10 s wait before COM commands are sent. If
                ' MicroStation is not ready by then, the failure is shown below.
                Thread.Sleep(1000)
            Next 'Opening MicroStation is Not Synchronous
            ' A new Application object attaches to the MicroStation started above, and the
            ' commands load setcwd and then KeyMap in that order.
            Dim MstnApp = New MicroStationDGN.Application
            With MstnApp.CadInputQueue
                .SendCommand("mdl l setcwd")
                .SendCommand("mdl l KeyMap")
            End With
            ' This extra second delays the return to the click handler, which sends the tag
            ' commands next.
            Thread.Sleep(1000)

        Catch ex As Exception
            ' Any failure from the launch through the COM commands lands here. After the message,
            ' the Sub returns normally and the click handler still goes on to fill tags.
            MsgBox("The key sheet could not be built." & vbCrLf & ex.Message, MsgBoxStyle.OkOnly, Nothing)
        End Try

    End Sub

    ''' <summary>
    ''' Same launch as MSKeyThirtyTwo, but for a 64-bit process. Both registry lookups go under
    ''' Wow6432Node, where 32-bit installs are registered in the 64-bit view of the machine hive.
    ''' </summary>
    Private Sub MSKeySixtyFour(ByVal MSDesignFileName As String, ByVal ActiveCell As String)
        Dim Aplcnpath As String = GetHKEY_HARDWARESoftwareSetting("\Wow6432Node\Bentley\MicroStation\08.11.07\", "PathName")
        If Aplcnpath = "" Then
            Aplcnpath = GetHKEY_HARDWARESoftwareSetting("\Wow6432Node\Bentley\PowerGeopak\08.11.07\", "PathName")
        End If

        Dim MstationWorkspacePath As String = System.Environment.GetEnvironmentVariable("FDOTSS3_Local") & "WorkSpace\Users\"
        Try
            Using MstnProcess As New Process
            With MstnProcess
                .StartInfo.FileName = Aplcnpath
                .StartInfo.Arguments = " -wuFDOTSS3 " & " -ws_USTN_USER=" & MstationWorkspacePath & MSDesignFileName
                .StartInfo.UseShellExecute = False
                .Start()
            End With
            End Using
            Dim J As Integer
            For J = 1 To 10
                Thread.Sleep(1000)
            Next 'Opening MicroStation is Not Synchronous
            Dim MstnApp = New MicroStationDGN.Application
            ' IsNormalized checks for Unicode normalization form C. Ordinary path text passes and
            ' the commands are sent, while a path not in that form skips them and leaves
            ' MicroStation open without them.
            If MSDesignFileName.IsNormalized() Then
                With MstnApp.CadInputQueue
                    .SendCommand("mdl l setcwd")
                    .SendCommand("mdl l KeyMap")
                End With
            End If
            Thread.Sleep(1000)

        Catch ex As Exception
            MsgBox("The key sheet could not be built." & vbCrLf & ex.Message, MsgBoxStyle.OkOnly, Nothing)
        End Try

    End Sub

    ''' <summary>
    ''' DragMove lets the user drag the window by this text block. It throws if the left button is
    ''' no longer pressed, and the empty Catch drops that exception.
    ''' </summary>
    Private Sub TextBlock1_MouseLeftButtonDown(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles TextBlock1.MouseLeftButtonDown
        Try
            DragMove()
        Catch

        End Try
    End Sub

    ''' <summary>
    ''' Walks down HKLM\SOFTWARE one level at a time along vPath. It returns the first value whose
    ''' name matches vName ignoring case, trimmed.
    ''' </summary>
    Friend Function GetHKEY_HARDWARESoftwareSetting(ByVal vPath As String, ByVal vName As String) As String
        Dim shellValue As String = ""
        Dim firstKey As String = "SOFTWARE"
        Try
            ' Example: "\Bentley\MicroStation\08.11.07\" splits into "", Bentley, MicroStation,
            ' 08.11.07 and "". SOFTWARE itself is therefore checked first, then each deeper key,
            ' so a matching name at a shallower level wins over the one at the version key.
            Dim strParts As String() = Split(vPath, "\")
            Dim strPart As String
            For Each strPart In strParts
                firstKey = firstKey & "\" & strPart
                ' OpenSubKey returns Nothing for a missing key, and GetValueNames on Nothing
                ' throws. The Catch then ends the walk and the empty string is returned.
                Using key As RegistryKey = Registry.LocalMachine.OpenSubKey(firstKey)
                Dim names() As String = key.GetValueNames()
                Dim name As String
                For Each name In names
                    If name.ToLower = vName.ToLower Then
                        shellValue = key.GetValue(name).ToString.Trim
                        Return shellValue
                    End If
                Next
                End Using
            Next
        Catch
        End Try
        ' Empty when no level holds the name or any step failed. The launch Subs take an empty
        ' result as the cue to try the PowerGeopak key.
        Return shellValue
    End Function

    ''' <summary>
    ''' Hide keeps the window instance and its selections, so it can be shown again without being
    ''' rebuilt.
    ''' </summary>
    Private Sub Button2_Click(sender As Object, e As RoutedEventArgs) Handles Button2.Click
        Hide()
    End Sub

    ''' <summary>
    ''' Fills the discipline sheet's tags by sending one EditTag macro run per tag. Each command
    ''' carries a value from the main window's shared fields, then a comma and the tag label.
    ''' </summary>
    Sub ProcessTags()
        Dim MstnApp = New MicroStationDGN.Application
        Dim inpu As MicroStationDGN.CadInputMessage
        With MstnApp.CadInputQueue

            .SendCommand("vba run [EditTag]Module1.Main PELTELIN bold," + oDsgnStd1 + ",Standards Dated")
            .SendCommand("vba run [EditTag]Module1.Main PELTELIN bold," + oBridgeDate + ",Const. Dated")
            .SendCommand("vba run [EditTag]Module1.Main PELTELIN Bold," + oDsgnStdMod + ",Modifications")

            .SendCommand("vba run [EditTag]Module1.Main PELTELIN bold," + oTextBoxCountyName + ",County Name")
            .SendCommand("vba run [EditTag]Module1.Main PELTELIN bold," + oTextBoxCountyNumber + ",Number")
            .SendCommand("vba run [EditTag]Module1.Main PELTELIN bold," + oTextBoxStateRoadNumber + ",State Road No")
            .SendCommand("vba run [EditTag]Module1.Main PELTELIN bold," + oContractNo + ",Contract No.")


            .SendCommand("vba run [EditTag]Module1.Main PELTELIN bold," + oPeltelinPM + ",PELTELIN PM")
            .SendCommand("vba run [EditTag]Module1.Main PELTELIN bold," + oTextBoxEOR + ",Eng of Record")


            ' The six discipline engineer-of-record values come from oTextBox3 to oTextBox8, one
            ' per tag, and all six are sent whichever discipline was chosen.
            .SendCommand("vba run [EditTag]Module1.Main PELTELIN bold," + oTextBox3 + ",Signing Eng of Record")
            .SendCommand("vba run [EditTag]Module1.Main PELTELIN bold," + oTextBox4 + ",Signals Eng of Record")
            .SendCommand("vba run [EditTag]Module1.Main PELTELIN bold," + oTextBox5 + ",ITS Eng of Record")
            .SendCommand("vba run [EditTag]Module1.Main PELTELIN bold," + oTextBox6 + ",Lighting Eng of Record")
            .SendCommand("vba run [EditTag]Module1.Main PELTELIN bold," + oTextBox7 + ",Landscape Eng of Record")
            .SendCommand("vba run [EditTag]Module1.Main PELTELIN bold," + oTextBox8 + ",Architectural Eng of Record")

            .SendCommand("vba run [EditTag]Module1.Main PELTELIN bold," + oFiscalYear + ",YEAR")
            .SendCommand("vba run [EditTag]Module1.Main PELTELIN bold," + oRdwyFeet + ",Roadway Feet")
            .SendCommand("vba run [EditTag]Module1.Main PELTELIN bold," + oRdwyMiles + ",Roadway Miles")

            .SendCommand("vba run [EditTag]Module1.Main PELTELIN bold," + oBridgeFeet + ",Bridge Feet")
            .SendCommand("vba run [EditTag]Module1.Main PELTELIN bold," + oBridgeMiles + ",Bridge Miles")
            .SendCommand("vba run [EditTag]Module1.Main PELTELIN bold, " + oExceptionFeet + ",Exception Feet")
            .SendCommand("vba run [EditTag]Module1.Main PELTELIN bold," + oExceptionMiles + ",Exception Miles")

            .SendCommand("vba run [EditTag]Module1.Main PELTELIN bold," + oGrossLengthFeet + ",Gross Feet")
            .SendCommand("vba run [EditTag]Module1.Main PELTELIN bold," + oGrossLenthMiles + ",Gross Miles")
            .SendCommand("vba run [EditTag]Module1.Main PELTELIN bold," + oNetLengthFeet + ",Net Feet")
            .SendCommand("vba run [EditTag]Module1.Main PELTELIN bold, " + oNetLengthMiles + ",Net Miles")

            ' The sheetinfo dialog is loaded last, after every tag command is queued.
            .SendCommand("mdl load sheetinfo dialog")
            ' GetInput with msdCadInputTypeAny waits for the next input of any kind from
            ' MicroStation. Until the user acts there, this Sub, and the click handler with it,
            ' does not return.
            inpu = .GetInput(MicroStationDGN.MsdCadInputType.msdCadInputTypeAny, _
            0, _
            0, _
            0)
        End With 'Begin Trapping MicroStation Commands
    End Sub

    ''' <summary>
    ''' Structures counterpart of ProcessTags. It adds FPID, Structures Eng of Record from
    ''' oTextBox9, Sheet Number and a fixed Federal Funds value. It uses the labels County and State
    ''' Road No. where ProcessTags uses County Name and State Road No. It sends none of the six
    ''' discipline engineers and loads no sheetinfo dialog.
    ''' </summary>
    Sub ProcessStructuresTags()
        Dim MstnApp = New MicroStationDGN.Application
        Dim inpu As MicroStationDGN.CadInputMessage
        With MstnApp.CadInputQueue

            .SendCommand("vba run [EditTag]Module1.Main PELTELIN bold," + oDsgnStd1 + ",Standards Dated")
            .SendCommand("vba run [EditTag]Module1.Main PELTELIN bold," + oBridgeDate + ",Const. Dated")
            .SendCommand("vba run [EditTag]Module1.Main PELTELIN bold," + oDsgnStdMod + ",Modifications")
            .SendCommand("vba run [EditTag]Module1.Main PELTELIN bold," + oFPIDtxt + ",FPID")
            .SendCommand("vba run [EditTag]Module1.Main PELTELIN bold," + oTextBoxCountyNumber + ",Number")
            .SendCommand("vba run [EditTag]Module1.Main PELTELIN bold," + oTextBoxStateRoadNumber + ",State Road No.")
            .SendCommand("vba run [EditTag]Module1.Main PELTELIN bold," + oTextBoxCountyName + ",County")
            .SendCommand("vba run [EditTag]Module1.Main PELTELIN bold," + oContractNo + ",Contract No.")
            .SendCommand("vba run [EditTag]Module1.Main PELTELIN bold," + oPeltelinPM + ",PELTELIN PM")

            .SendCommand("vba run [EditTag]Module1.Main PELTELIN bold," + oTextBox9 + ",Structures Eng of Record")
            .SendCommand("vba run [EditTag]Module1.Main PELTELIN bold," + oFiscalYear + ",YEAR")
            .SendCommand("vba run [EditTag]Module1.Main PELTELIN bold," + oSheetNumber + ",Sheet Number")

            .SendCommand("vba run [EditTag]Module1.Main PELTELIN bold," + oRdwyFeet + ",Roadway Feet")
            .SendCommand("vba run [EditTag]Module1.Main PELTELIN bold," + oRdwyMiles + ",Roadway Miles")
            .SendCommand("vba run [EditTag]Module1.Main PELTELIN bold," + oBridgeFeet + ",Bridge Feet")
            .SendCommand("vba run [EditTag]Module1.Main PELTELIN bold," + oBridgeMiles + ",Bridge Miles")
            .SendCommand("vba run [EditTag]Module1.Main PELTELIN bold, " + oExceptionFeet + ",Exception Feet")
            .SendCommand("vba run [EditTag]Module1.Main PELTELIN bold," + oExceptionMiles + ",Exception Miles")
            .SendCommand("vba run [EditTag]Module1.Main PELTELIN bold," + oGrossLengthFeet + ",Gross Feet")
            .SendCommand("vba run [EditTag]Module1.Main PELTELIN bold," + oGrossLenthMiles + ",Gross Miles")
            .SendCommand("vba run [EditTag]Module1.Main PELTELIN bold," + oNetLengthFeet + ",Net Feet")
            .SendCommand("vba run [EditTag]Module1.Main PELTELIN bold, " + oNetLengthMiles + ",Net Miles")
            ' The only tag in either list given fixed text rather than a shared field.
            .SendCommand("vba run [EditTag]Module1.Main PELTELIN bold, (FEDERAL FUNDS),Federal Funds")

            ' As in ProcessTags, this waits for the next MicroStation input before returning, but
            ' no dialog has been loaded first.
            inpu = .GetInput(MicroStationDGN.MsdCadInputType.msdCadInputTypeAny, _
            0, _
            0, _
            0)
        End With 'Begin Trapping MicroStation Commands
    End Sub

End Class
