''' <summary>
''' Registers an AutoCAD session command that starts an editor executable from a folder derived from
''' this assembly's location, passing the host process name as its argument. Each started process
''' goes into a shared list, and the first launch hooks AutoCAD's QuitWillStart event so editors
''' still running are killed at exit.
''' </summary>
Public Class OpenDBedit
    Implements Autodesk.AutoCAD.Runtime.IExtensionApplication
    Public Shared processID As Integer
    Public Shared processName As String
    Private Shared launchedProcesses As New List(Of Process)

    ' Launch the database editor
    <Autodesk.AutoCAD.Runtime.CommandMethod("OpenDBedit", Autodesk.AutoCAD.Runtime.CommandFlags.Session)> _
    Public Sub OpenHelp()
        ' CodeBase is a URI, so the folder comes back prefixed with "file:\"; that prefix is
        ' stripped below, and the path is lowercased so the "tools" replacement matches any
        ' casing.
        Dim dllFolderPath As String = IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().GetName().CodeBase)
        dllFolderPath = dllFolderPath.ToLower.Replace("tools", "EntityManager")
        dllFolderPath = dllFolderPath & "\PayItemEMXEditor.exe "
        If dllFolderPath.ToLower.StartsWith("file:\") Then
            dllFolderPath = dllFolderPath.ToLower.Replace("file:\", "")
        End If
        Dim Proc As New Process()
        Try
            Proc = Diagnostics.Process.Start(dllFolderPath, Process.GetCurrentProcess.ProcessName)
            processID = Proc.Id
            launchedProcesses.Add(Proc)
            ' Hooking only when the list first reaches one entry keeps the quit handler from being
            ' added once per launch.
            If launchedProcesses.Count = 1 Then AddHandler Autodesk.AutoCAD.ApplicationServices.Core.Application.QuitWillStart, AddressOf AcadQuiting
        Catch ex As System.Exception
            MsgBox("Unable to launch ZennoRio from location: " & dllFolderPath & vbLf & ex.Message, MsgBoxStyle.Exclamation)
        End Try
    End Sub

    ''' <summary>
    ''' Runs on QuitWillStart and kills the editor processes started by this command that are still running.
    ''' </summary>
    Public Shared Sub AcadQuiting()
        Try
            Dim processList As New List(Of String)
            For Each proc As Process In launchedProcesses
                ' Each kill has its own guard so one process that fails to be checked or killed
                ' does not stop the others from being killed.
                Try
                    If Not proc.HasExited Then
                        proc.Kill()
                    End If
                Catch ex As System.Exception
                End Try
            Next
        Catch ex As System.Exception

        End Try
    End Sub

    Public Sub Initialize() Implements Autodesk.AutoCAD.Runtime.IExtensionApplication.Initialize

    End Sub

    Public Sub Terminate() Implements Autodesk.AutoCAD.Runtime.IExtensionApplication.Terminate

    End Sub

End Class
