' Removes one application profile, named in the settings, from the registry and from disk, either
' for the signed-in user or for every user folder on the machine. The scrub button reads the two
' check boxes and calls DeleteProfile, which runs to completion before the window closes. In the
' all-users path, profile hives not already loaded under HKEY_USERS are loaded with reg.exe as
' tempuser0, tempuser1 and so on. The profile key is then removed from each hive that has it, and
' the same numbering is used to unload them. A local folder named by an environment variable can
' also be emptied, and errors are collected into one message shown at the end.
Imports System.Diagnostics.Process
Imports System.IO
Imports System.Runtime.InteropServices
Imports Microsoft.Win32
Imports System.Security.Principal
Imports System.ComponentModel
Imports System.Security.AccessControl
Imports System.Windows

Public Class MainWindow
    ''' <summary>
    ''' Layouts for the advapi32 privilege functions declared below, kept together with their
    ''' constants.
    ''' </summary>
    Private Structure LUID
        Dim LowPart As Long
        Dim HighPart As Long
    End Structure

    Private Structure LUID_AND_ATTRIBUTES
        Dim pLuid As LUID
        Dim Attributes As Long
    End Structure

    Private Structure TOKEN_PRIVILEGES
        Dim PrivilegeCount As Long
        Dim Privileges() As LUID_AND_ATTRIBUTES
    End Structure

    Private Const TOKEN_ADJUST_PRIVLEGES = &H20 'Needed for either enabling or disabling privileges.
    Private Const TOKEN_QUERY = &H8 'Needed for looking up the privilege name.
    Private Const SE_PRIVILEGE_ENABLED = &H2
    Private Const HKEY_USERS = &H80000003
    Private Const SE_RESTORE_NAME = "SeRestorePrivilege"
    Private Const SE_BACKUP_NAME = "SeBackupPrivilege"


    Private Declare Function GetCurrentProcess Lib "kernel32" () As Long
    Private Declare Function OpenProcessToken Lib "advapi32.dll" (ByVal ProcessHandle As Long, ByVal DesiredAccess As Long, ByVal TokenHandle As Long) As Long
    Private Declare Function LookupPrivilegeValue Lib "advapi32.dll" Alias "LookupPrivilegeValueA" (ByVal lpSystemName As String, ByVal lpName As String, ByVal lpLuid As LUID) As Long
    Private Declare Function AdjustTokenPrivileges Lib "advapi32.dll" (ByVal TokenHandle As Long, ByVal DisableAllPrivileges As Long, ByVal NewState As TOKEN_PRIVILEGES, ByVal BufferLength As Long, ByVal PreviousState As Long, ByVal ReturnLength As Long) As Long
    Private Declare Function RegLoadKey Lib "advapi32.dll" Alias "RegLoadKeyA" (ByVal hKey As Long, ByVal lpSubKey As String, ByVal lpFile As String) As Long
    Private Declare Function RegUnLoadKey Lib "advapi32.dll" Alias "RegUnLoadKeyA" (ByVal hKey As Long, ByVal lpSubKey As String) As Long

    ''' <summary>
    ''' Starts True and is set False only at the end of the constructor, so the completion message
    ''' box in DeleteProfile appears only once the window has been built.
    ''' </summary>
    Private inCmdMode As Boolean = True
    Private deleteAllProfiles As Boolean = True
    Private deleteAllFiles As Boolean = True
    ''' <summary>
    ''' Set True only when a scrub has run and False on Close, so it records which button ended the
    ''' window.
    ''' </summary>
    Private continueProcess As Boolean = False
    Private userDir As String
    Private WinUsersDir As String
    Private profileDir As String
    Private PELTELINLocalDir As String

    Private Sub btnClose_Click(sender As Object, e As RoutedEventArgs) Handles btnClose.Click
        continueProcess = False
        Me.Close()
    End Sub

    Sub New()
        userDir = Environment.GetEnvironmentVariable("UserProfile")
        ' Drops the last path segment of the profile path, so "C:\Users\someone" gives "C:\Users",
        ' the folder the all-users path scans.
        WinUsersDir = userDir.Substring(0, userDir.LastIndexOf("\"))
        ' The settings are appended with no separator added, so any backslashes must already be
        ' part of the setting values.
        profileDir = userDir & My.Settings.UserProfileDir & My.Settings.ProfileName
        Dim temp As String = My.Settings.PELTELINLocalDir
        ' The setting holds the name of an environment variable, not a path, and the result is
        ' Nothing when that variable is unset; the check before the folder cleanup handles that
        ' case.
        PELTELINLocalDir = Environment.GetEnvironmentVariable(temp)

        InitializeComponent()
        Me.Title = My.Settings.ProfileName & " Profile Scrubber"
        cbDeleteFolder.Content = ("Delete " & My.Settings.ProfileName & " folder contents?")
        ' Insert code required on object creation below this point.
        inCmdMode = False
    End Sub


    Private Sub btnScrub_Click(sender As Object, e As RoutedEventArgs) Handles btnScrub.Click
        ' IsChecked is a nullable Boolean, and VB's If treats an unset (Nothing) state as False.
        If cbDeleteFolder.IsChecked Then
            deleteAllFiles = True
        Else
            deleteAllFiles = False
        End If
        If btnCurrUser.IsChecked Then
            deleteAllProfiles = False
        Else
            deleteAllProfiles = True
        End If
        ' Runs synchronously on the UI thread, so the window closes only after every deletion and
        ' message box has finished.
        DeleteProfile(deleteAllProfiles, deleteAllFiles)
        continueProcess = True
        Me.Close()
    End Sub

    Private Sub MainWindow_Closing(sender As Object, e As CancelEventArgs) Handles MyBase.Closing
    End Sub

    ''' <summary>
    ''' The closing folder cleanup tests the field deleteAllFiles rather than the deleteFolder
    ''' parameter; btnScrub sets that field to the same value it passes in.
    ''' </summary>
    Private Sub DeleteProfile(deleteAllProfiles As Boolean, deleteFolder As Boolean)
        Dim errorlist As New List(Of String)
        If deleteAllProfiles = False Then

            ' Opening the parent key first tells a missing application key apart from a missing
            ' profile subkey; only the parent case shows the message below.
            Dim ProfileRoot As RegistryKey = My.Computer.Registry.CurrentUser.OpenSubKey(My.Settings.UserProfileRegistryKey, RegistryKeyPermissionCheck.ReadWriteSubTree, RegistryRights.Delete)
            If (ProfileRoot IsNot Nothing) Then
                Dim RestoreKey As RegistryKey = My.Computer.Registry.CurrentUser.OpenSubKey(My.Settings.UserProfileRegistryKey & "\" & My.Settings.ProfileName, RegistryKeyPermissionCheck.ReadWriteSubTree, RegistryRights.Delete)
                If (RestoreKey IsNot Nothing) Then
                    Try
                        ' Passing True makes a missing subkey throw, but the RestoreKey check
                        ' above already confirmed the subkey exists.
                        ProfileRoot.DeleteSubKeyTree(My.Settings.ProfileName, True)
                    Catch ex As Exception
                        MsgBox("Error trying to delete registry key: " & ProfileRoot.ToString & "\" & My.Settings.ProfileName & vbLf & ex.Message)
                    End Try
                End If
            Else
                MsgBox("Error trying to delete registry key: " & My.Computer.Registry.CurrentUser.Name & "\" & My.Settings.UserProfileRegistryKey & "\" & My.Settings.ProfileName & vbLf)
            End If
            'now delete folder
            Dim toDelete As New DirectoryInfo(profileDir)
            If toDelete.Exists Then
                Try
                    toDelete.Delete(True)
                Catch ex As Exception
                    MsgBox("Error trying to delete folder: " & profileDir & vbLf & ex.Message)
                End Try
            End If
        Else
            Dim regUsers As New List(Of String)
            ' Only SIDs that translate to an account name are kept. Entries such as .DEFAULT or
            ' SIDs ending in _Classes fail in AccountFromSID and come back as "".
            For Each val As String In My.Computer.Registry.Users.GetSubKeyNames
                Dim acct As String = AccountFromSID(val)
                If acct IsNot Nothing AndAlso acct <> "" Then
                    regUsers.Add(acct)
                End If
            Next
            Dim Directories As New DirectoryInfo(Me.WinUsersDir)
            Dim Folders As New List(Of String)
            Dim admin As String = Environment.UserDomainName & "\" & Environment.UserName
            For Each Dir As DirectoryInfo In Directories.GetDirectories
                ' A folder whose name matches an account whose hive is already loaded is skipped,
                ' because reg load would fail on a hive file that is in use.
                If regUsers.Contains(Dir.Name) = False Then
                    If Dir.Name.Contains("Default User") = False Then
                        Dim ntuserdat As New FileInfo(Dir.FullName & "\NTUSER.DAT")
                        ' Only folders containing an NTUSER.DAT hive file can be loaded, so other
                        ' folders under the users directory are left out.
                        If ntuserdat.Exists Then
                            Folders.Add(Dir.FullName)
                        End If
                    End If
                End If
            Next

            Dim profileIndex As Integer = 0
            For Each Folder As String In Folders
                ' Example: the third folder in the list is loaded as hku\tempuser2. The unload
                ' loop below rebuilds the same names from the same list order.
                Dim tempfolder As String = "load hku\tempuser" & profileIndex.ToString & " """ & Folder & "\ntuser.dat"""
                ' WaitForExit makes sure each hive is mounted before the next load and before the
                ' registry pass below enumerates HKEY_USERS.
                System.Diagnostics.Process.Start("reg", tempfolder).WaitForExit()
                profileIndex = profileIndex + 1
            Next

            ' Allow delete only current user' 
            Dim keysec As New RegistrySecurity()
            ' ContainerInherit with InheritOnly makes this allow rule apply to subkeys of the key
            ' it is set on but not to that key itself.
            keysec.AddAccessRule(
                New RegistryAccessRule(
                    admin,
                    RegistryRights.QueryValues Or _
                    RegistryRights.EnumerateSubKeys Or _
                    RegistryRights.Notify Or
                    RegistryRights.Delete Or
                    RegistryRights.ReadPermissions,
                    InheritanceFlags.ContainerInherit,
                    PropagationFlags.InheritOnly,
                    AccessControlType.Allow
                )
            )

            Try
                For Each U As String In My.Computer.Registry.Users.GetSubKeyNames
                    Try
                        Dim Uroot As RegistryKey = My.Computer.Registry.Users.OpenSubKey(U & "\" & My.Settings.UserProfileRegistryKey, RegistryKeyPermissionCheck.ReadWriteSubTree, RegistryRights.Delete)
                        If Uroot IsNot Nothing Then
                            ' The rule is applied to each user's profile root so that the current
                            ' account can delete the application subkey beneath it.
                            Uroot.SetAccessControl(keysec)
                            ' Reopened for writing because the first handle was opened with Delete
                            ' rights only, and DeleteSubKeyTree needs a writable parent.
                            Uroot = My.Computer.Registry.Users.OpenSubKey(U & "\" & My.Settings.UserProfileRegistryKey, True)
                            Try
                                Dim Rkey As RegistryKey = My.Computer.Registry.Users.OpenSubKey(U & "\" & My.Settings.UserProfileRegistryKey & "\" & My.Settings.ProfileName, RegistryKeyPermissionCheck.ReadWriteSubTree, RegistryRights.Delete)
                                If Rkey IsNot Nothing Then
                                    Try
                                        ' Only deletion failures reach errorlist. Failures to open
                                        ' keys or set access for a user are caught and ignored,
                                        ' and the loop moves to the next SID.
                                        Uroot.DeleteSubKeyTree(My.Settings.ProfileName)
                                    Catch ex As Exception
                                        errorlist.Add("Could not delete key: " & Rkey.Name & ": " & ex.Message)

                                    End Try
                                End If
                            Catch ex2 As Exception
                                'nothing to do
                            End Try
                        End If

                    Catch ex As Exception
                        Dim junk As Integer = 0
                    End Try
                Next
            Catch ex As Exception
                Dim junk As Integer = 0
            End Try

            profileIndex = 0
            For Each Folder As String In Folders
                Dim tempfolder As String = "unload hku\tempuser" & profileIndex.ToString
                ' The unload is not awaited. The half-second pause gives reg.exe time to release
                ' each hive before the next unload starts.
                System.Diagnostics.Process.Start("reg", tempfolder)
                System.Threading.Thread.Sleep(500)
                profileIndex = profileIndex + 1
            Next

            Dim WinDir As New DirectoryInfo(WinUsersDir)
            If WinDir.Exists Then
                For Each Dir As DirectoryInfo In WinDir.GetDirectories
                    ' Every folder under the users directory is tried here, including ones whose
                    ' hives were already loaded, so each user's profile folder is removed.
                    Dim ProfileDir As New DirectoryInfo(Dir.FullName & My.Settings.UserProfileDir & My.Settings.ProfileName)
                    If ProfileDir.Exists Then
                        Try
                            ProfileDir.Delete(True)
                        Catch ex As Exception
                            errorlist.Add("Unable to delete folder: " & ProfileDir.FullName & ": " & ex.Message)
                        End Try
                    End If
                Next
            End If

        End If
        ' The folder is emptied only when the box was checked and the environment variable
        ' resolved to a non-empty path.
        If deleteAllFiles = True AndAlso PELTELINLocalDir IsNot Nothing And PELTELINLocalDir <> "" Then
            Dim delFolder As New DirectoryInfo(PELTELINLocalDir)
            If delFolder.Exists Then
                Call WorkWithDirectory(delFolder, errorlist)
            End If


        End If
        If Not inCmdMode Then
            MsgBox("Scrubbing is complete")
        End If
        ' All collected failures are joined with line feeds into a single message box, shown after
        ' the completion notice.
        If errorlist.Count > 0 Then
            Dim msg As String = ""
            For Each val As String In errorlist
                msg = msg & val & vbLf
            Next
            MsgBox(msg)

        End If

    End Sub

    Private Function AccountFromSID(ByVal sSid As String) As String
        Try

            Dim SecID As New SecurityIdentifier(sSid)
            Dim sAccount As String = SecID.Translate(GetType(NTAccount)).ToString()

            Dim Names() As String = sAccount.Split("\"c)
            Dim acct As String = Names(Names.Length - 1)
            Return acct
        Catch ex As Exception
            Return ""
        End Try

    End Function

    ''' <summary>
    ''' Deletes depth-first: the files in a folder, then each subfolder, then the folder itself once
    ''' it is empty. The same errorlist is shared through the recursion.
    ''' </summary>
    Public Shared Sub WorkWithDirectory(aDir As DirectoryInfo, ByRef errorlist As List(Of String))

        WorkWithFilesInDir(aDir, errorlist)
        Dim DirInfoArray As DirectoryInfo() = aDir.GetDirectories
        Dim d As DirectoryInfo
        For Each d In DirInfoArray
            WorkWithDirectory(d, errorlist)
        Next
        ' This non-recursive Delete succeeds only if every file and subfolder was removed above.
        aDir.Delete()

    End Sub

    Public Shared Sub WorkWithFilesInDir(ByVal aDir As DirectoryInfo, ByRef errorlist As List(Of String))
        'get File names from Directory'
        Dim FileInfoArray As FileInfo() = aDir.GetFiles
        Dim f As FileInfo
        For Each f In FileInfoArray

            ' FileInfo.Delete fails on read-only files, so the flag is cleared first. A failure
            ' here is ignored and left to show up as a failed delete below.
            If f.IsReadOnly = True Then
                Try
                    f.IsReadOnly = False
                Catch ex As Exception

                End Try
            End If
            ' A file that cannot be deleted is recorded and skipped, so one locked file does not
            ' stop the rest of the folder.
            Try
                f.Delete()
            Catch ex As Exception
                errorlist.Add("Cannot delete file: " & f.FullName & ": " & ex.Message)
            End Try
        Next

    End Sub

End Class
