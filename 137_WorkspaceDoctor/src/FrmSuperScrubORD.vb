' Reports which CAD applications and organization settings a workstation has, and on request
' closes those applications, removes their per-user preference, cache and temp data, and points
' each application's ConfigurationSetup.cfg at the organization folder. Loading fills version
' boxes from HKLM registry values and two path boxes from environment variables, then starts a
' clock timer. The clean button runs up to four checkbox-selected stages in a fixed order, closing
' programs before touching their files, and advances one shared progress bar once per item. The
' configure button recycles the per-user settings folders and then edits each cfg file in two
' passes: string replacement, then a rewrite that drops every line holding a "#%%" marker. The
' remaining buttons open folders, help or a web page, or end the process.
Imports System.IO
Imports System.Speech.Synthesis
Imports Microsoft.VisualBasic.FileIO


Public Class FrmSuperScrubORD

    Private WithEvents Reg As System.Speech.Recognition.SpeechRecognitionEngine

    ''' <summary>
    ''' The Load handler has no Handles clause, so it is attached here after InitializeComponent has
    ''' created the controls it fills. Without this AddHandler the version boxes, path boxes and
    ''' clock would stay empty.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        AddHandler Load, AddressOf FrmSuperScrubORD_Load
    End Sub

    ''' <summary>
    ''' Fills the display before the user can act: registry versions first, then environment paths,
    ''' and the clock timer is switched on last through GetTimer1. None of these steps reads what
    ''' another one wrote, so their order only changes what is drawn first.
    ''' </summary>
    Private Sub FrmSuperScrubORD_Load(sender As Object, e As EventArgs)
        GetVersions()
        GetSysVar()
        GetTimer1.Enabled = True
    End Sub

    ''' <summary>
    ''' Environment.GetEnvironmentVariable returns Nothing for an unset variable, and VB's = treats
    ''' Nothing as equal to "", so an unset variable and an empty one both show the not-set text.
    ''' The help, open-folder and configure handlers read the same variables again from the
    ''' environment rather than from these boxes, so text in the boxes never feeds back into them.
    ''' </summary>
    Private Sub GetSysVar()

        Dim sOrg_Path = Environment.GetEnvironmentVariable("PELTELIN_ORGANIZATION_2024")
        Dim sWS_Path = Environment.GetEnvironmentVariable("PELTELIN_WORKSETS_2024")

        If sOrg_Path = "" Then
            ' Not found
            TextBox1.Text = "Variable is not set"
        Else
            TextBox1.Text = sOrg_Path
        End If
        If sWS_Path = "" Then
            ' Not found
            TextBox2.Text = "Variable is not set"
        Else
            TextBox2.Text = sWS_Path
        End If
    End Sub

    ''' <summary>
    ''' Each product is looked up under a fixed HKLM key by its Version value, with Nothing as the
    ''' default, so a missing key or a missing value both come back as Nothing. Assigning the Object
    ''' result to a String and comparing it with "" picks the not-installed text in either case.
    ''' Example: with no key, TxtORDVersion shows "ORD Not Installed"; with a stored value V it
    ''' shows "ORD Version      =    " followed by V.
    ''' </summary>
    Private Sub GetVersions()

        Dim value As String = My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Bentley\OpenRoadsDesigner\{C74F3DF2-8660-3472-8A61-ADB2D696C8DF}", "Version", Nothing)
        If value = "" Then
            value = "ORD Not Installed"
            TxtORDVersion.Text = value
        Else
            TxtORDVersion.Text = "ORD Version      =    " & value
        End If


        Dim valueMELTARA As String = My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Bentley\OpenBridgeModeler\{E92D7992-7970-31A8-B535-E0DC8697F2FC}", "Version", Nothing)
        If valueMELTARA = "" Then
            valueMELTARA = "MELTARA Not Installed"
            TxtMELTARAVersion.Text = valueMELTARA
        Else
            TxtMELTARAVersion.Text = "MELTARA Version      =    " & valueMELTARA
        End If


        Dim valueOBD As String = My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Bentley\OpenBridgeDesigner\{2CF050DB-64B2-341E-9D5D-F439E0127950}", "Version", Nothing)
        If valueOBD = "" Then
            valueOBD = "OBD Not Installed"
            TxtOBDVersion.Text = valueOBD
        Else
            TxtOBDVersion.Text = "OBD  Version      =    " & valueOBD
        End If


        Dim valueMS As String = My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Bentley\MicroStation\{B7DEF9B8-26A3-3844-908C-1B245F257B09}", "Version", Nothing)
        If valueMS = "" Then
            valueMS = "MicroStation Not Installed"
            txtMS.Text = valueMS
        Else
            txtMS.Text = "MS Version         =    " & valueMS
        End If

        Dim valuePro As String = My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Bentley\ProStructures\{E4E19DEB-7A34-4BAC-960F-D80DB7F8B6B3}", "Version", Nothing)
        If valuePro = "" Then
            valuePro = "ProStructures Not Installed"
            TxtPro.Text = valuePro
        Else
            TxtPro.Text = "ProStructures      =    " & valuePro
        End If

        Dim valueCC As String = My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Bentley\CONNECTIONClient\{FA95DCB2-7F5F-4B5C-AD0B-5E8B7E87A557}", "Version", Nothing)
        If valueCC = "" Then
            valueCC = "Connection Client Not Installed"
            TxtCC.Text = valueCC
        Else
            TxtCC.Text = "ConnectionClient   =   " & valueCC
        End If

        ' This entry reads RELEASE_VERSION instead of Version and has no not-installed branch. A
        ' missing value concatenates as an empty string, so the box then shows only the label and
        ' the equals sign.
        Dim valuePELTELIN As String = My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\PELTELIN\PELTELIN_CONNECT_2024\", "RELEASE_VERSION", Nothing)

        txtPELTELIN.Text = "PELTELIN Version   =    " & valuePELTELIN

    End Sub

    ''' <summary>
    ''' The Load handler enables Timer1 through this accessor. Enabling it is what starts the Tick
    ''' handler that keeps the clock label current.
    ''' </summary>
    Private Function GetTimer1() As Timer
        Return Timer1
    End Function

    ''' <summary>
    ''' Runs the selected cleanup stages in a fixed order: close the applications, remove personal
    ''' preference files, delete cache trees, recycle per-user settings and temp folders, then move
    ''' one explorer settings file and close the form. Every item sits in its own Try, so a failure
    ''' is written to the console and the following items still run. The process lists and both
    ''' profile paths are captured once at the top, so a program started after the click is not
    ''' seen.
    ''' </summary>
    Private Sub CmdCleanAll_Click(sender As Object, e As EventArgs) Handles cmdCleanAll.Click

        ' GetProcessesByName takes the executable name without its extension and returns an empty
        ' array when no instance is running. In that case the matching loop below does nothing and
        ' only the progress step is taken.
        Dim BentleyView = System.Diagnostics.Process.GetProcessesByName("BentleyView")
        Dim ORD = System.Diagnostics.Process.GetProcessesByName("OpenRoadsDesigner")
        Dim MELTARA = System.Diagnostics.Process.GetProcessesByName("OpenBridgeModeler")
        Dim OBD = System.Diagnostics.Process.GetProcessesByName("OpenBridgeDesigner")
        Dim Micro = System.Diagnostics.Process.GetProcessesByName("microstation")
        Dim ProStructures = System.Diagnostics.Process.GetProcessesByName("ProStructures")
        ' LocalApplicationData is the per-user local profile folder and ApplicationData the
        ' roaming one. Every path below is built by appending backslash-separated parts to one of
        ' these two values.
        Dim LocalAppPath = Environment.GetFolderPath(System.Environment.SpecialFolder.LocalApplicationData)
        Dim AppPath = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData)

        ''Progress Bar
        With ProgressBar1
            .Visible = True
            .Minimum = 1
            .Value = 1
            .Step = 6
        End With

        '' Close all Connect Apps
        If CheckBox1.CheckState = CheckState.Checked Then
            ' Bolding a checkbox label marks which stages this run carried out. The Regular check
            ' means a label that is already bold is not given another new Font. The same pattern
            ' opens every stage.
            If CheckBox1.Font.Style = Drawing.FontStyle.Regular Then
                CheckBox1.Font = New Drawing.Font(FontFamily.GenericSansSerif, 8, FontStyle.Bold)
            End If

            ' Applications are closed before any stage touches their files, so the later deletions
            ' are less likely to meet files held open. An exception inside a loop ends that loop,
            ' so further instances of the same application are skipped, but the next Try still
            ' runs.
            Try
                ' Close MELTARA
                For Each Proc In MELTARA
                    ' CloseMainWindow only asks the application to close, so it may show its own
                    ' save prompt. WaitForExit has no timeout and runs on the UI thread. This form
                    ' stays frozen until the process exits. A process with no main window to
                    ' receive the request is not waited for.
                    If Proc.CloseMainWindow() Then
                        Proc.WaitForExit()
                    End If
                Next
            Catch ex As Exception
                ' Failures are written only to standard output; nothing is shown on the form, and
                ' the stage carries on with its next item.
                Console.WriteLine(ex.ToString)
            Finally
                ' Finally makes the bar advance even when closing failed, so the bar counts
                ' attempts rather than successes.
                ProgressBar1.PerformStep()

            End Try

            Try
                ' Close View
                For Each Proc In BentleyView
                    ' Kill ends the process at once without a save prompt, unlike the
                    ' CloseMainWindow request used for most of the other applications, so unsaved
                    ' work in it is lost. Kill throws if the process has already exited, which
                    ' drops into the Catch and skips any later instances in this loop.
                    Proc.Kill()
                    ' After Kill, WaitForExit blocks until the process has really gone, so the
                    ' file deletions in later stages do not race its termination.
                    Proc.WaitForExit()
                Next
            Catch ex As Exception
                Console.WriteLine(ex.ToString)
            Finally
                ProgressBar1.PerformStep()
            End Try

            Try
                ' Close OBD
                For Each Proc In OBD
                    ' OBD instances are also killed rather than asked to close, with the same loss
                    ' of unsaved work and the same wait for termination.
                    Proc.Kill()
                    Proc.WaitForExit()
                Next
            Catch ex As Exception
                Console.WriteLine(ex.ToString)
            Finally
                ProgressBar1.PerformStep()
            End Try

            Try
                ' Close ORD
                For Each Proc In ORD
                    ' CloseMainWindow returns False when the process has no main window or the
                    ' window is disabled, for example while a modal dialog is open. Such an
                    ' instance is then neither closed nor waited for and keeps running.
                    If Proc.CloseMainWindow() Then
                        Proc.WaitForExit()
                    End If
                Next
            Catch ex As Exception
                Console.WriteLine(ex.ToString)
            Finally
                ProgressBar1.PerformStep()
            End Try

            Try
                ' Close Microstation
                For Each Proc In Micro
                    ' An instance left running here keeps its preference files open, so later
                    ' stages may fail to delete them; those failures are only logged.
                    If Proc.CloseMainWindow() Then
                        Proc.WaitForExit()
                    End If
                Next
            Catch ex As Exception
                Console.WriteLine(ex.ToString)
            Finally
                ProgressBar1.PerformStep()
            End Try

            Try
                ' Close ProStructures
                For Each Proc In ProStructures
                    If Proc.CloseMainWindow() Then
                        Proc.WaitForExit()
                    End If
                Next
            Catch ex As Exception
                Console.WriteLine(ex.ToString)
            Finally
                ProgressBar1.PerformStep()
            End Try

        End If

        '' Remove ORD Personal UCF and UPF
        If CheckBox2.CheckState = CheckState.Checked Then

            ' Stage two removes Personal.ucf and Personal.upf from each application's prefs
            ' folder, then the organization-named .upf files. That makes 5 + 5 + 4 = 14 progress
            ' steps, one per file whether or not it existed.
            If CheckBox2.Font.Style = Drawing.FontStyle.Regular Then
                CheckBox2.Font = New Drawing.Font(FontFamily.GenericSansSerif, 8, FontStyle.Bold)
            End If

            ';get UCF file paths

            Dim uCFFileViewPath24 As String = LocalAppPath & "\Bentley\View\24.0.0\prefs\Personal.ucf"
            Dim uCFFileORDPath24 As String = LocalAppPath & "\Bentley\OpenRoadsDesigner\24.0.0\prefs\Personal.ucf"
            Dim uCFFileMELTARAPath24 As String = LocalAppPath & "\Bentley\OpenBridgeModeler\24.0.0\prefs\Personal.ucf"
            Dim uCFFileMicroPath24 As String = LocalAppPath & "\Bentley\Microstation\24.0.0\prefs\Personal.ucf"
            Dim uCFFileProStructuresPath24 As String = LocalAppPath & "\Bentley\ProStructures\24.0.0\prefs\Personal.ucf"
            ';Delete UCF Personal

            Try
                ' DeleteFile sends the file to the recycle bin, so the user can restore it.
                ' OnlyErrorDialogs shows the shell's prompt for errors such as access denied, and
                ' a file that does not exist throws FileNotFoundException, which is logged and
                ' still counted as a step.
                My.Computer.FileSystem.DeleteFile(uCFFileViewPath24, UIOption.OnlyErrorDialogs, RecycleOption.SendToRecycleBin, UICancelOption.ThrowException)
            Catch ex As Exception
                Console.WriteLine(ex.ToString)
            Finally
                ProgressBar1.PerformStep()
            End Try

            Try
                My.Computer.FileSystem.DeleteFile(uCFFileORDPath24, UIOption.OnlyErrorDialogs, RecycleOption.SendToRecycleBin, UICancelOption.ThrowException)
            Catch ex As Exception
                Console.WriteLine(ex.ToString)
            Finally
                ProgressBar1.PerformStep()
            End Try

            Try
                My.Computer.FileSystem.DeleteFile(uCFFileMELTARAPath24, UIOption.OnlyErrorDialogs, RecycleOption.SendToRecycleBin, UICancelOption.ThrowException)
            Catch ex As Exception
                Console.WriteLine(ex.ToString)
            Finally
                ProgressBar1.PerformStep()
            End Try

            Try
                My.Computer.FileSystem.DeleteFile(uCFFileMicroPath24, UIOption.OnlyErrorDialogs, RecycleOption.SendToRecycleBin, UICancelOption.ThrowException)
            Catch ex As Exception
                Console.WriteLine(ex.ToString)
            Finally
                ProgressBar1.PerformStep()
            End Try

            Try
                My.Computer.FileSystem.DeleteFile(uCFFileProStructuresPath24, UIOption.OnlyErrorDialogs, RecycleOption.SendToRecycleBin, UICancelOption.ThrowException)
            Catch ex As Exception
                Console.WriteLine(ex.ToString)
            Finally
                ProgressBar1.PerformStep()
            End Try
            'Delete UPF Personal

            ';get UPF file paths

            Dim uPFFileViewPath24 As String = LocalAppPath & "\Bentley\View\24.0.0\Prefs\Personal.upf"
            Dim uPFFileORDPath24 As String = LocalAppPath & "\Bentley\OpenRoadsDesigner\24.0.0\prefs\Personal.upf"
            Dim uPFFileMELTARAPath24 As String = LocalAppPath & "\Bentley\OpenBridgeModeler\24.0.0\prefs\Personal.upf"
            Dim uPFFileMicroPath24 As String = LocalAppPath & "\Bentley\Microstation\24.0.0\prefs\Personal.upf"
            Dim uPFFileProStructuresPath24 As String = LocalAppPath & "\Bentley\ProStructures\24.0.0\prefs\Personal.upf"


            Try
                ' The View path uses "Prefs" and the others "prefs"; Windows file paths are not
                ' case-sensitive, so both name the same kind of folder.
                My.Computer.FileSystem.DeleteFile(uPFFileViewPath24, UIOption.OnlyErrorDialogs, RecycleOption.SendToRecycleBin, UICancelOption.ThrowException)
            Catch ex As Exception
                Console.WriteLine(ex.ToString)
            Finally
                ProgressBar1.PerformStep()
            End Try

            Try
                My.Computer.FileSystem.DeleteFile(uPFFileORDPath24, UIOption.OnlyErrorDialogs, RecycleOption.SendToRecycleBin, UICancelOption.ThrowException)
            Catch ex As Exception
                Console.WriteLine(ex.ToString)
            Finally
                ProgressBar1.PerformStep()
            End Try

            Try
                My.Computer.FileSystem.DeleteFile(uPFFileMELTARAPath24, UIOption.OnlyErrorDialogs, RecycleOption.SendToRecycleBin, UICancelOption.ThrowException)
            Catch ex As Exception
                Console.WriteLine(ex.ToString)
            Finally
                ProgressBar1.PerformStep()
            End Try

            Try
                My.Computer.FileSystem.DeleteFile(uPFFileMicroPath24, UIOption.OnlyErrorDialogs, RecycleOption.SendToRecycleBin, UICancelOption.ThrowException)
            Catch ex As Exception
                Console.WriteLine(ex.ToString)
            Finally
                ProgressBar1.PerformStep()
            End Try

            Try
                My.Computer.FileSystem.DeleteFile(uPFFileProStructuresPath24, UIOption.OnlyErrorDialogs, RecycleOption.SendToRecycleBin, UICancelOption.ThrowException)
            Catch ex As Exception
                Console.WriteLine(ex.ToString)
            Finally
                ProgressBar1.PerformStep()
            End Try
            'Delete PELTELIN UPF

            ';get UPF file paths

            Dim uPFFDOTORDPath24 As String = LocalAppPath & "\Bentley\OpenRoadsDesigner\24.0.0\prefs\PELTELIN.upf"
            Dim uPFFDOTOBMPath24 As String = LocalAppPath & "\Bentley\OpenBridgeModeler\24.0.0\prefs\PELTELIN.upf"
            Dim uPFFDOTMicroPath24 As String = LocalAppPath & "\Bentley\Microstation\24.0.0\prefs\PELTELIN.upf"
            Dim uPFFDOTProStructuresPath24 As String = LocalAppPath & "\Bentley\ProStructures\24.0.0\prefs\PELTELIN.upf"


            Try
                ' This group has no View entry, so it adds four steps instead of five. Each file
                ' is recycled the same way as the personal files above.
                My.Computer.FileSystem.DeleteFile(uPFFDOTORDPath24, UIOption.OnlyErrorDialogs, RecycleOption.SendToRecycleBin, UICancelOption.ThrowException)
            Catch ex As Exception
                Console.WriteLine(ex.ToString)
            Finally
                ProgressBar1.PerformStep()
            End Try

            Try
                My.Computer.FileSystem.DeleteFile(uPFFDOTOBMPath24, UIOption.OnlyErrorDialogs, RecycleOption.SendToRecycleBin, UICancelOption.ThrowException)
            Catch ex As Exception
                Console.WriteLine(ex.ToString)
            Finally
                ProgressBar1.PerformStep()
            End Try

            Try
                My.Computer.FileSystem.DeleteFile(uPFFDOTMicroPath24, UIOption.OnlyErrorDialogs, RecycleOption.SendToRecycleBin, UICancelOption.ThrowException)
            Catch ex As Exception
                Console.WriteLine(ex.ToString)
            Finally
                ProgressBar1.PerformStep()
            End Try

            Try
                My.Computer.FileSystem.DeleteFile(uPFFDOTProStructuresPath24, UIOption.OnlyErrorDialogs, RecycleOption.SendToRecycleBin, UICancelOption.ThrowException)
            Catch ex As Exception
                Console.WriteLine(ex.ToString)
            Finally
                ProgressBar1.PerformStep()
            End Try
        End If

        '' Delete All User Speicific Temporary Files
        If CheckBox4.CheckState = CheckState.Checked Then
            ' Stage four deletes whole trees permanently with Directory.Delete(path, True): the
            ' recycle bin is skipped and all subfolders go too. A missing folder throws
            ' DirectoryNotFoundException, and a file in use throws partway through, leaving
            ' whatever was already deleted gone; either way the error is logged and the bar still
            ' steps.
            If CheckBox4.Font.Style = Drawing.FontStyle.Regular Then
                CheckBox4.Font = New Drawing.Font(FontFamily.GenericSansSerif, 8, FontStyle.Bold)
            End If


            Try
                Directory.Delete(LocalAppPath & "\Bentley\SUDA\24.0", True)
            Catch ex As Exception
                Console.WriteLine(ex.ToString)
            Finally
                ProgressBar1.PerformStep()
            End Try

            Try
                Directory.Delete(LocalAppPath & "\Bentley\SUE\24.0", True)
            Catch ex As Exception
                Console.WriteLine(ex.ToString)
            Finally
                ProgressBar1.PerformStep()
            End Try

            Try
                Directory.Delete(LocalAppPath & "\Bentley\EngineeringLibraries", True)
            Catch ex As Exception
                Console.WriteLine(ex.ToString)
            Finally
                ProgressBar1.PerformStep()
            End Try

            Try
                ' This removes the whole per-user Temp folder, not just the application subfolders
                ' in it. Files that other programs hold open make the call throw partway, so the
                ' folder can be left partly cleared.
                Directory.Delete(LocalAppPath & "\Temp", True)
            Catch ex As Exception
                Console.WriteLine(ex.ToString)
            Finally
                ProgressBar1.PerformStep()
            End Try

            Try
                ' This is the roaming copy under ApplicationData, separate from the local
                ' EngineeringLibraries folder removed two steps earlier.
                Directory.Delete(AppPath & "\Bentley\EngineeringLibraries", True)
            Catch ex As Exception
                Console.WriteLine(ex.ToString)
            Finally
                ProgressBar1.PerformStep()
            End Try
        End If

        If CheckBox6.CheckState = CheckState.Checked Then

            ' Stage six recycles each application's per-user settings folder, its temp folders,
            ' the SUDA and SUE folders and a log folder, using the shell's full dialogs.
            ' DirectoryExists guards every delete, so a folder that stage four already removed,
            ' such as anything under Temp, is passed over without an error.
            If CheckBox6.Font.Style = Drawing.FontStyle.Regular Then
                CheckBox6.Font = New Drawing.Font(FontFamily.GenericSansSerif, 8, FontStyle.Bold)
            End If

            ' Each folder delete has its own Try, so an error, or a cancel in one of the AllDialogs
            ' prompts, skips only that folder. The bar advances only once for the whole step.
            Try
                ';Phocaz Logs

                Dim phocazLogs As String = (AppPath & "\Phocaz\Logs")

                ' Temp Files

                Dim tempView As String = (LocalAppPath & "\Temp\Bentley\View")
                Dim tempORD As String = (LocalAppPath & "\Temp\Bentley\OpenRoadsDesigner")
                Dim tempMELTARA As String = (LocalAppPath & "\Temp\Bentley\OpenBridgeModeler")
                Dim tempMicro As String = (LocalAppPath & "\Temp\Bentley\MicroStation")
                Dim tempCIFSchema As String = (LocalAppPath & "\Temp\CIFSchema")
                Dim tempSUDA As String = (LocalAppPath & "\Temp\Bentley\SUDA")
                Dim tempSUE As String = (LocalAppPath & "\Temp\Bentley\SUE")
                Dim AppSUDA As String = (LocalAppPath & "\Bentley\SUDA")
                Dim AppSUE As String = (LocalAppPath & "\Bentley\SUE")
                Dim tempProStructures As String = (LocalAppPath & "\Temp\Bentley\ProStructures")

                ' View Folders
                Dim dirviewString As String = (LocalAppPath & "\Bentley\View\24.0.0\")
                ' Recycling the whole 24.0.0 folder also takes its prefs subfolder, so any
                ' preference file that stage two could not remove goes to the recycle bin here
                ' along with the rest of the settings.
                If My.Computer.FileSystem.DirectoryExists(dirviewString) Then
                    Try
                        My.Computer.FileSystem.DeleteDirectory(dirviewString, UIOption.AllDialogs, RecycleOption.SendToRecycleBin, UICancelOption.ThrowException)
                    Catch ex As Exception
                        Console.WriteLine(ex.ToString)
                    End Try
                End If

                ' MicroStation Folders
                Dim dirMicroString As String = (LocalAppPath & "\Bentley\MicroStation\24.0.0\")
                If My.Computer.FileSystem.DirectoryExists(dirMicroString) Then
                    Try
                        My.Computer.FileSystem.DeleteDirectory(dirMicroString, UIOption.AllDialogs, RecycleOption.SendToRecycleBin, UICancelOption.ThrowException)
                    Catch ex As Exception
                        Console.WriteLine(ex.ToString)
                    End Try
                End If

                ' Open Roads Designer Folders
                Dim dirORDString As String = (LocalAppPath & "\Bentley\OpenRoadsDesigner\24.0.0\")
                If My.Computer.FileSystem.DirectoryExists(dirORDString) Then
                    Try
                        My.Computer.FileSystem.DeleteDirectory(dirORDString, UIOption.AllDialogs, RecycleOption.SendToRecycleBin, UICancelOption.ThrowException)
                    Catch ex As Exception
                        Console.WriteLine(ex.ToString)
                    End Try
                End If

                ' Open Bridge Modeler Folders
                Dim dirMELTARAString As String = (LocalAppPath & "\Bentley\OpenBridgeModeler\24.0.0\")
                If My.Computer.FileSystem.DirectoryExists(dirMELTARAString) Then
                    Try
                        My.Computer.FileSystem.DeleteDirectory(dirMELTARAString, UIOption.AllDialogs, RecycleOption.SendToRecycleBin, UICancelOption.ThrowException)
                    Catch ex As Exception
                        Console.WriteLine(ex.ToString)
                    End Try
                End If

                ' Open Bridge Modeler Folders Remove other 24.0.0 folder
                Dim dirMELTARAString24 As String = (LocalAppPath & "\Bentley\OpenBridgeModeler\24.0.0_1\")
                ' The _1 folder sits beside the plain 24.0.0 folder rather than inside it, so
                ' recycling the plain folder does not reach it and it needs its own check and
                ' delete.
                If My.Computer.FileSystem.DirectoryExists(dirMELTARAString24) Then
                    Try
                        My.Computer.FileSystem.DeleteDirectory(dirMELTARAString24, UIOption.AllDialogs, RecycleOption.SendToRecycleBin, UICancelOption.ThrowException)
                    Catch ex As Exception
                        Console.WriteLine(ex.ToString)
                    End Try
                End If
                ' Open Bridge Designer Folders
                Dim dirOBDString As String = (LocalAppPath & "\Bentley\OpenBridgeDesigner\24.0.0\")
                If My.Computer.FileSystem.DirectoryExists(dirOBDString) Then
                    Try
                        My.Computer.FileSystem.DeleteDirectory(dirOBDString, UIOption.AllDialogs, RecycleOption.SendToRecycleBin, UICancelOption.ThrowException)
                    Catch ex As Exception
                        Console.WriteLine(ex.ToString)
                    End Try
                End If

                ' Pro Structures Folders
                Dim dirPROString As String = (LocalAppPath & "\Bentley\ProStructures\24.0.0\")
                If My.Computer.FileSystem.DirectoryExists(dirPROString) Then
                    Try
                        My.Computer.FileSystem.DeleteDirectory(dirPROString, UIOption.AllDialogs, RecycleOption.SendToRecycleBin, UICancelOption.ThrowException)
                    Catch ex As Exception
                        Console.WriteLine(ex.ToString)
                    End Try
                End If

                ' Remove Phocaz Logs
                If My.Computer.FileSystem.DirectoryExists(phocazLogs) Then
                    Try
                        My.Computer.FileSystem.DeleteDirectory(phocazLogs, UIOption.AllDialogs, RecycleOption.SendToRecycleBin, UICancelOption.ThrowException)
                    Catch ex As Exception
                        Console.WriteLine(ex.ToString)
                    End Try
                End If

                ' Remove tempView
                If My.Computer.FileSystem.DirectoryExists(tempView) Then
                    Try
                        My.Computer.FileSystem.DeleteDirectory(tempView, UIOption.AllDialogs, RecycleOption.SendToRecycleBin, UICancelOption.ThrowException)
                    Catch ex As Exception
                        Console.WriteLine(ex.ToString)
                    End Try

                End If

                ' Remove tempORD
                If My.Computer.FileSystem.DirectoryExists(tempORD) Then
                    Try
                        My.Computer.FileSystem.DeleteDirectory(tempORD, UIOption.AllDialogs, RecycleOption.SendToRecycleBin, UICancelOption.ThrowException)
                    Catch ex As Exception
                        Console.WriteLine(ex.ToString)
                    End Try
                End If

                '  Remove tempMELTARA
                If My.Computer.FileSystem.DirectoryExists(tempMELTARA) Then
                    Try
                        My.Computer.FileSystem.DeleteDirectory(tempMELTARA, UIOption.AllDialogs, RecycleOption.SendToRecycleBin, UICancelOption.ThrowException)
                    Catch ex As Exception
                        Console.WriteLine(ex.ToString)
                    End Try
                End If

                ' Remove tempMicro
                If My.Computer.FileSystem.DirectoryExists(tempMicro) Then
                    Try
                        My.Computer.FileSystem.DeleteDirectory(tempMicro, UIOption.AllDialogs, RecycleOption.SendToRecycleBin, UICancelOption.ThrowException)
                    Catch ex As Exception
                        Console.WriteLine(ex.ToString)
                    End Try
                End If

                ' Remove tempCIFSchema
                If My.Computer.FileSystem.DirectoryExists(tempCIFSchema) Then
                    Try
                        My.Computer.FileSystem.DeleteDirectory(tempCIFSchema, UIOption.AllDialogs, RecycleOption.SendToRecycleBin, UICancelOption.ThrowException)
                    Catch ex As Exception
                        Console.WriteLine(ex.ToString)
                    End Try
                End If

                ' Remove tempSUDA
                If My.Computer.FileSystem.DirectoryExists(tempSUDA) Then
                    Try
                        My.Computer.FileSystem.DeleteDirectory(tempSUDA, UIOption.AllDialogs, RecycleOption.SendToRecycleBin, UICancelOption.ThrowException)
                    Catch ex As Exception
                        Console.WriteLine(ex.ToString)
                    End Try
                End If

                ' Remove tempSUE
                If My.Computer.FileSystem.DirectoryExists(tempSUE) Then
                    Try
                        My.Computer.FileSystem.DeleteDirectory(tempSUE, UIOption.AllDialogs, RecycleOption.SendToRecycleBin, UICancelOption.ThrowException)
                    Catch ex As Exception
                        Console.WriteLine(ex.ToString)
                    End Try
                End If

                ' Remove AppSUDA
                If My.Computer.FileSystem.DirectoryExists(AppSUDA) Then
                    ' AppSUDA and AppSUE are the parents of the SUDA and SUE 24.0 folders that
                    ' stage four deletes, so this recycles every version folder beneath them, not
                    ' just that one.
                    Try
                        My.Computer.FileSystem.DeleteDirectory(AppSUDA, UIOption.AllDialogs, RecycleOption.SendToRecycleBin, UICancelOption.ThrowException)
                    Catch ex As Exception
                        Console.WriteLine(ex.ToString)
                    End Try
                End If

                ' Remove AppSUE
                If My.Computer.FileSystem.DirectoryExists(AppSUE) Then
                    Try
                        My.Computer.FileSystem.DeleteDirectory(AppSUE, UIOption.AllDialogs, RecycleOption.SendToRecycleBin, UICancelOption.ThrowException)
                    Catch ex As Exception
                        Console.WriteLine(ex.ToString)
                    End Try
                End If

                ' Remove tempProStructures
                If My.Computer.FileSystem.DirectoryExists(tempProStructures) Then
                    Try
                        My.Computer.FileSystem.DeleteDirectory(tempProStructures, UIOption.AllDialogs, RecycleOption.SendToRecycleBin, UICancelOption.ThrowException)
                    Catch ex As Exception
                        Console.WriteLine(ex.ToString)
                    End Try
                End If

            Catch ex As Exception
                Console.WriteLine(ex.ToString)
            Finally
                ProgressBar1.PerformStep()
            End Try

            ' The completion message is shown only when stage six was selected; when only other
            ' stages run, the form closes without a message.
            MsgBox("Operation Complete", MsgBoxStyle.Information)
        End If

        ' Runs on every click, whichever boxes are checked. If stage six recycled the 24.0.0
        ' folder this file is gone and the move is skipped, so it only happens when that stage was
        ' off or its folder delete was cancelled or failed.
        If File.Exists(LocalAppPath & "\Bentley\OpenRoadsDesigner\24.0.0\OpenRoads_Imperial.explorer-settings.xml") Then

            ' Move the origional Explorer Setting File to clear out ORD from taking over all browser connections set using ORD
            My.Computer.FileSystem.MoveFile(LocalAppPath & "\Bentley\OpenRoadsDesigner\24.0.0\OpenRoads_Imperial.explorer-settings.xml", LocalAppPath & "\Bentley\OpenRoadsDesigner\24.0.0\prefs\OpenRoads_Imperial.explorer-settings.xml", UIOption.AllDialogs, UICancelOption.ThrowException)

        End If

        ' Close runs even when no box was checked, so clicking with nothing selected only performs
        ' the settings-file move above and then closes the form.
        Close()

    End Sub

    ''' <summary>
    ''' Speaks a farewell for two specific Windows user names and then ends the program. Speak is
    ''' synchronous, so the speech finishes before End runs. End stops the process at once, without
    ''' raising FormClosing or FormClosed.
    ''' </summary>
    Private Sub CmdExit_Click(sender As Object, e As EventArgs) Handles cmdExit.Click

        If Environment.UserName = "jordan.lee@mail.example" Then
            Dim tts As New SpeechSynthesizer
            tts.SelectVoiceByHints(VoiceGender.Female)
            tts.Speak("Have a WONDERFUL day Jordan")
        ElseIf Environment.UserName = "ab123cd" Then
            Dim tts As New SpeechSynthesizer
            tts.SelectVoiceByHints(VoiceGender.Female)
            tts.Speak("Goodbye Sam")
        End If

        End

    End Sub

    ''' <summary>
    ''' If(…, 0, 1) yields an Integer that VB converts to Boolean: 0 becomes False and 1 becomes
    ''' True, so each box flips. Example: checked, unchecked, checked, unchecked become unchecked,
    ''' checked, unchecked, checked.
    ''' </summary>
    Private Sub cmdClear_Click(sender As Object, e As EventArgs) Handles cmdClear.Click
        'Select Inversion, Toggle all the check status
        CheckBox1.Checked = If(CheckBox1.Checked, 0, 1)
        CheckBox2.Checked = If(CheckBox2.Checked, 0, 1)
        CheckBox4.Checked = If(CheckBox4.Checked, 0, 1)
        CheckBox6.Checked = If(CheckBox6.Checked, 0, 1)

    End Sub
    ''' <summary>
    ''' Raised when the user presses F1 on the form. The address is built from the raw organization
    ''' variable, so that value has to end in a separator, and its backslashes are kept as they are.
    ''' If the variable is unset, Nothing concatenates as empty and the address has no folder part;
    ''' Explorer is given the finished address as its argument.
    ''' </summary>
    Private Sub FrmSuperScrubORD_HelpRequested(sender As Object, hlpevent As System.Windows.Forms.HelpEventArgs) Handles Me.HelpRequested

        Dim sOrg_Path = Environment.GetEnvironmentVariable("PELTELIN_ORGANIZATION_2024")
        Dim helpLocation As String
        helpLocation = "file:///" & sOrg_Path & "PELTELIN/Apps/WorkspaceDoctor/WorkspaceDoctor.htm"
        Process.Start("explorer.exe", helpLocation)

    End Sub

    Private Sub cmdSelectAll_Click(sender As Object, e As EventArgs) Handles cmdSelectAll.Click
        CheckBox1.Checked = True
        CheckBox2.Checked = True
        CheckBox4.Checked = True
        CheckBox6.Checked = True

    End Sub

    Private Sub cmdSelectNone_Click(sender As Object, e As EventArgs) Handles cmdSelectNone.Click
        CheckBox1.Checked = False
        CheckBox2.Checked = False
        CheckBox4.Checked = False
        CheckBox6.Checked = False

    End Sub

    ''' <summary>
    ''' In this custom format "/" and ":" are replaced by the current culture's date and time
    ''' separators. "hh" is the 12-hour clock with no AM/PM marker, so 14:05:09 shows as 02:05:09.
    ''' How often the label refreshes depends on Timer1's Interval.
    ''' </summary>
    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick
        Label7.Text = DateTime.Now.ToString("MM/dd/yyyy - hh:mm:ss")

    End Sub

    ''' <summary>
    ''' Reads the organization variable fresh instead of using TextBox1. A process receives its
    ''' environment when it starts, so a change made to the variable after launch is not seen until
    ''' the program is restarted.
    ''' </summary>
    Private Sub CmdOpenOrg_Click(sender As Object, e As EventArgs) Handles CmdOpenOrg.Click

        Dim sOrg_Path = Environment.GetEnvironmentVariable("PELTELIN_ORGANIZATION_2024")
        System.Diagnostics.Process.Start("Explorer.exe", sOrg_Path)

    End Sub

    ''' <summary>
    ''' Same approach as the organization button, for the worksets variable: it is read from the
    ''' environment at click time and passed to Explorer as the folder to open.
    ''' </summary>
    Private Sub CmdOpenWS_Click(sender As Object, e As EventArgs) Handles CmdOpenWS.Click

        Dim sWS_Path = Environment.GetEnvironmentVariable("PELTELIN_WORKSETS_2024")
        System.Diagnostics.Process.Start("Explorer.exe", sWS_Path)

    End Sub

    ''' <summary>
    ''' Configure Workspace. The same per-user 24.0.0 folders as step 4 are recycled first, and only
    ''' then are the ConfigurationSetup.cfg files edited. Each folder delete has its own Try, so a
    ''' cancelled delete dialog or a locked file skips only that folder. Without the organization
    ''' variable no cfg file is touched.
    ''' </summary>
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click

        ' Only the local profile path is needed here. This handler recycles the same 24.0.0
        ' settings folders as the clean button's last stage, but none of its temp, SUDA, SUE or
        ' log folders.
        Dim LocalAppPath = Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData)


        ' View Folders
        Dim dirviewString As String = (LocalAppPath & "\Bentley\View\24.0.0\")
        If My.Computer.FileSystem.DirectoryExists(dirviewString) Then
            Try
                My.Computer.FileSystem.DeleteDirectory(dirviewString, UIOption.AllDialogs, RecycleOption.SendToRecycleBin, UICancelOption.ThrowException)
            Catch ex As Exception
                Console.WriteLine(ex.ToString)
            End Try
        End If

        ' MicroStation Folders
        Dim dirMicroString As String = (LocalAppPath & "\Bentley\MicroStation\24.0.0\")
        If My.Computer.FileSystem.DirectoryExists(dirMicroString) Then
            Try
                My.Computer.FileSystem.DeleteDirectory(dirMicroString, UIOption.AllDialogs, RecycleOption.SendToRecycleBin, UICancelOption.ThrowException)
            Catch ex As Exception
                Console.WriteLine(ex.ToString)
            End Try
        End If

        ' Open Roads Designer Folders
        Dim dirORDString As String = (LocalAppPath & "\Bentley\OpenRoadsDesigner\24.0.0\")
        If My.Computer.FileSystem.DirectoryExists(dirORDString) Then
            Try
                My.Computer.FileSystem.DeleteDirectory(dirORDString, UIOption.AllDialogs, RecycleOption.SendToRecycleBin, UICancelOption.ThrowException)
            Catch ex As Exception
                Console.WriteLine(ex.ToString)
            End Try
        End If

        ' Open Bridge Modeler Folders
        Dim dirMELTARAString As String = (LocalAppPath & "\Bentley\OpenBridgeModeler\24.0.0\")
        If My.Computer.FileSystem.DirectoryExists(dirMELTARAString) Then
            Try
                My.Computer.FileSystem.DeleteDirectory(dirMELTARAString, UIOption.AllDialogs, RecycleOption.SendToRecycleBin, UICancelOption.ThrowException)
            Catch ex As Exception
                Console.WriteLine(ex.ToString)
            End Try
        End If

        ' Remove other MELTARA "24.0.0_1" folder
        Dim dirMELTARAString24 As String = (LocalAppPath & "\Bentley\OpenBridgeModeler\24.0.0_1\")
        If My.Computer.FileSystem.DirectoryExists(dirMELTARAString24) Then
            Try
                My.Computer.FileSystem.DeleteDirectory(dirMELTARAString24, UIOption.AllDialogs, RecycleOption.SendToRecycleBin, UICancelOption.ThrowException)
            Catch ex As Exception
                Console.WriteLine(ex.ToString)
            End Try
        End If

        ' Open Bridge Designer Folders
        Dim dirOBDString As String = (LocalAppPath & "\Bentley\OpenBridgeDesigner\24.0.0\")
        If My.Computer.FileSystem.DirectoryExists(dirOBDString) Then
            Try
                My.Computer.FileSystem.DeleteDirectory(dirOBDString, UIOption.AllDialogs, RecycleOption.SendToRecycleBin, UICancelOption.ThrowException)
            Catch ex As Exception
                Console.WriteLine(ex.ToString)
            End Try
        End If

        ' Pro Structures Folders
        Dim dirPROString As String = (LocalAppPath & "\Bentley\ProStructures\24.0.0\")
        If My.Computer.FileSystem.DirectoryExists(dirPROString) Then
            Try
                My.Computer.FileSystem.DeleteDirectory(dirPROString, UIOption.AllDialogs, RecycleOption.SendToRecycleBin, UICancelOption.ThrowException)
            Catch ex As Exception
                Console.WriteLine(ex.ToString)
            End Try
        End If


        ' Set Orginization Sub System Variable
        If String.IsNullOrEmpty(Environment.GetEnvironmentVariable("PELTELIN_ORGANIZATION_2024")) Then Exit Sub
        Dim sOrgPathVar = Replace(Environment.GetEnvironmentVariable("PELTELIN_ORGANIZATION_2024"), "\", "/", 1)
        ' VB Replace with start 1 replaces every match and is case-sensitive by default. Example:
        ' "C:\CAD\PELTELIN\Organization-Civil\" becomes "C:/CAD/PELTELIN/Organization-Civil/" and
        ' then "C:/CAD/PELTELIN/". The segment is removed only when it ends in a separator and
        ' matches this exact casing.
        sOrgPathVar = Replace(sOrgPathVar, "Organization-Civil/", "", 1)

        ' Check for Previous View "ConfigurationSetup.cfg"
        Dim CP_View_cfg_FilePath As String = My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Bentley\View\{9AF31E1E-EF4F-3764-AE40-03774211E590}", "ConfigurationPath", Nothing) & "ConfigurationSetup.cfg"
        ' Configuration.Cfg Read / Write
        If File.Exists(CP_View_cfg_FilePath) Then
            ' The org path is written after the key, then a line break and the "#%%" marker.
            ' Whatever value followed the "=" now sits on a "#%%" line, and the filter below drops
            ' it. Example: "_USTN_CUSTOM_CONFIGURATION=D:/Old/" becomes
            ' "_USTN_CUSTOM_CONFIGURATION=C:/CAD/PELTELIN/" followed by "#%%D:/Old/", and that
            ' second line is removed. String.Replace rewrites every occurrence of the key. Any
            ' line that already contained "#%%" is dropped too.
            File.WriteAllText(CP_View_cfg_FilePath, File.ReadAllText(CP_View_cfg_FilePath).Replace("_USTN_CUSTOM_CONFIGURATION=", "_USTN_CUSTOM_CONFIGURATION=" & sOrgPathVar & vbCrLf & "#%%"))
            ' Second pass: the file just written is read back line by line, and every line
            ' containing "#%%" is left out, which removes the displaced old value. AppendLine ends
            ' each kept line with Environment.NewLine, so the rewritten file always ends in a line
            ' break.
            Dim sb As New System.Text.StringBuilder
            Dim line As String
            Dim sw As StreamWriter
            ' End Using closes the reader before the writer opens the same path. A writer opened
            ' while the reader still held the file would fail with a sharing error.
            Using sr As New StreamReader(CP_View_cfg_FilePath)

                While Not sr.EndOfStream
                    line = sr.ReadLine
                    If Not line.Contains("#%%") Then
                        sb.AppendLine(line)
                    End If

                End While
            End Using

            ' StreamWriter(path) truncates the file and writes UTF-8 without a byte-order mark.
            ' The whole filtered text is written in one call and the file is closed right after.
            sw = New StreamWriter(CP_View_cfg_FilePath)
            sw.Write(sb.ToString)
            sw.Close()

        End If

        ' MicroStation
        ' Check for Previous MicroStation "Configuration.cfg"
        Dim CP_MS_ConfigPath As String = My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Bentley\MicroStation\{B7DEF9B8-26A3-3844-908C-1B245F257B09}", "ConfigurationPath", Nothing)

        ' ConfigurationPath has to end in a backslash for the plain concatenation below to form a
        ' valid file path. If the registry value is missing, Nothing joined to the file name
        ' leaves a bare relative name, which File.Exists looks for in the current directory.
        Dim MS_ConfigPath As String
        MS_ConfigPath = (CP_MS_ConfigPath)
        Dim MS_cfg_FilePath As String
        MS_cfg_FilePath = MS_ConfigPath + "ConfigurationSetup.cfg"
        If File.Exists(MS_cfg_FilePath) Then

            ' The file is read once into Txtinfile, and both If tests below use that snapshot, so
            ' exactly one of the two rewrites runs even though the first one changes the file.
            Dim Txtinfile = File.ReadAllText(CP_MS_ConfigPath & "ConfigurationSetup.cfg")
            Dim Txtsearch As String = "PELTELIN_MSTN_APP"
            ' Marker branch: the search only matches the %ifdef line followed by CRLF and the key,
            ' so only the key inside the block changes and other lines with the key stay as they
            ' are. Example: that pair with value D:/Old/ gets the org path, plus a "#%%D:/Old/"
            ' line that the filter below drops.
            If Txtinfile.Contains(Txtsearch) Then
                File.WriteAllText(CP_MS_ConfigPath & "ConfigurationSetup.cfg", File.ReadAllText(CP_MS_ConfigPath & "ConfigurationSetup.cfg").Replace("%ifdef PELTELIN_MSTN_APP" & vbCrLf & "_USTN_CUSTOM_CONFIGURATION=", "%ifdef PELTELIN_MSTN_APP" & vbCrLf & "_USTN_CUSTOM_CONFIGURATION=" & sOrgPathVar & vbCrLf & "#%%"))

            End If

            If Not Txtinfile.Contains(Txtsearch) Then
                ' Without the marker, every key is left with an empty value and a new %ifdef block
                ' is added below it. The old value ends up after "%endif # ", where # starts a
                ' comment. Example: "_USTN_CUSTOM_CONFIGURATION=D:/Old/" becomes the bare key, a
                ' blank line, "%ifdef PELTELIN_MSTN_APP", the key set to the org path, and "%endif
                ' # D:/Old/". The next click takes the marker branch above.
                File.WriteAllText(CP_MS_ConfigPath & "ConfigurationSetup.cfg", File.ReadAllText(CP_MS_ConfigPath & "ConfigurationSetup.cfg").Replace("_USTN_CUSTOM_CONFIGURATION=", "_USTN_CUSTOM_CONFIGURATION=" & vbCrLf & vbCrLf & "%ifdef PELTELIN_MSTN_APP" & vbCrLf & "_USTN_CUSTOM_CONFIGURATION=" & sOrgPathVar & vbCrLf & "%endif # "))
            End If

            ' Same "#%%" filter as for the View file. The new-block branch writes no "#%%", so
            ' after that branch the filter only drops lines that already contained it.
            Dim sb As New System.Text.StringBuilder
            Dim line As String
            Dim sw As StreamWriter
            Using sr As New StreamReader(CP_MS_ConfigPath & "ConfigurationSetup.cfg")

                While Not sr.EndOfStream
                    line = sr.ReadLine
                    If Not line.Contains("#%%") Then
                        sb.AppendLine(line)
                    End If
                End While
            End Using

            sw = New StreamWriter(CP_MS_ConfigPath & "ConfigurationSetup.cfg")
            sw.Write(sb.ToString())
            sw.Close()

        End If


        ' Set Orginization Sub System Variable
        ' OpenRoads Designer
        Dim CP_ORD_ConfigPath As String = My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Bentley\OpenRoadsDesigner\{C74F3DF2-8660-3472-8A61-ADB2D696C8DF}", "ConfigurationPath", Nothing)

        Dim ORD_ConfigPath As String
        ORD_ConfigPath = (CP_ORD_ConfigPath)
        Dim ORD_cfg_FilePath As String
        ORD_cfg_FilePath = ORD_ConfigPath + "ConfigurationSetup.cfg"


        ' Same two-branch edit as the MicroStation file, keyed on this application's own marker. A
        ' file configured once keeps a single block, and later clicks update the value inside it.
        If File.Exists(ORD_cfg_FilePath) Then
            Dim Txtinfile = File.ReadAllText(CP_ORD_ConfigPath & "ConfigurationSetup.cfg")
            Dim Txtsearch As String = "PELTELIN_ORD_APP"
            If Txtinfile.Contains(Txtsearch) Then
                File.WriteAllText(CP_ORD_ConfigPath & "ConfigurationSetup.cfg", File.ReadAllText(CP_ORD_ConfigPath & "ConfigurationSetup.cfg").Replace("%ifdef PELTELIN_ORD_APP" & vbCrLf & "_USTN_CUSTOM_CONFIGURATION=", "%ifdef PELTELIN_ORD_APP" & vbCrLf & "_USTN_CUSTOM_CONFIGURATION=" & sOrgPathVar & vbCrLf & "#%%"))
            End If

            If Not Txtinfile.Contains(Txtsearch) Then
                File.WriteAllText(CP_ORD_ConfigPath & "ConfigurationSetup.cfg", File.ReadAllText(CP_ORD_ConfigPath & "ConfigurationSetup.cfg").Replace("_USTN_CUSTOM_CONFIGURATION=", "_USTN_CUSTOM_CONFIGURATION=" & vbCrLf & vbCrLf & "%ifdef PELTELIN_ORD_APP" & vbCrLf & "_USTN_CUSTOM_CONFIGURATION=" & sOrgPathVar & vbCrLf & "%endif # "))
            End If

            Dim sb As New System.Text.StringBuilder
            Dim line As String
            Dim sw As StreamWriter
            Using sr As New StreamReader(CP_ORD_ConfigPath & "ConfigurationSetup.cfg")

                While Not sr.EndOfStream
                    line = sr.ReadLine
                    If Not line.Contains("#%%") Then
                        sb.AppendLine(line)
                    End If
                End While
            End Using

            sw = New StreamWriter(CP_ORD_ConfigPath & "ConfigurationSetup.cfg")
            sw.Write(sb.ToString())
            sw.Close()

        End If

        ' Set Orginization Sub System Variable
        ' Open Bridge Modeler
        Dim CP_MELTARA_ConfigPath As String = My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Bentley\OpenBridgeModeler\{E92D7992-7970-31A8-B535-E0DC8697F2FC}", "ConfigurationPath", Nothing)
        Dim MELTARA_ConfigPath As String
        MELTARA_ConfigPath = (CP_MELTARA_ConfigPath)

        Dim MELTARA_cfg_FilePath As String
        MELTARA_cfg_FilePath = MELTARA_ConfigPath + "ConfigurationSetup.cfg"

        If File.Exists(MELTARA_cfg_FilePath) Then

            ' Same marker logic again for the MELTARA file, with its own marker string, followed
            ' by the same read-back filter.
            Dim Txtinfile = File.ReadAllText(CP_MELTARA_ConfigPath & "ConfigurationSetup.cfg")
            Dim Txtsearch As String = "PELTELIN_MELTARA_APP"
            If Txtinfile.Contains(Txtsearch) Then
                File.WriteAllText(CP_MELTARA_ConfigPath & "ConfigurationSetup.cfg", File.ReadAllText(CP_MELTARA_ConfigPath & "ConfigurationSetup.cfg").Replace("%ifdef PELTELIN_MELTARA_APP" & vbCrLf & "_USTN_CUSTOM_CONFIGURATION=", "%ifdef PELTELIN_MELTARA_APP" & vbCrLf & "_USTN_CUSTOM_CONFIGURATION=" & sOrgPathVar & vbCrLf & "#%%"))
            End If

            If Not Txtinfile.Contains(Txtsearch) Then
                File.WriteAllText(CP_MELTARA_ConfigPath & "ConfigurationSetup.cfg", File.ReadAllText(CP_MELTARA_ConfigPath & "ConfigurationSetup.cfg").Replace("_USTN_CUSTOM_CONFIGURATION=", "_USTN_CUSTOM_CONFIGURATION=" & vbCrLf & vbCrLf & "%ifdef PELTELIN_MELTARA_APP" & vbCrLf & "_USTN_CUSTOM_CONFIGURATION=" & sOrgPathVar & vbCrLf & "%endif # "))
            End If

            Dim sb As New System.Text.StringBuilder
            Dim line As String
            Dim sw As StreamWriter
            Using sr As New StreamReader(CP_MELTARA_ConfigPath & "ConfigurationSetup.cfg")

                While Not sr.EndOfStream
                    line = sr.ReadLine
                    If Not line.Contains("#%%") Then
                        sb.AppendLine(line)
                    End If
                End While
            End Using

            sw = New StreamWriter(CP_MELTARA_ConfigPath & "ConfigurationSetup.cfg")
            sw.Write(sb.ToString())
            sw.Close()

        End If

        ' Set Orginization Sub System Variable
        ' Open Bridge Designer
        Dim CP_OBD_ConfigPath As String = My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Bentley\OpenBridgeModelerOBD\{291CCFD9-3BA7-3A1E-AAAC-A1112CCCC8A8}", "ConfigurationPath", Nothing)
        Dim OBD_ConfigPath As String
        OBD_ConfigPath = (CP_OBD_ConfigPath)

        Dim OBD_cfg_FilePath As String
        OBD_cfg_FilePath = OBD_ConfigPath + "ConfigurationSetup.cfg"

        ' Like the View file, this one is edited without a marker: every key gets the org path and
        ' its old value moves to a "#%%" line that the filter removes. Repeated clicks therefore
        ' just overwrite the value.
        If File.Exists(OBD_cfg_FilePath) Then

            File.WriteAllText(CP_OBD_ConfigPath & "ConfigurationSetup.cfg", File.ReadAllText(CP_OBD_ConfigPath & "ConfigurationSetup.cfg").Replace("_USTN_CUSTOM_CONFIGURATION=", "_USTN_CUSTOM_CONFIGURATION=" & sOrgPathVar & vbCrLf & "#%%"))


            Dim sb As New System.Text.StringBuilder
            Dim line As String
            Dim sw As StreamWriter
            Using sr As New StreamReader(CP_OBD_ConfigPath & "ConfigurationSetup.cfg")

                While Not sr.EndOfStream
                    line = sr.ReadLine
                    If Not line.Contains("#%%") Then
                        sb.AppendLine(line)
                    End If
                End While
            End Using

            sw = New StreamWriter(CP_OBD_ConfigPath & "ConfigurationSetup.cfg")
            sw.Write(sb.ToString())
            sw.Close()

        End If

        ' Set Orginization Sub System Variable
        ' Pro Structures
        Dim CP_PRO_ConfigPath As String = My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Bentley\ProStructures\{E4E19DEB-7A34-4BAC-960F-D80DB7F8B6B3}", "ConfigurationPath", Nothing)
        Dim PRO_ConfigPath As String
        PRO_ConfigPath = (CP_PRO_ConfigPath)

        Dim PRO_cfg_FilePath As String
        PRO_cfg_FilePath = PRO_ConfigPath + "ConfigurationSetup.cfg"
        If File.Exists(PRO_cfg_FilePath) Then

            Dim Txtinfile = File.ReadAllText(CP_PRO_ConfigPath & "ConfigurationSetup.cfg")
            Dim Txtsearch As String = "PELTELIN_MELTARA_APP"
            If Txtinfile.Contains(Txtsearch) Then
                File.WriteAllText(CP_PRO_ConfigPath & "ConfigurationSetup.cfg", File.ReadAllText(CP_PRO_ConfigPath & "ConfigurationSetup.cfg").Replace("%ifdef PELTELIN_MELTARA_APP" & vbCrLf & "_USTN_CUSTOM_CONFIGURATION=", "%ifdef PELTELIN_MELTARA_APP" & vbCrLf & "_USTN_CUSTOM_CONFIGURATION=" & sOrgPathVar & vbCrLf & "#%%"))
            End If

            If Not Txtinfile.Contains(Txtsearch) Then
                File.WriteAllText(CP_PRO_ConfigPath & "ConfigurationSetup.cfg", File.ReadAllText(CP_PRO_ConfigPath & "ConfigurationSetup.cfg").Replace("_USTN_CUSTOM_CONFIGURATION=", "_USTN_CUSTOM_CONFIGURATION=" & vbCrLf & vbCrLf & "%ifdef PELTELIN_MELTARA_APP" & vbCrLf & "_USTN_CUSTOM_CONFIGURATION=" & sOrgPathVar & vbCrLf & "%endif # "))
            End If

            Dim sb As New System.Text.StringBuilder
            Dim line As String
            Dim sw As StreamWriter
            Using sr As New StreamReader(CP_PRO_ConfigPath & "ConfigurationSetup.cfg")

                While Not sr.EndOfStream
                    line = sr.ReadLine
                    If Not line.Contains("#%%") Then
                        sb.AppendLine(line)

                    End If
                End While
            End Using

            sw = New StreamWriter(CP_PRO_ConfigPath & "ConfigurationSetup.cfg")
            sw.Write(sb.ToString())
            sw.Close()
        End If
        ' Shown whenever the organization variable was set. A cfg file that does not exist is
        ' skipped without notice, so this message appears even when no file was edited.
        MsgBox("Configuration is Complete")
    End Sub

    ''' <summary>
    ''' Hands the version page address to Process.Start to open it; nothing on the form changes.
    ''' </summary>
    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        Dim x As String
        x = "https://www.peltelin.gov/cadd/main/version/currentversions.shtm"

        Process.Start(x)
    End Sub

End Class
