' Runs as a MicroStation add-in that seeds the active workset with template files on load and then
' reacts to design-file events. Run first refuses the reserved template workset by ending the host
' process through ExitProcess. It then copies each library, workbook and cell file from a folder
' named by a configuration variable into the workset, but only where the target is missing,
' logging any failure and moving on. It walks the folders under MS_DEF and registers
' SetupLevelFilter, which turns the first six characters of each opened file name into a level
' filter through GetFilter and the shared oFileName and oLastPiece fields, then has GetTitle
' rewrite the window caption. Filecloser, wired by its Handles clause, queues cleanup key-ins
' before each file closes.
Imports System.IO

Imports Bentley.Interop.MicroStationDGN
Imports Bentley.MstnPlatformNET
Imports Bentley.MstnPlatformNET.InteropServices
Imports System.Runtime.InteropServices
Imports System.Windows.Forms

Namespace MilaFen

    'Provide an Addin attribute so MicroStation can register the Addin's MdlTask ID
    <AddIn(MdlTaskID:="MilaFen")>
    Friend NotInheritable Class Program
        Inherits AddIn

        'A static instance of the class to be accessed throughout the Addin
        Public Shared Addin As Program = Nothing

        'constructor is private because only one instance of this Singleton class
        'should be constructed
        Private Sub New(mdlDesc As IntPtr)
            ' MyBase.New must run first and receives the descriptor passed in by the host. Storing
            ' Me in the shared Addin field right after lets code reached later from Run or the
            ' event handlers find this one instance through Program.Addin.
            MyBase.New(mdlDesc)
            Addin = Me

        End Sub

        ''' <summary>
        ''' Every path is read from workspace configuration variables at the moment of the call, so
        ''' a changed variable takes effect only on the next load. The body is a sequence of
        ''' independent Try blocks: no step depends on an earlier one succeeding. Exit Function
        ''' leaves the default Integer result 0, so the return value is 0 on both paths. The early
        ''' path, however, skips every copy and the handler registration.
        ''' </summary>
        Protected Overrides Function Run(commandLine() As String) As Integer

            'This line of code ensures that users never attempt to duplicate files in the 0_WorkSet_Template Folder, the Template folder should be left alone.
            If Utilities.ComApp.ActiveWorkspace.ConfigurationVariableValue("_USTN_WORKSETNAME") = "0_WORKSET_TEMPLATE" Then
                ' MsgBox with only a prompt shows a single OK button, so dismissing it satisfies
                ' the comparison and ExitProcess follows. The string literal spans two source
                ' lines, so its line break and leading spaces become part of the message text.
                If MsgBox("You should not be attempting to open files in the 0_WORKSET_TEMPLATE Folder. 
                                Please create a new Workset and open the _BlankFile.dgn to begin.") = MsgBoxResult.Ok Then
                    ' ExitProcess ends only this session's process among the listed product names.
                    ' If the host carries one of those names, it is killed and Exit Function is
                    ' never reached.
                    Call ExitProcess()
                    ' If the host survives ExitProcess, this skips all the seeding and the
                    ' AddHandler for SetupLevelFilter, so level filters and caption updates are
                    ' not set up in that session. Filecloser still runs because its Handles clause
                    ' wires it independently.
                    Exit Function
                End If
            End If

            ' Holds a full file path, not a folder. It is reused for the Roadway target and then
            ' the Structures target, and each block assigns it before use.
            Dim ProjectFolder As String


            ' Roadway and Structures are seeded in separate Try blocks, so a failure for one
            ' folder still lets the other be seeded.
            Try

                ' Example: with _USTN_WORKSETDGNS set to C:\WS\Dgn\ and workset name Proj1, the
                ' target becomes C:\WS\Dgn\Roadway\Proj1.itl. The variable must end with a
                ' separator because Roadway\ is appended with none of its own.
                ProjectFolder = Utilities.ComApp.ActiveWorkspace.ConfigurationVariableValue("_USTN_WORKSETDGNS") & "Roadway\" & Utilities.ComApp.ActiveWorkspace.ConfigurationVariableValue("_USTN_WORKSETNAME") & ".itl"
                ' An existing .itl is left untouched, so running the add-in again never overwrites
                ' edits made to a workset's template library. Only a missing file is seeded.
                If (FileIO.FileSystem.FileExists(ProjectFolder) = False) Then
                    ' Every new workset gets a copy of the same EmptyProject.itl, renamed after
                    ' the workset. PELTELIN_TemplateLibrary must also end with a separator.
                    FileSystem.FileCopy(Utilities.ComApp.ActiveWorkspace.ConfigurationVariableValue("PELTELIN_TemplateLibrary") & "EmptyProject.itl", ProjectFolder)
                End If

            Catch ex As Exception
                ' Only the exception message is written, with no dialog and no retry, so the file
                ' stays absent until a later load tries again.
                Console.WriteLine(ex.Message)

            End Try

            Try

                ' Same pattern as the Roadway block, seeding the same EmptyProject.itl under
                ' Structures\ with the workset's name, e.g. C:\WS\Dgn\Structures\Proj1.itl for the
                ' example above.
                ProjectFolder = Utilities.ComApp.ActiveWorkspace.ConfigurationVariableValue("_USTN_WORKSETDGNS") & "Structures\" & Utilities.ComApp.ActiveWorkspace.ConfigurationVariableValue("_USTN_WORKSETNAME") & ".itl"
                If (FileIO.FileSystem.FileExists(ProjectFolder) = False) Then
                    FileSystem.FileCopy(Utilities.ComApp.ActiveWorkspace.ConfigurationVariableValue("PELTELIN_TemplateLibrary") & "EmptyProject.itl", ProjectFolder)
                End If

            Catch ex As Exception
                Console.WriteLine(ex.Message)

            End Try

            Try
                ' Unlike the .itl files, which are renamed after the workset, this workbook keeps
                ' its fixed name. Its source folder comes from
                ' PELTELIN_DataTemplates_Geotechnical.
                If FileIO.FileSystem.FileExists(Utilities.ComApp.ActiveWorkspace.ConfigurationVariableValue("_USTN_WORKSETDGNS") & "Geotechnical\GeotechDataSheetTemplate.xlsx") = False Then
                    FileSystem.FileCopy(Utilities.ComApp.ActiveWorkspace.ConfigurationVariableValue("PELTELIN_DataTemplates_Geotechnical") & "GeotechDataSheetTemplate.xlsx", Utilities.ComApp.ActiveWorkspace.ConfigurationVariableValue("_USTN_WORKSETDGNS") & "Geotechnical\GeotechDataSheetTemplate.xlsx")
                End If
            Catch ex As Exception
                Console.WriteLine(ex.Message)
            End Try

            ' Assigned only after CalculationsFolder has been built, since its path is derived
            ' from that folder.
            Dim EQRSignature As String


            ' CalculationsFolder and CalculationsTemplate both end with a separator, so file names
            ' can be appended directly. BlankTemplates\ is the target for every summary workbook
            ' copied below.
            Dim CalculationsFolder As String = Utilities.ComApp.ActiveWorkspace.ConfigurationVariableValue("_USTN_WORKSETDGNS") & "Calculations\"
            Dim CalculationsTemplate As String = Utilities.ComApp.ActiveWorkspace.ConfigurationVariableValue("_USTN_WORKSETDGNS") & "Calculations\BlankTemplates\"
            ' EQRSignature.xlsx sits directly in Calculations\, e.g.
            ' C:\WS\Dgn\Calculations\EQRSignature.xlsx for the example workset, not in
            ' BlankTemplates\.
            EQRSignature = CalculationsFolder & "EQRSignature.xlsx"
            ' Target folder for STR_StandardDataTables.xlsx, whose source folder is
            ' PELTELIN_DataTemplates_Structures_EngData.
            Dim StructureDataFolder As String = Utilities.ComApp.ActiveWorkspace.ConfigurationVariableValue("_USTN_WORKSETDGNS") & "Structures\Eng_Data\"
            Dim DataSheet As String
            Dim BridgeTemplates As String
            Dim ParametricCells As String
            ' dirInfo and strFolderArray are filled only by the MS_DEF folder walk near the end of
            ' Run.
            Dim dirInfo As DirectoryInfo
            Dim strFolderArray() As String


            ' Each remaining file gets its own Try, so one failed copy cannot skip the rest. The
            ' check-then-copy order keeps an existing file as it is.
            Try
                ' DataSheet holds a full file path, e.g.
                ' C:\WS\Dgn\Structures\Eng_Data\STR_StandardDataTables.xlsx for the example
                ' workset.
                DataSheet = StructureDataFolder & "STR_StandardDataTables.xlsx"
                If (FileIO.FileSystem.FileExists(DataSheet) = False) Then
                    FileSystem.FileCopy(Utilities.ComApp.ActiveWorkspace.ConfigurationVariableValue("PELTELIN_DataTemplates_Structures_EngData") & "STR_StandardDataTables.xlsx", DataSheet)
                End If
            Catch ex As Exception
                Console.WriteLine(ex.Message)
            End Try
            Try
                ' Its source is PELTELIN_DataTemplates_Calculations, a different variable from the
                ' BlankTemplates one used for the summary sheets below.
                If (FileIO.FileSystem.FileExists(EQRSignature) = False) Then
                    FileSystem.FileCopy(Utilities.ComApp.ActiveWorkspace.ConfigurationVariableValue("PELTELIN_DataTemplates_Calculations") & "EQRSignature.xlsx", EQRSignature)
                End If
            Catch ex As Exception
                Console.WriteLine(ex.Message)
            End Try
            Try
                ' The summary workbooks below all follow one pattern. The same file name is used
                ' at the source folder PELTELIN_DataTemplates_Calculations_BlankTemplates and in
                ' the target, so adding a workbook means adding one more block with that name
                ' written three times.
                If (FileIO.FileSystem.FileExists(CalculationsTemplate & "Summary of Box Culverts.xlsx") = False) Then
                    FileSystem.FileCopy(Utilities.ComApp.ActiveWorkspace.ConfigurationVariableValue("PELTELIN_DataTemplates_Calculations_BlankTemplates") & "Summary of Box Culverts.xlsx", CalculationsTemplate & "Summary of Box Culverts.xlsx")
                End If
            Catch ex As Exception
                Console.WriteLine(ex.Message)
            End Try
            Try
                If (FileIO.FileSystem.FileExists(CalculationsTemplate & "Summary of Clearing Grubbing and Removal Items.xlsx") = False) Then
                    FileSystem.FileCopy(Utilities.ComApp.ActiveWorkspace.ConfigurationVariableValue("PELTELIN_DataTemplates_Calculations_BlankTemplates") & "Summary of Clearing Grubbing and Removal Items.xlsx", CalculationsTemplate & "Summary of Clearing Grubbing and Removal Items.xlsx")
                End If
            Catch ex As Exception
                Console.WriteLine(ex.Message)
            End Try
            Try
                If (FileIO.FileSystem.FileExists(CalculationsTemplate & "Summary of Curbs.xlsx") = False) Then
                    FileSystem.FileCopy(Utilities.ComApp.ActiveWorkspace.ConfigurationVariableValue("PELTELIN_DataTemplates_Calculations_BlankTemplates") & "Summary of Curbs.xlsx", CalculationsTemplate & "Summary of Curbs.xlsx")
                End If
            Catch ex As Exception
                Console.WriteLine(ex.Message)
            End Try
            Try
                If (FileIO.FileSystem.FileExists(CalculationsTemplate & "Summary of Ditch Pavement.xlsx") = False) Then
                    FileSystem.FileCopy(Utilities.ComApp.ActiveWorkspace.ConfigurationVariableValue("PELTELIN_DataTemplates_Calculations_BlankTemplates") & "Summary of Ditch Pavement.xlsx", CalculationsTemplate & "Summary of Ditch Pavement.xlsx")
                End If
            Catch ex As Exception
                Console.WriteLine(ex.Message)
            End Try
            Try
                If (FileIO.FileSystem.FileExists(CalculationsTemplate & "Summary of Drainage.xlsx") = False) Then
                    FileSystem.FileCopy(Utilities.ComApp.ActiveWorkspace.ConfigurationVariableValue("PELTELIN_DataTemplates_Calculations_BlankTemplates") & "Summary of Drainage.xlsx", CalculationsTemplate & "Summary of Drainage.xlsx")
                End If
            Catch ex As Exception
                Console.WriteLine(ex.Message)
            End Try
            Try
                If (FileIO.FileSystem.FileExists(CalculationsTemplate & "Summary of Driveway Base.xlsx") = False) Then
                    FileSystem.FileCopy(Utilities.ComApp.ActiveWorkspace.ConfigurationVariableValue("PELTELIN_DataTemplates_Calculations_BlankTemplates") & "Summary of Driveway Base.xlsx", CalculationsTemplate & "Summary of Driveway Base.xlsx")
                End If
            Catch ex As Exception
                Console.WriteLine(ex.Message)
            End Try
            Try
                ' FileCopy raises an exception when the target folder does not exist. Without a
                ' BlankTemplates folder in the workset, each of these blocks therefore only logs a
                ' message and no summary appears.
                If (FileIO.FileSystem.FileExists(CalculationsTemplate & "Summary of Earthwork.xlsx") = False) Then
                    FileSystem.FileCopy(Utilities.ComApp.ActiveWorkspace.ConfigurationVariableValue("PELTELIN_DataTemplates_Calculations_BlankTemplates") & "Summary of Earthwork.xlsx", CalculationsTemplate & "Summary of Earthwork.xlsx")
                End If
            Catch ex As Exception
                Console.WriteLine(ex.Message)
            End Try
            Try
                If (FileIO.FileSystem.FileExists(CalculationsTemplate & "Summary of Erosion Control and Sediment Control Devices.xlsx") = False) Then
                    FileSystem.FileCopy(Utilities.ComApp.ActiveWorkspace.ConfigurationVariableValue("PELTELIN_DataTemplates_Calculations_BlankTemplates") & "Summary of Erosion Control and Sediment Control Devices.xlsx", CalculationsTemplate & "Summary of Erosion Control and Sediment Control Devices.xlsx")
                End If
            Catch ex As Exception
                Console.WriteLine(ex.Message)
            End Try
            Try
                If (FileIO.FileSystem.FileExists(CalculationsTemplate & "Summary of Fencing.xlsx") = False) Then
                    FileSystem.FileCopy(Utilities.ComApp.ActiveWorkspace.ConfigurationVariableValue("PELTELIN_DataTemplates_Calculations_BlankTemplates") & "Summary of Fencing.xlsx", CalculationsTemplate & "Summary of Fencing.xlsx")
                End If
            Catch ex As Exception
                Console.WriteLine(ex.Message)
            End Try
            Try
                If (FileIO.FileSystem.FileExists(CalculationsTemplate & "Summary of General Items.xlsx") = False) Then
                    FileSystem.FileCopy(Utilities.ComApp.ActiveWorkspace.ConfigurationVariableValue("PELTELIN_DataTemplates_Calculations_BlankTemplates") & "Summary of General Items.xlsx", CalculationsTemplate & "Summary of General Items.xlsx")
                End If
            Catch ex As Exception
                Console.WriteLine(ex.Message)
            End Try
            Try
                If (FileIO.FileSystem.FileExists(CalculationsTemplate & "Summary of Geotechnical Items.xlsx") = False) Then
                    FileSystem.FileCopy(Utilities.ComApp.ActiveWorkspace.ConfigurationVariableValue("PELTELIN_DataTemplates_Calculations_BlankTemplates") & "Summary of Geotechnical Items.xlsx", CalculationsTemplate & "Summary of Geotechnical Items.xlsx")
                End If
            Catch ex As Exception
                Console.WriteLine(ex.Message)
            End Try
            Try
                If (FileIO.FileSystem.FileExists(CalculationsTemplate & "Summary of Guardrail.xlsx") = False) Then
                    FileSystem.FileCopy(Utilities.ComApp.ActiveWorkspace.ConfigurationVariableValue("PELTELIN_DataTemplates_Calculations_BlankTemplates") & "Summary of Guardrail.xlsx", CalculationsTemplate & "Summary of Guardrail.xlsx")
                End If
            Catch ex As Exception
                Console.WriteLine(ex.Message)
            End Try
            Try
                If (FileIO.FileSystem.FileExists(CalculationsTemplate & "Summary of Intelligent Transportation Systems Items.xlsx") = False) Then
                    FileSystem.FileCopy(Utilities.ComApp.ActiveWorkspace.ConfigurationVariableValue("PELTELIN_DataTemplates_Calculations_BlankTemplates") & "Summary of Intelligent Transportation Systems Items.xlsx", CalculationsTemplate & "Summary of Intelligent Transportation Systems Items.xlsx")
                End If
            Catch ex As Exception
                Console.WriteLine(ex.Message)
            End Try
            Try
                If (FileIO.FileSystem.FileExists(CalculationsTemplate & "Summary of Landscape Items.xlsx") = False) Then
                    FileSystem.FileCopy(Utilities.ComApp.ActiveWorkspace.ConfigurationVariableValue("PELTELIN_DataTemplates_Calculations_BlankTemplates") & "Summary of Landscape Items.xlsx", CalculationsTemplate & "Summary of Landscape Items.xlsx")
                End If
            Catch ex As Exception
                Console.WriteLine(ex.Message)
            End Try
            Try
                If (FileIO.FileSystem.FileExists(CalculationsTemplate & "Summary of Lighting Items.xlsx") = False) Then
                    FileSystem.FileCopy(Utilities.ComApp.ActiveWorkspace.ConfigurationVariableValue("PELTELIN_DataTemplates_Calculations_BlankTemplates") & "Summary of Lighting Items.xlsx", CalculationsTemplate & "Summary of Lighting Items.xlsx")
                End If
            Catch ex As Exception
                Console.WriteLine(ex.Message)
            End Try
            Try
                If (FileIO.FileSystem.FileExists(CalculationsTemplate & "Summary of Litter Removal and Mowing.xlsx") = False) Then
                    FileSystem.FileCopy(Utilities.ComApp.ActiveWorkspace.ConfigurationVariableValue("PELTELIN_DataTemplates_Calculations_BlankTemplates") & "Summary of Litter Removal and Mowing.xlsx", CalculationsTemplate & "Summary of Litter Removal and Mowing.xlsx")
                End If
            Catch ex As Exception
                Console.WriteLine(ex.Message)
            End Try
            Try
                If (FileIO.FileSystem.FileExists(CalculationsTemplate & "Summary of Lump Sum Items.xlsx") = False) Then
                    FileSystem.FileCopy(Utilities.ComApp.ActiveWorkspace.ConfigurationVariableValue("PELTELIN_DataTemplates_Calculations_BlankTemplates") & "Summary of Lump Sum Items.xlsx", CalculationsTemplate & "Summary of Lump Sum Items.xlsx")
                End If
            Catch ex As Exception
                Console.WriteLine(ex.Message)
            End Try
            Try
                If (FileIO.FileSystem.FileExists(CalculationsTemplate & "Summary of Mailboxes.xlsx") = False) Then
                    FileSystem.FileCopy(Utilities.ComApp.ActiveWorkspace.ConfigurationVariableValue("PELTELIN_DataTemplates_Calculations_BlankTemplates") & "Summary of Mailboxes.xlsx", CalculationsTemplate & "Summary of Mailboxes.xlsx")
                End If
            Catch ex As Exception
                Console.WriteLine(ex.Message)
            End Try
            Try
                If (FileIO.FileSystem.FileExists(CalculationsTemplate & "Summary of Miscellaneous Asphalt.xlsx") = False) Then
                    FileSystem.FileCopy(Utilities.ComApp.ActiveWorkspace.ConfigurationVariableValue("PELTELIN_DataTemplates_Calculations_BlankTemplates") & "Summary of Miscellaneous Asphalt.xlsx", CalculationsTemplate & "Summary of Miscellaneous Asphalt.xlsx")
                End If
            Catch ex As Exception
                Console.WriteLine(ex.Message)
            End Try
            Try
                If (FileIO.FileSystem.FileExists(CalculationsTemplate & "Summary of Miscellaneous Drainage Items.xlsx") = False) Then
                    FileSystem.FileCopy(Utilities.ComApp.ActiveWorkspace.ConfigurationVariableValue("PELTELIN_DataTemplates_Calculations_BlankTemplates") & "Summary of Miscellaneous Drainage Items.xlsx", CalculationsTemplate & "Summary of Miscellaneous Drainage Items.xlsx")
                End If
            Catch ex As Exception
                Console.WriteLine(ex.Message)
            End Try
            Try
                If (FileIO.FileSystem.FileExists(CalculationsTemplate & "Summary of Pavement.xlsx") = False) Then
                    FileSystem.FileCopy(Utilities.ComApp.ActiveWorkspace.ConfigurationVariableValue("PELTELIN_DataTemplates_Calculations_BlankTemplates") & "Summary of Pavement.xlsx", CalculationsTemplate & "Summary of Pavement.xlsx")
                End If
            Catch ex As Exception
                Console.WriteLine(ex.Message)
            End Try
            Try
                If (FileIO.FileSystem.FileExists(CalculationsTemplate & "Summary of Pedestrian Longitudinal Channelizing Devices.xlsx") = False) Then
                    FileSystem.FileCopy(Utilities.ComApp.ActiveWorkspace.ConfigurationVariableValue("PELTELIN_DataTemplates_Calculations_BlankTemplates") & "Summary of Pedestrian Longitudinal Channelizing Devices.xlsx", CalculationsTemplate & "Summary of Pedestrian Longitudinal Channelizing Devices.xlsx")
                End If
            Catch ex As Exception
                Console.WriteLine(ex.Message)
            End Try
            Try
                If (FileIO.FileSystem.FileExists(CalculationsTemplate & "Summary of Performance Turf.xlsx") = False) Then
                    FileSystem.FileCopy(Utilities.ComApp.ActiveWorkspace.ConfigurationVariableValue("PELTELIN_DataTemplates_Calculations_BlankTemplates") & "Summary of Performance Turf.xlsx", CalculationsTemplate & "Summary of Performance Turf.xlsx")
                End If
            Catch ex As Exception
                Console.WriteLine(ex.Message)
            End Try
            Try
                If (FileIO.FileSystem.FileExists(CalculationsTemplate & "Summary of Permanent Barriers.xlsx") = False) Then
                    FileSystem.FileCopy(Utilities.ComApp.ActiveWorkspace.ConfigurationVariableValue("PELTELIN_DataTemplates_Calculations_BlankTemplates") & "Summary of Permanent Barriers.xlsx", CalculationsTemplate & "Summary of Permanent Barriers.xlsx")
                End If
            Catch ex As Exception
                Console.WriteLine(ex.Message)
            End Try
            Try
                If (FileIO.FileSystem.FileExists(CalculationsTemplate & "Summary of Permanent Crash Cushions.xlsx") = False) Then
                    FileSystem.FileCopy(Utilities.ComApp.ActiveWorkspace.ConfigurationVariableValue("PELTELIN_DataTemplates_Calculations_BlankTemplates") & "Summary of Permanent Crash Cushions.xlsx", CalculationsTemplate & "Summary of Permanent Crash Cushions.xlsx")
                End If
            Catch ex As Exception
                Console.WriteLine(ex.Message)
            End Try
            Try
                If (FileIO.FileSystem.FileExists(CalculationsTemplate & "Summary of Permanent Driveways.xlsx") = False) Then
                    FileSystem.FileCopy(Utilities.ComApp.ActiveWorkspace.ConfigurationVariableValue("PELTELIN_DataTemplates_Calculations_BlankTemplates") & "Summary of Permanent Driveways.xlsx", CalculationsTemplate & "Summary of Permanent Driveways.xlsx")
                End If
            Catch ex As Exception
                Console.WriteLine(ex.Message)
            End Try
            Try
                If (FileIO.FileSystem.FileExists(CalculationsTemplate & "Summary of Railing.xlsx") = False) Then
                    FileSystem.FileCopy(Utilities.ComApp.ActiveWorkspace.ConfigurationVariableValue("PELTELIN_DataTemplates_Calculations_BlankTemplates") & "Summary of Railing.xlsx", CalculationsTemplate & "Summary of Railing.xlsx")
                End If
            Catch ex As Exception
                Console.WriteLine(ex.Message)
            End Try
            Try
                If (FileIO.FileSystem.FileExists(CalculationsTemplate & "Summary of Sidewalk and Detectable Warnings.xlsx") = False) Then
                    FileSystem.FileCopy(Utilities.ComApp.ActiveWorkspace.ConfigurationVariableValue("PELTELIN_DataTemplates_Calculations_BlankTemplates") & "Summary of Sidewalk and Detectable Warnings.xlsx", CalculationsTemplate & "Summary of Sidewalk and Detectable Warnings.xlsx")
                End If
            Catch ex As Exception
                Console.WriteLine(ex.Message)
            End Try
            Try
                If (FileIO.FileSystem.FileExists(CalculationsTemplate & "Summary of Signalization Items.xlsx") = False) Then
                    FileSystem.FileCopy(Utilities.ComApp.ActiveWorkspace.ConfigurationVariableValue("PELTELIN_DataTemplates_Calculations_BlankTemplates") & "Summary of Signalization Items.xlsx", CalculationsTemplate & "Summary of Signalization Items.xlsx")
                End If
            Catch ex As Exception
                Console.WriteLine(ex.Message)
            End Try
            Try
                If (FileIO.FileSystem.FileExists(CalculationsTemplate & "Summary of Signing and Pavement Marking.xlsx") = False) Then
                    FileSystem.FileCopy(Utilities.ComApp.ActiveWorkspace.ConfigurationVariableValue("PELTELIN_DataTemplates_Calculations_BlankTemplates") & "Summary of Signing and Pavement Marking.xlsx", CalculationsTemplate & "Summary of Signing and Pavement Marking.xlsx")
                End If
            Catch ex As Exception
                Console.WriteLine(ex.Message)
            End Try
            Try
                If (FileIO.FileSystem.FileExists(CalculationsTemplate & "Summary of Special Detours.xlsx") = False) Then
                    FileSystem.FileCopy(Utilities.ComApp.ActiveWorkspace.ConfigurationVariableValue("PELTELIN_DataTemplates_Calculations_BlankTemplates") & "Summary of Special Detours.xlsx", CalculationsTemplate & "Summary of Special Detours.xlsx")
                End If
            Catch ex As Exception
                Console.WriteLine(ex.Message)
            End Try
            Try
                If (FileIO.FileSystem.FileExists(CalculationsTemplate & "Summary of Structure Quantities.xlsx") = False) Then
                    FileSystem.FileCopy(Utilities.ComApp.ActiveWorkspace.ConfigurationVariableValue("PELTELIN_DataTemplates_Calculations_BlankTemplates") & "Summary of Structure Quantities.xlsx", CalculationsTemplate & "Summary of Structure Quantities.xlsx")
                End If
            Catch ex As Exception
                Console.WriteLine(ex.Message)
            End Try
            Try
                If (FileIO.FileSystem.FileExists(CalculationsTemplate & "Summary of Temporary Crash Cushions.xlsx") = False) Then
                    FileSystem.FileCopy(Utilities.ComApp.ActiveWorkspace.ConfigurationVariableValue("PELTELIN_DataTemplates_Calculations_BlankTemplates") & "Summary of Temporary Crash Cushions.xlsx", CalculationsTemplate & "Summary of Temporary Crash Cushions.xlsx")
                End If
            Catch ex As Exception
                Console.WriteLine(ex.Message)
            End Try
            Try
                If (FileIO.FileSystem.FileExists(CalculationsTemplate & "Summary of Temporary Driveways.xlsx") = False) Then
                    FileSystem.FileCopy(Utilities.ComApp.ActiveWorkspace.ConfigurationVariableValue("PELTELIN_DataTemplates_Calculations_BlankTemplates") & "Summary of Temporary Driveways.xlsx", CalculationsTemplate & "Summary of Temporary Driveways.xlsx")
                End If
            Catch ex As Exception
                Console.WriteLine(ex.Message)
            End Try
            Try
                If (FileIO.FileSystem.FileExists(CalculationsTemplate & "Summary of Temporary Highway Lighting.xlsx") = False) Then
                    FileSystem.FileCopy(Utilities.ComApp.ActiveWorkspace.ConfigurationVariableValue("PELTELIN_DataTemplates_Calculations_BlankTemplates") & "Summary of Temporary Highway Lighting.xlsx", CalculationsTemplate & "Summary of Temporary Highway Lighting.xlsx")
                End If
            Catch ex As Exception
                Console.WriteLine(ex.Message)
            End Try
            Try
                If (FileIO.FileSystem.FileExists(CalculationsTemplate & "Summary of Temporary Signalization and Detection.xlsx") = False) Then
                    FileSystem.FileCopy(Utilities.ComApp.ActiveWorkspace.ConfigurationVariableValue("PELTELIN_DataTemplates_Calculations_BlankTemplates") & "Summary of Temporary Signalization and Detection.xlsx", CalculationsTemplate & "Summary of Temporary Signalization and Detection.xlsx")
                End If
            Catch ex As Exception
                Console.WriteLine(ex.Message)
            End Try
            Try
                If (FileIO.FileSystem.FileExists(CalculationsTemplate & "Summary of Temporary Traffic Control Plan Items.xlsx") = False) Then
                    FileSystem.FileCopy(Utilities.ComApp.ActiveWorkspace.ConfigurationVariableValue("PELTELIN_DataTemplates_Calculations_BlankTemplates") & "Summary of Temporary Traffic Control Plan Items.xlsx", CalculationsTemplate & "Summary of Temporary Traffic Control Plan Items.xlsx")
                End If
            Catch ex As Exception
                Console.WriteLine(ex.Message)
            End Try
            Try
                If (FileIO.FileSystem.FileExists(CalculationsTemplate & "Summary of Traffic Monitoring Site Items.xlsx") = False) Then
                    FileSystem.FileCopy(Utilities.ComApp.ActiveWorkspace.ConfigurationVariableValue("PELTELIN_DataTemplates_Calculations_BlankTemplates") & "Summary of Traffic Monitoring Site Items.xlsx", CalculationsTemplate & "Summary of Traffic Monitoring Site Items.xlsx")
                End If
            Catch ex As Exception
                Console.WriteLine(ex.Message)
            End Try
            Try
                If (FileIO.FileSystem.FileExists(CalculationsTemplate & "Summary of Utility Adjustments.xlsx") = False) Then
                    FileSystem.FileCopy(Utilities.ComApp.ActiveWorkspace.ConfigurationVariableValue("PELTELIN_DataTemplates_Calculations_BlankTemplates") & "Summary of Utility Adjustments.xlsx", CalculationsTemplate & "Summary of Utility Adjustments.xlsx")
                End If
            Catch ex As Exception
                Console.WriteLine(ex.Message)
            End Try
            Try
                ' The file name is used literally at both ends, so the source folder must hold a
                ' file spelled exactly as in this string for the copy to take place.
                If (FileIO.FileSystem.FileExists(CalculationsTemplate & "Summary of Utiltiy Items.xlsx") = False) Then
                    FileSystem.FileCopy(Utilities.ComApp.ActiveWorkspace.ConfigurationVariableValue("PELTELIN_DataTemplates_Calculations_BlankTemplates") & "Summary of Utiltiy Items.xlsx", CalculationsTemplate & "Summary of Utiltiy Items.xlsx")
                End If
            Catch ex As Exception
                Console.WriteLine(ex.Message)
            End Try
            Try
                If (FileIO.FileSystem.FileExists(CalculationsTemplate & "Summary of Walls.xlsx") = False) Then
                    FileSystem.FileCopy(Utilities.ComApp.ActiveWorkspace.ConfigurationVariableValue("PELTELIN_DataTemplates_Calculations_BlankTemplates") & "Summary of Walls.xlsx", CalculationsTemplate & "Summary of Walls.xlsx")
                End If
            Catch ex As Exception
                Console.WriteLine(ex.Message)
            End Try
            ' Target folder for the bridge libraries below. Their source folder comes from
            ' PELTELIN_BridgeTemplates, which must end with a separator.
            BridgeTemplates = Utilities.ComApp.ActiveWorkspace.ConfigurationVariableValue("_USTN_WORKSETDGNS") & "Structures\Bridge Templates\"
            Try
                ' The cell libraries, the XML libraries and default.lbclib all come from the same
                ' source folder and keep their names in the workset. Only the file's presence is
                ' checked, never its extension or contents.
                If (FileIO.FileSystem.FileExists(BridgeTemplates & "AuxLib.cel") = False) Then
                    FileSystem.FileCopy(Utilities.ComApp.ActiveWorkspace.ConfigurationVariableValue("PELTELIN_BridgeTemplates") & "AuxLib.cel", BridgeTemplates & "AuxLib.cel")
                End If
            Catch ex As Exception
                Console.WriteLine(ex.Message)
            End Try
            Try
                If (FileIO.FileSystem.FileExists(BridgeTemplates & "BearingLib.cel") = False) Then
                    FileSystem.FileCopy(Utilities.ComApp.ActiveWorkspace.ConfigurationVariableValue("PELTELIN_BridgeTemplates") & "BearingLib.cel", BridgeTemplates & "BearingLib.cel")
                End If
            Catch ex As Exception
                Console.WriteLine(ex.Message)
            End Try
            Try
                If (FileIO.FileSystem.FileExists(BridgeTemplates & "ConnectionPlateLibrary.xml") = False) Then
                    FileSystem.FileCopy(Utilities.ComApp.ActiveWorkspace.ConfigurationVariableValue("PELTELIN_BridgeTemplates") & "ConnectionPlateLibrary.xml", BridgeTemplates & "ConnectionPlateLibrary.xml")
                End If
            Catch ex As Exception
                Console.WriteLine(ex.Message)
            End Try
            Try
                If (FileIO.FileSystem.FileExists(BridgeTemplates & "ConnectorAngleLibrary.xml") = False) Then
                    FileSystem.FileCopy(Utilities.ComApp.ActiveWorkspace.ConfigurationVariableValue("PELTELIN_BridgeTemplates") & "ConnectorAngleLibrary.xml", BridgeTemplates & "ConnectorAngleLibrary.xml")
                End If
            Catch ex As Exception
                Console.WriteLine(ex.Message)
            End Try
            Try
                If (FileIO.FileSystem.FileExists(BridgeTemplates & "CrossFrameLibrary.xml") = False) Then
                    FileSystem.FileCopy(Utilities.ComApp.ActiveWorkspace.ConfigurationVariableValue("PELTELIN_BridgeTemplates") & "CrossFrameLibrary.xml", BridgeTemplates & "CrossFrameLibrary.xml")
                End If
            Catch ex As Exception
                Console.WriteLine(ex.Message)
            End Try
            Try
                If (FileIO.FileSystem.FileExists(BridgeTemplates & "default.lbclib") = False) Then
                    FileSystem.FileCopy(Utilities.ComApp.ActiveWorkspace.ConfigurationVariableValue("PELTELIN_BridgeTemplates") & "default.lbclib", BridgeTemplates & "default.lbclib")
                End If
            Catch ex As Exception
                Console.WriteLine(ex.Message)
            End Try
            Try
                If (FileIO.FileSystem.FileExists(BridgeTemplates & "ElementNumbers_NBI.xml") = False) Then
                    FileSystem.FileCopy(Utilities.ComApp.ActiveWorkspace.ConfigurationVariableValue("PELTELIN_BridgeTemplates") & "ElementNumbers_NBI.xml", BridgeTemplates & "ElementNumbers_NBI.xml")
                End If
            Catch ex As Exception
                Console.WriteLine(ex.Message)
            End Try
            Try
                If (FileIO.FileSystem.FileExists(BridgeTemplates & "ElementNumbers_State.xml") = False) Then
                    FileSystem.FileCopy(Utilities.ComApp.ActiveWorkspace.ConfigurationVariableValue("PELTELIN_BridgeTemplates") & "ElementNumbers_State.xml", BridgeTemplates & "ElementNumbers_State.xml")
                End If
            Catch ex As Exception
                Console.WriteLine(ex.Message)
            End Try
            Try
                If (FileIO.FileSystem.FileExists(BridgeTemplates & "FieldSpliceLibrary.xml") = False) Then
                    FileSystem.FileCopy(Utilities.ComApp.ActiveWorkspace.ConfigurationVariableValue("PELTELIN_BridgeTemplates") & "FieldSpliceLibrary.xml", BridgeTemplates & "FieldSpliceLibrary.xml")
                End If
            Catch ex As Exception
                Console.WriteLine(ex.Message)
            End Try
            Try
                If (FileIO.FileSystem.FileExists(BridgeTemplates & "MaterialLibrary.xml") = False) Then
                    FileSystem.FileCopy(Utilities.ComApp.ActiveWorkspace.ConfigurationVariableValue("PELTELIN_BridgeTemplates") & "MaterialLibrary.xml", BridgeTemplates & "MaterialLibrary.xml")
                End If
            Catch ex As Exception
                Console.WriteLine(ex.Message)
            End Try
            Try
                If (FileIO.FileSystem.FileExists(BridgeTemplates & "PierCellLib.cel") = False) Then
                    FileSystem.FileCopy(Utilities.ComApp.ActiveWorkspace.ConfigurationVariableValue("PELTELIN_BridgeTemplates") & "PierCellLib.cel", BridgeTemplates & "PierCellLib.cel")
                End If
            Catch ex As Exception
                Console.WriteLine(ex.Message)
            End Try
            Try
                If (FileIO.FileSystem.FileExists(BridgeTemplates & "PierLib.xml") = False) Then
                    FileSystem.FileCopy(Utilities.ComApp.ActiveWorkspace.ConfigurationVariableValue("PELTELIN_BridgeTemplates") & "PierLib.xml", BridgeTemplates & "PierLib.xml")
                End If
            Catch ex As Exception
                Console.WriteLine(ex.Message)
            End Try
            Try
                If (FileIO.FileSystem.FileExists(BridgeTemplates & "ShearConnectorLibrary.xml") = False) Then
                    FileSystem.FileCopy(Utilities.ComApp.ActiveWorkspace.ConfigurationVariableValue("PELTELIN_BridgeTemplates") & "ShearConnectorLibrary.xml", BridgeTemplates & "ShearConnectorLibrary.xml")
                End If
            Catch ex As Exception
                Console.WriteLine(ex.Message)
            End Try
            Try
                If (FileIO.FileSystem.FileExists(BridgeTemplates & "StiffenerLibrary.xml") = False) Then
                    FileSystem.FileCopy(Utilities.ComApp.ActiveWorkspace.ConfigurationVariableValue("PELTELIN_BridgeTemplates") & "StiffenerLibrary.xml", BridgeTemplates & "StiffenerLibrary.xml")
                End If
            Catch ex As Exception
                Console.WriteLine(ex.Message)
            End Try
            Try
                If (FileIO.FileSystem.FileExists(BridgeTemplates & "templates.xml") = False) Then
                    FileSystem.FileCopy(Utilities.ComApp.ActiveWorkspace.ConfigurationVariableValue("PELTELIN_BridgeTemplates") & "templates.xml", BridgeTemplates & "templates.xml")
                End If
            Catch ex As Exception
                Console.WriteLine(ex.Message)
            End Try

            ' Nested one level below BridgeTemplates, with its own source variable
            ' PELTELIN_BridgeTemplates_ParametricCells, which must end with a separator like the
            ' others.
            ParametricCells = Utilities.ComApp.ActiveWorkspace.ConfigurationVariableValue("_USTN_WORKSETDGNS") & "Structures\Bridge Templates\Parametric Cells\"
            Try
                ' Names containing spaces need no quoting here because they are passed as whole
                ' strings to FileExists and FileCopy, not as key-ins.
                If (FileIO.FileSystem.FileExists(ParametricCells & "2 Ribbed Slab Abutment.cel") = False) Then
                    FileSystem.FileCopy(Utilities.ComApp.ActiveWorkspace.ConfigurationVariableValue("PELTELIN_BridgeTemplates_ParametricCells") & "2 Ribbed Slab Abutment.cel", ParametricCells & "2 Ribbed Slab Abutment.cel")
                End If
            Catch ex As Exception
                Console.WriteLine(ex.Message)
            End Try
            Try
                If (FileIO.FileSystem.FileExists(ParametricCells & "BarrierSingleSlope42Transition.cel") = False) Then
                    FileSystem.FileCopy(Utilities.ComApp.ActiveWorkspace.ConfigurationVariableValue("PELTELIN_BridgeTemplates_ParametricCells") & "BarrierSingleSlope42Transition.cel", ParametricCells & "BarrierSingleSlope42Transition.cel")
                End If
            Catch ex As Exception
                Console.WriteLine(ex.Message)
            End Try
            Try
                If (FileIO.FileSystem.FileExists(ParametricCells & "BD-622M 1-75 degree.cel") = False) Then
                    FileSystem.FileCopy(Utilities.ComApp.ActiveWorkspace.ConfigurationVariableValue("PELTELIN_BridgeTemplates_ParametricCells") & "BD-622M 1-75 degree.cel", ParametricCells & "BD-622M 1-75 degree.cel")
                End If
            Catch ex As Exception
                Console.WriteLine(ex.Message)
            End Try
            Try
                If (FileIO.FileSystem.FileExists(ParametricCells & "BD-622M 75-90 degree.cel") = False) Then
                    FileSystem.FileCopy(Utilities.ComApp.ActiveWorkspace.ConfigurationVariableValue("PELTELIN_BridgeTemplates_ParametricCells") & "BD-622M 75-90 degree.cel", ParametricCells & "BD-622M 75-90 degree.cel")
                End If
            Catch ex As Exception
                Console.WriteLine(ex.Message)
            End Try
            Try
                If (FileIO.FileSystem.FileExists(ParametricCells & "BD-624M 1-89 degree.cel") = False) Then
                    FileSystem.FileCopy(Utilities.ComApp.ActiveWorkspace.ConfigurationVariableValue("PELTELIN_BridgeTemplates_ParametricCells") & "BD-624M 1-89 degree.cel", ParametricCells & "BD-624M 1-89 degree.cel")
                End If
            Catch ex As Exception
                Console.WriteLine(ex.Message)
            End Try
            Try
                If (FileIO.FileSystem.FileExists(ParametricCells & "Endbent.cel") = False) Then
                    FileSystem.FileCopy(Utilities.ComApp.ActiveWorkspace.ConfigurationVariableValue("PELTELIN_BridgeTemplates_ParametricCells") & "Endbent.cel", ParametricCells & "Endbent.cel")
                End If
            Catch ex As Exception
                Console.WriteLine(ex.Message)
            End Try
            Try
                ' A .dgn file is seeded into the parametric cells folder and checked the same way
                ' as the .cel files.
                If (FileIO.FileSystem.FileExists(ParametricCells & "PELTELIN_Substructure_Parametric_Templates.dgn") = False) Then
                    FileSystem.FileCopy(Utilities.ComApp.ActiveWorkspace.ConfigurationVariableValue("PELTELIN_BridgeTemplates_ParametricCells") & "PELTELIN_Substructure_Parametric_Templates.dgn", ParametricCells & "PELTELIN_Substructure_Parametric_Templates.dgn")
                End If
            Catch ex As Exception
                Console.WriteLine(ex.Message)
            End Try
            Try
                If (FileIO.FileSystem.FileExists(ParametricCells & "inclined Columns Pier.cel") = False) Then
                    FileSystem.FileCopy(Utilities.ComApp.ActiveWorkspace.ConfigurationVariableValue("PELTELIN_BridgeTemplates_ParametricCells") & "inclined Columns Pier.cel", ParametricCells & "inclined Columns Pier.cel")
                End If
            Catch ex As Exception
                Console.WriteLine(ex.Message)
            End Try
            Try
                If (FileIO.FileSystem.FileExists(ParametricCells & "PierSQColumn.cel") = False) Then
                    FileSystem.FileCopy(Utilities.ComApp.ActiveWorkspace.ConfigurationVariableValue("PELTELIN_BridgeTemplates_ParametricCells") & "PierSQColumn.cel", ParametricCells & "PierSQColumn.cel")
                End If
            Catch ex As Exception
                Console.WriteLine(ex.Message)
            End Try
            Try
                If (FileIO.FileSystem.FileExists(ParametricCells & "Kbarrier.cel") = False) Then
                    FileSystem.FileCopy(Utilities.ComApp.ActiveWorkspace.ConfigurationVariableValue("PELTELIN_BridgeTemplates_ParametricCells") & "Kbarrier.cel", ParametricCells & "Kbarrier.cel")
                End If
            Catch ex As Exception
                Console.WriteLine(ex.Message)
            End Try
            Try
                If (FileIO.FileSystem.FileExists(ParametricCells & "PierRdColumn.cel") = False) Then
                    FileSystem.FileCopy(Utilities.ComApp.ActiveWorkspace.ConfigurationVariableValue("PELTELIN_BridgeTemplates_ParametricCells") & "PierRdColumn.cel", ParametricCells & "PierRdColumn.cel")
                End If
            Catch ex As Exception
                Console.WriteLine(ex.Message)
            End Try
            Try
                If (FileIO.FileSystem.FileExists(ParametricCells & "Sheet_Pile.cel") = False) Then
                    FileSystem.FileCopy(Utilities.ComApp.ActiveWorkspace.ConfigurationVariableValue("PELTELIN_BridgeTemplates_ParametricCells") & "Sheet_Pile.cel", ParametricCells & "Sheet_Pile.cel")
                End If
            Catch ex As Exception
                Console.WriteLine(ex.Message)
            End Try
            Try
                ' MS_DEF is read as a single directory path. If that folder does not exist,
                ' GetDirectories throws and the Catch ends the walk with strFolderArray still
                ' empty.
                dirInfo = New DirectoryInfo(Utilities.ComApp.ActiveWorkspace.ConfigurationVariableValue("MS_DEF"))
                ' ReDim to upper bound -1 gives a zero-length array. Length is then 0, and the
                ' first ReDim Preserve below grows it to exactly one slot.
                ReDim strFolderArray(-1)
                Dim directory As DirectoryInfo
                For Each directory In dirInfo.GetDirectories
                    ' Grows the array by one slot. With Length n, ReDim Preserve to upper bound n
                    ' gives n+1 slots, and the new last slot at index Length-1 = n receives the
                    ' folder. From 0 slots, the first folder lands at index 0.
                    ReDim Preserve strFolderArray(strFolderArray.Length)
                    strFolderArray(strFolderArray.Length - 1) = directory.FullName
                    ' Each top-level folder is followed at once by all of its descendants from
                    ' GetAllFolders, so the list is depth-first, e.g. A, A\x, A\x\y, B. An
                    ' unreadable subfolder throws out of GetAllFolders and ends the walk for every
                    ' remaining folder.
                    For Each arrayValue As String In GetAllFolders(directory.FullName)
                        ReDim Preserve strFolderArray(strFolderArray.Length)
                        strFolderArray(strFolderArray.Length - 1) = arrayValue
                    Next
                Next
            Catch ex As Exception
                Console.WriteLine(ex.Message)
            End Try
            ' Registered last, after all the seeding, and only on this path. From here on, every
            ' NewDesignFileEvent also reaches SetupLevelFilter.
            AddHandler Me.NewDesignFileEvent, AddressOf SetupLevelFilter

            Return 0
        End Function
        ''' <summary>
        ''' Builds the host window caption from the workset name, the active file name, the active
        ''' model name and the product name. It needs an active design file and model, and it is
        ''' called only from SetupLevelFilter during design-file events. Although declared as a
        ''' Function, it returns nothing; its effects are the caption and the cFilename field.
        ''' </summary>
        Private Function GetTitle()
            Dim pProductName As String
            Dim pWorksetName As String
            Dim pModelName As String

            ' _USTN_PRODUCT_FULLMARKETINGNAME supplies the product label shown last in the
            ' caption.
            pProductName = Utilities.ComApp.ActiveWorkspace.ConfigurationVariableValue("_USTN_PRODUCT_FULLMARKETINGNAME")
            pWorksetName = Utilities.ComApp.ActiveWorkspace.ConfigurationVariableValue("_USTN_WORKSETNAME")
            ' Name of the active model, shown in parentheses in the caption.
            pModelName = Utilities.ComApp.ActiveModelReference.Name
            ' cFilename is a public field, so the file name last shown in the caption stays
            ' readable by other code until the next call replaces it.
            cFilename = Utilities.ComApp.ActiveDesignFile.Name

            ' Example: workset Proj1, file PLANRD01.dgn and model Default give Workset: Proj1 -
            ' PLANRD01.dgn (Default) followed by a dash and the product name. The caption is
            ' replaced as a whole on each call.
            Utilities.ComApp.Caption = String.Format("Workset: {0} - {1} ({2}) - {3}", pWorksetName, cFilename, pModelName, pProductName)
        End Function
        ''' <summary>
        ''' Returns every folder below the given one at any depth, in depth-first order. A folder
        ''' with no subfolders yields an empty array rather than Nothing. Each level of nesting adds
        ''' one recursive call, and any exception from GetDirectories, such as access denied,
        ''' propagates to the caller.
        ''' </summary>
        Private Function GetAllFolders(ByVal directory As String) As String()
            Dim dirInfo As New DirectoryInfo(directory)
            ' Starts empty so the one-slot growth step below works the same for the first entry. A
            ' leaf folder returns this empty array unchanged.
            Dim strFolderArray() As String = {}
            Dim subDirectory As DirectoryInfo
            For Each subDirectory In dirInfo.GetDirectories
                ReDim Preserve strFolderArray(strFolderArray.Length)
                strFolderArray(strFolderArray.Length - 1) = subDirectory.FullName
                ' The subfolder's own descendants are appended right after it, so a parent always
                ' precedes its children in the result.
                For Each arrayValue In GetAllFolders(subDirectory.FullName)
                    ReDim Preserve strFolderArray(strFolderArray.Length)
                    strFolderArray(strFolderArray.Length - 1) = arrayValue
                Next
            Next
            Return strFolderArray
        End Function
        ''' <summary>
        ''' The Handles clause makes this run for every design-file event, but it acts only before a
        ''' file closes. It chooses key-ins by the closing file's extension: .dgn gets font cleanup,
        ''' while .dgnlib and .cel also get workset disassociation and the TimedForm.exe key-in.
        ''' Every extension gets active cell clear. Key-ins are queued through CadInputQueue in the
        ''' order written.
        ''' </summary>
        Public Sub Filecloser(sender As Object, e As NewDesignFileEventArgs) Handles MyBase.NewDesignFileEvent
            ' Built on every event, used or not. CIVIL_ORGANIZATION_STANDARDS must end with a
            ' separator so that mdlapps\ joins correctly.
            Dim ReloadFiles As String = Utilities.ComApp.ActiveWorkspace.ConfigurationVariableValue("CIVIL_ORGANIZATION_STANDARDS") & "mdlapps\TimedForm.exe"
            ' Any other WhenCode value passes through without sending a key-in.
            If e.WhenCode = NewDesignFileEventArgs.When.BeforeDesignFileClose Then
                ' GetExtension returns the extension with its leading dot, for example ".dgnlib"
                ' for "Levels.dgnlib". It is lower-cased, so "Plan.DGN" takes the ".dgn" branch.
                Dim fileExtension As String = Path.GetExtension(Utilities.ComApp.ActiveDesignFile.FullName).ToLowerInvariant()
                ' The extension tests are separate If statements rather than one chain. Since an
                ' extension has a single value, at most one of the three branches runs.
                If fileExtension = ".dgn" Then
                    ' The loop variable is never read, so the same key-in is sent once per model;
                    ' a file with three models queues delete unused fonts three times.
                    For Each mf As ModelReference In Utilities.ComApp.ActiveDesignFile.Models
                        'Delete unused Fonts
                        Utilities.ComApp.CadInputQueue.SendCommand("delete unused fonts")
                    Next
                End If
                If fileExtension = ".dgnlib" Then
                    For Each mf As ModelReference In Utilities.ComApp.ActiveDesignFile.Models
                        'Delete unused Fonts
                        Utilities.ComApp.CadInputQueue.SendCommand("delete unused fonts")
                    Next
                    ' Sent only for .dgnlib closes, after the font cleanup. It is followed by a
                    ' key-in made of a percent sign joined to the full TimedForm.exe path.
                    Utilities.ComApp.CadInputQueue.SendCommand("file disassociateworkset")
                    Utilities.ComApp.CadInputQueue.SendCommand("%" & ReloadFiles)
                End If
                ' Sits outside every extension branch, so it is sent for each closing file,
                ' including .dgn and any other extension. For a .dgnlib it follows the reload
                ' key-in; for a .cel it precedes that file's own branch.
                Utilities.ComApp.CadInputQueue.SendCommand("active cell clear")
                ' Repeats the .dgnlib steps in the same order: font cleanup per model, workset
                ' disassociation, then the TimedForm.exe key-in.
                If fileExtension = ".cel" Then
                    For Each mf As ModelReference In Utilities.ComApp.ActiveDesignFile.Models
                        'Delete unused Fonts
                        Utilities.ComApp.CadInputQueue.SendCommand("delete unused fonts")
                    Next
                    Utilities.ComApp.CadInputQueue.SendCommand("file disassociateworkset")
                    Utilities.ComApp.CadInputQueue.SendCommand("%" & ReloadFiles)
                End If
            End If

        End Sub

        ''' <summary>
        ''' Handler added at the end of Run. It shows the wait cursor on every event but picks a
        ''' level filter only after a file opens. The caption refresh at the end runs for every
        ''' event, whatever its WhenCode.
        ''' </summary>
        Private Sub SetupLevelFilter(sender As Object, e As NewDesignFileEventArgs)
            ' Cursor.Current is set before WhenCode is checked, so close events also switch to the
            ' wait cursor.
            System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
            ' At AfterDesignFileOpen the new file is already active, so its name drives the filter
            ' choice.
            If e.WhenCode = NewDesignFileEventArgs.When.AfterDesignFileOpen Then
                ' Only the exact value "1" turns on the prefix-based filters. Any other value of
                ' PELTELIN_LEVELFILTERS selects all levels.
                If Utilities.ComApp.ActiveWorkspace.ConfigurationVariableValue("PELTELIN_LEVELFILTERS") = "1" Then
                    ' Name holds the file name without its folder, e.g. PLANRD01.dgn.
                    oFileName = Utilities.ComApp.ActiveDesignFile.Name
                    ' Left returns the whole string when it is shorter than six characters. For
                    ' example, ab.dgn stays ab.dgn, matches no Case and falls back to all levels.
                    oFileName = Left(oFileName, 6)
                    ' GetFilter ignores both arguments and works on the oFileName and oLastPiece
                    ' fields. Because oLastPiece is passed ByVal, the result reaches the next line
                    ' only through the field, which GetFilter sets on every call.
                    GetFilter(oFileName, oLastPiece)
                    ' Example: PLANRD01.dgn gives PLANRD, GetFilter sets Standards.planrd, and the
                    ' key-in sent is active level filter Standards.planrd.
                    Utilities.ComApp.CadInputQueue.SendCommand("active level filter " & oLastPiece)
                Else
                    ' This is the same key-in that GetFilter's fallback produces, so an unmatched
                    ' prefix and a disabled setting end up with the same filter.
                    Utilities.ComApp.CadInputQueue.SendCommand("active level filter all levels")
                End If
            End If
            ' Outside the WhenCode test, so it also runs on close and other events, reading
            ' whatever design file and model are active at that moment.
            GetTitle()
        End Sub
        ''' <summary>
        ''' Terminates the current session's process if it carries one of the listed names.
        ''' Each product has its own Try, so a failure on one product still lets the later products
        ''' be tried. Within one product, an exception stops the remaining processes of that name.
        ''' The function assigns no return value.
        ''' </summary>
        Private Function ExitProcess()
            ' All five lists are captured before any kill, so each is a snapshot of the processes
            ' running at this moment. Names are given without the .exe extension.
            Dim ORD As Process() = Process.GetProcessesByName("OpenRoadsDesigner")
            Dim MELTARA As Process() = Process.GetProcessesByName("OpenBridgeModeler")
            Dim OBD As Process() = Process.GetProcessesByName("OpenBridgeDesigner")
            Dim MSTN As Process() = Process.GetProcessesByName("microstation")
            Dim PRO As Process() = Process.GetProcessesByName("ProStructures")

            Try
                ' Try To end all instances of the specified Application.
                For Each proc As Process In MELTARA
                    ' Every process other than this session's own is skipped. At most the current
                    ' process is killed, and only if it carries this name; other sessions of the
                    ' same product keep running.
                    If proc.Id <> Process.GetCurrentProcess().Id Then Continue For
                    proc.Kill()
                    ' When proc is the current process, Kill ends it here and WaitForExit never
                    ' returns. If Kill fails, the Catch below logs the failure and the next name
                    ' is tried.
                    proc.WaitForExit()
                Next
            Catch ex As Exception
                ' ToString logs the full exception with its stack trace, unlike the message-only
                ' logging in Run.
                Console.WriteLine(ex.ToString)
            End Try
            ' The names are tried in this order. The first list that contains the current process
            ' ends the session, so a later block does anything only when no earlier list held the
            ' current process.
            Try
                For Each proc As Process In OBD
                    If proc.Id <> Process.GetCurrentProcess().Id Then Continue For
                    proc.Kill()
                    proc.WaitForExit()
                Next

            Catch ex As Exception
                Console.WriteLine(ex.ToString)
            End Try
            Try
                For Each proc As Process In ORD
                    If proc.Id <> Process.GetCurrentProcess().Id Then Continue For
                    proc.Kill()
                    proc.WaitForExit()
                Next

            Catch ex As Exception
                Console.WriteLine(ex.ToString)
            End Try
            Try
                For Each proc As Process In MSTN
                    If proc.Id <> Process.GetCurrentProcess().Id Then Continue For
                    proc.Kill()
                    proc.WaitForExit()
                Next

            Catch ex As Exception
                Console.WriteLine(ex.ToString)
            End Try
            Try
                For Each proc As Process In PRO
                    If proc.Id <> Process.GetCurrentProcess().Id Then Continue For
                    proc.Kill()
                    proc.WaitForExit()
                Next

            Catch ex As Exception
                Console.WriteLine(ex.ToString)
            End Try
        End Function
        ''' <summary>
        ''' These fields carry state between SetupLevelFilter, GetFilter and GetTitle and persist
        ''' from one file to the next. oFileName is overwritten on every open, oLastPiece on every
        ''' GetFilter call, and cFilename on every GetTitle call.
        ''' </summary>
        Public oFileName As String
        Public cFilename As String
        Public oLastPiece As String

        ''' <summary>
        ''' Maps the upper-cased six-character prefix held in oFileName to a level filter name in
        ''' oLastPiece. The parameters are not read and no value is returned. Callers must set
        ''' oFileName first and read oLastPiece afterwards, as SetupLevelFilter does.
        ''' </summary>
        Public Function GetFilter(ByVal FileName As String, ByVal LastPiece As String) As String
            ' Upper-casing the field itself lets planrd01.dgn and PLANRD01.dgn both reach Case
            ' PLANRD; after the call, oFileName holds the upper-cased prefix. ToUpper uses the
            ' current culture, and oFileName must not be Nothing here.
            oFileName = oFileName.ToUpper()

            ' A prefix with no matching Case sets oLastPiece to all levels. Only the first
            ' matching Case runs, so each label should
            ' appear once; apart from that their order has no effect.
            Select Case oFileName
                ' ABORRD, like MBORRD, PBORRD, CPTSRD, SLBRIT and the BORH and SPTB entries,
                ' selects Standards.geotech.
                Case "ABORRD"
                    oLastPiece = "Standards.geotech"
                Case "ALGNBR"
                    'Bridge Approaches
                    oLastPiece = "Standards.algnrd"
                Case "ALGNEM"
                    'Bridge Approaches
                    oLastPiece = "Standards.algnrd"
                Case "ALGNRD"
                    'Bridge Approaches - No Longer used in Product Line.
                    oLastPiece = "Standards.algnrd"
                Case "AMGMRD"
                    'No File Name
                    oLastPiece = "Standards.Open"
                Case "AUTOSP"
                    'Working Directory No File
                    oLastPiece = "Standards.autosp"
                Case "BDBREM"
                    'No File Name
                    oLastPiece = "Standards.planrd"
                Case "BDBRRD"
                    'No File Name
                    oLastPiece = "Standards.planrd"
                Case "BDDMRD"
                    'No File Name
                    oLastPiece = "Standards.planrd"
                Case "BDPLEM"
                    'Bikeway Cell
                    oLastPiece = "Standards.planrd"
                Case "BDPLIT"
                    'Bikeway Cell
                    oLastPiece = "Standards.planrd"
                Case "BDPLLD"
                    'Bikeway Cell
                    oLastPiece = "Standards.planrd"
                Case "BDPLLT"
                    'Bikeway Cell
                    oLastPiece = "Standards.planrd"
                Case "BDPLRD"
                    'Bikeway Cell
                    oLastPiece = "Standards.planrd"
                Case "BDPLSG"
                    'Bikeway Cell
                    oLastPiece = "Standards.planrd"
                Case "BDPLSP"
                    'Bikeway Cell
                    oLastPiece = "Standards.planrd"
                Case "BDPLUW"
                    'Bikeway Cell
                    oLastPiece = "Standards.planrd"
                Case "BDPPEM"
                    'Bikeway Cell
                    oLastPiece = "Standards.plprrd"
                Case "BDPPRD"
                    'Bikeway Cell
                    oLastPiece = "Standards.plprrd"
                Case "BDPREM"
                    'Bikeway Cell
                    oLastPiece = "Standards.plprrd"
                Case "BDPRRD"
                    'Bikeway Cell
                    oLastPiece = "Standards.plprrd"
                Case "BDXSEM"
                    'Bikeway Cell
                    oLastPiece = "Standards.rdxsrd"
                Case "BDXSIT"
                    'Bikeway Cell
                    oLastPiece = "Standards.rdxsrd"
                Case "BDXSRD"
                    'Bikeway Cell
                    oLastPiece = "Standards.rdxsrd"
                Case "BDXSSP"
                    'Bikeway Cell
                    oLastPiece = "Standards.rdxssp"
                Case "BHRSRD"
                    oLastPiece = "Standards.planrd"
                ' BIKESP and SAPMSP select Standards.dsgnsp, the same filter as DSGNSP.
                Case "BIKESP"
                    oLastPiece = "Standards.dsgnsp"
                Case "BKSWEM"
                    oLastPiece = "Standards.plprrd"
                Case "BKSWRD"
                    oLastPiece = "Standards.plprrd"
                Case "BORHLT"
                    '@see {BORHTL}
                    oLastPiece = "Standards.geotech"
                Case "BRHYRD"
                    oLastPiece = "Standards.planrd"
                ' All eight CESS prefixes share Standards.planrd whatever their last two letters,
                ' as do the GNNT, MTPL and TEXT families below.
                Case "CESSEM"
                    oLastPiece = "Standards.planrd"
                Case "CESSIT"
                    oLastPiece = "Standards.planrd"
                Case "CESSLD"
                    oLastPiece = "Standards.planrd"
                Case "CESSLT"
                    oLastPiece = "Standards.planrd"
                Case "CESSRD"
                    oLastPiece = "Standards.planrd"
                Case "CESSSG"
                    oLastPiece = "Standards.planrd"
                Case "CESSSP"
                    oLastPiece = "Standards.planrd"
                Case "CESSUW"
                    oLastPiece = "Standards.planrd"
                ' The CLIP family is uniform: every suffix selects Standards.cliprd.
                Case "CLIPEM"
                    oLastPiece = "Standards.cliprd"
                Case "CLIPIT"
                    oLastPiece = "Standards.cliprd"
                Case "CLIPLD"
                    oLastPiece = "Standards.cliprd"
                Case "CLIPLT"
                    oLastPiece = "Standards.cliprd"
                Case "CLIPRD"
                    oLastPiece = "Standards.cliprd"
                Case "CLIPSG"
                    oLastPiece = "Standards.cliprd"
                Case "CLIPSP"
                    oLastPiece = "Standards.cliprd"
                Case "CLIPUW"
                    oLastPiece = "Standards.cliprd"
                Case "CNPLLT"
                    oLastPiece = "Standards.dsgnlt"
                Case "CPTSRD"
                    oLastPiece = "Standards.geotech"
                ' The CS, MM and RW cover, detail and key map prefixes, together with RWFACS,
                ' select Standards.RightOfWay.
                Case "CSCOVR"
                    oLastPiece = "Standards.RightOfWay"
                Case "CSDETL"
                    oLastPiece = "Standards.RightOfWay"
                Case "CSINRD"
                    oLastPiece = "Standards.planrd"
                Case "CSKEYM"
                    oLastPiece = "Standards.RightOfWay"
                Case "CTLSEM"
                    oLastPiece = "Standards.planrd"
                Case "CTLSRD"
                    oLastPiece = "Standards.planrd"
                Case "CURCEM"
                    oLastPiece = "Standards.planrd"
                Case "CURCRD"
                    oLastPiece = "Standards.planrd"
                Case "DETLLD"
                    oLastPiece = "Standards.Open"
                Case "DRDTRD"
                    oLastPiece = "Standards.drdtrd"
                Case "DREXCN"
                    oLastPiece = "Standards.drexrd"
                Case "DREXRD"
                    oLastPiece = "Standards.drexrd"
                Case "DRFLRD"
                    oLastPiece = "Standards.drprrd"
                Case "DRMPRD"
                    'GuideRail - Open Roads Designer
                    'Already Handled by ORD
                    oLastPiece = "Standards.drmprd"
                Case "DROMRD"
                    oLastPiece = "Standards.planrd"
                Case "DRPRCN"
                    'GuideRail - Open Roads Designer
                    oLastPiece = "Standards.drprrd"
                Case "DRPRRD"
                    'GuideRail - Open Roads Designer
                    oLastPiece = "Standards.drprrd"
                Case "DRXSCN"
                    'GuideRail - Open Roads Designer
                    oLastPiece = "Standards.rdxsrd"
                ' DRXSRD selects Standards.drxsrd while DRXSCN above selects Standards.rdxsrd, so
                ' in this family the suffix changes the filter.
                Case "DRXSRD"
                    'GuideRail - Open Roads Designer
                    oLastPiece = "Standards.drxsrd"
                Case "DSGNCN"
                    'no file - Standards.SIGN for piece is not correct
                    oLastPiece = "Standards.dsgnrd"
                Case "DSGNEM"
                    'no file - Standards.SIGN for piece is not correct
                    oLastPiece = "Standards.dsgnrd"
                ' Within DSGN the filter follows the suffix: IT gives itssp, LD gives dsgnld, LT
                ' gives dsgnlt, SG gives dsgnsg and SP gives dsgnsp, while CN, EM and RD give
                ' dsgnrd.
                Case "DSGNIT"
                    oLastPiece = "Standards.itssp"
                Case "DSGNLD"
                    oLastPiece = "Standards.dsgnld"
                Case "DSGNLT"
                    oLastPiece = "Standards.dsgnlt"
                Case "DSGNRD"
                    oLastPiece = "Standards.dsgnrd"
                Case "DSGNSG"
                    oLastPiece = "Standards.dsgnsg"
                Case "DSGNSP"
                    oLastPiece = "Standards.dsgnsp"
                Case "DSLTIT"
                    oLastPiece = "Standards.itssp"
                Case "DSPFCN"
                    oLastPiece = "Standards.plprrd"
                ' DSPFEM is the one DSPF entry that selects Standards.planrd; the CN, RD and UW
                ' entries select Standards.plprrd.
                Case "DSPFEM"
                    oLastPiece = "Standards.planrd"
                Case "DSPFRD"
                    oLastPiece = "Standards.plprrd"
                Case "DSPFUW"
                    oLastPiece = "Standards.plprrd"
                Case "DSPMIT"
                    oLastPiece = "Standards.itssp"
                Case "GCTREM"
                    oLastPiece = "Standards.dtmrd"
                Case "GDTMBR"
                    oLastPiece = "Standards.gdtmrd"
                Case "GDTMEM"
                    oLastPiece = "Standards.gdtmrd"
                Case "GDTMRD"
                    oLastPiece = "Standards.gdtmrd"
                Case "GISPAR"
                    oLastPiece = "Standards.gispar"
                Case "GKLNRD"
                    oLastPiece = "Standards.survrd"
                Case "GNNTEM"
                    oLastPiece = "Standards.planrd"
                Case "GNNTIT"
                    oLastPiece = "Standards.planrd"
                Case "GNNTLD"
                    oLastPiece = "Standards.planrd"
                Case "GNNTLT"
                    oLastPiece = "Standards.planrd"
                Case "GNNTRD"
                    oLastPiece = "Standards.planrd"
                Case "GNNTSG"
                    oLastPiece = "Standards.planrd"
                Case "GNNTSP"
                    oLastPiece = "Standards.planrd"
                Case "GNNTUW"
                    oLastPiece = "Standards.planrd"
                Case "GRDTLD"
                    oLastPiece = "Standards.planrd"
                Case "GSWKIT"
                    oLastPiece = "Standards.gswksp"
                Case "GSWKSG"
                    oLastPiece = "Standards.gswksp"
                Case "GSWKSP"
                    oLastPiece = "Standards.gswksp"
                Case "HSDTLD"
                    oLastPiece = "Standards.planrd"
                Case "INTDEM"
                    oLastPiece = "Standards.planrd"
                Case "INTDIT"
                    oLastPiece = "Standards.planrd"
                Case "INTDRD"
                    oLastPiece = "Standards.planrd"
                Case "INTPEM"
                    oLastPiece = "Standards.plprrd"
                Case "INTPRD"
                    oLastPiece = "Standards.plprrd"
                ' All four IRR entries select Standards.irrgld.
                Case "IRRDLD"
                    oLastPiece = "Standards.irrgld"
                Case "IRRGLD"
                    oLastPiece = "Standards.irrgld"
                Case "IRRPLD"
                    oLastPiece = "Standards.irrgld"
                Case "IRRQLD"
                    oLastPiece = "Standards.irrgld"
                Case "JCDTIT"
                    oLastPiece = "Standards.Open"
                Case "JCDTLT"
                    oLastPiece = "Standards.Open"
                ' Every KEYS prefix selects Standards.keysht.
                Case "KEYSEM"
                    oLastPiece = "Standards.keysht"
                Case "KEYSIT"
                    oLastPiece = "Standards.keysht"
                Case "KEYSLD"
                    oLastPiece = "Standards.keysht"
                Case "KEYSLT"
                    oLastPiece = "Standards.keysht"
                Case "KEYSRD"
                    oLastPiece = "Standards.keysht"
                Case "KEYSSG"
                    oLastPiece = "Standards.keysht"
                Case "KEYSSP"
                    oLastPiece = "Standards.keysht"
                Case "KEYSUW"
                    oLastPiece = "Standards.keysht"
                Case "LDPREM"
                    oLastPiece = "Standards.plprrd"
                Case "LDPRRD"
                    oLastPiece = "Standards.plprrd"
                Case "LDXSEM"
                    oLastPiece = "Standards.rdxsrd"
                Case "LDXSRD"
                    oLastPiece = "Standards.rdxsrd"
                ' BORHTL and BORHLT above both select Standards.geotech.
                Case "BORHTL"
                    oLastPiece = "Standards.geotech"
                Case "LUDTIT"
                    oLastPiece = "Standards.Open"
                Case "LUDTLT"
                    oLastPiece = "Standards.dsgnlt"
                Case "MBORRD"
                    oLastPiece = "Standards.geotech"
                Case "MISSTR"
                    oLastPiece = "Standards.Structures"
                Case "MITGEM"
                    oLastPiece = "Standards.planrd"
                Case "MITGRD"
                    oLastPiece = "Standards.planrd"
                Case "MMCOVR"
                    oLastPiece = "Standards.RightOfWay"
                Case "MMDETL"
                    oLastPiece = "Standards.RightOfWay"
                Case "MMKEYM"
                    oLastPiece = "Standards.RightOfWay"
                Case "MSARSP"
                    oLastPiece = "Standards.msarsp"
                Case "MODLRD"
                    oLastPiece = "Standards.dsgnrd"
                Case "MSSGIT"
                    oLastPiece = "Standards.itssp"
                Case "MSSGSG"
                    oLastPiece = "Standards.dsgnsg"
                Case "MTPLEM"
                    oLastPiece = "Standards.planrd"
                Case "MTPLIT"
                    oLastPiece = "Standards.planrd"
                Case "MTPLLD"
                    oLastPiece = "Standards.planrd"
                Case "MTPLLT"
                    oLastPiece = "Standards.planrd"
                Case "MTPLRD"
                    oLastPiece = "Standards.planrd"
                Case "MTPLSG"
                    oLastPiece = "Standards.planrd"
                Case "MTPLSP"
                    oLastPiece = "Standards.planrd"
                Case "MTPLUW"
                    oLastPiece = "Standards.planrd"
                ' The MTPR family selects Standards.plprrd for every suffix, while the MTPL family
                ' above selects Standards.planrd.
                Case "MTPREM"
                    oLastPiece = "Standards.plprrd"
                Case "MTPRIT"
                    oLastPiece = "Standards.plprrd"
                Case "MTPRLD"
                    oLastPiece = "Standards.plprrd"
                Case "MTPRLT"
                    oLastPiece = "Standards.plprrd"
                Case "MTPRRD"
                    oLastPiece = "Standards.plprrd"
                Case "MTPRSG"
                    oLastPiece = "Standards.plprrd"
                Case "MTPRSP"
                    oLastPiece = "Standards.plprrd"
                Case "MTPRUW"
                    oLastPiece = "Standards.plprrd"
                Case "NWDTIT"
                    oLastPiece = "Standards.Open"
                Case "NWLYIT"
                    oLastPiece = "Standards.Open"
                Case "PBORRD"
                    oLastPiece = "Standards.geotech"
                Case "PDPLEM"
                    oLastPiece = "Standards.drprrd"
                Case "PDPLRD"
                    oLastPiece = "Standards.drprrd"
                ' PDXSCN selects Standards.rdxsrd, while PDXSEM and PDXSRD select
                ' Standards.pdxsrd.
                Case "PDXSCN"
                    oLastPiece = "Standards.rdxsrd"
                Case "PDXSEM"
                    oLastPiece = "Standards.pdxsrd"
                Case "PDXSRD"
                    oLastPiece = "Standards.pdxsrd"
                Case "PLANEM"
                    oLastPiece = "Standards.planrd"
                Case "PLANIT"
                    oLastPiece = "Standards.planrd"
                Case "PLANLD"
                    oLastPiece = "Standards.planrd"
                Case "PLANLT"
                    oLastPiece = "Standards.planrd"
                Case "PLANRD"
                    oLastPiece = "Standards.planrd"
                ' PLANSG is the one PLAN entry that selects Standards.dsgnsg; every other PLAN
                ' suffix selects Standards.planrd.
                Case "PLANSG"
                    oLastPiece = "Standards.dsgnsg"
                Case "PLANSP"
                    oLastPiece = "Standards.planrd"
                Case "PLANUW"
                    oLastPiece = "Standards.planrd"
                Case "PLAYEM"
                    oLastPiece = "Standards.planrd"
                Case "PLAYIT"
                    oLastPiece = "Standards.planrd"
                Case "PLAYLD"
                    oLastPiece = "Standards.planrd"
                Case "PLAYRD"
                    oLastPiece = "Standards.planrd"
                Case "PLDTIT"
                    oLastPiece = "Standards.Open"
                Case "PLDTLT"
                    oLastPiece = "Standards.Open"
                Case "PLDTSG"
                    oLastPiece = "Standards.dsgnsg"
                Case "PLPREM"
                    oLastPiece = "Standards.plprrd"
                Case "PLPRRD"
                    oLastPiece = "Standards.plprrd"
                Case "PLPRUW"
                    oLastPiece = "Standards.plprrd"
                Case "PRDSEM"
                    oLastPiece = "Standards.planrd"
                Case "PRDSRD"
                    oLastPiece = "Standards.plprrd"
                Case "PROFEM"
                    oLastPiece = "Standards.plprrd"
                Case "PROFRD"
                    oLastPiece = "Standards.plprrd"
                Case "PROFUW"
                    oLastPiece = "Standards.plprrd"
                ' The QTDS and QUAN entries share Standards.qtdsrd.
                Case "QTDSEM"
                    oLastPiece = "Standards.qtdsrd"
                Case "QTDSRD"
                    oLastPiece = "Standards.qtdsrd"
                Case "QUANEM"
                    oLastPiece = "Standards.qtdsrd"
                Case "QUANRD"
                    oLastPiece = "Standards.qtdsrd"
                Case "RDXSCN"
                    'Cutsheets - Open Roads Designer
                    'Already Handled by ORD
                    oLastPiece = "Standards.rdxsrd"
                Case "RDXSEM"
                    oLastPiece = "Standards.rdxsrd"
                Case "RDXSRD"
                    oLastPiece = "Standards.rdxsrd"
                ' RDXSSP is the one RDXS entry with Standards.rdxssp; CN, EM and RD select
                ' Standards.rdxsrd.
                Case "RDXSSP"
                    'has no file name.
                    oLastPiece = "Standards.rdxssp"
                Case "RWCOVR"
                    oLastPiece = "Standards.RightOfWay"
                Case "RWDETL"
                    oLastPiece = "Standards.RightOfWay"
                Case "RWDTEM"
                    oLastPiece = "Standards.rwdtrd"
                Case "RWDTRD"
                    oLastPiece = "Standards.rwdtrd"
                Case "RWFACS"
                    oLastPiece = "Standards.RightOfWay"
                Case "RWKEYM"
                    oLastPiece = "Standards.RightOfWay"
                Case "SAPMSP"
                    'Drive Planner Placement of signs - No File just a Post.
                    oLastPiece = "Standards.dsgnsp"
                Case "SBVHEM"
                    oLastPiece = "Standards.planrd"
                Case "SBVHRD"
                    oLastPiece = "Standards.planrd"
                Case "SBVHUW"
                    oLastPiece = "Standards.planrd"
                ' The SCGD and SCGP entries select Standards.dsgnld, while SCGREM and SCGRRD
                ' select Standards.planrd.
                Case "SCGDLD"
                    oLastPiece = "Standards.dsgnld"
                Case "SCGDRD"
                    oLastPiece = "Standards.dsgnld"
                Case "SCGPLD"
                    oLastPiece = "Standards.dsgnld"
                Case "SCGPRD"
                    oLastPiece = "Standards.dsgnld"
                Case "SCGREM"
                    oLastPiece = "Standards.planrd"
                Case "SCGRRD"
                    oLastPiece = "Standards.planrd"
                Case "SGDTIT"
                    oLastPiece = "Standards.Open"
                Case "SPTBSG"
                    '@see {SPTBSP}
                    oLastPiece = "Standards.geotech"
                ' All twelve SIGN prefixes select Standards.Open.
                Case "SIGNCB"
                    oLastPiece = "Standards.Open"
                Case "SIGNCN"
                    oLastPiece = "Standards.Open"
                Case "SIGNEM"
                    oLastPiece = "Standards.Open"
                Case "SIGNIT"
                    oLastPiece = "Standards.Open"
                Case "SIGNLD"
                    oLastPiece = "Standards.Open"
                Case "SIGNLT"
                    oLastPiece = "Standards.Open"
                Case "SIGNPC"
                    oLastPiece = "Standards.Open"
                Case "SIGNRD"
                    oLastPiece = "Standards.Open"
                Case "SIGNSG"
                    oLastPiece = "Standards.Open"
                Case "SIGNSP"
                    oLastPiece = "Standards.Open"
                Case "SIGNUW"
                    oLastPiece = "Standards.Open"
                Case "SIGNVU"
                    oLastPiece = "Standards.Open"
                Case "SLBRIT"
                    oLastPiece = "Standards.geotech"
                Case "SPTBSP"
                    '@see {SPTBSG}
                    oLastPiece = "Standards.geotech"
                ' The SPDT entries select Standards.Open for every suffix.
                Case "SPDTEM"
                    oLastPiece = "Standards.Open"
                Case "SPDTIT"
                    oLastPiece = "Standards.Open"
                Case "SPDTRD"
                    oLastPiece = "Standards.Open"
                Case "SPDTSP"
                    oLastPiece = "Standards.Open"
                Case "SPLYIT"
                    oLastPiece = "Standards.planrd"
                Case "SPSGIT"
                    oLastPiece = "Standards.Open"
                Case "SPSGSP"
                    oLastPiece = "Standards.Open"
                Case "SRPTIT"
                    'No File Name
                    oLastPiece = "Standards.itssp"
                Case "SRPTLT"
                    oLastPiece = "Standards.Open"
                Case "SSDTIT"
                    oLastPiece = "Standards.planrd"
                Case "SSDTSG"
                    oLastPiece = "Standards.dsgnsg"
                Case "SSXSIT"
                    oLastPiece = "Standards.rdxssp"
                Case "SUMDRD"
                    oLastPiece = "Standards.planrd"
                Case "SUMQEM"
                    oLastPiece = "Standards.planrd"
                Case "SUMQRD"
                    oLastPiece = "Standards.planrd"
                Case "SURVRD"
                    oLastPiece = "Standards.survrd"
                Case "SWPPEM"
                    oLastPiece = "Standards.planrd"
                Case "SWPPRD"
                    oLastPiece = "Standards.plprrd"
                ' Every TABQ prefix selects Standards.planrd.
                Case "TABQIT"
                    oLastPiece = "Standards.planrd"
                Case "TABQLD"
                    oLastPiece = "Standards.planrd"
                Case "TABQLT"
                    oLastPiece = "Standards.planrd"
                Case "TABQSG"
                    oLastPiece = "Standards.planrd"
                Case "TABQSP"
                    oLastPiece = "Standards.planrd"
                Case "TABQUW"
                    oLastPiece = "Standards.planrd"
                Case "TCDSCN"
                    oLastPiece = "Standards.tcdsrd"
                Case "TCDSEM"
                    oLastPiece = "Standards.tcdsrd"
                Case "TCDSRD"
                    oLastPiece = "Standards.tcdsrd"
                Case "TCDTEM"
                    oLastPiece = "Standards.tcdsrd"
                ' TCDTIT selects Standards.itssp and TCTYRD selects Standards.Open. The TCGN
                ' entries select Standards.planrd, and every other TC entry selects
                ' Standards.tcdsrd.
                Case "TCDTIT"
                    oLastPiece = "Standards.itssp"
                Case "TCDTRD"
                    oLastPiece = "Standards.tcdsrd"
                Case "TCGNEM"
                    oLastPiece = "Standards.planrd"
                Case "TCGNRD"
                    oLastPiece = "Standards.planrd"
                Case "TCPLEM"
                    oLastPiece = "Standards.tcdsrd"
                Case "TCPLLD"
                    oLastPiece = "Standards.tcdsrd"
                Case "TCPLRD"
                    oLastPiece = "Standards.tcdsrd"
                Case "TCTYEM"
                    oLastPiece = "Standards.tcdsrd"
                Case "TCTYRD"
                    oLastPiece = "Standards.Open"
                Case "TEXTCN"
                    oLastPiece = "Standards.planrd"
                Case "TEXTDR"
                    oLastPiece = "Standards.planrd"
                Case "TEXTEM"
                    oLastPiece = "Standards.planrd"
                Case "TEXTIT"
                    oLastPiece = "Standards.planrd"
                Case "TEXTLD"
                    oLastPiece = "Standards.planrd"
                Case "TEXTLT"
                    oLastPiece = "Standards.planrd"
                Case "TEXTRD"
                    oLastPiece = "Standards.planrd"
                Case "TEXTSG"
                    oLastPiece = "Standards.planrd"
                Case "TEXTSP"
                    oLastPiece = "Standards.planrd"
                Case "TEXTUW"
                    oLastPiece = "Standards.planrd"
                Case "TMOTLD"
                    oLastPiece = "Standards.dsgnld"
                Case "TMSSRD"
                    oLastPiece = "Standards.Open"
                ' Every TOPO prefix, and TREERD further down, selects Standards.topord.
                Case "TOPOCN"
                    oLastPiece = "Standards.topord"
                Case "TOPOEM"
                    oLastPiece = "Standards.topord"
                Case "TOPOLD"
                    oLastPiece = "Standards.topord"
                Case "TOPOLT"
                    oLastPiece = "Standards.topord"
                Case "TOPORD"
                    oLastPiece = "Standards.topord"
                Case "TOPOSG"
                    oLastPiece = "Standards.topord"
                Case "TOPOSP"
                    oLastPiece = "Standards.topord"
                Case "TOPOUW"
                    oLastPiece = "Standards.topord"
                ' The TRDC and TRDP entries, like TMOTLD, select Standards.dsgnld.
                Case "TRDCLD"
                    oLastPiece = "Standards.dsgnld"
                Case "TRDCRD"
                    oLastPiece = "Standards.dsgnld"
                Case "TRDPLD"
                    oLastPiece = "Standards.dsgnld"
                Case "TRDPRD"
                    oLastPiece = "Standards.dsgnld"
                Case "TREERD"
                    oLastPiece = "Standards.topord"
                Case "TYPDEM"
                    oLastPiece = "Standards.typdrd"
                Case "TYPDRD"
                    oLastPiece = "Standards.typdrd"
                Case "TYPSEM"
                    oLastPiece = "Standards.Open"
                Case "TYPSRD"
                    oLastPiece = "Standards.Open"
                ' UTAD, UTEX and UTPR each map all their suffixes to one filter of their own, and
                ' the UTVH entries share Standards.utexrd with UTEX.
                Case "UTADEM"
                    oLastPiece = "Standards.utadrd"
                Case "UTADIT"
                    oLastPiece = "Standards.utadrd"
                Case "UTADRD"
                    oLastPiece = "Standards.utadrd"
                Case "UTADUW"
                    oLastPiece = "Standards.utadrd"
                Case "UTDTUW"
                    oLastPiece = "Standards.Open"
                Case "UTEXCN"
                    'GuideRail - Open Roads Designer
                    oLastPiece = "Standards.utexrd"
                Case "UTEXEM"
                    oLastPiece = "Standards.utexrd"
                Case "UTEXRD"
                    oLastPiece = "Standards.utexrd"
                Case "UTEXUW"
                    oLastPiece = "Standards.utexrd"
                Case "UTPRCN"
                    oLastPiece = "Standards.utprrd"
                Case "UTPREM"
                    oLastPiece = "Standards.utprrd"
                Case "UTPRRD"
                    oLastPiece = "Standards.utprrd"
                Case "UTPRUW"
                    oLastPiece = "Standards.utprrd"
                Case "UTVHEM"
                    oLastPiece = "Standards.utexrd"
                Case "UTVHRD"
                    oLastPiece = "Standards.utexrd"
                Case "UTVHUW"
                    oLastPiece = "Standards.utexrd"
                Case "VHDTIT"
                    oLastPiece = "Standards.itssp"
                Case "VHLPSG"
                    oLastPiece = "Standards.dsgnsg"
                Case "WETLEM"
                    oLastPiece = "Standards.planrd"
                Case "WETLRD"
                    oLastPiece = "Standards.planrd"
                ' Reached for any prefix not listed, including names shorter than six characters.
                ' The value all levels is sent as is, giving the same key-in as the disabled
                ' setting in SetupLevelFilter.
                Case Else
                    oLastPiece = "all levels"
            End Select
        End Function
        ''' <summary>
        ''' Wired by its Handles clause. The body is empty, so nothing in this class reacts to a
        ''' reload.
        ''' </summary>
        Private Sub MilaFen_ReloadEvent(ByVal sender As Bentley.MstnPlatformNET.AddIn, ByVal eventArgs As Bentley.MstnPlatformNET.AddIn.ReloadEventArgs) Handles MyBase.ReloadEvent
            ' this event is fired when your Addin is reloaded into an already running
            ' MicroStation session; MicroStation only reloads Addins when the user explicitly
            ' drops the Addin dll
        End Sub

        ''' <summary>
        ''' Also wired by Handles and empty, so an unload changes no state in this class.
        ''' </summary>
        Protected Sub MilaFen_UnloadedEvent(ByVal sender As Bentley.MstnPlatformNET.AddIn, ByVal eventArgs As Bentley.MstnPlatformNET.AddIn.UnloadedEventArgs) Handles MyBase.UnloadedEvent
            ' this event should be fired when an Addin is unloaded; but currently never gets called 
            ' in MicroStation because MicroStation only unloads when it's closing
        End Sub

        ''' <summary>
        ''' No handler is detached and no file is touched here; only the base class runs.
        ''' </summary>
        Protected Overrides Sub OnUnloading(ByVal eventArgs As UnloadingEventArgs)
            ' this is where you do any clean up before your Addin is unloaded from a running MicroStation session

            ' be sure to call the base class when overriding (this statement should be last in the routine)
            MyBase.OnUnloading(eventArgs)
        End Sub
    End Class


End Namespace
