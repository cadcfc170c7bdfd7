Imports System.IO
Imports System.Windows.Forms
Imports Microsoft.Win32
Imports Xunit

' The window's jobs through the part's own window code (compiled here over WpfWindowShim.vb):
' profiles under a temp Users folder (UserProfile points into it; MONO_IOMAP=all lets its
' backslash paths stand), the profile key in the current user's registry, a recording "reg"
' first on PATH, and the message boxes written down and closed.
Public Class MainWindowTests
    Implements IClassFixture(Of RegistryCleanup)

    Private Const ProfilesKey As String = "Software\Autodesk\AutoCAD\R24.3\ACAD-7100:409\Profiles\"
    Private Const ProfileFolder As String = "\AppData\Roaming\Autodesk\C3D 2024\enu\Support\Profiles\\PELTELIN2024C3D"

    Private Class Machine
        Public Users As String
        Public Local As String
        Public RegLog As String
        Public Messages As New List(Of String)
        Private ReadOnly closer As New Timer With {.Interval = 200}

        Public Sub New()
            Dim root = Path.Combine(Path.GetTempPath(), "120.users." & Guid.NewGuid().ToString("N"))
            Users = Path.Combine(root, "Users")
            Directory.CreateDirectory(Path.Combine(Users, "jdoe"))
            Environment.SetEnvironmentVariable("UserProfile", root & "\Users\jdoe")
            Local = Path.Combine(root, "local")
            Directory.CreateDirectory(Local)
            Environment.SetEnvironmentVariable("PELTELIN2024.C3D.LOCAL", Local)
            Dim bin = Path.Combine(root, "bin")
            Directory.CreateDirectory(bin)
            RegLog = Path.Combine(bin, "reg.log")
            ' It takes a moment before it writes, as loading a hive does.
            File.WriteAllText(Path.Combine(bin, "reg"), "#!/bin/sh" & vbLf & "sleep 0.5" & vbLf & "printf '%s\n' ""reg $*"" >> '" & RegLog & "'" & vbLf)
            Process.Start("chmod", "+x """ & Path.Combine(bin, "reg") & """").WaitForExit()
            Dim pathVar = Environment.GetEnvironmentVariable("PATH")
            If Not pathVar.Contains("120.users.") Then pathVar = bin & Path.PathSeparator & pathVar Else pathVar = bin & pathVar.Substring(pathVar.IndexOf(Path.PathSeparator))
            Environment.SetEnvironmentVariable("PATH", pathVar)
            Using profiles = Registry.CurrentUser.CreateSubKey(ProfilesKey)
                profiles.DeleteSubKeyTree("PELTELIN2024C3D", False)
                profiles.DeleteSubKeyTree("<<Unnamed Profile>>", False)
            End Using
            ' Message boxes run their own loop on this thread, where this timer closes them.
            AddHandler closer.Tick, Sub()
                                        For Each f As Form In Application.OpenForms.Cast(Of Form)().ToArray()
                                            Dim text = f.GetType().GetFields(Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).
                                                Where(Function(x) x.FieldType Is GetType(String)).Select(Function(x) CStr(x.GetValue(f))).FirstOrDefault(Function(x) Not String.IsNullOrEmpty(x) AndAlso x <> f.Text)
                                            Messages.Add(text)
                                            f.Close()
                                        Next
                                    End Sub
            closer.Start()
        End Sub

        Public Function Profile(user As String) As String
            Dim p = Path.Combine(Users, user) & ProfileFolder.Replace("\"c, Path.DirectorySeparatorChar)
            Directory.CreateDirectory(p)
            File.WriteAllText(Path.Combine(p, "Profile.aws"), "x")
            Return p
        End Function

        Public Sub Done()
            closer.Stop()
            My.Settings.UserProfileRegistryKey = ProfilesKey
        End Sub
    End Class

    ' Scrub for the current user: the profile key goes (its sibling stays), the profile folder
    ' goes, and with "delete folder contents" the local folder goes too, read-only files included.
    <Fact>
    Public Sub Scrub_CurrentUser_DeletesTheProfileKeyFolderAndLocalFolder()
        SyncLock GetType(MainWindowTests)
            Dim m As New Machine
            Try
                Registry.CurrentUser.CreateSubKey(ProfilesKey & "PELTELIN2024C3D\General").SetValue("ACAD", "x")
                Registry.CurrentUser.CreateSubKey(ProfilesKey & "<<Unnamed Profile>>").SetValue("ACAD", "y")
                Dim folder = m.Profile("jdoe")
                File.WriteAllText(Path.Combine(m.Local, "cache.dat"), "x")
                File.SetAttributes(Path.Combine(m.Local, "cache.dat"), FileAttributes.ReadOnly)
                Dim w As New MainWindow
                Assert.Equal("PELTELIN2024C3D Profile Scrubber", w.Title)
                w.cbDeleteFolder.IsChecked = True
                w.btnScrub.PerformClick()
                Assert.Null(Registry.CurrentUser.OpenSubKey(ProfilesKey & "PELTELIN2024C3D"))
                Assert.NotNull(Registry.CurrentUser.OpenSubKey(ProfilesKey & "<<Unnamed Profile>>"))
                Assert.False(Directory.Exists(folder))
                Assert.False(Directory.Exists(m.Local))
                Assert.Equal({"Scrubbing is complete"}, m.Messages)
                Assert.True(w.IsClosed)
            Finally
                m.Done()
            End Try
        End SyncLock
    End Sub

    ' Without "delete folder contents" the local folder stays; without the profiles key, the
    ' message names the key it could not open.
    <Fact>
    Public Sub Scrub_CurrentUser_KeepsTheLocalFolderAndReportsAMissingProfilesKey()
        SyncLock GetType(MainWindowTests)
            Dim m As New Machine
            Try
                File.WriteAllText(Path.Combine(m.Local, "cache.dat"), "x")
                My.Settings.UserProfileRegistryKey = "Software\ElvaRel.Tests\NoProfiles\"
                Dim w As New MainWindow
                w.btnScrub.PerformClick()
                Assert.True(File.Exists(Path.Combine(m.Local, "cache.dat")))
                Assert.Equal("Error trying to delete registry key: HKEY_CURRENT_USER\Software\ElvaRel.Tests\NoProfiles\\PELTELIN2024C3D" & vbLf, m.Messages(0))
                Assert.Equal("Scrubbing is complete", m.Messages(1))
            Finally
                m.Done()
            End Try
        End SyncLock
    End Sub

    ' Scrub for all users: each other user's hive (a user folder with NTUSER.DAT, not Default User)
    ' is loaded with reg as HKU\tempuserN, each load ending before the next step. That step grants
    ' the Windows account of this user rights on each hive's profiles key; there are no Windows
    ' accounts under Mono, so the job stops there (the rest is followed through the code: see the
    ' README).
    <Fact>
    Public Sub Scrub_AllUsers_LoadsEachOtherUsersHive()
        SyncLock GetType(MainWindowTests)
            Dim m As New Machine
            Try
                m.Profile("jdoe")
                m.Profile("bwong")
                m.Profile("asmith")
                File.WriteAllText(Path.Combine(m.Users, "asmith", "NTUSER.DAT"), "hive")
                Directory.CreateDirectory(Path.Combine(m.Users, "Default User"))
                File.WriteAllText(Path.Combine(m.Users, "Default User", "NTUSER.DAT"), "hive")
                Dim w As New MainWindow
                w.btnCurrUser.IsChecked = False
                w.btnAllUsers.IsChecked = True
                Assert.Throws(Of Security.Principal.IdentityNotMappedException)(Sub() w.btnScrub.PerformClick())
                ' Each load has ended before that step.
                Dim reg = File.ReadAllLines(m.RegLog)
                Assert.Single(reg)
                ' (Mono splits the arguments as a POSIX shell does: the backslash before "tempuser0" goes.)
                Assert.Matches("^reg load hku\\?tempuser0 /.*/Users/asmith\\ntuser\.dat$", reg(0))
            Finally
                m.Done()
            End Try
        End SyncLock
    End Sub

    <Fact>
    Public Sub Close_ClosesWithoutScrubbing()
        SyncLock GetType(MainWindowTests)
            Dim m As New Machine
            Try
                Dim folder = m.Profile("jdoe")
                Dim w As New MainWindow
                w.btnClose.PerformClick()
                Assert.True(w.IsClosed)
                Assert.True(Directory.Exists(folder))
                Assert.Empty(m.Messages)
            Finally
                m.Done()
            End Try
        End SyncLock
    End Sub
End Class

' Takes the keys the tests made out of the current user's registry once they are done.
Public Class RegistryCleanup
    Implements IDisposable
    Private ReadOnly existed As Boolean = Registry.CurrentUser.OpenSubKey("Software\Autodesk") IsNot Nothing
    Public Sub Dispose() Implements IDisposable.Dispose
        If Not existed Then Registry.CurrentUser.DeleteSubKeyTree("Software\Autodesk", False)
    End Sub
End Class
