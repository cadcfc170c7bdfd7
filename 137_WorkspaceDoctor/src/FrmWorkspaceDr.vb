' Windows Forms utility that reports installed product versions and two workspace environment
' variables, and resets per-user application state. On load it reads version values from fixed
' registry keys and the two variables into text boxes, then starts a timer that drives a clock
' label. The clean-all handler has two phases, each gated by a check box: it kills named
' processes, then sends preference files and cache folders to the Recycle Bin, advancing a
' progress bar as it goes. A separate handler deletes per-user preference folders and then
' rewrites each product's ConfigurationSetup.cfg so its custom configuration key points at a path
' derived from the organization variable. No field carries data between handlers: each handler
' reads the registry, the environment and the controls afresh.
Imports System.IO
Imports System.Text
Imports System.Environment
Imports System
Imports System.ComponentModel
Imports Microsoft.VisualBasic.FileIO


Imports System.Speech
Imports System.Speech.Recognition
Imports System.Speech.Synthesis

''' <summary>
''' Every handler reads its inputs from the controls, the registry or the environment when it runs,
''' so handlers can fire in any order.
''' </summary>
Public Class FrmWorkspaceDr

  Dim WithEvents Reg As SpeechRecognitionEngine

  ''' <summary>
  ''' Versions and variables are filled in before the timer starts, so the clock label keeps its
  ''' designer text until the first tick.
  ''' </summary>
  Private Sub FrmWorkspaceDr_Load(sender As Object, e As EventArgs) Handles MyBase.Load
    GetVersions()
    GetSysVar()
    GetTimer1.Enabled = True
  End Sub

  ''' <summary>
  ''' Each variable is read twice, once for the test and once for the value shown.
  ''' </summary>
  Private Sub GetSysVar()

    ' VB's string = treats Nothing as equal to "", so an unset variable and a variable set to an
    ' empty string both show the placeholder text.
    TextBox1.Text = If(Environment.GetEnvironmentVariable("PELTELIN_ORGANIZATION_2024") = "", "Variable is not set", Environment.GetEnvironmentVariable("PELTELIN_ORGANIZATION_2024"))
    TextBox2.Text = If(Environment.GetEnvironmentVariable("PELTELIN_WORKSETS_2024") = "", "Variable is not set", Environment.GetEnvironmentVariable("PELTELIN_WORKSETS_2024"))

  End Sub
  ''' <summary>
  ''' Each block reads the same registry value twice, once to test it and once to display it, with
  ''' Nothing as the default. If the key or value is missing, Nothing compares equal to "" under
  ''' VB's loose comparison, and the text box is cleared instead of labelled.
  ''' </summary>
  Private Sub GetVersions()

    If My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Bentley\OpenRoadsDesigner\{C74F3DF2-8660-3472-8A61-ADB2D696C8DF}", "Version", Nothing) <> "" Then
      TxtORDVersion.Text = "ORD Version      =    " & My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Bentley\OpenRoadsDesigner\{C74F3DF2-8660-3472-8A61-ADB2D696C8DF}", "Version", Nothing)
    Else
      TxtORDVersion.Text = Nothing
    End If
    If My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Bentley\OpenBridgeModeler\{E92D7992-7970-31A8-B535-E0DC8697F2FC}", "Version", Nothing) <> "" Then
      TxtMELTARAVersion.Text = "MELTARA Version      =    " & My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Bentley\OpenBridgeModeler\{E92D7992-7970-31A8-B535-E0DC8697F2FC}", "Version", Nothing)
    Else
      TxtMELTARAVersion.Text = Nothing
    End If
    If My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Bentley\OpenBridgeDesigner\{2CF050DB-64B2-341E-9D5D-F439E0127950}", "Version", Nothing) <> "" Then
      TxtOBDVersion.Text = "OBD  Version      =    " & My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Bentley\OpenBridgeDesigner\{2CF050DB-64B2-341E-9D5D-F439E0127950}", "Version", Nothing)
    Else
      TxtOBDVersion.Text = Nothing
    End If
    If My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Bentley\MicroStation\{B7DEF9B8-26A3-3844-908C-1B245F257B09}", "Version", Nothing) <> "" Then
      txtMS.Text = "MS Version         =    " & My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Bentley\MicroStation\{B7DEF9B8-26A3-3844-908C-1B245F257B09}", "Version", Nothing)
    Else
      txtMS.Text = Nothing
    End If
    If My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Bentley\ProStructures\{E4E19DEB-7A34-4BAC-960F-D80DB7F8B6B3}", "Version", Nothing) <> "" Then
      TxtPro.Text = "ProStructures      =    " & My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Bentley\ProStructures\{E4E19DEB-7A34-4BAC-960F-D80DB7F8B6B3}", "Version", Nothing)
    Else
      TxtPro.Text = Nothing
    End If
    If My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Bentley\CONNECTIONClient\{FA95DCB2-7F5F-4B5C-AD0B-5E8B7E87A557}", "Version", Nothing) <> "" Then
      TxtCC.Text = "ConnectionClient   =   " & My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Bentley\CONNECTIONClient\{FA95DCB2-7F5F-4B5C-AD0B-5E8B7E87A557}", "Version", Nothing)
    Else
      TxtCC.Text = Nothing
    End If
    ' Unlike the blocks above there is no test here: & treats a missing value as empty, so the
    ' label still appears with nothing after the equals sign.
    txtPELTELIN.Text = "PELTELIN Version   =    " & My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\PELTELIN\PELTELIN_CONNECT_2024\", "RELEASE_VERSION", Nothing)
  End Sub
  ''' <summary>
  ''' Load enables the timer through this accessor; it returns the designer's Timer1 instance, so
  ''' enabling it starts the ticks handled in Timer1_Tick.
  ''' </summary>
  Private Function GetTimer1() As System.Windows.Forms.Timer
    Return Timer1
  End Function


  ''' <summary>
  ''' Two independent phases run in a fixed order, process kills and then file and folder removal,
  ''' each only when its check box is checked. If the second box is checked, the handler shows a
  ''' message and ends the process. Otherwise it closes the form with no message.
  ''' </summary>
  Private Sub CmdCleanAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCleanAll.Click

    With ProgressBar1
      .Visible = True
      .Minimum = 1
      .Value = 1
      ' The bar starts at 1 and each PerformStep adds 6. After all six kill steps it reads 1 + 6 ×
      ' 6 = 37, and after the five preference-file steps it reads 67. PerformStep stops at the
      ' designer's Maximum, so later steps cannot overflow it.
      .Step = 6
    End With

    ' CheckState value 1 is Checked; an indeterminate box (value 2) skips the phase just like an
    ' unchecked one.
    If CheckBox1.CheckState = 1 Then
      ' Style 0 is Regular, so the box label turns bold only the first time, which marks that
      ' phase as started.
      If CheckBox1.Font.Style = 0 Then CheckBox1.Font = New Font(FontFamily.GenericSansSerif, 8, FontStyle.Bold)
      ' Each process name has its own Try. If a kill fails, the remaining instances of that name
      ' are skipped, but the next name is still tried.
      Try
        Dim proc() As Process
        Dim proc1 As Process
        ' GetProcessesByName takes the name without ".exe" and returns an empty array when nothing
        ' matches. The loop then does nothing, and Finally still advances the bar.
        proc = Process.GetProcessesByName("BentleyView")
        For Each proc1 In proc
          ' Kill ends the process at once with no save prompt. When both boxes are checked, this
          ' phase finishes before any deletion, so the killed programs no longer hold the files
          ' removed below.
          proc1.Kill()
        Next proc1
      Catch err As Exception
        ' The exception is only written to standard output, which a windowed application does not
        ' show, so the user gets no indication of the failure.
        Console.WriteLine(err.ToString())
      Finally
        ' The step happens in Finally, so the bar advances by one step for each name whether or
        ' not anything was killed.
        ProgressBar1.PerformStep()
      End Try
      Try
        Dim proc() As Process
        Dim proc1 As Process
        proc = Process.GetProcessesByName("microstation")
        For Each proc1 In proc
          proc1.Kill()
        Next proc1
      Catch err As Exception
        Console.WriteLine(err.ToString())
      Finally
        ProgressBar1.PerformStep()
      End Try
      Try
        Dim proc() As Process
        Dim proc1 As Process
        proc = Process.GetProcessesByName("OpenRoadsDesigner")
        For Each proc1 In proc
          proc1.Kill()
        Next proc1
      Catch err As Exception
        Console.WriteLine(err.ToString())
      Finally
        ProgressBar1.PerformStep()
      End Try
      Try
        Dim proc() As Process
        Dim proc1 As Process
        proc = Process.GetProcessesByName("OpenBridgeModeler")
        For Each proc1 In proc
          proc1.Kill()
        Next proc1
      Catch err As Exception
        Console.WriteLine(err.ToString())
      Finally
        ProgressBar1.PerformStep()
      End Try
      Try
        Dim proc() As Process
        Dim proc1 As Process
        proc = Process.GetProcessesByName("OpenBridgeDesigner")
        For Each proc1 In proc
          proc1.Kill()
        Next proc1
      Catch err As Exception
        Console.WriteLine(err.ToString())
      Finally
        ProgressBar1.PerformStep()
      End Try
      Try
        Dim proc() As Process
        Dim proc1 As Process
        proc = Process.GetProcessesByName("ProStructures")
        For Each proc1 In proc
          proc1.Kill()
        Next proc1
      Catch err As Exception
        Console.WriteLine(err.ToString())
      Finally
        ProgressBar1.PerformStep()
      End Try
    End If


    ' The second phase ends the application once it finishes, so anything after its End If runs
    ' only when this box is unchecked.
    If CheckBox6.CheckState = 1 Then


      If CheckBox6.Font.Style = 0 Then CheckBox6.Font = New Font(FontFamily.GenericSansSerif, 8, FontStyle.Bold)
      ' All paths below are fixed subpaths appended with a leading backslash to the local
      ' application data folder. Only the Phocaz logs path uses the roaming folder instead.
      Dim UserPath As String = Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData)
      Try
           ' A missing file makes DeleteFile throw, and the Catch absorbs it; Finally still
           ' advances the bar, so these five steps always count. With OnlyErrorDialogs, a delete
           ' that fails in the shell can show an error dialog before the exception arrives.
           My.Computer.FileSystem.DeleteFile(UserPath & "\Bentley\View\24.0.0\prefs\Personal.ucf", Microsoft.VisualBasic.FileIO.UIOption.OnlyErrorDialogs, Microsoft.VisualBasic.FileIO.RecycleOption.SendToRecycleBin, Microsoft.VisualBasic.FileIO.UICancelOption.ThrowException)
      Catch err As Exception
         Console.WriteLine(err.ToString())
      Finally
         ProgressBar1.PerformStep()
      End Try

      Try
           My.Computer.FileSystem.DeleteFile(UserPath & "\Bentley\Microstation\24.0.0\prefs\Personal.ucf", Microsoft.VisualBasic.FileIO.UIOption.OnlyErrorDialogs, Microsoft.VisualBasic.FileIO.RecycleOption.SendToRecycleBin, Microsoft.VisualBasic.FileIO.UICancelOption.ThrowException)
      Catch err As Exception
         Console.WriteLine(err.ToString())
      Finally
         ProgressBar1.PerformStep()
      End Try

      Try
           My.Computer.FileSystem.DeleteFile(UserPath & "\Bentley\OpenRoadsDesigner\24.0.0\prefs\Personal.ucf", Microsoft.VisualBasic.FileIO.UIOption.OnlyErrorDialogs, Microsoft.VisualBasic.FileIO.RecycleOption.SendToRecycleBin, Microsoft.VisualBasic.FileIO.UICancelOption.ThrowException)
      Catch err As Exception
         Console.WriteLine(err.ToString())
      Finally
         ProgressBar1.PerformStep()
      End Try

      Try
           My.Computer.FileSystem.DeleteFile(UserPath & "\Bentley\OpenBridgeModeler\24.0.0\prefs\Personal.ucf", Microsoft.VisualBasic.FileIO.UIOption.OnlyErrorDialogs, Microsoft.VisualBasic.FileIO.RecycleOption.SendToRecycleBin, Microsoft.VisualBasic.FileIO.UICancelOption.ThrowException)
      Catch err As Exception
         Console.WriteLine(err.ToString())
      Finally
         ProgressBar1.PerformStep()
      End Try

      Try
           My.Computer.FileSystem.DeleteFile(UserPath & "\Bentley\ProStructures\24.0.0\prefs\Personal.ucf", Microsoft.VisualBasic.FileIO.UIOption.OnlyErrorDialogs, Microsoft.VisualBasic.FileIO.RecycleOption.SendToRecycleBin, Microsoft.VisualBasic.FileIO.UICancelOption.ThrowException)
      Catch err As Exception
         Console.WriteLine(err.ToString())
      Finally
         ProgressBar1.PerformStep()
      End Try

      ' Each directory delete has its own Try. With AllDialogs and ThrowException, cancelling a
      ' dialog raises OperationCanceledException, which is caught, and only that step is skipped.
      ' The bar advances only when the folder existed and was deleted.
      Try
      ' The DirectoryExists guard means a missing folder neither throws nor advances the bar, so
      ' the final bar position depends on how many folders were present.
      If My.Computer.FileSystem.DirectoryExists(UserPath & "\Bentley\View\24.0.0\") Then
           My.Computer.FileSystem.DeleteDirectory(UserPath & "\Bentley\View\24.0.0\", Microsoft.VisualBasic.FileIO.UIOption.AllDialogs, Microsoft.VisualBasic.FileIO.RecycleOption.SendToRecycleBin, Microsoft.VisualBasic.FileIO.UICancelOption.ThrowException)
           ProgressBar1.PerformStep()
      End If
      Catch err As Exception
         Console.WriteLine(err.ToString())
      End Try
      Try
      If My.Computer.FileSystem.DirectoryExists(UserPath & "\Bentley\MicroStation\24.0.0\") Then
           My.Computer.FileSystem.DeleteDirectory(UserPath & "\Bentley\MicroStation\24.0.0\", Microsoft.VisualBasic.FileIO.UIOption.AllDialogs, Microsoft.VisualBasic.FileIO.RecycleOption.SendToRecycleBin, Microsoft.VisualBasic.FileIO.UICancelOption.ThrowException)
           ProgressBar1.PerformStep()
      End If
      Catch err As Exception
         Console.WriteLine(err.ToString())
      End Try

      Try
      If My.Computer.FileSystem.DirectoryExists(UserPath & "\Bentley\OpenRoadsDesigner\24.0.0\") Then
           My.Computer.FileSystem.DeleteDirectory(UserPath & "\Bentley\OpenRoadsDesigner\24.0.0\", Microsoft.VisualBasic.FileIO.UIOption.AllDialogs, Microsoft.VisualBasic.FileIO.RecycleOption.SendToRecycleBin, Microsoft.VisualBasic.FileIO.UICancelOption.ThrowException)
           ProgressBar1.PerformStep()
      End If
      Catch err As Exception
         Console.WriteLine(err.ToString())
      End Try

      Try
      If My.Computer.FileSystem.DirectoryExists(UserPath & "\Bentley\OpenBridgeModeler\24.0.0\") Then
           My.Computer.FileSystem.DeleteDirectory(UserPath & "\Bentley\OpenBridgeModeler\24.0.0\", Microsoft.VisualBasic.FileIO.UIOption.AllDialogs, Microsoft.VisualBasic.FileIO.RecycleOption.SendToRecycleBin, Microsoft.VisualBasic.FileIO.UICancelOption.ThrowException)
           ProgressBar1.PerformStep()
      End If
      Catch err As Exception
         Console.WriteLine(err.ToString())
      End Try
      Try
      ' The folder with the "_1" suffix is a separate sibling of the plain folder above. It is
      ' removed in its own step, not as part of that folder.
      If My.Computer.FileSystem.DirectoryExists(UserPath & "\Bentley\OpenBridgeModeler\24.0.0_1\") Then
           My.Computer.FileSystem.DeleteDirectory(UserPath & "\Bentley\OpenBridgeModeler\24.0.0_1\", Microsoft.VisualBasic.FileIO.UIOption.AllDialogs, Microsoft.VisualBasic.FileIO.RecycleOption.SendToRecycleBin, Microsoft.VisualBasic.FileIO.UICancelOption.ThrowException)
           ProgressBar1.PerformStep()
      End If
      Catch err As Exception
         Console.WriteLine(err.ToString())
      End Try
      Try
      If My.Computer.FileSystem.DirectoryExists(UserPath & "\Bentley\OpenBridgeDesigner\24.0.0\") Then
           My.Computer.FileSystem.DeleteDirectory(UserPath & "\Bentley\OpenBridgeDesigner\24.0.0\", Microsoft.VisualBasic.FileIO.UIOption.AllDialogs, Microsoft.VisualBasic.FileIO.RecycleOption.SendToRecycleBin, Microsoft.VisualBasic.FileIO.UICancelOption.ThrowException)
           ProgressBar1.PerformStep()
      End If
      Catch err As Exception
         Console.WriteLine(err.ToString())
      End Try

      Try
      If My.Computer.FileSystem.DirectoryExists(UserPath & "\Bentley\ProStructures\24.0.0\") Then
           My.Computer.FileSystem.DeleteDirectory(UserPath & "\Bentley\ProStructures\24.0.0\", Microsoft.VisualBasic.FileIO.UIOption.AllDialogs, Microsoft.VisualBasic.FileIO.RecycleOption.SendToRecycleBin, Microsoft.VisualBasic.FileIO.UICancelOption.ThrowException)
           ProgressBar1.PerformStep()

      End If
      Catch err As Exception
         Console.WriteLine(err.ToString())
      End Try
      ' Each deletion below has its own Try, so a failure skips only that deletion. The last
      ' Finally adds one more step either way.
      Try
        ' This path is under the roaming ApplicationData folder, not under UserPath like every
        ' other folder in this phase.
        Dim AppData As String = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData)
        If My.Computer.FileSystem.DirectoryExists(AppData & "\Phocaz\Logs") Then
          My.Computer.FileSystem.DeleteDirectory(AppData & "\Phocaz\Logs", Microsoft.VisualBasic.FileIO.UIOption.AllDialogs, Microsoft.VisualBasic.FileIO.RecycleOption.SendToRecycleBin, Microsoft.VisualBasic.FileIO.UICancelOption.ThrowException)
          ProgressBar1.PerformStep()
        End If
      Catch err As Exception
        Console.WriteLine(err.ToString())
      End Try
      Try

        ' This Temp folder is the one under local application data. The path is built from
        ' UserPath and does not come from the TEMP environment variable.
        If My.Computer.FileSystem.DirectoryExists(UserPath & "\Temp\Bentley\View") Then
          My.Computer.FileSystem.DeleteDirectory(UserPath & "\Temp\Bentley\View", Microsoft.VisualBasic.FileIO.UIOption.AllDialogs, Microsoft.VisualBasic.FileIO.RecycleOption.SendToRecycleBin, Microsoft.VisualBasic.FileIO.UICancelOption.ThrowException)
          ProgressBar1.PerformStep()
        End If
      Catch err As Exception
        Console.WriteLine(err.ToString())
      End Try
      Try

        If My.Computer.FileSystem.DirectoryExists(UserPath & "\Temp\Bentley\MicroStation") Then
          My.Computer.FileSystem.DeleteDirectory(UserPath & "\Temp\Bentley\MicroStation", Microsoft.VisualBasic.FileIO.UIOption.AllDialogs, Microsoft.VisualBasic.FileIO.RecycleOption.SendToRecycleBin, Microsoft.VisualBasic.FileIO.UICancelOption.ThrowException)
          ProgressBar1.PerformStep()
        End If
      Catch err As Exception
        Console.WriteLine(err.ToString())
      End Try
      Try

        If My.Computer.FileSystem.DirectoryExists(UserPath & "\Temp\Bentley\OpenRoadsDesigner") Then
          My.Computer.FileSystem.DeleteDirectory(UserPath & "\Temp\Bentley\OpenRoadsDesigner", Microsoft.VisualBasic.FileIO.UIOption.AllDialogs, Microsoft.VisualBasic.FileIO.RecycleOption.SendToRecycleBin, Microsoft.VisualBasic.FileIO.UICancelOption.ThrowException)
          ProgressBar1.PerformStep()
        End If
      Catch err As Exception
        Console.WriteLine(err.ToString())
      End Try
      Try

        If My.Computer.FileSystem.DirectoryExists(UserPath & "\Temp\Bentley\OpenBridgeModeler") Then
          My.Computer.FileSystem.DeleteDirectory(UserPath & "\Temp\Bentley\OpenBridgeModeler", Microsoft.VisualBasic.FileIO.UIOption.AllDialogs, Microsoft.VisualBasic.FileIO.RecycleOption.SendToRecycleBin, Microsoft.VisualBasic.FileIO.UICancelOption.ThrowException)
          ProgressBar1.PerformStep()
        End If
      Catch err As Exception
        Console.WriteLine(err.ToString())
      End Try
      Try

        If My.Computer.FileSystem.DirectoryExists(UserPath & "\Temp\Bentley\OpenBridgeDesigner") Then
          My.Computer.FileSystem.DeleteDirectory(UserPath & "\Temp\Bentley\OpenBridgeDesigner", Microsoft.VisualBasic.FileIO.UIOption.AllDialogs, Microsoft.VisualBasic.FileIO.RecycleOption.SendToRecycleBin, Microsoft.VisualBasic.FileIO.UICancelOption.ThrowException)
          ProgressBar1.PerformStep()
        End If
      Catch err As Exception
        Console.WriteLine(err.ToString())
      End Try
      Try

        ' This schema cache sits directly under Temp, not under the vendor subfolder used by the
        ' neighbouring entries.
        If My.Computer.FileSystem.DirectoryExists(UserPath & "\Temp\CIFSchema") Then
          My.Computer.FileSystem.DeleteDirectory(UserPath & "\Temp\CIFSchema", Microsoft.VisualBasic.FileIO.UIOption.AllDialogs, Microsoft.VisualBasic.FileIO.RecycleOption.SendToRecycleBin, Microsoft.VisualBasic.FileIO.UICancelOption.ThrowException)
          ProgressBar1.PerformStep()
        End If
      Catch err As Exception
        Console.WriteLine(err.ToString())
      End Try
      Try
        If My.Computer.FileSystem.DirectoryExists(UserPath & "\Temp\Bentley\SUDA") Then
          My.Computer.FileSystem.DeleteDirectory(UserPath & "\Temp\Bentley\SUDA", Microsoft.VisualBasic.FileIO.UIOption.AllDialogs, Microsoft.VisualBasic.FileIO.RecycleOption.SendToRecycleBin, Microsoft.VisualBasic.FileIO.UICancelOption.ThrowException)
          ProgressBar1.PerformStep()
        End If
      Catch err As Exception
        Console.WriteLine(err.ToString())
      End Try
      Try
        If My.Computer.FileSystem.DirectoryExists(UserPath & "\Temp\Bentley\SUE") Then
          My.Computer.FileSystem.DeleteDirectory(UserPath & "\Temp\Bentley\SUE", Microsoft.VisualBasic.FileIO.UIOption.AllDialogs, Microsoft.VisualBasic.FileIO.RecycleOption.SendToRecycleBin, Microsoft.VisualBasic.FileIO.UICancelOption.ThrowException)
          ProgressBar1.PerformStep()
        End If
      Catch err As Exception
        Console.WriteLine(err.ToString())
      End Try
      Try
        ' The SUDA and SUE folders are removed in two places: under Temp above, and here directly
        ' under local application data.
        If My.Computer.FileSystem.DirectoryExists(UserPath & "\Bentley\SUDA") Then
          My.Computer.FileSystem.DeleteDirectory(UserPath & "\Bentley\SUDA", Microsoft.VisualBasic.FileIO.UIOption.AllDialogs, Microsoft.VisualBasic.FileIO.RecycleOption.SendToRecycleBin, Microsoft.VisualBasic.FileIO.UICancelOption.ThrowException)
          ProgressBar1.PerformStep()
        End If
      Catch err As Exception
        Console.WriteLine(err.ToString())
      End Try
      Try
        If My.Computer.FileSystem.DirectoryExists(UserPath & "\Bentley\SUE") Then
          My.Computer.FileSystem.DeleteDirectory(UserPath & "\Bentley\SUE", Microsoft.VisualBasic.FileIO.UIOption.AllDialogs, Microsoft.VisualBasic.FileIO.RecycleOption.SendToRecycleBin, Microsoft.VisualBasic.FileIO.UICancelOption.ThrowException)
          ProgressBar1.PerformStep()
        End If
      Catch err As Exception
        Console.WriteLine(err.ToString())
      End Try
      Try
        If My.Computer.FileSystem.DirectoryExists(UserPath & "\Temp\Bentley\ProStructures") Then
          My.Computer.FileSystem.DeleteDirectory(UserPath & "\Temp\Bentley\ProStructures", Microsoft.VisualBasic.FileIO.UIOption.AllDialogs, Microsoft.VisualBasic.FileIO.RecycleOption.SendToRecycleBin, Microsoft.VisualBasic.FileIO.UICancelOption.ThrowException)
          ProgressBar1.PerformStep()
        End If
      Catch err As Exception
        Console.WriteLine(err.ToString())
      Finally
        ProgressBar1.PerformStep()
      End Try

      ' End stops the process at once after the message box is dismissed. Closing events do not
      ' run, and the Close call below is not reached.
      MsgBox("Operation Complete", vbInformation)
      End
    End If
    ' This is reached only when the second box is unchecked, including when only the kill phase
    ' ran. The form closes without showing the completion message.
    Close()

  End Sub
  ''' <summary>
  ''' Checks the signed-in account name against two fixed values. A match speaks a farewell before
  ''' End terminates the application.
  ''' </summary>
  Private Sub CmdExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdExit.Click
    If Environment.UserName = "alex.morgan@mail.example" Then

      Dim SV2 As New SpeechSynthesizer
      ' The hint asks for a female voice. Which installed voice is used depends on the voices
      ' present on the machine.
      SV2.SelectVoiceByHints(VoiceGender.Female)
      ' Speak is synchronous, so End runs only after the phrase has finished playing.
      SV2.Speak("Have a WONDERFUL day Alex")

    ElseIf Environment.UserName = "ab123cd" Then

      Dim SV1 As New SpeechSynthesizer
      SV1.SelectVoiceByHints(VoiceGender.Female)
      ' Same flow as the first branch with a different phrase. Any other account name exits
      ' silently.
      SV1.Speak("Goodbye Sam")
    End If
    End
  End Sub

  ''' <summary>
  ''' This inverts each box rather than unchecking it, so checked boxes become unchecked and
  ''' unchecked ones become checked.
  ''' </summary>
  Private Sub CmdClear_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdClear.Click
    CheckBox1.Checked = Not (CheckBox1.Checked)
    CheckBox6.Checked = Not (CheckBox6.Checked)

  End Sub

  ''' <summary>
  ''' Opens a help page when the user asks for help on the form, usually with F1. The organization
  ''' variable is used as a prefix with no separator added, so the variable must end in a separator
  ''' for the page path to resolve.
  ''' </summary>
  Private Sub FrmWorkspaceDr_HelpRequested(ByVal sender As Object, ByVal hlpevent As System.Windows.Forms.HelpEventArgs) Handles Me.HelpRequested
    Process.Start("explorer.exe", "file:///" & Environment.GetEnvironmentVariable("PELTELIN_ORGANIZATION_2024") & "PELTELIN/Apps/WorkspaceDoctor/WorkspaceDoctor.htm")
  End Sub
  ''' <summary>
  ''' Sets both phase boxes directly, unlike the toggle in CmdClear_Click.
  ''' </summary>
  Private Sub CmdSelectAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSelectAll.Click
    CheckBox1.Checked = True
    CheckBox6.Checked = True
  End Sub

  Private Sub CmdSelectNone_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSelectNone.Click
    CheckBox1.Checked = False
    CheckBox6.Checked = False
  End Sub

  ''' <summary>
  ''' MM/dd/yyyy with a 12-hour hh and no AM/PM marker, so a morning time and the matching evening
  ''' time show the same text.
  ''' </summary>
  Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
    Label7.Text = DateTime.Now.ToString("MM/dd/yyyy - hh:mm:ss")
  End Sub

  ''' <summary>
  ''' Passes the organization variable's value as Explorer's argument, so the folder shown is
  ''' whatever path the variable holds at click time.
  ''' </summary>
  Private Sub CmdOpenOrg_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmdOpenOrg.Click
    Process.Start("Explorer.exe", Environment.GetEnvironmentVariable("PELTELIN_ORGANIZATION_2024"))
  End Sub

  ''' <summary>
  ''' Same as CmdOpenOrg_Click, but for the worksets variable.
  ''' </summary>
  Private Sub CmdOpenWS_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmdOpenWS.Click
    Process.Start("Explorer.exe", Environment.GetEnvironmentVariable("PELTELIN_WORKSETS_2024"))
  End Sub

  ''' <summary>
  ''' Removes the per-user 24.0.0 preference folders, then points each product's
  ''' ConfigurationSetup.cfg at the organization folder. Each folder delete has its own Try, so a
  ''' cancelled delete dialog or a locked file skips only that folder.
  ''' </summary>
  Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
    ' The seven deletions below mirror the folder steps of the clean-all handler, with no progress
    ' bar and no process kills first.
    Dim UserPath As String = Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData)
    Try
    If My.Computer.FileSystem.DirectoryExists(UserPath & "\Bentley\View\24.0.0\") Then
      My.Computer.FileSystem.DeleteDirectory(UserPath & "\Bentley\View\24.0.0\", Microsoft.VisualBasic.FileIO.UIOption.AllDialogs, Microsoft.VisualBasic.FileIO.RecycleOption.SendToRecycleBin, Microsoft.VisualBasic.FileIO.UICancelOption.ThrowException)
    End If
    Catch err As Exception
      Console.WriteLine(err.ToString())
    End Try
    Try
    If My.Computer.FileSystem.DirectoryExists(UserPath & "\Bentley\MicroStation\24.0.0\") Then
      My.Computer.FileSystem.DeleteDirectory(UserPath & "\Bentley\MicroStation\24.0.0\", Microsoft.VisualBasic.FileIO.UIOption.AllDialogs, Microsoft.VisualBasic.FileIO.RecycleOption.SendToRecycleBin, Microsoft.VisualBasic.FileIO.UICancelOption.ThrowException)
    End If
    Catch err As Exception
      Console.WriteLine(err.ToString())
    End Try
    Try
    If My.Computer.FileSystem.DirectoryExists(UserPath & "\Bentley\OpenRoadsDesigner\24.0.0\") Then
      My.Computer.FileSystem.DeleteDirectory(UserPath & "\Bentley\OpenRoadsDesigner\24.0.0\", Microsoft.VisualBasic.FileIO.UIOption.AllDialogs, Microsoft.VisualBasic.FileIO.RecycleOption.SendToRecycleBin, Microsoft.VisualBasic.FileIO.UICancelOption.ThrowException)
    End If
    Catch err As Exception
      Console.WriteLine(err.ToString())
    End Try
    Try
    If My.Computer.FileSystem.DirectoryExists(UserPath & "\Bentley\OpenBridgeModeler\24.0.0\") Then
      My.Computer.FileSystem.DeleteDirectory(UserPath & "\Bentley\OpenBridgeModeler\24.0.0\", Microsoft.VisualBasic.FileIO.UIOption.AllDialogs, Microsoft.VisualBasic.FileIO.RecycleOption.SendToRecycleBin, Microsoft.VisualBasic.FileIO.UICancelOption.ThrowException)
    End If
    Catch err As Exception
      Console.WriteLine(err.ToString())
    End Try
    ' Held in a variable only for this entry; the path is the same "_1" sibling folder removed in
    ' the clean-all handler.
    Dim FilePath As String = UserPath & "\Bentley\OpenBridgeModeler\24.0.0_1\"
    Try
    If My.Computer.FileSystem.DirectoryExists(FilePath) Then
      My.Computer.FileSystem.DeleteDirectory(FilePath, Microsoft.VisualBasic.FileIO.UIOption.AllDialogs, Microsoft.VisualBasic.FileIO.RecycleOption.SendToRecycleBin, Microsoft.VisualBasic.FileIO.UICancelOption.ThrowException)
    End If
    Catch err As Exception
      Console.WriteLine(err.ToString())
    End Try
    Try
    If My.Computer.FileSystem.DirectoryExists(UserPath & "\Bentley\OpenBridgeDesigner\24.0.0\") Then
      My.Computer.FileSystem.DeleteDirectory(UserPath & "\Bentley\OpenBridgeDesigner\24.0.0\", Microsoft.VisualBasic.FileIO.UIOption.AllDialogs, Microsoft.VisualBasic.FileIO.RecycleOption.SendToRecycleBin, Microsoft.VisualBasic.FileIO.UICancelOption.ThrowException)
    End If
    Catch err As Exception
      Console.WriteLine(err.ToString())
    End Try
    Try
    If My.Computer.FileSystem.DirectoryExists(UserPath & "\Bentley\ProStructures\24.0.0\") Then
      My.Computer.FileSystem.DeleteDirectory(UserPath & "\Bentley\ProStructures\24.0.0\", Microsoft.VisualBasic.FileIO.UIOption.AllDialogs, Microsoft.VisualBasic.FileIO.RecycleOption.SendToRecycleBin, Microsoft.VisualBasic.FileIO.UICancelOption.ThrowException)
    End If
    Catch err As Exception
      Console.WriteLine(err.ToString())
    End Try
    ' The return below comes after all folder deletions, so the folders are removed even when no
    ' configuration file can be rewritten.
    Dim OrgSetup As String = Environment.GetEnvironmentVariable("PELTELIN_ORGANIZATION_2024")
    If String.IsNullOrEmpty(OrgSetup) Then Exit Sub
    ' Backslashes become slashes and the "Organization-Civil/" segment is removed. For a variable
    ' value "C:\Work\Organization-Civil\", this yields "C:/Work/". If the variable is unset or
    ' empty, no configuration file is rewritten.
    OrgSetup = Replace(OrgSetup, "\", "/")
    OrgSetup = Replace(OrgSetup, "Organization-Civil/", "")

    ' The registry ConfigurationPath is joined to the file name with no separator, so the stored
    ' path must end in one. A missing value leaves just the bare file name, which File.Exists
    ' resolves against the current directory.
    Dim CON1 As String = My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Bentley\View\{9AF31E1E-EF4F-3764-AE40-03774211E590}", "ConfigurationPath", Nothing) & "ConfigurationSetup.cfg"
    If File.Exists(CON1) Then
      ' Every occurrence of the key gets OrgSetup followed by a line break and "#%%". The old
      ' value ends up on its own "#%%" line, which the filter below drops.
      ' "_USTN_CUSTOM_CONFIGURATION=D:/Old/" becomes "_USTN_CUSTOM_CONFIGURATION=C:/Work/" and
      ' then "#%%D:/Old/", which is discarded.
      File.WriteAllText(CON1, File.ReadAllText(CON1).Replace("_USTN_CUSTOM_CONFIGURATION=", "_USTN_CUSTOM_CONFIGURATION=" & OrgSetup & vbCrLf & "#%%"))
      Dim newText As New StringBuilder
      Dim fileText As String = CON1
      ' The file is read again from disk after the write above, so the filter sees the marker
      ' lines just inserted.
      Using read As New StreamReader(fileText)
        While Not read.EndOfStream
          Dim currentText As String = read.ReadLine
          ' Any line containing "#%%" anywhere is dropped, including lines that already held it
          ' before this run.
          If Not currentText.Contains("#%%") Then newText.AppendLine(currentText)
        End While
      End Using
      ' Creating the StreamWriter on the path truncates the file and writes the filtered text.
      ' AppendLine ends every kept line, the last one included, with Environment.NewLine.
      Dim replaceText As New StreamWriter(fileText)
      replaceText.Write(newText.ToString)
      replaceText.Close()
    End If

    ' This file's path is rebuilt from the registry on every use here: in the existence check, the
    ' read, both writes and the filter.
    If File.Exists((My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Bentley\MicroStation\{B7DEF9B8-26A3-3844-908C-1B245F257B09}", "ConfigurationPath", Nothing) & "ConfigurationSetup.cfg")) Then
      Dim ConText As String = File.ReadAllText((My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Bentley\MicroStation\{B7DEF9B8-26A3-3844-908C-1B245F257B09}", "ConfigurationPath", Nothing) & "ConfigurationSetup.cfg"))
      ' The branch depends only on whether this bare name appears anywhere in the file, even
      ' inside a comment.
      Dim ConCheckMS As String = "PELTELIN_MSTN_APP"
      If ConText.Contains(ConCheckMS) Then
        ' This matches only when the "%ifdef PELTELIN_MSTN_APP" line and the key are separated by
        ' CRLF. The old value after "=" is pushed onto a "#%%" line and removed below, so only the
        ' key inside the block changes.
        File.WriteAllText((My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Bentley\MicroStation\{B7DEF9B8-26A3-3844-908C-1B245F257B09}", "ConfigurationPath", Nothing) & "ConfigurationSetup.cfg"), File.ReadAllText((My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Bentley\MicroStation\{B7DEF9B8-26A3-3844-908C-1B245F257B09}", "ConfigurationPath", Nothing) & "ConfigurationSetup.cfg")).Replace("%ifdef PELTELIN_MSTN_APP" & vbCrLf & "_USTN_CUSTOM_CONFIGURATION=", "%ifdef PELTELIN_MSTN_APP" & vbCrLf & "_USTN_CUSTOM_CONFIGURATION=" & OrgSetup & vbCrLf & "#%%"))
      End If
      ' Both tests use ConText, which was captured before either write, so exactly one of the two
      ' rewrites runs for each file.
      If ConText.Contains(ConCheckMS) = False Then
        ' On a file without the block, every key is rewritten in four steps. It becomes an empty
        ' assignment and a blank line. Next comes an "%ifdef PELTELIN_MSTN_APP" block holding
        ' OrgSetup. The old value is kept as text after "%endif # ". For
        ' "_USTN_CUSTOM_CONFIGURATION=D:/Old/" this gives these lines:
        ' "_USTN_CUSTOM_CONFIGURATION=", "", "%ifdef PELTELIN_MSTN_APP",
        ' "_USTN_CUSTOM_CONFIGURATION=C:/Work/", "%endif # D:/Old/".
        File.WriteAllText((My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Bentley\MicroStation\{B7DEF9B8-26A3-3844-908C-1B245F257B09}", "ConfigurationPath", Nothing) & "ConfigurationSetup.cfg"), File.ReadAllText((My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Bentley\MicroStation\{B7DEF9B8-26A3-3844-908C-1B245F257B09}", "ConfigurationPath", Nothing) & "ConfigurationSetup.cfg")).Replace("_USTN_CUSTOM_CONFIGURATION=", "_USTN_CUSTOM_CONFIGURATION=" & vbCrLf & vbCrLf & "%ifdef PELTELIN_MSTN_APP" & vbCrLf & "_USTN_CUSTOM_CONFIGURATION=" & OrgSetup & vbCrLf & "%endif # "))
      End If
      ' The filter runs after either branch. After the second branch no "#%%" lines were added, so
      ' it removes only marker lines already present.
      Dim newText As New StringBuilder
      Dim fileText As String = (My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Bentley\MicroStation\{B7DEF9B8-26A3-3844-908C-1B245F257B09}", "ConfigurationPath", Nothing) & "ConfigurationSetup.cfg")
      Using read As New StreamReader(fileText)
        While Not read.EndOfStream
          Dim currentText As String = read.ReadLine
          If Not currentText.Contains("#%%") Then newText.AppendLine(currentText)
        End While
      End Using
      Dim replaceText As New StreamWriter(fileText)
      replaceText.Write(newText.ToString)
      replaceText.Close()
    End If

    'Reset Open Roads Designer Config File
    Dim CON2 As String = My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Bentley\OpenRoadsDesigner\{C74F3DF2-8660-3472-8A61-ADB2D696C8DF}", "ConfigurationPath", Nothing) & "ConfigurationSetup.cfg"
    If File.Exists(CON2) Then
      Dim ConText2 As String = File.ReadAllText(CON2)
      Dim ConCheckORD As String = "PELTELIN_ORD_APP"
      ' The block form is matched only when the %ifdef line and the key are separated by CRLF. If
      ' the file uses another line ending, nothing is replaced.
      If ConText2.Contains(ConCheckORD) Then
        File.WriteAllText(CON2, File.ReadAllText(CON2).Replace("%ifdef PELTELIN_ORD_APP" & vbCrLf & "_USTN_CUSTOM_CONFIGURATION=", "%ifdef PELTELIN_ORD_APP" & vbCrLf & "_USTN_CUSTOM_CONFIGURATION=" & OrgSetup & vbCrLf & "#%%"))
      End If
      If ConText2.Contains(ConCheckORD) = False Then
        ' On a file without the block, every key is rewritten into an empty assignment, a new
        ' %ifdef block holding OrgSetup, and an "%endif # " line that keeps the old value as
        ' trailing text.
        File.WriteAllText(CON2, File.ReadAllText(CON2).Replace("_USTN_CUSTOM_CONFIGURATION=", "_USTN_CUSTOM_CONFIGURATION=" & vbCrLf & vbCrLf & "%ifdef PELTELIN_ORD_APP" & vbCrLf & "_USTN_CUSTOM_CONFIGURATION=" & OrgSetup & vbCrLf & "%endif # "))
      End If
      Dim newText As New StringBuilder
      Dim fileText As String = CON2
      Using read As New StreamReader(fileText)
        While Not read.EndOfStream
          Dim currentText As String = read.ReadLine
          If Not currentText.Contains("#%%") Then newText.AppendLine(currentText)
        End While
      End Using
      Dim replaceText As New StreamWriter(fileText)
      replaceText.Write(newText.ToString)
      replaceText.Close()
    End If

    ' Same two-branch rewrite as above, keyed on this product's block name.
    Dim CON3 As String = My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Bentley\OpenBridgeModeler\{E92D7992-7970-31A8-B535-E0DC8697F2FC}", "ConfigurationPath", Nothing) & "ConfigurationSetup.cfg"
    If File.Exists(CON3) Then
      Dim ConText3 As String = File.ReadAllText(CON3)
      Dim ConCheckMELTARA As String = "PELTELIN_MELTARA_APP"
      If ConText3.Contains(ConCheckMELTARA) Then
        File.WriteAllText(CON3, File.ReadAllText(CON3).Replace("%ifdef PELTELIN_MELTARA_APP" & vbCrLf & "_USTN_CUSTOM_CONFIGURATION=", "%ifdef PELTELIN_MELTARA_APP" & vbCrLf & "_USTN_CUSTOM_CONFIGURATION=" & OrgSetup & vbCrLf & "#%%"))
      End If
      If ConText3.Contains(ConCheckMELTARA) = False Then
        File.WriteAllText(CON3, File.ReadAllText(CON3).Replace("_USTN_CUSTOM_CONFIGURATION=", "_USTN_CUSTOM_CONFIGURATION=" & vbCrLf & vbCrLf & "%ifdef PELTELIN_MELTARA_APP" & vbCrLf & "_USTN_CUSTOM_CONFIGURATION=" & OrgSetup & vbCrLf & "%endif # "))
      End If
      Dim newText As New StringBuilder
      Dim fileText As String = CON3
      Using read As New StreamReader(fileText)
        While Not read.EndOfStream
          Dim currentText As String = read.ReadLine
          If Not currentText.Contains("#%%") Then newText.AppendLine(currentText)
        End While
      End Using
      Dim replaceText As New StreamWriter(fileText)
      replaceText.Write(newText.ToString)
      replaceText.Close()
    End If

    ' This file gets the single-step rewrite used for the first file: every key takes OrgSetup,
    ' and its old value is moved onto a "#%%" line and filtered out. No %ifdef block is checked
    ' for or added.
    Dim CON4 As String = My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Bentley\OpenBridgeModelerOBD\{291CCFD9-3BA7-3A1E-AAAC-A1112CCCC8A8}", "ConfigurationPath", Nothing) & "ConfigurationSetup.cfg"
    If File.Exists(CON4) Then
      File.WriteAllText(CON4, File.ReadAllText(CON4).Replace("_USTN_CUSTOM_CONFIGURATION=", "_USTN_CUSTOM_CONFIGURATION=" & OrgSetup & vbCrLf & "#%%"))
      Dim newText As New StringBuilder
      Dim fileText As String = CON4
      Using read As New StreamReader(fileText)
        While Not read.EndOfStream
          Dim currentText As String = read.ReadLine
          If Not currentText.Contains("#%%") Then newText.AppendLine(currentText)
        End While
      End Using
      Dim replaceText As New StreamWriter(fileText)
      replaceText.Write(newText.ToString)
      replaceText.Close()
    End If

    ' This file's presence test and inserted block use the same block name as the preceding file,
    ' not a name of their own.
    Dim CON5 As String = My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Bentley\ProStructures\{E4E19DEB-7A34-4BAC-960F-D80DB7F8B6B3}", "ConfigurationPath", Nothing) & "ConfigurationSetup.cfg"
    If File.Exists(CON5) Then
      Dim ConText5 As String = File.ReadAllText(CON5)
      ' The check string here equals the one used for the previous file, so a file already
      ' rewritten with that name takes the first branch.
      Dim ConCheckPRO As String = "PELTELIN_MELTARA_APP"
      If ConText5.Contains(ConCheckPRO) Then
        File.WriteAllText(CON5, File.ReadAllText(CON5).Replace("%ifdef PELTELIN_MELTARA_APP" & vbCrLf & "_USTN_CUSTOM_CONFIGURATION=", "%ifdef PELTELIN_MELTARA_APP" & vbCrLf & "_USTN_CUSTOM_CONFIGURATION=" & OrgSetup & vbCrLf & "#%%"))
      End If
      If ConText5.Contains(ConCheckPRO) = False Then
        File.WriteAllText(CON5, File.ReadAllText(CON5).Replace("_USTN_CUSTOM_CONFIGURATION=", "_USTN_CUSTOM_CONFIGURATION=" & vbCrLf & vbCrLf & "%ifdef PELTELIN_MELTARA_APP" & vbCrLf & "_USTN_CUSTOM_CONFIGURATION=" & OrgSetup & vbCrLf & "%endif # "))
      End If
      ' Same marker filter as above, run after whichever branch applied.
      Dim newText As New StringBuilder
      Dim fileText As String = CON5
      Using read As New StreamReader(fileText)
        While Not read.EndOfStream
          Dim currentText As String = read.ReadLine
          If Not currentText.Contains("#%%") Then newText.AppendLine(currentText)
        End While
      End Using
      Dim replaceText As New StreamWriter(fileText)
      replaceText.Write(newText.ToString)
      replaceText.Close()
      End
    End If
  End Sub
  ''' <summary>
  ''' Opens a fixed web page through the shell, so it appears in the system's default handler for
  ''' web addresses.
  ''' </summary>
  Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
    System.Diagnostics.Process.Start("https://www.dot-portal.example/cadd/main/version/currentversions.shtm")
  End Sub
End Class
