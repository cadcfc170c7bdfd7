' Sets up a MicroStation add-in that finds and loads two standards XML files, a main file and a
' lookup file, when it is constructed, and keeps their parsed data and settings in shared fields
' that other code reads. The constructor looks for both files beside the add-in's DLL, then
' prefers copies in the folder named by a configuration variable, and reads dialog-close settings
' from an INI file and a workspace variable. Run subscribes filecloser to design-file events.
' Before a file closes, filecloser runs a quick QC check unless suppressFileCloseCheck is set.
' After a file opens, it checks again that both data files exist. IsValidConnectFilename needs the
' lookup data the constructor loaded.
Imports System.IO
Imports System.Reflection
Imports System.Runtime.InteropServices
Imports Bentley.DgnPlatformNET
Imports Bentley.MstnPlatformNET
Imports Bentley.MstnPlatformNET.InteropServices
Imports Bentley.MstnPlatformNET.WinForms
Imports PELTELIN.CADD.Standards.Xml.Serialization
Imports PELTELIN.CADD.Common.Serialization
Imports PELTELIN.CADD.Standards.Xml.Data
Imports PELTELIN.CADD.Bentley.Connect.Settings

''' <summary>
''' Add-in Definition Object
''' </summary>
<AddInAttribute(MdlTaskID:="uStnQCInspector")> _
Public Class uStnQCInspector
    Inherits AddIn

    'Environment all interfaces can access
    Public Shared s_App As uStnQCInspector

    'Convenient way to get to the addin
    Public Shared m_AddIn As AddIn
    ''' <summary>
    ''' Set once in the constructor; filecloser uses it to get the full name of the active design
    ''' file for the QC check.
    ''' </summary>
    Public Shared m_App As Bentley.Interop.MicroStationDGN.Application

    Public Shared QCYear As String = "current"
    Public Shared restarted As Boolean = False
    ''' <summary>
    ''' Set to True when CloseDialogTime ends up as 0, which stops filecloser from running the
    ''' before-close check.
    ''' </summary>
    Public Shared suppressFileCloseCheck As Boolean = False
    Public Shared currentfilename As String = ""
    Public Shared datagridopen As Boolean = False
    ''' <summary>
    ''' Set True when both standards files exist, both in the constructor and after each file open;
    ''' nothing in this class sets it back to False.
    ''' </summary>
    Public Shared validRuleFile As Boolean = False
    Public Shared passFailPercentage As Integer = 90
    Public Shared hasQCProjectRun As Boolean = False
    Public Shared standardsDataFile As String = ""
    Public Shared standardsDataLookupFile As String = ""
    Public Shared stdsLookupXMLData As CADDStandardsLookupXmlData
    Public Shared stdsXMLData As CADDStandardsXmlData
    Public Shared standardsLookupXmlFilePath As String
    Public Shared standardsXmlFilePath As String
    Public Shared dlgPt As Point
    Public Shared checkClosingFile As Boolean
    Public Shared EnvironmentVersion As String
    ''' <summary>
    ''' Defaults to 2, then the INI key CloseDialogTime can override it, then a numeric
    ''' QCInspectorCloseTime workspace variable; a final value of 0 turns off the close check.
    ''' </summary>
    Public Shared CloseDialogTime As Integer
    Public Shared keyCommands As KeyinCommands
    ''' <summary>
    ''' Starts True in the constructor and is toggled only in the restarted branch of filecloser, so
    ''' that branch checks every second close.
    ''' </summary>
    Public Shared fileCloseFlag As Boolean

    Public Shared Function GetApp() As uStnQCInspector
        Return s_App
    End Function

    ''' <summary>
    ''' Reads ComApp on every call instead of returning the cached m_App.
    ''' </summary>
    Public Shared Function GetComApp() As Bentley.Interop.MicroStationDGN.Application
        Return Bentley.MstnPlatformNET.InteropServices.Utilities.ComApp
    End Function

    Protected Overrides Sub OnUnloading(ByVal eventArgs As UnloadingEventArgs)
        MyBase.OnUnloading(eventArgs)
    End Sub

    ''' <summary>
    ''' Handles every NewDesignFileEvent: the first block acts only before a close and the Try block
    ''' acts only after an open, so other event kinds only flash the cursor.
    ''' </summary>
    Public Sub filecloser(ByVal sender As Object, ByVal e As NewDesignFileEventArgs)
        ' Because restarted is cleared on entry, every before-close event that is not suppressed
        ' takes the first branch.
        restarted = False
        If e.WhenCode = NewDesignFileEventArgs.When.BeforeDesignFileClose Then
            If suppressFileCloseCheck = False Then
                If restarted = False Then
                    If e.WhenCode = NewDesignFileEventArgs.When.BeforeDesignFileClose Then
                        KeyinCommands.QCQuick(m_App.ActiveDesignFile.FullName, False, True)
                    End If
                Else
                    ' Alternation example: flag True, so the check runs and the flag becomes
                    ' False; on the next close the flag goes back to True and no check runs.
                    If e.WhenCode = NewDesignFileEventArgs.When.BeforeDesignFileClose And fileCloseFlag = True Then
                        KeyinCommands.QCQuick(m_App.ActiveDesignFile.FullName, False, True)
                        fileCloseFlag = False
                    ElseIf e.WhenCode = NewDesignFileEventArgs.When.BeforeDesignFileClose And fileCloseFlag = False Then
                        fileCloseFlag = True
                    End If
                End If
            End If
        End If
        Try
            ' The Finally block resets the cursor, so it returns to default even when the open
            ' check fails.
            Cursor.Current = Cursors.WaitCursor
            If e.WhenCode = NewDesignFileEventArgs.When.AfterDesignFileOpen Then
                ' These locals copy the shared path fields set at startup, so this check looks
                ' in the same folder, including any configuration-variable override.
                Dim standardsXmlFilePath As String = uStnQCInspector.standardsXmlFilePath
                Dim standardsLookupXmlFilePath As String = uStnQCInspector.standardsLookupXmlFilePath
                Dim standardsXMLDataFile As FileInfo
                Dim standardsLookupXMLDataFile As FileInfo
                ' A missing file only leaves validRuleFile unchanged; a malformed path makes the
                ' FileInfo constructor throw, which shows the not-found message.
                Try
                    standardsXMLDataFile = New FileInfo(standardsXmlFilePath)
                    standardsLookupXMLDataFile = New FileInfo(standardsLookupXmlFilePath)
                    If standardsXMLDataFile.Exists AndAlso standardsLookupXMLDataFile.Exists Then
                        validRuleFile = True
                    End If
                Catch ex As Exception
                    MessageBox.Show("Standards xml data files cannot be found")
                End Try
            End If
        Catch ex As Exception
            MsgBox("Error in file open/close event: " & ex.Message)
        Finally
            Cursor.Current = Cursors.Default
        End Try
    End Sub

    Public Sub DropHandler()
        ' Pairs with AddHandlerCmd. AddHandler does not remove duplicates, so calling Run twice
        ' without this would run filecloser twice per event.
        RemoveHandler NewDesignFileEvent, AddressOf filecloser
    End Sub

    Public Sub AddHandlerCmd()
        AddHandler NewDesignFileEvent, AddressOf filecloser
    End Sub

    ''' <summary>
    ''' Order matters here: both paths must be resolved before they are checked, and the files are
    ''' parsed only when both exist.
    ''' </summary>
    Sub New(ByVal mdlDesc As IntPtr)
        MyBase.New(mdlDesc)
        s_App = Me
        m_App = Bentley.MstnPlatformNET.InteropServices.Utilities.ComApp
        fileCloseFlag = True
        Dim DirectoryPath As String = IO.Path.GetTempPath
        Dim MyDir As New DirectoryInfo(DirectoryPath)
        Dim SrcFile As String = Reflection.Assembly.GetExecutingAssembly.Location

        ' Strips the DLL name to leave the add-in folder; soeSignDataFile built from it is used
        ' only in a later message.
        SrcFile = SrcFile.Replace("CONNECTQCInspector.dll", "").Replace("%", " ")
        Dim soeSignDataFile As String = SrcFile & "MasterStandards.xlsx"
        Dim fileInf As New System.IO.FileInfo(soeSignDataFile)

        standardsXmlFilePath = Reflection.Assembly.GetExecutingAssembly.Location
        standardsXmlFilePath = standardsXmlFilePath.ToLower.Replace("apps\ustnqcinspector\connectqcinspector.dll", String.Empty) & "standardsData\CADDStandards.xml"
        'if the configuration variable exists then the path that is the directory for the variable
        'overrides the one that is in program files
        If Bentley.DgnPlatformNET.ConfigurationManager.IsVariableDefined("PELTELIN_STANDARDSDATA") Then
            Dim stdsDataDir As String = String.Format("{0}\CADDStandards.xml", ConfigurationManager.GetVariable("PELTELIN_STANDARDSDATA"))
            If File.Exists(stdsDataDir) = True Then
                standardsXmlFilePath = stdsDataDir
            End If
        End If

        standardsLookupXmlFilePath = Reflection.Assembly.GetExecutingAssembly.Location
        standardsLookupXmlFilePath = standardsLookupXmlFilePath.ToLower.Replace("apps\ustnqcinspector\connectqcinspector.dll", String.Empty) & "standardsData\CADDStandardsLookup.xml"
        If Bentley.DgnPlatformNET.ConfigurationManager.IsVariableDefined("PELTELIN_STANDARDSDATA") Then

            Dim stdsLookupDataDir As String = String.Format("{0}\CADDStandardsLookup.xml", ConfigurationManager.GetVariable("PELTELIN_STANDARDSDATA"))
            If File.Exists(stdsLookupDataDir) = True Then
                standardsLookupXmlFilePath = stdsLookupDataDir
            End If
        End If
        Dim standardsXMLDataFile As New System.IO.FileInfo(standardsXmlFilePath)
        Dim standardsLookupXMLDataFile As New System.IO.FileInfo(standardsLookupXmlFilePath)
        Dim xdsXML As New CADDStandardsXmlSerializer
        Dim xdslXML As New CADDStandardsXmlSerializer
        ' Neither file is parsed unless both exist, so the two shared data objects are either both
        ' loaded or both left as they were.
        If System.IO.File.Exists(standardsXmlFilePath) AndAlso System.IO.File.Exists(standardsLookupXmlFilePath) Then
            validRuleFile = True
            stdsLookupXMLData = xdslXML.DeserializeStandardsLookupXmlFile(standardsLookupXmlFilePath)
            stdsXMLData = xdsXML.DeserializeStandardsXmlFile(standardsXmlFilePath)
        Else
            MessageBox.Show(String.Format("File:   {0} Not found" & vbNewLine & "File: {1} Not found" & vbNewLine & "Processing stopped", standardsXmlFilePath, standardsLookupXmlFilePath))
        End If
        If validRuleFile Then

            Dim output As New NotifyMessageDetails(OutputMessagePriority.None, "Loading QC Rules", "QC Inspector Loading Rules", NotifyTextAttributes.SingleLine, OutputMessageAlert.Balloon)
            NotificationManager.OutputMessage(output)
            Try
                If validRuleFile Then

                    CloseDialogTime = 2
                    srcFile = Reflection.Assembly.GetExecutingAssembly.Location
                    ' The INI is expected next to the DLL with the same base name, for example
                    ' "...\connectqcinspector.ini".
                    Dim srcINi As String = srcFile.Replace(".dll", ".ini")
                    Dim fileINI As New System.IO.FileInfo(srcINi)
                    If fileINI.Exists Then
                        Dim iniFileHandler As IniFile = New IniFile(srcINi)
                        EnvironmentVersion = iniFileHandler.GetString("EnvironmentSettings", "EnvironmentVersion", "FDOTORD")
                        ' A non-numeric value here makes CInt throw into the empty outer Catch,
                        ' which skips the workspace override and the zero check that follow.
                        CloseDialogTime = CInt(iniFileHandler.GetString("EnvironmentSettings", "CloseDialogTime", "2"))
                    Else
                        EnvironmentVersion = "FDOTORD"
                    End If
                    Try
                        Dim closeTime As String
                        ' The workspace variable takes precedence over the INI value; a
                        ' non-numeric value is ignored and any COM error is swallowed.
                        Dim value As String = m_App.ActiveWorkspace.ConfigurationVariableValue("QCInspectorCloseTime", False)
                        closeTime = m_App.ActiveWorkspace.ConfigurationVariableValue("QCInspectorCloseTime", False)
                        If IsNumeric(closeTime) Then
                            CloseDialogTime = CInt(closeTime)
                        End If
                    Catch ex As Exception

                    End Try
                    ' Zero means the user turned off the prompt, so the before-close check is
                    ' suppressed for the whole session.
                    If CloseDialogTime = 0 Then
                        suppressFileCloseCheck = True
                    End If
                    Try
                        Cursor.Current = Cursors.WaitCursor
                        Cursor.Current = Cursors.Default
                        Dim i = 0
                    Catch ex As Exception
                        Cursor.Current = Cursors.Default
                    End Try

                Else
                    MsgBox(String.Format("Rule file:   {0} Not found" & vbNewLine & "QC checking disabled", fileInf.FullName))
                    Dim output2 As New NotifyMessageDetails(OutputMessagePriority.Warning, "QC Rules Failed", String.Format("Rule file {0} Not found" & vbNewLine & "QC checking disabled", fileInf.FullName), NotifyTextAttributes.SingleLine, OutputMessageAlert.Balloon)
                    NotificationManager.OutputMessage(output2)
                End If

            Catch ex As Exception

            End Try

        Else
            ' Reports the default install location even when the configuration variable pointed
            ' somewhere else.
            MsgBox(String.Format("Unable to read standards from: {0}", Reflection.Assembly.GetExecutingAssembly.Location.ToLower.Replace("apps\ustnqcinspector\connectqcinspector.dll", String.Empty) & "standardsData\CADDStandards.xml"))
        End If
    End Sub

    ''' <summary>
    ''' Compares case-insensitively against each FileMask, and the first entry that matches decides.
    ''' If that entry's description begins with "clip border" or "border sheet reference file", the
    ''' result is False, otherwise True. No match returns False. The lookup data must already be
    ''' loaded by the constructor.
    ''' </summary>
    Public Shared Function IsValidConnectFilename(ByVal filemask As String) As Boolean
        For Each fdData As CADDStandardsLookupXmlData.FileXmlData In stdsLookupXMLData.Files.FilesList
            If fdData.FileMask.ToLower = filemask.ToLower AndAlso (fdData.Description.ToLower.StartsWith("clip border") Or _
                                                                 fdData.Description.ToLower.StartsWith("border sheet reference file")) Then
                Return False
            ElseIf fdData.FileMask.ToLower = filemask.ToLower Then
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Writes two uppercase hex digits per byte and adds a dash before every fourth byte after the
    ''' first: {1, 171, 2, 3, 4} gives "01AB0203-04".
    ''' </summary>
    Public Function ToHexString(ByVal bytes() As Byte) As String
        Dim str As String = ""
        Try
            Dim byt As String
            For i As Integer = 0 To bytes.Length - 1
                If i >= 4 And i Mod 4 = 0 Then str += "-"
                byt = Hex(bytes(i))
                If Len(byt) = 1 Then
                    str &= "0" & byt
                Else
                    str &= byt
                End If
            Next
        Catch
        End Try
        Return str
    End Function

    ''' <summary>
    ''' Writes the first embedded resource whose name contains resourceName, ignoring case, to
    ''' fileName and overwrites any existing file. If no resource matches, nothing is written.
    ''' </summary>
    Public Shared Sub SaveToDisk(ByVal resourceName As String, ByVal fileName As String)
        Dim assembly As System.Reflection.Assembly = System.Reflection.Assembly.GetExecutingAssembly()

        Dim resource() As String = assembly.GetManifestResourceNames
        For Each str As String In resource
            If str.ToLower.IndexOf(resourceName.ToLower) <> -1 Then
                'the filename is contained in the resource name
                Using resourceStream As System.IO.Stream = assembly.GetManifestResourceStream(str)
                    If Not resourceStream Is Nothing Then
                        Using binaryReader As System.IO.BinaryReader = New System.IO.BinaryReader(resourceStream)
                            ' Reads the whole resource in one call; CInt limits this to streams
                            ' whose length fits in an Integer.
                            Dim binaryData As Byte() = binaryReader.ReadBytes(CInt(resourceStream.Length))
                            Using fileStream As System.IO.FileStream = New System.IO.FileStream(fileName, IO.FileMode.Create)
                                Using binaryWriter As System.IO.BinaryWriter = New System.IO.BinaryWriter( _
                                         fileStream)
                                    binaryWriter.Write(binaryData)
                                End Using
                            End Using
                        End Using
                    End If
                End Using
                'exit the loop
                Exit For
            End If
        Next

    End Sub

    ''' <summary>
    ''' The platform calls this after the add-in loads; it subscribes to file events and returns 0.
    ''' </summary>
    Protected Overrides Function Run(ByVal commandLine() As String) As Integer
        AddHandlerCmd()
        Return 0
    End Function

End Class
