' Registers AutoCAD commands and document events that check drawings against layer standards and
' report how compliant each one is. Every path ends in ScanDBObjects: QCQuick and QCCheck scan the
' current drawing, the document-close handler runs QCQuick as a document closes, and QCProject and
' QCBatch pass a file list to ProcessFiles, which scans each file and collects results keyed by
' path. ScanDBObjects walks each layout through scanBlockTableRecord and CheckObjects, which
' explode block references and test each entity's layer, colour, weight and linetype against the
' level list and any CSV exceptions, then turns the counts into a percentage. Single-file results
' go to a message box, a timed popup or a grid form, and batch results go to BuildReport. Shared
' fields carry state between calls: validRuleFile must be True before QCQuick will scan, and
' scanningCanceled tells the batch commands whether to skip the report.
Imports System.IO
Imports System.Text.RegularExpressions
Imports System.Windows.Forms
Imports System.Drawing
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.EditorInput

Imports PELTELIN.CADD.Standards.Core.Xml.Serialization
Imports PELTELIN.CADD.Standards.Core.Xml.Data
Imports PELTELIN.CADD.Standards.Core
Imports PELTELIN.CADD.Common.Core
Imports PELTELIN.CADD.Standards.Core.Domain

''' <summary>
''' AutoCAD calls Initialize when this assembly loads and Terminate when it unloads, through
''' IExtensionApplication; methods marked CommandMethod become commands, and the instance
''' (non-Shared) ones run on an instance AutoCAD creates for them.
''' </summary>
Public Class QCInspector
    Implements Autodesk.AutoCAD.Runtime.IExtensionApplication
    ''' <summary>
    ''' Cap on rule exceptions. loadExceptions stops adding once the list holds more than this many,
    ''' and exceptionOverides compares only the first this-many entries, so a long exception file
    ''' cannot slow every entity check.
    ''' </summary>
    Public Const maxExceptions As Integer = 10

    ''' <summary>
    ''' Screen location given to the progress form in ProcessFiles.
    ''' </summary>
    Public Shared dlgPt As Point
    Public Shared checkClosingFile As Boolean
    Public Shared EnvironmentVersion As String
    ''' <summary>
    ''' Read from the ini file in Initialize as seconds, then multiplied by 1000 so it can be passed
    ''' straight to Thread.Sleep in showClosingResults; an ini value of 0 turns off the close-time
    ''' scan instead.
    ''' </summary>
    Public Shared CloseDialogTime As Integer
    ''' <summary>
    ''' Both XML data fields are filled by Initialize from the lookup and standards files, only when
    ''' both files exist.
    ''' </summary>
    Public Shared stdsLookupXMLData As CADDStandardsLookupXmlData
    Public Shared stdsXMLData As CADDStandardsXmlData
    ''' <summary>
    ''' When True, docBeginDocClose does nothing; StopQC or a CloseDialogTime of 0 sets it, and
    ''' StartQC clears it.
    ''' </summary>
    Public Shared suppressFileCloseCheck As Boolean = False

    ''' <summary>
    ''' QCActive resets this to "current" when no project year file is found or the standards file
    ''' is absent.
    ''' </summary>
    Public Shared QCYear As String = "current"
    ''' <summary>
    ''' Set by ProcessFiles when the user cancels from the progress form; QCProject and QCActive
    ''' skip BuildReport while it is True. ProcessFiles clears it at the start of each run.
    ''' </summary>
    Public Shared scanningCanceled As Boolean = False

    ''' <summary>
    ''' QCQuick refuses to scan unless this is True. Initialize, docBecameCurrent and QCActive set
    ''' it when both standards XML files are found; nothing in this class sets it back to False.
    ''' </summary>
    Public Shared validRuleFile As Boolean = False

    ''' <summary>
    ''' Compliance threshold used by the text report and the grid form: with 90, a file at 90% or
    ''' more passes and 89% or less fails. The HTML report uses its own 95 and 80 colour thresholds.
    ''' </summary>
    Public Shared passFailPercentage As Integer = 90

    ''' <summary>
    ''' Scans every drawing under a chosen project folder without per-entity detail and writes the
    ''' report into the folder's _meta_info subfolder. A folder without _meta_info is rejected,
    ''' which is how a project folder is recognised.
    ''' </summary>
    <CommandMethod("QCProject", CommandFlags.Modal)>
    Public Shared Sub QCProject()
        Dim response As DialogResult
        Dim folder As String = String.Empty
        Dim fullrecursivelist As New List(Of String)
        Dim progressvalue As Integer
        Dim frmObj As frmSelectProject = New frmSelectProject()
        response = frmObj.ShowDialog()
        ' The selected folder decides the path, not the dialog result; when no folder was chosen,
        ' only a Cancel result closes the form explicitly.
        If String.IsNullOrEmpty(frmObj.selectedFolder) = False Then
            folder = frmObj.selectedFolder
            If System.IO.Directory.Exists(folder) Then

                If System.IO.Directory.Exists(folder + "\_meta_info") Then
                    progressvalue = 1
                    ' AllDirectories includes every nested subfolder, so drawings in any
                    ' discipline folder below the project are scanned.
                    For Each newfile As String In System.IO.Directory.EnumerateFiles(folder, "*.dwg", System.IO.SearchOption.AllDirectories)
                        fullrecursivelist.Add(newfile)
                    Next
                    If fullrecursivelist.Count > 0 Then
                        ' The wait cursor covers both scanning and report writing and is restored
                        ' after BuildReport returns.
                        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
                        Dim projectResults As Dictionary(Of String, clsFileError) = New Dictionary(Of String, clsFileError)
                        Dim detailedEntityErrors As Dictionary(Of String, clsEntityErrorList) = New Dictionary(Of String, clsEntityErrorList)
                        If Not (fullrecursivelist Is Nothing) Then
                            ' With detailedReport False, ScanDBObjects uses the real folder check
                            ' as a gate, so misplaced files are reported as folder failures
                            ' without being scanned.
                            ProcessFiles(fullrecursivelist, projectResults, detailedEntityErrors, False)
                            If scanningCanceled = False Then
                                ' Runs only if the user did not cancel in ProcessFiles, so a
                                ' cancelled scan writes no partial report.
                                BuildReport(folder + "\_meta_info\ProjectQCReport-Autodesk.txt", projectResults, detailedEntityErrors, False)
                            End If
                        End If
                        System.Windows.Forms.Cursor.Current = Cursors.Default
                    Else
                        MessageBox.Show("No dwg files found in selected project")
                    End If
                Else
                    MessageBox.Show("The selected folder is not a valid project folder: no _meta_info folder detected")
                End If
            End If
        Else
            If response = DialogResult.Cancel Then
                frmObj.Close()
                Exit Sub
            End If
        End If
    End Sub

    ''' <summary>
    ''' Loops on the folder-picker dialog until a report file name is settled and at least one file
    ''' is selected, or until the dialog is closed without OK. Each successful pass scans the listed
    ''' files, in detail when the checkbox is ticked, and writes the report; a bad report name or an
    ''' empty list shows the dialog again.
    ''' </summary>
    <CommandMethod("QCBatch", CommandFlags.Session)>
    Public Sub QCActive()
        Dim frmObj As frmFolderPicker = New frmFolderPicker()
        Dim detailed As Boolean = False
        Dim format As String
        Dim modelname As String
        Dim isGood As Boolean = False
        Dim filelist As List(Of String)
        While isGood = False

            Dim activedoc As Autodesk.AutoCAD.ApplicationServices.Document
            ' The dialog starts in the folder of the document that owns the working database. A
            ' document whose name has no backslash has no saved path, so the common desktop folder
            ' is used instead.
            activedoc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
            Dim filename As String = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.GetDocument(HostApplicationServices.WorkingDatabase).Name
            If activedoc.Name.Contains("\") = False Then
                filename = Environment.GetFolderPath(Environment.SpecialFolder.CommonDesktopDirectory)
            End If

            ' DirectoryName drops the last path part: for a drawing that gives its folder, and for
            ' the desktop path it gives the desktop's parent folder.
            Dim destfileinfo As IO.FileInfo = New IO.FileInfo(filename)
            filename = destfileinfo.DirectoryName
            frmObj.txtFolder.Text = filename

            frmObj.listFiles()

            frmObj.Refresh()
            ' The title carries the assembly version returned by getQuadaTec.
            frmObj.Text = "QC Batch (v" + getQuadaTec() + ")"
            frmObj.ShowDialog()

            If frmObj.DialogResult = DialogResult.OK Then

                ' Returns the first line of <folder>\data\qcyear.txt, or an empty string when that
                ' file or folder is missing.
                Dim xlsfolder As String = returnQCYear(frmObj.txtFolder.Text, True)
                format = xlsfolder
                ' When a project year is found and differs from QCYear, the standards paths are
                ' rebuilt from this assembly's location and validRuleFile is set if both files
                ' exist; modelname is only a local. With no year found, QCYear reverts to
                ' "current".
                If format <> "" AndAlso QCYear.ToLower <> format Then
                    Dim LibraryFileName As String = System.Reflection.Assembly.GetExecutingAssembly.Location()
                    ' The standards root is the lowercased assembly path with the plugin subpath
                    ' removed; standardsData is appended to whatever remains.
                    Dim stdsFilePath As String = LibraryFileName.ToLower.Replace("apps\ustnqcinspector\ustnqcinspector.dll", String.Empty) + "standardsData\CADDStandards.xml"
                    Dim stdsFileLookupPath As String = LibraryFileName.ToLower.Replace("apps\ustnqcinspector\ustnqcinspector.dll", String.Empty) + "standardsData\CADDStandardsLookup.xml"


                    Dim file1 As New FileInfo(stdsFilePath)
                    Dim file2 As New FileInfo(stdsFileLookupPath)
                    Try
                        If file1.Exists AndAlso file2.Exists Then
                            validRuleFile = True

                        End If
                    Catch ex As Autodesk.AutoCAD.Runtime.Exception
                        MessageBox.Show("Standards xml data files cannot be found")
                    End Try
                    Dim file As New FileInfo(stdsFilePath)
                    If file.Exists Then
                        modelname = format
                        If format.ToLower = "current" Then
                            modelname = ""
                        End If
                    Else
                        QCYear = "current"
                    End If
                ElseIf format = "" Then
                    QCYear = "current"
                End If
                If frmObj.cbDetailedReport.Checked = True Then
                    detailed = True
                Else
                    detailed = False
                End If
                ' Returns the full report path, or an empty string when the name is invalid or the
                ' overwrite prompt is cancelled, which keeps the loop going.
                Dim xlsfilename As String = goodReportFilename(frmObj.txtReportName.Text, frmObj.txtFolder.Text)
                If xlsfilename <> "" Then
                    isGood = True
                    filelist = New List(Of String)

                    If frmObj.lbFilesToProcess.Items.Count > 0 Then
                        ' The list box items are the file paths to scan, copied in display order.
                        For Each item As String In frmObj.lbFilesToProcess.Items
                            filelist.Add(item)
                        Next
                        Dim projectResults As Dictionary(Of String, clsFileError) = New Dictionary(Of String, clsFileError)
                        Dim detailedEntityErrors As Dictionary(Of String, clsEntityErrorList) = New Dictionary(Of String, clsEntityErrorList)
                        If Not (filelist Is Nothing) Then
                            ProcessFiles(filelist, projectResults, detailedEntityErrors, detailed)
                            If scanningCanceled = False Then
                                BuildReport(xlsfilename, projectResults, detailedEntityErrors, detailed)
                            End If
                        End If
                    Else
                        ' isGood goes back to False so the dialog is shown again instead of ending
                        ' the command.
                        MsgBox("No files are selected to process", MsgBoxStyle.Information)
                        isGood = False
                    End If
                Else
                    isGood = False
                End If


            Else

                ' Any result other than OK ends the loop and releases the form; the OK paths keep
                ' the same form for the next pass.
                frmObj.Close()
                frmObj.Dispose()
                isGood = True
            End If
        End While
    End Sub

    ''' <summary>
    ''' Turns the report name typed in the dialog into a full path. An empty name defaults to
    ''' QCInspectorReport-Autodesk.txt in the folder's eng_data subfolder when it exists, otherwise
    ''' in the folder itself; a non-empty name is resolved by FileInfo, so a relative name is taken
    ''' relative to the process's current directory. The result goes through checkForOverwrite, so
    ''' an existing file needs the user's consent.
    ''' </summary>
    Private Function goodReportFilename(ByVal filename As String, ByVal folder As String) As String


        Dim newFilename As String = ""
        Dim destfileinfo As FileInfo
        If filename = "" Then

            'default the file name if empty

            Dim destDirInfo As DirectoryInfo = New DirectoryInfo(folder + "\eng_data")

            If destDirInfo.Exists Then
                destfileinfo = New FileInfo(destDirInfo.FullName + "\QCInspectorReport-Autodesk.txt")
            Else
                destfileinfo = New FileInfo(folder + "\QCInspectorReport-Autodesk.txt")
            End If
        Else
            Try
                destfileinfo = New FileInfo(filename)
            Catch e As ArgumentException

                ' Only an ArgumentException from FileInfo, such as illegal path characters, is
                ' reported here; the empty return keeps QCActive's dialog loop running.
                MsgBox(filename + ": is invalid" + Chr(10) + "Enter a valid filename", MsgBoxStyle.Critical)
                Return ""

            End Try
        End If
        newFilename = destfileinfo.FullName
        Return checkForOverwrite(newFilename)
    End Function
    ''' <summary>
    ''' Returns the path to write, or an empty string on Cancel. Yes keeps the existing name so it
    ''' is overwritten; No appends the first free number before the extension, e.g. with report.txt
    ''' and report1.txt present it returns report2.txt.
    ''' </summary>
    Private Function checkForOverwrite(ByVal filename As String) As String

        Dim fileinfo As New FileInfo(filename)
        If fileinfo.Exists Then
            Dim response As MsgBoxResult = MsgBox(filename + " already exists." + Chr(10) + "Do you want to replace it? (Yes)" + Chr(10) + "Increment filename (No)", MsgBoxStyle.YesNoCancel)
            If response = MsgBoxResult.Yes Then

                Return filename
            ElseIf response = MsgBoxResult.No Then
                Dim goodfile As Boolean = False
                Dim i As Integer = 1

                While goodfile = False
                    ' The extension is removed by string replacement on the full path, then the
                    ' counter and the extension are put back.
                    Dim newfilename As String = fileinfo.FullName.Replace(fileinfo.Extension, "")
                    Dim newdestfileinfo As New FileInfo(newfilename + i.ToString + fileinfo.Extension)
                    If newdestfileinfo.Exists Then
                        i = i + 1
                    Else
                        filename = newdestfileinfo.FullName
                        Return filename
                    End If
                End While

            Else

                Return ""
            End If
        Else

            Return filename
        End If
        Return ""
    End Function


    ''' <summary>
    ''' Diagnostic command showing the active database's original file name, its current file name
    ''' and the document name the other commands use.
    ''' </summary>
    <CommandMethod("QCFilename")>
    Public Shared Sub QCFilename()

        MsgBox("Original Filename: " + Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Database.OriginalFileName + Chr(10) + "Filename: " + Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Database.Filename + Chr(10) + "Autodesk Way: " + Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.GetDocument(HostApplicationServices.WorkingDatabase).Name, MsgBoxStyle.ApplicationModal)

    End Sub


    ''' <summary>
    ''' Scans the current drawing non-interactively: filealreadyactive makes ScanDBObjects use the
    ''' active document's database instead of reading the file from disk, and the result appears in
    ''' the timed popup rather than a grid.
    ''' </summary>
    <CommandMethod("QCCheck")>
    Public Shared Sub QCCheck()

        Dim activefile As String = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.GetDocument(HostApplicationServices.WorkingDatabase).Name

        QCQuick(activefile, False, True, True)

    End Sub
    ''' <summary>
    ''' Interactive scan of the current drawing: detail is on, the matching document is made active,
    ''' and a result below 100% opens the grid form listing each offending entity.
    ''' </summary>
    <CommandMethod("QCQuick")>
    Public Shared Sub QCQuick()
        Dim activefile As String = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.GetDocument(HostApplicationServices.WorkingDatabase).Name
        QCQuick(activefile, True, True)
    End Sub
    ''' <summary>
    ''' Runs one scan and reports it by message box when interactive or by timed popup otherwise;
    ''' nothing is scanned unless validRuleFile is True. The result is examined in order: unmatched
    ''' file name, wrong folder, full compliance, then partial compliance, which opens the grid only
    ''' in interactive mode.
    ''' </summary>
    Public Shared Sub QCQuick(ByVal filename As String, ByVal interactive As Boolean, ByVal showStatus As Boolean, Optional ByVal filealreadyactive As Boolean = False)


        If validRuleFile = True Then
            Dim resultsmessage As String = ""
            Dim ListIndex As Integer = 2
            Dim detailedEntityErrors As Dictionary(Of String, clsEntityErrorList) = New Dictionary(Of String, clsEntityErrorList)

            If interactive Then
                Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Editor.WriteMessage("QC Scanning File" + vbCrLf)
            End If
            Dim fileResults As clsFileError
            Dim detail As Boolean = False

            ' Interactive runs always ask for detail, which in ScanDBObjects lets the scan go
            ' ahead even for a misplaced file and records the folder result in
            ' isFileInCorrectFolderDetail instead.
            If interactive Then detail = True
            fileResults = ScanDBObjects(filename, detailedEntityErrors, detail, interactive, showStatus, filealreadyactive)
            'File results build datagrid although not really a project, using project interface

            If fileResults Is Nothing = False Then
                ' A Nothing result, which ScanDBObjects returns when the rule name is empty yet
                ' the location gate passes, produces no message at all.
                If fileResults.inValidFilename Then

                    resultsmessage = "Invalid filename: " + filename + " encountered." + Chr(10) + Chr(10) + "No matching rule file"
                    If interactive Then

                        MsgBox(resultsmessage, MsgBoxStyle.Critical)
                    Else
                        showClosingResults(resultsmessage, SystemIcons.Error, CloseDialogTime)
                    End If
                Else
                    ' isFileInCorrectFolder is set to False only by ScanDBObjects' misplaced-file
                    ' branch; every other result keeps the initial value from clsFileError.
                    If fileResults.inValidFilename = False AndAlso fileResults.isFileInCorrectFolder = False Then
                        'file not located in correct folder
                        resultsmessage = "File not located in proper discipline folder: " + Chr(10) + filename
                        If interactive Then

                            MsgBox(resultsmessage, MsgBoxStyle.Critical)
                        Else
                            showClosingResults(resultsmessage, SystemIcons.Error, CloseDialogTime)
                        End If
                    Else


                        ' 100% comes both from a file with no errors and from one whose errors
                        ' were found while no entities were counted.
                        If fileResults.percent = 100 Then
                            ' In detail mode the scan runs even for a misplaced file, so a perfect
                            ' score still carries a failed status when the folder check failed.
                            If fileResults.isFileInCorrectFolderDetail Then
                                resultsmessage = "File: " + filename + Chr(10) + Chr(10) + "Compliance: 100%" +
                                           vbNewLine + "Number of Elements Scanned: " + fileResults.numEntities.ToString
                            Else
                                resultsmessage = "File: " + filename + Chr(10) + Chr(10) + "Compliance: 100%" +
                                               vbNewLine + "Number of Elements Scanned: " + fileResults.numEntities.ToString + vbNewLine + "QC Status: Failed (file is not located in correct discipline folder)"
                            End If

                            If interactive Then MsgBox(resultsmessage, MsgBoxStyle.Information) Else showClosingResults(resultsmessage, SystemIcons.Information, CloseDialogTime)
                        Else
                            resultsmessage = "File: " + filename + Chr(10) + Chr(10) + " Compliance: " & fileResults.percent & "%"
                            If interactive Then
                                If fileResults.isFileInCorrectFolderDetail Then
                                    ' The grid receives the whole dictionary, which holds at most
                                    ' this file's entry, because it was created fresh in this call
                                    ' and ScanDBObjects adds to it only when errors were found.
                                    BuildDataGridView(filename, detailedEntityErrors, fileResults.percent, fileResults.numErrors, fileResults.numEntities, fileResults.ruleFilename, fileResults.isCriticalFile)
                                Else
                                    BuildDataGridView(filename, detailedEntityErrors, fileResults.percent, fileResults.numErrors, fileResults.numEntities, fileResults.ruleFilename, fileResults.isCriticalFile, False)
                                End If
                            Else
                                showClosingResults(resultsmessage, SystemIcons.Exclamation, CloseDialogTime)
                            End If

                        End If
                    End If
                End If
            End If
        Else
            MsgBox("Invalid Rule file detected, processing has stopped", MsgBoxStyle.ApplicationModal)

        End If


    End Sub


    ''' <summary>
    ''' Shows a modeless popup, then blocks the calling thread for waitTime milliseconds so the
    ''' message stays visible before the form is disposed. The Refresh calls before and after Show
    ''' paint the form, since the sleeping thread processes no messages.
    ''' </summary>
    Private Shared Sub showClosingResults(ByVal message As String, ByVal icon As System.Drawing.Icon, ByVal waitTime As Integer)
        Dim frm As frmClosing = New frmClosing()
        frm.lblMessage.Text = message
        frm.picBox.Image = icon.ToBitmap
        frm.Refresh()
        frm.Show()
        frm.Refresh()
        Threading.Thread.Sleep(waitTime)

        ' Disposing the form also closes it.
        frm.Dispose()
    End Sub

    ''' <summary>
    ''' Scans each path in order with ScanDBObjects behind a modeless progress form, adding each
    ''' non-Nothing result to results keyed by path; errors collects per-entity errors for files
    ''' that had any. Both callers pass a non-empty list, so the bar's range 1 to Count is valid,
    ''' and with one file both ends are 1.
    ''' </summary>
    Public Shared Sub ProcessFiles(ByVal filelist As List(Of String), ByRef results As Dictionary(Of String, clsFileError),
                               ByRef errors As Dictionary(Of String, clsEntityErrorList), ByVal detailedReport As Boolean)
        Dim frmObj As frmProgress = New frmProgress()
        frmObj.progBar.Minimum = 1
        frmObj.progBar.Maximum = filelist.Count()
        frmObj.progBar.Value = 1
        frmObj.lblCurrentFilename.Text = ""
        frmObj.lblFileOfNumber.Text = ""
        frmObj.Location = dlgPt
        frmObj.Refresh()
        ' StartPosition is set before Show, which is when it takes effect, so the form opens at
        ' dlgPt.
        frmObj.StartPosition = FormStartPosition.Manual

        frmObj.Refresh()
        frmObj.Show()

        Dim filer As clsFileError
        Dim counter As Integer = 0
        scanningCanceled = False
        For Each file As String In filelist
            ' cancelScan is checked only between files, so the file being scanned is finished
            ' before the loop stops.
            If frmObj.cancelScan Then
                scanningCanceled = True

                Exit For
            End If
            If scanningCanceled = False Then
                counter += 1
                frmObj.progBar.Value = counter
                frmObj.lblCurrentFilename.Text = "Scanning file: " + file
                frmObj.lblFileOfNumber.Text = "File " + counter.ToString + " of " + filelist.Count.ToString
                'formwidth
                Dim fWidth As Integer = frmObj.lblCurrentFilename.Size.Width
                ' The form widens to 110% of the file-name label when the label is wider, e.g. a
                ' 600-pixel label widens a 500-pixel form to 660 pixels.
                If frmObj.Width < fWidth Then
                    frmObj.Width = fWidth * 1.1
                End If
                frmObj.progBar.Refresh()
                frmObj.Refresh()

                ' DoEvents lets the progress form repaint and lets its cancel control be handled
                ' before the next long scan.
                System.Windows.Forms.Application.DoEvents()
                filer = New clsFileError
                ' Non-interactive and without status, so there is no document switching and no
                ' per-layout progress meter; detailedReport decides whether the folder check gates
                ' the scan.
                filer = ScanDBObjects(file, errors, detailedReport, False, False)
                ' A Nothing result is left out of results, so that file does not appear in the
                ' report.
                If filer Is Nothing = False Then results.Add(file, filer)
            End If
        Next
        frmObj.Close()
        frmObj.Dispose()
    End Sub

    ''' <summary>
    ''' Opens a drawing, checks every entity in every layout, and returns a clsFileError with
    ''' counts, a percentage, the rule name, the last saver, the modification time and a SHA1 hash.
    ''' The rule name and folder test come from the Files helpers applied to the file name, and a
    ''' file is scanned only when it has a rule and passes the location gate. Entity errors are
    ''' added to fileEntityErrors under the file path only when some were found.
    ''' </summary>
    Public Shared Function ScanDBObjects(ByVal filename As String, ByRef fileEntityErrors As Dictionary(Of String, clsEntityErrorList), ByVal detailReport As Boolean, ByVal interactive As Boolean, ByVal showStatus As Boolean, Optional ByVal filealreadyactive As Boolean = False) As clsFileError

        Dim numEnts As Integer = 0
        Dim numErrors As Integer = 0

        Dim invalidLayerEncountered As Boolean = False
        Dim latestModifiedDate As String = ""
        Dim latestModifiedBy As String = ""
        Dim latestFilehash As String = ""

        Dim sLibraryFileName As String = System.Reflection.Assembly.GetExecutingAssembly.Location()

        'Get the last modified date of file details
        Dim filerF As FileInfo = New FileInfo(filename)
        Dim levelList As List(Of LevelData) = New List(Of LevelData)
        Try
            ' The level list for this file name supplies the allowed layer names and the ByLevel
            ' flags used by CheckObjects; if loading fails with an AutoCAD exception the list
            ' stays empty, so every layer is judged invalid.
            levelList = Levels.GetLevels(filerF.Name, True)
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            MessageBox.Show(ex.Message)
        End Try

        Dim validLevelNames As List(Of String) = New List(Of String)
        For Each lev In levelList

            validLevelNames.Add(lev.LevelName)
        Next

        Dim fileEntErrors As clsEntityErrorList = New clsEntityErrorList
        Dim invalidModelLayers As New List(Of String)

        'make the active doc the doc here in interactive mode
        If interactive Then

            ' Interactive scans always use an open document's database; if the named file is not
            ' the active one, the open document with the same name becomes active first. If no
            ' open document matches, the scan proceeds on whichever document is active.
            filealreadyactive = True
            If filename.ToLower <> Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Database.OriginalFileName.ToLower Then
                For Each doc1 As Autodesk.AutoCAD.ApplicationServices.Document In Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager
                    If doc1.Name.ToLower = filename.ToLower Then
                        Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument = doc1
                        Exit For
                    End If
                Next
            End If
        End If

        Try
            Dim file1 As FileInfo = New FileInfo(filename)
            If file1.Exists Then
                ' The modification time and hash come from the file on disk, so for an open
                ' drawing they reflect its last save, not unsaved edits.
                latestModifiedDate = file1.LastWriteTime.ToShortDateString + " " + file1.LastWriteTime.ToLongTimeString
                latestFilehash = PELTELIN.CADD.Common.Core.Utilities.GetFormattedSHA1HashCode(filename)
            End If
        Catch ex As Autodesk.AutoCAD.Runtime.Exception

        End Try

        numEnts = 0
        numErrors = 0

        Dim filer As FileInfo = New FileInfo(filename)
        Dim shortfilename As String = filer.Name
        Dim filemask As String = Files.GetFileMask(shortfilename)
        Dim rulename As String = Files.GetRuleName(shortfilename)

        Dim isFileInCorrectLocation As Boolean = False
        Dim isFileInCorrectLocationDetail As Boolean = False
        ' A detailed scan always passes the location gate and keeps the true folder result in the
        ' Detail flag for reporting; a plain scan gates on the real folder check and copies it to
        ' both flags.
        If detailReport Then
            isFileInCorrectLocation = True
            isFileInCorrectLocationDetail = Files.IsFileInCorrectDirectory(filename.ToLower)
        Else
            isFileInCorrectLocation = Files.IsFileInCorrectDirectory(filename.ToLower)
            isFileInCorrectLocationDetail = isFileInCorrectLocation
        End If

        Dim isValidFile As Boolean = False

        If Not rulename Is Nothing AndAlso rulename <> String.Empty Then
            isValidFile = True
        End If
        ' Created without a default drawing so ReadDwgFile can load into it; for an active file it
        ' is replaced by the document's database.
        Dim db As Database = New Database(False, True)

        Try
            If filealreadyactive Then

                db = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Database
            Else
                ' Opened with read sharing so other processes can still read the file during the
                ' scan; a file that cannot be read raises an exception handled by the Catch below.
                db.ReadDwgFile(filename, IO.FileShare.Read, False, "")
            End If

            latestModifiedBy = db.SummaryInfo.LastSavedBy

            ' Three outcomes are handled below. The fourth, an empty rule name with the location
            ' gate passing, matches no branch, so the Try ends without a return and the function
            ' returns Nothing, which callers skip.
            If (isValidFile AndAlso isFileInCorrectLocation) Then

                Dim exceptionList As List(Of ruleExceptions) = New List(Of ruleExceptions)
                Dim fileExceptions As Dictionary(Of String, exceptionEntry) = New Dictionary(Of String, exceptionEntry)


                ' The transaction is never committed, so disposing it at End Using aborts it and
                ' rolls back the scale changes and exploded pieces that CheckObjects writes into
                ' the database.
                Using tr As Transaction = db.TransactionManager.StartTransaction()
                    Dim bt As BlockTable = db.BlockTableId.GetObject(OpenMode.ForRead)
                    'This loads the rule exceptions in a list

                    loadExceptions(rulename, filename, exceptionList)
                    For Each btrId As ObjectId In bt
                        Dim btr As BlockTableRecord = tr.GetObject(btrId, OpenMode.ForRead)

                        ' Only layout records, model space and paper space layouts, are walked;
                        ' block definitions are reached through their references in CheckObjects.
                        If (btr.IsLayout) Then
                            ' invalidModelLayers here becomes the criticalLayers parameter, so
                            ' this file-wide list caches critical layer names across all layouts;
                            ' filemask fills basefilename, and the same transaction is passed
                            ' twice.
                            scanBlockTableRecord(btr, filemask, detailReport, numErrors, numEnts, levelList, validLevelNames,
                                                  invalidModelLayers, invalidLayerEncountered, fileEntErrors, tr, btr.Name, rulename,
                                                  exceptionList, fileExceptions, interactive, showStatus, tr)
                        End If
                    Next
                End Using
                Dim fileresults As clsFileError = New clsFileError
                If Files.IsCriticalFile(filemask) = True Then
                    fileresults.isCriticalFile = True
                Else
                    fileresults.isCriticalFile = False
                End If

                fileresults.numEntities = numEnts
                fileresults.numErrors = numErrors
                fileresults.lastSavedBy = latestModifiedBy
                fileresults.lastModifiedDate = latestModifiedDate
                fileresults.ruleFilename = rulename
                fileresults.fileExceptions = fileExceptions
                fileresults.fileHash = latestFilehash
                fileresults.isFileInCorrectFolderDetail = isFileInCorrectLocationDetail

                ' Percentages are truncated, never rounded up. Errors with no counted entities
                ' score 100, and a file in which every counted entity failed scores 0.
                If (numErrors > 0) And (numEnts = 0) Then

                    'file errors but since there are no entities reported 100%
                    fileresults.percent = 100
                ElseIf (numErrors > 0) And (numErrors <> numEnts) Then
                    ' Worked example: 3 errors in 7 entities gives 3/7 = 0.428571, truncated at
                    ' four places to 0.4285, so dp = (1 - 0.4285) * 100 = 57.15 and pc = 57.
                    Dim dp As Double = (1 - ((Int(CDbl(numErrors) / CDbl(numEnts) * 10000)) / 10000)) * 100
                    Dim pc As Integer = Int(dp)
                    ' A file with any error never shows 100: 1 error in 100000 entities computes
                    ' to 100 and is lowered to 99.
                    If pc = 100 Then pc = 99
                    fileresults.percent = pc
                    fileresults.inValidLayersPresent = invalidLayerEncountered
                ElseIf (numErrors > 0) And (numErrors = numEnts) Then
                    fileresults.percent = 0
                Else
                    fileresults.percent = 100

                End If

                ' Only a database this method read from disk is disposed; the active document's
                ' database stays open with its document.
                If filealreadyactive = False Then db.Dispose()
                If numErrors > 0 Then
                    fileEntityErrors.Add(filename, fileEntErrors)
                End If
                Return fileresults
            ElseIf (isValidFile = False) And (isFileInCorrectLocation = False) Then
                Dim fileresults As clsFileError = New clsFileError
                fileresults.inValidFilename = True
                fileresults.percent = 0
                fileresults.numEntities = -1
                fileresults.numErrors = -1
                fileresults.ruleFilename = "None"
                fileresults.lastModifiedDate = latestModifiedDate
                fileresults.lastSavedBy = latestModifiedBy
                fileresults.fileHash = latestFilehash
                fileresults.isFileInCorrectFolderDetail = isFileInCorrectLocationDetail
                Return fileresults
            ElseIf (isValidFile = True) And (isFileInCorrectLocation = False) Then
                Dim fileresults As clsFileError = New clsFileError
                fileresults.inValidFilename = False
                fileresults.percent = 0
                fileresults.numEntities = -1
                fileresults.numErrors = -1
                fileresults.ruleFilename = rulename
                fileresults.lastModifiedDate = latestModifiedDate
                fileresults.lastSavedBy = latestModifiedBy
                fileresults.isFileInCorrectFolder = False
                fileresults.fileHash = latestFilehash
                fileresults.isFileInCorrectFolderDetail = isFileInCorrectLocationDetail
                Return fileresults
            End If
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            ' Any AutoCAD exception while reading or scanning yields a 0% invalid result whose
            ' lastSavedBy is "Corrupted File"; BuildReport chooses its unreadable-file wording
            ' from that text.
            Dim fileresults As clsFileError = New clsFileError
            fileresults.inValidFilename = True
            fileresults.percent = 0
            fileresults.numEntities = -1
            fileresults.numErrors = -1
            fileresults.ruleFilename = Files.GetRuleName(filemask)
            fileresults.lastModifiedDate = latestModifiedDate
            fileresults.lastSavedBy = "Corrupted File"
            fileresults.fileHash = latestFilehash
            Return fileresults
        End Try
    End Function


    ''' <summary>
    ''' Checks each qualifying entity of one layout record through CheckObjects, with an AutoCAD
    ''' progress meter shown only for interactive or status runs. The valid and invalid layer caches
    ''' are local, so they start empty for each layout, while criticalLayers, the error list and the
    ''' counters are shared across the whole file through the ByRef parameters.
    ''' </summary>
    Private Shared Sub scanBlockTableRecord(ByVal btr As BlockTableRecord, ByVal basefilename As String, ByVal detailReport As Boolean,
                                                ByRef errorcount As Integer, ByRef entitycount As Integer,
                                                ByRef levelList As List(Of LevelData),
                                                ByRef validLevelNames As List(Of String),
                                                ByVal criticalLayers As List(Of String),
                                                ByRef invalidLayerEncountered As Boolean,
                                                ByRef entErrorList As clsEntityErrorList,
                                                ByRef tr As Transaction, ByVal layoutname As String,
                                                ByRef rule As String, ByRef exceptionList As List(Of ruleExceptions), ByRef fileExceptions As Dictionary(Of String, exceptionEntry),
                                                ByVal interactive As Boolean, ByVal showStatus As Boolean, ByRef trans As Transaction)
        Dim validModelLayers As List(Of String) = New List(Of String)
        Dim inValidModelLayers As List(Of String) = New List(Of String)

        Dim msg As String = "Scanning Layout: " + layoutname
        Dim pm As ProgressMeter
        pm = New ProgressMeter()
        If interactive OrElse showStatus Then
            pm.Start(msg)
        End If
        Dim maxEnts As Integer = 0
        Try
            For Each btrId As ObjectId In btr
                ' And binds tighter than Or here: an object qualifies if its DXF name starts with
                ' aecc_svfigure, or if it starts with neither aecc nor viewport. Other aecc
                ' objects and viewports are neither counted nor checked.
                If btrId.ObjectClass.DxfName.ToLower.StartsWith("aecc_svfigure") = True Or btrId.ObjectClass.DxfName.ToLower.StartsWith("aecc") = False AndAlso btrId.ObjectClass.DxfName.ToLower.StartsWith("viewport") = False Then
                    maxEnts = maxEnts + 1
                End If
            Next
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            MsgBox("Exception in scanBlockTableRecord:" + ex.Message, MsgBoxStyle.ApplicationModal)
        End Try
        ' The limit is the same count the checking loop meters, so the bar reaches its end; the
        ' meter is fed even when it was not started.
        pm.SetLimit(maxEnts)

        Try

            ' Ids are copied first because CheckObjects appends exploded block pieces to this same
            ' record; looping over the snapshot keeps those pieces out of the top-level pass,
            ' since they are checked through recursion.
            Dim objIdList As List(Of ObjectId) = New List(Of ObjectId)
            Try
                For Each btrId As ObjectId In btr
                    objIdList.Add(btrId)

                Next
            Catch ex As Autodesk.AutoCAD.Runtime.Exception
                MsgBox("Exception in scanBlockTableRecord:" + ex.Message, MsgBoxStyle.ApplicationModal)
            End Try

            For Each btrid As ObjectId In objIdList
                If btrid.ObjectClass.DxfName.ToLower.StartsWith("aecc_svfigure") = True Or btrid.ObjectClass.DxfName.ToLower.StartsWith("aecc") = False AndAlso btrid.ObjectClass.DxfName.ToLower.StartsWith("viewport") = False Then


                    Dim topLevelEntity As DBObject = btrid.GetObject(OpenMode.ForRead)

                    ' Reset for each top-level object; CheckObjects sets it to True once it starts
                    ' checking the pieces of a block.
                    Dim isCellSubElement As Boolean = False
                    CheckObjects(topLevelEntity, btr, inValidModelLayers, validModelLayers, validLevelNames, criticalLayers, levelList, detailReport,
                             exceptionList, entErrorList, errorcount, fileExceptions, isCellSubElement, entitycount, rule, invalidLayerEncountered, trans)
                    pm.MeterProgress()
                    ' DoEvents keeps the AutoCAD window and the progress form responsive during a
                    ' long layout.
                    System.Windows.Forms.Application.DoEvents()
                End If
            Next
            pm.Stop()

            pm.Dispose()
            Autodesk.AutoCAD.ApplicationServices.Application.StatusBar.Update()
            System.Windows.Forms.Application.DoEvents()
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            MsgBox("Exception in scanBlockTableRecord:" + ex.Message, MsgBoxStyle.ApplicationModal)
        End Try


    End Sub

    ''' <summary>
    ''' Checks one object and, for a block reference, each of its pieces recursively. A non-xref
    ''' reference is exploded into new entities appended to the same owner record, so nested blocks
    ''' are flattened level by level, and the reference itself is not counted. Any other object
    ''' counts as one entity and, unless the rule is "open", is tested for an allowed layer and, on
    ''' critical layers, for non-overridden colour, linetype and weight. Failures become one
    ''' clsEntityError per ObjectId, while matches in the exception list are tallied in
    ''' fileExceptions instead.
    ''' </summary>
    Private Shared Sub CheckObjects(ByRef currentDBObject As DBObject, ByRef btr As BlockTableRecord, ByRef inValidModelLayers As List(Of String),
                                    ByRef validModelLayers As List(Of String), ByRef validLevelNames As List(Of String),
                                    ByRef criticalLayers As List(Of String), ByRef levelList As List(Of LevelData),
                                    ByRef detailReport As Boolean, ByRef exceptionList As List(Of ruleExceptions),
                                    ByRef entErrorList As clsEntityErrorList,
                                    ByRef errorCount As Integer,
                                    ByRef fileExceptions As Dictionary(Of String, exceptionEntry),
                                    ByRef isCellSubElement As Boolean, ByRef entityCount As Integer, ByVal rule As String, ByRef invalidLayerEncountered As Boolean, ByRef trans As Transaction)

        Dim weight As Short = 0
        If TypeOf currentDBObject Is BlockReference Then
            Dim blkRef As BlockReference = currentDBObject
            Dim blk As BlockTableRecord = trans.GetObject(blkRef.BlockTableRecord, OpenMode.ForRead)


            ' References to external references are skipped entirely: neither exploded nor
            ' counted.
            If blk.IsFromExternalReference = False Then
                Try
                    Dim objCollection As DBObjectCollection = New DBObjectCollection()
                    ' Opened for write so its scale can be changed; the change lives only inside
                    ' the uncommitted transaction from ScanDBObjects.
                    Dim blkref2 As BlockReference = trans.GetObject(currentDBObject.Id, OpenMode.ForWrite)
                    'Need to make sure no weirdness is introduced with 3d scales here
                    blkref2.ScaleFactors = New Scale3d(blkref2.ScaleFactors.X, blkref2.ScaleFactors.X, blkref2.ScaleFactors.X)
                    ' Explode creates new entities in memory only; they get no ObjectId until
                    ' appended below.
                    blkref2.Explode(objCollection)


                    For Each piece As DBObject In objCollection
                        ' Once set, the flag stays True for the remaining pieces and is passed on
                        ' ByRef, so their errors are labelled as block sub-objects.
                        isCellSubElement = True
                        ' The owner record is opened for write only when there is a piece to
                        ' append.
                        btr.UpgradeOpen()

                        ' Appending gives the piece an ObjectId, which the error list needs as its
                        ' key, and AddNewlyCreatedDBObject ties it to the transaction so it is
                        ' discarded when the transaction aborts.
                        Dim newObjID As ObjectId = btr.AppendEntity(piece)
                        Dim dbo As DBObject = trans.GetObject(newObjID, OpenMode.ForRead)
                        trans.AddNewlyCreatedDBObject(dbo, True)

                        ' A piece that is itself a block reference is exploded in turn by this
                        ' call.
                        CheckObjects(dbo, btr, inValidModelLayers, validModelLayers,
                                     validLevelNames, criticalLayers, levelList, detailReport,
                                     exceptionList, entErrorList, errorCount, fileExceptions, isCellSubElement,
                                     entityCount, rule, invalidLayerEncountered, trans)
                    Next
                Catch ex As Autodesk.AutoCAD.Runtime.Exception
                    MessageBox.Show("Exception in CheckObjects:" + ex.Message)

                End Try
            End If
            'need to loop through the explodedents and check the objects
        Else
            '-------------Start Checking LAYER of Objects-------------
            Try
                Dim Ent As Entity = trans.GetObject(currentDBObject.Id, OpenMode.ForRead)
                Dim invalidEntityLayer As Boolean = False
                Dim invalidEntityStandards As Boolean = False
                Dim detailedItem As ruleExceptions = New ruleExceptions

                'Count Entities
                entityCount += 1

                ' Layout name stored with any error for this entity, from a helper in this
                ' project.
                Dim layoutname As String = Global.QCInspector.Utilities.GetLayoutName(Ent)

                ' Under the "open" rule entities are only counted, so such a file always scores
                ' 100%.
                If rule.ToLower <> "open" Then
                    Dim invalidByLevelColor As Boolean = False
                    Dim invalidByLevelWeight As Boolean = False
                    Dim invalidByLevelLinestyle As Boolean = False
                    Dim entError As clsEntityError = New clsEntityError

                    ' AndAlso binds tighter than OrElse: the layer fails if it is cached as
                    ' invalid, or if it is neither cached as valid nor in validLevelNames. The
                    ' caches hold lowercase names, but validLevelNames is matched with the layer's
                    ' exact case, so "a-wall" does not match a level named "A-WALL".
                    If inValidModelLayers.Contains(Ent.Layer.ToLower) OrElse validModelLayers.Contains(Ent.Layer.ToLower) = False AndAlso validLevelNames.Contains(Ent.Layer) = False Then 'if this layer is in the invalid list....

                        ' Each invalid layer name is stored once, lowercased, so later entities on
                        ' it are judged invalid by the first test.
                        If inValidModelLayers.Contains(Ent.Layer.ToLower) = False Then inValidModelLayers.Add(Ent.Layer.ToLower)

                        'is this an exception of only color value? then overlook only if color value is the only incorrect value / otherwise show error of wrong layer
                        If Not exceptionOverides(exceptionList, Ent, detailedItem) Then
                            ' Without a matching exception the wrong layer is the error; in a
                            ' detailed report the layer name also fills the invalid-layer column.
                            If detailReport Then

                                entError.invalidlayer = Ent.Layer.ToString
                            End If

                            invalidEntityLayer = True
                            invalidLayerEncountered = True
                        Else
                            ' A matching exception still marks the file as having invalid layers
                            ' but turns this entity into an exception tally rather than an error.
                            invalidLayerEncountered = True
                            invalidEntityStandards = True
                        End If
                    Else
                        'layer is valid add to valid list if not already in it
                        Dim levelProps As LevelData
                        ' Added on every valid entity without a duplicate check, so names can
                        ' repeat; the list is only used through Contains.
                        validModelLayers.Add(Ent.Layer.ToLower)

                        'for valid layers check against standards ByLevel

                        If criticalLayers.Contains(Ent.Layer) OrElse isLayerCritical(Ent.Layer, levelList) Then
                            ' Only a critical layer, one whose level sets any ByLevel flag, has
                            ' its entity properties checked; the cache is looked up with the
                            ' layer's exact case but filled lowercased.
                            If Not criticalLayers.Contains(Ent.Layer.ToLower) Then criticalLayers.Add(Ent.Layer.ToLower)
                            ' Each flag that is True means the entity must not override that
                            ' property.
                            levelProps = getLevelData(Ent.Layer, levelList)
                            invalidByLevelColor = levelProps.IsByLevelColor
                            invalidByLevelWeight = levelProps.IsByLevelWeight
                            invalidByLevelLinestyle = levelProps.IsByLevelLineStyle
                        End If


                        ' Colour passes when the index is 256, which is ByLayer, or the colour
                        ' method is ByLayer or ByBlock; the three tests use And, so all are
                        ' evaluated. Any explicit colour is recorded with its ToString text.
                        If invalidByLevelColor Then
                            'it is a 'by layer' layer, make sure any entites are not override setting
                            If Ent.Color.ColorIndex <> 256 And Ent.Color.ColorMethod <> Autodesk.AutoCAD.Colors.ColorMethod.ByLayer And Ent.Color.ColorMethod <> Autodesk.AutoCAD.Colors.ColorMethod.ByBlock Then
                                entError.invalidColor = Ent.Color.ToString
                                invalidEntityLayer = True

                            End If

                        End If

                        If invalidByLevelLinestyle Then
                            ' Linetype names are compared exactly, so only the spellings "ByLayer"
                            ' and "ByBlock" pass.
                            If Ent.Linetype <> "ByLayer" And Ent.Linetype <> "ByBlock" Then
                                entError.invalidLineType = Ent.Linetype.ToString
                                invalidEntityLayer = True
                            End If

                        End If

                        If invalidByLevelWeight Then

                            ' Weight passes only at the ByLayer or ByBlock values; the default
                            ' weight or any explicit weight is an error.
                            If Ent.LineWeight <> LineWeight.ByLayer And Ent.LineWeight <> LineWeight.ByBlock Then
                                entError.invalidWeight = Ent.LineWeight.ToString
                                invalidEntityLayer = True
                            End If
                        End If

                    End If
                    If invalidEntityLayer Then
                        ' The exception list is checked again here, so a property failure whose
                        ' layer, colour, weight and linetype match an exception is tallied as an
                        ' exception instead of an error.
                        If exceptionOverides(exceptionList, Ent, detailedItem) = False Then


                            If isCellSubElement = True Then
                                ' objType is "<DXF name> (<layer>)" with a marker for block
                                ' pieces; BuildReport later strips the ")" and appends the layout
                                ' name.
                                entError.objType = Ent.ObjectId.ObjectClass.DxfName + " [Block sub-object] " + "(" + Ent.Layer + ")"
                            Else
                                entError.objType = Ent.ObjectId.ObjectClass.DxfName + " " + "(" + Ent.Layer + ")"
                            End If

                            entError.model = layoutname

                            ' Keyed by ObjectId, so an entity is counted as an error at most once
                            ' even if it is checked twice.
                            If entErrorList.entErrors.ContainsKey(Ent.ObjectId) = False Then
                                entErrorList.entErrors.Add(Ent.ObjectId, entError)
                                errorCount = errorCount + 1

                            End If
                            entError.layer = Ent.Layer
                        Else
                            invalidEntityStandards = True
                        End If
                    End If
                    If invalidEntityStandards Then
                        ' detailedItem holds the exception found by exceptionOverides;
                        ' recordException tallies it by name.
                        recordException(fileExceptions, detailedItem)
                    End If
                End If
            Catch ex As Autodesk.AutoCAD.Runtime.Exception

                MessageBox.Show("Exception in CheckObjects:" + ex.Message)

            End Try
        End If
        '-------------End Checking LAYER of Objects-------------

    End Sub

    ''' <summary>
    ''' Returns the first level whose name matches case-insensitively, or Nothing when none does.
    ''' </summary>
    Private Shared Function getLevelData(ByVal levelName As String, ByRef levelList As List(Of LevelData)) As LevelData
        For Each lev In levelList
            If lev.LevelName.ToLower = levelName.ToLower Then
                Return lev
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' A layer is critical when its first case-insensitive match in the level list sets any ByLevel
    ''' colour, linestyle or weight flag; a layer missing from the list falls through to the Boolean
    ''' default, False.
    ''' </summary>
    Private Shared Function isLayerCritical(ByVal levelName As String, ByRef levelList As List(Of LevelData)) As Boolean
        Dim isCritical As Boolean = False
        For Each lev In levelList
            If lev.LevelName.ToLower = levelName.ToLower Then
                If lev.IsByLevelColor = True Or lev.IsByLevelLineStyle Then
                    Return True
                ElseIf lev.IsByLevelWeight = True Then
                    Return True
                Else
                    Return False
                End If
            End If
        Next
    End Function

    ''' <summary>
    ''' Returns True and passes back the entry when one of the first maxExceptions entries matches
    ''' the entity: layer case-insensitively, colour, lineweight and linetype by exact ToString
    ''' text, so the CSV must spell them as AutoCAD prints them. Entries without a level are
    ''' skipped.
    ''' </summary>
    Private Shared Function exceptionOverides(ByVal exceptionList As List(Of ruleExceptions), ByVal ele As Entity, ByRef exceptionEntry As ruleExceptions) As Boolean
        Dim i As Integer = 0
        For Each ent As ruleExceptions In exceptionList
            'only do the first exceptions configured to prevent erroneous config from degrading performance

            i = i + 1
            If i <= maxExceptions Then
                If Not ent.level Is Nothing Then

                    If ent.level.ToLower = ele.Layer.ToLower AndAlso ent.color = ele.Color.ToString AndAlso ent.weight = ele.LineWeight.ToString AndAlso ent.linestyle = ele.Linetype.ToString Then
                        exceptionEntry = ent
                        Return True
                    End If
                End If
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Reduces a path to a wildcard pattern of its base name. A leading b with digits becomes B#; a
    ''' name starting cs, mm or rw then a digit keeps two letters when seven or more digits follow,
    ''' otherwise three characters; trailing digits become *. For example cs1234567x gives cs*, cs12
    ''' gives cs1*, road05 gives road*, and b12road05 gives B#road*.
    ''' </summary>
    Private Shared Function StripFilename(ByVal filename As String) As String
        Try
            'Remove base filename
            Dim fileinfo As IO.FileInfo = New IO.FileInfo(filename)
            filename = fileinfo.FullName.Replace(fileinfo.Extension, "")
            Dim filenameSplit() As String = filename.Split("\")
            filename = filenameSplit(filenameSplit.Count() - 1)
            Dim newname As String
            'remove beginning digit if exists


            'replace ### in base file name
            'remove digit at end of base string
            newname = System.Text.RegularExpressions.Regex.Replace(filename, "^b\d+", "B#", RegexOptions.IgnoreCase)
            ' A purely numeric name such as 12345 becomes * once its digits are replaced.
            If IsNumeric(newname) = False Then
                If newname.ToLower Like "cs#*" Or
                    newname.ToLower Like "mm#*" Or
                    newname.ToLower Like "rw#*" Then
                    If newname.ToLower Like "cs#######*" Or
                        newname.ToLower Like "mm#######*" Or
                        newname.ToLower Like "rw#######*" Then
                        newname = newname.Substring(0, 2) + "*"
                    Else
                        newname = newname.Substring(0, 3) + "*"
                    End If
                End If
            Else
                newname = System.Text.RegularExpressions.Regex.Replace(newname, "\d+\z", "*")

            End If

            newname = System.Text.RegularExpressions.Regex.Replace(newname, "\d+\z", "*")

            Return newname

        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Return ""
        End Try

    End Function
    ''' <summary>
    ''' Like StripFilename but removes a leading b with digits entirely and has no cs, mm or rw
    ''' handling: b12road05 gives road*.
    ''' </summary>
    Private Shared Function StripAllFilename(ByVal filename As String) As String
        Try
            'Remove base filename
            Dim fileinfo As IO.FileInfo = New IO.FileInfo(filename)
            filename = fileinfo.FullName.Replace(fileinfo.Extension, "")
            Dim filenameSplit() As String = filename.Split("\")
            filename = filenameSplit(filenameSplit.Count() - 1)
            Dim newname As String
            'remove beginning digit if exists


            'replace ### in base file name
            'remove digit at end of base string
            newname = System.Text.RegularExpressions.Regex.Replace(filename, "^b\d+", "", RegexOptions.IgnoreCase)
            newname = System.Text.RegularExpressions.Regex.Replace(newname, "\d+\z", "*")
            Return newname

        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Return ""
        End Try

    End Function


    ''' <summary>
    ''' Collects .dwg paths under sPath into filelist, visiting subfolders before the folder's own
    ''' files, and returns True when the list holds anything, including paths added before this
    ''' call. A missing folder adds nothing.
    ''' </summary>
    Private Function addFiles(ByVal sPath As String, ByRef filelist As List(Of String)) As Boolean
        Dim folder As New IO.DirectoryInfo(sPath)
        If folder.Exists Then
            Try
                For Each fold As IO.DirectoryInfo In folder.GetDirectories()
                    Me.addFiles(fold.FullName, filelist)
                Next
            Catch ex As Autodesk.AutoCAD.Runtime.Exception
                MsgBox("Error in addFiles routine: " + "Cannot Process Folder: " + sPath + Chr(10) + ex.Message, MsgBoxStyle.Critical)
            End Try
            Try
                For Each fold As IO.FileInfo In folder.GetFiles()
                    If fold.Extension.ToLower = ".dwg" Then

                        filelist.Add(fold.FullName)
                    End If
                Next
            Catch ex As Autodesk.AutoCAD.Runtime.Exception
                MsgBox("Error trying to get filelist for folder: " + ex.Message, MsgBoxStyle.ApplicationModal)
                Return False
            End Try
        End If


        If filelist.Count > 0 Then Return True Else Return False
    End Function


    ''' <summary>
    ''' Runs when AutoCAD loads the assembly. It loads the standards XML files found under the
    ''' plugin's root, reads CloseDialogTime from an ini file beside the assembly, and attaches the
    ''' document handlers; when either XML file is missing, validRuleFile stays False, no handlers
    ''' are attached and QCQuick refuses to scan. It writes to the active document's editor, so a
    ''' document must be active at load time.
    ''' </summary>
    Public Sub Initialize() Implements Autodesk.AutoCAD.Runtime.IExtensionApplication.Initialize

        Dim tmpdir As String = System.IO.Path.GetTempPath

        Dim tmpdirinfo As DirectoryInfo = New DirectoryInfo(tmpdir)

        Dim tempf As String = tmpdir + "\ContosoQC.xlsx"

        Dim dirpath1 As String = System.Reflection.Assembly.GetExecutingAssembly.Location() + "\"

        tempf = dirpath1 + "MasterStandards.xlsx"

        Dim tempfileinfo As FileInfo = New FileInfo(tempf)

        Dim sLibraryFileName As String = System.Reflection.Assembly.GetExecutingAssembly.Location()
        ' The root is the lowercased assembly path with the plugin subpath cut off: an assembly at
        ' X:\root\apps\qcinspector\c3dqcinspectorcore.dll yields
        ' X:\root\standardsData\CADDStandards.xml.
        Dim stdsFilePath As String = sLibraryFileName.ToLower.Replace("apps\qcinspector\c3dqcinspectorcore.dll", String.Empty) + "standardsData\CADDStandards.xml"
        Dim levelFilePath As String = sLibraryFileName.ToLower.Replace("apps\qcinspector\c3dqcinspectorcore.dll", String.Empty) + "standardsData\CADDStandardsLookup.xml"
        Dim stds As New CADDStandardsXmlSerializer()
        Dim lookup As New CADDStandardsXmlSerializer()
        Try
            If File.Exists(stdsFilePath) AndAlso File.Exists(levelFilePath) Then
                validRuleFile = True
                stdsLookupXMLData = lookup.DeserializeStandardsLookupXmlFile(levelFilePath)
                stdsXMLData = stds.DeserializeStandardsXmlFile(stdsFilePath)
            End If
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            MessageBox.Show("Standards xml data files cannot be found")
        End Try
        Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Editor.WriteMessage("Loading QC Rule Information" + vbCrLf)

        CloseDialogTime = 2
        If validRuleFile Then
            Try
                If validRuleFile Then
                    'check for an ini file
                    Dim libraryFileName As String = System.Reflection.Assembly.GetExecutingAssembly.Location()
                    ' The ini file sits beside the assembly with .ini in place of .dll.
                    Dim iniFilename As String = libraryFileName.Replace(".dll", ".ini")
                    Dim fileinfo As FileInfo = New FileInfo(iniFilename)
                    If fileinfo.Exists = True Then
                        Dim ini As IniFile = New IniFile(iniFilename)
                        ' The ini value is a string converted implicitly to Integer; a missing key
                        ' gives 2 seconds.
                        CloseDialogTime = ini.GetString("EnvironmentSettings", "CloseDialogTime", "2")
                        Dim i As Integer = 0

                    Else
                        EnvironmentVersion = "Contoso2025.C3D.LOCAL"
                    End If

                    ' Zero seconds turns off the automatic scan on close rather than showing a
                    ' zero-length popup.
                    If CloseDialogTime = 0 Then suppressFileCloseCheck = True

                    ' Seconds to milliseconds for Thread.Sleep: 3 in the ini becomes 3000.
                    CloseDialogTime = CloseDialogTime * 1000

                    If validRuleFile Then
                        Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Editor.WriteMessage("QC Rules Loaded" + vbCrLf)

                    Else
                        Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Editor.WriteMessage("Error Loading QC Rules" + vbCrLf)
                    End If

                    ' Destroying a document triggers a scan, and a document becoming current
                    ' re-checks the standards files.
                    AddHandler Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.DocumentToBeDestroyed, AddressOf docBeginDocClose
                    AddHandler Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.DocumentBecameCurrent, AddressOf docBecameCurrent
                    AddHandler Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.DocumentCreated, AddressOf docCreated
                    checkClosingFile = True

                End If
            Catch ex As Autodesk.AutoCAD.Runtime.Exception
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Returns the first line of a qcyear.txt in a data folder, or an empty string. Every branch
    ''' inside the loop returns, so only one level is examined: with incomingFolder the data folder
    ''' inside the given folder, otherwise the data folder beside the file's own folder. For
    ''' P:\proj\cad\a.dwg that is P:\proj\data\qcyear.txt, and for the folder P:\proj with
    ''' incomingFolder it is also P:\proj\data\qcyear.txt. An empty qcyear.txt gives Nothing.
    ''' </summary>
    Public Shared Function returnQCYear(ByRef filename As String, Optional ByVal incomingFolder As Boolean = False) As String

        'get the directory
        Dim nextYear As Boolean = True
        Try
            ' A path with no backslash after its first character has no folder to search.
            If filename.LastIndexOf("\") > 0 Then
                Dim dirname As String
                If nextYear = True AndAlso incomingFolder Then
                    'incoming files may not have the 'data' subfolder in the path
                    dirname = (filename)
                Else

                    dirname = (filename.Substring(0, filename.LastIndexOf("\")))

                End If
                Try
                    'check the parent and grandparent directories for a meta directory containing the project year
                    Dim dirinfo As DirectoryInfo = New DirectoryInfo(dirname)
                    Dim tempdirectoryinfo As DirectoryInfo
                    While dirinfo.FullName <> ""

                        If incomingFolder Then
                            'incoming folder and files may not have a 'data' subfolder in path

                            tempdirectoryinfo = New DirectoryInfo(dirinfo.FullName + "\data")
                            'only go through it twice
                            nextYear = False
                        Else
                            If dirinfo.Parent IsNot Nothing Then
                                tempdirectoryinfo = New DirectoryInfo(dirinfo.Parent.FullName + "\data")
                            Else
                                Return ""
                            End If
                            'only go through it twice
                            nextYear = False
                        End If

                        dirinfo = dirinfo.Parent
                        ' The directory stepped to must exist as a parent, so in the incoming case
                        ' a drive root given as the folder is never searched.
                        If (dirinfo Is Nothing = False) AndAlso tempdirectoryinfo.Exists Then
                            Dim qcyearfilename As String = tempdirectoryinfo.FullName + "\qcyear.txt"
                            Dim filer As FileInfo = New FileInfo(qcyearfilename)
                            If filer.Exists Then

                                Using OpenFileReader As IO.StreamReader = New IO.StreamReader(qcyearfilename)

                                    Dim readline As String = OpenFileReader.ReadLine

                                    Return readline
                                End Using

                            Else

                                Return ""
                            End If
                        Else

                            Return ""
                        End If
                    End While
                    Return ""
                Catch ex As Autodesk.AutoCAD.Runtime.Exception

                End Try

            Else
                Return ""
            End If
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Return ""
        End Try
        Return ""

    End Function
    ''' <summary>
    ''' Writes the first embedded resource whose name contains resourceName, ignoring case, to
    ''' fileName, replacing any existing file; if no resource name matches, nothing is written.
    ''' </summary>
    Public Shared Sub SaveToDisk(ByVal resourceName As String, ByVal fileName As String)

        Dim executingAssembly As System.Reflection.Assembly = System.Reflection.Assembly.GetExecutingAssembly()
        Dim res As String() = executingAssembly.GetManifestResourceNames()

        For Each item As String In res

            If item.ToLower.IndexOf(resourceName.ToLower) <> -1 Then
                Using resourceStream As Stream = executingAssembly.GetManifestResourceStream(item)
                    If resourceStream IsNot Nothing Then
                        Using reader As BinaryReader = New BinaryReader(resourceStream)
                            ' The whole resource is read into memory and written in one call.
                            Dim data As Byte() = reader.ReadBytes(CInt(resourceStream.Length))
                            Using fs As FileStream = New FileStream(fileName, FileMode.Create)
                                Using writer As BinaryWriter = New BinaryWriter(fs)
                                    writer.Write(data)
                                End Using
                            End Using
                        End Using
                    End If
                End Using
                Exit Sub
            End If
        Next
    End Sub

    ''' <summary>
    ''' Runs as a document is about to be destroyed and, unless suppressed, calls QCQuick
    ''' non-interactively with filealreadyactive, so ScanDBObjects reads the active document's
    ''' database, and the result shows in the timed popup. Documents whose name does not resolve to
    ''' an existing file are skipped.
    ''' </summary>
    Public Shared Sub docBeginDocClose(ByVal senderObj As Object, ByVal docColDocActEvtArgs As DocumentCollectionEventArgs)
        If suppressFileCloseCheck = False Then
            Dim strFileClosed As String
            strFileClosed = docColDocActEvtArgs.Document.Name

            Try
                Dim filer As FileInfo = New FileInfo(strFileClosed)

                If filer.Exists Then
                    Try


                        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor

                        QCQuick(strFileClosed, False, True, True)
                        System.Windows.Forms.Cursor.Current = Cursors.Default
                    Catch ex As Autodesk.AutoCAD.Runtime.Exception
                        System.Windows.Forms.Cursor.Current = Cursors.Default
                    End Try
                End If
            Catch ex As Autodesk.AutoCAD.Runtime.Exception
                MsgBox("docBeginClose exception: " + ex.Message, MsgBoxStyle.ApplicationModal)
            End Try
        End If

    End Sub
    Public Shared Sub docCreated(ByVal senderObj As Object, ByVal docColDocActEvtArgs As DocumentCollectionEventArgs)
    End Sub
    ''' <summary>
    ''' Each time a document becomes current, re-checks that both standards XML files exist and sets
    ''' validRuleFile when they do; it never clears the flag. The paths come from a case-sensitive
    ''' replacement on the assembly location.
    ''' </summary>
    Public Shared Sub docBecameCurrent(ByVal senderObj As Object, ByVal docColDocActEvtArgs As DocumentCollectionEventArgs)
        Try
            If docColDocActEvtArgs.Document IsNot Nothing Then
                Dim strActiveFile As String
                strActiveFile = docColDocActEvtArgs.Document.Name
                Try
                    System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
                    Dim libraryFileName As String = System.Reflection.Assembly.GetExecutingAssembly.Location()
                    Dim stdsFilePath As String = libraryFileName.Replace("apps\ustnQCInspector\ustnQCInspector.dll", String.Empty) + "standardsData\CADDStandards.xml"
                    Dim stdsFileLookupPath As String = libraryFileName.Replace("apps\ustnQCInspector\ustnQCInspector.dll", String.Empty) + "standardsData\CADDStandardsLookup.xml"


                    Try
                        Dim file1 As New FileInfo(stdsFilePath)
                        Dim file2 As New FileInfo(stdsFileLookupPath)
                        If file1.Exists AndAlso file2.Exists Then
                            validRuleFile = True

                        End If
                    Catch ex As Autodesk.AutoCAD.Runtime.Exception
                        MessageBox.Show("Standards xml data files cannot be found")
                    End Try

                Catch ex As Autodesk.AutoCAD.Runtime.Exception


                    MsgBox("Error in file open/close event: " + ex.Message, MsgBoxStyle.ApplicationModal)

                Finally


                    System.Windows.Forms.Cursor.Current = Cursors.Default

                End Try
            End If
        Catch ex As Autodesk.AutoCAD.Runtime.Exception

        End Try

    End Sub

    ''' <summary>
    ''' Detaches the close handler and sets the suppression flag, so closing documents are not
    ''' scanned until StartQC runs.
    ''' </summary>
    <CommandMethod("StopQC")>
    Public Sub StopQC()
        RemoveHandler Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.DocumentToBeDestroyed, AddressOf docBeginDocClose
        suppressFileCloseCheck = True
    End Sub
    ''' <summary>
    ''' Re-attaches the close handler (once) and clears the suppression flag read by docBeginDocClose.
    ''' </summary>
    <CommandMethod("StartQC")>
    Public Sub StartQC()
        RemoveHandler Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.DocumentToBeDestroyed, AddressOf docBeginDocClose
        AddHandler Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.DocumentToBeDestroyed, AddressOf docBeginDocClose
        checkClosingFile = True
        suppressFileCloseCheck = False
    End Sub

    ''' <summary>
    ''' Detaches only the close handler when the assembly unloads.
    ''' </summary>
    Public Sub Terminate() Implements Autodesk.AutoCAD.Runtime.IExtensionApplication.Terminate

        RemoveHandler Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.DocumentToBeDestroyed, AddressOf docBeginDocClose
    End Sub

    ''' <summary>
    ''' Prints the assembly version to the command line and shows it with support details in a
    ''' message box.
    ''' </summary>
    <CommandMethod("QCVersion")>
    Public Sub QCVersion()
        Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Editor.WriteMessage("QC Inspector Version: " + getQuadaTec() + vbCrLf)
        MsgBox("QCInspector Suite version: " + getQuadaTec() + Chr(10) + "For Support Contact: Contoso Help Desk" + Chr(10) + "Phone: 1-555-555-0100 ext. 100" + Chr(10) + "Email: helpdesk@contoso.example", MsgBoxStyle.Information, "QCInspector")
    End Sub


    ''' <summary>
    ''' Writes the batch results to disk. With detailedReport it first writes filename plus .html,
    ''' one table per file with its exceptions and, for files with errors, a row per offending
    ''' entity, and opens it with the shell; then, in every case, it builds one QCReportFile item
    ''' per result, writes it to filename and opens that too. An empty filename writes nothing.
    ''' </summary>
    Public Shared Sub BuildReport(ByVal filename As String, ByVal QCResults As Dictionary(Of String, clsFileError),
                              ByVal entityErrors As Dictionary(Of String, clsEntityErrorList),
                              ByVal detailedReport As Boolean)
        'Get user info to add into report
        Dim user As System.Security.Principal.WindowsIdentity = System.Security.Principal.WindowsIdentity.GetCurrent()

        'Write the HTML IMPORT File-----------------------------------------------------------------------------------------------------

        If Not filename = "" Then
            If detailedReport = True Then
                ' The HTML sits beside the main report, e.g. QCInspectorReport-Autodesk.txt.html.
                Dim filename2 As String = filename + ".html"
                Dim FileWriter As IO.StreamWriter = New StreamWriter(filename2)
                FileWriter.WriteLine("<html>")
                FileWriter.WriteLine("<head><title>QC Inspector Report</title></head>")
                FileWriter.WriteLine("<body>")
                FileWriter.WriteLine("Contoso QCInspector Report     (v" + getQuadaTec() + ")")
                FileWriter.WriteLine("<br><br>")
                FileWriter.WriteLine("Report Date: " + Date.Now.ToShortDateString + " " + Date.Now.ToShortTimeString + "<br>")
                ' Values taken from paths, user names or drawing data are HTML-encoded before
                ' being written.
                FileWriter.WriteLine("Report Run By: " + System.Net.WebUtility.HtmlEncode(user.Name))
                FileWriter.WriteLine("<br>")

                For Each filer In QCResults
                    FileWriter.WriteLine("<table border=" + Chr(34) + "1" + Chr(34) + " width=" + Chr(34) + "100%" + Chr(34) + ">")
                    FileWriter.WriteLine("<tr>")
                    FileWriter.WriteLine("<td bgcolor=" + Chr(34) + "#C0C0C0" + Chr(34) + " width=" + Chr(34) + "40%" + Chr(34) + ">Filename:</td>")
                    FileWriter.WriteLine("<td bgcolor=" + Chr(34) + "#C0C0C0" + Chr(34) + " width=" + Chr(34) + "25%" + Chr(34) + ">Compliance:</td>")
                    FileWriter.WriteLine("<td bgcolor=" + Chr(34) + "#C0C0C0" + Chr(34) + " width=" + Chr(34) + "8%" + Chr(34) + ">Rule:</td>")
                    FileWriter.WriteLine("<td bgcolor=" + Chr(34) + "#C0C0C0" + Chr(34) + " width=" + Chr(34) + "12%" + Chr(34) + ">Last Modified By:</td>")
                    FileWriter.WriteLine("<td bgcolor=" + Chr(34) + "#C0C0C0" + Chr(34) + " width=" + Chr(34) + "15%" + Chr(34) + ">Last Modified Date:</td>")

                    FileWriter.WriteLine("</tr>")
                    FileWriter.WriteLine("<tr>")
                    FileWriter.WriteLine("<td>" + System.Net.WebUtility.HtmlEncode(filer.Key) + "</td>")
                    Dim criticalStr As String

                    ' A perfect score is green whatever the criticality; the no-graphical-elements
                    ' note covers files with zero counted entities.
                    If filer.Value.percent = 100 Then
                        If filer.Value.isCriticalFile = True Then
                            criticalStr = "Critical File"
                        Else

                            criticalStr = "Non-Critical File"
                        End If
                        If (filer.Value.numEntities = 0) Then
                            FileWriter.WriteLine("<td><font color=" + Chr(34) + "#008000" + Chr(34) + ">100% </font>" + criticalStr + " ( ** No Graphical Elements Found ** " + filer.Value.numErrors.ToString + " errors out of " + filer.Value.numEntities.ToString + " entities checked)")
                        Else
                            FileWriter.WriteLine("<td><font color=" + Chr(34) + "#008000" + Chr(34) + ">100% </font>" + criticalStr + " (" + filer.Value.numErrors.ToString + " errors out of " + filer.Value.numEntities.ToString + " elements checked)")
                        End If
                    Else
                        ' Failure cases are tested in order: unreadable file, recognised by the
                        ' lastSavedBy text set in ScanDBObjects' Catch, then invalid file name,
                        ' then a rule name containing "invalid".
                        If filer.Value.lastSavedBy.ToLower.Contains("corrupted") = True Then
                            FileWriter.WriteLine("<td><font color=" + Chr(34) + "#FF0000" + Chr(34) + ">0% </font> (Unable to open file)")
                        ElseIf filer.Value.inValidFilename = True Then
                            FileWriter.WriteLine("<td><font color=" + Chr(34) + "#FF0000" + Chr(34) + ">0% </font> (Invalid Filename)")

                        ElseIf filer.Value.ruleFilename.ToLower.Contains("invalid") = True Then
                            FileWriter.WriteLine("<td><font color=" + Chr(34) + "#FF0000" + Chr(34) + ">0% </font> (Invalid Rule)")

                        Else

                            If filer.Value.isCriticalFile = True Then

                                ' The HTML colours use their own thresholds, 95 for critical files
                                ' and 80 for others, not passFailPercentage: a critical file at
                                ' 93% is red here but passes in the text report.
                                If (filer.Value.percent) >= 95 Then

                                    FileWriter.WriteLine("<td><font color=" + Chr(34) + "#008000" + Chr(34) + ">" + filer.Value.percent.ToString + "% </font> Critical File (" + filer.Value.numErrors.ToString + " errors(s) out of " + filer.Value.numEntities.ToString + " elements checked)")
                                Else
                                    FileWriter.WriteLine("<td><font color=" + Chr(34) + "#FF0000" + Chr(34) + ">" + filer.Value.percent.ToString + "% </font> Critical File (" + filer.Value.numErrors.ToString + " errors(s) out of " + filer.Value.numEntities.ToString + " elements checked)")


                                End If
                            Else
                                If (filer.Value.percent >= 80) Then
                                    FileWriter.WriteLine("<td><font color=" + Chr(34) + "#008000" + Chr(34) + ">" + filer.Value.percent.ToString + "% </font> Non-Critical File (" + filer.Value.numErrors.ToString + " errors(s) out of " + filer.Value.numEntities.ToString + " elements checked)")
                                Else
                                    FileWriter.WriteLine("<td><font color=" + Chr(34) + "#FF0000" + Chr(34) + ">" + filer.Value.percent.ToString + "% </font> Non-Critical File (" + filer.Value.numErrors.ToString + " errors(s) out of " + filer.Value.numEntities.ToString + " elements checked)")

                                End If
                            End If

                        End If
                    End If

                    ' Rule names containing "invalid" are shown lowercased, with the "invalid
                    ' rule: " prefix and " encountered" suffix stripped, and tagged (Invalid
                    ' Rule).
                    If (filer.Value.ruleFilename.ToLower.Contains("invalid") = False) Then
                        FileWriter.WriteLine("<td>" + System.Net.WebUtility.HtmlEncode(filer.Value.ruleFilename) + "</td>")

                    Else
                        Dim strRuleChars As String = filer.Value.ruleFilename.ToLower().Replace("invalid rule: ", "").ToLower.Replace(" encountered", "") + " (Invalid Rule)"
                        FileWriter.WriteLine("<td>" + System.Net.WebUtility.HtmlEncode(strRuleChars) + "</td>")

                    End If
                    FileWriter.WriteLine("<td>" + System.Net.WebUtility.HtmlEncode(filer.Value.lastSavedBy) + "</td>")
                    FileWriter.WriteLine("<td>" + System.Net.WebUtility.HtmlEncode(filer.Value.lastModifiedDate) + "</td>")

                    FileWriter.WriteLine("</tr>")

                    'Build Exception if there are any
                    If filer.Value.fileExceptions IsNot Nothing Then
                        If filer.Value.fileExceptions.Count > 0 Then
                            FileWriter.WriteLine("<tr>")
                            FileWriter.WriteLine("<td colspan= " + Chr(34) + "5" + Chr(34) + " bgcolor=" + Chr(34) + "#e6e434" + Chr(34) + ">*****Exceptions</td>")
                            FileWriter.WriteLine("</tr>")
                            FileWriter.WriteLine("<tr>")

                            FileWriter.WriteLine("<td colspan= " + Chr(34) + "1" + Chr(34) + " bgcolor=" + Chr(34) + "#e6e434" + Chr(34) + ">Exception Name</td>")
                            FileWriter.WriteLine("<td colspan= " + Chr(34) + "1" + Chr(34) + " bgcolor=" + Chr(34) + "#e6e434" + Chr(34) + ">Occurences</td>")
                            FileWriter.WriteLine("<td colspan= " + Chr(34) + "3" + Chr(34) + " bgcolor=" + Chr(34) + "#e6e434" + Chr(34) + ">Exception Description</td>")
                            FileWriter.WriteLine("</tr>")
                            For Each filex In filer.Value.fileExceptions
                                FileWriter.WriteLine("<tr>")
                                FileWriter.WriteLine("<td colspan= " + Chr(34) + "1" + Chr(34) + ">" + System.Net.WebUtility.HtmlEncode(filex.Key) + "</td>")
                                FileWriter.WriteLine("<td colspan= " + Chr(34) + "1" + Chr(34) + ">" & filex.Value.numentries & "</td>")
                                FileWriter.WriteLine("<td colspan= " + Chr(34) + "3" + Chr(34) + ">" + System.Net.WebUtility.HtmlEncode(filex.Value.description) + "</td>")
                                FileWriter.WriteLine("</tr>")

                            Next

                        End If
                    End If

                    'Elements only added to log if percent is not 100 for a file.

                    If entityErrors.ContainsKey(filer.Key) Then
                        ' entityErrors has an entry only for files with at least one error, so
                        ' only those get the nested error table.
                        FileWriter.WriteLine("<tr>")
                        FileWriter.WriteLine("<td colspan=" + Chr(34) + "5" + Chr(34) + ">")

                        FileWriter.WriteLine("<table border=" + Chr(34) + "1" + Chr(34) + "width=" + Chr(34) + "100%" + Chr(34) + ">")
                        FileWriter.WriteLine("<tr>")
                        FileWriter.WriteLine("<td bgcolor=" + Chr(34) + "#FFCCCC" + Chr(34) + " colspan=" + Chr(34) + "6" + Chr(34) + ">*****Errors</td>")
                        FileWriter.WriteLine("</tr>")


                        FileWriter.WriteLine("<td bgcolor=" + Chr(34) + "#FFCCCC" + Chr(34) + ">Element Type (Level / Model)</td>")

                        FileWriter.WriteLine("<td bgcolor=" + Chr(34) + "#FFCCCC" + Chr(34) + ">Invalid Level</td>")
                        FileWriter.WriteLine("<td bgcolor=" + Chr(34) + "#FFCCCC" + Chr(34) + ">Invalid Color</td>")
                        FileWriter.WriteLine("<td bgcolor=" + Chr(34) + "#FFCCCC" + Chr(34) + ">Invalid Weight</td>")
                        FileWriter.WriteLine("<td bgcolor=" + Chr(34) + "#FFCCCC" + Chr(34) + ">Invalid Linestyle</td>")
                        FileWriter.WriteLine("</tr>")
                        ' The outer loop finds the matching file by key; Values(i) and Keys(i)
                        ' follow the dictionary's shared enumeration order, so each index refers
                        ' to one entity.
                        For Each filez As KeyValuePair(Of String, clsEntityErrorList) In entityErrors
                            If filez.Key = filer.Key Then
                                Dim i As Integer = 0
                                Dim numEnts As Integer = filez.Value.entErrors.Count - 1
                                For i = 0 To numEnts

                                    FileWriter.WriteLine("<tr>")

                                    Dim objType As String
                                    ' Rebuilds "TYPE (layer)" as "TYPE (layer / layout)" by
                                    ' dropping ")" and appending the layout name, e.g. LINE
                                    ' (A-WALL) on Model becomes LINE (A-WALL / Model).
                                    objType = filez.Value.entErrors.Values(i).objType.Replace(")", "").Replace("msdElementType", "") + " / " + filez.Value.entErrors.Values(i).model + ")"

                                    FileWriter.WriteLine("<td>" + System.Net.WebUtility.HtmlEncode(objType) + "</td>")
                                    ' Empty property columns get a non-breaking space so the cell
                                    ' still draws its border.
                                    If (filez.Value.entErrors.Values(i).invalidlayer = "") Then
                                        FileWriter.WriteLine("<td align=" + Chr(34) + "center" + Chr(34) + ">&nbsp; </td>")
                                    Else
                                        FileWriter.WriteLine("<td>" + System.Net.WebUtility.HtmlEncode(filez.Value.entErrors.Values(i).invalidlayer) + "</td>")
                                    End If
                                    If (filez.Value.entErrors.Values(i).invalidColor = "") Then
                                        FileWriter.WriteLine("<td>&nbsp; </td>")
                                    Else
                                        FileWriter.WriteLine("<td>" + System.Net.WebUtility.HtmlEncode(filez.Value.entErrors.Values(i).invalidColor) + "</td>")
                                    End If
                                    If (filez.Value.entErrors.Values(i).invalidWeight = "") Then
                                        FileWriter.WriteLine("<td>&nbsp; </td>")
                                    Else
                                        FileWriter.WriteLine("<td>" + System.Net.WebUtility.HtmlEncode(filez.Value.entErrors.Values(i).invalidWeight) + "</td>")
                                    End If
                                    If (filez.Value.entErrors.Values(i).invalidLineType = "") Then
                                        FileWriter.WriteLine("<td>&nbsp; </td>")
                                    Else
                                        FileWriter.WriteLine("<td>" + System.Net.WebUtility.HtmlEncode(filez.Value.entErrors.Values(i).invalidLineType) + "</td>")
                                    End If
                                    FileWriter.WriteLine("</tr>")
                                Next
                            End If
                        Next
                        FileWriter.WriteLine("</table>")
                        FileWriter.WriteLine("</tr>")
                    End If

                    FileWriter.WriteLine("<br><br>")
                Next

                FileWriter.Close()

                Dim fileinfo2 As FileInfo = New FileInfo(filename2)
                If fileinfo2.Exists Then
                    Dim htmlStartInfo As New System.Diagnostics.ProcessStartInfo(filename2)
                    htmlStartInfo.UseShellExecute = True
                    ' UseShellExecute opens the file with whatever program is registered for
                    ' .html.
                    System.Diagnostics.Process.Start(htmlStartInfo)
                End If
            End If
            'Write the XLSX Report file------------------------------------------------------------------------------------------------------------

            Dim quadaTec As String = getQuadaTec()
            ' This report is written on every run, detailed or not, with one item per scanned
            ' file.
            Dim newreport As QCReport.QCReportFile = New QCReport.QCReportFile
            newreport._QCReportFilename = filename
            newreport._StatusHeader = "Contoso QCInspector Status Report " + quadaTec
            newreport._ReportDate = "Report Date: " + Date.Now.ToShortDateString + " " + Date.Now.ToShortTimeString
            newreport._ReportUser = "Report Run By: " + user.Name
            newreport._QCItems = New List(Of QCReport.QCReportItem)

            For Each filer In QCResults
                Dim qcres As QCReport.QCReportItem = New QCReport.QCReportItem


                qcres._DesignFilename = "Filename: " + filer.Key
                ' Results are classified in this order: unreadable or invalid name, wrong folder,
                ' no entities, invalid rule, then pass or fail against passFailPercentage.
                If filer.Value.inValidFilename = True Then

                    ' ScanDBObjects' Catch sets both inValidFilename and lastSavedBy "Corrupted
                    ' File", which is how an unreadable file is told apart from a bad name.
                    If filer.Value.lastSavedBy.ToLower.Contains("corrupt") = True Then

                        qcres._QCStatus = "QC Status: Failed (file is either corrupt or access denied)"
                        qcres._ComplianceString = "Compliance: " + "0%"
                        qcres._Rule = "Rule: " + filer.Value.ruleFilename
                    Else
                        qcres._QCStatus = "QC Status: Failed (Invalid Filename)"
                        qcres._ComplianceString = "Compliance: " + "0%"
                        qcres._Rule = "Rule: " + "N/A (Invalid Filename)"
                    End If

                Else

                    If Not filer.Value.isFileInCorrectFolder Then
                        qcres._QCStatus = "QC Status: Failed (file not located in correct discipline folder)"
                        qcres._ComplianceString = "Compliance: " + "0%"
                        qcres._Rule = "Rule: " + filer.Value.ruleFilename
                    Else

                        If filer.Value.numEntities = 0 Then

                            qcres._QCStatus = "QC Status: Passed (>=" & passFailPercentage & "): ** No Graphical Elements Found **)"
                            qcres._ComplianceString = "Compliance: " + "100%"
                            qcres._Rule = "Rule: " + filer.Value.ruleFilename

                        Else

                            If (filer.Value.ruleFilename.ToLower.Contains("invalid")) Then
                                qcres._QCStatus = "QC Status: Failed (Invalid Rule)"
                                qcres._ComplianceString = "Compliance: " + "0%"
                                Dim strRuleChars As String = filer.Value.ruleFilename.ToLower().Replace("invalid rule: ", "").ToLower.Replace(" encountered", "") + " (Invalid Rule)"
                                qcres._Rule = "Rule: " + strRuleChars
                            Else


                                ' With the default threshold, 89% fails and 90% passes.
                                If filer.Value.percent < passFailPercentage Then

                                    qcres._QCStatus = "QC Status: Failed (<" + passFailPercentage.ToString + "%)"
                                    qcres._ComplianceString = "Compliance: " + filer.Value.percent.ToString + "% (" + filer.Value.numErrors.ToString + " error(s) out of " & filer.Value.numEntities & " entities checked)"

                                Else

                                    qcres._QCStatus = "QC Status: Passed QC (>=" + passFailPercentage.ToString + "%)"
                                    qcres._ComplianceString = "Compliance: " + filer.Value.percent.ToString + "%  (" + filer.Value.numErrors.ToString + " error(s) out of " & filer.Value.numEntities & " entities checked)"



                                End If

                                qcres._Rule = "Rule: " + filer.Value.ruleFilename
                            End If
                        End If
                    End If
                End If
                qcres._LastModifiedUser = "Last Modified By: " + filer.Value.lastSavedBy
                qcres._LastModifiedDate = "Last Modified Date: " + filer.Value.lastModifiedDate


                'Build Exception if there are any
                If filer.Value.fileExceptions IsNot Nothing Then
                    If filer.Value.fileExceptions.Count > 0 Then

                        For Each filex In filer.Value.fileExceptions
                            Dim exceptionEntry As New QCReport._ExceptionEntry
                            exceptionEntry.description = filex.Value.description
                            exceptionEntry.numEntries = filex.Value.numentries
                            ' numEntriesString is assigned from the integer count by implicit
                            ' conversion.
                            exceptionEntry.numEntriesString = exceptionEntry.numEntries
                            Dim exceptionitem As KeyValuePair(Of String, QCReport._ExceptionEntry) = New KeyValuePair(Of String, QCReport._ExceptionEntry)
                            qcres._ExceptionList.Add(filex.Key, exceptionEntry)

                        Next

                    End If
                End If

                qcres._HashCodeString = "SHA Hashcode: " + filer.Value.fileHash
                newreport._QCItems.Add(qcres)
            Next

            ' Written to the exact path returned by goodReportFilename, which checkForOverwrite
            ' already approved.
            newreport.WriteQCReportFile(filename)

            Dim hashcode As String = newreport.GenerateReportHashcode()


            Try

                Dim filer As FileInfo = New FileInfo(filename)
                If filer.Exists Then
                    Dim startInfo As New System.Diagnostics.ProcessStartInfo(filename)
                    startInfo.UseShellExecute = True


                    Dim process As New System.Diagnostics.Process
                    process.StartInfo = startInfo
                    process.Start()
                End If

            Catch ex As Autodesk.AutoCAD.Runtime.Exception

            End Try

            ' Confirms the output path on the active document's command line.
            Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Editor.WriteMessage("QC Report Completed, Output file: " + filename + " created" + vbCrLf)
        End If
    End Sub
    ''' <summary>
    ''' Returns this assembly's version as four dot-separated numbers, used in window titles and
    ''' report headers.
    ''' </summary>
    Public Shared Function getQuadaTec() As String
        Return System.Reflection.Assembly.GetExecutingAssembly.GetName.Version.ToString
    End Function

    ''' <summary>
    ''' Fills and shows a modeless grid form for one scanned file: a pass or fail label, the
    ''' compliance summary, and one row per entity error. Row cells hold layout, type text, invalid
    ''' layer, colour, weight, linetype, ObjectId text, file path and layer, in that order.
    ''' </summary>
    Public Shared Sub BuildDataGridView(ByVal activeFilename As String, ByVal entityErrors As Dictionary(Of String, clsEntityErrorList),
                                        ByVal percent As Integer, ByVal errors As Integer, ByVal totalEntities As Integer, ByVal ruleFilename As String, ByVal isCriticalFile As Boolean,
                                        Optional ByVal isFileInCorrectFolderDetail As Boolean = True)



        Dim frm As frmDataGridView = New frmDataGridView()


        ' A folder failure overrides the percentage, so even a high score shows as failed in red.
        If isFileInCorrectFolderDetail = False Then
            frm.lblCritical.Text = "QC Status: Failed (file not located in correct discipline folder)"
            frm.lblCritical.ForeColor = Color.Red
        Else

            ' Same threshold as the text report: a percentage below passFailPercentage fails.
            If percent < passFailPercentage Then

                frm.lblCritical.Text = "QC Status: Failed (<" + passFailPercentage.ToString + "%)"
                frm.lblCritical.ForeColor = Color.Red
            Else

                frm.lblCritical.Text = "QC Status: Passed (>=" + passFailPercentage.ToString + "%)"
                frm.lblCritical.ForeColor = Color.Green

            End If
        End If
        frm.errorEntities = errors
        frm.totalEntities = totalEntities
        frm.activefilename = activeFilename
        frm.rulefilename = ruleFilename
        frm.Text = "QC Quick (v" + getQuadaTec() + ")"
        frm.lblStatus.Text = "QC Compliance: " + percent.ToString + "%   (" + errors.ToString + " error(s) out of " + totalEntities.ToString + " entities checked)"
        frm.LabelRulename.Text = "Rule: " + ruleFilename
        ' Layout is suspended while rows are added one at a time and resumed before the form is
        ' shown.
        frm.DataGridView1.SuspendLayout()
        For Each fileError In entityErrors
            Dim numEnts As Integer = fileError.Value.entErrors.Count - 1

            For i As Integer = 0 To numEnts
                Dim rownum As Integer = frm.DataGridView1.Rows.Add

                Dim models As String = fileError.Value.entErrors.Values(i).model
                Dim elemtype As String = fileError.Value.entErrors.Values(i).objType
                Dim levelname As String = fileError.Value.entErrors.Values(i).layer
                Dim invalidLayerStr As String
                Dim invalidColorStr As String
                Dim invalidWeightStr As String
                Dim invalidLinestyleStr As String
                Dim objectIDStr As String
                Dim filenameStr As String


                If (fileError.Value.entErrors.Values(i).invalidlayer = "") Then
                    invalidLayerStr = ""
                Else
                    invalidLayerStr = fileError.Value.entErrors.Values(i).invalidlayer
                End If

                If (fileError.Value.entErrors.Values(i).invalidColor = "") Then
                    invalidColorStr = ""
                Else
                    invalidColorStr = fileError.Value.entErrors.Values(i).invalidColor
                End If

                If (fileError.Value.entErrors.Values(i).invalidWeight = "") Then
                    invalidWeightStr = ""
                Else
                    invalidWeightStr = fileError.Value.entErrors.Values(i).invalidWeight
                End If

                If (fileError.Value.entErrors.Values(i).invalidLineType = "") Then
                    invalidLinestyleStr = ""
                Else
                    invalidLinestyleStr = fileError.Value.entErrors.Values(i).invalidLineType
                End If
                ' Cell 6 holds ObjectId.ToString, the kind of text StrToObjectID turns back into
                ' an ObjectId.
                objectIDStr = fileError.Value.entErrors.Keys(i).ToString
                filenameStr = fileError.Key.ToString

                frm.DataGridView1.Rows(rownum).Cells(0).Value = models
                frm.DataGridView1.Rows(rownum).Cells(1).Value = elemtype
                frm.DataGridView1.Rows(rownum).Cells(2).Value = invalidLayerStr
                frm.DataGridView1.Rows(rownum).Cells(3).Value = invalidColorStr
                frm.DataGridView1.Rows(rownum).Cells(4).Value = invalidWeightStr
                frm.DataGridView1.Rows(rownum).Cells(5).Value = invalidLinestyleStr
                frm.DataGridView1.Rows(rownum).Cells(6).Value = objectIDStr
                frm.DataGridView1.Rows(rownum).Cells(7).Value = filenameStr
                frm.DataGridView1.Rows(rownum).Cells(8).Value = levelname
            Next

        Next

        frm.DataGridView1.ResumeLayout()
        frm.Show()

    End Sub
    ''' <summary>
    ''' Turns ObjectId text back into an ObjectId by removing parentheses and reading the rest as a
    ''' 64-bit integer; non-numeric text makes Convert.ToInt64 throw. The id is meaningful only in
    ''' the session that produced it.
    ''' </summary>
    Private Shared Function StrToObjectID(ByVal str As String) As ObjectId
        Dim node As String = str.Replace("(", "").Replace(")", "")
        Dim objId As New ObjectId(CType(Convert.ToInt64(node), IntPtr))
        Return objId
    End Function

    ''' <summary>
    ''' Zooms the active view to the given world-coordinate extents with a 20% margin. The extents
    ''' are moved into display coordinates with the inverse of the view's display-to-world matrix,
    ''' and the height is enlarged to keep the screen's aspect ratio when the extents are wider than
    ''' the screen.
    ''' </summary>
    Private Shared Sub ZoomLineExtents(ByVal ext As Extents3d)

        Dim doc As Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        Dim db As Database = doc.Database
        Dim ed As Editor = doc.Editor
        Try

            Using tr As Autodesk.AutoCAD.DatabaseServices.Transaction = db.TransactionManager.StartTransaction()
                Using view As Autodesk.AutoCAD.DatabaseServices.ViewTableRecord = ed.GetCurrentView()

                    ' Translate WCS coordinates to DCS
                    Dim mat As Matrix3d = _
                     Matrix3d.PlaneToWorld(view.ViewDirection)
                    mat = Matrix3d.Displacement( _
                     view.Target - Point3d.Origin) * mat
                    mat = Matrix3d.Rotation( _
                     -view.ViewTwist, _
                     view.ViewDirection, _
                     view.Target) * mat

                    ' Calculate the ratio between the current 
                    ' screen size and the extents size
                    mat = mat.Inverse()
                    ext.TransformBy(mat)
                    Dim screenRatio As Double = _
                     view.Width / view.Height

                    ' Calculate the new width & height
                    Dim viewWidth As Double

                    Dim viewHeight As Double

                    viewWidth = ext.MaxPoint.X - ext.MinPoint.X
                    viewHeight = ext.MaxPoint.Y - ext.MinPoint.Y
                    ' Example: extents 100 wide and 20 high on a screen with ratio 2 give 100 >
                    ' 40, so the height becomes 50; the view is then set to 120 by 60.
                    If viewWidth > (viewHeight * screenRatio) Then
                        viewHeight = viewWidth / screenRatio
                    End If

                    ' Set new view height, width and center.

                    ' The center needs to be transformed back from DCS
                    ' to WCS

                    Dim viewCtr As New Point2d( _
                         (ext.MaxPoint.X + ext.MinPoint.X) / 2, _
                         (ext.MaxPoint.Y + ext.MinPoint.Y) / 2)
                    view.Height = viewHeight + (viewHeight * 0.2)
                    view.Width = viewWidth + (viewWidth * 0.2)

                    ' The center comes from the transformed extents, so it is in display
                    ' coordinates, as CenterPoint expects.
                    view.CenterPoint = viewCtr
                    ed.SetCurrentView(view)

                    tr.Commit()
                End Using
            End Using

        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            MsgBox("ZoomLineExtents Exception: " + ex.Message, MsgBoxStyle.ApplicationModal)
        End Try
    End Sub

    ''' <summary>
    ''' Counts matched exceptions by trimmed name: the first match stores the trimmed description
    ''' with a count of 1, and later matches add 1. The entry is read, changed and written back
    ''' through Item, so the stored count changes whether exceptionEntry is a class or a structure.
    ''' </summary>
    Private Shared Sub recordException(ByRef fileExceptions As Dictionary(Of String, exceptionEntry), ByVal elementException As ruleExceptions)
        If fileExceptions.ContainsKey(elementException.name.Trim) Then
            Dim ent As exceptionEntry = New exceptionEntry
            fileExceptions.TryGetValue(elementException.name.Trim, ent)
            ent.numentries = ent.numentries + 1
            fileExceptions.Item(elementException.name.Trim) = ent
        Else
            Dim ent As exceptionEntry = New exceptionEntry
            ent.description = elementException.description.Trim
            ent.numentries = 1
            fileExceptions.Add(elementException.name.Trim, ent)

        End If

    End Sub
    ''' <summary>
    ''' Reads &lt;drawing folder&gt;\eng_data\&lt;rule&gt;_exception.csv when present and appends
    ''' one ruleExceptions per line with at least six non-empty fields: name, description, layer,
    ''' colour, weight, linetype. Fields are split on every comma with no quote handling, so a comma
    ''' inside a description shifts the later fields. Entries are added while the list holds 10 or
    ''' fewer, so at most 11 are stored; the next good line prints a warning and ends the read.
    ''' </summary>
    Public Shared Sub loadExceptions(ByVal rule As String, ByVal filepath As String, ByRef exceptionList As List(Of ruleExceptions))

        Dim fileinfo As FileInfo = New FileInfo(filepath)
        Dim dirname As String = fileinfo.DirectoryName
        Dim engdirectoryinfo As DirectoryInfo = New DirectoryInfo(dirname + "\eng_data")
        If engdirectoryinfo.Exists Then
            'check for an exception file
            Dim exceptionfilename As String = engdirectoryinfo.FullName + "\" + rule + "_exception.csv"

            Try
                fileinfo = New FileInfo(exceptionfilename)

                If fileinfo Is Nothing = False AndAlso fileinfo.Exists Then
                    Dim ReadLine As String
                    Dim csvvalues() As String
                    Dim objExceptionOverrides As ruleExceptions = New ruleExceptions
                    Dim openFileReader As StreamReader = New StreamReader(fileinfo.FullName)
                    ' Do ... Loop Until reads at least one line; an empty file returns Nothing,
                    ' which equals "" in a VB string comparison and is skipped.
                    Do

                        ReadLine = openFileReader.ReadLine
                        If ReadLine <> "" Then

                            csvvalues = (ReadLine.Split({","}, StringSplitOptions.None))
                            'this is a good set of strings
                            If csvvalues.Length >= 6 AndAlso csvvalues(0) <> "" AndAlso csvvalues(1) <> "" AndAlso csvvalues(2) <> "" AndAlso csvvalues(3) <> "" AndAlso
                                csvvalues(4) <> "" AndAlso csvvalues(5) <> "" Then
                                objExceptionOverrides = New ruleExceptions
                                Try


                                    objExceptionOverrides.name = csvvalues(0)
                                    objExceptionOverrides.description = csvvalues(1)
                                    objExceptionOverrides.level = csvvalues(2)
                                    objExceptionOverrides.color = csvvalues(3)
                                    objExceptionOverrides.weight = csvvalues(4)
                                    objExceptionOverrides.linestyle = csvvalues(5)
                                    If (exceptionList.Count <= maxExceptions) Then

                                        exceptionList.Add(objExceptionOverrides)
                                    Else

                                        Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Editor.WriteMessage("Exception file contains more than maximum allowed exceptions (" & maxExceptions & "): Only first (" & maxExceptions & ") will be processed" + vbCrLf)
                                        Exit Do
                                    End If
                                Catch ex As Autodesk.AutoCAD.Runtime.Exception

                                End Try
                            Else
                                'too few values or an empty value
                                Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Editor.WriteMessage("Bad Formatted Exception string encountered: " + ReadLine)
                            End If

                        End If

                    Loop Until openFileReader.Peek() = -1

                    openFileReader.Close()


                End If
            Catch ex As Autodesk.AutoCAD.Runtime.Exception

            End Try
        End If

    End Sub

    ''' <summary>
    ''' Diagnostic command that asks the user to pick an entity and prints its runtime class name
    ''' and DXF name, the DXF name being what scanBlockTableRecord filters on.
    ''' </summary>
    <CommandMethod("GetObjectID", CommandFlags.Session)>
    Public Sub GetObjectID()
        Dim doc As Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        Dim ed As Editor = doc.Editor

        Dim objID As ObjectId = ed.GetEntity("get").ObjectId
        ed.WriteMessage(Chr(10) + objID.ObjectClass.Name + ": " + objID.ObjectClass.DxfName)
    End Sub


End Class
