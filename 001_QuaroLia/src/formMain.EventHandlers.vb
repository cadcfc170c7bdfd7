' Event handlers and helpers for the main window, which converts alignment data (MISAVAN) or
' InRoads template library data (IRDITL) using conversion rules. AppProperties.ProcessingType
' picks the branch in most handlers, and AppProperties.Processing gates what the menus allow while
' work is running. LoadComboBoxes fills the rule combo boxes from ConversionRules, and the Change
' buttons copy the chosen converted values into selected exception rows and their tagged objects.
' SaveData, ExportExceptions and ButtonSavePointsList_Click write results out. Option Strict Off
' lets the point and component handlers set properties on Tag objects typed only as Object,
' resolved at run time.
Option Strict Off
Option Explicit On

Imports System.IO
Imports Bentley.Interop.MicroStationDGN
Imports Bentley.MicroStation.InteropServices
Imports Bentley.InRoads.Sdk
Imports ustation = Bentley.Interop.MicroStationDGN
Imports DocumentFormat.OpenXml
Imports DocumentFormat.OpenXml.Packaging
Imports MSSpreadSheet = DocumentFormat.OpenXml.Spreadsheet

Partial Public Class formMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Rebuilds every rule combo box from the lists in ConversionRules, so it must run again
    ''' whenever those lists are reloaded. Each combo keeps one copy of each name, in order of first
    ''' appearance. For example, two DefaultStyles entries with the same FDOTSS2Style "A" but
    ''' different FDOTSS3Style values add "A" once to the original combo and both values to the
    ''' converted one.
    ''' </summary>
    Public Sub LoadComboBoxes()

        ' Any exception is logged and ends the refill, so combos filled before the failure keep
        ' their items and later ones stay empty.
        Try

            'Target names specifies which FDOTSS2 templates get converted to FDOTSS3 templates
            ComboBoxTargetNamesOriginalExceptions.Items.Clear()

            ComboBoxTargetNamesConvertedExceptions.Items.Clear()

            ' Original and converted target names are deduplicated separately, so the two combos
            ' can differ in length and their indexes do not line up pair by pair.
            For Each DefaultTargetName As classConversionRules.classDefaultTargetName In ConversionRules.DefaultTargetNames
                If Not ComboBoxTargetNamesOriginalExceptions.Items.Contains(DefaultTargetName.FDOTSS2TargetName) Then
                    ComboBoxTargetNamesOriginalExceptions.Items.Add(DefaultTargetName.FDOTSS2TargetName)
                End If
                If Not ComboBoxTargetNamesConvertedExceptions.Items.Contains(DefaultTargetName.FDOTSS3TargetName) Then
                    ComboBoxTargetNamesConvertedExceptions.Items.Add(DefaultTargetName.FDOTSS3TargetName)
                End If
            Next

            'Each Feature definition has a list of style constraints
            ComboBoxFeatureDefinitionsOriginal.Items.Clear()

            For Each DefaultStyle As classConversionRules.classDefaultStyle In ConversionRules.DefaultStyles
                If Not ComboBoxFeatureDefinitionsOriginal.Items.Contains(DefaultStyle.FDOTSS2Style) Then
                    ComboBoxFeatureDefinitionsOriginal.Items.Add(DefaultStyle.FDOTSS2Style)
                End If
            Next

            ComboBoxFeatureDefinitionsConverted.Items.Clear()

            For Each DefaultStyle As classConversionRules.classDefaultStyle In ConversionRules.DefaultStyles
                If Not ComboBoxFeatureDefinitionsConverted.Items.Contains(DefaultStyle.FDOTSS3Style) Then
                    ComboBoxFeatureDefinitionsConverted.Items.Add(DefaultStyle.FDOTSS3Style)
                End If
            Next

            'Style constraint names get converted as needed
            ComboBoxStyleConstraintNamesOriginal.Items.Clear()

            For Each DefaultStyleConstraintName As classConversionRules.classDefaultStyleConstraintName In ConversionRules.DefaultStyleConstraintNames
                If Not ComboBoxStyleConstraintNamesOriginal.Items.Contains(DefaultStyleConstraintName.FDOTSS2StyleConstraintName) Then
                    ComboBoxStyleConstraintNamesOriginal.Items.Add(DefaultStyleConstraintName.FDOTSS2StyleConstraintName)
                End If
            Next

            ComboBoxStyleConstraintNamesConverted.Items.Clear()

            For Each DefaultStyleConstraintName As classConversionRules.classDefaultStyleConstraintName In ConversionRules.DefaultStyleConstraintNames
                If Not ComboBoxStyleConstraintNamesConverted.Items.Contains(DefaultStyleConstraintName.FDOTSS3StyleConstraintName) Then
                    ComboBoxStyleConstraintNamesConverted.Items.Add(DefaultStyleConstraintName.FDOTSS3StyleConstraintName)
                End If
            Next

            'end condition target names can change
            ComboBoxEndConditionTargetOriginal.Items.Clear()

            ' The end condition combos are filled from the style constraint name list, not from a
            ' separate rule list, so they hold the same names as the style constraint combos.
            For Each DefaultStyleConstraintName As classConversionRules.classDefaultStyleConstraintName In ConversionRules.DefaultStyleConstraintNames
                If Not ComboBoxEndConditionTargetOriginal.Items.Contains(DefaultStyleConstraintName.FDOTSS2StyleConstraintName) Then
                    ComboBoxEndConditionTargetOriginal.Items.Add(DefaultStyleConstraintName.FDOTSS2StyleConstraintName)
                End If
            Next

            ComboBoxEndConditionTargetConverted.Items.Clear()

            For Each DefaultStyleConstraintName As classConversionRules.classDefaultStyleConstraintName In ConversionRules.DefaultStyleConstraintNames
                If Not ComboBoxEndConditionTargetConverted.Items.Contains(DefaultStyleConstraintName.FDOTSS3StyleConstraintName) Then
                    ComboBoxEndConditionTargetConverted.Items.Add(DefaultStyleConstraintName.FDOTSS3StyleConstraintName)
                End If
            Next

            'materials can change
            ComboBoxMaterialsOriginal.Items.Clear()

            For Each DefaultMaterial As classConversionRules.classDefaultMaterial In ConversionRules.DefaultMaterials
                If Not ComboBoxMaterialsOriginal.Items.Contains(DefaultMaterial.FDOTSS2Material) Then
                    ComboBoxMaterialsOriginal.Items.Add(DefaultMaterial.FDOTSS2Material)
                End If
            Next

            ComboBoxMaterialsConverted.Items.Clear()

            For Each DefaultMaterial As classConversionRules.classDefaultMaterial In ConversionRules.DefaultMaterials
                If Not ComboBoxMaterialsConverted.Items.Contains(DefaultMaterial.FDOTSS3Material) Then
                    ComboBoxMaterialsConverted.Items.Add(DefaultMaterial.FDOTSS3Material)
                End If
            Next

        Catch ex As Exception
            AppProperties.Add2Log("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' While a run is active, closing only raises the StopProcessing flag and does not set
    ''' e.Cancel, so the form still closes. Otherwise unsaved changes trigger a prompt.
    ''' </summary>
    Private Sub formMain_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

        Dim intAnswer As MsgBoxResult
        Dim style As MsgBoxStyle

        If AppProperties.Processing Then
            AppProperties.StopProcessing = True
        Else ' if not processing

            If AppProperties.NeedsSaving() Then
                ' OR-ing AbortRetryIgnore (2) with OkCancel (1) gives 3, the Yes/No/Cancel button
                ' set. That is why the answer is checked for Yes and Cancel. No falls through and
                ' the form closes without saving.
                style = MsgBoxStyle.AbortRetryIgnore Or MsgBoxStyle.Question Or MsgBoxStyle.OkCancel Or MsgBoxStyle.Critical
                intAnswer = MsgBox("Save file before closing [Yes]?", style, "File Changes Need Saving")

                If intAnswer = MsgBoxResult.Yes Then
                    ' A failed or cancelled save keeps the form open, so changes are not lost
                    ' silently.
                    If Not SaveData() Then
                        e.Cancel = True
                    End If
                ElseIf intAnswer = MsgBoxResult.Cancel Then
                    e.Cancel = True
                End If
            End If

        End If

    End Sub

    ''' <summary>
    ''' The order matters: the rules file path is stored, then the rules are loaded from it, and
    ''' only then are the combos rebuilt, because LoadComboBoxes reads the freshly loaded lists.
    ''' Errors here go to the status bar, not the log.
    ''' </summary>
    Private Sub ToolStripMenuItemCustomRules_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItemCustomRules.Click

        Try

            With OpenFileDialogStandards
                If .ShowDialog = Windows.Forms.DialogResult.OK Then

                    AppProperties.ConversionRules = .FileName
                    ConversionRules.LoadConversionRules(AppProperties)

                    AppProperties.Form.ToolStripStatusLabel1.Text = "Custom conversion rules Loaded - " & AppProperties.ConversionRules & "."

                    LoadComboBoxes()

                End If

            End With

        Catch ex As Exception
            ToolStripStatusLabel1.Text = "Exception in: " & System.Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message
        End Try

    End Sub

    ''' <summary>
    ''' Uses the same Yes/No/Cancel prompt as closing. Cancel, or a save that fails, aborts the
    ''' open. No opens the new file and discards the changes.
    ''' </summary>
    Private Sub OpenToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItemOpen.Click

        Dim intAnswer As MsgBoxResult
        Dim style As MsgBoxStyle

        If AppProperties.NeedsSaving() Then
            style = MsgBoxStyle.AbortRetryIgnore Or MsgBoxStyle.Question Or MsgBoxStyle.OkCancel Or MsgBoxStyle.Critical
            intAnswer = MsgBox("Save file before opening another [Yes]?", style, "File Changes Need Saving")

            If intAnswer = MsgBoxResult.Yes Then
                If Not SaveData() Then
                    ' operation canceled
                    Exit Sub
                Else
                    ' saved
                End If
            ElseIf intAnswer = MsgBoxResult.Cancel Then
                Exit Sub
            End If
        End If

        OpenInputFile()

    End Sub

    ''' <summary>
    ''' Runs the conversion again on the data already loaded, with True passed so the rules are
    ''' applied. For a processing type that is neither MISAVAN nor IRDITL, only the logs are
    ''' cleared.
    ''' </summary>
    Private Sub ReconvertToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItemReconvert.Click

        AppProperties.ClearLogs()

        If AppProperties.ProcessingType = classAppProperties.PType.MISAVAN Then
            LoadAlignmentFile(True)  'force rules to be used
        ElseIf AppProperties.ProcessingType = classAppProperties.PType.IRDITL Then
            ' The three IRDITL result lists are emptied before ConvertIRDITL runs again.
            With AppProperties.Form
                .ListViewChangeList.Items.Clear()
                .ListViewPointExceptions.Items.Clear()
                .ListViewComponentExceptions.Items.Clear()
            End With

            ConvertIRDITL(True)  'force rules to be used
        End If

    End Sub

    ''' <summary>
    ''' Recomputes menu availability each time the File menu opens. Save and Save As are enabled
    ''' only when no run is active and the data object for the current processing type has been
    ''' loaded.
    ''' </summary>
    Private Sub FileToolStripMenuItem_DropDownOpening(sender As Object, e As EventArgs) Handles FileToolStripMenuItem.DropDownOpening

        If AppProperties.Processing Then
            ToolStripMenuItemOpen.Enabled = False '  no changes while processing
            ToolStripMenuItemSave.Enabled = False
            ToolStripMenuItemSaveAs.Enabled = False
        Else ' if not processing
            ToolStripMenuItemOpen.Enabled = True

            If AppProperties.ProcessingType = classAppProperties.PType.MISAVAN Then
                If AlignmentProject Is Nothing Then
                    ToolStripMenuItemSave.Enabled = False
                    ToolStripMenuItemSaveAs.Enabled = False
                Else
                    ToolStripMenuItemSave.Enabled = True
                    ToolStripMenuItemSaveAs.Enabled = True
                End If
            ElseIf AppProperties.ProcessingType = classAppProperties.PType.IRDITL Then
                If InRoadsData Is Nothing Then
                    ToolStripMenuItemSave.Enabled = False
                    ToolStripMenuItemSaveAs.Enabled = False
                Else
                    ToolStripMenuItemSave.Enabled = True
                    ToolStripMenuItemSaveAs.Enabled = True
                End If
            Else
                ToolStripMenuItemSave.Enabled = False
                ToolStripMenuItemSaveAs.Enabled = False
            End If

        End If

    End Sub

    ''' <summary>
    ''' Reconvert and Custom Rules start disabled and stay that way during a run. Export Exceptions
    ''' is switched on only when the current type's data is loaded and at least one of its exception
    ''' lists has rows.
    ''' </summary>
    Private Sub ToolStripMenuItemTools_DropDownOpening(sender As Object, e As EventArgs) Handles ToolStripMenuItemTools.DropDownOpening

        ToolStripMenuItemReconvert.Enabled = False
        ToolStripMenuItemCustomRules.Enabled = False

        If Not AppProperties.Processing Then

            ToolStripMenuItemReconvert.Enabled = True
            ToolStripMenuItemCustomRules.Enabled = True

            ToolStripMenuItemExportExceptions.Enabled = False

            If AppProperties.ProcessingType = classAppProperties.PType.MISAVAN Then
                If AlignmentProject Is Nothing Then ' alignments have not been loaded
                    ToolStripMenuItemReconvert.Enabled = False
                    ToolStripMenuItemExportExceptions.Enabled = False
                Else
                    If ListViewMISAVANExceptions.Items.Count > 0 Then  'enable only changes have been made
                        ToolStripMenuItemExportExceptions.Enabled = True
                    End If
                End If

            ElseIf AppProperties.ProcessingType = classAppProperties.PType.IRDITL Then

                If InRoadsData Is Nothing Then
                    ToolStripMenuItemReconvert.Enabled = False
                    ToolStripMenuItemExportExceptions.Enabled = False
                Else
                    ' Or, not OrElse, evaluates both counts, which has no effect here since
                    ' neither has side effects.
                    If ListViewPointExceptions.Items.Count > 0 Or ListViewComponentExceptions.Items.Count > 0 Then  'enable only changes have been made
                        ToolStripMenuItemExportExceptions.Enabled = True
                    End If
                End If
            Else
                ToolStripMenuItemReconvert.Enabled = False
                ToolStripMenuItemCustomRules.Enabled = False
            End If
        End If

    End Sub

    ''' <summary>
    ''' Save As and Save differ only in the path passed on: Save uses the output text box, Save As
    ''' passes an empty string.
    ''' </summary>
    Private Sub SaveAsToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItemSaveAs.Click

        If AppProperties.Activate(False) Then

            If AppProperties.ProcessingType = classAppProperties.PType.MISAVAN Then
                SaveProjectMISAVAN("") ' pass empty string to force open file dialog
            ElseIf AppProperties.ProcessingType = classAppProperties.PType.IRDITL Then
                SaveInRoadsData("") ' pass empty string to force open file dialog
            End If

        Else
            ' nothing to save
            AppProperties.Add2Log("Missing or invalid file or invalid file type.")
        End If

    End Sub

    Private Sub SaveToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItemSave.Click

        SaveData()

    End Sub

    ''' <summary>
    ''' Returns True only when the type-specific save routine returns True. Callers such as
    ''' FormClosing and the Open handler use False to abort their action.
    ''' </summary>
    Private Function SaveData() As Boolean

        If AppProperties.Activate(False) Then

            If AppProperties.ProcessingType = classAppProperties.PType.MISAVAN Then
                Return SaveProjectMISAVAN(TextBoxOutput.Text)
            ElseIf AppProperties.ProcessingType = classAppProperties.PType.IRDITL Then
                Return SaveInRoadsData(TextBoxOutput.Text)
            End If
        Else
            ' nothing to save
            AppProperties.Add2Log("Missing or invalid file or invalid file type.")
        End If

        ' This line is reached when Activate fails or the processing type is neither MISAVAN nor
        ' IRDITL.
        Return False

    End Function

    Private Sub ExitToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItemExit.Click

        Close()

    End Sub

    Private Sub AboutToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles AboutToolStripMenuItem.Click

        Dim About As New AboutBox
        About.ShowDialog()

    End Sub

    ''' <summary>
    ''' Stops with a status message when there is nothing to export, so no empty file is created.
    ''' For an unrecognised processing type it returns silently.
    ''' </summary>
    Private Sub ToolStripMenuItemExportExceptions_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItemExportExceptions.Click

        If AppProperties.ProcessingType = classAppProperties.PType.MISAVAN Then
            If ListViewMISAVANExceptions.Items.Count < 1 Then
                AppProperties.Form.ToolStripStatusLabel1.Text = "Nothing to Save"
                Exit Sub
            End If
        ElseIf AppProperties.ProcessingType = classAppProperties.PType.IRDITL Then
            If ListViewPointExceptions.Items.Count < 1 And ListViewComponentExceptions.Items.Count < 1 Then
                AppProperties.Form.ToolStripStatusLabel1.Text = "Nothing to Save"
                Exit Sub
            End If
        Else
            Exit Sub
        End If

        With SaveFileDialogExceptions

            If .ShowDialog() = Windows.Forms.DialogResult.OK Then
                ExportExceptions(.FileName)
            End If

        End With

    End Sub

    ''' <summary>
    ''' The counter i is passed ByRef to every RecurseExceptionList call, so the status reports the
    ''' total across lists. For example, 3 point rows and 2 component rows report "5 Items written
    ''' to". Write or open failures are logged, not shown in the status bar.
    ''' </summary>
    Private Sub ExportExceptions(filename As String)

        Try

            Dim i As Integer = 0

            Using sw As System.IO.StreamWriter = New System.IO.StreamWriter(filename)

                If AppProperties.ProcessingType = classAppProperties.PType.MISAVAN Then
                    RecurseExceptionList(ListViewMISAVANExceptions, sw, i)
                ElseIf AppProperties.ProcessingType = classAppProperties.PType.IRDITL Then
                    RecurseExceptionList(ListViewPointExceptions, sw, i)
                    RecurseExceptionList(ListViewComponentExceptions, sw, i)
                Else
                    ' Leaving inside the Using block still disposes the writer, so the file is
                    ' created but left empty and no status message is shown.
                    Exit Sub
                End If

            End Using

            AppProperties.Form.ToolStripStatusLabel1.Text = i.ToString & " Items written to " & filename

        Catch ex As Exception
            AppProperties.Add2Log("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Writes one block per list view: a START line with the control name, a header line of column
    ''' texts joined by ", ", one line per item, an END line and a blank line. The caller's counter
    ''' goes up by one per item written. Text is written as-is, with no quoting.
    ''' </summary>
    Private Sub RecurseExceptionList(ByVal lv As ListView, ByVal sw As StreamWriter, ByRef i As Integer)

        sw.WriteLine("START LIST OF EXCEPTIONS FOR - " & lv.Name)

        Dim strHeader As String = ""

        ' Header example: columns "Name" and "Style" give "Name, Style". The j = 0 branch avoids a
        ' leading separator.
        For j As Integer = 0 To lv.Columns.Count - 1
            If j = 0 Then
                strHeader = lv.Columns(j).Text
            Else
                strHeader = strHeader & ", " & lv.Columns(j).Text
            End If
        Next

        sw.WriteLine(strHeader)

        Dim strRow As String = ""

        For Each LVI As ListViewItem In lv.Items
            For j As Integer = 0 To LVI.SubItems.Count - 1
                ' Assigning at j = 0 resets strRow for each item, so rows never carry text over
                ' from the previous item.
                If j = 0 Then
                    strRow = LVI.SubItems(j).Text
                Else
                    strRow = strRow & ", " & LVI.SubItems(j).Text
                End If
            Next

            sw.WriteLine(strRow)
            i += 1
        Next

        sw.WriteLine("END LIST OF EXCEPTIONS FOR - " & lv.Name)
        sw.WriteLine("")

    End Sub

    Private Sub ButtonProcessITLData_Click(sender As Object, e As EventArgs) Handles ButtonProcessITLData.Click

        ProcessITLData()

    End Sub

    ''' <summary>
    ''' The status text is set and the form repainted before the long-running steps, and DoEvents
    ''' lets the label actually draw. Points are processed before components.
    ''' </summary>
    Private Sub ProcessITLData()

        AppProperties.Form.ToolStripStatusLabel1.Text = My.Resources.ProcessingStatus
        AppProperties.Form.Refresh()
        System.Windows.Forms.Application.DoEvents()

        'process library points
        ProcessTemplateLibraryPoints()

        'process library components
        ProcessTemplateLibraryComponents()

    End Sub

    ''' <summary>
    ''' Writes the point name list with the same header and row format as the exception export, but
    ''' without START/END lines.
    ''' </summary>
    Private Sub ButtonSavePointsList_Click(sender As Object, e As EventArgs) Handles ButtonSavePointsList.Click

        If ListViewPointNames.Items.Count < 1 Then
            AppProperties.Form.ToolStripStatusLabel1.Text = "Nothing to Save"
            Exit Sub
        End If

        Try

            With SaveFileDialogITL_List

                Dim i As Integer = 0

                If .ShowDialog() = Windows.Forms.DialogResult.OK Then

                    Using sw As System.IO.StreamWriter = New System.IO.StreamWriter(.FileName)

                        Dim strHeader As String = ""

                        For j As Integer = 0 To ListViewPointNames.Columns.Count - 1
                            If j = 0 Then
                                strHeader = ListViewPointNames.Columns(j).Text
                            Else
                                strHeader = strHeader & ", " & ListViewPointNames.Columns(j).Text
                            End If
                        Next

                        sw.WriteLine(strHeader)

                        Dim strRow As String = ""

                        For Each LVI As ListViewItem In ListViewPointNames.Items
                            For j As Integer = 0 To LVI.SubItems.Count - 1
                                If j = 0 Then
                                    strRow = LVI.SubItems(j).Text
                                Else
                                    strRow = strRow & ", " & LVI.SubItems(j).Text
                                End If
                            Next

                            sw.WriteLine(strRow)
                            i += 1
                        Next

                    End Using

                End If

                ' This runs whether or not the dialog was accepted. After a cancel it reports 0
                ' items with whatever FileName the dialog currently holds.
                AppProperties.Form.ToolStripStatusLabel1.Text = i.ToString & " Items written to " & .FileName

            End With

        Catch ex As Exception
            AppProperties.Add2Log("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
        End Try

    End Sub

    Private Sub ButtonClearLibraryFileList_Click(sender As Object, e As EventArgs) Handles ButtonClearLibraryFileList.Click
        ListBoxLibraryFileList.Items.Clear()
    End Sub

    Private Sub ButtonAddtoLibraryFileList_Click(sender As Object, e As EventArgs) Handles ButtonAddtoLibraryFileList.Click

        OpenTemplates()

    End Sub

    ''' <summary>
    ''' Template files are added and processed only when AppProperties.Activate(True) returns True.
    ''' ProcessITLData runs even when the file dialog is cancelled, working on whatever the list
    ''' already holds.
    ''' </summary>
    Private Sub ToolStripMenuItemCreateList_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItemCreateITLLists.Click

        If AppProperties.Activate(True) Then
            OpenTemplates()
            ProcessITLData()
        End If

    End Sub

    ''' <summary>
    ''' Appends every file chosen in the multi-select dialog to the library list, without checking
    ''' for duplicates. ButtonClearLibraryFileList_Click is the only reset shown.
    ''' </summary>
    Public Sub OpenTemplates()

        With OpenFileDialogTemplates

            Dim file As String

            If .ShowDialog = Windows.Forms.DialogResult.OK Then
                For Each file In .FileNames
                    ListBoxLibraryFileList.Items.Add(file)
                Next
            End If

        End With

    End Sub

    ''' <summary>
    ''' Applies the converted feature definition and style constraint combo texts to every selected
    ''' point exception row, marking the changed cells green, and then writes the same values onto
    ''' the InRoads object stored in the row's Tag.
    ''' </summary>
    Private Sub ButtonChangePointData_Click(sender As Object, e As EventArgs) Handles ButtonChangePointData.Click

        If ListViewPointExceptions.SelectedItems.Count < 1 Then
            ToolStripStatusLabel1.Text = "Ready"
            Exit Sub
        End If

        With ListViewPointExceptions

            For Each LVI As ListViewItem In .SelectedItems

                With LVI
                    ' UseItemStyleForSubItems must be False, or the item's own colour overrides
                    ' the green set on the subitems below.
                    LVI.UseItemStyleForSubItems = False 'let individual colors show
                    .SubItems(siPoint.FeatureDefinitions).Text = ComboBoxFeatureDefinitionsConverted.Text
                    .SubItems(siPoint.FeatureDefinitions).ForeColor = Color.Green

                    .SubItems(siPoint.StyleConstraints).Text = ComboBoxStyleConstraintNamesConverted.Text
                    .SubItems(siPoint.StyleConstraints).ForeColor = Color.Green

                    Try  'LVI.tag contains object from inroads
                        Dim templatePoint As Object = LVI.Tag
                        ' These are late-bound property sets. If Tag is Nothing or lacks these
                        ' members, the catch reports it, but the row text has already changed, so
                        ' the list can show values the object does not hold. Each row has its own
                        ' Try, so the remaining selected rows are still processed.
                        templatePoint.featureName = .SubItems(siPoint.FeatureDefinitions).Text
                        templatePoint.styleConstraintName = .SubItems(siPoint.StyleConstraints).Text

                    Catch ex As Exception
                        ToolStripStatusLabel1.Text = "Failed to update Point Feature Style and/or Style Constraints."
                        AppProperties.Add2Log("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
                    End Try

                End With
            Next

        End With

    End Sub

    ''' <summary>
    ''' Applies the converted material, and the end condition target when one is defined, to each
    ''' selected component exception row and its tagged object.
    ''' </summary>
    Private Sub ButtonChangeComponentData_Click(sender As Object, e As EventArgs) Handles ButtonChangeComponentData.Click

        If ListViewComponentExceptions.SelectedItems.Count < 1 Then
            ToolStripStatusLabel1.Text = "Ready"
            Exit Sub
        End If

        With ListViewComponentExceptions

            For Each LVI As ListViewItem In .SelectedItems

                With LVI
                    LVI.UseItemStyleForSubItems = False 'let individual colors show
                    Try

                        .SubItems(siComponent.Materials).Text = ComboBoxMaterialsConverted.Text
                        .SubItems(siComponent.Materials).ForeColor = Color.Green

                        Dim templateComponent As Object = LVI.Tag
                        ' Writes the row's Name cell back onto the object. Unlike the point
                        ' handler, everything here sits inside the Try, so a failure stops only
                        ' the current row.
                        templateComponent.name = .SubItems(siComponent.Name).Text

                        ' Rows whose end condition cell holds the EndConditionNotDefined resource
                        ' text are left alone. Otherwise only the first EndConditionTarget entry
                        ' (index 0) gets the new target name.
                        If .SubItems(siComponent.StyleConstraints).Text <> My.Resources.EndConditionNotDefined Then
                            .SubItems(siComponent.StyleConstraints).Text = ComboBoxEndConditionTargetConverted.Text
                            .SubItems(siComponent.StyleConstraints).ForeColor = Color.Green
                            templateComponent.EndConditionTarget(0).targetName = .SubItems(siComponent.StyleConstraints).Text
                        End If

                        ' The material is set on the object last, so if the end condition update
                        ' throws, the row shows the new material but the object keeps its old one.
                        templateComponent.material = .SubItems(siComponent.Materials).Text

                    Catch ex As Exception
                        ToolStripStatusLabel1.Text = "Failed to update Component Style and/or Materials."
                        AppProperties.Add2Log("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
                    End Try


                End With

            Next

        End With

    End Sub

    ''' <summary>
    ''' Copies the selected original and converted target names into every selected alignment
    ''' exception row and sets the converted name as the Style of the Cogo.HorizontalAlignment in
    ''' each row's Tag.
    ''' </summary>
    Private Sub ButtonChangeAlignmentData_Click(sender As Object, e As EventArgs) Handles ButtonChangeAlignmentDataExceptions.Click

        With ListViewMISAVANExceptions

            Dim ComboBoxPELTELINOriginal As ComboBox = ComboBoxTargetNamesOriginalExceptions
            Dim ComboBoxPELTELINConverted As ComboBox = ComboBoxTargetNamesConvertedExceptions

            If .SelectedItems.Count < 1 Then
                ToolStripStatusLabel1.Text = "Ready"
                Exit Sub
            End If

            ' A blank converted name stops the whole operation before any row changes. A blank
            ' original name is allowed and shown as "na".
            If Trim(ComboBoxPELTELINConverted.Text) = "" Then
                ToolStripStatusLabel1.Text = "Invalid selection for target FDOTSS3 alignment style."
                Exit Sub
            End If

            For Each LVI As ListViewItem In .SelectedItems

                If Trim(ComboBoxPELTELINOriginal.Text) = "" Then
                    LVI.SubItems(siTarget.FDOTSS2TargetName).Text = "na"
                Else
                    LVI.SubItems(siTarget.FDOTSS2TargetName).Text = ComboBoxPELTELINOriginal.Text
                End If

                LVI.SubItems(siTarget.FDOTSS3TargetName).Text = ComboBoxPELTELINConverted.Text

                'changes FDOTSS2 alignment to FDOTSS3 alignment style
                Dim IRDALGObject As Cogo.HorizontalAlignment
                ' TryCast yields Nothing when Tag is missing or holds another type, which leads to
                ' the "not available" message instead of an exception.
                IRDALGObject = TryCast(LVI.Tag, Cogo.HorizontalAlignment)

                If Not IRDALGObject Is Nothing Then
                    Try
                        'set style to value attribute of alignment
                        IRDALGObject.Style = ComboBoxPELTELINConverted.Text
                        ' The status label is overwritten for each row, so after a multi-row
                        ' change it shows only the last row's result.
                        ToolStripStatusLabel1.Text = "Alignment style for " & IRDALGObject.Name & " changed to " & IRDALGObject.Style
                    Catch ex As Exception
                        ToolStripStatusLabel1.Text = "Failed to update style for alignment, " & IRDALGObject.Name & ". Reason: " & ex.Message
                        AppProperties.Add2Log("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
                    End Try
                Else
                    ToolStripStatusLabel1.Text = "Failed to update style for alignment. Alignment data not available."
                End If

            Next

        End With

    End Sub

    ''' <summary>
    ''' Disables the clicked button so it cannot be pressed again, and raises the same
    ''' StopProcessing flag that FormClosing sets during a run.
    ''' </summary>
    Private Sub ToolStripDropDownButtonCancel_Click(sender As Object, e As EventArgs) Handles ButtonCancelInputProcessing.Click

        CType(sender, Button).Enabled = False
        AppProperties.StopProcessing = True

    End Sub

    ''' <summary>
    ''' Syncs the two target name combos to the first selected alignment row, so the Change button
    ''' starts from that row's current mapping.
    ''' </summary>
    Private Sub ListView_Alignments_MISAVAN_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ListViewMISAVANExceptions.SelectedIndexChanged

        Dim RuleOriginalCombo As ComboBox
        Dim RuleConvertedCombo As ComboBox
        Dim FieldValue As String

        With CType(sender, ListView)

            If .SelectedItems.Count < 1 Then Exit Sub

            Try

                RuleOriginalCombo = ComboBoxTargetNamesOriginalExceptions
                RuleConvertedCombo = ComboBoxTargetNamesConvertedExceptions

                Dim idx As Integer

                ' Both combos are reset to their first entry before matching. If a combo is empty
                ' this throws, and the catch shows the message in the status bar.
                RuleOriginalCombo.SelectedIndex = 0
                RuleConvertedCombo.SelectedIndex = 0

                With .SelectedItems(0)
                    FieldValue = .SubItems(siTarget.FDOTSS2TargetName).Text
                    idx = RuleOriginalCombo.Items.IndexOf(FieldValue)

                    ' With no match (-1), the first entry stays selected. The converted combo is
                    ' matched only when the original value matched.
                    If idx >= 0 Then
                        RuleOriginalCombo.SelectedIndex = idx
                        FieldValue = .SubItems(siTarget.FDOTSS3TargetName).Text
                        idx = RuleConvertedCombo.Items.IndexOf(FieldValue)
                        ' Because the combo was already preset to 0, testing idx > 0 instead of >=
                        ' 0 gives the same result for a match at the first position.
                        If idx > 0 Then
                            RuleConvertedCombo.SelectedIndex = idx
                        End If
                    End If

                End With

            Catch ex As Exception
                ToolStripStatusLabel1.Text = ex.Message
                AppProperties.Add2Log("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
            End Try
        End With

    End Sub


End Class
