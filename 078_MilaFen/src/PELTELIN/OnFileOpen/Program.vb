Imports Bentley

Namespace PELTELIN.OnFileOpen
''' <summary>
''' Addin implementation
''' </summary>
''' <remarks>
''' Addins are created as singletons.
''' </remarks>

<Bentley.MstnPlatformNET.AddIn(MdlTaskID:="PELTELIN.OnFileOpen")>
Friend NotInheritable Class Program
    Inherits Bentley.MstnPlatformNET.AddIn

    ''' <summary>
    ''' The class copies missing workset templates in Run, sets the level filter and window caption
    ''' when a file event arrives, and cleans fonts when the event has WhenCode 0. After
    ''' SetupLevelFilter runs, oFileName holds only the upper-cased six-character prefix, not the
    ''' full file name.
    ''' </summary>
    Public oFileName As String    'Used to store open file name.
    ''' <summary>
    ''' Set by GetTitle to the active file's name without its folder. It keeps the last value
    ''' between events.
    ''' </summary>
    Public cFilename As String
    ''' <summary>
    ''' Holds the level filter name that GetFilter picked, "all levels" when the file's prefix
    ''' has no match. Before the first lookup it is Nothing.
    ''' </summary>
    Public oLastPiece As String    'Used to store the last of the file name before open.
    '''<summary>Singleton Addin instance</summary>
    Public Shared Addin As Program = Nothing

    ''' <summary>
    ''' AddIn constructor
    ''' </summary>
    ''' <param name="mdlDesc">The MDL Desriptor</param>

    Private Sub New(ByVal mdlDesc As IntPtr)
        MyBase.New(mdlDesc)

        ' The platform creates the one instance. Storing it in the shared field lets other code
        ' reach it without being passed a reference.
        Addin = Me
    End Sub

    '''<summary>Run the Addin </summary>
    ''' <param name="commandLine">string holding commandLine for the Add-in</param>
    ''' <remarks>Run is called when MicroStation executes the KeyIn or MenuItem associated with the Addin.
    ''' Commandline is the KeyIn or other tokens passed to the Addin.</remarks>
    Protected Overrides Function Run(ByVal commandLine() As String) As Integer

        ' Each path below comes from a configuration variable read at the time of the call. The
        ' workset name check that follows is exact and case-sensitive, so the same name in other
        ' casing is not caught.
        Dim strWorksetName As String = MstnPlatformNET.InteropServices.Utilities.ComApp.ActiveWorkspace.ConfigurationVariableValue("_USTN_WORKSETNAME")
        ' Any other workset name, including an empty one, skips this block, so the template copies
        ' below run for every other workset.
        If strWorksetName = "0_WORKSET_TEMPLATE" Then
            ' With the default OK-only button set, MsgBox can only return Ok, so this branch is
            ' always taken once the workset matches. The literal spans two source lines, so its
            ' line break and leading spaces are part of the text shown.
            If MsgBox("You should not be attempting to open files in the 0_WORKSET_TEMPLATE Folder. 
                                Please create a new Workset and open the _BlankFile.dgn to begin.") = MsgBoxResult.Ok Then
                ' ExitProcess ends only this session's process among the listed names. If the
                ' host carries one of them, it is killed and Exit Function is never reached.
                ExitProcess()
                ' Exit Function returns the Integer default of 0 without running any copy or
                ' subscribing SetupLevelFilter. A session that is still alive at this point gets
                ' no template files for the template workset.
                Exit Function
            End If
        End If
        ' Each copy has its own Try, so a missing template or folder only writes a console line
        ' and the later copies still run. FileCopy does not create folders: if the workset
        ' subfolder does not exist, the copy throws and is skipped.
        Try
            ' Paths are built by plain concatenation, so _USTN_WORKSETDGNS must end in a
            ' separator. Example: "C:\W\Dgn\" and workset "Proj1" give
            ' "C:\W\Dgn\Roadway\Proj1.itl".
            Dim itlPath_Roadway As String = MstnPlatformNET.InteropServices.Utilities.ComApp.ActiveWorkspace.ConfigurationVariableValue("_USTN_WORKSETDGNS") + "Roadway\" + MstnPlatformNET.InteropServices.Utilities.ComApp.ActiveWorkspace.ConfigurationVariableValue("_USTN_WORKSETNAME") + ".itl"
            ' Only a missing file is copied, and an existing one is never replaced. Edits made in
            ' the workset survive, and later changes to the template do not reach an existing
            ' workset.
            If Microsoft.VisualBasic.FileIO.FileSystem.FileExists(itlPath_Roadway) = False Then
                ' PELTELIN_TemplateLibrary must also end in a separator, because
                ' "EmptyProject.itl" is appended directly.
                Microsoft.VisualBasic.FileSystem.FileCopy(MstnPlatformNET.InteropServices.Utilities.ComApp.ActiveWorkspace.ConfigurationVariableValue("PELTELIN_TemplateLibrary") + "EmptyProject.itl", itlPath_Roadway)
            End If
        Catch e As Exception
            ' Only e.Message is written, and nothing is shown to the user. Run goes straight on to
            ' the Structures library, and the Roadway copy is tried again on the next Run because
            ' its existence check still fails.
            Console.WriteLine(e.Message)
        End Try

        ' This block reads _USTN_WORKSETNAME again instead of reusing strWorksetName. The two give
        ' the same text unless the variable changes while Run is executing.
        Try
            ' Uses the same EmptyProject.itl source as the Roadway library, with the target named
            ' after the workset under Structures.
            Dim itlPath_Structures As String = MstnPlatformNET.InteropServices.Utilities.ComApp.ActiveWorkspace.ConfigurationVariableValue("_USTN_WORKSETDGNS") + "Structures\" + MstnPlatformNET.InteropServices.Utilities.ComApp.ActiveWorkspace.ConfigurationVariableValue("_USTN_WORKSETNAME") + ".itl"
            ' Example: with _USTN_WORKSETDGNS "C:\W\Dgn\" and workset "Proj1", the target is
            ' "C:\W\Dgn\Structures\Proj1.itl". The copy runs only while that file is absent, so a
            ' library already edited in the workset is kept.
            If Microsoft.VisualBasic.FileIO.FileSystem.FileExists(itlPath_Structures) = False Then
                ' The source is the same EmptyProject.itl used for Roadway. A Roadway library and
                ' a Structures library created in the same Run therefore start with identical
                ' content.
                Microsoft.VisualBasic.FileSystem.FileCopy(MstnPlatformNET.InteropServices.Utilities.ComApp.ActiveWorkspace.ConfigurationVariableValue("PELTELIN_TemplateLibrary") + "EmptyProject.itl", itlPath_Structures)
            End If
        Catch e As Exception
            ' A failure here does not undo a Roadway copy that already succeeded. Each library is
            ' created or skipped on its own.
            Console.WriteLine(e.Message)
        End Try

        ' Unlike the two .itl libraries above, this workbook keeps its template file name instead
        ' of taking the workset name.
        Try

            ' The existence check and the copy target repeat the same expression. They must stay
            ' identical, or the check never sees the copied file and the copy is attempted on
            ' every Run.
            If Microsoft.VisualBasic.FileIO.FileSystem.FileExists(MstnPlatformNET.InteropServices.Utilities.ComApp.ActiveWorkspace.ConfigurationVariableValue("_USTN_WORKSETDGNS") + "Geotechnical\GeotechDataSheetTemplate.xlsx") = False Then
                ' The source folder comes from PELTELIN_DataTemplates_Geotechnical, which must end
                ' in a separator. The Geotechnical folder must already exist under
                ' _USTN_WORKSETDGNS, or FileCopy throws into the Catch below.
                Microsoft.VisualBasic.FileSystem.FileCopy(MstnPlatformNET.InteropServices.Utilities.ComApp.ActiveWorkspace.ConfigurationVariableValue("PELTELIN_DataTemplates_Geotechnical") + "GeotechDataSheetTemplate.xlsx", MstnPlatformNET.InteropServices.Utilities.ComApp.ActiveWorkspace.ConfigurationVariableValue("_USTN_WORKSETDGNS") + "Geotechnical\GeotechDataSheetTemplate.xlsx")
            End If
        Catch e As Exception
            ' The failure is logged and skipped. Because the workbook is still missing, the next
            ' Run tries the copy again.
            Console.WriteLine(e.Message)
        End Try


        ' DestCalcs is declared outside any Try so the EQRSignature block can use it. Building it
        ' is only string concatenation and cannot fail on a missing folder.
        Dim DestCalcs As String

        ' DestCalcs ends with a backslash so file names can be appended directly.
        DestCalcs = MstnPlatformNET.InteropServices.Utilities.ComApp.ActiveWorkspace.ConfigurationVariableValue("_USTN_WORKSETDGNS") + "Calculations\"
        ' The bridge modeler data table gets its own Try. If the Structures\Eng_Data folder is
        ' missing, the copy throws and is retried on the next Run.
        Try
            ' Bridge Mdoeler templates
            Dim BridgeModelerTemnPath As String = MstnPlatformNET.InteropServices.Utilities.ComApp.ActiveWorkspace.ConfigurationVariableValue("_USTN_WORKSETDGNS") + "Structures\Eng_Data\"
            ' Despite the names, SourceMDLTpltFile is the copy target inside the workset and
            ' DestMDLTpltFile is the template it is copied from.
            Dim SourceMDLTpltFile As String = BridgeModelerTemnPath + "STR_StandardDataTables.xlsx"
            ' Not FileExists has the same effect as the "= False" checks above: the copy runs only
            ' while the workbook is absent.
            If Not Microsoft.VisualBasic.FileIO.FileSystem.FileExists(SourceMDLTpltFile) Then
                ' The template folder comes from PELTELIN_DataTemplates_Structures_EngData, which
                ' must end in a separator.
                Dim DestMDLTpltFile As String = MstnPlatformNET.InteropServices.Utilities.ComApp.ActiveWorkspace.ConfigurationVariableValue("PELTELIN_DataTemplates_Structures_EngData") + "STR_StandardDataTables.xlsx"
                ' FileCopy takes the source first and the target second. Here the template from
                ' the configuration folder goes into the workset path.
                Microsoft.VisualBasic.FileSystem.FileCopy(DestMDLTpltFile, SourceMDLTpltFile)
            End If
        Catch ex As Exception
            ' The Catch variable is named ex here instead of e. Each Catch variable is scoped to
            ' its own block, so the two names never clash.
            Console.WriteLine(ex.Message)
        End Try

        ' EQRSignature.xlsx goes directly into Calculations\ through DestCalcs, not into the
        ' BlankTemplates subfolder used by the summary workbooks.
        Try
            'EQRSignature Templates
            Dim EQRTpltFile As String = DestCalcs + "EQRSignature.xlsx"
            ' EQRTpltFile is the workset target. DestEQRTpltFile on the next line is the template
            ' source, despite its name.
            If Not Microsoft.VisualBasic.FileIO.FileSystem.FileExists(EQRTpltFile) Then
                ' The template comes from PELTELIN_DataTemplates_Calculations. This is a different
                ' variable from the ..._BlankTemplates one that feeds the summary workbooks.
                Dim DestEQRTpltFile As String = MstnPlatformNET.InteropServices.Utilities.ComApp.ActiveWorkspace.ConfigurationVariableValue("PELTELIN_DataTemplates_Calculations") + "EQRSignature.xlsx"
                ' Example: with DestCalcs "C:\W\Dgn\Calculations\", the target is
                ' "C:\W\Dgn\Calculations\EQRSignature.xlsx".
                Microsoft.VisualBasic.FileSystem.FileCopy(DestEQRTpltFile, EQRTpltFile)
            End If
        Catch ex As Exception
            ' The failure is only logged. DestBlanks below is built whether or not this copy
            ' worked.
            Console.WriteLine(ex.Message)
        End Try

        ' DestBlanks ends with a backslash. Every summary workbook below is copied into it from
        ' PELTELIN_DataTemplates_Calculations_BlankTemplates under the same file name.
        Dim DestBlanks As String
        '''BlankTemplates
        DestBlanks = MstnPlatformNET.InteropServices.Utilities.ComApp.ActiveWorkspace.ConfigurationVariableValue("_USTN_WORKSETDGNS") + "Calculations\BlankTemplates\"

        'Summary of Box Culverts
        Dim BoxCulvertsFile As String = DestBlanks + "Summary of Box Culverts.xlsx"
        ' Each block names the file three times: for the check, the template lookup and the copy
        ' target. All three must match exactly, or the file is looked up in the wrong place or
        ' copied again on every Run.
        Try
            ' Example: with _USTN_WORKSETDGNS "C:\W\Dgn\", the check looks for
            ' "C:\W\Dgn\Calculations\BlankTemplates\Summary of Box Culverts.xlsx". The copy runs
            ' only while that file is missing. All 41 summary workbooks follow this same pattern,
            ' one Try each.
            If Not Microsoft.VisualBasic.FileIO.FileSystem.FileExists(BoxCulvertsFile) Then
                ' The source variable is read inside the If, so the template folder is looked up
                ' only for files that actually need copying.
                Dim BoxCulvertsTemplateName As String = MstnPlatformNET.InteropServices.Utilities.ComApp.ActiveWorkspace.ConfigurationVariableValue("PELTELIN_DataTemplates_Calculations_BlankTemplates") + "Summary of Box Culverts.xlsx"
                ' The target is rebuilt from DestBlanks instead of reusing BoxCulvertsFile. Both
                ' expressions give the same path.
                Microsoft.VisualBasic.FileSystem.FileCopy(BoxCulvertsTemplateName, DestBlanks + "Summary of Box Culverts.xlsx")
            End If
        Catch ex As Exception
            ' If the BlankTemplates folder does not exist under Calculations, this copy and every
            ' following summary copy throw. Each one writes its own console line.
            Console.WriteLine(ex.Message)
        End Try

        'Summary of Clearing Grubbing and Removal Items.xlsx
        Dim BoxClearingGrubbingRemovalFile As String = DestBlanks + "Summary of Clearing Grubbing and Removal Items.xlsx"
        ' The clearing, grubbing and removal workbook is handled on its own. A failure in the box
        ' culvert block above has no effect on it.
        Try
            ' Spaces in the file name need no quoting, because FileExists and FileCopy take the
            ' whole path as one string argument.
            If Not Microsoft.VisualBasic.FileIO.FileSystem.FileExists(BoxClearingGrubbingRemovalFile) Then
                Dim BoxClearingGrubbingRemovalName As String = MstnPlatformNET.InteropServices.Utilities.ComApp.ActiveWorkspace.ConfigurationVariableValue("PELTELIN_DataTemplates_Calculations_BlankTemplates") + "Summary of Clearing Grubbing and Removal Items.xlsx"
                ' Example target: "C:\W\Dgn\Calculations\BlankTemplates\Summary of Clearing
                ' Grubbing and Removal Items.xlsx" when _USTN_WORKSETDGNS is "C:\W\Dgn\".
                Microsoft.VisualBasic.FileSystem.FileCopy(BoxClearingGrubbingRemovalName, DestBlanks + "Summary of Clearing Grubbing and Removal Items.xlsx")
            End If
        Catch ex As Exception
            Console.WriteLine(ex.Message)
        End Try

        'Summary of Curbs.xlsx
        Dim BoxSummaryofCurbsFile As String = DestBlanks + "Summary of Curbs.xlsx"
        ' The curbs workbook is checked under its full name. A file in the folder with a different
        ' spelling does not count, so the template would be copied beside it.
        Try
            If Not Microsoft.VisualBasic.FileIO.FileSystem.FileExists(BoxSummaryofCurbsFile) Then
                Dim BoxSummaryofCurbsName As String = MstnPlatformNET.InteropServices.Utilities.ComApp.ActiveWorkspace.ConfigurationVariableValue("PELTELIN_DataTemplates_Calculations_BlankTemplates") + "Summary of Curbs.xlsx"
                ' Because the target was absent at the check, this copy creates a new file and
                ' does not replace an edited one.
                Microsoft.VisualBasic.FileSystem.FileCopy(BoxSummaryofCurbsName, DestBlanks + "Summary of Curbs.xlsx")
            End If
        Catch ex As Exception
            Console.WriteLine(ex.Message)
        End Try

        'Summary of Ditch Pavement.xlsx
        Dim BoxSummaryofDitchPaveFile As String = DestBlanks + "Summary of Ditch Pavement.xlsx"
        ' The ditch pavement workbook is independent of the blocks around it. The order of the
        ' blocks only decides the order of the console lines when several fail.
        Try
            If Not Microsoft.VisualBasic.FileIO.FileSystem.FileExists(BoxSummaryofDitchPaveFile) Then
                Dim BoxSummaryofDitchPaveName As String = MstnPlatformNET.InteropServices.Utilities.ComApp.ActiveWorkspace.ConfigurationVariableValue("PELTELIN_DataTemplates_Calculations_BlankTemplates") + "Summary of Ditch Pavement.xlsx"
                Microsoft.VisualBasic.FileSystem.FileCopy(BoxSummaryofDitchPaveName, DestBlanks + "Summary of Ditch Pavement.xlsx")
            End If
        Catch ex As Exception
            Console.WriteLine(ex.Message)
        End Try
        'Summary of Drainage.xlsx
        Dim BoxSummaryofDrainageFile As String = DestBlanks + "Summary of Drainage.xlsx"
        ' The drainage workbook follows the same check-then-copy steps. A missing template under
        ' PELTELIN_DataTemplates_Calculations_BlankTemplates makes FileCopy throw, and the block
        ' only logs.
        Try
            If Not Microsoft.VisualBasic.FileIO.FileSystem.FileExists(BoxSummaryofDrainageFile) Then
                Dim BoxSummaryofDrainageName As String = MstnPlatformNET.InteropServices.Utilities.ComApp.ActiveWorkspace.ConfigurationVariableValue("PELTELIN_DataTemplates_Calculations_BlankTemplates") + "Summary of Drainage.xlsx"
                ' The new file takes the same name as the template, so the next Run finds it and
                ' skips the copy.
                Microsoft.VisualBasic.FileSystem.FileCopy(BoxSummaryofDrainageName, DestBlanks + "Summary of Drainage.xlsx")
            End If
        Catch ex As Exception
            Console.WriteLine(ex.Message)
        End Try
        'Summary of Driveway Base.xlsx
        Dim BoxSummaryofDrivewayBaseFile As String = DestBlanks + "Summary of Driveway Base.xlsx"
        ' Driveway Base is a separate workbook from the Permanent and Temporary Driveways
        ' workbooks further down. Each name is checked on its own.
        Try
            If Not Microsoft.VisualBasic.FileIO.FileSystem.FileExists(BoxSummaryofDrivewayBaseFile) Then
                Dim BoxSummaryofDrivewayBaseName As String = MstnPlatformNET.InteropServices.Utilities.ComApp.ActiveWorkspace.ConfigurationVariableValue("PELTELIN_DataTemplates_Calculations_BlankTemplates") + "Summary of Driveway Base.xlsx"
                Microsoft.VisualBasic.FileSystem.FileCopy(BoxSummaryofDrivewayBaseName, DestBlanks + "Summary of Driveway Base.xlsx")
            End If
        Catch ex As Exception
            Console.WriteLine(ex.Message)
        End Try
        'Summary of Earthwork.xlsx
        Dim BoxSummaryofEarthworkFile As String = DestBlanks + "Summary of Earthwork.xlsx"
        ' The earthwork workbook is copied only while it is missing. Deleting it from the workset
        ' makes the next Run copy a fresh template back.
        Try
            If Not Microsoft.VisualBasic.FileIO.FileSystem.FileExists(BoxSummaryofEarthworkFile) Then
                Dim BoxSummaryofEarthworkName As String = MstnPlatformNET.InteropServices.Utilities.ComApp.ActiveWorkspace.ConfigurationVariableValue("PELTELIN_DataTemplates_Calculations_BlankTemplates") + "Summary of Earthwork.xlsx"
                Microsoft.VisualBasic.FileSystem.FileCopy(BoxSummaryofEarthworkName, DestBlanks + "Summary of Earthwork.xlsx")
            End If
        Catch ex As Exception
            Console.WriteLine(ex.Message)
        End Try
        'Summary of Erosion Control and Sediment Control Devices.xlsx
        Dim BoxSummaryofErosionFile As String = DestBlanks + "Summary of Erosion Control and Sediment Control Devices.xlsx"
        ' This file name is the longest in the group, but no length limit is handled here. An
        ' over-long path would simply throw into the Catch.
        Try
            If Not Microsoft.VisualBasic.FileIO.FileSystem.FileExists(BoxSummaryofErosionFile) Then
                Dim BoxSummaryofErosionName As String = MstnPlatformNET.InteropServices.Utilities.ComApp.ActiveWorkspace.ConfigurationVariableValue("PELTELIN_DataTemplates_Calculations_BlankTemplates") + "Summary of Erosion Control and Sediment Control Devices.xlsx"
                Microsoft.VisualBasic.FileSystem.FileCopy(BoxSummaryofErosionName, DestBlanks + "Summary of Erosion Control and Sediment Control Devices.xlsx")
            End If
        Catch ex As Exception
            Console.WriteLine(ex.Message)
        End Try
        'Summary of Fencing.xlsx         BoxSummaryofFencingFile
        Dim BoxSummaryofFencingFile As String = DestBlanks + "Summary of Fencing.xlsx"
        ' The fencing workbook is independent: its Try covers the check, the template lookup and
        ' the copy together.
        Try
            If Not Microsoft.VisualBasic.FileIO.FileSystem.FileExists(BoxSummaryofFencingFile) Then
                Dim BoxSummaryofFencingName As String = MstnPlatformNET.InteropServices.Utilities.ComApp.ActiveWorkspace.ConfigurationVariableValue("PELTELIN_DataTemplates_Calculations_BlankTemplates") + "Summary of Fencing.xlsx"
                Microsoft.VisualBasic.FileSystem.FileCopy(BoxSummaryofFencingName, DestBlanks + "Summary of Fencing.xlsx")
            End If
        Catch ex As Exception
            Console.WriteLine(ex.Message)
        End Try
        'Summary of General Items.xlsx
        Dim BoxSummaryofGeneralItemsFile As String = DestBlanks + "Summary of General Items.xlsx"
        ' General Items goes to the same BlankTemplates target folder as every other summary
        ' workbook. Only the file name changes from block to block.
        Try
            If Not Microsoft.VisualBasic.FileIO.FileSystem.FileExists(BoxSummaryofGeneralItemsFile) Then
                Dim BoxSummaryofGeneralItemsName As String = MstnPlatformNET.InteropServices.Utilities.ComApp.ActiveWorkspace.ConfigurationVariableValue("PELTELIN_DataTemplates_Calculations_BlankTemplates") + "Summary of General Items.xlsx"
                Microsoft.VisualBasic.FileSystem.FileCopy(BoxSummaryofGeneralItemsName, DestBlanks + "Summary of General Items.xlsx")
            End If
        Catch ex As Exception
            Console.WriteLine(ex.Message)
        End Try
        'Summary of Geotechnical Items.xlsx
        Dim BoxSummaryofGeotechnicalFile As String = DestBlanks + "Summary of Geotechnical Items.xlsx"
        ' This Geotechnical Items summary is a separate file from GeotechDataSheetTemplate.xlsx
        ' copied earlier into the Geotechnical folder.
        Try
            If Not Microsoft.VisualBasic.FileIO.FileSystem.FileExists(BoxSummaryofGeotechnicalFile) Then
                Dim BoxSummaryofGeotechnicalName As String = MstnPlatformNET.InteropServices.Utilities.ComApp.ActiveWorkspace.ConfigurationVariableValue("PELTELIN_DataTemplates_Calculations_BlankTemplates") + "Summary of Geotechnical Items.xlsx"
                Microsoft.VisualBasic.FileSystem.FileCopy(BoxSummaryofGeotechnicalName, DestBlanks + "Summary of Geotechnical Items.xlsx")
            End If
        Catch ex As Exception
            Console.WriteLine(ex.Message)
        End Try
        'Summary of Guardrail.xlsx
        Dim BoxSummaryofGuardrailFile As String = DestBlanks + "Summary of Guardrail.xlsx"
        ' The guardrail workbook's existence check and copy target both start from DestBlanks, so
        ' both move together if that folder changes.
        Try
            If Not Microsoft.VisualBasic.FileIO.FileSystem.FileExists(BoxSummaryofGuardrailFile) Then
                Dim BoxSummaryofGuardrailName As String = MstnPlatformNET.InteropServices.Utilities.ComApp.ActiveWorkspace.ConfigurationVariableValue("PELTELIN_DataTemplates_Calculations_BlankTemplates") + "Summary of Guardrail.xlsx"
                Microsoft.VisualBasic.FileSystem.FileCopy(BoxSummaryofGuardrailName, DestBlanks + "Summary of Guardrail.xlsx")
            End If
        Catch ex As Exception
            Console.WriteLine(ex.Message)
        End Try
        'Summary of Intelligent Transportation Systems Items.xlsx
        Dim BoxSummaryofIntelligentFile As String = DestBlanks + "Summary of Intelligent Transportation Systems Items.xlsx"
        ' A failure here, such as a locked or unreadable template, is written to the console, and
        ' the remaining blocks still run.
        Try
            If Not Microsoft.VisualBasic.FileIO.FileSystem.FileExists(BoxSummaryofIntelligentFile) Then
                Dim BoxSummaryofIntelligentName As String = MstnPlatformNET.InteropServices.Utilities.ComApp.ActiveWorkspace.ConfigurationVariableValue("PELTELIN_DataTemplates_Calculations_BlankTemplates") + "Summary of Intelligent Transportation Systems Items.xlsx"
                Microsoft.VisualBasic.FileSystem.FileCopy(BoxSummaryofIntelligentName, DestBlanks + "Summary of Intelligent Transportation Systems Items.xlsx")
            End If
        Catch ex As Exception
            Console.WriteLine(ex.Message)
        End Try
        'Summary of Landscape Items.xlsx
        Dim BoxSummaryofLandscapeFile As String = DestBlanks + "Summary of Landscape Items.xlsx"
        ' The landscape workbook is created once per workset and is never refreshed from the
        ' template afterwards.
        Try
            If Not Microsoft.VisualBasic.FileIO.FileSystem.FileExists(BoxSummaryofLandscapeFile) Then
                Dim BoxSummaryofLandscapeName As String = MstnPlatformNET.InteropServices.Utilities.ComApp.ActiveWorkspace.ConfigurationVariableValue("PELTELIN_DataTemplates_Calculations_BlankTemplates") + "Summary of Landscape Items.xlsx"
                Microsoft.VisualBasic.FileSystem.FileCopy(BoxSummaryofLandscapeName, DestBlanks + "Summary of Landscape Items.xlsx")
            End If
        Catch ex As Exception
            Console.WriteLine(ex.Message)
        End Try
        'Summary of Lighting Items.xlsx
        Dim BoxSummaryofLightingFile As String = DestBlanks + "Summary of Lighting Items.xlsx"
        ' The lighting summary is a different file from the Temporary Highway Lighting workbook
        ' further down.
        Try
            If Not Microsoft.VisualBasic.FileIO.FileSystem.FileExists(BoxSummaryofLightingFile) Then
                Dim BoxSummaryofLightingName As String = MstnPlatformNET.InteropServices.Utilities.ComApp.ActiveWorkspace.ConfigurationVariableValue("PELTELIN_DataTemplates_Calculations_BlankTemplates") + "Summary of Lighting Items.xlsx"
                Microsoft.VisualBasic.FileSystem.FileCopy(BoxSummaryofLightingName, DestBlanks + "Summary of Lighting Items.xlsx")
            End If
        Catch ex As Exception
            Console.WriteLine(ex.Message)
        End Try
        'Summary of Litter Removal and Mowing.xlsx
        Dim BoxSummaryofLitterFile As String = DestBlanks + "Summary of Litter Removal and Mowing.xlsx"
        ' Litter removal and mowing follows the same steps, and the file name is repeated verbatim
        ' in all three places.
        Try
            If Not Microsoft.VisualBasic.FileIO.FileSystem.FileExists(BoxSummaryofLitterFile) Then
                Dim BoxSummaryofLitterName As String = MstnPlatformNET.InteropServices.Utilities.ComApp.ActiveWorkspace.ConfigurationVariableValue("PELTELIN_DataTemplates_Calculations_BlankTemplates") + "Summary of Litter Removal and Mowing.xlsx"
                Microsoft.VisualBasic.FileSystem.FileCopy(BoxSummaryofLitterName, DestBlanks + "Summary of Litter Removal and Mowing.xlsx")
            End If
        Catch ex As Exception
            Console.WriteLine(ex.Message)
        End Try
        'Summary of Lump Sum Items.xlsx
        Dim BoxSummaryofLumpFile As String = DestBlanks + "Summary of Lump Sum Items.xlsx"
        ' The lump sum workbook is copied only when absent. If a file with this name already
        ' exists, it is left as it is.
        Try
            If Not Microsoft.VisualBasic.FileIO.FileSystem.FileExists(BoxSummaryofLumpFile) Then
                Dim BoxSummaryofLumpName As String = MstnPlatformNET.InteropServices.Utilities.ComApp.ActiveWorkspace.ConfigurationVariableValue("PELTELIN_DataTemplates_Calculations_BlankTemplates") + "Summary of Lump Sum Items.xlsx"
                Microsoft.VisualBasic.FileSystem.FileCopy(BoxSummaryofLumpName, DestBlanks + "Summary of Lump Sum Items.xlsx")
            End If
        Catch ex As Exception
            Console.WriteLine(ex.Message)
        End Try
        'Summary of Mailboxes.xlsx
        Dim BoxSummaryofMailboxesFile As String = DestBlanks + "Summary of Mailboxes.xlsx"
        ' Example: the source path is the value of
        ' PELTELIN_DataTemplates_Calculations_BlankTemplates followed by "Summary of
        ' Mailboxes.xlsx".
        Try
            If Not Microsoft.VisualBasic.FileIO.FileSystem.FileExists(BoxSummaryofMailboxesFile) Then
                Dim BoxSummaryofMailboxesName As String = MstnPlatformNET.InteropServices.Utilities.ComApp.ActiveWorkspace.ConfigurationVariableValue("PELTELIN_DataTemplates_Calculations_BlankTemplates") + "Summary of Mailboxes.xlsx"
                Microsoft.VisualBasic.FileSystem.FileCopy(BoxSummaryofMailboxesName, DestBlanks + "Summary of Mailboxes.xlsx")
            End If
        Catch ex As Exception
            Console.WriteLine(ex.Message)
        End Try
        'Summary of Miscellaneous Asphalt.xlsx
        Dim BoxSummaryofMiscAsphaltFile As String = DestBlanks + "Summary of Miscellaneous Asphalt.xlsx"
        ' Miscellaneous Asphalt and Miscellaneous Drainage Items are separate workbooks with
        ' separate checks.
        Try
            If Not Microsoft.VisualBasic.FileIO.FileSystem.FileExists(BoxSummaryofMiscAsphaltFile) Then
                Dim BoxSummaryofMiscAsphaltName As String = MstnPlatformNET.InteropServices.Utilities.ComApp.ActiveWorkspace.ConfigurationVariableValue("PELTELIN_DataTemplates_Calculations_BlankTemplates") + "Summary of Miscellaneous Asphalt.xlsx"
                Microsoft.VisualBasic.FileSystem.FileCopy(BoxSummaryofMiscAsphaltName, DestBlanks + "Summary of Miscellaneous Asphalt.xlsx")
            End If
        Catch ex As Exception
            Console.WriteLine(ex.Message)
        End Try
        'Summary of Miscellaneous Drainage Items.xlsx
        Dim BoxSummaryofMiscDrainageFile As String = DestBlanks + "Summary of Miscellaneous Drainage Items.xlsx"
        ' The miscellaneous drainage workbook is independent of the plain Drainage workbook
        ' handled earlier.
        Try
            If Not Microsoft.VisualBasic.FileIO.FileSystem.FileExists(BoxSummaryofMiscDrainageFile) Then
                Dim BoxSummaryofMiscDrainageName As String = MstnPlatformNET.InteropServices.Utilities.ComApp.ActiveWorkspace.ConfigurationVariableValue("PELTELIN_DataTemplates_Calculations_BlankTemplates") + "Summary of Miscellaneous Drainage Items.xlsx"
                Microsoft.VisualBasic.FileSystem.FileCopy(BoxSummaryofMiscDrainageName, DestBlanks + "Summary of Miscellaneous Drainage Items.xlsx")
            End If
        Catch ex As Exception
            Console.WriteLine(ex.Message)
        End Try
        'Summary of Pavement.xlsx
        Dim BoxSummaryofPavementFile As String = DestBlanks + "Summary of Pavement.xlsx"
        ' The pavement workbook is a separate file from Ditch Pavement above. The two names never
        ' match each other.
        Try
            If Not Microsoft.VisualBasic.FileIO.FileSystem.FileExists(BoxSummaryofPavementFile) Then
                Dim BoxSummaryofPavementName As String = MstnPlatformNET.InteropServices.Utilities.ComApp.ActiveWorkspace.ConfigurationVariableValue("PELTELIN_DataTemplates_Calculations_BlankTemplates") + "Summary of Pavement.xlsx"
                Microsoft.VisualBasic.FileSystem.FileCopy(BoxSummaryofPavementName, DestBlanks + "Summary of Pavement.xlsx")
            End If
        Catch ex As Exception
            Console.WriteLine(ex.Message)
        End Try
        'Summary of Pedestrian Longitudinal Channelizing Devices.xlsx
        Dim BoxSummaryofPedestriansFile As String = DestBlanks + "Summary of Pedestrian Longitudinal Channelizing Devices.xlsx"
        ' The pedestrian channelizing workbook is checked and copied the same way as the others.
        Try
            If Not Microsoft.VisualBasic.FileIO.FileSystem.FileExists(BoxSummaryofPedestriansFile) Then
                Dim BoxSummaryofPedestriansName As String = MstnPlatformNET.InteropServices.Utilities.ComApp.ActiveWorkspace.ConfigurationVariableValue("PELTELIN_DataTemplates_Calculations_BlankTemplates") + "Summary of Pedestrian Longitudinal Channelizing Devices.xlsx"
                Microsoft.VisualBasic.FileSystem.FileCopy(BoxSummaryofPedestriansName, DestBlanks + "Summary of Pedestrian Longitudinal Channelizing Devices.xlsx")
            End If
        Catch ex As Exception
            Console.WriteLine(ex.Message)
        End Try
        'Summary of Performance Turf.xlsx
        Dim BoxSummaryofPerformanceFile As String = DestBlanks + "Summary of Performance Turf.xlsx"
        ' The performance turf workbook is copied from the BlankTemplates source like the other
        ' summary workbooks.
        Try
            If Not Microsoft.VisualBasic.FileIO.FileSystem.FileExists(BoxSummaryofPerformanceFile) Then
                Dim BoxSummaryofPerformanceName As String = MstnPlatformNET.InteropServices.Utilities.ComApp.ActiveWorkspace.ConfigurationVariableValue("PELTELIN_DataTemplates_Calculations_BlankTemplates") + "Summary of Performance Turf.xlsx"
                Microsoft.VisualBasic.FileSystem.FileCopy(BoxSummaryofPerformanceName, DestBlanks + "Summary of Performance Turf.xlsx")
            End If
        Catch ex As Exception
            Console.WriteLine(ex.Message)
        End Try
        'Summary of Permanent Barriers.xlsx
        Dim BoxSummaryofPermanentBarriersFile As String = DestBlanks + "Summary of Permanent Barriers.xlsx"
        ' Permanent Barriers opens a run of "Permanent" workbooks. Each is checked by its exact
        ' name.
        Try
            If Not Microsoft.VisualBasic.FileIO.FileSystem.FileExists(BoxSummaryofPermanentBarriersFile) Then
                Dim BoxSummaryofPermanentBarriersName As String = MstnPlatformNET.InteropServices.Utilities.ComApp.ActiveWorkspace.ConfigurationVariableValue("PELTELIN_DataTemplates_Calculations_BlankTemplates") + "Summary of Permanent Barriers.xlsx"
                Microsoft.VisualBasic.FileSystem.FileCopy(BoxSummaryofPermanentBarriersName, DestBlanks + "Summary of Permanent Barriers.xlsx")
            End If
        Catch ex As Exception
            Console.WriteLine(ex.Message)
        End Try
        'Summary of Permanent Crash Cushions.xlsx
        Dim BoxSummaryofCrashCushionsFile As String = DestBlanks + "Summary of Permanent Crash Cushions.xlsx"
        ' Permanent Crash Cushions has a Temporary counterpart further down, and each file is
        ' handled by its own block.
        Try
            If Not Microsoft.VisualBasic.FileIO.FileSystem.FileExists(BoxSummaryofCrashCushionsFile) Then
                Dim BoxSummaryofCrashCushionsName As String = MstnPlatformNET.InteropServices.Utilities.ComApp.ActiveWorkspace.ConfigurationVariableValue("PELTELIN_DataTemplates_Calculations_BlankTemplates") + "Summary of Permanent Crash Cushions.xlsx"
                Microsoft.VisualBasic.FileSystem.FileCopy(BoxSummaryofCrashCushionsName, DestBlanks + "Summary of Permanent Crash Cushions.xlsx")
            End If
        Catch ex As Exception
            Console.WriteLine(ex.Message)
        End Try
        'Summary of Permanent Driveways.xlsx
        Dim BoxSummaryofDriveWaysFile As String = DestBlanks + "Summary of Permanent Driveways.xlsx"
        ' The permanent driveways workbook is handled on its own block.
        Try
            If Not Microsoft.VisualBasic.FileIO.FileSystem.FileExists(BoxSummaryofDriveWaysFile) Then
                Dim BoxSummaryofDriveWaysName As String = MstnPlatformNET.InteropServices.Utilities.ComApp.ActiveWorkspace.ConfigurationVariableValue("PELTELIN_DataTemplates_Calculations_BlankTemplates") + "Summary of Permanent Driveways.xlsx"
                Microsoft.VisualBasic.FileSystem.FileCopy(BoxSummaryofDriveWaysName, DestBlanks + "Summary of Permanent Driveways.xlsx")
            End If
        Catch ex As Exception
            Console.WriteLine(ex.Message)
        End Try
        'Summary of Railing.xlsx
        Dim BoxSummaryofRailingFile As String = DestBlanks + "Summary of Railing.xlsx"
        ' A copy error in the railing block is written to the console and does not stop the
        ' sidewalk block that follows.
        Try
            If Not Microsoft.VisualBasic.FileIO.FileSystem.FileExists(BoxSummaryofRailingFile) Then
                Dim BoxSummaryofRailingName As String = MstnPlatformNET.InteropServices.Utilities.ComApp.ActiveWorkspace.ConfigurationVariableValue("PELTELIN_DataTemplates_Calculations_BlankTemplates") + "Summary of Railing.xlsx"
                Microsoft.VisualBasic.FileSystem.FileCopy(BoxSummaryofRailingName, DestBlanks + "Summary of Railing.xlsx")
            End If
        Catch ex As Exception
            Console.WriteLine(ex.Message)
        End Try
        'Summary of Sidewalk and Detectable Warnings.xlsx
        Dim BoxSummaryofSidewalkFile As String = DestBlanks + "Summary of Sidewalk and Detectable Warnings.xlsx"
        ' The sidewalk and detectable warnings workbook is created only if it is missing from
        ' BlankTemplates.
        Try
            If Not Microsoft.VisualBasic.FileIO.FileSystem.FileExists(BoxSummaryofSidewalkFile) Then
                Dim BoxSummaryofSidewalkName As String = MstnPlatformNET.InteropServices.Utilities.ComApp.ActiveWorkspace.ConfigurationVariableValue("PELTELIN_DataTemplates_Calculations_BlankTemplates") + "Summary of Sidewalk and Detectable Warnings.xlsx"
                Microsoft.VisualBasic.FileSystem.FileCopy(BoxSummaryofSidewalkName, DestBlanks + "Summary of Sidewalk and Detectable Warnings.xlsx")
            End If
        Catch ex As Exception
            Console.WriteLine(ex.Message)
        End Try
        'Summary of Signalization Items.xlsx
        Dim BoxSummaryofSignalizationFile As String = DestBlanks + "Summary of Signalization Items.xlsx"
        ' Signalization Items is separate from Temporary Signalization and Detection further down.
        Try
            If Not Microsoft.VisualBasic.FileIO.FileSystem.FileExists(BoxSummaryofSignalizationFile) Then
                Dim BoxSummaryofSignalizationName As String = MstnPlatformNET.InteropServices.Utilities.ComApp.ActiveWorkspace.ConfigurationVariableValue("PELTELIN_DataTemplates_Calculations_BlankTemplates") + "Summary of Signalization Items.xlsx"
                Microsoft.VisualBasic.FileSystem.FileCopy(BoxSummaryofSignalizationName, DestBlanks + "Summary of Signalization Items.xlsx")
            End If
        Catch ex As Exception
            Console.WriteLine(ex.Message)
        End Try
        'Summary of Signing and Pavement Marking.xlsx
        Dim BoxSummaryofSigningFile As String = DestBlanks + "Summary of Signing and Pavement Marking.xlsx"
        ' The signing and pavement marking workbook follows the same check-then-copy steps.
        Try
            If Not Microsoft.VisualBasic.FileIO.FileSystem.FileExists(BoxSummaryofSigningFile) Then
                Dim BoxSummaryofSigningName As String = MstnPlatformNET.InteropServices.Utilities.ComApp.ActiveWorkspace.ConfigurationVariableValue("PELTELIN_DataTemplates_Calculations_BlankTemplates") + "Summary of Signing and Pavement Marking.xlsx"
                Microsoft.VisualBasic.FileSystem.FileCopy(BoxSummaryofSigningName, DestBlanks + "Summary of Signing and Pavement Marking.xlsx")
            End If
        Catch ex As Exception
            Console.WriteLine(ex.Message)
        End Try
        'Summary of Special Detours.xlsx
        Dim BoxSummaryofDetoursFile As String = DestBlanks + "Summary of Special Detours.xlsx"
        ' The special detours workbook is copied once and is kept on later runs.
        Try
            If Not Microsoft.VisualBasic.FileIO.FileSystem.FileExists(BoxSummaryofDetoursFile) Then
                Dim BoxSummaryofDetoursName As String = MstnPlatformNET.InteropServices.Utilities.ComApp.ActiveWorkspace.ConfigurationVariableValue("PELTELIN_DataTemplates_Calculations_BlankTemplates") + "Summary of Special Detours.xlsx"
                Microsoft.VisualBasic.FileSystem.FileCopy(BoxSummaryofDetoursName, DestBlanks + "Summary of Special Detours.xlsx")
            End If
        Catch ex As Exception
            Console.WriteLine(ex.Message)
        End Try
        'Summary of Structure Quantities.xlsx
        Dim BoxSummaryofStructureFile As String = DestBlanks + "Summary of Structure Quantities.xlsx"
        ' The structure quantities workbook lands in Calculations\BlankTemplates, not under
        ' Structures, because DestBlanks is the target.
        Try
            If Not Microsoft.VisualBasic.FileIO.FileSystem.FileExists(BoxSummaryofStructureFile) Then
                Dim BoxSummaryofStructureName As String = MstnPlatformNET.InteropServices.Utilities.ComApp.ActiveWorkspace.ConfigurationVariableValue("PELTELIN_DataTemplates_Calculations_BlankTemplates") + "Summary of Structure Quantities.xlsx"
                Microsoft.VisualBasic.FileSystem.FileCopy(BoxSummaryofStructureName, DestBlanks + "Summary of Structure Quantities.xlsx")
            End If
        Catch ex As Exception
            Console.WriteLine(ex.Message)
        End Try
        'Summary of Temporary Crash Cushions.xlsx
        Dim BoxSummaryofTemporaryCrashCushionFile As String = DestBlanks + "Summary of Temporary Crash Cushions.xlsx"
        ' The temporary crash cushions workbook opens the "Temporary" run of blocks, and each has
        ' its own Try.
        Try
            If Not Microsoft.VisualBasic.FileIO.FileSystem.FileExists(BoxSummaryofTemporaryCrashCushionFile) Then
                Dim BoxSummaryofTemporaryCrashCushionName As String = MstnPlatformNET.InteropServices.Utilities.ComApp.ActiveWorkspace.ConfigurationVariableValue("PELTELIN_DataTemplates_Calculations_BlankTemplates") + "Summary of Temporary Crash Cushions.xlsx"
                Microsoft.VisualBasic.FileSystem.FileCopy(BoxSummaryofTemporaryCrashCushionName, DestBlanks + "Summary of Temporary Crash Cushions.xlsx")
            End If
        Catch ex As Exception
            Console.WriteLine(ex.Message)
        End Try
        'Summary of Temporary Driveways.xlsx
        Dim BoxSummaryofTemporaryDrivewaysFile As String = DestBlanks + "Summary of Temporary Driveways.xlsx"
        ' The temporary driveways workbook is checked separately from the Permanent and Base
        ' driveway files.
        Try
            If Not Microsoft.VisualBasic.FileIO.FileSystem.FileExists(BoxSummaryofTemporaryDrivewaysFile) Then
                Dim BoxSummaryofTemporaryDrivewaysName As String = MstnPlatformNET.InteropServices.Utilities.ComApp.ActiveWorkspace.ConfigurationVariableValue("PELTELIN_DataTemplates_Calculations_BlankTemplates") + "Summary of Temporary Driveways.xlsx"
                Microsoft.VisualBasic.FileSystem.FileCopy(BoxSummaryofTemporaryDrivewaysName, DestBlanks + "Summary of Temporary Driveways.xlsx")
            End If
        Catch ex As Exception
            Console.WriteLine(ex.Message)
        End Try
        'Summary of Temporary Highway Lighting.xlsx
        Dim BoxSummaryofTemporaryLightingFile As String = DestBlanks + "Summary of Temporary Highway Lighting.xlsx"
        ' The temporary highway lighting workbook is handled on its own, apart from the plain
        ' Lighting Items file.
        Try
            If Not Microsoft.VisualBasic.FileIO.FileSystem.FileExists(BoxSummaryofTemporaryLightingFile) Then
                Dim BoxSummaryofTemporaryLightingName As String = MstnPlatformNET.InteropServices.Utilities.ComApp.ActiveWorkspace.ConfigurationVariableValue("PELTELIN_DataTemplates_Calculations_BlankTemplates") + "Summary of Temporary Highway Lighting.xlsx"
                Microsoft.VisualBasic.FileSystem.FileCopy(BoxSummaryofTemporaryLightingName, DestBlanks + "Summary of Temporary Highway Lighting.xlsx")
            End If
        Catch ex As Exception
            Console.WriteLine(ex.Message)
        End Try
        'Summary of Temporary Signalization and Detection.xlsx
        Dim BoxSummaryofTemporarySignalizationFile As String = DestBlanks + "Summary of Temporary Signalization and Detection.xlsx"
        ' The temporary signalization and detection workbook follows the same pattern.
        Try
            If Not Microsoft.VisualBasic.FileIO.FileSystem.FileExists(BoxSummaryofTemporarySignalizationFile) Then
                Dim BoxSummaryofTemporarySignalizationName As String = MstnPlatformNET.InteropServices.Utilities.ComApp.ActiveWorkspace.ConfigurationVariableValue("PELTELIN_DataTemplates_Calculations_BlankTemplates") + "Summary of Temporary Signalization and Detection.xlsx"
                Microsoft.VisualBasic.FileSystem.FileCopy(BoxSummaryofTemporarySignalizationName, DestBlanks + "Summary of Temporary Signalization and Detection.xlsx")
            End If
        Catch ex As Exception
            Console.WriteLine(ex.Message)
        End Try
        'Summary of Temporary Traffic Control Plan Items.xlsx
        Dim BoxSummaryofTemporaryTrafficFile As String = DestBlanks + "Summary of Temporary Traffic Control Plan Items.xlsx"
        ' The temporary traffic control plan workbook is created only if it is missing.
        Try
            If Not Microsoft.VisualBasic.FileIO.FileSystem.FileExists(BoxSummaryofTemporaryTrafficFile) Then
                Dim BoxSummaryofTemporaryTrafficName As String = MstnPlatformNET.InteropServices.Utilities.ComApp.ActiveWorkspace.ConfigurationVariableValue("PELTELIN_DataTemplates_Calculations_BlankTemplates") + "Summary of Temporary Traffic Control Plan Items.xlsx"
                Microsoft.VisualBasic.FileSystem.FileCopy(BoxSummaryofTemporaryTrafficName, DestBlanks + "Summary of Temporary Traffic Control Plan Items.xlsx")
            End If
        Catch ex As Exception
            Console.WriteLine(ex.Message)
        End Try
        'Summary of Traffic Monitoring Site Items.xlsx
        Dim BoxSummaryofTrafficMonitoringFile As String = DestBlanks + "Summary of Traffic Monitoring Site Items.xlsx"
        ' The traffic monitoring site workbook is checked and copied the same way as the others.
        Try
            If Not Microsoft.VisualBasic.FileIO.FileSystem.FileExists(BoxSummaryofTrafficMonitoringFile) Then
                Dim BoxSummaryofTrafficMonitoringName As String = MstnPlatformNET.InteropServices.Utilities.ComApp.ActiveWorkspace.ConfigurationVariableValue("PELTELIN_DataTemplates_Calculations_BlankTemplates") + "Summary of Traffic Monitoring Site Items.xlsx"
                Microsoft.VisualBasic.FileSystem.FileCopy(BoxSummaryofTrafficMonitoringName, DestBlanks + "Summary of Traffic Monitoring Site Items.xlsx")
            End If
        Catch ex As Exception
            Console.WriteLine(ex.Message)
        End Try
        'Summary of Utility Adjustments.xlsx
        Dim BoxSummaryofUtilityAdjustmentsFile As String = DestBlanks + "Summary of Utility Adjustments.xlsx"
        ' Utility Adjustments is checked under its correct spelling, while the next block uses a
        ' different spelling for its own file.
        Try
            If Not Microsoft.VisualBasic.FileIO.FileSystem.FileExists(BoxSummaryofUtilityAdjustmentsFile) Then
                Dim BoxSummaryofUtilityAdjustmentsName As String = MstnPlatformNET.InteropServices.Utilities.ComApp.ActiveWorkspace.ConfigurationVariableValue("PELTELIN_DataTemplates_Calculations_BlankTemplates") + "Summary of Utility Adjustments.xlsx"
                Microsoft.VisualBasic.FileSystem.FileCopy(BoxSummaryofUtilityAdjustmentsName, DestBlanks + "Summary of Utility Adjustments.xlsx")
            End If
        Catch ex As Exception
            Console.WriteLine(ex.Message)
        End Try

        'Summary of Utiltiy Items.xlsx
        Dim BoxSummaryofUtilityItemsFile As String = DestBlanks + "Summary of Utiltiy Items.xlsx"
        ' The file name is used as spelled for the check, the template lookup and the target, so
        ' the template file must carry the same spelling.
        Try
            ' If the template folder holds this file under another spelling, FileCopy throws and
            ' the failure is logged on every Run.
            If Not Microsoft.VisualBasic.FileIO.FileSystem.FileExists(BoxSummaryofUtilityItemsFile) Then
                Dim BoxSummaryofUtilityItemsName As String = MstnPlatformNET.InteropServices.Utilities.ComApp.ActiveWorkspace.ConfigurationVariableValue("PELTELIN_DataTemplates_Calculations_BlankTemplates") + "Summary of Utiltiy Items.xlsx"
                Microsoft.VisualBasic.FileSystem.FileCopy(BoxSummaryofUtilityItemsName, DestBlanks + "Summary of Utiltiy Items.xlsx")
            End If
        Catch ex As Exception
            Console.WriteLine(ex.Message)
        End Try
        'Summary of Walls.xlsx
        Dim BoxSummaryofWallsFile As String = DestBlanks + "Summary of Walls.xlsx"
        ' This is the last summary workbook. After it, the bridge library copies start with a new
        ' target folder.
        Try
            If Not Microsoft.VisualBasic.FileIO.FileSystem.FileExists(BoxSummaryofWallsFile) Then
                Dim BoxSummaryofWallsName As String = MstnPlatformNET.InteropServices.Utilities.ComApp.ActiveWorkspace.ConfigurationVariableValue("PELTELIN_DataTemplates_Calculations_BlankTemplates") + "Summary of Walls.xlsx"
                Microsoft.VisualBasic.FileSystem.FileCopy(BoxSummaryofWallsName, DestBlanks + "Summary of Walls.xlsx")
            End If
        Catch ex As Exception
            Console.WriteLine(ex.Message)
        End Try

        'Bridge Template files
        '''Copy Bridge Templates
        Dim DestBridge As String = MstnPlatformNET.InteropServices.Utilities.ComApp.ActiveWorkspace.ConfigurationVariableValue("_USTN_WORKSETDGNS") + "Structures\Bridge Templates\"

        'AuxLib.cel
        Dim AuxLibFile As String = DestBridge + "AuxLib.cel"
        ' DestBridge ends with a backslash. The bridge library files come from
        ' PELTELIN_BridgeTemplates under the same names and are copied unchanged.
        Try
            ' Example: with _USTN_WORKSETDGNS "C:\W\Dgn\", the check looks for
            ' "C:\W\Dgn\Structures\Bridge Templates\AuxLib.cel". There are 15 bridge library
            ' blocks in this group, each with its own Try.
            If Not Microsoft.VisualBasic.FileIO.FileSystem.FileExists(AuxLibFile) Then
                ' The source is read from PELTELIN_BridgeTemplates, which must end in a separator
                ' for the concatenation to form a valid path.
                Dim AuxLibName As String = MstnPlatformNET.InteropServices.Utilities.ComApp.ActiveWorkspace.ConfigurationVariableValue("PELTELIN_BridgeTemplates") + "AuxLib.cel"
                Microsoft.VisualBasic.FileSystem.FileCopy(AuxLibName, DestBridge + "AuxLib.cel")
            End If
        Catch ex As Exception
            ' If Structures\Bridge Templates does not exist, this copy and every other copy into
            ' DestBridge throw and are only logged.
            Console.WriteLine(ex.Message)
        End Try

        'BearingLib.cel
        Dim BearingLibFile As String = DestBridge + "BearingLib.cel"
        Try
            ' BearingLib.cel is handled the same way as AuxLib.cel. A cell library already present
            ' in the workset is kept.
            If Not Microsoft.VisualBasic.FileIO.FileSystem.FileExists(BearingLibFile) Then
                Dim BearingLibName As String = MstnPlatformNET.InteropServices.Utilities.ComApp.ActiveWorkspace.ConfigurationVariableValue("PELTELIN_BridgeTemplates") + "BearingLib.cel"
                Microsoft.VisualBasic.FileSystem.FileCopy(BearingLibName, DestBridge + "BearingLib.cel")
            End If
        Catch ex As Exception
            Console.WriteLine(ex.Message)
        End Try

        'ConnectionPlateLibrary.xml
        Dim ConnectionPlateLibFile As String = DestBridge + "ConnectionPlateLibrary.xml"
        Try
            ' XML libraries are copied byte for byte like the cell libraries. Nothing here reads
            ' or checks their content.
            If Not Microsoft.VisualBasic.FileIO.FileSystem.FileExists(ConnectionPlateLibFile) Then
                Dim ConnectionPlateLibName As String = MstnPlatformNET.InteropServices.Utilities.ComApp.ActiveWorkspace.ConfigurationVariableValue("PELTELIN_BridgeTemplates") + "ConnectionPlateLibrary.xml"
                Microsoft.VisualBasic.FileSystem.FileCopy(ConnectionPlateLibName, DestBridge + "ConnectionPlateLibrary.xml")
            End If
        Catch ex As Exception
            Console.WriteLine(ex.Message)
        End Try

        'ConnectorAngleLibrary.xml
        Dim ConnectorAngleLibFile As String = DestBridge + "ConnectorAngleLibrary.xml"
        Try
            ' The connector angle library gets its own check, so a failure on one XML library does
            ' not stop the others.
            If Not Microsoft.VisualBasic.FileIO.FileSystem.FileExists(ConnectorAngleLibFile) Then
                Dim ConnectorAngleLibName As String = MstnPlatformNET.InteropServices.Utilities.ComApp.ActiveWorkspace.ConfigurationVariableValue("PELTELIN_BridgeTemplates") + "ConnectorAngleLibrary.xml"
                Microsoft.VisualBasic.FileSystem.FileCopy(ConnectorAngleLibName, DestBridge + "ConnectorAngleLibrary.xml")
            End If
        Catch ex As Exception
            Console.WriteLine(ex.Message)
        End Try

        'CrossFrameLibrary.xml
        Dim CrossFrameLibFile As String = DestBridge + "CrossFrameLibrary.xml"
        Try
            ' The cross frame library is copied only while it is missing from the workset's Bridge
            ' Templates folder.
            If Not Microsoft.VisualBasic.FileIO.FileSystem.FileExists(CrossFrameLibFile) Then
                Dim CrossFrameLibName As String = MstnPlatformNET.InteropServices.Utilities.ComApp.ActiveWorkspace.ConfigurationVariableValue("PELTELIN_BridgeTemplates") + "CrossFrameLibrary.xml"
                Microsoft.VisualBasic.FileSystem.FileCopy(CrossFrameLibName, DestBridge + "CrossFrameLibrary.xml")
            End If
        Catch ex As Exception
            Console.WriteLine(ex.Message)
        End Try

        'default.lbclib
        Dim DefaultLBCLibFile As String = DestBridge + "default.lbclib"
        Try
            ' The file name is lower case here, and Windows path matching ignores case, so an
            ' existing "Default.lbclib" also counts as present.
            If Not Microsoft.VisualBasic.FileIO.FileSystem.FileExists(DefaultLBCLibFile) Then
                Dim DefaultLBCLibName As String = MstnPlatformNET.InteropServices.Utilities.ComApp.ActiveWorkspace.ConfigurationVariableValue("PELTELIN_BridgeTemplates") + "default.lbclib"
                Microsoft.VisualBasic.FileSystem.FileCopy(DefaultLBCLibName, DestBridge + "default.lbclib")
            End If
        Catch ex As Exception
            Console.WriteLine(ex.Message)
        End Try

        'ElementNumbers_NBI.xml
        Dim ElemNumbers_NBIFile As String = DestBridge + "ElementNumbers_NBI.xml"
        Try
            ' ElementNumbers_NBI.xml and ElementNumbers_State.xml are two separate files, checked
            ' one after the other.
            If Not Microsoft.VisualBasic.FileIO.FileSystem.FileExists(ElemNumbers_NBIFile) Then
                Dim ElemNumbers_NBIName As String = MstnPlatformNET.InteropServices.Utilities.ComApp.ActiveWorkspace.ConfigurationVariableValue("PELTELIN_BridgeTemplates") + "ElementNumbers_NBI.xml"
                Microsoft.VisualBasic.FileSystem.FileCopy(ElemNumbers_NBIName, DestBridge + "ElementNumbers_NBI.xml")
            End If
        Catch ex As Exception
            Console.WriteLine(ex.Message)
        End Try

        'ElementNumbers_State.xml
        Dim ElemNumbers_StateFile As String = DestBridge + "ElementNumbers_State.xml"
        Try
            ' The state element numbers file follows the same steps as the NBI file above.
            If Not Microsoft.VisualBasic.FileIO.FileSystem.FileExists(ElemNumbers_StateFile) Then
                Dim ElemNumbers_StateName As String = MstnPlatformNET.InteropServices.Utilities.ComApp.ActiveWorkspace.ConfigurationVariableValue("PELTELIN_BridgeTemplates") + "ElementNumbers_State.xml"
                Microsoft.VisualBasic.FileSystem.FileCopy(ElemNumbers_StateName, DestBridge + "ElementNumbers_State.xml")
            End If
        Catch ex As Exception
            Console.WriteLine(ex.Message)
        End Try

        'FieldSpliceLibrary.xml
        Dim FieldSpliceFile As String = DestBridge + "FieldSpliceLibrary.xml"
        Try
            ' The field splice library is created once per workset and is never refreshed
            ' afterwards.
            If Not Microsoft.VisualBasic.FileIO.FileSystem.FileExists(FieldSpliceFile) Then
                Dim FieldSpliceName As String = MstnPlatformNET.InteropServices.Utilities.ComApp.ActiveWorkspace.ConfigurationVariableValue("PELTELIN_BridgeTemplates") + "FieldSpliceLibrary.xml"
                Microsoft.VisualBasic.FileSystem.FileCopy(FieldSpliceName, DestBridge + "FieldSpliceLibrary.xml")
            End If
        Catch ex As Exception
            Console.WriteLine(ex.Message)
        End Try

        'MaterialLibrary.xml
        Dim MaterialFile As String = DestBridge + "MaterialLibrary.xml"
        Try
            ' The material library is checked by its exact name in DestBridge.
            If Not Microsoft.VisualBasic.FileIO.FileSystem.FileExists(MaterialFile) Then
                Dim MaterialName As String = MstnPlatformNET.InteropServices.Utilities.ComApp.ActiveWorkspace.ConfigurationVariableValue("PELTELIN_BridgeTemplates") + "MaterialLibrary.xml"
                Microsoft.VisualBasic.FileSystem.FileCopy(MaterialName, DestBridge + "MaterialLibrary.xml")
            End If
        Catch ex As Exception
            Console.WriteLine(ex.Message)
        End Try

        'PierCellLib.cel
        Dim PierCellLibFile As String = DestBridge + "PierCellLib.cel"
        Try
            ' PierCellLib.cel is a cell library, distinct from the PierLib.xml handled in the next
            ' block.
            If Not Microsoft.VisualBasic.FileIO.FileSystem.FileExists(PierCellLibFile) Then
                Dim PierCellLibName As String = MstnPlatformNET.InteropServices.Utilities.ComApp.ActiveWorkspace.ConfigurationVariableValue("PELTELIN_BridgeTemplates") + "PierCellLib.cel"
                Microsoft.VisualBasic.FileSystem.FileCopy(PierCellLibName, DestBridge + "PierCellLib.cel")
            End If
        Catch ex As Exception
            Console.WriteLine(ex.Message)
        End Try

        'PierLib.xml
        Dim PierLibFile As String = DestBridge + "PierLib.xml"
        Try
            ' PierLib.xml is copied from the same PELTELIN_BridgeTemplates folder.
            If Not Microsoft.VisualBasic.FileIO.FileSystem.FileExists(PierLibFile) Then
                Dim PierLibName As String = MstnPlatformNET.InteropServices.Utilities.ComApp.ActiveWorkspace.ConfigurationVariableValue("PELTELIN_BridgeTemplates") + "PierLib.xml"
                Microsoft.VisualBasic.FileSystem.FileCopy(PierLibName, DestBridge + "PierLib.xml")
            End If
        Catch ex As Exception
            Console.WriteLine(ex.Message)
        End Try

        'ShearConnectorLibrary.xml
        Dim ShearConnectorLibFile As String = DestBridge + "ShearConnectorLibrary.xml"
        Try
            If Not Microsoft.VisualBasic.FileIO.FileSystem.FileExists(ShearConnectorLibFile) Then
                ' The source variable carries a different spelling from the file variable, but its
                ' value is built from the correctly spelled file name, so the copy is unaffected.
                Dim ShearCpnnectorLibName As String = MstnPlatformNET.InteropServices.Utilities.ComApp.ActiveWorkspace.ConfigurationVariableValue("PELTELIN_BridgeTemplates") + "ShearConnectorLibrary.xml"
                Microsoft.VisualBasic.FileSystem.FileCopy(ShearCpnnectorLibName, DestBridge + "ShearConnectorLibrary.xml")
            End If
        Catch ex As Exception
            Console.WriteLine(ex.Message)
        End Try

        'StiffenerLibrary.xml
        Dim StiffenerLibFile As String = DestBridge + "StiffenerLibrary.xml"
        Try
            If Not Microsoft.VisualBasic.FileIO.FileSystem.FileExists(StiffenerLibFile) Then
                ' The stiffener library is handled like the other XML libraries.
                Dim StiffenerLibName As String = MstnPlatformNET.InteropServices.Utilities.ComApp.ActiveWorkspace.ConfigurationVariableValue("PELTELIN_BridgeTemplates") + "StiffenerLibrary.xml"
                Microsoft.VisualBasic.FileSystem.FileCopy(StiffenerLibName, DestBridge + "StiffenerLibrary.xml")
            End If
        Catch ex As Exception
            Console.WriteLine(ex.Message)
        End Try

        'templates.xml
        Dim templatesFile As String = DestBridge + "templates.xml"
        Try
            If Not Microsoft.VisualBasic.FileIO.FileSystem.FileExists(templatesFile) Then
                ' templates.xml is the last bridge library. After it, the parametric cells go to a
                ' deeper folder.
                Dim templatesName As String = MstnPlatformNET.InteropServices.Utilities.ComApp.ActiveWorkspace.ConfigurationVariableValue("PELTELIN_BridgeTemplates") + "templates.xml"
                Microsoft.VisualBasic.FileSystem.FileCopy(templatesName, DestBridge + "templates.xml")
            End If
        Catch ex As Exception
            ' A failure here ends only this block. The parametric cell copies that follow still
            ' run.
            Console.WriteLine(ex.Message)
        End Try

        '''Copy Bridge Templates Parametric Cells
        Dim DestBridgeCel As String = MstnPlatformNET.InteropServices.Utilities.ComApp.ActiveWorkspace.ConfigurationVariableValue("_USTN_WORKSETDGNS") + "Structures\Bridge Templates\Parametric Cells\"

        '2 Ribbed Slab Abutment.cel
        Dim ParaCel_RibbedFile As String = DestBridgeCel + "2 Ribbed Slab Abutment.cel"
        ' Parametric Cells is a subfolder of Bridge Templates. FileCopy does not create it, so if
        ' it is absent every copy in this group throws and is only logged.
        Try
            ' Example: with _USTN_WORKSETDGNS "C:\W\Dgn\", the target is
            ' "C:\W\Dgn\Structures\Bridge Templates\Parametric Cells\2 Ribbed Slab Abutment.cel".
            ' There are 12 blocks in this group.
            If Not Microsoft.VisualBasic.FileIO.FileSystem.FileExists(ParaCel_RibbedFile) Then
                ' The sources come from PELTELIN_BridgeTemplates_ParametricCells. Names with
                ' spaces and mixed case are used verbatim, and Windows path matching ignores case.
                Dim ParaCel_RibbedName As String = MstnPlatformNET.InteropServices.Utilities.ComApp.ActiveWorkspace.ConfigurationVariableValue("PELTELIN_BridgeTemplates_ParametricCells") + "2 Ribbed Slab Abutment.cel"
                Microsoft.VisualBasic.FileSystem.FileCopy(ParaCel_RibbedName, DestBridgeCel + "2 Ribbed Slab Abutment.cel")
            End If
        Catch ex As Exception
            Console.WriteLine(ex.Message)
        End Try

        'BarrierSingleSlope42Transition.cel
        Dim ParaCel_BarrierFile As String = DestBridgeCel + "BarrierSingleSlope42Transition.cel"
        Try
            ' Each parametric cell file is checked separately, so one missing source only skips
            ' its own file.
            If Not Microsoft.VisualBasic.FileIO.FileSystem.FileExists(ParaCel_BarrierFile) Then
                Dim ParaCel_BarrierName As String = MstnPlatformNET.InteropServices.Utilities.ComApp.ActiveWorkspace.ConfigurationVariableValue("PELTELIN_BridgeTemplates_ParametricCells") + "BarrierSingleSlope42Transition.cel"
                Microsoft.VisualBasic.FileSystem.FileCopy(ParaCel_BarrierName, DestBridgeCel + "BarrierSingleSlope42Transition.cel")
            End If
        Catch ex As Exception
            Console.WriteLine(ex.Message)
        End Try

        'BD-622M 1-75 degree.cel
        Dim ParaCel_Bd622M1File As String = DestBridgeCel + "BD-622M 1-75 degree.cel"
        Try
            ' File names containing hyphens and digits are used verbatim. FileExists and FileCopy
            ' treat them as plain characters in the path.
            If Not Microsoft.VisualBasic.FileIO.FileSystem.FileExists(ParaCel_Bd622M1File) Then
                Dim ParaCel_Bd622M1Name As String = MstnPlatformNET.InteropServices.Utilities.ComApp.ActiveWorkspace.ConfigurationVariableValue("PELTELIN_BridgeTemplates_ParametricCells") + "BD-622M 1-75 degree.cel"
                Microsoft.VisualBasic.FileSystem.FileCopy(ParaCel_Bd622M1Name, DestBridgeCel + "BD-622M 1-75 degree.cel")
            End If
        Catch ex As Exception
            Console.WriteLine(ex.Message)
        End Try

        'BD-622M 75-90 degree.cel
        Dim ParaCel_Bd622M75File As String = DestBridgeCel + "BD-622M 75-90 degree.cel"
        Try
            ' This is a separate file from the BD-622M file above. The two differ only in the
            ' range part of the name, and each has its own check.
            If Not Microsoft.VisualBasic.FileIO.FileSystem.FileExists(ParaCel_Bd622M75File) Then
                Dim ParaCel_Bd622M75Name As String = MstnPlatformNET.InteropServices.Utilities.ComApp.ActiveWorkspace.ConfigurationVariableValue("PELTELIN_BridgeTemplates_ParametricCells") + "BD-622M 75-90 degree.cel"
                Microsoft.VisualBasic.FileSystem.FileCopy(ParaCel_Bd622M75Name, DestBridgeCel + "BD-622M 75-90 degree.cel")
            End If
        Catch ex As Exception
            Console.WriteLine(ex.Message)
        End Try

        'BD-624M 1-89 degree.cel
        Dim ParaCel_Bd624M1File As String = DestBridgeCel + "BD-624M 1-89 degree.cel"
        Try
            ' It is copied from PELTELIN_BridgeTemplates_ParametricCells like the other cells.
            If Not Microsoft.VisualBasic.FileIO.FileSystem.FileExists(ParaCel_Bd624M1File) Then
                Dim ParaCel_Bd624M1Name As String = MstnPlatformNET.InteropServices.Utilities.ComApp.ActiveWorkspace.ConfigurationVariableValue("PELTELIN_BridgeTemplates_ParametricCells") + "BD-624M 1-89 degree.cel"
                Microsoft.VisualBasic.FileSystem.FileCopy(ParaCel_Bd624M1Name, DestBridgeCel + "BD-624M 1-89 degree.cel")
            End If
        Catch ex As Exception
            Console.WriteLine(ex.Message)
        End Try

        'Endbent.cel
        Dim ParaCel_EndbentFile As String = DestBridgeCel + "Endbent.cel"
        Try
            ' Endbent.cel is copied only while it is missing from Parametric Cells.
            If Not Microsoft.VisualBasic.FileIO.FileSystem.FileExists(ParaCel_EndbentFile) Then
                Dim ParaCel_EndbentName As String = MstnPlatformNET.InteropServices.Utilities.ComApp.ActiveWorkspace.ConfigurationVariableValue("PELTELIN_BridgeTemplates_ParametricCells") + "Endbent.cel"
                Microsoft.VisualBasic.FileSystem.FileCopy(ParaCel_EndbentName, DestBridgeCel + "Endbent.cel")
            End If
        Catch ex As Exception
            Console.WriteLine(ex.Message)
        End Try

        'PELTELIN_Substructure_Parametric_Templates.dgn
        Dim ParaCel_PeltelinSubstructFile As String = DestBridgeCel + "PELTELIN_Substructure_Parametric_Templates.dgn"
        ' This .dgn is copied from the same parametric-cells source folder as the .cel files.
        Try
            ' Example target: "C:\W\Dgn\Structures\Bridge Templates\Parametric
            ' Cells\PELTELIN_Substructure_Parametric_Templates.dgn".
            If Not Microsoft.VisualBasic.FileIO.FileSystem.FileExists(ParaCel_PeltelinSubstructFile) Then
                Dim ParaCel_PeltelinSubstructName As String = MstnPlatformNET.InteropServices.Utilities.ComApp.ActiveWorkspace.ConfigurationVariableValue("PELTELIN_BridgeTemplates_ParametricCells") + "PELTELIN_Substructure_Parametric_Templates.dgn"
                Microsoft.VisualBasic.FileSystem.FileCopy(ParaCel_PeltelinSubstructName, DestBridgeCel + "PELTELIN_Substructure_Parametric_Templates.dgn")
            End If
        Catch ex As Exception
            Console.WriteLine(ex.Message)
        End Try

        'inclined Columns Pier.cel
        Dim ParaCel_PierColumnFile As String = DestBridgeCel + "inclined Columns Pier.cel"
        Try
            ' The lower-case first letter is kept as written. Because Windows matching ignores
            ' case, an existing "Inclined Columns Pier.cel" also counts as present.
            If Not Microsoft.VisualBasic.FileIO.FileSystem.FileExists(ParaCel_PierColumnFile) Then
                Dim ParaCel_PierColumnName As String = MstnPlatformNET.InteropServices.Utilities.ComApp.ActiveWorkspace.ConfigurationVariableValue("PELTELIN_BridgeTemplates_ParametricCells") + "inclined Columns Pier.cel"
                Microsoft.VisualBasic.FileSystem.FileCopy(ParaCel_PierColumnName, DestBridgeCel + "inclined Columns Pier.cel")
            End If
        Catch ex As Exception
            Console.WriteLine(ex.Message)
        End Try

        'PierSQColumn.cel
        Dim ParaCel_PierSQFile As String = DestBridgeCel + "PierSQColumn.cel"
        Try
            ' The square and round column piers are two separate cells with separate checks.
            If Not Microsoft.VisualBasic.FileIO.FileSystem.FileExists(ParaCel_PierSQFile) Then
                Dim ParaCel_PierSQName As String = MstnPlatformNET.InteropServices.Utilities.ComApp.ActiveWorkspace.ConfigurationVariableValue("PELTELIN_BridgeTemplates_ParametricCells") + "PierSQColumn.cel"
                Microsoft.VisualBasic.FileSystem.FileCopy(ParaCel_PierSQName, DestBridgeCel + "PierSQColumn.cel")
            End If
        Catch ex As Exception
            Console.WriteLine(ex.Message)
        End Try

        'Kbarrier.cel
        Dim ParaCel_KFile As String = DestBridgeCel + "Kbarrier.cel"
        Try
            ' Kbarrier.cel is handled the same way, each in its own Try.
            If Not Microsoft.VisualBasic.FileIO.FileSystem.FileExists(ParaCel_KFile) Then
                Dim ParaCel_KName As String = MstnPlatformNET.InteropServices.Utilities.ComApp.ActiveWorkspace.ConfigurationVariableValue("PELTELIN_BridgeTemplates_ParametricCells") + "Kbarrier.cel"
                Microsoft.VisualBasic.FileSystem.FileCopy(ParaCel_KName, DestBridgeCel + "Kbarrier.cel")
            End If
        Catch ex As Exception
            Console.WriteLine(ex.Message)
        End Try

        'PierRdColumn.cel
        Dim ParaCel_PierRdFile As String = DestBridgeCel + "PierRdColumn.cel"
        Try
            ' The round column pier is copied only when absent.
            If Not Microsoft.VisualBasic.FileIO.FileSystem.FileExists(ParaCel_PierRdFile) Then
                Dim ParaCel_PierRdName As String = MstnPlatformNET.InteropServices.Utilities.ComApp.ActiveWorkspace.ConfigurationVariableValue("PELTELIN_BridgeTemplates_ParametricCells") + "PierRdColumn.cel"
                Microsoft.VisualBasic.FileSystem.FileCopy(ParaCel_PierRdName, DestBridgeCel + "PierRdColumn.cel")
            End If
        Catch ex As Exception
            Console.WriteLine(ex.Message)
        End Try

        'Sheet_Pile.cel
        Dim ParaCel_SheetPileFile As String = DestBridgeCel + "Sheet_Pile.cel"
        Try
            ' Sheet_Pile.cel is the last template copy. After it, Run walks the MS_DEF folders and
            ' then subscribes the level filter handler.
            If Not Microsoft.VisualBasic.FileIO.FileSystem.FileExists(ParaCel_SheetPileFile) Then
                Dim ParaCel_SheetPileName As String = MstnPlatformNET.InteropServices.Utilities.ComApp.ActiveWorkspace.ConfigurationVariableValue("PELTELIN_BridgeTemplates_ParametricCells") + "Sheet_Pile.cel"
                Microsoft.VisualBasic.FileSystem.FileCopy(ParaCel_SheetPileName, DestBridgeCel + "Sheet_Pile.cel")
            End If
        Catch ex As Exception
            ' After this last copy failure is logged, Run still reaches the folder walk and the
            ' subscription.
            Console.WriteLine(ex.Message)
        End Try

        ' Collects every folder below MS_DEF: each top-level folder, then all of its descendants.
        ' The whole walk shares one Try, so a folder that cannot be listed stops the collection at
        ' that point.
        Try
            ' The DirectoryInfo constructor only wraps the path. A path that does not exist throws
            ' in GetDirectories on the next lines, not here.
            Dim di As New IO.DirectoryInfo(MstnPlatformNET.InteropServices.Utilities.ComApp.ActiveWorkspace.ConfigurationVariableValue("MS_DEF"))
            ' aryFi starts empty rather than Nothing, so aryFi.Length and Array.Resize work from
            ' the first folder on.
            Dim aryFi As String() = New String() {}
            ' GetDirectories lists only the immediate subfolders of MS_DEF. Deeper levels come
            ' from GetAllFolders.
            Dim diar1 As IO.DirectoryInfo() = di.GetDirectories()
            Dim dra As IO.DirectoryInfo

            ' This loop repeats the body of GetAllFolders for the top level. Example: if MS_DEF
            ' holds X and Y, and X holds Z, the order is MS_DEF\X, MS_DEF\X\Z, MS_DEF\Y.
            For Each dra In diar1
                'UBound() is the number of elements in the array - 1 (because the array is zero based)
                Array.Resize(aryFi, aryFi.Length + 1)
                ' The array grows by one before each store, so UBound is the new last slot.
                ' Example: length 2 is resized to 3, and the value goes to index 2.
                aryFi(UBound(aryFi)) = dra.FullName
                ' Recursion returns the whole subtree of this folder, which is appended right
                ' after the folder itself.
                Dim subDirectoryList = GetAllFolders(dra.FullName)
                ' The returned paths are appended in the order GetAllFolders gives, so each
                ' folder's subtree follows the folder directly.
                For Each subDirectory In subDirectoryList
                    Array.Resize(aryFi, aryFi.Length + 1)
                    aryFi(UBound(aryFi)) = subDirectory
                Next
            Next
        Catch ex As Exception
            ' One exception ends the whole walk, including top-level folders not yet visited. Run
            ' then goes on to the subscription below.
            Console.WriteLine(ex.Message)
        End Try

        ' Subscribed only at the end of Run, so level filters apply only to files opened after the
        ' first Run. Each Run adds one more subscription, and nothing here removes one.
        AddHandler Me.NewDesignFileEvent, AddressOf Me.SetupLevelFilter
        ' Returns 0 even when copies failed. Failures only reach the console.
        Return 0
    End Function

    ''' <summary>
    ''' Sets the main window caption from the workset, file name, active model and product name.
    ''' Example: workset "Proj1", file "PLANRD01.dgn", model "Design" give "Workset: Proj1 -
    ''' PLANRD01.dgn (Design) - " followed by the product name. It is declared as a Function but is
    ''' called only for this side effect.
    ''' </summary>
    Private Function GetTitle()
        ' This value, like the workset and model names below, is read fresh on each call, so the
        ' caption shows the values current at that event.
        Dim oMstnSoftware As String = MstnPlatformNET.InteropServices.Utilities.ComApp.ActiveWorkspace.ConfigurationVariableValue("_USTN_PRODUCT_FULLMARKETINGNAME")
        ' This read is separate from strWorksetName in Run. The two share only the configuration
        ' variable they read.
        Dim strWorksetName As String = MstnPlatformNET.InteropServices.Utilities.ComApp.ActiveWorkspace.ConfigurationVariableValue("_USTN_WORKSETNAME")
        ' The active model reference's name, shown in parentheses in the caption.
        Dim ActiveModel As String = MstnPlatformNET.InteropServices.Utilities.ComApp.ActiveModelReference.Name
        ' Name has no folder, so files with the same name in different folders show the same
        ' caption.
        cFilename = MstnPlatformNET.InteropServices.Utilities.ComApp.ActiveDesignFile.Name
        ' The caption is replaced whole each time, so nothing from an earlier file remains in it.
        ' An empty workset name still leaves the "Workset: " prefix.
        MstnPlatformNET.InteropServices.Utilities.ComApp.Caption = String.Format("Workset: {0} - {1} ({2}) - {3}", strWorksetName, cFilename, ActiveModel, oMstnSoftware)
    End Function

    ''' <summary>
    ''' Returns every folder below the given directory, depth-first: each subfolder comes first,
    ''' followed by its own descendants, in the order GetDirectories gives. Example: A holds B and
    ''' C, and B holds D, which gives A\B, A\B\D, A\C. A folder with no subfolders gives an empty
    ''' array, never Nothing. If any folder cannot be listed, the exception goes to the caller and
    ''' no partial result is returned.
    ''' </summary>
    Private Function GetAllFolders(ByVal directory As String) As String()
        ' GetAllFolders is called once for every folder at every depth, and each call builds its
        ' own DirectoryInfo for the path it receives.
        Dim di As New IO.DirectoryInfo(directory)
        ' Because aryFi starts at length 0, a folder with no subfolders returns this empty array,
        ' and the caller's inner loop does nothing.
        Dim aryFi As String() = New String() {}
        ' There is no Try in this method. A missing or unreadable folder throws here and the
        ' exception passes up through every recursive call to the Try in Run.
        Dim diar1 As IO.DirectoryInfo() = di.GetDirectories()
        Dim dra As IO.DirectoryInfo

        ' The recursion depth equals how deeply folders are nested below the starting directory.
        For Each dra In diar1
            'UBound() is the number of elements in the array - 1 (because the array is zero based)
            Array.Resize(aryFi, aryFi.Length + 1)
            ' Growing the array by one before each store keeps UBound on the new last slot.
            aryFi(UBound(aryFi)) = dra.FullName
            ' Full paths are passed down, so the returned entries are already full paths and need
            ' no joining.
            Dim subDirectoryList = GetAllFolders(dra.FullName)
            ' Descendants are appended in the order the recursive call returned them.
            For Each subDirectory In subDirectoryList
                Array.Resize(aryFi, aryFi.Length + 1)
                aryFi(UBound(aryFi)) = subDirectory
            Next
        Next

        ' The array ends exactly as long as the number of folders found, because it grew by one
        ' for each entry.
        Return aryFi
    End Function

    ''' <summary>
    ''' Wired through Handles, so it runs from load onward without Run being called. It only acts
    ''' when WhenCode is 0. SetupLevelFilter is the handler that looks at WhenCode 1.
    ''' </summary>
    Public Sub Filecloser(sender As Object, e As Bentley.MstnPlatformNET.AddIn.NewDesignFileEventArgs) Handles MyBase.NewDesignFileEvent
        ' oApp is used only for the one configuration lookup on the next line. The rest of the
        ' method goes through ComApp directly.
        Dim oApp As Bentley.Interop.MicroStationDGN.Workspace = MstnPlatformNET.InteropServices.Utilities.ComApp.ActiveWorkspace
        ' Built by plain concatenation, so CIVIL_ORGANIZATION_STANDARDS must end in a separator.
        ' The path is built on every event, even when it is not used.
        Dim TkStdFilefull As String = oApp.ConfigurationVariableValue("CIVIL_ORGANIZATION_STANDARDS") & "mdlapps\TimedForm.exe"
        ' Events with any other WhenCode fall through with no action, so this handler and
        ' SetupLevelFilter divide the events by code.
        If e.WhenCode = 0 Then
            ' FullName includes the folder, unlike the Name used in GetTitle. Only the extension
            ' is taken from it here.
            Dim FileName As String = MstnPlatformNET.InteropServices.Utilities.ComApp.ActiveDesignFile.FullName
            ' GetExtension keeps the dot. The extension is lower-cased, so ".DGN" or ".Dgn"
            ' match ".dgn" in the checks below.
            Dim FileExt As String = IO.Path.GetExtension(FileName).ToLowerInvariant()
            ' The three extension checks are separate If blocks, not ElseIf, but one lower-cased
            ' extension can match at most one of them.
            If FileExt = ".dgn" Then

                '''Cleanup unused Fonts
                For Each oModel As Bentley.Interop.MicroStationDGN.ModelReference In MstnPlatformNET.InteropServices.Utilities.ComApp.ActiveDesignFile.Models
                    ' The key-in is queued once per model. oModel itself is not used, so the
                    ' number of models only decides how many times the same command is sent.
                    MstnPlatformNET.InteropServices.Utilities.ComApp.CadInputQueue.SendCommand("delete unused fonts")
                Next
            End If

            ' .dgnlib and .cel files get the font cleanup and are also detached from the workset.
            ' Plain .dgn files only get the font cleanup.
            If FileExt = ".dgnlib" Then
                ''''CleanupFonts
                For Each oModel As Bentley.Interop.MicroStationDGN.ModelReference In MstnPlatformNET.InteropServices.Utilities.ComApp.ActiveDesignFile.Models
                    ' The font cleanup is queued before the disassociate key-in, so it runs while
                    ' the file is still tied to the workset.
                    MstnPlatformNET.InteropServices.Utilities.ComApp.CadInputQueue.SendCommand("delete unused fonts")
                Next
                'Disassocate Workset and Reset Config.
                MstnPlatformNET.InteropServices.Utilities.ComApp.CadInputQueue.SendCommand("file disassociateworkset")
                ' Queued after the disassociate command, so it runs once the file is already
                ' detached from the workset.
                MstnPlatformNET.InteropServices.Utilities.ComApp.CadInputQueue.SendCommand("%" & TkStdFilefull)
            End If
            'Added for CEL Files
            MstnPlatformNET.InteropServices.Utilities.ComApp.CadInputQueue.SendCommand("active cell clear")
            ' The "active cell clear" key-in above is outside the extension checks, so it is
            ' queued for every file when WhenCode is 0, not only for .cel files.
            If FileExt = ".cel" Then
            ''''CleanupFonts
                For Each oModel As Bentley.Interop.MicroStationDGN.ModelReference In MstnPlatformNET.InteropServices.Utilities.ComApp.ActiveDesignFile.Models
                    ' Example: a .cel file with three models queues "delete unused fonts" three
                    ' times, then the disassociate key-in and the "%" key-in once each.
                    MstnPlatformNET.InteropServices.Utilities.ComApp.CadInputQueue.SendCommand("delete unused fonts")
                Next
            'Disassocate Workset and Reset Config.
                MstnPlatformNET.InteropServices.Utilities.ComApp.CadInputQueue.SendCommand("file disassociateworkset")
                ' The same detach-then-run order as for .dgnlib.
                MstnPlatformNET.InteropServices.Utilities.ComApp.CadInputQueue.SendCommand("%" & TkStdFilefull)
            End If

        End If
    End Sub


    ''' <summary>
    ''' Only WhenCode 1 changes the level filter. The wait cursor and GetTitle run on every event,
    ''' including WhenCode 0.
    ''' </summary>
    Private Sub SetupLevelFilter(sender As Object, e As Bentley.MstnPlatformNET.AddIn.NewDesignFileEventArgs)
        ' The cursor is set before the WhenCode check, so the wait cursor is requested for every
        ' event, not only those that change the filter.
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        'Set Level Filters
        If e.WhenCode = 1 Then
            ' Only the exact value "1" turns filters on. An unset, empty or any other value falls
            ' through to "all levels".
            Dim sLF As String = MstnPlatformNET.InteropServices.Utilities.ComApp.ActiveWorkspace.ConfigurationVariableValue("PELTELIN_LEVELFILTERS")
            ' The value is compared as text, so "01" or " 1" does not count as turned on.
            If sLF = "1" Then    'Checks to if Filters are On or Off. If On: Runs the Procedure "Set Level Filter".
                ' Name has no folder, so the prefix comes from the file name itself and not from
                ' the folder the file is in.
                oFileName = MstnPlatformNET.InteropServices.Utilities.ComApp.ActiveDesignFile.Name
                ' Left returns the whole name when it is shorter than six characters. Example:
                ' "PLANRD01.dgn" gives "PLANRD", which maps to "Standards.planrd". "AB.dgn" stays
                ' "AB.dgn" and matches no case.
                oFileName = Left(oFileName, 6)
                ' GetFilter ignores its arguments. It reads the oFileName field and writes
                ' oLastPiece directly, so oFileName must be set before this call. Its return value
                ' is not used.
                GetFilter(oFileName, oLastPiece)
                ' The filter name is appended verbatim, with its case. If the prefix matched no
                ' label, it is "all levels".
                MstnPlatformNET.InteropServices.Utilities.ComApp.CadInputQueue.SendCommand("active level filter " + oLastPiece)
            Else
                ' Resets to all levels so a filter left by an earlier file does not stay active.
                MstnPlatformNET.InteropServices.Utilities.ComApp.CadInputQueue.SendCommand("active level filter all levels")
            End If
        End If
        ' GetTitle runs after any level filter key-in is queued. It also stores the file name in
        ' cFilename.
        GetTitle()
    End Sub

    ''' <summary>
    ''' Ends the current session's process if it carries one of the listed names, trying one name
    ''' after another. Each name has its own Try, so a failure for one name does not stop the next.
    ''' </summary>
    Private Function ExitProcess()
        ' Each process name gets its own Try below, so an error listing or killing one name still
        ' leaves the later names to be tried.
        Try
            ' The outer Try has only an empty Finally, so it adds nothing: exceptions are already
            ' handled by the inner Catch.
            Try
                ' GetProcessesByName takes the name without ".exe" and returns every matching
                ' process on the machine. It returns an empty array when none is running.
                Dim MELTARAProcess As Process() = Process.GetProcessesByName("OpenBridgeModeler")
                ' When no process has this name, the array is empty, the loop is skipped, and the
                ' next Try runs.
                For Each bridgeModelerProc In MELTARAProcess
                    ' Any process with this name that is not the current one is skipped, so other
                    ' running sessions are left alone. Only the entry whose Id matches this
                    ' session reaches Kill.
                    If bridgeModelerProc.Id <> Process.GetCurrentProcess().Id Then Continue For
                    ' Process.Kill ends the process at once, without its normal close steps, so
                    ' anything unsaved in the session is not saved by it.
                    bridgeModelerProc.Kill()
                    ' WaitForExit has no timeout, so this blocks until the killed process has
                    ' ended.
                    bridgeModelerProc.WaitForExit()
                Next
            Catch ex As Exception
                ' ToString writes the exception type, message and stack trace. That is more than
                ' the Message-only logging used in Run.
                Console.WriteLine(ex.ToString())
            End Try
        Finally

        End Try
        ' This Try repeats the Id test for the next process name.
        Try
            ' Each name gets a fresh snapshot. A process started after this call is not in the
            ' array.
            Dim OBDProcess As Process() = Process.GetProcessesByName("OpenBridgeDesigner")
            For Each bridgeDesignerProc In OBDProcess
                ' The Id is compared, not the name, because many processes can share one name.
                If bridgeDesignerProc.Id <> Process.GetCurrentProcess().Id Then Continue For
                bridgeDesignerProc.Kill()
                bridgeDesignerProc.WaitForExit()
            Next
        Catch ex As Exception
            ' The Finally blocks here are empty and add no cleanup. Control continues to the next
            ' Try either way.
            Console.WriteLine(ex.ToString())
        Finally

        End Try

        Try
            ' GetProcessesByName matches the name exactly as given, without ".exe".
            Dim OpenRoadsDesignerProcess As Process() = Process.GetProcessesByName("OpenRoadsDesigner")
            For Each OpenProcessProcess In OpenRoadsDesignerProcess
                ' A session running under another name passes over every entry of this array.
                If OpenProcessProcess.Id <> Process.GetCurrentProcess().Id Then Continue For
                OpenProcessProcess.Kill()
                OpenProcessProcess.WaitForExit()
            Next
        Catch ex As Exception
            Console.WriteLine(ex.ToString())
        Finally
        End Try

        Try
            ' If the host itself runs under this name, killing it ends this add-in here, and the
            ' ProStructures step below does not run.
            Dim MicrostationProcess As Process() = Process.GetProcessesByName("microstation")
            ' Example: two sessions running under this name give two entries, and only the one
            ' whose Id equals this process's Id reaches Kill.
            For Each Processid In MicrostationProcess
                If Processid.Id <> Process.GetCurrentProcess().Id Then Continue For
                Processid.Kill()
                Processid.WaitForExit()
            Next
        Catch ex As Exception
            Console.WriteLine(ex.ToString())
        Finally

        End Try

        ' This point is reached only when this session matched none of the four earlier names.
        ' Otherwise the process already ended at that Kill.
        Try
            Dim ProStructuresProcess As Process() = Process.GetProcessesByName("ProStructures")
            For Each ProSprocess In ProStructuresProcess
                ' The current Id is fetched again on each iteration. It is the same value each
                ' time.
                If ProSprocess.Id <> Process.GetCurrentProcess().Id Then Continue For
                ProSprocess.Kill()
                ProSprocess.WaitForExit()
            Next
        Catch ex As Exception
            ' This is the last name tried. Once it is logged, ExitProcess returns to Run's Exit
            ' Function.
            Console.WriteLine(ex.ToString())
        Finally

        End Try

    End Function

    ''' <summary>
    ''' Works on the class fields, not on its parameters. It upper-cases oFileName and sets
    ''' oLastPiece from the first matching label, and never assigns a return value. An unmatched
    ''' prefix sets all levels. Only six-character values from Left reach here, so every
    ''' label must be six upper-case characters. The filter names are passed verbatim into the
    ''' key-in, case included.
    ''' </summary>
    Public Function GetFilter(FileName As String, LastPiece As String) As String

        ' Upper-casing makes the match case-insensitive. Example: "planrd" from "planrd01.dgn"
        ' matches "PLANRD".
        oFileName = oFileName.ToUpper()
        ' Select Case takes the first matching label, so a repeated label would never be reached.
        ' The order of distinct labels has no effect.
        Select Case oFileName
            ' ABORRD shares Standards.geotech with MBORRD, PBORRD, BORHLT, BORHTL, CPTSRD, SLBRIT,
            ' SPTBSG and SPTBSP. The filter is chosen by the whole six-character prefix, not by a
            ' part of it.
            Case Is = "ABORRD"
                oLastPiece = "Standards.geotech"

            ' ALGNBR, ALGNEM and ALGNRD all give Standards.algnrd, so prefixes that differ only in
            ' their last two letters can share one filter.
            Case Is = "ALGNBR"
                oLastPiece = "Standards.algnrd"

            Case Is = "ALGNEM"
                oLastPiece = "Standards.algnrd"

            Case Is = "ALGNRD"
                oLastPiece = "Standards.algnrd"

            ' Standards.Open is passed to the key-in like any other filter name. Over thirty
            ' prefixes, such as AMGMRD, DETLLD and the whole SIGN family, map to it.
            Case Is = "AMGMRD"
                oLastPiece = "Standards.Open"

            ' AUTOSP is the only prefix that gives Standards.autosp.
            Case Is = "AUTOSP"
                oLastPiece = "Standards.autosp"

            ' The BDBR, BDDM and BDPL prefixes give Standards.planrd. Example: "bdplrd01.dgn" is
            ' cut to "bdplrd", upper-cased to "BDPLRD", and matched below.
            Case Is = "BDBREM"
                oLastPiece = "Standards.planrd"

            Case Is = "BDBRRD"
                oLastPiece = "Standards.planrd"

            Case Is = "BDDMRD"
                oLastPiece = "Standards.planrd"

            Case Is = "BDPLEM"
                oLastPiece = "Standards.planrd"

            Case Is = "BDPLIT"
                oLastPiece = "Standards.planrd"

            Case Is = "BDPLLD"
                oLastPiece = "Standards.planrd"

            Case Is = "BDPLLT"
                oLastPiece = "Standards.planrd"

            Case Is = "BDPLRD"
                oLastPiece = "Standards.planrd"

            Case Is = "BDPLSG"
                oLastPiece = "Standards.planrd"

            Case Is = "BDPLSP"
                oLastPiece = "Standards.planrd"

            Case Is = "BDPLUW"
                oLastPiece = "Standards.planrd"

            ' The BDPP and BDPR prefixes give Standards.plprrd, not planrd. A similar start is not
            ' enough: each prefix has its own case.
            Case Is = "BDPPEM"
                oLastPiece = "Standards.plprrd"

            Case Is = "BDPPRD"
                oLastPiece = "Standards.plprrd"

            Case Is = "BDPREM"
                oLastPiece = "Standards.plprrd"

            Case Is = "BDPRRD"
                oLastPiece = "Standards.plprrd"

            ' BDXSEM, BDXSIT and BDXSRD give Standards.rdxsrd.
            Case Is = "BDXSEM"
                oLastPiece = "Standards.rdxsrd"

            Case Is = "BDXSIT"
                oLastPiece = "Standards.rdxsrd"

            Case Is = "BDXSRD"
                oLastPiece = "Standards.rdxsrd"

            ' BDXSSP differs from BDXSRD only in its suffix and gets Standards.rdxssp, so the
            ' suffix can change the filter within one family.
            Case Is = "BDXSSP"
                oLastPiece = "Standards.rdxssp"

            Case Is = "BHRSRD"
                oLastPiece = "Standards.planrd"

            ' BIKESP gives Standards.dsgnsp, the same as SAPMSP and DSGNSP.
            Case Is = "BIKESP"
                oLastPiece = "Standards.dsgnsp"

            Case Is = "BKSWEM"
                oLastPiece = "Standards.plprrd"

            Case Is = "BKSWRD"
                oLastPiece = "Standards.plprrd"

            ' BORHLT is one of two similar geotech labels. BORHTL, further down, gives the same
            ' filter.
            Case Is = "BORHLT"
                oLastPiece = "Standards.geotech"

            ' BRHYRD and BHRSRD above both give Standards.planrd.
            Case Is = "BRHYRD"
                oLastPiece = "Standards.planrd"

            ' All eight CESS prefixes, with suffixes EM, IT, LD, LT, RD, SG, SP and UW, give
            ' Standards.planrd.
            Case Is = "CESSEM"
                oLastPiece = "Standards.planrd"

            Case Is = "CESSIT"
                oLastPiece = "Standards.planrd"

            Case Is = "CESSLD"
                oLastPiece = "Standards.planrd"

            Case Is = "CESSLT"
                oLastPiece = "Standards.planrd"

            Case Is = "CESSRD"
                oLastPiece = "Standards.planrd"

            Case Is = "CESSSG"
                oLastPiece = "Standards.planrd"

            Case Is = "CESSSP"
                oLastPiece = "Standards.planrd"

            Case Is = "CESSUW"
                oLastPiece = "Standards.planrd"

            ' All eight CLIP prefixes, with the same eight suffixes, give Standards.cliprd.
            Case Is = "CLIPEM"
                oLastPiece = "Standards.cliprd"

            Case Is = "CLIPIT"
                oLastPiece = "Standards.cliprd"

            Case Is = "CLIPLD"
                oLastPiece = "Standards.cliprd"

            Case Is = "CLIPLT"
                oLastPiece = "Standards.cliprd"

            Case Is = "CLIPRD"
                oLastPiece = "Standards.cliprd"

            Case Is = "CLIPSG"
                oLastPiece = "Standards.cliprd"

            Case Is = "CLIPSP"
                oLastPiece = "Standards.cliprd"

            Case Is = "CLIPUW"
                oLastPiece = "Standards.cliprd"

            ' CNPLLT gives Standards.dsgnlt, the same filter as DSGNLT and LUDTLT.
            Case Is = "CNPLLT"
                oLastPiece = "Standards.dsgnlt"

            Case Is = "CPTSRD"
                oLastPiece = "Standards.geotech"

            ' Ten prefixes give Standards.RightOfWay: CSCOVR, CSDETL, CSKEYM, MMCOVR, MMDETL,
            ' MMKEYM, RWCOVR, RWDETL, RWFACS and RWKEYM. The name is passed with its mixed case.
            Case Is = "CSCOVR"
                oLastPiece = "Standards.RightOfWay"

            Case Is = "CSDETL"
                oLastPiece = "Standards.RightOfWay"

            Case Is = "CSINRD"
                oLastPiece = "Standards.planrd"

            Case Is = "CSKEYM"
                oLastPiece = "Standards.RightOfWay"

            Case Is = "CTLSEM"
                oLastPiece = "Standards.planrd"

            Case Is = "CTLSRD"
                oLastPiece = "Standards.planrd"

            Case Is = "CURCEM"
                oLastPiece = "Standards.planrd"

            Case Is = "CURCRD"
                oLastPiece = "Standards.planrd"

            Case Is = "DETLLD"
                oLastPiece = "Standards.Open"

            ' DRDTRD is the only prefix that gives Standards.drdtrd.
            Case Is = "DRDTRD"
                oLastPiece = "Standards.drdtrd"

            ' DREXCN and DREXRD both give Standards.drexrd.
            Case Is = "DREXCN"
                oLastPiece = "Standards.drexrd"

            Case Is = "DREXRD"
                oLastPiece = "Standards.drexrd"

            ' DRFLRD gives Standards.drprrd, the same as DRPRCN, DRPRRD, PDPLEM and PDPLRD.
            Case Is = "DRFLRD"
                oLastPiece = "Standards.drprrd"

            ' DRMPRD has its own filter, Standards.drmprd.
            Case Is = "DRMPRD"
                oLastPiece = "Standards.drmprd"

            Case Is = "DROMRD"
                oLastPiece = "Standards.planrd"

            Case Is = "DRPRCN"
                oLastPiece = "Standards.drprrd"

            Case Is = "DRPRRD"
                oLastPiece = "Standards.drprrd"

            ' DRXSCN gives Standards.rdxsrd, while DRXSRD just below gives Standards.drxsrd. The
            ' suffix decides between the two.
            Case Is = "DRXSCN"
                oLastPiece = "Standards.rdxsrd"

            Case Is = "DRXSRD"
                oLastPiece = "Standards.drxsrd"

            ' DSGNCN, DSGNEM and DSGNRD give Standards.dsgnrd, as does MODLRD.
            Case Is = "DSGNCN"
                oLastPiece = "Standards.dsgnrd"

            Case Is = "DSGNEM"
                oLastPiece = "Standards.dsgnrd"

            ' DSGNIT gives Standards.itssp. So do DSLTIT, DSPMIT, MSSGIT, SRPTIT, TCDTIT and
            ' VHDTIT.
            Case Is = "DSGNIT"
                oLastPiece = "Standards.itssp"

            ' DSGNLD, DSGNLT, DSGNSG and DSGNSP each give a filter named after their own prefix.
            Case Is = "DSGNLD"
                oLastPiece = "Standards.dsgnld"

            Case Is = "DSGNLT"
                oLastPiece = "Standards.dsgnlt"

            Case Is = "DSGNRD"
                oLastPiece = "Standards.dsgnrd"

            Case Is = "DSGNSG"
                oLastPiece = "Standards.dsgnsg"

            Case Is = "DSGNSP"
                oLastPiece = "Standards.dsgnsp"

            Case Is = "DSLTIT"
                oLastPiece = "Standards.itssp"

            ' DSPFCN, DSPFRD and DSPFUW give Standards.plprrd, while DSPFEM gives
            ' Standards.planrd.
            Case Is = "DSPFCN"
                oLastPiece = "Standards.plprrd"

            Case Is = "DSPFEM"
                oLastPiece = "Standards.planrd"

            Case Is = "DSPFRD"
                oLastPiece = "Standards.plprrd"

            Case Is = "DSPFUW"
                oLastPiece = "Standards.plprrd"

            Case Is = "DSPMIT"
                oLastPiece = "Standards.itssp"

            ' GCTREM is the only prefix that gives Standards.dtmrd.
            Case Is = "GCTREM"
                oLastPiece = "Standards.dtmrd"

            ' GDTMBR, GDTMEM and GDTMRD give Standards.gdtmrd.
            Case Is = "GDTMBR"
                oLastPiece = "Standards.gdtmrd"

            Case Is = "GDTMEM"
                oLastPiece = "Standards.gdtmrd"

            Case Is = "GDTMRD"
                oLastPiece = "Standards.gdtmrd"

            ' GISPAR gives its own filter, Standards.gispar.
            Case Is = "GISPAR"
                oLastPiece = "Standards.gispar"

            ' GKLNRD and SURVRD both give Standards.survrd.
            Case Is = "GKLNRD"
                oLastPiece = "Standards.survrd"

            ' All eight GNNT prefixes give Standards.planrd.
            Case Is = "GNNTEM"
                oLastPiece = "Standards.planrd"

            Case Is = "GNNTIT"
                oLastPiece = "Standards.planrd"

            Case Is = "GNNTLD"
                oLastPiece = "Standards.planrd"

            Case Is = "GNNTLT"
                oLastPiece = "Standards.planrd"

            Case Is = "GNNTRD"
                oLastPiece = "Standards.planrd"

            Case Is = "GNNTSG"
                oLastPiece = "Standards.planrd"

            Case Is = "GNNTSP"
                oLastPiece = "Standards.planrd"

            Case Is = "GNNTUW"
                oLastPiece = "Standards.planrd"

            ' GRDTLD and HSDTLD both give Standards.planrd.
            Case Is = "GRDTLD"
                oLastPiece = "Standards.planrd"

            ' GSWKIT, GSWKSG and GSWKSP give Standards.gswksp.
            Case Is = "GSWKIT"
                oLastPiece = "Standards.gswksp"

            Case Is = "GSWKSG"
                oLastPiece = "Standards.gswksp"

            Case Is = "GSWKSP"
                oLastPiece = "Standards.gswksp"

            Case Is = "HSDTLD"
                oLastPiece = "Standards.planrd"

            ' The INTD prefixes give Standards.planrd, while INTPEM and INTPRD give
            ' Standards.plprrd.
            Case Is = "INTDEM"
                oLastPiece = "Standards.planrd"

            Case Is = "INTDIT"
                oLastPiece = "Standards.planrd"

            Case Is = "INTDRD"
                oLastPiece = "Standards.planrd"

            Case Is = "INTPEM"
                oLastPiece = "Standards.plprrd"

            Case Is = "INTPRD"
                oLastPiece = "Standards.plprrd"

            ' IRRDLD, IRRGLD, IRRPLD and IRRQLD all give Standards.irrgld.
            Case Is = "IRRDLD"
                oLastPiece = "Standards.irrgld"

            Case Is = "IRRGLD"
                oLastPiece = "Standards.irrgld"

            Case Is = "IRRPLD"
                oLastPiece = "Standards.irrgld"

            Case Is = "IRRQLD"
                oLastPiece = "Standards.irrgld"

            ' JCDTIT and JCDTLT give Standards.Open.
            Case Is = "JCDTIT"
                oLastPiece = "Standards.Open"

            Case Is = "JCDTLT"
                oLastPiece = "Standards.Open"

            ' All eight KEYS prefixes give Standards.keysht, a filter name that does not follow
            ' the prefix pattern.
            Case Is = "KEYSEM"
                oLastPiece = "Standards.keysht"

            Case Is = "KEYSIT"
                oLastPiece = "Standards.keysht"

            Case Is = "KEYSLD"
                oLastPiece = "Standards.keysht"

            Case Is = "KEYSLT"
                oLastPiece = "Standards.keysht"

            Case Is = "KEYSRD"
                oLastPiece = "Standards.keysht"

            Case Is = "KEYSSG"
                oLastPiece = "Standards.keysht"

            Case Is = "KEYSSP"
                oLastPiece = "Standards.keysht"

            Case Is = "KEYSUW"
                oLastPiece = "Standards.keysht"

            ' LDPREM and LDPRRD give Standards.plprrd, and LDXSEM and LDXSRD give
            ' Standards.rdxsrd.
            Case Is = "LDPREM"
                oLastPiece = "Standards.plprrd"

            Case Is = "LDPRRD"
                oLastPiece = "Standards.plprrd"

            Case Is = "LDXSEM"
                oLastPiece = "Standards.rdxsrd"

            Case Is = "LDXSRD"
                oLastPiece = "Standards.rdxsrd"

            ' Placed out of alphabetical order. Matching is unaffected because every label is
            ' distinct.
            Case Is = "BORHTL"
                ' This gives the same filter as BORHLT, so either spelling of the prefix selects
                ' Standards.geotech.
                oLastPiece = "Standards.geotech"

            ' LUDTIT gives Standards.Open, while LUDTLT gives Standards.dsgnlt.
            Case Is = "LUDTIT"
                oLastPiece = "Standards.Open"

            Case Is = "LUDTLT"
                oLastPiece = "Standards.dsgnlt"

            Case Is = "MBORRD"
                oLastPiece = "Standards.geotech"

            ' MISSTR is the only prefix that gives Standards.Structures.
            Case Is = "MISSTR"
                oLastPiece = "Standards.Structures"

            Case Is = "MITGEM"
                oLastPiece = "Standards.planrd"

            Case Is = "MITGRD"
                oLastPiece = "Standards.planrd"

            Case Is = "MMCOVR"
                oLastPiece = "Standards.RightOfWay"

            Case Is = "MMDETL"
                oLastPiece = "Standards.RightOfWay"

            Case Is = "MMKEYM"
                oLastPiece = "Standards.RightOfWay"

            ' MSARSP gives its own filter, Standards.msarsp.
            Case Is = "MSARSP"
                oLastPiece = "Standards.msarsp"

            Case Is = "MODLRD"
                oLastPiece = "Standards.dsgnrd"

            ' MSSGIT gives Standards.itssp, while MSSGSG gives Standards.dsgnsg.
            Case Is = "MSSGIT"
                oLastPiece = "Standards.itssp"

            Case Is = "MSSGSG"
                oLastPiece = "Standards.dsgnsg"

            ' All eight MTPL prefixes give Standards.planrd, and all eight MTPR prefixes below
            ' give Standards.plprrd.
            Case Is = "MTPLEM"
                oLastPiece = "Standards.planrd"

            Case Is = "MTPLIT"
                oLastPiece = "Standards.planrd"

            Case Is = "MTPLLD"
                oLastPiece = "Standards.planrd"

            Case Is = "MTPLLT"
                oLastPiece = "Standards.planrd"

            Case Is = "MTPLRD"
                oLastPiece = "Standards.planrd"

            Case Is = "MTPLSG"
                oLastPiece = "Standards.planrd"

            Case Is = "MTPLSP"
                oLastPiece = "Standards.planrd"

            Case Is = "MTPLUW"
                oLastPiece = "Standards.planrd"

            Case Is = "MTPREM"
                oLastPiece = "Standards.plprrd"

            Case Is = "MTPRIT"
                oLastPiece = "Standards.plprrd"

            Case Is = "MTPRLD"
                oLastPiece = "Standards.plprrd"

            Case Is = "MTPRLT"
                oLastPiece = "Standards.plprrd"

            Case Is = "MTPRRD"
                oLastPiece = "Standards.plprrd"

            Case Is = "MTPRSG"
                oLastPiece = "Standards.plprrd"

            Case Is = "MTPRSP"
                oLastPiece = "Standards.plprrd"

            Case Is = "MTPRUW"
                oLastPiece = "Standards.plprrd"

            ' NWDTIT and NWLYIT give Standards.Open.
            Case Is = "NWDTIT"
                oLastPiece = "Standards.Open"

            Case Is = "NWLYIT"
                oLastPiece = "Standards.Open"

            Case Is = "PBORRD"
                oLastPiece = "Standards.geotech"

            Case Is = "PDPLEM"
                oLastPiece = "Standards.drprrd"

            Case Is = "PDPLRD"
                oLastPiece = "Standards.drprrd"

            ' PDXSCN gives Standards.rdxsrd, while PDXSEM and PDXSRD give Standards.pdxsrd.
            Case Is = "PDXSCN"
                oLastPiece = "Standards.rdxsrd"

            Case Is = "PDXSEM"
                oLastPiece = "Standards.pdxsrd"

            Case Is = "PDXSRD"
                oLastPiece = "Standards.pdxsrd"

            ' Every PLAN prefix except PLANSG gives Standards.planrd.
            Case Is = "PLANEM"
                oLastPiece = "Standards.planrd"

            Case Is = "PLANIT"
                oLastPiece = "Standards.planrd"

            Case Is = "PLANLD"
                oLastPiece = "Standards.planrd"

            Case Is = "PLANLT"
                oLastPiece = "Standards.planrd"

            Case Is = "PLANRD"
                oLastPiece = "Standards.planrd"

            ' PLANSG breaks from its family and gives Standards.dsgnsg, as do MSSGSG, PLDTSG,
            ' SSDTSG and VHLPSG.
            Case Is = "PLANSG"
                oLastPiece = "Standards.dsgnsg"

            Case Is = "PLANSP"
                oLastPiece = "Standards.planrd"

            Case Is = "PLANUW"
                oLastPiece = "Standards.planrd"

            ' PLAYEM, PLAYIT, PLAYLD and PLAYRD give Standards.planrd. There is no PLAYLT case, so
            ' that prefix falls to "all levels".
            Case Is = "PLAYEM"
                oLastPiece = "Standards.planrd"

            Case Is = "PLAYIT"
                oLastPiece = "Standards.planrd"

            Case Is = "PLAYLD"
                oLastPiece = "Standards.planrd"

            Case Is = "PLAYRD"
                oLastPiece = "Standards.planrd"

            ' PLDTIT and PLDTLT give Standards.Open, while PLDTSG gives Standards.dsgnsg.
            Case Is = "PLDTIT"
                oLastPiece = "Standards.Open"

            Case Is = "PLDTLT"
                oLastPiece = "Standards.Open"

            Case Is = "PLDTSG"
                oLastPiece = "Standards.dsgnsg"

            ' PLPREM, PLPRRD and PLPRUW give Standards.plprrd.
            Case Is = "PLPREM"
                oLastPiece = "Standards.plprrd"

            Case Is = "PLPRRD"
                oLastPiece = "Standards.plprrd"

            Case Is = "PLPRUW"
                oLastPiece = "Standards.plprrd"

            ' PRDSEM gives Standards.planrd, while PRDSRD gives Standards.plprrd.
            Case Is = "PRDSEM"
                oLastPiece = "Standards.planrd"

            Case Is = "PRDSRD"
                oLastPiece = "Standards.plprrd"

            ' PROFEM, PROFRD and PROFUW give Standards.plprrd.
            Case Is = "PROFEM"
                oLastPiece = "Standards.plprrd"

            Case Is = "PROFRD"
                oLastPiece = "Standards.plprrd"

            Case Is = "PROFUW"
                oLastPiece = "Standards.plprrd"

            ' QTDSEM, QTDSRD, QUANEM and QUANRD all give Standards.qtdsrd.
            Case Is = "QTDSEM"
                oLastPiece = "Standards.qtdsrd"

            Case Is = "QTDSRD"
                oLastPiece = "Standards.qtdsrd"

            Case Is = "QUANEM"
                oLastPiece = "Standards.qtdsrd"

            Case Is = "QUANRD"
                oLastPiece = "Standards.qtdsrd"

            ' RDXSCN, RDXSEM and RDXSRD give Standards.rdxsrd, while RDXSSP gives
            ' Standards.rdxssp.
            Case Is = "RDXSCN"
                oLastPiece = "Standards.rdxsrd"

            Case Is = "RDXSEM"
                oLastPiece = "Standards.rdxsrd"

            Case Is = "RDXSRD"
                oLastPiece = "Standards.rdxsrd"

            Case Is = "RDXSSP"
                oLastPiece = "Standards.rdxssp"

            Case Is = "RWCOVR"
                oLastPiece = "Standards.RightOfWay"

            Case Is = "RWDETL"
                oLastPiece = "Standards.RightOfWay"

            ' RWDTEM and RWDTRD give Standards.rwdtrd, unlike the other RW prefixes, which give
            ' Standards.RightOfWay.
            Case Is = "RWDTEM"
                oLastPiece = "Standards.rwdtrd"

            Case Is = "RWDTRD"
                oLastPiece = "Standards.rwdtrd"

            Case Is = "RWFACS"
                oLastPiece = "Standards.RightOfWay"

            Case Is = "RWKEYM"
                oLastPiece = "Standards.RightOfWay"

            Case Is = "SAPMSP"
                oLastPiece = "Standards.dsgnsp"

            ' SBVHEM, SBVHRD and SBVHUW give Standards.planrd.
            Case Is = "SBVHEM"
                oLastPiece = "Standards.planrd"

            Case Is = "SBVHRD"
                oLastPiece = "Standards.planrd"

            Case Is = "SBVHUW"
                oLastPiece = "Standards.planrd"

            ' The SCGD and SCGP prefixes give Standards.dsgnld, while SCGREM and SCGRRD give
            ' Standards.planrd.
            Case Is = "SCGDLD"
                oLastPiece = "Standards.dsgnld"

            Case Is = "SCGDRD"
                oLastPiece = "Standards.dsgnld"

            Case Is = "SCGPLD"
                oLastPiece = "Standards.dsgnld"

            Case Is = "SCGPRD"
                oLastPiece = "Standards.dsgnld"

            Case Is = "SCGREM"
                oLastPiece = "Standards.planrd"

            Case Is = "SCGRRD"
                oLastPiece = "Standards.planrd"

            ' SGDTIT gives Standards.Open.
            Case Is = "SGDTIT"
                oLastPiece = "Standards.Open"

            ' SPTBSG sits among the S labels out of alphabetical order. Because every label is
            ' distinct, its position does not change which case matches.
            Case Is = "SPTBSG"
                oLastPiece = "Standards.geotech"

            ' All twelve SIGN prefixes here, from SIGNCB to SIGNVU, give Standards.Open.
            Case Is = "SIGNCB"
                oLastPiece = "Standards.Open"

            Case Is = "SIGNCN"
                oLastPiece = "Standards.Open"

            Case Is = "SIGNEM"
                oLastPiece = "Standards.Open"

            Case Is = "SIGNIT"
                oLastPiece = "Standards.Open"

            Case Is = "SIGNLD"
                oLastPiece = "Standards.Open"

            Case Is = "SIGNLT"
                oLastPiece = "Standards.Open"

            Case Is = "SIGNPC"
                oLastPiece = "Standards.Open"

            Case Is = "SIGNRD"
                oLastPiece = "Standards.Open"

            Case Is = "SIGNSG"
                oLastPiece = "Standards.Open"

            Case Is = "SIGNSP"
                oLastPiece = "Standards.Open"

            Case Is = "SIGNUW"
                oLastPiece = "Standards.Open"

            Case Is = "SIGNVU"
                oLastPiece = "Standards.Open"

            ' SLBRIT and SPTBSP below both give Standards.geotech.
            Case Is = "SLBRIT"
                oLastPiece = "Standards.geotech"

            Case Is = "SPTBSP"
                oLastPiece = "Standards.geotech"

            ' SPDTEM, SPDTIT, SPDTRD and SPDTSP give Standards.Open.
            Case Is = "SPDTEM"
                oLastPiece = "Standards.Open"

            Case Is = "SPDTIT"
                oLastPiece = "Standards.Open"

            Case Is = "SPDTRD"
                oLastPiece = "Standards.Open"

            Case Is = "SPDTSP"
                oLastPiece = "Standards.Open"

            ' SPLYIT gives Standards.planrd.
            Case Is = "SPLYIT"
                oLastPiece = "Standards.planrd"

            ' SPSGIT and SPSGSP give Standards.Open.
            Case Is = "SPSGIT"
                oLastPiece = "Standards.Open"

            Case Is = "SPSGSP"
                oLastPiece = "Standards.Open"

            ' SRPTIT gives Standards.itssp, while SRPTLT gives Standards.Open.
            Case Is = "SRPTIT"
                oLastPiece = "Standards.itssp"

            Case Is = "SRPTLT"
                oLastPiece = "Standards.Open"

            ' SSDTIT gives Standards.planrd, while SSDTSG gives Standards.dsgnsg.
            Case Is = "SSDTIT"
                oLastPiece = "Standards.planrd"

            Case Is = "SSDTSG"
                oLastPiece = "Standards.dsgnsg"

            ' SSXSIT gives Standards.rdxssp, the same filter as BDXSSP and RDXSSP.
            Case Is = "SSXSIT"
                oLastPiece = "Standards.rdxssp"

            ' SUMDRD, SUMQEM and SUMQRD give Standards.planrd.
            Case Is = "SUMDRD"
                oLastPiece = "Standards.planrd"

            Case Is = "SUMQEM"
                oLastPiece = "Standards.planrd"

            Case Is = "SUMQRD"
                oLastPiece = "Standards.planrd"

            Case Is = "SURVRD"
                oLastPiece = "Standards.survrd"

            ' SWPPEM gives Standards.planrd, while SWPPRD gives Standards.plprrd.
            Case Is = "SWPPEM"
                oLastPiece = "Standards.planrd"

            Case Is = "SWPPRD"
                oLastPiece = "Standards.plprrd"

            ' The six TABQ prefixes give Standards.planrd. There are no TABQEM or TABQRD cases, so
            ' those fall to "all levels".
            Case Is = "TABQIT"
                oLastPiece = "Standards.planrd"

            Case Is = "TABQLD"
                oLastPiece = "Standards.planrd"

            Case Is = "TABQLT"
                oLastPiece = "Standards.planrd"

            Case Is = "TABQSG"
                oLastPiece = "Standards.planrd"

            Case Is = "TABQSP"
                oLastPiece = "Standards.planrd"

            Case Is = "TABQUW"
                oLastPiece = "Standards.planrd"

            ' TCDSCN, TCDSEM and TCDSRD give Standards.tcdsrd.
            Case Is = "TCDSCN"
                oLastPiece = "Standards.tcdsrd"

            Case Is = "TCDSEM"
                oLastPiece = "Standards.tcdsrd"

            Case Is = "TCDSRD"
                oLastPiece = "Standards.tcdsrd"

            ' TCDTEM and TCDTRD give Standards.tcdsrd, while TCDTIT between them gives
            ' Standards.itssp.
            Case Is = "TCDTEM"
                oLastPiece = "Standards.tcdsrd"

            Case Is = "TCDTIT"
                oLastPiece = "Standards.itssp"

            Case Is = "TCDTRD"
                oLastPiece = "Standards.tcdsrd"

            ' TCGNEM and TCGNRD give Standards.planrd.
            Case Is = "TCGNEM"
                oLastPiece = "Standards.planrd"

            Case Is = "TCGNRD"
                oLastPiece = "Standards.planrd"

            ' The TCPL prefixes and TCTYEM give Standards.tcdsrd, while TCTYRD gives
            ' Standards.Open.
            Case Is = "TCPLEM"
                oLastPiece = "Standards.tcdsrd"

            Case Is = "TCPLLD"
                oLastPiece = "Standards.tcdsrd"

            Case Is = "TCPLRD"
                oLastPiece = "Standards.tcdsrd"

            Case Is = "TCTYEM"
                oLastPiece = "Standards.tcdsrd"

            Case Is = "TCTYRD"
                oLastPiece = "Standards.Open"

            ' All ten TEXT prefixes, including TEXTCN and TEXTDR, give Standards.planrd.
            Case Is = "TEXTCN"
                oLastPiece = "Standards.planrd"

            Case Is = "TEXTDR"
                oLastPiece = "Standards.planrd"

            Case Is = "TEXTEM"
                oLastPiece = "Standards.planrd"

            Case Is = "TEXTIT"
                oLastPiece = "Standards.planrd"

            Case Is = "TEXTLD"
                oLastPiece = "Standards.planrd"

            Case Is = "TEXTLT"
                oLastPiece = "Standards.planrd"

            Case Is = "TEXTRD"
                oLastPiece = "Standards.planrd"

            Case Is = "TEXTSG"
                oLastPiece = "Standards.planrd"

            Case Is = "TEXTSP"
                oLastPiece = "Standards.planrd"

            Case Is = "TEXTUW"
                oLastPiece = "Standards.planrd"

            ' TMOTLD gives Standards.dsgnld, while TMSSRD gives Standards.Open.
            Case Is = "TMOTLD"
                oLastPiece = "Standards.dsgnld"

            Case Is = "TMSSRD"
                oLastPiece = "Standards.Open"

            ' All eight TOPO prefixes give Standards.topord, as does TREERD.
            Case Is = "TOPOCN"
                oLastPiece = "Standards.topord"

            Case Is = "TOPOEM"
                oLastPiece = "Standards.topord"

            Case Is = "TOPOLD"
                oLastPiece = "Standards.topord"

            Case Is = "TOPOLT"
                oLastPiece = "Standards.topord"

            Case Is = "TOPORD"
                oLastPiece = "Standards.topord"

            Case Is = "TOPOSG"
                oLastPiece = "Standards.topord"

            Case Is = "TOPOSP"
                oLastPiece = "Standards.topord"

            Case Is = "TOPOUW"
                oLastPiece = "Standards.topord"

            ' TRDCLD, TRDCRD, TRDPLD and TRDPRD give Standards.dsgnld.
            Case Is = "TRDCLD"
                oLastPiece = "Standards.dsgnld"

            Case Is = "TRDCRD"
                oLastPiece = "Standards.dsgnld"

            Case Is = "TRDPLD"
                oLastPiece = "Standards.dsgnld"

            Case Is = "TRDPRD"
                oLastPiece = "Standards.dsgnld"

            Case Is = "TREERD"
                oLastPiece = "Standards.topord"

            ' TYPDEM and TYPDRD give Standards.typdrd, while TYPSEM and TYPSRD give
            ' Standards.Open.
            Case Is = "TYPDEM"
                oLastPiece = "Standards.typdrd"

            Case Is = "TYPDRD"
                oLastPiece = "Standards.typdrd"

            Case Is = "TYPSEM"
                oLastPiece = "Standards.Open"

            Case Is = "TYPSRD"
                oLastPiece = "Standards.Open"

            ' The four UTAD prefixes give Standards.utadrd, while UTDTUW gives Standards.Open.
            Case Is = "UTADEM"
                oLastPiece = "Standards.utadrd"

            Case Is = "UTADIT"
                oLastPiece = "Standards.utadrd"

            Case Is = "UTADRD"
                oLastPiece = "Standards.utadrd"

            Case Is = "UTADUW"
                oLastPiece = "Standards.utadrd"

            Case Is = "UTDTUW"
                oLastPiece = "Standards.Open"

            ' The UTEX prefixes give Standards.utexrd, and so do the UTVH prefixes further down.
            Case Is = "UTEXCN"
                oLastPiece = "Standards.utexrd"

            Case Is = "UTEXEM"
                oLastPiece = "Standards.utexrd"

            Case Is = "UTEXRD"
                oLastPiece = "Standards.utexrd"

            Case Is = "UTEXUW"
                oLastPiece = "Standards.utexrd"

            ' UTPRCN, UTPREM, UTPRRD and UTPRUW give Standards.utprrd.
            Case Is = "UTPRCN"
                oLastPiece = "Standards.utprrd"

            Case Is = "UTPREM"
                oLastPiece = "Standards.utprrd"

            Case Is = "UTPRRD"
                oLastPiece = "Standards.utprrd"

            Case Is = "UTPRUW"
                oLastPiece = "Standards.utprrd"

            Case Is = "UTVHEM"
                oLastPiece = "Standards.utexrd"

            Case Is = "UTVHRD"
                oLastPiece = "Standards.utexrd"

            Case Is = "UTVHUW"
                oLastPiece = "Standards.utexrd"

            ' VHDTIT gives Standards.itssp, while VHLPSG gives Standards.dsgnsg.
            Case Is = "VHDTIT"
                oLastPiece = "Standards.itssp"

            Case Is = "VHLPSG"
                oLastPiece = "Standards.dsgnsg"

            ' WETLEM and WETLRD give Standards.planrd.
            Case Is = "WETLEM"
                oLastPiece = "Standards.planrd"

            Case Is = "WETLRD"
                oLastPiece = "Standards.planrd"

            ' Any prefix with no case, including names shorter than six characters, sets "all
            ' levels". The caller then queues "active level filter all levels".
            Case Else
                oLastPiece = "all levels"

        End Select
    End Function
    ''' <summary>
    ''' This handler is empty: reload events are received, but nothing in this class changes when
    ''' they arrive.
    ''' </summary>
    Private Sub MilaFen_ReloadEvent(ByVal sender As Bentley.MstnPlatformNET.AddIn,
                    ByVal eventArgs As Bentley.MstnPlatformNET.AddIn.ReloadEventArgs) Handles MyBase.ReloadEvent
    End Sub
    ''' <summary>
    ''' This handler is empty as well. Any unload cleanup is left to the base class through
    ''' OnUnloading below.
    ''' </summary>
    Protected Sub MilaFen_UnloadedEvent(ByVal sender As Bentley.MstnPlatformNET.AddIn,
                    ByVal eventArgs As Bentley.MstnPlatformNET.AddIn.UnloadedEventArgs) Handles MyBase.UnloadedEvent
    End Sub
    ''' <summary>
    ''' Only forwards to the base class. Nothing added by this add-in, including the handler
    ''' subscribed in Run, is released here.
    ''' </summary>
    Protected Overrides Sub OnUnloading(ByVal eventArgs As Bentley.MstnPlatformNET.AddIn.UnloadingEventArgs)
        ' Forwarding keeps the base AddIn's own unloading steps. Leaving this call out would skip
        ' them.
        MyBase.OnUnloading(eventArgs)
    End Sub

End Class


End Namespace
