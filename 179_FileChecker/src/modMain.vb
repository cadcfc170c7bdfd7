Imports System.Reflection
Imports System.Windows.Forms
Imports System.IO

Module modMain
    ''' <summary>
    ''' Splits on every single space, so a quoted path that contains spaces becomes several entries,
    ''' and repeated spaces give empty entries.
    ''' </summary>
    Public Function GetCommandLineArgs() As String()
        'Purpose: Parse command line arguments into array of strings. VB doesn't do this with the Command function.
        Dim sParse As String = " "
        Dim s As String = Command()
        GetCommandLineArgs = s.Split(sParse.ToCharArray)
    End Function
    Public fmain As frmMain
    Friend SitePath As String = ""
    Friend MyAppPath As String
    Friend ProjectPath As String
    Friend Const _ROOT_ As String = "root"
    Friend Const vbQT As String = ChrW(34)
    Friend CurrentProject As String
    Friend TotalProjectFiles As Integer
    Friend fAbort As frmAbort
    ''' <summary>
    ''' Also serves as the application name for the GetSetting lookup of the last project.
    ''' </summary>
    Friend AppName As String = Reflection.Assembly.GetExecutingAssembly.GetName.Name
    Friend StopProcessing As Boolean = False

    Friend SheetInfoFile As String
    Friend PAI As ProjectAttributeInfo
    Friend fcProject As PELTELINProjectIndex

    ''' <summary>
    ''' Values restart at 0 for three separate groups, so members of different groups compare equal,
    ''' for example Comments = Discipline = Created.
    ''' </summary>
    Friend Enum AttributeInfoEnum
        Comments = 0
        Group = 1
        Type = 2
        Discipline = 0
        Path = 1
        Name = 2
        Extension = 3
        Size = 4
        SHA1 = 5
        Description = 6
        Created = 0
        Modified = 1
        Read = 2
    End Enum
    Friend slAllProjectFiles As New SortedList
    Friend slAllProjectFileTypes As New SortedList 'Lists all file types in project.
    Friend aie As AttributeInfoEnum

    'From old version
    Friend Const SHA_NOT_COMPUTED As String = "SHA-1 not computed"
    Friend Const ALL_NAMES As String = "[All Names]"
    Friend Const ALL_TYPES As String = "[All Types]"
    Friend Const IGNORE_TEXT As String = "[Ignore Text]"

    Friend slProjectFolders As New SortedList 'List of valid folders in project.
    Public Class StandardFolder
        Private mvarName As String 'name of the folder 
        Private mvarLevel As Integer 'level that folder would be found 
        'on 
        Public Sub New()
        End Sub
        Public Sub New(ByVal Name As String, ByVal Level As Integer)
            mvarName = Name
            mvarLevel = Level
        End Sub
        Public Property Name() As String
            Get
                Name = mvarName
            End Get
            Set(ByVal value As String)
                mvarName = value
            End Set
        End Property
        Public Property Level() As Integer
            Get
                Level = mvarLevel
            End Get
            Set(ByVal value As Integer)
                mvarLevel = value
            End Set
        End Property
    End Class
    Friend alStandardFolders As New ArrayList
    Friend slCAiCEFileTypes As New SortedList 'List of file types associated with Comprehensive Annotations and Industry Compliance Efforts
    Friend LocalAppData As String = AppendSlash(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData))
    Friend EDIndexLoaded As Boolean = False
    Friend CurrentFAI As New FolderAttributeInfo
    Friend QCReportStatus As Boolean = True
    ''' <summary>
    ''' Starts at 1 because subitem 0 of a search result row is the empty item text.
    ''' </summary>
    Friend Enum SearchColumn
        Filename = 1
        Type
        RelativePath
        Size
        ModDate
    End Enum
    ''' <summary>
    ''' Several names share a value (Type = QFRType = SIRelativePath = 1), so a value cannot be
    ''' mapped back to a single name.
    ''' </summary>
    Friend Enum Column
        Filename = 0
        Type = 1
        QFRType = 1
        QFRRelativePath = 3
        RelativePath = 2
        SIRelativePath = 1
        Status = 3
        Names = 4
        ModDate = 4
        SHA = 5
        QCStatus = 9
    End Enum
    Friend Enum RFCols
        Filename = 0
        Type = 1
        RelativePath = 2
        Size = 3
        ModDate = 4
        Status = 5
    End Enum
    ''' <summary>
    ''' The whole command line is taken as one project path, not split into arguments.
    ''' </summary>
    Friend Sub MainStartup()
        ProjectPath = Command()
        ProjectPath = AppendSlash(ProjectPath.Trim.Trim(ChrW(34)).Trim)
        MyAppPath = Application.StartupPath
        If ProjectPath <> "" Then
            'Project path specified on command line
            CurrentProject = ProjectPath
        Else
            'Set to previous project (if exists).
            CurrentProject = GetSetting(AppName, "Files", "CurrentProject", "")
        End If
        Try
            If CurrentProject.Trim <> "" Then
                Dim t As New DirectoryInfo(CurrentProject)
                ' ProjectPath becomes the full path only for an existing folder. Otherwise it
                ' keeps the value from the command line. An invalid path is ignored by the empty
                ' Catch.
                If t.Exists Then
                    ProjectPath = t.FullName
                End If
            End If
        Catch
        End Try

        Dim msg As String = ""
        Dim sPath As String = ""
        Dim FDOTfilepath As String = ""

        FDOTfilepath = System.Environment.GetEnvironmentVariable(My.Settings.PELTELIN_SERVER)
        ' If the variable is unset, sPath stays empty, so the embedded template is used and
        ' reported below.
        If FDOTfilepath Is Nothing Then
            sPath = "" 'path doesn't exist
            FDOTfilepath = ""
        Else
            sPath = Path.Combine(FDOTfilepath, My.Settings.PELTELIN_PROJECT_TEMPLATE)
        End If
        If Not LoadStandardFolderList(sPath) Then
            'Project Log hasn't been found appeal to the user
            msg = "Could not load " & My.Settings.PELTELIN_PROJECT_TEMPLATE & " from PELTELIN software install." & ControlChars.Lf & ControlChars.Lf & "Check following path value - " & ControlChars.Lf & ControlChars.Lf & "System environment variable:" & My.Settings.PELTELIN_SERVER
            MsgBox(msg, MsgBoxStyle.Critical)
        Else
            'This means that the Project Log has been successfully loaded.
            If sPath = "" Then
                MsgBox("Default " & My.Settings.PELTELIN_PROJECT_TEMPLATE & " loaded from application embedded resourse.", MsgBoxStyle.Information)
            End If

        End If
        ' With no server path, Path.Combine returns the bare file name, which resolves against the
        ' current directory.
        Dim Datapath As String = Path.Combine(FDOTfilepath, My.Settings.PELTELIN_COMPLIANCE_DATA)
        If Not QCStandards.ComplianceData.LoadComplianceDataXSLX(Datapath) Then
            MsgBox("Could not load file MasterStandards.xlsx.", MsgBoxStyle.Critical)
        End If

        If Not LoadCAiCEData() Then
            MsgBox("Could not load file CAiCE.txt, in application folder.", MsgBoxStyle.Critical)
        End If
    End Sub


    ''' <summary>
    ''' Fills alStandardFolders and returns True once the list has been read. A missing reader, an
    ''' empty file or a read error returns False, and any folders added before the error stay in the
    ''' list.
    ''' </summary>
    Private Function LoadStandardFolderList(ByRef ProjectTemplatePath As String) As Boolean
        Dim s As String
        Dim sArgs(1) As String 'The text file has the foldername on the first line and the level on the second line.
        Dim args As Integer
        Try
            Dim sp As StandardFolder
            Dim fldrname As String = ""
            Try
                'Try to load project the template from PELTELIN_SERVER environment path and template name
                If ProjectTemplatePath <> "" Then
                    Dim PELTELINSitePath As New DirectoryInfo(ProjectTemplatePath)
                    If PELTELINSitePath.Exists Then
                        ' Errors here are swallowed so that the embedded dirlist.txt is used
                        ' instead.
                        fldrname = modProjectTemplate.WriteProjectTemplate(ProjectTemplatePath)
                    End If
                End If
            Catch
            End Try
            Dim f As StreamReader
            If fldrname <> "" Then
                'Load user defined project template.
                f = New StreamReader(fldrname)
            Else
                f = New StreamReader(Assembly.GetAssembly(My.Forms.frmMain.GetType).GetManifestResourceStream("FileChecker.dirlist.txt"))
            End If
            Try
                'Figure out standard folders
                Do
                    ' An empty file makes ReadLine return Nothing, and the Trim call throws, which
                    ' ends in Return False.
                    s = f.ReadLine.Trim.ToLower 'Lines may have leading spaces.
                    If s <> "" Then
                        ' Each line holds the level, then the name, separated by one space. Two
                        ' spaces give three fields and the line is rejected.
                        sArgs = s.Split(" ".ToCharArray)
                        Try
                            args = sArgs.Length
                            If args = 2 Then
                                ' For example, "2 drawings" gives name "drawings" at level 2. A
                                ' non-numeric level throws, is reported, and only that line is
                                ' skipped.
                                sp = New StandardFolder(sArgs(args - 1), CInt(sArgs(args - 2)))
                                alStandardFolders.Add(sp)
                            Else
                                MsgBox("Check file dirlist.txt in application folder. Only 2 values per line are allowed.")
                            End If
                        Catch ex As Exception
                            MsgBox(ex.Message)
                        End Try
                    End If
                Loop While f.Peek <> -1
                ' The Finally below still closes the reader after this return.
                Return True
            Catch
            Finally
                f.Close()
            End Try
        Catch ex As Exception
        End Try
        Return False
    End Function

    ''' <summary>
    ''' A CAiCE.txt in the application folder takes precedence over the embedded copy. Reaching End
    ''' Function after an exception returns False.
    ''' </summary>
    Private Function LoadCAiCEData() As Boolean
        'Purpose: Loads a list of file types associated with Comprehensive Annotations and Industry Compliance Efforts
        Try
            Dim sp As String
            Dim fi As New FileInfo(MyAppPath & "\CAiCE.txt")
            If fi.Exists Then
                'The user has a CAiCE.txt file so use it instead of default file
                Using f As New StreamReader(MyAppPath & "\caice.txt")
                    Try
                        Do
                            sp = f.ReadLine.Trim.ToLower 'Lines may have leading spaces.
                            If sp <> "" Then
                                LoadCAiCEFileType(sp)
                            End If
                        Loop While f.Peek <> -1
                        Return True
                    Catch
                        Return False
                    End Try
                End Using
            End If

            ' A missing resource gives a Nothing stream, and the StreamReader constructor throws,
            ' which ends in False.
            Using s = Assembly.GetAssembly(My.Forms.frmMain.GetType).GetManifestResourceStream("FileChecker.CAiCE.txt"),
                f As New StreamReader(s)
                Try
                    Do
                        sp = f.ReadLine.Trim.ToLower 'Lines may have leading spaces.
                        If sp <> "" Then
                            LoadCAiCEFileType(sp)
                        End If
                    Loop While f.Peek <> -1
                    Return True
                Catch
                    Return False
                End Try
            End Using
        Catch ex As Exception
        End Try
    End Function
    Public Sub LoadCAiCEFileType(ByVal buffer As String)
        'Purpose: Accepts each value found in the CAiCE.txt file and 
        'keeps track of all the file types found.
        Try
            ' SortedList rejects duplicate keys, so a repeated type shows the message and the
            ' remaining types still load.
            slCAiCEFileTypes.Add(buffer, 1)
        Catch ex As Exception
            MsgBox("CAiCE file type load error!")
        End Try
    End Sub
End Module
