' Loads an input file chosen by the user, converts style names through ConversionRules, and writes
' the result back out, keeping all state in module-level fields shared with the form.
' OpenInputFile fills the input and output text boxes and then branches on
' AppProperties.ProcessingType. The alignment path is LoadAlignmentFile, then LoadAlignments,
' which edits styles in AlignmentProject in memory until SaveProjectMISAVAN writes it. The IRD/ITL
' path is LoadInRoadsData, then ConvertIRDITL, with SaveInRoadsData writing the result. Each load
' and save calls AppProperties.SaveSHAData on the loaded object. Failures are passed to Add2Log
' and are not rethrown.
Imports System.IO, System.Reflection, System.Security.Cryptography
Imports DocumentFormat.OpenXml.Office2010.Excel
Imports Bentley.InRoads
Imports Bentley.InRoads.Sdk
Imports Bentley.InRoads.Sdk.Geometry
Imports Bentley.InRoads.Sdk.File
Imports Bentley.InRoads.Sdk.Cogo
Imports Bentley.InRoads.Sdk.Geometry.Horizontal
Imports Bentley.InRoads.Sdk.Geometry.Vertical
Imports Bentley.MicroStation.Windows.Helper
Imports Bentley.Interop.MicroStationDGN
Imports Bentley.MicroStation.InteropServices.Events
Imports Bentley.MicroStation
Imports Bentley.MicroStation.InteropServices
Imports Bentley

