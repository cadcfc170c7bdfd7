' Builds drawing template (.dwt) and standards (.dws) files from an XML layer standard.
' CreateTemplateFile reads a rules file and a lookup file, then walks the rules twice: the first
' pass writes one template per rule, and the second adds every rule's layers into one combined
' template. Each template is made the active document first, because the purge, layer-state,
' filter and layer helpers act on the active or working database. For each drawing the steps are:
' purge, restyle known layers, add rule layers, save a layer state, rebuild filters, save, then
' copy to .dws.
Imports System.IO
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Colors
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Runtime

Imports System.Windows.Forms

Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.LayerManager
Imports Application = Autodesk.AutoCAD.ApplicationServices.Application
Imports Exception = Autodesk.AutoCAD.Runtime.Exception
Imports Color = Autodesk.AutoCAD.Colors.Color

Namespace CreateTemplates
''' <summary>
''' Holds lookup tables and error lists shared across one run of the command. Because of the Imports
''' aliases, a bare Exception in any Catch in this class means Autodesk.AutoCAD.Runtime.Exception.
''' Ordinary .NET errors, such as IO or conversion failures, therefore pass through those handlers.
''' Only Catch clauses written as System.Exception catch everything.
''' </summary>
Public Class CreateTemplate

    ''' <summary>
    ''' Line weights indexed by a numeric weight code. The declared 30 slots are replaced at command
    ''' start by the 31-entry array from GetWeightMap, which buildLayerLookupTable then indexes with
    ''' a file column.
    ''' </summary>
    Public weightMap(29) As LineWeight
    Public lineTypeMap(8) As String
    Private linetypeID As ObjectId
    Private hiddenline2Id As ObjectId
    ''' <summary>
    ''' Maps a rule name to its layer names, compared case-insensitively under the current culture.
    ''' CreateTemplateFile fills it from the standards XML, and Add throws an ArgumentException when
    ''' two rules share a name under that comparison. buildRuleFileLookupTable1 replaces the whole
    ''' dictionary.
    ''' </summary>
    Private ruleTable As New Dictionary(Of String, List(Of String))(StringComparer.CurrentCultureIgnoreCase)
    ''' <summary>
    ''' Maps a rule name to a file or library string. Only the buildRuleFileLookupTable variants
    ''' fill it, and they keep the first value seen for each rule.
    ''' </summary>
    Private filterTable As New Dictionary(Of String, String)(StringComparer.CurrentCultureIgnoreCase)
    ''' <summary>
    ''' Maps a layer name to a cadLayer, filled by buildLayerLookupTable and read by ValidLayer.
    ''' CreateLayer declares a local of the same name, so inside CreateLayer that name means the
    ''' drawing's LayerTable, not this field.
    ''' </summary>
    Private layerTable As New Dictionary(Of String, cadLayer)(StringComparer.CurrentCultureIgnoreCase)
    ''' <summary>
    ''' Entries of the form "drawing path, layer, linetype", added by LoadLineTypeTable whenever a
    ''' linetype cannot be loaded. They are shown sorted after processing ends.
    ''' </summary>
    Private errorTable As New List(Of String)
    ''' <summary>
    ''' Layers found in a template but missing from the lookup file, recorded during the restyle
    ''' loop. Layer 0 is never recorded.
    ''' </summary>
    Private layerDeletErrorTable As New List(Of String)
    Public currentFilename As String = ""
    ''' <summary>
    ''' Has 256 slots, so the colorList read in GetColorMap needs an index from 0 to 255.
    ''' </summary>
    Private colorList(255) As String
    Private m_nSLGIndex As Integer
    Private m_sAcadProdID As String
    Private m_sAeccAppProgId As String
    Private m_sMessage As String

    ''' <summary>
    ''' Registered with CommandFlags.Session so it runs in the application context. That is what
    ''' lets it close the current drawing, open others and switch MdiActiveDocument. In that context
    ''' each drawing it edits has to be locked explicitly.
    ''' </summary>
    <CommandMethod("CreateTemplateFile", CommandFlags.Session)>
    Public Sub CreateTemplateFile()

        ' Runs before anything else so later lookups see the 31-entry table. If GetWeightMap
        ' fails, the field becomes Nothing.
        weightMap = GetWeightMap()

        Dim frmMain As frmMain = New frmMain
        Dim applyPreferencesFlag As Boolean = True

        ' Defaults shown in the dialog. The values used later are whatever the text boxes hold
        ' when the user presses OK.
        frmMain.txtBoxRuleFileList.Text = "C:\Example2023.C3D\StandardsData\CADDStandards.xml"
        frmMain.textBoxCaddLookup.Text = "C:\Example2023.C3D\StandardsData\CADDStandardsLookup.xml"
        frmMain.txtBoxSeedTemplateFile.Text = "C:\Example2023.C3D\Data\templates\fdotmaster.dwt"
        frmMain.txtBoxDestinationFolder.Text = "C:\temp\dwt"
        frmMain.txtBoxDWSDestinationFolder.Text = "C:\temp\dwt"
        frmMain.Text = "AutoCAD Template Generator (v." & My.Application.Info.Version.ToString & ")"

        Dim plotList As List(Of ObjectId)
        ' bFirstPass is True only while the combined template has not yet been copied in the
        ' second pass. bCreateNewFile chooses where each per-rule template is copied from.
        Dim bFirstPass As Boolean = False
        Dim bCreateNewFile As Boolean = False

        Try
            ' Every step runs only when the dialog returns OK. Any other result ends the command
            ' with nothing changed.
            If Application.ShowModalDialog(frmMain) = System.Windows.Forms.DialogResult.OK Then

                Try
                    ' Discards the drawing that was active when the command started, without
                    ' saving. Any failure, such as there being no open drawing, is ignored so
                    ' processing goes on.
                    Core.Application.DocumentManager.MdiActiveDocument.CloseAndDiscard()
                Catch ex As System.Exception
                End Try

                ' Both XML files are read up front. The rules file decides which templates are
                ' written and which layers are added. The lookup file supplies the appearance of
                ' layers already present in each template.
                Dim serializer As New PELTELIN.CADD.Standards.Xml.Serialization.CADDStandardsXmlSerializer

                'read the standards xml file to get list of rules and layers
                Dim standardsXmlData As PELTELIN.CADD.Standards.Xml.Data.CADDStandardsXmlData = serializer.DeserializeStandardsXmlFile(frmMain.txtBoxRuleFileList.Text)
                'read the standards lookup file to get layer information
                Dim caddStandardsLookupXmlData As PELTELIN.CADD.Standards.Xml.Data.CADDStandardsLookupXmlData = serializer.DeserializeStandardsLookupXmlFile(frmMain.textBoxCaddLookup.Text)

                'create a dictionary that will hold the different rule name and the layers associated with each rule
                For Each ruleElement As PELTELIN.CADD.Standards.Xml.Data.CADDStandardsXmlData.RuleXmlData In standardsXmlData.Rules.RulesList
                    ' One list per rule, holding its level names in file order.
                    Dim listOfLayers As New List(Of String)
                    For Each levelXmlData As PELTELIN.CADD.Standards.Xml.Data.CADDStandardsXmlData.LevelXmlData In ruleElement.Levels.LevelsList
                        listOfLayers.Add(levelXmlData.LevelName)
                    Next
                    Me.ruleTable.Add(ruleElement.RuleName, listOfLayers)
                Next

                ' With the create option, each rule's template starts as a copy of the seed file.
                ' Otherwise it starts as a copy of a file named after the rule, found in the
                ' seed's folder.
                If frmMain.rbCreate.Checked Then
                    bCreateNewFile = True
                End If

                ' Pass n = 0 writes one template per rule. Pass n = 1 writes CombinedLayers.dwt.
                ' bFirstPass is set True here so the first processed rule copies the seed over
                ' that file. Every later rule reopens the same file and adds its own layers, layer
                ' state and filter group to it.
                For n As Integer = 0 To 1
                    If n = 0 Then
                        bFirstPass = False
                    Else
                        bFirstPass = True
                    End If
                    For Each rule As PELTELIN.CADD.Standards.Xml.Data.CADDStandardsXmlData.RuleXmlData In standardsXmlData.Rules.RulesList

                        Dim createFile As Boolean = True

                        ' Rules whose lowered name contains any of these substrings get no
                        ' template in either pass. For example, a rule named XToporwA contains
                        ' "toporw" and is passed over.
                        If Not rule.RuleName.ToLower.Contains("topord") And
                            Not rule.RuleName.ToLower.Contains("toporw") And
                            Not rule.RuleName.ToLower.Contains("drexrd") And
                            Not rule.RuleName.ToLower.Contains("utexrd") And
                            Not rule.RuleName.ToLower.Contains("spst") Then

                            ' This handler catches only AutoCAD runtime exceptions and drops them,
                            ' moving on to the next rule.
                            Try
                                ' The rule whose lowered name equals "nonstandard" is skipped as a
                                ' whole, so this loop never reaches the non-standard branch of
                                ' CreateLayerFilter.
                                If rule.RuleName.ToLower <> "nonstandard" Then

                                    Dim templateFile As New FileInfo(frmMain.txtBoxSeedTemplateFile.Text)
                                    ' A missing seed file skips the rule without a message.
                                    If templateFile.Exists Then

                                        Try
                                            Dim dwtFilename As String

                                            If n = 1 Then

                                                dwtFilename = frmMain.txtBoxDestinationFolder.Text & "\" & "CombinedLayers" & ".dwt"

                                                If bFirstPass Then
                                                    ' Overwrites any CombinedLayers.dwt left by an
                                                    ' earlier run, once per command. It then clears the
                                                    ' flag so later rules build on the same file.
                                                    File.Copy(templateFile.FullName, dwtFilename, True)
                                                    bFirstPass = False
                                                End If

                                            Else

                                                ' Per-rule output is named after the rule; for
                                                ' example, rule ABC gives ABC.dwt in the destination
                                                ' folder.
                                                dwtFilename = frmMain.txtBoxDestinationFolder.Text & "\" & rule.RuleName & ".dwt"

                                                'copy the selected template to the file with the rule name
                                                If bCreateNewFile Then
                                                    Dim findFile As New FileInfo(templateFile.FullName)
                                                    If (Not findFile.Exists) Then
                                                        MsgBox("Template file: " & templateFile.FullName & " defined in the master standards does not exist")
                                                        createFile = False
                                                    Else
                                                        ' Overwrite is True, so an existing output of the
                                                        ' same name is replaced.
                                                        File.Copy(templateFile.FullName, dwtFilename, True)
                                                    End If
                                                Else
                                                    ' The source path is the seed's folder plus the rule
                                                    ' name; a seed in folder T gives T\ABC.dwt for rule
                                                    ' ABC. When that file is absent, nothing is copied.
                                                    Dim tpDir As String = templateFile.DirectoryName
                                                    Dim tpFile As String = tpDir & "\" & rule.RuleName & ".dwt"
                                                    Dim tpChkFile As New FileInfo(tpFile)
                                                    If Not tpChkFile.Exists Then
                                                        createFile = False
                                                    Else
                                                        File.Copy(tpFile, dwtFilename, True)
                                                    End If
                                                End If

                                            End If

                                            If createFile Then

                                            End If

                                            'this if statement determines if the template file exists.  If the write permission is not set then we skip the processing
                                            templateFile = New FileInfo(dwtFilename)
                                            ' From here on, the drawing is opened whenever a file
                                            ' exists at the destination path, whether or not a
                                            ' copy was made above. A file already sitting there is
                                            ' therefore processed too.
                                            If templateFile.Exists Then
                                                ' The attribute is cleared so CloseAndSave can later
                                                ' write the drawing back.
                                                If templateFile.IsReadOnly Then
                                                    templateFile.IsReadOnly = False
                                                End If
                                            End If

                                            ' Files that are missing or still marked read-only
                                            ' fall to the empty Else branch and are skipped
                                            ' without a message.
                                            If (templateFile.Exists) AndAlso Not templateFile.IsReadOnly Then

                                                'load template file
                                                Dim idoc As Autodesk.AutoCAD.ApplicationServices.Document
                                                ' False opens the drawing for editing rather than
                                                ' read-only. The next statement makes it the active
                                                ' document, which the purge, layer-state and filter
                                                ' helpers rely on to find it.
                                                idoc = Core.Application.DocumentManager.Open(dwtFilename, False)

                                                ' Change the MDI Active Document to use the AutoCAD editor and database.
                                                Core.Application.DocumentManager.MdiActiveDocument = idoc

                                                ' AUDIT with the fix option is queued to the drawing
                                                ' as command text rather than run here. The flags
                                                ' ask to activate the document and not to echo the
                                                ' command.
                                                idoc.SendStringToExecute("audit y ", True, False, False)
                                                ' An explicit lock is required for writing from a
                                                ' session command. Every path out of the Try below
                                                ' disposes it: the Catch at its end does so before
                                                ' discarding, and the normal path does so before
                                                ' saving.
                                                Dim DocLock As Autodesk.AutoCAD.ApplicationServices.DocumentLock = idoc.LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, True)
                                                Try
                                                Dim activeDatabase As Database = idoc.Database

                                                ' In pass 0, every template is purged of unused
                                                ' layers and linetypes. applyPreferencesFlag starts
                                                ' True and is cleared after the first purge pair
                                                ' finishes. In pass 1 the combined file is therefore
                                                ' purged only if no purge has ever completed. An
                                                ' AutoCAD error inside the purge leaves the flag as
                                                ' it was.
                                                If n = 0 OrElse (n = 1 AndAlso applyPreferencesFlag) Then
                                                    Try
                                                        PurgeLayers("")
                                                        PurgeLineTypes()
                                                        applyPreferencesFlag = False
                                                    Catch ex As Exception
                                                    End Try
                                                End If

                                                ' Outer transaction on the template's database.
                                                ' CreateLayer starts its own transactions on the
                                                ' working database, which here is this same drawing.
                                                ' Those transactions nest inside this one and only
                                                ' become permanent when this one commits.
                                                Using t As Transaction = activeDatabase.TransactionManager.StartTransaction
                                                    Try
                                                        Dim LayerTableId As Autodesk.AutoCAD.DatabaseServices.LayerTable

                                                        LayerTableId = t.GetObject(activeDatabase.LayerTableId, OpenMode.ForWrite)

                                                        LayerTableId.UpgradeOpen()

                                                        'update each layer to desired appearance
                                                        For Each lyrID As ObjectId In LayerTableId

                                                            Dim activeLayerRec As LayerTableRecord
                                                            activeLayerRec = t.GetObject(lyrID, OpenMode.ForWrite)

                                                            Dim LName As String
                                                            LName = activeLayerRec.Name

                                                            'find level in lookup table
                                                            Dim foundlevel As PELTELIN.CADD.Standards.Xml.Data.CADDStandardsLookupXmlData.LevelXmlData = GetLayerByName(LName, caddStandardsLookupXmlData)

                                                            ' Lookup matching is by name, ignoring case (see
                                                            ' GetLayerByName). A match with an empty C3D level
                                                            ' name leaves the layer untouched.
                                                            If Not foundlevel Is Nothing Then
                                                                If foundlevel.C3DLayerXmlData.LevelName = "" Then

                                                                Else

                                                                    Dim LPlot As Boolean
                                                                    If foundlevel.Plot = True Then
                                                                        LPlot = True
                                                                    Else
                                                                        LPlot = False
                                                                    End If

                                                                    Try
                                                                        'If the rgb color is empty then the color is set to white 255,255,255
                                                                        Dim rgbArray() As String = foundlevel.MsLevelXmlData.RGBColor.Split(",")
                                                                        ' Colour falls back to 255 per channel unless the
                                                                        ' string has exactly three comma-separated parts.
                                                                        ' TryParse writes 0 on failure, so "12,x,56" gives
                                                                        ' 12,0,56, while "12,34" keeps 255,255,255.
                                                                        Dim red As Integer = 255
                                                                        Dim green As Integer = 255
                                                                        Dim blue As Integer = 255
                                                                        If rgbArray.Length = 3 Then
                                                                            Integer.TryParse(rgbArray(0), red)
                                                                            Integer.TryParse(rgbArray(1), green)
                                                                            Integer.TryParse(rgbArray(2), blue)
                                                                        End If
                                                                        ' Re-applies the lookup's appearance to the existing
                                                                        ' layer through the same routine used for new
                                                                        ' layers. It passes the MsLevelXmlData colour index,
                                                                        ' the C3D linetype, plot flag, description, C3D
                                                                        ' weight and plot style. Platform "a" is any value
                                                                        ' other than "b", so CreateLayer does its work.
                                                                        CreateLayer(activeLayerRec.Name, "a", red, green, blue, foundlevel.MsLevelXmlData.ColorIndex, foundlevel.MsLevelXmlData.LineWeight, foundlevel.C3DLayerXmlData.LineType, foundlevel.Plot, foundlevel.Description, foundlevel.C3DLayerXmlData.LineWeight, foundlevel.C3DLayerXmlData.PlotStyle, activeDatabase.Filename, True)

                                                                    Catch ex As Autodesk.AutoCAD.Runtime.Exception
                                                                        ' An AutoCAD error on one layer is shown, and the
                                                                        ' loop continues with the next layer.
                                                                        System.Windows.Forms.MessageBox.Show(ex.Message)

                                                                    End Try
                                                                End If

                                                            Else

                                                                ' Layers not in the lookup stay in the template. All
                                                                ' of them except layer 0 are listed for the report
                                                                ' at the end.
                                                                If LName <> "0" Then
                                                                    layerDeletErrorTable.Add("Layername, " & LName & ", File, " & idoc.Database.OriginalFileName)
                                                                End If

                                                                ' The record is fetched again by name and given plot
                                                                ' style name 255, the same default CreateLayer uses
                                                                ' for a blank style.
                                                                activeLayerRec = t.GetObject(LayerTableId.Item(activeLayerRec.Name), OpenMode.ForWrite)
                                                                activeLayerRec.PlotStyleName = "255"

                                                            End If

                                                        Next

                                                        ' This commits the outer transaction, including the
                                                        ' changes made by every nested CreateLayer call. An
                                                        ' AutoCAD error before this point is passed on, and
                                                        ' the file is closed unsaved.
                                                        t.Commit()
                                                    Catch ex As Exception
                                                        ' Rethrown so the handler at the end of the locked
                                                        ' block discards the drawing instead of saving a
                                                        ' half-restyled layer table.
                                                        Throw
                                                    End Try
                                                End Using

                                                'save the layer state to the dwt.
                                                plotList = New List(Of ObjectId)

                                                ' The rule matched by this literal adds no layers of
                                                ' its own. Its template is still restyled and given
                                                ' a layer state, filters and summary info. For every
                                                ' other rule, each level with both names set is
                                                ' created or updated through CreateLayer.
                                                If rule.RuleName.ToLower = "fdotmaster" Then
                                                Else

                                                    Dim set3DLevels As PELTELIN.CADD.Standards.Xml.Data.CADDStandardsXmlData.LevelsXmlData
                                                    set3DLevels = rule.Levels

                                                    For Each level As PELTELIN.CADD.Standards.Xml.Data.CADDStandardsXmlData.LevelXmlData In set3DLevels.LevelsList
                                                        ' Levels lacking either the level name or the C3D
                                                        ' layer name are skipped.
                                                        If Not level.LevelName = "" And Not level.C3DLayer.LevelName = "" Then

                                                            'create the layer for the template using the standard xml files
                                                            If level.C3DLayer.Weight.C3DThickness <= 0 Then
                                                                ' A non-positive thickness becomes 5. The change is
                                                                ' written into the deserialized rule object, so the
                                                                ' second pass sees 5 as well. GetLineweight has no
                                                                ' entry for 5, so such layers end up with
                                                                ' LineWeight000.
                                                                level.C3DLayer.Weight.C3DThickness = 5
                                                            End If
                                                            ' In Visual Basic, a String compared with = to
                                                            ' Nothing is also equal to an empty string. Both a
                                                            ' missing and an empty description therefore get the
                                                            ' placeholder text.
                                                            If level.Description = Nothing Then
                                                                level.Description = "No description given"
                                                            End If
                                                            Dim xPlotFlag As Boolean = True
                                                            ' The plot style defaults to 255 only when the C3D
                                                            ' plot style is missing. An empty or blank value is
                                                            ' passed on and turned into 255 inside CreateLayer.
                                                            Dim xPlotStyle As String = "255"

                                                            If level.Plot = False Then
                                                                xPlotFlag = False
                                                            End If
                                                            If Not level.C3DLayer.PlotStyle Is Nothing Then
                                                                xPlotStyle = level.C3DLayer.PlotStyle
                                                            End If

                                                            Dim strText As String = ""

                                                            Try
                                                                ' CreateLayer returns a default ObjectId on every
                                                                ' path, so plotList collects only null ids.
                                                                ' SaveLayerState needs nothing more than a list that
                                                                ' is not Nothing. The MsLevel weight index goes into
                                                                ' CreateLayer's msWeight argument, and the C3D
                                                                ' thickness becomes the lineweight.
                                                                plotList.Add(CreateLayer(level.LevelName, "a", level.C3DLayer.Color.Red, level.C3DLayer.Color.Green, level.C3DLayer.Color.Blue, level.MsLevel.Color.ColorIndex, level.MsLevel.Weight.MsIndex, level.C3DLayer.LineType.LineTypeName, level.Plot, level.Description, level.C3DLayer.Weight.C3DThickness, xPlotStyle, activeDatabase.Filename, True))

                                                            Catch ex As Autodesk.AutoCAD.Runtime.Exception
                                                                ' Shown, then the next level is tried.
                                                                System.Windows.Forms.MessageBox.Show(ex.Message)

                                                            End Try

                                                        End If
                                                    Next

                                                End If

                                                ' Saves a layer state named after the rule in upper
                                                ' case and exports it to RuleName.las in the
                                                ' destination folder. In pass 1, each rule adds its
                                                ' own state to the combined file.
                                                SaveLayerState(rule.RuleName, frmMain.txtBoxDestinationFolder.Text, plotList)
                                                If n = 0 Then
                                                    ' Only pass 0 clears existing filters. Pass 1 keeps
                                                    ' what earlier rules added to the combined file, so
                                                    ' the rule groups accumulate.
                                                    DeleteLayerFilters(activeDatabase)
                                                End If

                                                Dim layerFilterFilterExpression As String

                                                ' Property-filter expressions use layer filter
                                                ' syntax with * as the wildcard. The doubled quotes
                                                ' are VB escapes, so the first expression reads
                                                ' Name=="Misc*" OR Name=="Scratch*".
                                                layerFilterFilterExpression = "Name==""Misc*"" OR Name==""Scratch*"""
                                                ' CreateStandardLayerFilter adds a root filter only
                                                ' when none of that name exists, ignoring case.
                                                ' Repeating these four calls in pass 1 therefore
                                                ' does not duplicate them.
                                                CreateStandardLayerFilter(activeDatabase, "Misc and Scratch", layerFilterFilterExpression)

                                                layerFilterFilterExpression = "Name==""Text*"" OR Name==""Leader*"""
                                                CreateStandardLayerFilter(activeDatabase, "Text", layerFilterFilterExpression)

                                                layerFilterFilterExpression = "Name==""Xref*"""
                                                CreateStandardLayerFilter(activeDatabase, "XReferences", layerFilterFilterExpression)

                                                layerFilterFilterExpression = "Name==""*_dp"""
                                                ' Matches names ending in _dp; for example, Curb_dp
                                                ' qualifies and Curb_dpx does not.
                                                CreateStandardLayerFilter(activeDatabase, "Drafting Elements", layerFilterFilterExpression)

                                                'set the filter name to the rule name
                                                Dim filterName As String = rule.RuleName
                                                ' The rule's level names, in file order, decide
                                                ' which layers join the rule's group.
                                                ' CreateLayerFilter matches them case-sensitively
                                                ' against layer names.
                                                Dim levelNames As New List(Of String)
                                                For Each levelXmlData As PELTELIN.CADD.Standards.Xml.Data.CADDStandardsXmlData.LevelXmlData In rule.Levels.LevelsList
                                                    levelNames.Add(levelXmlData.LevelName)
                                                Next

                                                ' Puts a group named after the rule under a root
                                                ' filter named Standards. filterType receives the
                                                ' rule name, and only the value nonstandard makes
                                                ' CreateLayerFilter build a flat root group instead.
                                                CreateLayerFilter(activeDatabase, "Standards", rule.RuleName, levelNames, filterName)

                                                Dim dbSummaryInfoBuilder As New Autodesk.AutoCAD.DatabaseServices.DatabaseSummaryInfoBuilder
                                                ' The title combines the lowered rule name with the
                                                ' current local date and time as formatted by Date,
                                                ' so every run stamps a different title.
                                                dbSummaryInfoBuilder.Title = rule.RuleName.ToLower & " 2019 Template" & " (" & Date.Now & ")"
                                                dbSummaryInfoBuilder.Author = "Example Agency Drafting Unit"
                                                dbSummaryInfoBuilder.Comments = "Example2019.C3D State Kit Template"
                                                dbSummaryInfoBuilder.Subject = rule.RuleName.ToLower
                                                dbSummaryInfoBuilder.HyperlinkBase = "http://agency.example/cadd"

                                                ' The builder's values take effect only when the
                                                ' resulting DatabaseSummaryInfo is assigned to the
                                                ' database.
                                                Dim DBSummaryInfo As Autodesk.AutoCAD.DatabaseServices.DatabaseSummaryInfo = dbSummaryInfoBuilder.ToDatabaseSummaryInfo()
                                                activeDatabase.SummaryInfo = DBSummaryInfo
                                                Catch ex As System.Exception
                                                    ' Any failure after locking releases the lock,
                                                    ' closes the drawing without saving, then rethrows.
                                                    ' The handlers further out catch only AutoCAD
                                                    ' runtime exceptions, so other .NET errors end the
                                                    ' command entirely.
                                                    DocLock.Dispose()
                                                    idoc.CloseAndDiscard()
                                                    Throw
                                                End Try

                                                ' The lock is released before CloseAndSave, which
                                                ' writes the drawing back to the same path.
                                                DocLock.Dispose()
                                                idoc.CloseAndSave(idoc.Name)

                                                ' Replace changes every ".dwt" in the path, not only
                                                ' the extension. out\ABC.dwt becomes out\ABC.dws,
                                                ' and a folder whose name contained ".dwt" would
                                                ' change too.
                                                Dim dwsFilename As String = dwtFilename.Replace(".dwt", ".dws")
                                                Dim dwsDir As New System.IO.DirectoryInfo(frmMain.txtBoxDWSDestinationFolder.Text)
                                                ' When the DWS folder exists, the DWT folder text in
                                                ' the path is swapped for it by plain string
                                                ' replacement. That replacement is case-sensitive
                                                ' and does nothing when both folders are equal. A
                                                ' missing folder warns once per processed rule and
                                                ' leaves the .dws beside the .dwt.
                                                If dwsDir.Exists Then
                                                    dwsFilename = dwsFilename.Replace(frmMain.txtBoxDestinationFolder.Text, frmMain.txtBoxDWSDestinationFolder.Text)
                                                Else
                                                    MsgBox("DWS Destination folder does not exist; dws files will be written to DWT folder", MsgBoxStyle.Exclamation)
                                                End If

                                                'this if statement copies the current dwt to the dws filename
                                                templateFile = New FileInfo(dwtFilename)
                                                ' The standards file is a byte copy of the template
                                                ' just saved, so both carry the same layers, layer
                                                ' state and filters.
                                                If templateFile.Exists Then
                                                    Try
                                                        File.Copy(templateFile.FullName, dwsFilename, True)

                                                    Catch ex As System.Exception
                                                        ' Copy errors of any kind are reported, and
                                                        ' processing continues with the next rule.
                                                        MsgBox("Failed to write dws files to" & frmMain.txtBoxDWSDestinationFolder.Text & """Check folder permissions", MsgBoxStyle.Critical)
                                                    End Try

                                                End If

                                            Else
                                                Dim jj As Integer = 0
                                            End If ' end if statement to see if file.exists

                                        Catch ex As Exception
                                            ' Reports an AutoCAD runtime error raised while
                                            ' handling this rule, then goes on to the next rule.
                                            MsgBox("Error in CreateTemplateFile routine" & vbLf & ex.Message)
                                        End Try

                                    End If
                                End If

                            Catch ex As Exception
                            End Try

                        End If

                    Next

                Next

                ' Shown once both passes are over, before either error list.
                MsgBox("Processing Complete")

                If errorTable.Count > 0 Then
                    Dim errorForm As New frmErrors
                    ' Sorting groups the entries by drawing path, since each entry starts with it.
                    errorTable.Sort()
                    For Each str As String In errorTable
                        errorForm.txtErrors.Text = errorForm.txtErrors.Text & str & Environment.NewLine
                    Next
                    ' Modeless, so the command finishes while the list stays on screen.
                    Application.ShowModelessDialog(errorForm)
                End If
                If Me.layerDeletErrorTable.Count > 0 Then
                    ' Unsorted, in the order the layers were met.
                    Dim errorForm As New frmErrors
                    For Each str As String In layerDeletErrorTable
                        errorForm.txtErrors.Text = errorForm.txtErrors.Text & str & Environment.NewLine
                    Next
                    Application.ShowModelessDialog(errorForm)
                End If

            End If

        Catch ex As Exception
            ' Last stop for AutoCAD runtime exceptions thrown anywhere above. Other exceptions
            ' leave the command.
            MsgBox("Error in main module" & vbLf & ex.Message)

        End Try
    End Sub

    ''' <summary>
    ''' Linear, case-insensitive scan of the lookup levels. The first level whose name matches wins,
    ''' and Nothing means the layer is unknown. It is called once per layer per template, so cost
    ''' grows with the layer count times the lookup size.
    ''' </summary>
    Private Function GetLayerByName(layerName As String, caddStandardsLookup As PELTELIN.CADD.Standards.Xml.Data.CADDStandardsLookupXmlData) As PELTELIN.CADD.Standards.Xml.Data.CADDStandardsLookupXmlData.LevelXmlData

        For Each item In caddStandardsLookup.Levels.LevelsList
            If item.LevelName.ToLower = layerName.ToLower Then
                Return item
            End If
        Next

        Return Nothing

    End Function

    ''' <summary>
    ''' Searches each rule's layer list in dictionary order. It hands back, through the ByRef layer
    ''' argument, the first layer whose name matches ignoring case. It returns False, leaving layer
    ''' as it was, when lyrRules is Nothing, has no rules or holds no such layer.
    ''' </summary>
    Public Function findLayerSymbology(ByRef lyrRules As classLayerRules, layerName As String, ByRef layer As clsLayer) As Boolean

        If Not lyrRules Is Nothing AndAlso lyrRules.ruleList.Count > 0 Then
            Dim nbrOfRules As Integer = lyrRules.ruleList.Count
            Dim newList As List(Of clsLayer)

            For Each kvp As KeyValuePair(Of String, List(Of clsLayer)) In lyrRules.ruleList()
                newList = New List(Of clsLayer)
                newList = kvp.Value
                Dim key As String = kvp.Key
                For Each lyr As clsLayer In newList
                    If lyr.layerName.ToLower = layerName.ToLower Then
                        layer = lyr

                        Return True
                    End If
                Next
            Next
            Return False
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Works on whatever drawing is active, which CreateTemplateFile arranges before calling. The
    ''' state is stored under the upper-cased name, replacing any state of that name. It captures
    ''' on, frozen, locked, plot, colour, linetype, lineweight and plot style for every layer.
    ''' layerIDList is only checked for Nothing; its contents are not read.
    ''' </summary>
    Public Shared Sub SaveLayerState(filename As String, destinationFolder As String, layerIDList As List(Of ObjectId))

        If Not layerIDList Is Nothing Then

            Try
                Dim doc As Document = Core.Application.DocumentManager.MdiActiveDocument
                Dim DocLock As Autodesk.AutoCAD.ApplicationServices.DocumentLock = doc.LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, True)
                Dim db As Database = doc.Database

                Using tr As Transaction = db.TransactionManager.StartTransaction()

                    Dim LayerStateMngr As LayerStateManager = db.LayerStateManager

                    If LayerStateMngr.HasLayerState(filename.ToUpper) Then
                        LayerStateMngr.DeleteLayerState(filename.ToUpper)
                    End If

                    LayerStateMngr.SaveLayerState(filename.ToUpper, LayerStateMasks.[On] Or LayerStateMasks.Frozen Or LayerStateMasks.Locked Or LayerStateMasks.Plot Or LayerStateMasks.Color Or LayerStateMasks.LineType Or LayerStateMasks.LineWeight Or LayerStateMasks.PlotStyle, ObjectId.Null)
                    ' The export uses the name as given for the file name, so name abc in folder D
                    ' writes D\abc.las while the state inside is called ABC.
                    LayerStateMngr.ExportLayerState(filename.ToUpper, destinationFolder & "\" & filename & ".las")

                    tr.Commit()
                    tr.Dispose()
                End Using

                DocLock.Dispose()
            Catch ex As System.Exception
                ' Any failure is shown and swallowed, so the caller goes on to the filter steps.
                System.Windows.Forms.MessageBox.Show(ex.Message & """Error in adding layer state, most like cause is layer state: " & filename & vbLf & " already exists in file" & vbLf & "Program will continue")

            End Try

        End If

    End Sub

    ''' <summary>
    ''' Reads the scales XML stored beside the add-in assembly. In the active drawing it purges
    ''' unused annotation scales and adds the discipline's list, running that delete-then-add pair
    ''' twice. A missing file only shows a message.
    ''' </summary>
    Public Sub ResetScales(discipline As String)

        Dim appPath As String = My.Application.Info.DirectoryPath

        Dim scalesFile As New FileInfo(appPath & "\PELTELINScales.xml")

        If scalesFile.Exists Then

            Dim scales As PELTELINScales = PELTELINScales.Read(scalesFile.FullName)
            DeleteUnusedScales()
            addScale(scales, discipline)
            DeleteUnusedScales()
            addScale(scales, discipline)
        Else
            MsgBox("Error in settings scales: " & vbLf & "PELTELINScales.xml file not found", MsgBoxStyle.Information, "File Error")
        End If
    End Sub

    ''' <summary>
    ''' Command ASD. Collects every annotation scale in the active drawing and lets Purge drop those
    ''' still referenced from the collection. It then erases what remains; the count reported is the
    ''' number actually erased.
    ''' </summary>
    <CommandMethod("ASD")>
    Public Sub DeleteUnusedScales()

        Dim doc As Document = Core.Application.DocumentManager.MdiActiveDocument
        Dim db As Database = doc.Database
        Dim ed As Editor = doc.Editor

        Dim ocm As ObjectContextManager = db.ObjectContextManager

        If Not ocm Is Nothing Then

            Dim occ As ObjectContextCollection = ocm.GetContextCollection("ACDB_ANNOTATIONSCALES")

            If Not occ Is Nothing Then

                ' Purging will leave components in the drawing,
                ' so let's collect the ones we want to purge

                Dim ids As New ObjectIdCollection

                For Each oc As ObjectContext In occ

                    ' We're just collecting scales, not layouts

                    If TypeOf oc Is AnnotationScale Then
                        ' Scales are reached through their context objects. The unique identifier
                        ' is turned into an ObjectId so that Purge and GetObject can use it.
                        ids.Add(New ObjectId(oc.UniqueIdentifier))
                    End If
                Next

                ' Let's start by purging... just making it clear:
                ' this will not remove any scales currently in use

                db.Purge(ids)

                ' And then erasing all the scales that can be purged
                Dim targetTransaction = db.TransactionManager.StartTransaction()
                Using targetTransaction

                    ' Starts at the number of purgeable scales and drops by one for each erase
                    ' that throws.
                    Dim nbrOfScales As Integer = ids.Count

                    For Each id As Object In ids
                        Try

                            Dim newtarget As DBObject
                            newtarget = targetTransaction.GetObject(id, OpenMode.ForWrite)

                            newtarget.Erase()

                        Catch
                            nbrOfScales = nbrOfScales - 1
                            ' If we failed to erase, we'll assume
                            ' it's because we couldn't purge (and hence
                            ' the object is in use), so let's ignore it

                        End Try

                    Next

                    targetTransaction.Commit()
                    ' The second argument adds an s for any count other than one, e.g. "3
                    ' annotation scales removed".
                    ed.WriteMessage(vbLf & "{0} annotation scale{1} removed.", nbrOfScales, If(nbrOfScales = 1, "", "s"))

                End Using

            End If

        End If

    End Sub

    ''' <summary>
    ''' Adds the roadway and/or structures scale lists to the active drawing's annotation scales.
    ''' The discipline is matched by substring, ignoring case, so a value containing both words gets
    ''' both lists and one containing neither gets none. A name already present is never added
    ''' again, so the reported count is the number actually added.
    ''' </summary>
    Public Shared Sub addScale(ByVal scales As PELTELINScales, ByVal discipline As String)

        Dim doc As Document = Core.Application.DocumentManager.MdiActiveDocument
        Dim db As Database = doc.Database
        Dim ed As Editor = doc.Editor
        Dim i As Integer
        Dim added As Integer = 0
        Dim scaleList As New List(Of AnnotationScale)

        Try
            Dim targetOCM As ObjectContextManager = db.ObjectContextManager

            If Not targetOCM Is Nothing Then

                Dim occ As ObjectContextCollection = targetOCM.GetContextCollection("ACDB_ANNOTATIONSCALES")

                If Not occ Is Nothing Then

                    ' Change a common weirdness to something more useful

                    Dim nameStr As String = "1"" = 1'"
                    ' If the collection holds a scale named 1" = 1', the scale named 1:1 is
                    ' fetched. When that scale's paper and drawing units are both 1, it is renamed
                    ' to 1" : 1'.
                    If occ.HasContext(nameStr) Then
                        Dim old As AnnotationScale

                        old = occ.GetContext("1:1")
                        If Not old Is Nothing Then

                            If old.DrawingUnits = 1 And old.PaperUnits = 1 Then
                                old.Name = "1"" : 1'"
                            End If

                        End If
                    End If
                    If discipline.ToLower.Contains("roadway") Then
                        Dim scl As RoadwayScales = scales.rdwyScales
                        For i = 0 To scl.scl.Length - 1

                            ' Name, paper units and drawing units come straight from the XML
                            ' entry.
                            Dim rwyscale As New AnnotationScale
                            rwyscale.Name = scl.scl(i).Scalename
                            rwyscale.PaperUnits = scl.scl(i).PaperUnits
                            rwyscale.DrawingUnits = scl.scl(i).DrawingUnits

                            If Not occ.HasContext(rwyscale.Name) Then

                                occ.AddContext(rwyscale)
                                added += 1
                            End If
                        Next
                    End If
                    If discipline.ToLower.Contains("structure") Then
                        Dim scl As StructuresScales = scales.strScales
                        For i = 0 To scl.scl.Length - 1

                            Dim strScale As New AnnotationScale
                            strScale.Name = scl.scl(i).Scalename
                            strScale.PaperUnits = scl.scl(i).PaperUnits
                            strScale.DrawingUnits = scl.scl(i).DrawingUnits

                            If Not occ.HasContext(strScale.Name) Then

                                occ.AddContext(strScale)
                                added += 1

                            End If
                        Next
                    End If

                End If
                ' Reported once, after both lists, and only when the drawing has an object context
                ' manager.
                ed.WriteMessage(vbLf & " {0} annotation scales added", added)
            End If

        Catch ex As System.Exception

            ' Any error stops the remaining additions; scales already added stay.
            ed.WriteMessage("Error in addScale routine: " & vbLf & ex.ToString)
        End Try

    End Sub

    Private Function Civil3dLoaded() As Boolean

    End Function

    ''' <summary>
    ''' Turns a colour index into an AutoCAD colour. Indices 0 to 5 and 7 return palette colours
    ''' through FromColorIndex, and the other listed indices return fixed RGB values. Any other
    ''' index shows a message and returns a fixed fallback RGB. The colorList read at the top needs
    ''' an index from 0 to 255, so larger indices fail before the Select runs.
    ''' </summary>
    Private Function GetColorMap(ByVal iColor As Integer) As Color
        Dim mappedColor = New Color()
        Dim stColor As String = colorList(iColor)
        Try
            Select Case iColor
                Case 0 '    Black
                    mappedColor = Color.FromColorIndex(ColorMethod.ByColor, 7)
                Case 1 '    Green
                    mappedColor = Color.FromColorIndex(ColorMethod.ByColor, 5)
                Case 2 '    Blue
                    mappedColor = Color.FromColorIndex(ColorMethod.ByColor, 3)
                Case 3 '    Red
                    mappedColor = Color.FromColorIndex(ColorMethod.ByColor, 1)
                Case 4 '    Magenta
                    mappedColor = Color.FromColorIndex(ColorMethod.ByColor, 2)
                Case 5 '    Purple
                    mappedColor = Color.FromColorIndex(ColorMethod.ByColor, 6)
                Case 6 '    Orange       $    FF a5 00
                    mappedColor = Color.FromRgb(255, 165, 0)
                Case 7 '    Yellow
                    mappedColor = Color.FromColorIndex(ColorMethod.ByColor, 4)
                Case 8 '    Violet              $    94 00 d3
                    mappedColor = Color.FromRgb(148, 0, 211)
                Case 9 '    Brown               $    8c 58 2c
                    mappedColor = Color.FromRgb(140, 88, 44)
                Case 10 '    Tan                 $    c8 b0 7d
                    mappedColor = Color.FromRgb(200, 176, 125)
                Case 11 '    Grey                $    c0 c0 c0
                    mappedColor = Color.FromRgb(192, 192, 192)
                Case 12 '    Pink       PINK     $    FF c0 cb
                    mappedColor = Color.FromRgb(255, 192, 203)
                Case 13 '    Dark Green          $    00 64 00
                    mappedColor = Color.FromRgb(0, 100, 0)
                Case 14 '    50% Grey            $    b0 b0 b0
                    mappedColor = Color.FromRgb(176, 176, 176)
                Case 15 '    Cyan                $    00 f0 f0
                    mappedColor = Color.FromRgb(0, 240, 240)
                Case 16 '    Grey                $    f0 f0 f0
                    mappedColor = Color.FromRgb(240, 240, 240)
                Case 17 '    Blue                $    00 00 f0
                    mappedColor = Color.FromRgb(0, 0, 240)
                Case 18 '    Green               $    00 f0 00
                    mappedColor = Color.FromRgb(0, 240, 0)
                Case 19 '    Red                 $    f0 00 00
                    mappedColor = Color.FromRgb(240, 0, 0)
                Case 20 '    Grey                $    e1 e1 e1
                    mappedColor = Color.FromRgb(225, 225, 225)
                Case 21 '    Magenta             $    f0 00 f0
                    mappedColor = Color.FromRgb(240, 0, 240)
                Case 22 '    Orange              $    f0 7a 00
                    mappedColor = Color.FromRgb(240, 122, 0)
                Case 23 '    Cyan                $    00 f0 f0
                    mappedColor = Color.FromRgb(0, 240, 240)
                Case 24 '    Grey                $    f0 f0 f0
                    mappedColor = Color.FromRgb(240, 240, 240)
                Case 25 '    Blue                $    00 00 f0
                    mappedColor = Color.FromRgb(0, 0, 240)
                Case 26 '    Green               $    00 f0 00
                    mappedColor = Color.FromRgb(0, 240, 0)
                Case 27 '    Red                 $    f0 00 00
                    mappedColor = Color.FromRgb(240, 0, 0)
                Case 28 '    Yellow              $    f0 f0 00
                    mappedColor = Color.FromRgb(240, 240, 0)
                Case 29 '    Magenta             $    f0 00 f0
                    mappedColor = Color.FromRgb(240, 0, 240)
                Case 30 '    Orange              $    f0 7a 00
                    mappedColor = Color.FromRgb(240, 122, 0)
                Case 31 '    Cyan                $    00 e1 e1
                    mappedColor = Color.FromRgb(0, 225, 225)
                Case 32 '    Grey                $    e1 e1 e1
                    mappedColor = Color.FromRgb(225, 225, 225)
                Case 33 '    Blue                $    00 00 e1
                    mappedColor = Color.FromRgb(0, 0, 225)
                Case 34 '    Yellow              $    e1 e1 00
                    mappedColor = Color.FromRgb(225, 225, 0)
                Case 35 '    Red                 $    e1 00 00
                    mappedColor = Color.FromRgb(225, 0, 0)
                Case 36 '    Yellow              $    e1 e1 00
                    mappedColor = Color.FromRgb(225, 225, 0)
                Case 37 '    Magenta             $    e1 00 e1
                    mappedColor = Color.FromRgb(225, 0, 225)
                Case 38 '    Orange              $    e1 75 00
                    mappedColor = Color.FromRgb(225, 117, 0)
                Case 39 '    Cyan                $    00 e1 e1
                    mappedColor = Color.FromRgb(0, 225, 225)
                Case 40 '    Grey                $    e1 e1 e1
                    mappedColor = Color.FromRgb(225, 225, 225)
                Case 41 '    Blue                $    00 00 e1
                    mappedColor = Color.FromRgb(0, 0, 225)
                Case 42 '    Green               $    00 e1 00
                    mappedColor = Color.FromRgb(0, 225, 0)
                Case 43 '    Red                 $    e1 00 00
                    mappedColor = Color.FromRgb(225, 0, 0)
                Case 44 '    Yellow              $    e1 e1 00
                    mappedColor = Color.FromRgb(225, 225, 0)
                Case 45 '    Magenta             $    e1 00 e1
                    mappedColor = Color.FromRgb(225, 0, 225)
                Case 46 '    Orange              $    e1 75 00
                    mappedColor = Color.FromRgb(225, 117, 0)
                Case 47 '    Cyan                $    00 d2 d2
                    mappedColor = Color.FromRgb(0, 210, 210)
                Case 48 '    Grey                $    d2 d2 d2
                    mappedColor = Color.FromRgb(210, 210, 210)
                Case 49 '    Blue                $    00 00 d2
                    mappedColor = Color.FromRgb(0, 0, 210)
                Case 50 '    Green               $    00 d2 00
                    mappedColor = Color.FromRgb(0, 210, 0)
                Case 51 '    Magenta             $    d2 00 d2
                    mappedColor = Color.FromRgb(210, 0, 210)
                Case 52 '    Yellow              $    d2 d2 00
                    mappedColor = Color.FromRgb(210, 210, 0)
                Case 53 '    Magenta             $    d2 00 d2
                    mappedColor = Color.FromRgb(210, 0, 210)
                Case 54 '    Orange              $    d2 70 00
                    mappedColor = Color.FromRgb(210, 112, 0)
                Case 55 '    Cyan                $    00 d2 d2
                    mappedColor = Color.FromRgb(0, 210, 210)
                Case 56 '    Grey                $    d2 d2 d2
                    mappedColor = Color.FromRgb(210, 210, 210)
                Case 57 '    Blue                $    00 00 d2
                    mappedColor = Color.FromRgb(0, 0, 210)
                Case 58 '    Green               $    00 d2 00
                    mappedColor = Color.FromRgb(0, 210, 0)
                Case 59 '    Red                 $    d2 00 00
                    mappedColor = Color.FromRgb(210, 0, 0)
                Case 60 '    Yellow              $    d2 d2 00
                    mappedColor = Color.FromRgb(210, 210, 0)
                Case 61 '    Magenta             $    d2 00 d2
                    mappedColor = Color.FromRgb(210, 0, 210)
                Case 62 '    Orange              $    d2 70 00
                    mappedColor = Color.FromRgb(210, 112, 0)
                Case 63 '    Cyan                $    00 c3 c3
                    mappedColor = Color.FromRgb(0, 195, 195)
                Case 64 '    Grey                $    c3 c3 c3
                    mappedColor = Color.FromRgb(195, 195, 195)
                Case 65 '    Blue                $    00 00 c3
                    mappedColor = Color.FromRgb(0, 0, 195)
                Case 66 '    Green               $    00 c3 00
                    mappedColor = Color.FromRgb(0, 195, 0)
                Case 67 '    Red                 $    c3 00 00
                    mappedColor = Color.FromRgb(195, 0, 0)
                Case 68 '    Yellow              $    c3 c3 00
                    mappedColor = Color.FromRgb(195, 195, 0)
                Case 71 '    Cyan                $    00 c3 c3
                    mappedColor = Color.FromRgb(0, 195, 195)
                Case 84 '    Olive               $    b4 b4 00
                    mappedColor = Color.FromRgb(180, 180, 0)
                Case 86 '                        $    b4 66 00
                    mappedColor = Color.FromRgb(180, 102, 0)
                Case 99 ' Red Violet
                    mappedColor = Color.FromRgb(165, 0, 0)
                Case 100 ' Yellow Green
                    mappedColor = Color.FromRgb(165, 165, 0)
                Case 142 ' orange brown
                    mappedColor = Color.FromRgb(135, 87, 0)
                Case 150 ' turquoise
                    mappedColor = Color.FromRgb(120, 82, 0)
                Case 152 ' pale grey
                    mappedColor = Color.FromRgb(120, 120, 120)
                Case 154 ' Green
                    mappedColor = Color.FromRgb(0, 120, 0)
                Case 157 ' skyblue
                    mappedColor = Color.FromRgb(120, 0, 120)
                Case 255 '    Black
                    mappedColor = Color.FromRgb(0, 0, 0)
                Case Else

                    MsgBox("Error mapping color index: " & iColor & vbLf & "Color mapped to 255,192,255 (Pink)")
                    mappedColor = Color.FromRgb(255, 195, 255)
            End Select
            Return mappedColor
        Catch ex As Exception
            ' Only AutoCAD runtime errors land here, and the result is black.
            MsgBox("Error in GetColorMap routine" & vbLf & ex.Message)
            mappedColor = Color.FromRgb(0, 0, 0)
            Return mappedColor
        End Try

    End Function

    ''' <summary>
    ''' Same shape as GetColorMap with its own table. Indices 0 to 5 and 7 map to the same palette
    ''' colours, other listed indices carry their own RGB values, and unlisted ones fall back the
    ''' same way. It does not read colorList, so any integer reaches the Select.
    ''' </summary>
    Private Function GetColorMapStructures(ByVal iColor As Integer) As Color
        Dim mappedColor = New Color()
        Try
            Select Case iColor
                Case 0 ' // Black
                    mappedColor = Color.FromColorIndex(ColorMethod.ByColor, 7)
                Case 1 ' // Green      $64cd00
                    mappedColor = Color.FromColorIndex(ColorMethod.ByColor, 5)
                Case 2 ' // Blue       $3432fe
                    mappedColor = Color.FromColorIndex(ColorMethod.ByColor, 3)
                Case 3 '    Red          $CD0000
                    mappedColor = Color.FromColorIndex(ColorMethod.ByColor, 1)
                Case 4 '    Magenta      $FE00FE
                    mappedColor = Color.FromColorIndex(ColorMethod.ByColor, 2)
                Case 5 '    Purple       $A300A3
                    mappedColor = Color.FromColorIndex(ColorMethod.ByColor, 6)
                Case 6 '    Orange       $FF7f00
                    mappedColor = Color.FromRgb(255, 127, 0)
                Case 7 '    Yellow       $CDCD00
                    mappedColor = Color.FromColorIndex(ColorMethod.ByColor, 4)
                Case 8 '    Violet BLACK $404040
                    mappedColor = Color.FromRgb(64, 64, 64)
                Case 9 '    Brown        $C0C0C0
                    mappedColor = Color.FromRgb(192, 192, 192)
                Case 10 '    Tan          $FE0060
                    mappedColor = Color.FromRgb(254, 0, 96)
                Case 11 '    Grey         $a0e000
                    mappedColor = Color.FromRgb(160, 224, 0)
                Case 12 '    Pink         $00FEA0
                    mappedColor = Color.FromRgb(0, 254, 160)
                Case 13 '    Dark Green   $8000A0
                    mappedColor = Color.FromRgb(128, 0, 160)
                Case 14 '    50% Grey     $B0B0B0
                    mappedColor = Color.FromRgb(176, 176, 176)
                Case 15 '    Cyan         $00F0F0
                    mappedColor = Color.FromRgb(0, 240, 240)
                Case 16 '    Grey         $F0F0F0
                    mappedColor = Color.FromRgb(240, 240, 240)
                Case 17 '    Blue         $0000F0
                    mappedColor = Color.FromRgb(0, 0, 240)
                Case 18 '    Green        $00F000
                    mappedColor = Color.FromRgb(0, 240, 0)
                Case 19 '    Red          $F00000
                    mappedColor = Color.FromRgb(240, 0, 0)
                Case 20 '    Grey         $F0F0E1
                    mappedColor = Color.FromRgb(240, 240, 225)
                Case 21 '    Magenta      $F000F0
                    mappedColor = Color.FromRgb(240, 0, 240)
                Case 25 '    Blue         $0000F0
                    mappedColor = Color.FromRgb(0, 0, 240)
                Case 27 '    Red          $F00000
                    mappedColor = Color.FromRgb(240, 0, 0)
                Case 28 '    Yellow       $F0F000
                    mappedColor = Color.FromRgb(240, 240, 0)
                Case 30 '    Orange       $F07A00
                    mappedColor = Color.FromRgb(240, 122, 0)
                Case 31 '    Cyan         $00e1e1
                    mappedColor = Color.FromRgb(0, 225, 225)
                Case 36 '    Yellow       $e1e100
                    mappedColor = Color.FromRgb(225, 225, 0)
                Case 46 '    Orange       $e17500
                    mappedColor = Color.FromRgb(225, 117, 0)
                Case 55 '    Cyan         $00d2d2
                    mappedColor = Color.FromRgb(0, 210, 210)
                Case 68 '    Olive        $C3C300
                    mappedColor = Color.FromRgb(195, 195, 0)
                Case 71 '    Cyan         $00C3C3
                    mappedColor = Color.FromRgb(0, 195, 195)
                Case 84 '    Olive        $b4b400
                    mappedColor = Color.FromRgb(180, 180, 0)
                Case 86 '    Skyblue      $b46600
                    mappedColor = Color.FromRgb(180, 102, 0)
                Case 88 '    Skyblue      bc00fe
                    mappedColor = Color.FromRgb(188, 0, 254)
                Case 99 ' Red Violet
                    mappedColor = Color.FromRgb(165, 0, 0)
                Case 100 ' Yellow Green
                    mappedColor = Color.FromRgb(165, 165, 0)
                Case 142 ' orange brown
                    mappedColor = Color.FromRgb(135, 87, 0)
                Case 150 ' turquoise
                    mappedColor = Color.FromRgb(120, 82, 0)
                Case 152 ' pale grey
                    mappedColor = Color.FromRgb(120, 120, 120)
                Case 154 ' Green
                    mappedColor = Color.FromRgb(0, 120, 0)
                Case 157 ' skyblue
                    mappedColor = Color.FromRgb(120, 0, 120)
                Case 255 '    Black
                    mappedColor = Color.FromRgb(0, 0, 0)
                Case Else

                    MsgBox("Error mapping color index: " & iColor & vbLf & "Color mapped to 255,192,255 (Pink)")
                    mappedColor = Color.FromRgb(255, 195, 255)
            End Select
            Return mappedColor
        Catch ex As Exception
            MsgBox("Error in GetColorMap routine" & vbLf & ex.Message)
            mappedColor = Color.FromRgb(0, 0, 0)
            Return mappedColor
        End Try

    End Function

    ''' <summary>
    ''' The index is the weight code and the value is the AutoCAD lineweight. Code 0 gives
    ''' LineWeight009, 9 gives LineWeight080, 10 and 11 both give LineWeight090, and every code from
    ''' 19 to 30 gives LineWeight211. Codes above 30 have no slot.
    ''' </summary>
    Private Function GetWeightMap() As LineWeight()

        Dim weightMap(30) As LineWeight

        Try

            weightMap(0) = LineWeight.LineWeight009
            weightMap(1) = LineWeight.LineWeight015
            weightMap(2) = LineWeight.LineWeight020
            weightMap(3) = LineWeight.LineWeight030
            weightMap(4) = LineWeight.LineWeight035
            weightMap(5) = LineWeight.LineWeight040
            weightMap(6) = LineWeight.LineWeight053
            weightMap(7) = LineWeight.LineWeight060
            weightMap(8) = LineWeight.LineWeight070

            weightMap(9) = LineWeight.LineWeight080

            weightMap(10) = LineWeight.LineWeight090
            weightMap(11) = LineWeight.LineWeight090
            weightMap(12) = LineWeight.LineWeight100
            weightMap(13) = LineWeight.LineWeight106
            weightMap(14) = LineWeight.LineWeight120
            weightMap(15) = LineWeight.LineWeight120

            weightMap(16) = LineWeight.LineWeight140
            weightMap(17) = LineWeight.LineWeight140
            weightMap(18) = LineWeight.LineWeight140
            weightMap(19) = LineWeight.LineWeight211
            weightMap(20) = LineWeight.LineWeight211
            weightMap(21) = LineWeight.LineWeight211
            weightMap(22) = LineWeight.LineWeight211
            weightMap(23) = LineWeight.LineWeight211
            weightMap(24) = LineWeight.LineWeight211
            weightMap(25) = LineWeight.LineWeight211
            weightMap(26) = LineWeight.LineWeight211
            weightMap(27) = LineWeight.LineWeight211
            weightMap(28) = LineWeight.LineWeight211
            weightMap(29) = LineWeight.LineWeight211
            weightMap(30) = LineWeight.LineWeight211

            Return weightMap
        Catch ex As Exception
            MsgBox("Error in GetWeightMap routine" & vbLf & ex.Message)
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Code 0 and any code outside 1 to 7 give CONTINUOUS. Codes 1 to 7 give DGN followed by the
    ''' digit, so 3 gives DGN3. The ByRef argument is never reassigned.
    ''' </summary>
    Private Function MapLineStyle(ByRef lineStyleNumber As Integer) As String

        Try
            Select Case lineStyleNumber
                Case 0
                    MapLineStyle = "CONTINUOUS"
                    Return MapLineStyle
                Case 1
                    MapLineStyle = "DGN1"
                    Return MapLineStyle
                Case 2
                    MapLineStyle = "DGN2"
                    Return MapLineStyle
                Case 3
                    MapLineStyle = "DGN3"
                    Return MapLineStyle
                Case 4
                    MapLineStyle = "DGN4"
                    Return MapLineStyle
                Case 5
                    MapLineStyle = "DGN5"
                    Return MapLineStyle
                Case 6
                    MapLineStyle = "DGN6"
                    Return MapLineStyle
                Case 7
                    MapLineStyle = "DGN7"
                    Return MapLineStyle
                Case Else
                    MapLineStyle = "CONTINUOUS"
                    Return MapLineStyle
            End Select
        Catch ex As Exception
            MsgBox("Error in MapLineStyle routine" & vbLf & ex.Message)
        End Try

    End Function

    Private Function buildLayerLookupTable(ByVal lyrDefFilename As String) As Boolean
        'read the layer definition file
        Try

            Dim tabRecIn As New StreamReader(lyrDefFilename)
            Dim lyrRecsTxt As String = tabRecIn.ReadToEnd()
            tabRecIn.Close()

            ' Splits on line feed alone. With Windows line endings each row keeps a trailing
            ' carriage return, which stays in the last column, column 23.
            Dim lyrArray() As String = lyrRecsTxt.Split(vbLf)

            Dim lyrWords() As String
            Dim i As Integer      'index variable
            Dim ms_ltIndex As Integer
            Dim lyWeight As LineWeight
            Dim lyplot As Boolean

            If lyrArray.Length > 0 Then
                For i = 1 To lyrArray.Length - 1
                    lyrArray(i) = lyrArray(i).Replace("""", "")     'remove all double quotes
                    lyrWords = lyrArray(i).Split(vbTab)        'convert to array of words

                    If lyrWords.Length >= 24 Then
                        If lyrWords(0) <> "" And lyrWords(0) IsNot Nothing Then
                            ' Column 9 is an index into weightMap, so "3" gives LineWeight030. Any
                            ' value above 30 falls outside the array.
                            lyWeight = weightMap(lyrWords(9))
                            ' A 1 anywhere in column 16 marks the layer plottable, so "10" counts
                            ' as well.
                            If lyrWords(16).Contains("1") Then
                                lyplot = True
                            Else
                                lyplot = False
                            End If

                            ' Numeric linetype codes in column 8 are replaced by names through
                            ' MapLineStyle. Other text is kept as the linetype name.
                            If IsNumeric(lyrWords(8)) Then
                                lyrWords(8) = MapLineStyle(lyrWords(8))     'get the AutoCAD linetype name
                            End If

                            ms_ltIndex = lyrWords(7)

                            Dim C3dLayer As New cadLayer(lyrWords(0), ms_ltIndex, lyrWords(8), lyWeight, lyplot, lyrWords(2), lyrWords(23))
                            If Not layerTable.ContainsKey(lyrWords(0)) Then
                                layerTable.Add(lyrWords(0), C3dLayer)
                            End If

                        End If
                    End If

                Next

            End If

        Catch ex As Exception
            MsgBox("Error in BuildLayerLookupTable" & vbLf & "Most likely cause is file is open in another application" & vbLf & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Creates layer LName in the working database, or updates it if present, restoring it first if
    ''' it was erased. It sets colour, linetype, description, lineweight, plot flag and, in named
    ''' plot-style drawings, the plot style. It runs in its own transaction, which nests inside any
    ''' transaction the caller has open on the same database.
    ''' </summary>
    Public Function CreateLayer(ByVal LName As String, ByVal platform As String, ByVal red As Integer, ByVal green As Integer, ByVal blue As Integer, ByVal msColorIndex As Integer, ByVal msWeight As Integer, ByVal LLinetype As String, ByVal LPlot As Boolean, ByVal LDesc As String, ByVal LWeight As Single, ByVal LPlotStyle As String, ByVal filename As String, ByVal createFile As Boolean) As ObjectId

        ' A platform of "b", in any case, returns at once with a default ObjectId and touches
        ' nothing.
        If platform.ToLower <> "b" Then ' if build is b then c3d is installed and this routine should not run

            Dim layerID As ObjectId
            Dim db As Database = HostApplicationServices.WorkingDatabase
            Dim layerTable As LayerTable
            Dim ltId As ObjectId
            Dim linetypeTable As LinetypeTable
            Dim addedLayer As Boolean = False

            Using transGroup As Transaction = db.TransactionManager.StartTransaction

                linetypeTable = transGroup.GetObject(db.LinetypeTableId, OpenMode.ForRead, False)
                Try
                    ' Runs first because it may load the linetype into the drawing. Its ByRef
                    ' argument can also rewrite LLinetype, e.g. "3" becomes "DGN3", which is the
                    ' name the Has test below then looks for.
                    LoadLineTypeTable(LLinetype, LName)

                    layerTable = transGroup.GetObject(db.LayerTableId, OpenMode.ForWrite)

                    Dim layLRec As New LayerTableRecord

                    ' Three cases. A new record is built but not yet added; an erased record of
                    ' that name is opened including erased objects and restored with Erase(False);
                    ' or the live record is opened for write.
                    If layerTable.Has(LName) = False Then
                        Try
                            layLRec = New LayerTableRecord
                            layLRec.Name = LName

                            addedLayer = True

                        Catch ex As Exception
                            MsgBox("Unable to create this layer " & LName)

                        End Try
                    Else
                        If layerTable.Item(LName).IsErased Then
                            layerTable.UpgradeOpen()
                            layLRec = transGroup.GetObject(layerTable.Item(LName), OpenMode.ForWrite, True)
                            layLRec.Erase(False)
                        Else
                            layerTable.UpgradeOpen()
                            layLRec = transGroup.GetObject(layerTable.Item(LName), OpenMode.ForWrite)
                        End If

                    End If

                    ' msColorIndex 0 to 5 and 7 pick palette colours. Every other value, 6
                    ' included, uses the red, green and blue arguments.
                    Select Case msColorIndex
                        Case 0 ' // Black
                            layLRec.Color = Color.FromColorIndex(ColorMethod.ByColor, 7)
                        Case 1 ' // Green
                            layLRec.Color = Color.FromColorIndex(ColorMethod.ByColor, 5)
                        Case 2 ' // Blue
                            layLRec.Color = Color.FromColorIndex(ColorMethod.ByColor, 3)
                        Case 3 ' // Red
                            layLRec.Color = Color.FromColorIndex(ColorMethod.ByColor, 1)
                        Case 4 ' // Magenta
                            layLRec.Color = Color.FromColorIndex(ColorMethod.ByColor, 2)
                        Case 5 ' // Purple
                            layLRec.Color = Color.FromColorIndex(ColorMethod.ByColor, 6)
                        Case 7 ' // Yellow
                            layLRec.Color = Color.FromColorIndex(ColorMethod.ByColor, 4)
                        Case Else
                            layLRec.Color = Color.FromRgb(red, green, blue)
                    End Select

                    ' A new record joins the table before its linetype and other properties are
                    ' set. It is registered with the transaction further down, after all
                    ' properties are in place.
                    If addedLayer = True Then
                        layerID = layerTable.Add(layLRec)
                    End If

                    ' A name the drawing still lacks, for instance because loading failed, falls
                    ' back to CONTINUOUS.
                    If linetypeTable.Has(LLinetype) Then
                        ltId = linetypeTable.Item(LLinetype)
                        layLRec.LinetypeObjectId = ltId
                    Else
                        ltId = linetypeTable.Item("CONTINUOUS")
                        layLRec.LinetypeObjectId = ltId
                    End If
                    layLRec.Description = LDesc

                    ' Exact match against the list in GetLineweight, so 0.35 gives LineWeight035
                    ' and 0.36 gives LineWeight000.
                    layLRec.LineWeight = GetLineweight(LWeight)
                    layLRec.IsPlottable = LPlot
                    ' PlotStyleMode False means the drawing uses named plot styles, the only mode
                    ' in which a layer takes a plot style name. SetPlotStyle makes sure the name
                    ' exists in the plot style dictionary first. When SetPlotStyle fails, the
                    ' layer's style is left unchanged.
                    If db.PlotStyleMode = False Then
                        LPlotStyle = LPlotStyle.Trim
                        ' After Trim, blank or whitespace-only input is treated as 255.
                        If LPlotStyle = "" Or LPlotStyle = String.Empty Then
                            Dim stylename As String = "255"
                            If SetPlotStyle(stylename) Then
                                layLRec.PlotStyleName = "255"
                            End If

                        Else
                            If SetPlotStyle(LPlotStyle) Then
                                layLRec.PlotStyleName = LPlotStyle
                            End If

                        End If

                    End If

                    If addedLayer Then

                        ' Registering with the transaction after Add makes the new record part of
                        ' the drawing when the commit succeeds. Existing records already belong to
                        ' the database and skip this step.
                        transGroup.AddNewlyCreatedDBObject(layLRec, True)
                    End If

                    transGroup.Commit()

                    ' This path and the error path both return a default ObjectId, so callers
                    ' never receive the layer's id.
                    Return Nothing

                Catch ex As InvalidOperationException
                    ' Only InvalidOperationException is caught here. AutoCAD runtime errors go
                    ' back to the caller, which shows them and moves on.
                    MsgBox("Error in CreateLayer routine" & vbLf & ex.Message)
                    Return Nothing

                End Try
            End Using
        End If
    End Function

    ''' <summary>
    ''' Exact Single comparisons against the sizes named by the LineWeight members. 0.3 gives
    ''' LineWeight030 and 2.11 gives LineWeight211. Any value not on the list, such as 0.26 or 5,
    ''' gives LineWeight000, the same as 0.
    ''' </summary>
    Public Function GetLineweight(ByVal strWeight As Single) As LineWeight
        Dim weight = strWeight
        If weight = 0F Then
            Return LineWeight.LineWeight000
        ElseIf weight = 0.05F Then
            Return LineWeight.LineWeight005
        ElseIf weight = 0.09F Then
            Return LineWeight.LineWeight009
        ElseIf weight = 0.13F Then
            Return LineWeight.LineWeight013
        ElseIf weight = 0.15F Then
            Return LineWeight.LineWeight015
        ElseIf weight = 0.18F Then
            Return LineWeight.LineWeight018
        ElseIf weight = 0.2F Then
            Return LineWeight.LineWeight020
        ElseIf weight = 0.25F Then
            Return LineWeight.LineWeight025
        ElseIf weight = 0.3F Then
            Return LineWeight.LineWeight030
        ElseIf weight = 0.35F Then
            Return LineWeight.LineWeight035
        ElseIf weight = 0.4F Then
            Return LineWeight.LineWeight040
        ElseIf weight = 0.5F Then
            Return LineWeight.LineWeight050
        ElseIf weight = 0.53F Then
            Return LineWeight.LineWeight053
        ElseIf weight = 0.6F Then
            Return LineWeight.LineWeight060
        ElseIf weight = 0.7F Then
            Return LineWeight.LineWeight070
        ElseIf weight = 0.8F Then
            Return LineWeight.LineWeight080
        ElseIf weight = 0.9F Then
            Return LineWeight.LineWeight090
        ElseIf weight = 1 Then
            Return LineWeight.LineWeight100
        ElseIf weight = 1.06F Then
            Return LineWeight.LineWeight106
        ElseIf weight = 1.2F Then
            Return LineWeight.LineWeight120
        ElseIf weight = 1.4F Then
            Return LineWeight.LineWeight140
        ElseIf weight = 1.58F Then
            Return LineWeight.LineWeight158
        ElseIf weight = 2 Then
            Return LineWeight.LineWeight200
        ElseIf weight = 2.11F Then
            Return LineWeight.LineWeight211
        Else
            Return LineWeight.LineWeight000
        End If

    End Function

    ''' <summary>
    ''' Erases every layer in the active drawing that Purge reports as removable. All layer ids are
    ''' collected, and db.Purge takes out of the collection those still referenced. Each id left is
    ''' erased in the same transaction.
    ''' </summary>
    Public Sub PurgeLayers(ByVal filename As String, Optional ByVal deletedList As List(Of String) = Nothing)
        Dim doc As Document = Core.Application.DocumentManager.MdiActiveDocument
        Dim db As Database = doc.Database
        Dim ed As Editor = doc.Editor

        Using tr As Transaction = db.TransactionManager.StartTransaction()

            ' Get the layer table
            Dim lt As LayerTable = _
            TryCast(tr.GetObject(db.LayerTableId, _
                               OpenMode.ForRead), _
                  LayerTable)

            ' Collect the IDs of all layer table records
            Dim deleteList As New ObjectIdCollection

            For Each layerId As ObjectId In lt
                deleteList.Add(layerId)

            Next

            ' Purging will not remove any layers currently in use
            db.Purge(deleteList)

            ' And then erasing all the layers that can be purged
            For Each id As Object In deleteList

                Dim newtarget As DBObject

                newtarget = tr.GetObject(id, OpenMode.ForWrite)

                newtarget.Erase()

            Next

            ' Commit the changes
            tr.Commit()
        End Using
    End Sub

    ''' <summary>
    ''' Shows a message for each layer of the active drawing whose name is absent from layerTable,
    ''' the field filled by buildLayerLookupTable. With that table empty, every layer is reported.
    ''' Nothing is changed.
    ''' </summary>
    Private Sub ValidLayer()
        Dim doc As Document = Core.Application.DocumentManager.MdiActiveDocument
        Dim db As Database = doc.Database
        Dim ed As Editor = doc.Editor

        Using tr As Transaction = db.TransactionManager.StartTransaction()

            ' Get the layer table
            Dim lt As LayerTable = _
            TryCast(tr.GetObject(db.LayerTableId, _
                               OpenMode.ForRead), _
                  LayerTable)

            Dim deleteList As New ObjectIdCollection

            ' Loop through it, as usual
            For Each layerId As ObjectId In lt
                ' Let's open the table record
                Dim layer As LayerTableRecord = _
                    CType(tr.GetObject(layerId, _
                                       OpenMode.ForRead), _
                          LayerTableRecord)

                If layerTable.ContainsKey(layer.Name) Then
                Else
                    MsgBox("Bad layer: " & layer.Name)
                End If
            Next

            ' Commit the changes
            tr.Commit()
        End Using

    End Sub

    ''' <summary>
    ''' Command form with no arguments; passes an empty file name and no list to the overload.
    ''' </summary>
    <CommandMethod("purgelinetypes")>
    Public Sub PurgeLineTypes()
        PurgeLineTypes("", Nothing)
    End Sub

    ''' <summary>
    ''' Erases unused linetypes in the active drawing. Ids are gathered in a read-only transaction,
    ''' and the built-in Continuous, ByLayer and ByBlock linetypes are taken out because they cannot
    ''' be erased. Purge then removes referenced ones from the collection, and a second transaction
    ''' erases the rest.
    ''' </summary>
    Public Sub PurgeLineTypes(ByVal filename As String, Optional ByVal deletedList As List(Of String) = Nothing)
        Dim doc As Document = Core.Application.DocumentManager.MdiActiveDocument
        Dim ed As Editor = doc.Editor
        Dim db As Database = doc.Database

        'purge line types
        Dim pNetObj As New ObjectIdCollection

        Using readTransaction As Transaction = db.TransactionManager.StartTransaction
            Dim targetLtt As LinetypeTable
            targetLtt = readTransaction.GetObject(db.LinetypeTableId, OpenMode.ForRead)

            For Each linetypeId As ObjectId In targetLtt
                pNetObj.Add(linetypeId)
            Next
            readTransaction.Commit()
        End Using
        Dim pContLineId As ObjectId = SymbolUtilityServices.GetLinetypeContinuousId(db)
        Dim pByLayerId As ObjectId = SymbolUtilityServices.GetLinetypeByLayerId(db)
        Dim pByBlockId As ObjectId = SymbolUtilityServices.GetLinetypeByBlockId(db)
        If pNetObj.Contains(pContLineId) Then
            pNetObj.Remove(pContLineId)
        End If
        If pNetObj.Contains(pByLayerId) Then
            pNetObj.Remove(pByLayerId)
        End If
        If pNetObj.Contains(pByBlockId) Then
            pNetObj.Remove(pByBlockId)
        End If

        ' The two messages show the candidate count before and after Purge filters the collection;
        ' for example, 12 then 4 when 8 are in use.
        ed.WriteMessage("Checking whether {0} linetypes can be purged" & System.Environment.NewLine, pNetObj.Count)
        db.Purge(pNetObj)
        ed.WriteMessage("{0} linetypes can be purged" & System.Environment.NewLine, pNetObj.Count)

        Using targetTransaction As Transaction = db.TransactionManager.StartTransaction
            For Each id As Object In pNetObj
                Dim newtarget As DBObject

                newtarget = targetTransaction.GetObject(id, OpenMode.ForWrite)

                newtarget.Erase()
            Next
            targetTransaction.Commit()

        End Using

    End Sub

    ''' <summary>
    ''' Command form; runs the overload on the active drawing.
    ''' </summary>
    <CommandMethod("PurgeBlocks")>
    Public Sub PurgeBlocks()
        PurgeBlocks("", Nothing)
    End Sub

    ''' <summary>
    ''' Erases every block definition that is not a layout and that Purge reports as unused.
    ''' Model space and paper space are never erased.
    ''' </summary>
    Public Sub PurgeBlocks(ByVal filename As String, Optional ByVal deletedList As List(Of String) = Nothing)
        Dim doc As Document = Core.Application.DocumentManager.MdiActiveDocument
        Dim ed As Editor = doc.Editor
        Dim db As Database = doc.Database

        ' Every block record, layouts included, is opened for write and then tested on its own.
        Using tr As Transaction = db.TransactionManager.StartTransaction()
            Dim bt As BlockTable = _
                TryCast(tr.GetObject(db.BlockTableId, _
                                     OpenMode.ForWrite), BlockTable)

            For Each btrId As ObjectId In bt
                Dim btr As BlockTableRecord = _
                    TryCast(tr.GetObject(btrId, OpenMode.ForWrite), BlockTableRecord)
                ' Only erase non-Layout blocks that Purge reports as unused
                Dim purgeIds As New ObjectIdCollection
                ' A one-id collection: Purge leaves the id in place when nothing references the
                ' block and empties the collection otherwise. A Count of 1 therefore means the
                ' block can be erased.
                purgeIds.Add(btrId)
                db.Purge(purgeIds)
                If purgeIds.Count = 1 Then
                    If (Not btr.IsLayout) Then
                        btr.Erase()
                    End If
                End If
            Next
            tr.Commit()
        End Using
    End Sub

    ''' <summary>
    ''' Shows the keys of the working database's named plot style dictionary, one per line, in a
    ''' message box. AutoCAD runtime errors go only to debug output.
    ''' </summary>
    Public Sub ListPlotStyles()

        Dim acCurDb As Database
        Dim acTrans As Transaction
        Dim plotStyleDictID As ObjectId
        Dim acPlotStyleNameDict As DBDictionary
        Dim displayString As String = ""

        Try

            Dim plotstylename As PlotStyleDescriptor
            acCurDb = HostApplicationServices.WorkingDatabase

            plotStyleDictID = acCurDb.PlotStyleNameDictionaryId

            acTrans = acCurDb.TransactionManager.StartTransaction()

            plotstylename = acCurDb.PlotStyleNameId
            acPlotStyleNameDict = acTrans.GetObject(plotStyleDictID, OpenMode.ForRead)

            For Each objEntry As Object In acPlotStyleNameDict
                Dim dbObjectEntry As DBDictionaryEntry = objEntry

                displayString = displayString & dbObjectEntry.Key.ToString & vbLf

            Next
            MsgBox(displayString)
            acTrans.Commit()
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Debug.WriteLine(ex.ToString())

        End Try
    End Sub

    ''' <summary>
    ''' Ensures a named plot style entry exists in the working database. A missing name is added as
    ''' a PlaceHolder and also made the dictionary's default; an existing name is left alone. True
    ''' covers both cases; False comes back only when AutoCAD raises a runtime error.
    ''' </summary>
    Public Function SetPlotStyle(ByRef stylename As String) As Boolean

        Try

            Dim acCurDb As Database
            Dim acTrans As Transaction
            Dim plotStyleDictID As ObjectId

            acCurDb = HostApplicationServices.WorkingDatabase

            plotStyleDictID = acCurDb.PlotStyleNameDictionaryId

            acTrans = acCurDb.TransactionManager.StartTransaction()

            Using acPlotStyleNameDict As DictionaryWithDefaultDictionary = acTrans.GetObject(plotStyleDictID, OpenMode.ForWrite)

                If Not acPlotStyleNameDict.Contains(stylename) Then

                    Dim defined_Layer As New PlaceHolder()
                    Dim doID As ObjectId = ObjectId.Null
                    doID = acPlotStyleNameDict.SetAt(stylename, defined_Layer)

                    ' Making each new entry the default means the dictionary's default follows the
                    ' most recently added style. A style that already existed does not change the
                    ' default.
                    acPlotStyleNameDict.DefaultId = doID

                    acTrans.AddNewlyCreatedDBObject(defined_Layer, True)

                End If
            End Using
            acTrans.Commit()

            Return True
        Catch ex As Autodesk.AutoCAD.Runtime.Exception

            Return False
        End Try

    End Function

    ''' <summary>
    ''' Normalises linetypename in place through ByRef and loads it when the drawing lacks it. Names
    ''' containing "continuous" are left untouched, a numeric name such as "7" becomes DGN7, and "0"
    ''' becomes Continuous. A load failure is logged to errorTable instead of being thrown.
    ''' </summary>
    Public Sub LoadLineTypeTable(ByRef linetypename As String, layName As String)

        Dim db As Database = HostApplicationServices.WorkingDatabase
        Dim trans As Transaction = db.TransactionManager.StartTransaction()
        Dim ltt As LinetypeTable = trans.GetObject(db.LinetypeTableId, OpenMode.ForRead, False)
        Dim bFileLoaded As Boolean = False
        Try
            If linetypename.ToLower.Contains("continuous") = False Then

                If Not linetypename = "0" Then
                    If IsNumeric(linetypename) Then
                        linetypename = "DGN" & linetypename
                    End If

                End If
                If linetypename = "0" Then
                    linetypename = "Continuous"
                End If
                If Not ltt.Has(linetypename) Then
                    ' Loads the named linetype from the .lin file given in this call.
                    db.LoadLineTypeFile(linetypename, "peltelin.lin")
                    bFileLoaded = True
                End If
            End If

        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            ' The entry is the full drawing path, the layer name and the normalised linetype name,
            ' separated by commas.
            Dim strError As String = db.OriginalFileName & ", " & layName & ", " & linetypename
            errorTable.Add(strError)
        End Try

        ' Committed whether or not the load failed; the transaction only served to read the
        ' linetype table.
        trans.Commit()
        trans.Dispose()

    End Sub

    ''' <summary>
    ''' The ruleTable parameter hides the field of the same name, so every ruleTable reference in
    ''' this method means the argument. filterTable here is still the field.
    ''' </summary>
    Private Sub buildRuleFileLookupTable(ByVal ruleTable As Dictionary(Of String, List(Of String)))

        Dim rules As List(Of String)

        For Each rul As KeyValuePair(Of String, List(Of String)) In ruleTable
            rules = rul.Value
            If rules.Count > 0 Then

                For Each f As String In rules
                    If Not ruleTable.ContainsKey(rul.Key) Then
                        If Not filterTable.ContainsKey(rul.Key) Then
                            filterTable.Add(rul.Key, f)
                        End If

                    Else

                        Dim newRuleList As New List(Of String)

                        ruleTable.TryGetValue(rul.Key, newRuleList)
                        newRuleList.Add(f)

                    End If
                Next
            End If
        Next

    End Sub

    ''' <summary>
    ''' Rebuilds the ruleTable field from lyrRules. For each rule, the first layer starts the list
    ''' and records its library in filterTable, and later layers are appended. For rule R with
    ''' layers A (library L1) and B (library L2), ruleTable holds R with A and B, and filterTable
    ''' holds R with L1 unless it already had R.
    ''' </summary>
    Private Sub buildRuleFileLookupTable1(ByVal lyrRules As classLayerRules)

        'create a table that takes the rule name as a key
        ruleTable = New Dictionary(Of String, List(Of String))(StringComparer.CurrentCultureIgnoreCase)

        Dim rulelayers As List(Of clsLayer)

        For Each rul As KeyValuePair(Of String, List(Of clsLayer)) In lyrRules.ruleList
            rulelayers = New List(Of clsLayer)
            lyrRules.ruleList.TryGetValue(rul.Key, rulelayers)
            If rulelayers.Count > 0 Then

                For Each f As clsLayer In rulelayers
                    If Not ruleTable.ContainsKey(rul.Key) Then
                        'add a list to contain the layer assigned to key
                        Dim layerList As New List(Of String)
                        layerList.Add(f.layerName)
                        'add key and list to table
                        ruleTable.Add(rul.Key, layerList)

                        'add the rulename and the file to the filtertable
                        If Not filterTable.ContainsKey(rul.Key) Then
                            filterTable.Add(rul.Key, f.library)
                        End If

                    Else

                        Dim layerList As New List(Of String)
                        'get the existing layerList
                        ruleTable.TryGetValue(rul.Key, layerList)
                        'add the layer to the layerList
                        layerList.Add(f.layerName)

                    End If
                Next
            End If
        Next

    End Sub

    ''' <summary>
    ''' Reads a tab-separated rule file into ruleTable and filterTable. The first line is skipped as
    ''' a header, and rows need at least 8 columns, a rule name in column 4 and an empty column 0.
    ''' Column 6 is the layer and column 1 the file, recorded once per rule. A layer already in the
    ''' rule's list is not added twice.
    ''' </summary>
    Private Sub buildRuleFileLookupTable(ByVal rulefile As String)
        Try

            Dim tabRecIn As New StreamReader(rulefile)
            Dim tabRecs As String = tabRecIn.ReadToEnd()

            tabRecIn.Close()

            Dim ruleArray() As String = tabRecs.Split(vbLf)

            Dim i As Integer
            If ruleArray.Length > 0 Then
                For i = 1 To ruleArray.Length - 1
                    Dim ruleWords() As String = ruleArray(i).Split(vbTab)        'convert to array of words
                    If ruleWords.Length >= 8 Then

                        If ruleWords(4) <> "" And ruleWords(4) IsNot Nothing Then

                            If Not ruleTable.ContainsKey(ruleWords(4)) Then

                                Dim layerList As New List(Of String)

                                ' A first row whose column 0 is not empty creates nothing, so the
                                ' next qualifying row for the same rule starts the list.
                                If ruleWords(0) = "" Then
                                    'add the layer assigned to key
                                    layerList.Add(ruleWords(6))
                                    ruleTable.Add(ruleWords(4), layerList)

                                    'add the rulename and the file to the filtertable
                                    If Not filterTable.ContainsKey(ruleWords(4)) Then
                                        filterTable.Add(ruleWords(4), ruleWords(1))
                                    End If
                                End If

                            Else
                                Dim layerList As New List(Of String)

                                'get the existing layerList
                                ruleTable.TryGetValue(ruleWords(4), layerList)

                                If Not layerList.Contains(ruleWords(6)) And ruleWords(0) = "" Then
                                    'add the layer to the layerList
                                    layerList.Add(ruleWords(6))

                                End If

                            End If
                        End If

                    End If

                Next

            End If

        Catch ex As Exception
            MsgBox("Error in BuildLayerLookupTable" & vbLf & "Most likely cause is file is open in another application" & vbLf & ex.Message)

        End Try

    End Sub

    ''' <summary>
    ''' Finds or creates a root group named Standards. It adds a group of the named layers, called
    ''' Structures when the drawing path contains spst and otherwise the upper-cased filename
    ''' argument. It also adds a Misc and Scratch Levels property filter when that filter is absent.
    ''' Each change is written back by assigning a LayerFilterTree to db.LayerFilters, which is how
    ''' filter edits reach the drawing.
    ''' </summary>
    Private Sub CreateLayerFilter1(ByRef db As Database, ByVal filename As String, ByVal layerNames As List(Of String))

        Dim layerFilterTree As LayerFilterTree = db.LayerFilters

        Dim layerFilters As LayerFilterCollection = layerFilterTree.Root.NestedFilters
        Dim layerFilter As New LayerGroup
        Dim siLayerGroup As New LayerGroup

        ' Get the layer table 
        Dim tr As Transaction = db.TransactionManager.StartTransaction()
        Dim lt As LayerTable = tr.GetObject(db.LayerTableId, OpenMode.ForWrite)
        Dim layerRecord As LayerTableRecord

        Dim siCreated As Boolean = False
        Dim idx As Integer = 0
        For Each filter As LayerFilter In layerFilters
            If filter.Name.ToLower = "standards" Then
                siCreated = True
                siLayerGroup = filter

                Exit For
            End If
        Next

        If Not siCreated Then
            siLayerGroup = New LayerGroup
            siLayerGroup.Name = "Standards"
            layerFilters.Add(siLayerGroup)

        End If

        ' Rebuilds the tree with Standards as the current filter before the layer group is made.
        Dim lfTree As New LayerFilterTree(layerFilterTree.Root, siLayerGroup)
        db.LayerFilters = lfTree

        layerFilter = New LayerGroup

        'if the filename contains spst then name the filter Structures
        If db.Filename.ToLower.Contains("spst") Then

            layerFilter.Name = "Structures"
            DeleteLayerFilters(db)
        Else
            DeleteLayerFilters(db)
            layerFilter.Name = filename.ToUpper

        End If

        For Each layerId As ObjectId In lt
            ' ForNotify is enough to read the name. Membership uses exact, case-sensitive name
            ' matching.
            layerRecord = tr.GetObject(layerId, OpenMode.ForNotify, False, False)

            If layerNames.Contains(layerRecord.Name) Then
                layerFilter.LayerIds.Add(layerId)
            End If

        Next layerId

        layerFilters.Add(layerFilter)

        ' Now let's add the hierarchical filter to the current group filter
        Dim ltree As New LayerFilterTree(lfTree.Root, layerFilter)
        db.LayerFilters = ltree

        ' Let's now add a property filter to the root

        siCreated = False
        idx = 0
        For Each filter As LayerFilter In layerFilters
            If filter.Name.ToLower = "misc and scratch levels" Then

                siLayerGroup = filter
                siCreated = True
                Exit For

            End If
        Next
        ' The name was looked for ignoring case above; only when it is absent is the property
        ' filter added at the root.
        If Not siCreated Then
            Dim FFiler As LayerFilter = New LayerFilter()

            FFiler.Name = "Misc and Scratch Levels"
            FFiler.FilterExpression = "NAME==""Misc*"" OR NAME==""Scratch*"""

            layerFilters.Add(FFiler)   ' Add the property filter to the root

        End If
        tr.Commit()
    End Sub

    ''' <summary>
    ''' Adds a root property filter with the given name and expression unless one with that name
    ''' already exists, ignoring case. It then writes the tree back with the new filter object as
    ''' current. An AutoCAD runtime error disposes the transaction and is otherwise dropped.
    ''' </summary>
    Private Sub CreateStandardLayerFilter(ByRef db As Database, ByVal filtername As String, ByVal filterexpression As String)
        ' Get a reference to the layer filter collection
        Dim tr As Transaction = db.TransactionManager.StartTransaction()
        Try
            Dim layerFilterTree As LayerFilterTree = db.LayerFilters

            Dim siCreated As Boolean = False

            For Each filter As LayerFilter In layerFilterTree.Root.NestedFilters
                If filter.Name.ToLower = filtername.ToLower Then
                    siCreated = True
                End If
            Next

            Dim FFilter As LayerFilter = New LayerFilter()
            If Not siCreated Then
                FFilter.Name = filtername
                FFilter.FilterExpression = filterexpression

                layerFilterTree.Root.NestedFilters.Add(FFilter)
            End If

            ' The tree is assigned to the active document's database rather than to the db
            ' argument. CreateTemplateFile passes the active drawing, so both are the same there.
            Dim ltree As New LayerFilterTree(layerFilterTree.Root, FFilter)
            Core.Application.DocumentManager.MdiActiveDocument.Database.LayerFilters = ltree
            tr.Commit()
        Catch ex As Exception
            tr.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' In the standard case, it finds or creates a root filter named parentFilterName and puts
    ''' under it a group named filterName. That group holds the layers whose names are in
    ''' layerNames. For nonstandard, the group goes straight under the root. Each assignment to
    ''' db.LayerFilters is what stores a change, and any error is only written to debug output.
    ''' </summary>
    Private Sub CreateLayerFilter(ByRef db As Database, ByVal parentFilterName As String, ByVal filterName As String, ByVal layerNames As List(Of String), ByVal filterType As String)

        Try
            Dim ltable As LayerFilterTree
            ' Get a reference to the layer filter collection
            ltable = db.LayerFilters

            Dim layerFilters As LayerFilterCollection = ltable.Root.NestedFilters
            Dim layerFilter As New LayerFilter
            Dim subLayerGroup As New LayerGroup

            ' Get the layer table 
            Using tr As Transaction = db.TransactionManager.StartTransaction()
            Dim lt As LayerTable = tr.GetObject(db.LayerTableId, OpenMode.ForWrite)
            Dim layerRecord As LayerTableRecord

            Dim siCreated As Boolean = False
            ' The comparison ignores case, so NonStandard also takes the flat branch.
            If Not filterType.ToLower = "nonstandard" Then

                Dim idx As Integer = 0

                'If the parent filter name is found in the filter table
                'the loop sets siCreated to true and keeps that filter as parent
                For Each filter As LayerFilter In layerFilters
                    If filter.Name.ToLower = parentFilterName.ToLower Then
                        siCreated = True
                        layerFilter = filter

                        Exit For

                    End If
                Next

                If Not siCreated Then
                    ' A new parent is a property filter with no expression, added at the root.
                    layerFilter = New LayerFilter
                    layerFilter.Name = parentFilterName
                    layerFilters.Add(layerFilter)

                End If

                'Creating a tree to hold nested filter.  Parent filter is placed in the index of nested filters.
                'the subsequent layer filters are places in this index.
                Dim layerFilterTree As New LayerFilterTree(ltable.Root, layerFilter)

                subLayerGroup = New LayerGroup

                subLayerGroup.Name = filterName

                For Each layerId As ObjectId In lt
                    layerRecord = tr.GetObject(layerId, OpenMode.ForWrite, False, False)

                    ' List.Contains is ordinal and case-sensitive, so level L1 does not pick up a
                    ' layer named l1.
                    If layerNames.Contains(layerRecord.Name) Then
                        subLayerGroup.LayerIds.Add(layerId)

                    End If
                Next layerId

                Dim found As Boolean = False
                For Each filter As LayerFilter In layerFilterTree.Current.NestedFilters
                    If filter.Name.ToLower = subLayerGroup.Name.ToLower Then
                        found = True
                        Exit For
                    End If
                Next

                ' The group is added under the parent on every call; a same-named group already
                ' there stays alongside it.
                layerFilterTree.Current.NestedFilters.Add(subLayerGroup)

                ' The first assignment stores the tree with the parent current; the second, just
                ' below, makes the new group current.
                db.LayerFilters = layerFilterTree

                ' Now let's add the hierarchical filter to the current group filter
                Dim treeFilter As New LayerFilterTree(layerFilterTree.Root, subLayerGroup)
                db.LayerFilters = treeFilter
                tr.Commit()
            Else

                Dim nonStandardGroupFilter As New LayerGroup
                nonStandardGroupFilter.Name = filterName

                For Each layerId As ObjectId In lt
                    layerRecord = tr.GetObject(layerId, OpenMode.ForWrite, False, False)

                    If layerNames.Contains(layerRecord.Name) Then
                        nonStandardGroupFilter.LayerIds.Add(layerId)

                    End If
                Next layerId
                ' Added at the root, next to Standards, rather than under a parent.
                layerFilters.Add(nonStandardGroupFilter)
                Dim nonStandardLayerFilterTree As New LayerFilterTree(ltable.Root, nonStandardGroupFilter)
                db.LayerFilters = nonStandardLayerFilterTree

                tr.Commit()
            End If
            End Using

        Catch ex As System.Exception
            Debug.Print(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Removes every root-level filter that allows deletion from the drawing's filter tree. Filters
    ''' nested below a removed one go with it, and non-deletable ones stay. Walking from the last
    ''' index down to 0 keeps removals from shifting entries not yet visited. Assigning the tree
    ''' back stores the result, and AutoCAD runtime errors are ignored.
    ''' </summary>
    Public Sub DeleteLayerFilters(ByRef db As Database)
        'Delete all the layer filters that allow deletion
        Dim layerTable As LayerFilterTree
        Dim layerFilters As LayerFilterCollection

        Try
            layerTable = db.LayerFilters
            layerFilters = layerTable.Root.NestedFilters
            For i As Integer = layerFilters.Count - 1 To 0 Step -1
                Dim x As LayerFilter = layerFilters(i)
                If x.AllowDelete Then
                    layerFilters.Remove(x)

                End If
            Next
            db.LayerFilters = layerTable

        Catch ex As Exception

        End Try

    End Sub

End Class
End Namespace
