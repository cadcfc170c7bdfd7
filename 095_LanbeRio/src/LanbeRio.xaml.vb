' Drives the building of key sheets in MicroStation from a WPF window whose text boxes hold the
' project data. A build click walks through the checked disciplines in a fixed order. For each one
' it copies a seed file if needed, launches MicroStation on that file, places the discipline's
' cell and sets the plot scale, fills the cell's tags from the text boxes, places the sheet index
' text, and then quits. All MicroStation work is done by keyins sent through the CadInputQueue of
' newly created Application objects, so each step relies on the previous step leaving MicroStation
' in the expected state. The browse button loads project data into the boxes, and the key map
' button copies box values into shared fields before opening another window.
Imports System.Drawing
Imports System.Drawing.Printing
Imports System.IO
Imports System.ComponentModel
Imports System.Threading
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports MicroStationDGN
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Documents
Imports System.Windows.Input
Imports System.Windows.Shapes
Imports KeySheetIndexLib.KeySheet
Imports Microsoft.VisualBasic.ApplicationServices
''' <summary>
''' WPF window code-behind. The text boxes, check boxes and buttons used below are declared in the
''' markup and are reached here by name.
''' </summary>
Public Class LanbeRio

    ''' <summary>
    ''' Shared string copies of text box values. In this class, cmdKeyMapClip_Click assigns most of
    ''' them and ProjBrowse_Click assigns oTextBoxFpid3. Because they are shared rather than per
    ''' instance, they always hold the last values copied by any instance of this window.
    ''' </summary>
    Public Shared oTextBoxFpid3 As String
    Public Shared oDsgnStd1 As String
    Public Shared oDsgnStd2 As String
    Public Shared oBridgeDate As String
    Public Shared oDsgnStdMod As String
    Public Shared oFPIDtxt As String
    Public Shared oTextBoxCountyNumber As String
    Public Shared oTextBoxStateRoadNumber As String
    Public Shared oTextBoxCountyName As String
    Public Shared oContractNo As String
    Public Shared oPeltelinPM As String
    Public Shared oTextBox9 As String
    Public Shared oFiscalYear As String
    Public Shared oSheetNumber As String
    Public Shared otxtDescription As String
    Public Shared oRdwyFeet As String
    Public Shared oRdwyMiles As String
    Public Shared oBridgeFeet As String
    Public Shared oBridgeMiles As String
    Public Shared oExceptionFeet As String
    Public Shared oExceptionMiles As String
    Public Shared oGrossLengthFeet As String
    Public Shared oGrossLenthMiles As String
    Public Shared oNetLengthFeet As String
    Public Shared oNetLengthMiles As String
    Public Shared oTextBoxEOR As String
    Public Shared oTextBox3 As String
    Public Shared oTextBox4 As String
    Public Shared oTextBox5 As String
    Public Shared oTextBox6 As String
    Public Shared oTextBox7 As String
    Public Shared oTextBox8 As String
    Public oTagEl() As MicroStationDGN.TagElement
    Public count As Long
    Public KeyinArguments As String

    Public Delegate Sub asyncdelegate64(ByVal MicroStationProgram As String, ByRef applicationObject As MicroStationDGN.Application, ByRef ProcessID As Integer)

    ''' <summary>
    ''' Builds a sheet for each checked discipline, one after another, on the calling UI thread.
    ''' Each discipline blocks until its MicroStation run ends with a quit. A failure in one
    ''' discipline is reported inside MSThirtyTwo or MSSixtyFour, and the loop then moves on to the
    ''' next checked box.
    ''' </summary>
    Public Sub cmdBuildSheets_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles cmdBuildSheets.Click
        Dim MSDesignFileName As String
        Dim DirectoryForFPID As String
        ' An empty project number stops the build before any path is formed, because every file
        ' path and tag depends on it.
        If TextBoxFpid3.Text = "" Then
            MsgBox("You must first select a project.", MsgBoxStyle.OkOnly, Nothing)
        Else
            ' The variable is joined directly to the project folder name, so it must end with a
            ' backslash. For example, "P:\Projects\" plus FPID "123456-1-52-01" gives "
            ' P:\Projects\12345615201\Roadway\keysrd01.dgn".
            Dim FDOTSS3_Projects As String = System.Environment.GetEnvironmentVariable("FDOTSS3_Projects")
            Dim ProjectDirectory As String = TextBoxFpid3.Text
            ' Dashes are removed because project folders are named by the bare digits of the
            ' project number.
            DirectoryForFPID = Replace(ProjectDirectory, "-", "")
            Dim Roadway As String
            Dim Signing As String
            Dim Signalization As String
            Dim ITS As String
            Dim Lighting As String
            Dim Landscp As String
            Dim Arch As String
            Dim Structures As String
            ' Every discipline block follows the same pattern: choose the cell name, form the
            ' design file path, create the file from a seed if it is missing, then run
            ' MicroStation with the bitness that matches this process.
            If Me.Roadway.IsChecked = True Then
                Roadway = "KSRoadway"
                ' The leading space is part of the path on purpose. MSThirtyTwo appends this
                ' string directly after the user switch when it builds the command line, and
                ' MSCommandCenter compares against the same spaced form.
                MSDesignFileName = " " & FDOTSS3_Projects & DirectoryForFPID & "\Roadway\keysrd01.dgn"
                If My.Computer.FileSystem.FileExists(MSDesignFileName) Then
                Else
                    ' The roadway-type disciplines share one seed file. The structures discipline
                    ' uses a different seed, set further down.
                    CreateNewDesignfile(MSDesignFileName)
                End If
                ' IntPtr.Size is 4 in a 32-bit process and 8 in a 64-bit one. The 64-bit branch
                ' reads MicroStation's install path from the redirected registry view.
                If IntPtr.Size = 4 Then
                    ' You have a 32-bit process
                    MSThirtyTwo(MSDesignFileName, Roadway)
                ElseIf IntPtr.Size = 8 Then
                    ' You have a 64-bit process
                    MSSixtyFour(MSDesignFileName, Roadway)
                End If
            End If
            If Me.Signing.IsChecked = True Then
                Signing = "KSSigning"
                MSDesignFileName = " " & FDOTSS3_Projects & DirectoryForFPID & "\signing\keyssp01.dgn"
                If My.Computer.FileSystem.FileExists(MSDesignFileName) Then
                Else
                    CreateNewDesignfile(MSDesignFileName)
                End If
                If IntPtr.Size = 4 Then
                    ' You have a 32-bit process
                    MSThirtyTwo(MSDesignFileName, Signing)
                ElseIf IntPtr.Size = 8 Then
                    ' You have a 64-bit process
                    MSSixtyFour(MSDesignFileName, Signing)
                End If
            End If
            If Me.Signalization.IsChecked = True Then
                Signalization = "KSSignals"
                MSDesignFileName = " " & FDOTSS3_Projects & DirectoryForFPID & "\signals\keyssg01.dgn"
                If My.Computer.FileSystem.FileExists(MSDesignFileName) Then
                Else
                    CreateNewDesignfile(MSDesignFileName)
                End If
                If IntPtr.Size = 4 Then
                    ' You have a 32-bit process
                    MSThirtyTwo(MSDesignFileName, Signalization)
                ElseIf IntPtr.Size = 8 Then
                    ' You have a 64-bit process
                    MSSixtyFour(MSDesignFileName, Signalization)
                End If
            End If
            If Me.ITS.IsChecked = True Then
                ITS = "KSITS"
                MSDesignFileName = " " & FDOTSS3_Projects & DirectoryForFPID & "\ITS\keysITS01.dgn"
                If My.Computer.FileSystem.FileExists(MSDesignFileName) Then
                Else
                    CreateNewDesignfile(MSDesignFileName)
                End If
                If IntPtr.Size = 4 Then
                    ' You have a 32-bit process
                    MSThirtyTwo(MSDesignFileName, ITS)
                ElseIf IntPtr.Size = 8 Then
                    ' You have a 64-bit process
                    MSSixtyFour(MSDesignFileName, ITS)
                End If
            End If
            If Me.Lighting.IsChecked = True Then
                Lighting = "KSLighting"
                MSDesignFileName = " " & FDOTSS3_Projects & DirectoryForFPID & "\Lighting\keysLt01.dgn"
                If My.Computer.FileSystem.FileExists(MSDesignFileName) Then
                Else
                    CreateNewDesignfile(MSDesignFileName)
                End If
                If IntPtr.Size = 4 Then
                    ' You have a 32-bit process
                    MSThirtyTwo(MSDesignFileName, Lighting)
                ElseIf IntPtr.Size = 8 Then
                    ' You have a 64-bit process
                    MSSixtyFour(MSDesignFileName, Lighting)
                End If
            End If
            If Me.Landscape.IsChecked = True Then
                Landscp = "KSLandScape"
                MSDesignFileName = " " & FDOTSS3_Projects & DirectoryForFPID & "\Landscp\keysLd01.dgn"
                If My.Computer.FileSystem.FileExists(MSDesignFileName) Then
                Else
                    CreateNewDesignfile(MSDesignFileName)
                End If
                If IntPtr.Size = 4 Then
                    ' You have a 32-bit process
                    MSThirtyTwo(MSDesignFileName, Landscp)
                ElseIf IntPtr.Size = 8 Then
                    ' You have a 64-bit process
                    MSSixtyFour(MSDesignFileName, Landscp)
                End If
            End If
            If Me.Architectural.IsChecked = True Then
                Arch = "KSBuilding"
                MSDesignFileName = " " & FDOTSS3_Projects & DirectoryForFPID & "\Arch\keysAc01.dgn"
                If My.Computer.FileSystem.FileExists(MSDesignFileName) Then
                Else
                    CreateNewDesignfile(MSDesignFileName)
                End If
                If IntPtr.Size = 4 Then
                    ' You have a 32-bit process
                    MSThirtyTwo(MSDesignFileName, Arch)
                ElseIf IntPtr.Size = 8 Then
                    ' You have a 64-bit process
                    MSSixtyFour(MSDesignFileName, Arch)
                End If
            End If
            If Me.Structures.IsChecked = True Then
                ' "Sheet-Key" is the only cell name that PopulateDesignFile treats differently: it
                ' gets scale 1 and a different resource keyin. MSCommandCenter also sends the
                ' structures tag set for this path.
                Structures = "Sheet-Key"
                MSDesignFileName = " " & FDOTSS3_Projects & DirectoryForFPID & "\Struct\B1KeySheet01.dgn"
                If My.Computer.FileSystem.FileExists(MSDesignFileName) Then
                Else
                    ' Structures files start from their own seed rather than the shared key map
                    ' seed.
                    CreateNewStructDesignfile(MSDesignFileName)
                End If
                If IntPtr.Size = 4 Then
                    ' You have a 32-bit process
                    MSThirtyTwo(MSDesignFileName, Structures)
                ElseIf IntPtr.Size = 8 Then
                    ' You have a 64-bit process
                    MSSixtyFour(MSDesignFileName, Structures)
                End If
            End If
        End If
    End Sub

    ' Open MicroStation and define the enviroment for the new design file
    Private Sub MSThirtyTwo(ByVal MSDesignFileName As String, ByVal ActiveCell As String)

        ' Looks up the MicroStation executable path. If that key gives an empty result, the second
        ' product key is tried. If both are empty, Process.Start below fails and the catch block
        ' reports it.
        Dim MSPathName As String = GetHKEY_HARDWARESoftwareSetting("\Bentley\MicroStation\08.11.07\", "PathName")
        If MSPathName = "" Then
            MSPathName = GetHKEY_HARDWARESoftwareSetting("\Bentley\PowerGeopak\08.11.07\", "PathName")
        End If
        ' The local path is joined to the design file name with no separator. The file name's
        ' leading space is what separates the two on the command line.
        Dim FDOTSS3_LocalPath As String = System.Environment.GetEnvironmentVariable("FDOTSS3_Local") & "WorkSpace\Users\"
        Dim MSAppObj As MicroStationDGN.Application
        ' Any exception in this block ends the current discipline with a message. The click
        ' handler then goes on to the next checked one.
        Try
            ' Disposing the Process object at the end of this block only releases the handle. The
            ' launched program keeps running and is later closed by the "quit" keyin.
            Using MSDesignFile As System.Diagnostics.Process = New System.Diagnostics.Process
            With MSDesignFile
                .StartInfo.FileName = MSPathName
                ' The switches select the user configuration, followed by the user path and the
                ' design file to open.
                .StartInfo.Arguments = " -wuFDOTSS3  -ws_USTN_USER=" & FDOTSS3_LocalPath & MSDesignFileName
                .StartInfo.UseShellExecute = False
                .Start()
            End With
            End Using
            ' WaitCount starts at 1 and increases after each one-second sleep until it passes 12.
            ' That gives twelve sleeps, about 12 seconds for MicroStation to start before the COM
            ' calls.
            Dim WaitCount As Integer = 1
            Do
                Thread.Sleep(1000)
                WaitCount += 1
            Loop While WaitCount <= 12
            ' The steps must run in this order: place the cell, fill its tags, place the index
            ' text, then quit. Each later step works on the result the earlier one leaves in the
            ' open file.
            PopulateDesignFile(MSDesignFileName, ActiveCell)
            ' Same loop with a limit of 2, giving two sleeps (about 2 seconds) between placing the
            ' cell and filling its tags.
            WaitCount = 1
            Do
                Thread.Sleep(1000)
                WaitCount += 1
            Loop While WaitCount <= 2
            ' Chooses the tag set from the design file path, so the path passed in must match the
            ' form built in the click handlers exactly.
            MSCommandCenter(MSDesignFileName)
            MsPlaceIndex()
            ' A new Application object is used only to send "quit", which closes the instance so
            ' the next checked discipline starts fresh.
            MSAppObj = New MicroStationDGN.Application()
            MSAppObj.CadInputQueue.SendCommand("quit")
        Catch ex As Exception
            MsgBox("The key sheet could not be built." & vbCrLf & ex.Message, MsgBoxStyle.OkOnly, Nothing)
        End Try
    End Sub
    ''' <summary>
    ''' Works the same way as MSThirtyTwo, except that the install path is read under Wow6432Node,
    ''' where a 64-bit process finds registrations made by 32-bit programs.
    ''' </summary>
    Private Sub MSSixtyFour(ByVal MSDesignFileName As String, ByVal ActiveCell As String)

        Dim MSPathName As String = GetHKEY_HARDWARESoftwareSetting("\Wow6432Node\Bentley\MicroStation\08.11.07\", "PathName")
        If MSPathName = "" Then
            MSPathName = GetHKEY_HARDWARESoftwareSetting("\Wow6432Node\Bentley\PowerGeopak\08.11.07\", "PathName")
        End If
        Dim FDOTSS3_LocalPath As String = System.Environment.GetEnvironmentVariable("FDOTSS3_Local") & "WorkSpace\Users\"
        Dim MSAppObj As MicroStationDGN.Application
        Try
            Using MSDesignFile As System.Diagnostics.Process = New System.Diagnostics.Process
            With MSDesignFile
                .StartInfo.FileName = MSPathName
                .StartInfo.Arguments = " -wuFDOTSS3  -ws_USTN_USER=" & FDOTSS3_LocalPath & MSDesignFileName
                .StartInfo.UseShellExecute = False
                .Start()
            End With
            End Using
            Dim WaitCount As Integer = 1
            Do
                Thread.Sleep(1000)
                WaitCount += 1
            Loop While WaitCount <= 12
            PopulateDesignFile(MSDesignFileName, ActiveCell)
            WaitCount = 1
            Do
                Thread.Sleep(1000)
                WaitCount += 1
            Loop While WaitCount <= 2
            MSCommandCenter(MSDesignFileName)
            MsPlaceIndex()
            MSAppObj = New MicroStationDGN.Application()
            MSAppObj.CadInputQueue.SendCommand("quit")
        Catch ex As Exception
            MsgBox("The key sheet could not be built." & vbCrLf & ex.Message, MsgBoxStyle.OkOnly, Nothing)
        End Try
    End Sub

    ' Get MicroStation Path Variable Value
    Friend Function GetHKEY_HARDWARESoftwareSetting(ByVal vPath As String, ByVal vName As String) As String
        ' Walks the registry down from HKEY_LOCAL_MACHINE\SOFTWARE one path segment at a time and
        ' checks each level for a value with the requested name. The first level that has the name
        ' supplies the result, so a match at a shallower level wins over a deeper one.
        Dim PathString As String
        Dim resultsetting As String = ""
        PathString = "SOFTWARE"
        Try
            ' vPath begins and ends with a backslash, so Split also yields empty segments at both
            ' ends.
            Dim arr() As String = Split(vPath, "\")
            Dim FullPFPath As String = PathString
            Dim vKey As Microsoft.Win32.RegistryKey
            For Each vSubPath As String In arr
                FullPFPath = FullPFPath + "\" + vSubPath
                ' OpenSubKey returns Nothing for a key that does not exist. The next line then
                ' throws, and the catch block ends the search with whatever result has been found
                ' so far, which is empty if nothing matched.
                vKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(FullPFPath)
                Dim nms() As String = vKey.GetValueNames
                For Each nm As String In nms
                    ' Value names are matched case-insensitively, and the value is converted to a
                    ' string and trimmed of surrounding spaces.
                    If nm.ToLower = vName.ToLower Then
                        resultsetting = vKey.GetValue(nm).ToString.Trim
                        vKey.Close()
                        ' The jump leaves both loops at once, as soon as the first match is found.
                        GoTo dun
                    End If
                Next
                vKey.Close()
            Next
dun:

        Catch ex As Exception

        End Try
        ' Callers test this against "" to decide whether to try the fallback key.
        Return resultsetting
    End Function

    ' CreateNewDesignfile 
    Public Shared Sub CreateNewDesignfile(ByVal MSDesignFileName As String)
        ' Makes sure the target folder exists, then copies the key map seed into place.
        ' Directory.CreateDirectory does nothing when the folder already exists.
        Dim FDOTSS3_SERVER As String = System.Environment.GetEnvironmentVariable("FDOTSS3_SERVER")
        System.IO.Directory.CreateDirectory(System.IO.Path.GetDirectoryName(MSDesignFileName))
        FileCopy(FDOTSS3_SERVER & "RESOURCES\seed\PeltelinSeedKeyMap.dgn", MSDesignFileName)
    End Sub
    ''' <summary>
    ''' Same as CreateNewDesignfile, but copies the structures seed instead.
    ''' </summary>
    Public Shared Sub CreateNewStructDesignfile(ByVal MSDesignFileName As String)
        Dim FDOTSS3_SERVER As String = System.Environment.GetEnvironmentVariable("FDOTSS3_SERVER")
        System.IO.Directory.CreateDirectory(System.IO.Path.GetDirectoryName(MSDesignFileName))
        FileCopy(FDOTSS3_SERVER & "RESOURCES\seed\StructuresSeed.dgn", MSDesignFileName)
    End Sub

    ''' <summary>
    ''' Places the discipline cell in the newly opened file and sets the plot scale to match. An
    ''' Application object that cannot be created is passed to the caller, whose catch block shows
    ''' the message.
    ''' </summary>
    Private Sub PopulateDesignFile(ByVal MSDesignFileName As String, ByVal ActiveCell As String)
        Dim CellScale As String
        Dim MSAppObj As MicroStationDGN.Application = Nothing
        Try
            MSAppObj = New MicroStationDGN.Application()
            ' This call is only a probe. All placement work is in the Catch block, so it runs only
            ' when reading the last graphical element throws.
            Dim MSActiveModelRef As MicroStationDGN.Element = MSAppObj.ActiveModelReference.GetLastValidGraphicalElement
        Catch ex As Exception
            ' With no Application object there is nothing to send keyins to, so the exception is
            ' rethrown.
            If MSAppObj Is Nothing Then Throw
            ' The cell name decides both the scale and which resource is loaded. For example,
            ' "Sheet-Key" gives scale "1", while "KSRoadway" or "KSRoadwayFF" give "10560" and
            ' attach roadway.cel.
            If ActiveCell = "Sheet-Key" Then
                CellScale = "1" ' Define structures cell scale
                MSAppObj.CadInputQueue.SendCommand("rc=ttf_v8structures")

            Else
                CellScale = "10560" ' Define roadway related cell scale
                MSAppObj.CadInputQueue.SendCommand("ATTACH LIBRARY roadway.cel")
            End If
            With MSAppObj
                ' One keyin string sets the active scale and the active cell, places the cell with
                ' a data point at 10000,10000, and fits the view around everything.
                .CadInputQueue.SendCommand("As=" & CellScale & ";ac=" & ActiveCell & ";xy=10000,10000;fit view extended")
                ' The same scale string is written to the configuration variable, the plot-scale
                ' expression and the synch keyin, so that all three agree on the value.
                .ActiveWorkspace.AddConfigurationVariable("Plot_Scale", CellScale)
                .CadInputQueue.SendCommand("Plotscale UpDateTitle 0") 'Sets design file titles for cell
                .CadInputQueue.SendCommand("Plotscale Reload") 'Sets design file titles for cell
                .CadInputQueue.SendCommand("Plotscale UpDateTitle 0") 'Sets design file titles for cell
                .SetCExpressionValue("ps_info.scale", CellScale, "PLOTSCALE")
                .CadInputQueue.SendCommand("Plotscale synch " & CellScale)
                .CadInputQueue.SendCommand("Plotscale UpDateTitle 0") 'Sets design file titles for cell
                .CadInputQueue.SendCommand("Plotscale UpDateTitle 0") 'Sets design file titles for cell
                ' Saves the design file so the placed cell remains when MicroStation is later
                ' closed.
                .CadInputQueue.SendCommand("FileDesign")
                .CommandState.StartDefaultCommand()
            End With
            Me.Finalize()
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds each discipline's path exactly as the click handlers do and compares it with the
    ''' given name. The comparison is exact string equality, so a path in another form or case runs
    ''' no tag set.
    ''' </summary>
    Public Sub MSCommandCenter(ByVal MSDesignFileName As String)
        Dim FDOTSS3_Projects As String = System.Environment.GetEnvironmentVariable("FDOTSS3_Projects")
        Dim MSAppObj As MicroStationDGN.Application

        Dim ProjectDirectory As String = TextBoxFpid3.Text
        Dim DirectoryForFPID As String = Replace(ProjectDirectory, "-", "")

        MSAppObj = New MicroStationDGN.Application
        If MSDesignFileName = " " & FDOTSS3_Projects & DirectoryForFPID & "\Roadway\keysrd01.dgn" Then
            ProcessTags()
        End If
        If MSDesignFileName = " " & FDOTSS3_Projects & DirectoryForFPID & "\signing\keyssp01.dgn" Then
            ProcessTags()
        End If
        If MSDesignFileName = " " & FDOTSS3_Projects & DirectoryForFPID & "\signals\keyssg01.dgn" Then
            ProcessTags()
        End If
        If MSDesignFileName = " " & FDOTSS3_Projects & DirectoryForFPID & "\ITS\keysITS01.dgn" Then
            ProcessTags()
        End If
        If MSDesignFileName = " " & FDOTSS3_Projects & DirectoryForFPID & "\Lighting\keysLt01.dgn" Then
            ProcessTags()
        End If
        If MSDesignFileName = " " & FDOTSS3_Projects & DirectoryForFPID & "\Landscp\keysLd01.dgn" Then
            ProcessTags()
        End If
        If MSDesignFileName = " " & FDOTSS3_Projects & DirectoryForFPID & "\Arch\keysAc01.dgn" Then
            ProcessTags()
        End If
        If MSDesignFileName = " " & FDOTSS3_Projects & DirectoryForFPID & "\Struct\B1KeySheet01.dgn" Then
            ProcessStructuresTags()
        End If
    End Sub
    ''' <summary>
    ''' Fills the tags of the placed roadway-type cell. Each keyin runs the EditTag VBA macro with
    ''' the text box value and the target tag name. Every engineer and PE box is sent no matter
    ''' which discipline is being built.
    ''' </summary>
    Public Sub ProcessTags()
        Dim MSAppObj As MicroStationDGN.Application
        Dim inputMessageRetVal As MicroStationDGN.CadInputMessage
        MSAppObj = New MicroStationDGN.Application
        With MSAppObj.CadInputQueue
            ' Each keyin passes "PELTELIN bold", the value and the tag name, comma separated. The
            ' tag name must match a tag in the placed cell. Empty text boxes still send a keyin
            ' with an empty value.
            .SendCommand("vba run [EditTag]Module1.Main PELTELIN bold," & DsgnStd1.Text & ",Standards Dated")
            .SendCommand("vba run [EditTag]Module1.Main PELTELIN bold," & BridgeDate.Text & ",Const. Dated")

            .SendCommand("vba run [EditTag]Module1.Main PELTELIN bold," & TextBoxCountyName.Text & ",County Name")
            .SendCommand("vba run [EditTag]Module1.Main PELTELIN bold," & TextBoxCountyNumber.Text & ",Number")
            .SendCommand("vba run [EditTag]Module1.Main PELTELIN bold," & TextBoxStateRoadNumber.Text & ",State Road No")

            .SendCommand("vba run [EditTag]Module1.Main PELTELIN bold," & ContractNo.Text & ",Contract No.")

            .SendCommand("vba run [EditTag]Module1.Main PELTELIN bold," & PeltelinPM.Text & ",PELTELIN PM")
            .SendCommand("vba run [EditTag]Module1.Main PELTELIN bold," & TextBoxEOR.Text & ",Eng of Record")
            .SendCommand("vba run [EditTag]Module1.Main PELTELIN bold," & TextBox3.Text & ",Signing Eng of Record")
            .SendCommand("vba run [EditTag]Module1.Main PELTELIN bold," & TextBox4.Text & ",Signals Eng of Record")
            .SendCommand("vba run [EditTag]Module1.Main PELTELIN bold," & TextBox5.Text & ",ITS Eng of Record")
            .SendCommand("vba run [EditTag]Module1.Main PELTELIN bold," & TextBox6.Text & ",Lighting Eng of Record")
            .SendCommand("vba run [EditTag]Module1.Main PELTELIN bold," & TextBox7.Text & ",Landscape Eng of Record")
            .SendCommand("vba run [EditTag]Module1.Main PELTELIN bold," & TextBox8.Text & ",Architectural Eng of Record")

            .SendCommand("vba run [EditTag]Module1.Main PELTELIN bold," & TxtBoxERnumber.Text & ",PE No.")
            .SendCommand("vba run [EditTag]Module1.Main PELTELIN bold," & TextBox1.Text & ",SignPE No.")
            .SendCommand("vba run [EditTag]Module1.Main PELTELIN bold," & TextBox2.Text & ",SigPE No.")
            .SendCommand("vba run [EditTag]Module1.Main PELTELIN bold," & TextBox10.Text & ",ITSPE No.")
            .SendCommand("vba run [EditTag]Module1.Main PELTELIN bold," & TextBox11.Text & ",LTPE No.")
            .SendCommand("vba run [EditTag]Module1.Main PELTELIN bold," & TextBox12.Text & ",LNDPE No.")
            .SendCommand("vba run [EditTag]Module1.Main PELTELIN bold," & TextBox13.Text & ",ArchPA No.")

            .SendCommand("vba run [EditTag]Module1.Main PELTELIN bold," & FiscalYear.Text & ",YEAR")
            .SendCommand("vba run [EditTag]Module1.Main PELTELIN bold," & RdwyFeet.Text & ",Roadway Feet")
            .SendCommand("vba run [EditTag]Module1.Main PELTELIN bold," & RdwyMiles.Text & ",Roadway Miles")
            .SendCommand("vba run [EditTag]Module1.Main PELTELIN bold," & BridgeFeet.Text & ",Bridge Feet")
            .SendCommand("vba run [EditTag]Module1.Main PELTELIN bold," & BridgeMiles.Text & ",Bridge Miles")
            .SendCommand("vba run [EditTag]Module1.Main PELTELIN bold, " & ExceptionFeet.Text & ",Exception Feet")
            .SendCommand("vba run [EditTag]Module1.Main PELTELIN bold," & ExceptionMiles.Text & ",Exception Miles")
            .SendCommand("vba run [EditTag]Module1.Main PELTELIN bold," & GrossLengthFeet.Text & ",Gross Feet")
            .SendCommand("vba run [EditTag]Module1.Main PELTELIN bold," & GrossLenthMiles.Text & ",Gross Miles")
            .SendCommand("vba run [EditTag]Module1.Main PELTELIN bold," & NetLengthFeet.Text & ",Net Feet")
            .SendCommand("vba run [EditTag]Module1.Main PELTELIN bold, " & NetLengthMiles.Text & ",Net Miles")

            ' Load the sheet info dialog
            .SendCommand("mdl load sheetinfo dialog")

            ' Waits for the next input of any kind from MicroStation before returning. The
            ' returned message is not examined.
            inputMessageRetVal = .GetInput(MsdCadInputType.msdCadInputTypeAny)
        End With
        Me.Finalize()
    End Sub
    ''' <summary>
    ''' Structures version of ProcessTags. It adds the FPID and sheet number, uses the tag names
    ''' "State Road No." and "County", and sends a fixed federal funds text. It does not load the
    ''' sheet info dialog.
    ''' </summary>
    Public Sub ProcessStructuresTags()
        Dim MSAppObj As MicroStationDGN.Application
        Dim inputMessageRetVal As MicroStationDGN.CadInputMessage
        MSAppObj = New MicroStationDGN.Application
        With MSAppObj.CadInputQueue
            .SendCommand("vba run [EditTag]Module1.Main PELTELIN bold," & DsgnStd1.Text & ",Standards Dated")
            .SendCommand("vba run [EditTag]Module1.Main PELTELIN bold," & BridgeDate.Text & ",Const. Dated")

            .SendCommand("vba run [EditTag]Module1.Main PELTELIN bold," & TextBoxFpid3.Text & ",FPID")
            .SendCommand("vba run [EditTag]Module1.Main PELTELIN bold," & TextBoxCountyNumber.Text & ",Number")
            .SendCommand("vba run [EditTag]Module1.Main PELTELIN bold," & TextBoxStateRoadNumber.Text & ",State Road No.")
            .SendCommand("vba run [EditTag]Module1.Main PELTELIN bold," & TextBoxCountyName.Text & ",County")
            .SendCommand("vba run [EditTag]Module1.Main PELTELIN bold," & ContractNo.Text & ",Contract No.")

            .SendCommand("vba run [EditTag]Module1.Main PELTELIN bold," & PeltelinPM.Text & ",PELTELIN PM")
            .SendCommand("vba run [EditTag]Module1.Main PELTELIN bold," & TextBox9.Text & ",Structures Eng of Record")
            .SendCommand("vba run [EditTag]Module1.Main PELTELIN bold," & TextBox14.Text & ",PE No.")

            .SendCommand("vba run [EditTag]Module1.Main PELTELIN bold," & FiscalYear.Text & ",YEAR")
            .SendCommand("vba run [EditTag]Module1.Main PELTELIN bold," & SheetNumber.Text & ",Sheet Number")
            .SendCommand("vba run [EditTag]Module1.Main PELTELIN bold," & RdwyFeet.Text & ",Roadway Feet")
            .SendCommand("vba run [EditTag]Module1.Main PELTELIN bold," & RdwyMiles.Text & ",Roadway Miles")
            .SendCommand("vba run [EditTag]Module1.Main PELTELIN bold," & BridgeFeet.Text & ",Bridge Feet")
            .SendCommand("vba run [EditTag]Module1.Main PELTELIN bold," & BridgeMiles.Text & ",Bridge Miles")
            .SendCommand("vba run [EditTag]Module1.Main PELTELIN bold, " & ExceptionFeet.Text & ",Exception Feet")
            .SendCommand("vba run [EditTag]Module1.Main PELTELIN bold," & ExceptionMiles.Text & ",Exception Miles")
            .SendCommand("vba run [EditTag]Module1.Main PELTELIN bold," & GrossLengthFeet.Text & ",Gross Feet")
            .SendCommand("vba run [EditTag]Module1.Main PELTELIN bold," & GrossLenthMiles.Text & ",Gross Miles")
            .SendCommand("vba run [EditTag]Module1.Main PELTELIN bold," & NetLengthFeet.Text & ",Net Feet")
            .SendCommand("vba run [EditTag]Module1.Main PELTELIN bold, " & NetLengthMiles.Text & ",Net Miles")

            ' The federal funds tag always receives the same literal text, independent of any text
            ' box.
            .SendCommand("vba run [EditTag]Module1.Main PELTELIN bold, (FEDERAL FUNDS),Federal Funds")

            inputMessageRetVal = .GetInput(MsdCadInputType.msdCadInputTypeAny)
        End With
    End Sub

    ''' <summary>
    ''' Same flow as cmdBuildSheets_Click, but with cell names ending in "FF". The structures
    ''' discipline still uses "Sheet-Key", so it builds the same structures sheet as the other
    ''' button.
    ''' </summary>
    Private Sub cmdBuildSheetsFF_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles cmdBuildSheetsFF.Click
        Dim MSDesignFileName As String
        Dim DirectoryForFPID As String
        If TextBoxFpid3.Text = "" Then
            MsgBox("You must first select a project.", MsgBoxStyle.OkOnly, Nothing)
        Else
            Dim FDOTSS3_Projects As String = System.Environment.GetEnvironmentVariable("FDOTSS3_Projects")
            Dim ProjectDirectory As String = TextBoxFpid3.Text
            DirectoryForFPID = Replace(ProjectDirectory, "-", "")
            Dim Roadway As String
            Dim Signing As String
            Dim Signalization As String
            Dim ITS As String
            Dim Lighting As String
            Dim Landscp As String
            Dim Arch As String
            Dim Structures As String
            If Me.Roadway.IsChecked = True Then
                ' Only the cell name differs from the other handler. The paths stay the same, so
                ' MSCommandCenter still sends the same tag sets.
                Roadway = "KSRoadwayFF"
                MSDesignFileName = " " & FDOTSS3_Projects & DirectoryForFPID & "\Roadway\keysrd01.dgn"
                If My.Computer.FileSystem.FileExists(MSDesignFileName) Then
                Else
                    CreateNewDesignfile(MSDesignFileName)
                End If
                If IntPtr.Size = 4 Then
                    ' You have a 32-bit process
                    MSThirtyTwo(MSDesignFileName, Roadway)
                ElseIf IntPtr.Size = 8 Then
                    ' You have a 64-bit process
                    MSSixtyFour(MSDesignFileName, Roadway)
                End If
            End If
            If Me.Signing.IsChecked = True Then
                Signing = "KSSigningFF"
                MSDesignFileName = " " & FDOTSS3_Projects & DirectoryForFPID & "\signing\keyssp01.dgn"
                If My.Computer.FileSystem.FileExists(MSDesignFileName) Then
                Else
                    CreateNewDesignfile(MSDesignFileName)
                End If
                If IntPtr.Size = 4 Then
                    ' You have a 32-bit process
                    MSThirtyTwo(MSDesignFileName, Signing)
                ElseIf IntPtr.Size = 8 Then
                    ' You have a 64-bit process
                    MSSixtyFour(MSDesignFileName, Signing)
                End If
            End If
            If Me.Signalization.IsChecked = True Then
                Signalization = "KSSignalsFF"
                MSDesignFileName = " " & FDOTSS3_Projects & DirectoryForFPID & "\signals\keyssg01.dgn"
                If My.Computer.FileSystem.FileExists(MSDesignFileName) Then
                Else
                    CreateNewDesignfile(MSDesignFileName)
                End If
                If IntPtr.Size = 4 Then
                    ' You have a 32-bit process
                    MSThirtyTwo(MSDesignFileName, Signalization)
                ElseIf IntPtr.Size = 8 Then
                    ' You have a 64-bit process
                    MSSixtyFour(MSDesignFileName, Signalization)
                End If
            End If
            If Me.ITS.IsChecked = True Then
                ITS = "KSITSFF"
                MSDesignFileName = " " & FDOTSS3_Projects & DirectoryForFPID & "\ITS\keysITS01.dgn"
                If My.Computer.FileSystem.FileExists(MSDesignFileName) Then
                Else
                    CreateNewDesignfile(MSDesignFileName)
                End If
                If IntPtr.Size = 4 Then
                    ' You have a 32-bit process
                    MSThirtyTwo(MSDesignFileName, ITS)
                ElseIf IntPtr.Size = 8 Then
                    ' You have a 64-bit process
                    MSSixtyFour(MSDesignFileName, ITS)
                End If
            End If
            If Me.Lighting.IsChecked = True Then
                Lighting = "KSLightingFF"
                MSDesignFileName = " " & FDOTSS3_Projects & DirectoryForFPID & "\Lighting\keysLt01.dgn"
                If My.Computer.FileSystem.FileExists(MSDesignFileName) Then
                Else
                    CreateNewDesignfile(MSDesignFileName)
                End If
                If IntPtr.Size = 4 Then
                    ' You have a 32-bit process
                    MSThirtyTwo(MSDesignFileName, Lighting)
                ElseIf IntPtr.Size = 8 Then
                    ' You have a 64-bit process
                    MSSixtyFour(MSDesignFileName, Lighting)
                End If
            End If
            If Me.Landscape.IsChecked = True Then
                Landscp = "KSLandScapeFF"
                MSDesignFileName = " " & FDOTSS3_Projects & DirectoryForFPID & "\Landscp\keysLd01.dgn"
                If My.Computer.FileSystem.FileExists(MSDesignFileName) Then
                Else
                    CreateNewDesignfile(MSDesignFileName)
                End If
                If IntPtr.Size = 4 Then
                    ' You have a 32-bit process
                    MSThirtyTwo(MSDesignFileName, Landscp)
                ElseIf IntPtr.Size = 8 Then
                    ' You have a 64-bit process
                    MSSixtyFour(MSDesignFileName, Landscp)
                End If
            End If
            If Me.Architectural.IsChecked = True Then
                Arch = "KSBuildingFF"
                MSDesignFileName = " " & FDOTSS3_Projects & DirectoryForFPID & "\Arch\keysAc01.dgn"
                If My.Computer.FileSystem.FileExists(MSDesignFileName) Then
                Else
                    CreateNewDesignfile(MSDesignFileName)
                End If
                If IntPtr.Size = 4 Then
                    ' You have a 32-bit process
                    MSThirtyTwo(MSDesignFileName, Arch)
                ElseIf IntPtr.Size = 8 Then
                    ' You have a 64-bit process
                    MSSixtyFour(MSDesignFileName, Arch)
                End If
            End If
            If Me.Structures.IsChecked = True Then
                Structures = "Sheet-Key"
                MSDesignFileName = " " & FDOTSS3_Projects & DirectoryForFPID & "\Struct\B1KeySheet01.dgn"
                If My.Computer.FileSystem.FileExists(MSDesignFileName) Then
                Else
                    CreateNewStructDesignfile(MSDesignFileName)
                End If
                If IntPtr.Size = 4 Then
                    ' You have a 32-bit process
                    MSThirtyTwo(MSDesignFileName, Structures)
                ElseIf IntPtr.Size = 8 Then
                    ' You have a 64-bit process
                    MSSixtyFour(MSDesignFileName, Structures)
                End If
            End If
        End If
    End Sub


    ''' <summary>
    ''' Lets the user pick a project folder and forms the two XML paths beneath it. It then loads
    ''' the project ID data and the project index data into this window.
    ''' </summary>
    Private Sub ProjBrowse_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles ProjBrowse.Click
        Dim PELTELIN_BRIRINIX_Browse As System.Windows.Forms.FolderBrowserDialog
        PELTELIN_BRIRINIX_Browse = New System.Windows.Forms.FolderBrowserDialog
        Dim FDOTSS3_Projects As String = System.Environment.GetEnvironmentVariable("FDOTSS3_Projects")

        PELTELIN_BRIRINIX_Browse.Description = "Browse to Your Project Directory Folder"
        ' The dialog opens at the projects root taken from the environment.
        PELTELIN_BRIRINIX_Browse.SelectedPath = FDOTSS3_Projects
        ' The XML path boxes change only on OK. The loaders below run even after Cancel, using
        ' whatever paths the boxes already hold.
        If PELTELIN_BRIRINIX_Browse.ShowDialog = System.Windows.Forms.DialogResult.OK Then
            TextBoxProjectIndexXML.Text = PELTELIN_BRIRINIX_Browse.SelectedPath & "\" & "ProjectIndex.xml"
            TextBoxProjectIdXML.Text = PELTELIN_BRIRINIX_Browse.SelectedPath & "\" & "_meta_Info\" & "ProjectID.xml"
        End If
        ' Get project ID info from XML file and load into textboxes
        ProcessProjectID.AccessProjectIdData(Me)

        ' The project number is read after AccessProjectIdData has run, so it reflects any value
        ' that call put in the box. It is then stored without dashes.
        oTextBoxFpid3 = TextBoxFpid3.Text
        oTextBoxFpid3 = Replace(oTextBoxFpid3, "-", "")

        modProcessProjectIndex.AccessProjectIndexData(Me)
    End Sub

    ' Place Sheet Index
    Private Sub MsPlaceIndex()
        ' Places the sheet index as dialog text in the open design file, using a text style chosen
        ' by folder. It then waits for the user to pick the insertion point.
        Dim MSAppObj As MicroStationDGN.Application = New MicroStationDGN.Application
        ' _DGNDIR holds the active design file's folder. The KeyShtIndx.txt file is included from
        ' that same folder.
        Dim PathToMacros As String = MSAppObj.ActiveWorkspace.ConfigurationVariableValue("_DGNDIR", True)
        Dim sStartFolder As String = "Struct\"
        Dim MSPathStringLength As String = PathToMacros.Length
        ' The last seven characters are compared case-sensitively with "Struct\". For example,
        ' "...\12345615201\Struct\" matches and gets the small text size, while "...\Roadway\"
        ' does not and gets the large size with 0.75 line spacing.
        Dim sStringRight As String = Right(PathToMacros, 7)

        With MSAppObj.CadInputQueue
            ' Unloads the sheet info dialog that ProcessTags loaded, so the text placement does
            ' not compete with it.
            .SendCommand("mdl unload sheetinfo")
            .SendCommand("lv=TextNotes")
            .SendCommand("MDL KEYIN textstyle textstyle dialog open")
            .SendCommand("TEXTSTYLE SELECT ""Style (none)""")
            .SendCommand("TEXTSTYLE SELECT ""PELTELIN Mono (Large)""")
            .SendCommand("TEXTSTYLE ACTIVE ""PELTELIN Mono (Large)""")
            If sStringRight = sStartFolder Then
                .SendCommand("TEXTSTYLESET Height 0.006300")
                .SendCommand("TEXTSTYLESET Width 0.006300")
            Else
                .SendCommand("TEXTSTYLESET Height 739.200000")
                .SendCommand("TEXTSTYLESET Width 739.200000")
                .SendCommand("TEXTSTYLESET Line Spacing 0.75")
            End If
            .SendCommand("PLACE DIALOGTEXT ICON")
            .SendCommand("MDL KEYIN textstyle textstyle dialog close")
            Dim inputMessageRetVal As MicroStationDGN.CadInputMessage
            ' Waits for the user's pick. A reset returns at once, before the view fit and the save
            ' below.
            inputMessageRetVal = .GetInput(MsdCadInputType.msdCadInputTypeDataPoint)
            If inputMessageRetVal.InputType = MsdCadInputType.msdCadInputTypeReset Then
                Return
            ElseIf inputMessageRetVal.InputType = MsdCadInputType.msdCadInputTypeDataPoint Then
                ' The index text is brought in first, and then the user's picked point is sent
                ' again so the text is placed at that point.
                .SendCommand("Include " & PathToMacros & "KeyShtIndx.txt")
                ' Send data point
                Dim ptInput As Point3d
                ptInput.X = inputMessageRetVal.Point.X
                ptInput.Y = inputMessageRetVal.Point.Y
                ptInput.Z = inputMessageRetVal.Point.Z
                .SendDataPoint(ptInput, 1)
            End If
            .SendCommand("Fit View Extended")
            .SendCommand("FileDesign")
            Dim inputMessageRetVal2 As MicroStationDGN.CadInputMessage
            ' Waits for one more input of any kind before returning to MSThirtyTwo, which then
            ' sends "quit".
            inputMessageRetVal2 = .GetInput(MsdCadInputType.msdCadInputTypeAny)
        End With
    End Sub

    ''' <summary>
    ''' Lets the window be dragged by its title block. DragMove throws when the left button is not
    ''' down, and that exception is ignored.
    ''' </summary>
    Private Sub titleBlock_MouseLeftButtonDown(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles titleBlock.MouseLeftButtonDown
        Try
            Me.DragMove()
        Catch : End Try
    End Sub

    ''' <summary>
    ''' End stops the whole application immediately, without the normal window closing events.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Button1.Click
        End
    End Sub

    ''' <summary>
    ''' Requires a loaded project, copies the current box values into the shared fields, and then
    ''' shows a new KeySheetWindow. The window is created even when the project check fails, but it
    ''' is shown only after the copy.
    ''' </summary>
    Private Sub cmdKeyMapClip_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles cmdKeyMapClip.Click
        Dim pr As New KeySheetWindow
        ' Check to see if a project has been loaded
        If TextBoxFpid3.Text = "" Then
            MsgBox("You must first select a project.", MsgBoxStyle.OkOnly, Nothing)
        Else
            ' The copy must happen before Show, so the shared fields hold this window's current
            ' values by the time the other window opens.
            oDsgnStd1 = DsgnStd1.Text
            oBridgeDate = BridgeDate.Text
            oFPIDtxt = TextBoxFpid3.Text
            oTextBoxCountyNumber = TextBoxCountyNumber.Text
            oTextBoxStateRoadNumber = TextBoxStateRoadNumber.Text
            oTextBoxCountyName = TextBoxCountyName.Text
            oContractNo = ContractNo.Text
            oPeltelinPM = PeltelinPM.Text
            oTextBox9 = TextBox9.Text
            oFiscalYear = FiscalYear.Text
            oSheetNumber = SheetNumber.Text
            oRdwyFeet = RdwyFeet.Text
            oRdwyMiles = RdwyMiles.Text
            oBridgeFeet = BridgeFeet.Text
            oBridgeMiles = BridgeMiles.Text
            oExceptionFeet = ExceptionFeet.Text
            oExceptionMiles = ExceptionMiles.Text
            oGrossLengthFeet = GrossLengthFeet.Text
            oGrossLenthMiles = GrossLenthMiles.Text
            oNetLengthFeet = NetLengthFeet.Text
            oNetLengthMiles = NetLengthMiles.Text

            oTextBoxEOR = TextBoxEOR.Text
            oTextBox3 = TextBox3.Text
            oTextBox4 = TextBox4.Text
            oTextBox5 = TextBox5.Text
            oTextBox6 = TextBox6.Text
            oTextBox7 = TextBox7.Text
            oTextBox8 = TextBox8.Text

            pr.Show()

        End If
    End Sub
    ''' <summary>
    ''' Only warns when no project is loaded. If a project is loaded it does nothing else.
    ''' </summary>
    Private Sub SheetIndex_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        ' Check to see if a project has been loaded
        If TextBoxFpid3.Text = "" Then
            MsgBox("You must first select a project.", MsgBoxStyle.OkOnly, Nothing)
        End If
    End Sub
    Private Sub cmdBuildSheetsFF_Initialized(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdBuildSheetsFF.Initialized

    End Sub
End Class
