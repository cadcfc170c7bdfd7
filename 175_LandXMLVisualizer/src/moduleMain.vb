' Holds the application's shared state: the main form reference, the parsed XML document and its
' namespace manager, a point manager, pen styles, and a per-user data folder named after the
' assembly. Messages go through WriteLog, which appends each one to a log file in that folder. It
' then shows the message in the main form's log list, or keeps it in SavedMessages when the list
' should not be touched. CreateTempFolder must run before logging so that the folder exists.
' frmMain must be set before any routine writes to its status bar or list view.
Imports System.IO
Imports System.Reflection
Imports System.Globalization
Imports System.Xml


Module moduleMain

    Public frmMain As formMain
    ''' <summary>
    ''' The path ends with a backslash, so LogFileName and other paths can append a file name
    ''' directly.
    ''' </summary>
    Public LocalAppData As String = System.IO.Path.Combine( _
    AppendSlash(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData)), My.Application.Info.AssemblyName & "\")
    Public LogFileName As String = System.IO.Path.Combine( _
     AppendSlash(LocalAppData), My.Application.Info.AssemblyName & ".log")
    Public SavedMessages As New classSavedMessages
    Public xDoc As XmlDocument
    Public nsmgr As XmlNamespaceManager
    Public ptMgr As New PointManager

    ''' <summary>
    ''' Uses fixed en-US casing rules with user overrides turned off, so results do not follow the
    ''' machine's regional settings.
    ''' </summary>
    Public TI As TextInfo = New CultureInfo("en-US", False).TextInfo
    Public myPens As PenStyles

    Public Sub OpenLogFile()
        Dim f As FileInfo = New FileInfo(LogFileName)
        'Try to open log file using associated program
        Dim bRet As Boolean = False
        Try
            ' Shell execution opens the log with whatever program the system associates with it.
            ' If that throws, Notepad is started directly with the path as its argument.
            Dim startInfo As New ProcessStartInfo(f.FullName)
            startInfo.UseShellExecute = True
            Process.Start(startInfo)
            bRet = True
        Catch
            Try
                Dim myProcess As New Process()
                Dim myFilePath As String = f.FullName
                With myProcess
                    .StartInfo.FileName = "notepad.exe"
                    .StartInfo.Arguments = myFilePath
                    .StartInfo.UseShellExecute = False
                    .StartInfo.WindowStyle = ProcessWindowStyle.Normal
                    .Start()
                    bRet = True
                End With
            Catch
            End Try
        End Try
        If Not bRet Then
            frmMain.ToolStripStatusLabel1.Text = _
            "Sorry - Could not open log file."
        End If
    End Sub

    Public Sub CloseLog()
        WriteLog(My.Application.Info.Title & " - Closed at: " & Now.ToString, False)
    End Sub

    Public Sub InitLog()
        WriteLog(My.Application.Info.Title & " - Started at: " & Now.ToString)
    End Sub

    ''' <summary>
    ''' A message identical to the previous one is neither written nor displayed. The remembered
    ''' text persists across calls because it is Static, and it is updated even when the file write
    ''' fails.
    ''' </summary>
    Public Sub WriteLog(ByVal Message As String, Optional ByVal UpdateListView As Boolean = True)
        'Skip a message identical to the previous one
        Static lmsg As String = ""
        If lmsg = Message Then
            Exit Sub
        End If
        lmsg = Message
        Try
            ' Append mode adds to the existing log. The StreamWriter cannot create the file unless
            ' CreateTempFolder has already made its folder.
            Using sw As StreamWriter = New StreamWriter(LogFileName, True)
                sw.WriteLine(Message)
            End Using
        Catch ex As Exception
            MessageBox.Show("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
        End Try
        ' With UpdateListView False, the message is kept in SavedMessages instead of the list
        ' view, as CloseLog does at shutdown.
        If Not UpdateListView Then
            SavedMessages.Messages.Add(Message)
        Else
            Try
                frmMain.ListViewLog.Items.Add(Message)
            Catch ex As Exception
                MessageBox.Show("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
            End Try
        End If
    End Sub

    Public Sub CreateTempFolder()
        Try
            Dim di As DirectoryInfo = New DirectoryInfo(LocalAppData)
            If Not di.Exists Then
                Call di.Create()
            End If
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Example: " C:\Data " trims to C:\Data and is returned as C:\Data\ with a trailing backslash;
    ''' blank input comes back as an empty string with nothing added.
    ''' </summary>
    Public Function AppendSlash(ByVal fs As String) As String
        Dim fst As String = Trim(fs)
        If fst Is Nothing Then
            Return fst
        End If
        If fst.Length = 0 Then
            Return fst
        End If
        If Mid(fst, fst.Length, 1) = "\" Then
            Return fst
        Else
            Return fst & "\"
        End If
    End Function

    Public Sub OpenContent(ByVal fi As Object)
        ' fi is late bound, so any object with a FullName property works, such as a FileInfo or a
        ' DirectoryInfo; only files get the Notepad fallback.
        Dim bIsFile As Boolean = fi.GetType().Equals(GetType(System.IO.FileInfo))
        Dim bRet As Boolean = False
        Try
            Dim startInfo As New ProcessStartInfo(fi.FullName)
            startInfo.UseShellExecute = True
            Process.Start(startInfo)
            bRet = True
        Catch
            If bIsFile Then
                Try
                    Dim myProcess As New Process()
                    Dim myFilePath As String = fi.FullName
                    With myProcess
                        .StartInfo.FileName = "notepad.exe"
                        .StartInfo.Arguments = myFilePath
                        .StartInfo.UseShellExecute = False
                        .StartInfo.WindowStyle = ProcessWindowStyle.Normal
                        .Start()
                        bRet = True
                    End With
                Catch
                End Try
            End If
        End Try
        If Not bRet Then
            frmMain.ToolStripStatusLabel1.Text = _
            "Sorry - Could not open folder."
        End If
    End Sub

End Module