Module moduleMain
    Public Enum siTarget
        AlignmentName
        FDOTSS2TargetName
        FDOTSS3TargetName
    End Enum
    Public Enum emSettings
        SOFTWARE_ROOT
        STANDARDS_FILE
    End Enum

    ''' <summary>
    ''' WithEvents is what lets ErrorLogUpdated_Event below subscribe to this object with Handles.
    ''' </summary>
    Public WithEvents AppProperties As classAppProperties   '// classAppProperties with events for class properties
    ''' <summary>
    ''' Stays Nothing until LoadAlignmentFile succeeds; LoadAlignments and SaveProjectMISAVAN both
    ''' dereference it.
    ''' </summary>
    Public AlignmentProject As Bentley.InRoads.Sdk.Cogo.Project = Nothing  '// In-memory project for alignments
    Public InRoadsData As InRoads = Nothing  '// In-memory IRD/ITL data
    Public ConversionRules As classConversionRules

    ''' <summary>
    ''' ReLoad only changes the wording of the status message. The list views are cleared before
    ''' loading, so a failed load leaves them empty.
    ''' </summary>
    Sub LoadAlignmentFile(Optional ByVal ReLoad As Boolean = False)
        Try
            With AppProperties.Form
                '// Clear the list of moduleconversion profiles
                .ListViewAlignments.Items.Clear()

                '// Clear any errors
                .ListViewMISAVANExceptions.Items.Clear()
            End With
            ' Dropped first so that a failed load cannot leave the previous project in place to be
            ' saved.
            AlignmentProject = Nothing

            '// Fetch a References to the geometry for the projectCollections
            AlignmentProject = Bentley.InRoads.Sdk.SdkManager.Projects.LoadGeometryFile(AppProperties.Form.TextBoxInput.Text, 1, 0)
            AppProperties.SaveSHAData(AlignmentProject)

            '// Add the profile information into our list for display
            LoadAlignments()

            ' The success message is written only when no errors were counted; otherwise the
            ' status bar keeps its earlier text.
            If AppProperties.Errors = 0 Then
                If ReLoad Then
                    AppProperties.Form.ToolStripStatusLabel1.Text = "Alignments re-loaded from " & AppProperties.Form.TextBoxInput.Text & ". Conversion complete. Save or Save As, when ready."
                Else
                    AppProperties.Form.ToolStripStatusLabel1.Text = "Alignments loaded from " & AppProperties.Form.TextBoxInput.Text & ". Conversion complete. Save or Save As, when ready."
                End If
            End If
        Catch ex As Exception
            ' This also catches a failure from LoadAlignments, which has no outer Try around its
            ' loop.
            AppProperties.Add2Log("Exception in: " & MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message)
        End Try
    End Sub

    '//Read Alignment File Project and Assign New Style (Target Name) 
    Sub LoadAlignments()
        ' Each alignment becomes a three-column row (name, original style, target name), and its
        ' Tag holds the live HorizontalAlignment object so later edits reach the project.
        Dim item As ListViewItem
        Dim name As String
        Dim targetName As classConversionRules.classDefaultTargetName

        For Each hAlign As Bentley.InRoads.Sdk.Cogo.HorizontalAlignment In AlignmentProject.HorizontalAlignments
            ' The Try sits inside the loop, so one bad alignment is logged and the remaining ones
            ' are still processed.
            Try
                'New Alignment list view item name
                item = New ListViewItem(hAlign.Name)
                name = hAlign.Style

                'add original style name as subitem
                item.SubItems.Add(name)

                'get target style name(siTarget=?) from ConversionRules structure
                targetName = ConversionRules.getDefaultTargetName(name)

                'If Returns Nothing then...
                If (targetName Is Nothing) Then
                    ' An unmatched style keeps a placeholder in the target column so the row still
                    ' has three columns.
                    item.SubItems.Add(My.Resources.StyleNotFound)
                Else
                    item.SubItems.Add(targetName.FDOTSS3TargetName)
                End If

                ' Runs only for matched alignments, so an alignment without a rule keeps its
                ' original style. Nothing reaches disk until
                ' SaveProjectMISAVAN.
                If (Not targetName Is Nothing) Then
                    ' Reads the target back from column 2, which holds
                    ' targetName.FDOTSS3TargetName for a matched alignment.
                    hAlign.Style = item.SubItems(siTarget.FDOTSS3TargetName).Text
                End If

                item.Tag = hAlign
                ' Matched alignments go to the conversion list and unmatched ones to the exception
                ' list, so each alignment appears in exactly one of the two.
                If (Not targetName Is Nothing) Then
                    AppProperties.Form.ListViewAlignments.Items.Add(item)
                Else
                    AppProperties.Form.ListViewMISAVANExceptions.Items.Add(item)
                End If
            Catch ex As Exception
                AppProperties.Add2Log("Exception in: " & MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message)
            End Try
        Next
    End Sub

    'Return False if user cancels the SaveASDialog 
    Function SaveProjectMISAVAN(Optional ByVal fname As String = "") As Boolean
        ' Returns False on a cancelled dialog or a failed save, and True only after Save and
        ' SaveSHAData both complete.
        SaveProjectMISAVAN = False

        'show the save as dialog
        If (fname = "") Then
            With AppProperties.Form.SaveFileDialogMISAVAN
                'set initial filename
                If (AppProperties.Form.TextBoxOutput.Text <> "") Then
                    ' Path parsing can throw on malformed text, and that only costs the dialog its
                    ' prefill, so the error is ignored.
                    Try
                        .FileName = Path.GetFileName(AppProperties.Form.TextBoxOutput.Text)
                        .InitialDirectory = Path.GetDirectoryName(AppProperties.Form.TextBoxOutput.Text)
                    Catch
                    End Try
                End If

                If .ShowDialog <> System.Windows.Forms.DialogResult.OK Then
                    Return SaveProjectMISAVAN
                End If
                fname = .FileName
            End With
        End If

        'save the file 
        Try
            AlignmentProject.Save(fname)
            AppProperties.SaveSHAData(AlignmentProject)
            AppProperties.Form.ToolStripStatusLabel1.Text = "Alignment data saved to, " & fname & "."

            'indicate success
            SaveProjectMISAVAN = True
        Catch ex As Exception
            AppProperties.Add2Log("Exception in: " & MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Picking a file also proposes an output name. For example, C:\work\road.alg becomes
    ''' C:\work\road-New.alg.
    ''' </summary>
    Sub OpenInputFile()
        With AppProperties.Form.OpenFileDialogInput

            'set initial filename
            If Not (AppProperties.Form.TextBoxInput.Text = "") Then
                Try
                    .FileName = Path.GetFileName(AppProperties.Form.TextBoxInput.Text)
                    .InitialDirectory = Path.GetDirectoryName(AppProperties.Form.TextBoxInput.Text)
                Catch
                End Try
            End If

            If (.ShowDialog = System.Windows.Forms.DialogResult.OK) Then
                AppProperties.Form.TextBoxInput.Text = .FileName
                AppProperties.Form.TextBoxOutput.Text = Path.Combine(Path.GetDirectoryName(.FileName), Path.GetFileNameWithoutExtension(.FileName) & "-New" & Path.GetExtension(.FileName))
                ' Only .itl inputs are added to the library list, and the extension is lower-cased
                ' so .ITL also matches.
                Try 'to add library only if input is ITL 
                    If Path.GetExtension(AppProperties.Form.TextBoxInput.Text).ToLower = ".itl" Then
                        AppProperties.Form.ListBoxLibraryFileList.Items.Add(.FileName)
                    End If
                Catch
                End Try

                ' A processing type other than MISAVAN or IRDITL loads nothing and logs nothing.
                If AppProperties.Activate(False) Then
                    If AppProperties.ProcessingType = classAppProperties.PType.MISAVAN Then
                        LoadAlignmentFile(False) 'load alignment project  
                    ElseIf AppProperties.ProcessingType = classAppProperties.PType.IRDITL Then
                        LoadInRoadsData() 'InRoadsData IRD  
                    End If
                Else
                    AppProperties.Add2Log("Missing or invalid file or invalid file type.")
                End If
            End If
        End With
    End Sub
#Region "IRD-ITL"
    ''' <summary>
    ''' The three exception lists are cleared before reading so rows from an earlier file do not mix
    ''' with the new one.
    ''' </summary>
    Private Sub LoadInRoadsData()
        Try
            With AppProperties.Form
                '// Clear the list of feature rules and color settings
                .ListViewChangeList.Items.Clear()

                '// Clear any point exceptions
                .ListViewPointExceptions.Items.Clear()

                '// Clear any pline exceptions
                .ListViewComponentExceptions.Items.Clear()
            End With

            InRoadsData = New InRoads

            ' Read's return value replaces the fresh instance. A Nothing result skips the status
            ' message, the hash and the conversion without logging anything.
            InRoadsData = InRoadsData.Read(AppProperties.Form.TextBoxInput.Text)

            If Not InRoadsData Is Nothing Then
                AppProperties.Form.ToolStripStatusLabel1.Text = AppProperties.Form.TextBoxInput.Text & " loaded."
                AppProperties.SaveSHAData(InRoadsData)
                ConvertIRDITL(False)
            End If
        Catch ex As Exception
            AppProperties.Add2Log("Exception in: " & MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Same contract as SaveProjectMISAVAN, except that this one also stores the chosen path back
    ''' into TextBoxOutput.
    ''' </summary>
    Function SaveInRoadsData(Optional ByVal fname As String = "") As Boolean
        SaveInRoadsData = False

        'show the save as dialog
        If (fname = "") Then
            With AppProperties.Form.SaveFileDialogOutput
                'set initial filename
                If (AppProperties.Form.TextBoxOutput.Text <> "") Then
                    Try
                        .FileName = Path.GetFileName(AppProperties.Form.TextBoxOutput.Text)
                        .InitialDirectory = Path.GetDirectoryName(AppProperties.Form.TextBoxOutput.Text)
                        ' The DefaultExt setter drops a leading dot, so an output of road.ird
                        ' yields "ird" and selects filter 1. Any other extension, such as .itl,
                        ' selects filter 2.
                        .DefaultExt = Path.GetExtension(AppProperties.Form.TextBoxOutput.Text)
                        If .DefaultExt.ToLower = "ird" Then
                            .FilterIndex = 1
                        Else
                            .FilterIndex = 2
                        End If
                    Catch
                    End Try
                End If

                If .ShowDialog <> System.Windows.Forms.DialogResult.OK Then
                    Return SaveInRoadsData
                End If
                fname = .FileName
            End With
        End If

        'save the file
        Try
            InRoadsData.Write(fname)

            AppProperties.SaveSHAData(InRoadsData)
            AppProperties.Form.TextBoxOutput.Text = fname
            AppProperties.Form.ToolStripStatusLabel1.Text = "Converted XML output saved to " & fname

            'indicate success
            SaveInRoadsData = True
        Catch ex As Exception
            AppProperties.Add2Log("Exception in: " & MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Reloaded only changes the wording of the message.
    ''' </summary>
    Sub ConvertIRDITL(Optional ByVal Reloaded As Boolean = False)
        Dim Msg As String
        Try
            With AppProperties.Form
                ' Turning Spring off and forcing Refresh and DoEvents lets the processing message
                ' paint before the long ProcessDataIRDITL call blocks the UI thread.
                .ToolStripStatusLabel1.Text = My.Resources.ProcessingStatus
                .ToolStripStatusLabel1.Spring = False
                .Refresh()
            End With
            System.Windows.Forms.Application.DoEvents()
            ProcessDataIRDITL(AppProperties.Form.TextBoxInput.Text)

            If AppProperties.Errors = 0 Then
                ' The file type is derived for the message; for example, an extension of ".ird"
                ' becomes "IRD".
                Msg = Path.GetExtension(AppProperties.Form.TextBoxInput.Text)
                Msg = Trim(Msg).ToUpper
                Msg = Msg.Replace(".", "")
                If Reloaded Then
                    AppProperties.Form.ToolStripStatusLabel1.Text = Msg & " data re-loaded from " & AppProperties.Form.TextBoxInput.Text & ". Conversion complete. Save or Save As, when ready."
                Else
                    AppProperties.Form.ToolStripStatusLabel1.Text = Msg & " data loaded from " & AppProperties.Form.TextBoxInput.Text & ". Conversion complete. Save or Save As, when ready."
                End If
            End If
        Catch ex As Exception
            AppProperties.Add2Log("Exception in: " & MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message)
        End Try
        ' This sits after the Catch, so Spring is restored whether or not processing threw.
        AppProperties.Form.ToolStripStatusLabel1.Spring = True
    End Sub

#End Region

#Region "New error event handler"
    ''' <summary>
    ''' Every log entry reveals the error display, and DoEvents repaints it right away even while a
    ''' long conversion is running.
    ''' </summary>
    Private Sub ErrorLogUpdated_Event(ByVal errMessage As String) Handles AppProperties.ErrorLogUpdated
        AppProperties.ShowErrors(True)
        System.Windows.Forms.Application.DoEvents()
    End Sub
#End Region

End Module
