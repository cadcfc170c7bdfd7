' Drives a Windows Forms front end that takes one LandXML input file and passes it to
' ModConvert.Convert, along with four output paths, a log path, an optional default Z value and a
' grouping choice. Selecting or typing an input path fires TextBoxInput_TextChanged. That handler
' enables the output controls only when the file exists, records the result in InputExists and
' fills any empty output box with a path derived from the input name. ButtonProcess_Click then
' deletes stale outputs, runs the conversion and shows the log and copies of each produced file in
' the tab browsers. The copies go to the temp folder, are tracked in TempFiles and are deleted
' when the form closes.
Imports System.IO
Imports System.Reflection
Imports LandXMLNamespace
Imports LandXMLConvertModules

''' <summary>
''' Every default output path built in this class follows one pattern: the input's folder and base
''' name plus .srv, .kcp, .inp or _Grouped.xml. For example, C:\jobs\site.xml gives C:\jobs\site.srv
''' and C:\jobs\site_Grouped.xml.
''' </summary>
Public Class frmLandXMLConvert
    ''' <summary>
    ''' Path of the conversion log. ButtonProcess_Click builds it beside the SRV output, and the log
    ''' tab shows it on the status bar. It stays empty until the first run.
    ''' </summary>
    Private Logfile As String = ""
    ''' <summary>
    ''' Set on every input text change that parses as a path. CheckBoxDefaultZ and CheckBoxOrderBy
    ''' read it, so they enable their dependent controls only while an existing input file is
    ''' chosen.
    ''' </summary>
    Private InputExists As Boolean = False
    ''' <summary>
    ''' Preview copies written to the temp folder, removed when the form closes.
    ''' </summary>
    Private TempFiles As New System.Collections.Generic.List(Of String)

#Region "Form Events"
    ''' <summary>
    ''' The form starts with the output and process controls disabled; they become usable only
    ''' through TextBoxInput_TextChanged once an existing input file is named. The help page comes
    ''' from an embedded resource stream, so the name passed must match the resource's
    ''' namespace-qualified name.
    ''' </summary>
    Private Sub frmLandXMLConvert_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Make STAFF form var accessible for logging function
        LandXMLConvert.frmMain = Me
        ' Populate help info
        Me.WebBrowserAbout.DocumentStream = Assembly.GetAssembly(Me.GetType).GetManifestResourceStream("LandXMLConvertFrm.HTMLPageHelp.htm")

        ' Disable control elements
        TextBoxOutSRV.Enabled = False
        TextBoxOutINP.Enabled = False
        TextBoxOutKCP.Enabled = False
        ButtonOutputFileSRV.Enabled = False
        ButtonOutputFileINP.Enabled = False
        ButtonOutputFileKCP.Enabled = False
        ButtonSetINP.Enabled = False
        ButtonSetSRV.Enabled = False
        ButtonSetKCP.Enabled = False
        CheckBoxINPChains.Enabled = False
        CheckBoxINPPoints.Enabled = False
        CheckBoxKCPChains.Enabled = False
        CheckBoxKCPPoints.Enabled = False
        CheckBoxSRVChains.Enabled = False
        CheckBoxSVRPoints.Enabled = False
        CheckBoxXMLChains.Enabled = False
        CheckBoxXMLPoints.Enabled = False
        CheckBoxRemoveSurveyMetadata.Enabled = False
        ButtonProcess.Enabled = False


        ' Add application title and version based on assembly info
        Dim vers As String = My.Application.Info.Version.Major.ToString & "." & My.Application.Info.Version.Minor.ToString _
            & "." & My.Application.Info.Version.Build.ToString
        Me.Text = Me.Text & " " & vers & " " & My.Application.Info.Copyright


        ' Fillin combobox with enumerated "group by" values
        Me.ComboBoxGroupBy.Items.Clear()
        ' The items are boxed GroupBy values, so ButtonProcess_Click can read SelectedItem back as
        ' a GroupBy. UNGROUPED is not offered here; it is used only when the order-by box is
        ' unchecked.
        Me.ComboBoxGroupBy.DataSource = New Object() {GroupBy.FEATURECODE, GroupBy.POINTGROUP, _
                                                      GroupBy.DESCCODE, GroupBy.FEATUREPOINTGROUP}
        ' An empty DisplayMember makes the list show each value's ToString, which is the enum
        ' member name.
        Me.ComboBoxGroupBy.DisplayMember = ""
        ' Index 0 preselects FEATURECODE.
        Me.ComboBoxGroupBy.SelectedIndex = 0

    End Sub

    ''' <summary>
    ''' Choosing a file sets TextBoxInput first. That raises TextChanged, which enables the controls
    ''' and fills only empty output boxes. The lines after it then overwrite all four outputs, so a
    ''' newly browsed input replaces earlier output choices.
    ''' </summary>
    Private Sub ButtonInputFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonInputFile.Click
        ' Dialog to select input XML file to be processed
        With Me.OpenFileDialog1
            .FileName = Me.TextBoxInput.Text
            ' The dialog refuses names of files that don't exist, so a path chosen here normally
            ' passes the Exists test in TextChanged.
            .CheckFileExists = True
            If .ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                Me.TextBoxInput.Text = .FileName
                ' Create default output paths and filenames to be user modified
                Me.TextBoxOutSRV.Text = System.IO.Path.Combine(IO.Path.GetDirectoryName(.FileName), System.IO.Path.GetFileNameWithoutExtension(.FileName)) & ".srv"
                Me.TextBoxOutINP.Text = System.IO.Path.Combine(IO.Path.GetDirectoryName(.FileName), System.IO.Path.GetFileNameWithoutExtension(.FileName)) & ".inp"
                Me.TextBoxOutKCP.Text = System.IO.Path.Combine(IO.Path.GetDirectoryName(.FileName), System.IO.Path.GetFileNameWithoutExtension(.FileName)) & ".kcp"
                Me.TextBoxOutXML.Text = System.IO.Path.Combine(IO.Path.GetDirectoryName(.FileName), System.IO.Path.GetFileNameWithoutExtension(.FileName)) & "_Grouped.xml"
                Me.ToolStripStatusLabel1.Text = "Ready"
            End If
        End With 'Me.OpenFileDialog1
    End Sub

    ''' <summary>
    ''' Each browse button seeds its dialog with the current box text, so the dialog opens at the
    ''' present choice. It writes back only on OK; Cancel leaves the box unchanged.
    ''' </summary>
    Private Sub ButtonOutputFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonOutputFileSRV.Click
        ' Dialog to set output path and filename for CAiCE SRV data to be generated
        With Me.SaveFileDialog1
            .FileName = Me.TextBoxOutSRV.Text
            If .ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                Me.TextBoxOutSRV.Text = .FileName
            End If
        End With 'Me.SaveFileDialog1
    End Sub

    ''' <summary>
    ''' The KCP, INP and XML browse buttons follow the SRV pattern, each with its own SaveFileDialog
    ''' instance.
    ''' </summary>
    Private Sub ButtonOutputFileKCP_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonOutputFileKCP.Click
        ' Dialog to set output path and filename for CAiCE KCP data to be generated
        With Me.SaveFileDialog4
            .FileName = Me.TextBoxOutKCP.Text
            If .ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                Me.TextBoxOutKCP.Text = .FileName
            End If
        End With 'Me.SaveFileDialog4
    End Sub

    Private Sub ButtonOutputFileINP_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonOutputFileINP.Click
        ' Dialog to set output path and filename for GEOPAK INP data to be generated
        With Me.SaveFileDialog2
            .FileName = Me.TextBoxOutINP.Text
            If .ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                Me.TextBoxOutINP.Text = .FileName
            End If
        End With 'Me.SaveFileDialog2
    End Sub

    Private Sub ButtonOutputFileXML_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonOutputFileXML.Click
        ' Dialog to set output path and filename for LandXML data to be generated
        With Me.SaveFileDialog3
            .FileName = Me.TextBoxOutXML.Text
            If .ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                Me.TextBoxOutXML.Text = .FileName
            End If
        End With 'Me.SaveFileDialog3
    End Sub

    ''' <summary>
    ''' Resets the SRV box from the current input text even if the user edited it; nothing changes
    ''' when the input is missing. A path with invalid characters makes the FileInfo constructor
    ''' throw, and the catch reports it on the status bar.
    ''' </summary>
    Private Sub ButtonSetSRV_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonSetSRV.Click
        ' Set output SRV based on input filename with change of extension
        Try
            Dim input As IO.FileInfo = New System.IO.FileInfo(Me.TextBoxInput.Text)
            If input.Exists Then
                Me.TextBoxOutSRV.Text = System.IO.Path.Combine(IO.Path.GetDirectoryName(input.FullName), System.IO.Path.GetFileNameWithoutExtension(input.FullName)) & ".srv"
            Else
                ' Notify input file does not exist
                Me.ToolStripStatusLabel1.Text = "Input file does not exist."
            End If
        Catch exc As Exception
            ' Notify input file path invalid 
            Me.ToolStripStatusLabel1.Text = "Input file path is invalid. Reason: " & exc.Message
        End Try
    End Sub

    ''' <summary>
    ''' Same rule as ButtonSetSRV_Click with the .kcp extension; input C:\jobs\site.xml gives
    ''' C:\jobs\site.kcp.
    ''' </summary>
    Private Sub ButtonSetKCP_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonSetKCP.Click
        ' Set output KCP based on input filename with change of extension
        Try
            Dim input As IO.FileInfo = New System.IO.FileInfo(Me.TextBoxInput.Text)
            If input.Exists Then
                Me.TextBoxOutKCP.Text = System.IO.Path.Combine(IO.Path.GetDirectoryName(input.FullName), System.IO.Path.GetFileNameWithoutExtension(input.FullName)) & ".kcp"
            Else
                ' Notify input file does not exist
                Me.ToolStripStatusLabel1.Text = "Input file does not exist."
            End If
        Catch exc As Exception
            ' Notify input file path invalid 
            Me.ToolStripStatusLabel1.Text = "Input file path is invalid. Reason: " & exc.Message
        End Try
    End Sub

    ''' <summary>
    ''' Same rule again with .inp, so C:\jobs\site.xml gives C:\jobs\site.inp.
    ''' </summary>
    Private Sub ButtonSetINP_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonSetINP.Click
        ' Set output INP based on input filename with change of extension
        Try
            Dim input As IO.FileInfo = New System.IO.FileInfo(Me.TextBoxInput.Text)
            If input.Exists Then
                Me.TextBoxOutINP.Text = System.IO.Path.Combine(IO.Path.GetDirectoryName(input.FullName), System.IO.Path.GetFileNameWithoutExtension(input.FullName)) & ".inp"
            Else
                ' Notify input file does not exist
                Me.ToolStripStatusLabel1.Text = "Input file does not exist."
            End If
        Catch exc As Exception
            ' Notify input file path invalid 
            Me.ToolStripStatusLabel1.Text = "Input file path is invalid. Reason: " & exc.Message
        End Try
    End Sub

    Private Sub ButtonSetXML_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonSetXML.Click
        ' Set output XML based on input filename with change of extension
        Try
            Dim input As IO.FileInfo = New System.IO.FileInfo(Me.TextBoxInput.Text)
            If input.Exists Then
                ' The XML name swaps the extension for a _Grouped.xml suffix, so site.xml becomes
                ' site_Grouped.xml in the same folder.
                Me.TextBoxOutXML.Text = System.IO.Path.Combine(IO.Path.GetDirectoryName(input.FullName), System.IO.Path.GetFileNameWithoutExtension(input.FullName)) & _
                    "_Grouped.xml"
            Else
                ' Notify input file does not exist
                Me.ToolStripStatusLabel1.Text = "Input file does not exist."
            End If
        Catch exc As Exception
            ' Notify input file path invalid 
            Me.ToolStripStatusLabel1.Text = "Input file path is invalid. Reason: " & exc.Message
        End Try
    End Sub

    ''' <summary>
    ''' Runs on every keystroke and on each programmatic change of the input text, including those
    ''' made by the browse dialog and by TextBoxInput_Validated.
    ''' </summary>
    Private Sub TextBoxInput_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBoxInput.TextChanged
        ' Disable all related user input and processing button if input is changed

        Me.TextBoxOutSRV.Enabled = False
        Me.TextBoxOutINP.Enabled = False
        Me.TextBoxOutXML.Enabled = False
        Me.TextBoxOutKCP.Enabled = False
        Me.TextBoxDefaultZ.Enabled = False
        Me.ButtonOutputFileSRV.Enabled = False
        Me.ButtonOutputFileINP.Enabled = False
        Me.ButtonOutputFileXML.Enabled = False
        Me.ButtonOutputFileKCP.Enabled = False
        Me.ButtonSetINP.Enabled = False
        Me.ButtonSetSRV.Enabled = False
        Me.ButtonSetXML.Enabled = False
        Me.ButtonSetKCP.Enabled = False
        Me.CheckBoxINPChains.Enabled = False
        Me.CheckBoxINPPoints.Enabled = False
        Me.CheckBoxKCPChains.Enabled = False
        Me.CheckBoxKCPPoints.Enabled = False
        Me.CheckBoxSRVChains.Enabled = False
        Me.CheckBoxSVRPoints.Enabled = False
        Me.CheckBoxXMLChains.Enabled = False
        Me.CheckBoxXMLPoints.Enabled = False
        Me.CheckBoxRemoveSurveyMetadata.Enabled = False
        Me.ButtonProcess.Enabled = False
        Me.CheckBoxDefaultZ.Enabled = False
        Me.CheckBoxOrderBy.Enabled = False
        Me.ComboBoxGroupBy.Enabled = False

        Try
            ' An empty or malformed path makes the FileInfo constructor throw, and the empty catch
            ' below then leaves every control disabled.
            Dim input As IO.FileInfo = New System.IO.FileInfo(Me.TextBoxInput.Text)

            ' Recorded here for the checkbox handlers, which can fire later without rechecking the
            ' file.
            Me.InputExists = input.Exists()

            If input.Exists Then
                Me.TextBoxOutSRV.Enabled = True
                Me.TextBoxOutINP.Enabled = True
                Me.TextBoxOutKCP.Enabled = True
                Me.TextBoxDefaultZ.Enabled = False
                Me.ButtonOutputFileSRV.Enabled = True
                Me.ButtonOutputFileINP.Enabled = True
                Me.ButtonOutputFileKCP.Enabled = True
                Me.ButtonSetINP.Enabled = True
                Me.ButtonSetSRV.Enabled = True
                Me.ButtonSetKCP.Enabled = True
                Me.CheckBoxINPChains.Enabled = True
                Me.CheckBoxINPPoints.Enabled = True
                Me.CheckBoxKCPChains.Enabled = True
                Me.CheckBoxKCPPoints.Enabled = True
                Me.CheckBoxSRVChains.Enabled = True
                Me.CheckBoxSVRPoints.Enabled = True
                Me.ButtonProcess.Enabled = True
                Me.CheckBoxDefaultZ.Enabled = True
                ' The Z box and group combo follow their checkboxes, so a box left checked from an
                ' earlier input re-enables its field.
                Me.TextBoxDefaultZ.Enabled = Me.CheckBoxDefaultZ.Checked
                Me.CheckBoxOrderBy.Enabled = True
                Me.ComboBoxGroupBy.Enabled = Me.CheckBoxOrderBy.Checked
                Me.TextBoxOutXML.Enabled = True
                Me.ButtonOutputFileXML.Enabled = True
                Me.ButtonSetXML.Enabled = True
                Me.CheckBoxXMLChains.Enabled = True
                Me.CheckBoxXMLPoints.Enabled = True
                Me.CheckBoxRemoveSurveyMetadata.Enabled = True

                ' Only empty boxes are filled, so output paths typed or browsed earlier survive
                ' edits of the input. With input D:\a\b.xml and an empty SRV box, the box becomes
                ' D:\a\b.srv.
                If Me.TextBoxOutSRV.Text.Trim = "" Then
                    Me.TextBoxOutSRV.Text = System.IO.Path.Combine(IO.Path.GetDirectoryName(input.FullName), System.IO.Path.GetFileNameWithoutExtension(input.FullName)) & ".srv"
                End If
                If Me.TextBoxOutKCP.Text.Trim = "" Then
                    Me.TextBoxOutKCP.Text = System.IO.Path.Combine(IO.Path.GetDirectoryName(input.FullName), System.IO.Path.GetFileNameWithoutExtension(input.FullName)) & ".kcp"
                End If
                If Me.TextBoxOutINP.Text.Trim = "" Then
                    Me.TextBoxOutINP.Text = System.IO.Path.Combine(IO.Path.GetDirectoryName(input.FullName), System.IO.Path.GetFileNameWithoutExtension(input.FullName)) & ".inp"
                End If
                If Me.TextBoxOutXML.Text.Trim = "" Then
                    Me.TextBoxOutXML.Text = System.IO.Path.Combine(IO.Path.GetDirectoryName(input.FullName), System.IO.Path.GetFileNameWithoutExtension(input.FullName)) & _
                        "_Grouped.xml"
                End If
            End If
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Expands a relative entry against the process's current directory, for example site.xml to a
    ''' full path. Setting Text raises TextChanged again, which re-evaluates the enabled state for
    ''' the expanded path.
    ''' </summary>
    Private Sub TextBoxInput_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBoxInput.Validated
        Try
            'Update input path to full path name after user input
            Dim input As IO.FileInfo = New System.IO.FileInfo(Me.TextBoxInput.Text)
            Me.TextBoxInput.Text = input.FullName
        Catch
            'Ignore input validation with TextBoxInput_TextChanged() providing the warning
        End Try
    End Sub

    ''' <summary>
    ''' Runs one conversion. The two early exits come before the wait cursor and the disabled panel,
    ''' so they need no cleanup. After that point, every path, including each Exit Sub inside the
    ''' output checks, passes through the outer Finally.
    ''' </summary>
    Private Sub ButtonProcess_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonProcess.Click
        Dim inpath As String = ""

        ' Check input
        If Me.TextBoxInput.Text.Trim = "" Then
            Me.ToolStripStatusLabel1.Text = "No input file specified."
            Exit Sub
        End If

        'Clear old web browsers
        Try
            ' Each output browser is reset to the embedded clear page, so a run that writes
            ' nothing leaves no preview from an earlier run; any resource error is ignored.
            Me.WebBrowserSRVOutput.DocumentStream = Assembly.GetAssembly(Me.GetType).GetManifestResourceStream("LandXMLConvertFrm.HTMLPageClear.htm")
            Me.WebBrowserINPOutput.DocumentStream = Assembly.GetAssembly(Me.GetType).GetManifestResourceStream("LandXMLConvertFrm.HTMLPageClear.htm")
            Me.WebBrowserGroupedOutput.DocumentStream = Assembly.GetAssembly(Me.GetType).GetManifestResourceStream("LandXMLConvertFrm.HTMLPageClear.htm")
            Me.WebBrowserKCPOutput.DocumentStream = Assembly.GetAssembly(Me.GetType).GetManifestResourceStream("LandXMLConvertFrm.HTMLPageClear.htm")
        Catch exc As Exception
        End Try

        ' Get input file full path to validate
        Try
            ' GetFullPath throws for malformed text, which stops the run before any file is
            ' touched. The resolved path feeds the conversion and the log name.
            inpath = IO.Path.GetFullPath(Me.TextBoxInput.Text)
        Catch exc As Exception
            ' Notify invalid input data path
            Me.ToolStripStatusLabel1.Text = "Input file path is invalid. Reason: " & exc.Message
            Exit Sub
        End Try

        Me.Cursor = System.Windows.Forms.Cursors.WaitCursor

        'Show original XML in browser
        WebBrowserInput.Navigate("file:///" + Me.TextBoxInput.Text)

        ' Gather parameters
        Try
            Try
                Me.ButtonProcess.Enabled = False
                ' The bar is shown at 10, and DoEvents lets the form repaint the disabled button
                ' and the bar before the conversion occupies the UI thread.
                Me.ToolStripProgressBar1.Value = 10
                Me.ToolStripProgressBar1.Visible = True
                Me.ToolStripProgressBar1.Step = 10
                Application.DoEvents()

                ' The whole input panel is locked during the run, so its paths can't change
                ' between validation and conversion.
                Me.InputPanel.Enabled = False
                Dim input As IO.FileInfo = New System.IO.FileInfo(Me.TextBoxInput.Text)
                ' The file is rechecked here because it may have been removed since TextChanged
                ' enabled the button.
                If input.Exists Then
                    ' Validate output paths
                    Dim outpath As String = ""
                    Dim kcppath As String = ""
                    Dim inppath As String = ""
                    Dim xmlpath As String = ""

                    ' Check SRV output path and delete any existing file
                    Try
                        ' Existing outputs are deleted before converting, so the Exists checks
                        ' after ModConvert.Convert find only files written by this run. A file
                        ' that can't be deleted, such as one locked by another process, aborts the
                        ' run through the Finally.
                        outpath = IO.Path.GetFullPath(Me.TextBoxOutSRV.Text)
                        Dim outp As IO.FileInfo = New System.IO.FileInfo(outpath)
                        If outp.Exists Then
                            outp.Delete()
                            Me.ToolStripStatusLabel1.Text = "Output file exists. Conversion will overwrite."
                        End If
                    Catch exc As Exception
                        ' Notify invalid output data path
                        Me.ToolStripStatusLabel1.Text = "Output file error. " & exc.Message
                        outpath = ""
                        Exit Sub
                    End Try

                    ' Check KCP output path and delete any existing file
                    Try
                        ' The checks run in the order SRV, KCP, INP, XML. A failure at any stage
                        ' stops the run after the earlier outputs have already been deleted.
                        kcppath = IO.Path.GetFullPath(Me.TextBoxOutKCP.Text)
                        Dim outp As IO.FileInfo = New System.IO.FileInfo(kcppath)
                        If outp.Exists Then
                            outp.Delete()
                            Me.ToolStripStatusLabel1.Text = "Output file exists. Conversion will overwrite."
                        End If
                    Catch exc As Exception
                        ' Notify invalid output data path
                        Me.ToolStripStatusLabel1.Text = "Output file error. " & exc.Message
                        kcppath = ""
                        Exit Sub
                    End Try

                    ' Check INP output path and delete any existing file
                    Try
                        inppath = IO.Path.GetFullPath(Me.TextBoxOutINP.Text)
                        Dim outp As IO.FileInfo = New System.IO.FileInfo(inppath)
                        If outp.Exists Then
                            outp.Delete()
                            Me.ToolStripStatusLabel1.Text = "Output file exists. Conversion will overwrite."
                        End If
                    Catch exc As Exception
                        ' Notify invalid output data path
                        Me.ToolStripStatusLabel1.Text = "Output file error. " & exc.Message
                        inppath = ""
                        Exit Sub
                    End Try

                    ' Check XML output path and delete any existing file
                    Try
                        xmlpath = IO.Path.GetFullPath(Me.TextBoxOutXML.Text)
                        Dim outp As IO.FileInfo = New System.IO.FileInfo(xmlpath)
                        If outp.Exists Then
                            outp.Delete()
                            Me.ToolStripStatusLabel1.Text = "Output file exists. Conversion will overwrite."
                        End If
                    Catch exc As Exception
                        ' Notify invalid output data path
                        Me.ToolStripStatusLabel1.Text = "Output file error. " & exc.Message
                        xmlpath = ""
                        Exit Sub
                    End Try


                    ' Set default output paths based on input path while changing extension
                    If outpath.Trim = "" Then
                        outpath = System.IO.Path.Combine(IO.Path.GetDirectoryName(inpath), System.IO.Path.GetFileNameWithoutExtension(inpath) & ".srv")
                        Me.TextBoxOutSRV.Text = outpath
                    End If
                    If kcppath.Trim = "" Then
                        kcppath = System.IO.Path.Combine(IO.Path.GetDirectoryName(inpath), System.IO.Path.GetFileNameWithoutExtension(inpath) & ".kcp")
                        Me.TextBoxOutKCP.Text = kcppath
                    End If
                    If inppath.Trim = "" Then
                        inppath = System.IO.Path.Combine(IO.Path.GetDirectoryName(inpath), System.IO.Path.GetFileNameWithoutExtension(inpath) & ".inp")
                        Me.TextBoxOutINP.Text = inppath
                    End If
                    If xmlpath.Trim = "" Then
                        xmlpath = System.IO.Path.Combine(IO.Path.GetDirectoryName(inpath), System.IO.Path.GetFileNameWithoutExtension(inpath) & "_Grouped.xml")
                        Me.TextBoxOutXML.Text = xmlpath
                    End If

                    ' Repaint form
                    Me.Refresh()

                    ' Set Logfile next to output and get defaultZ
                    Me.Logfile = System.IO.Path.Combine(IO.Path.GetDirectoryName(outpath), System.IO.Path.GetFileNameWithoutExtension(inpath) & "_log.txt")
                    ' Logfile was just built from the SRV output folder and the input base name.
                    ' Input C:\data\site.xml with SRV output D:\out\x.srv gives
                    ' D:\out\site_log.txt, which is also shown on the status bar.
                    Me.ToolStripStatusLabel1.Text = Me.Logfile
                    ' The Z text is passed as entered after trimming. It is empty when
                    ' CheckBoxDefaultZ is off, because unchecking clears the box.
                    Dim consts As String = Trim(Me.TextBoxDefaultZ.Text)

                    ' Trigger conversion
                    Dim args() As String = {inpath, outpath, kcppath, inppath, Me.Logfile, consts}
                    ' args holds the input, SRV, KCP, INP, log and Z text in that order, and
                    ' Convert receives them by position. Grouping defaults to UNGROUPED and takes
                    ' the combo's choice only when CheckBoxOrderBy is checked.
                    Dim sortyBy As GroupBy = GroupBy.UNGROUPED
                    ' SelectedItem is an Object holding a boxed GroupBy, which is converted back
                    ' implicitly.
                    If Me.CheckBoxOrderBy.Checked Then sortyBy = Me.ComboBoxGroupBy.SelectedItem
                    ' The call runs on the UI thread, so the form stays unresponsive until it
                    ' returns. Any exception it throws is reported by the inner catch below.
                    ModConvert.Convert(args, sortyBy)

                    ' The log browser is navigated only if the conversion produced a log file.
                    If New IO.FileInfo(Me.Logfile).Exists Then
                        ' Show logfile in browser
                        Me.WebBrowserLog.Navigate("file:///" & Me.Logfile)
                    End If

                    'Show CAiCE output data in browser
                    If New IO.FileInfo(Me.TextBoxOutSRV.Text).Exists Then
                        ' GetTempFileName returns a full path and creates an empty file, so
                        ' Combine returns that path unchanged. Adding .txt gives a fresh name such
                        ' as tmp1.tmp.txt beside the placeholder, and the .txt extension makes the
                        ' browser show the output as plain text.
                        Dim tmpfile As String = System.IO.Path.Combine(System.IO.Path.GetTempPath, System.IO.Path.GetTempFileName) & ".txt"
                        FileCopy(Me.TextBoxOutSRV.Text, tmpfile)
                        ' TrackTempFile removes the tmp1.tmp placeholder and records the copy for
                        ' deletion on close.
                        TrackTempFile(tmpfile, ".txt")
                        Me.WebBrowserSRVOutput.Navigate("file:///" & tmpfile)
                    End If

                    'Show CAiCE KCP output data in browser
                    If New IO.FileInfo(Me.TextBoxOutKCP.Text).Exists Then
                        Dim tmpfile As String = System.IO.Path.Combine(System.IO.Path.GetTempPath, System.IO.Path.GetTempFileName) & ".txt"
                        FileCopy(Me.TextBoxOutKCP.Text, tmpfile)
                        TrackTempFile(tmpfile, ".txt")
                        Me.WebBrowserKCPOutput.Navigate("file:///" & tmpfile)
                    End If

                    'Show GEOPAK output data in browser
                    If New IO.FileInfo(Me.TextBoxOutINP.Text).Exists Then
                        Dim tmpfile As String = System.IO.Path.Combine(System.IO.Path.GetTempPath, System.IO.Path.GetTempFileName) & ".txt"
                        FileCopy(Me.TextBoxOutINP.Text, tmpfile)
                        TrackTempFile(tmpfile, ".txt")
                        Me.WebBrowserINPOutput.Navigate("file:///" & tmpfile)
                    End If

                    'Show XML output data in browser
                    If New IO.FileInfo(Me.TextBoxOutXML.Text).Exists Then
                        ' The XML copy keeps a _Grouped.xml ending so the browser shows it as XML.
                        ' The same suffix is passed to TrackTempFile so it can strip the name back
                        ' to the placeholder.
                        Dim tmpfile As String = System.IO.Path.Combine(System.IO.Path.GetTempPath, System.IO.Path.GetTempFileName) & "_Grouped.xml"
                        FileCopy(Me.TextBoxOutXML.Text, tmpfile)
                        TrackTempFile(tmpfile, "_Grouped.xml")
                        Me.WebBrowserGroupedOutput.Navigate("file:///" & tmpfile)
                    End If

                Else
                    ' Notify input file does not exist
                    Me.ToolStripStatusLabel1.Text = "Input file does not exist."
                End If
            Catch exc As Exception
                ' Other processing error
                Me.ToolStripStatusLabel1.Text = "Error processing input file. Reason: " & exc.Message
            End Try
        Finally
            'Set Defaults
            Me.ToolStripProgressBar1.Visible = False
            ' This block runs after success, after any caught error and after every Exit Sub
            ' inside the outer Try, so the panel, cursor and button are restored after each run.
            Me.ToolStripProgressBar1.Value = 0
            Me.InputPanel.Enabled = True

            Me.Cursor = System.Windows.Forms.Cursors.Default
            Me.ButtonProcess.Enabled = True
        End Try
    End Sub

    ''' <summary>
    ''' Shows on the status bar the path behind the tab just selected. Only the log tab reads the
    ''' Logfile field, which is empty before the first run.
    ''' </summary>
    Private Sub TabControl1_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TabControl1.SelectedIndexChanged
        Dim t As TabControl = sender
        If t.SelectedTab Is TabPageInput Then Me.ToolStripStatusLabel1.Text = Me.TextBoxInput.Text
        If t.SelectedTab Is TabPageOutputCAiCEOutput Then Me.ToolStripStatusLabel1.Text = Me.TextBoxOutSRV.Text
        If t.SelectedTab Is TabPageOutputCAICEKCPOutput Then Me.ToolStripStatusLabel1.Text = Me.TextBoxOutKCP.Text
        If t.SelectedTab Is TabPageOutputGeopakOutput Then Me.ToolStripStatusLabel1.Text = Me.TextBoxOutINP.Text
        If t.SelectedTab Is TabPageLandXMLOutput Then Me.ToolStripStatusLabel1.Text = Me.TextBoxOutXML.Text
        If t.SelectedTab Is TabPageConversionLog Then Me.ToolStripStatusLabel1.Text = Me.Logfile
        If t.SelectedTab Is TabPageAbout Then Me.ToolStripStatusLabel1.Text = "About " & My.Application.Info.ProductName
    End Sub

    ''' <summary>
    ''' Checking fills the box with -99999.9900 but enables it only when an existing input is
    ''' chosen. Unchecking empties the box, so ButtonProcess_Click passes an empty Z text.
    ''' </summary>
    Private Sub CheckBoxDefaultZ_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBoxDefaultZ.CheckedChanged
        If Me.CheckBoxDefaultZ.Checked Then
            Me.TextBoxDefaultZ.Text = "-99999.9900"
            If Me.InputExists Then Me.TextBoxDefaultZ.Enabled = True
        Else
            Me.TextBoxDefaultZ.Text = ""
            Me.TextBoxDefaultZ.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Filters keystrokes so the box can hold only an optional leading minus, digits and one
    ''' period. Exit Try marks an accepted key and falls through to the Ready status at the end.
    ''' Rejected keys beep and set e.Handled, so the character never reaches the text.
    ''' </summary>
    Private Sub TextBoxDefaultZ_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBoxDefaultZ.KeyPress
        Try
            ' Selection of text in text box when key press occurs
            Dim Selection As String = ""

            'Does the textbox have any text selected?
            If Me.TextBoxDefaultZ.SelectionLength > 0 Then
                'yes, get everything but the selection
                For x = 0 To Me.TextBoxDefaultZ.TextLength - 1
                    ' Selection is built as the text that remains once the selection is replaced,
                    ' so the duplicate checks below ignore a period or minus about to be
                    ' overwritten. With 12.5 and .5 selected, Selection is 12 and a typed period
                    ' is allowed.
                    If x < Me.TextBoxDefaultZ.SelectionStart Or x >= Me.TextBoxDefaultZ.SelectionStart + Me.TextBoxDefaultZ.SelectionLength Then
                        Selection = Selection & Me.TextBoxDefaultZ.Text(x)
                    End If
                Next
            Else
                'textbox has no selected text
                Selection = Me.TextBoxDefaultZ.Text
            End If

            ' Allow control characters
            If Char.IsControl(e.KeyChar) Then
                ' Enter moves focus to the process button, or back to the input box when
                ' processing is disabled, and is swallowed. Backspace and other control keys pass
                ' through untouched.
                If e.KeyChar = vbCr Then
                    If Me.ButtonProcess.Enabled Then
                        Me.ButtonProcess.Select()
                    Else
                        Me.TextBoxInput.Select()
                    End If
                    e.Handled = True
                End If
                Exit Try
            End If

            'Make sure that adding a character doesn't break our validation mask
            If Selection.Length = Me.TextBoxDefaultZ.MaxLength Then
                ' The test counts only the remaining text, so replacing a selection in a full box
                ' still goes on to the checks below. With ten characters, a MaxLength of ten and
                ' two characters selected, Selection has eight.
                Me.ToolStripStatusLabel1.Text = "Maximum number of characters exceeded."
                Exit Sub
            End If

            If Char.IsDigit(e.KeyChar) Then
                ' Digits are OK
                Exit Try
            ElseIf e.KeyChar = "." Then
                ' Period is not OK if there is already another period
                If InStr(Selection, ".") = 0 Then
                    Exit Try
                Else
                    Me.ToolStripStatusLabel1.Text = "Too many decimal(.) characters."
                End If
            ElseIf e.KeyChar = "-" Then
                ' Minus sign not OK if already in elevation
                If InStr(Selection, "-") Then
                    ' InStr returns the 1-based position or 0, and any nonzero position counts as
                    ' True, so a second minus is rejected.
                    Me.ToolStripStatusLabel1.Text = "Minus sign(-) already in text field."
                Else
                    ' Only allow minus sign at starting position to change sign
                    If Me.TextBoxDefaultZ.SelectionStart = 0 Then Exit Try
                    ' A minus is accepted only with the caret at the start, so typing it before
                    ' 12.5 gives -12.5, while typing it after the 1 is refused.
                    Me.ToolStripStatusLabel1.Text = "Invalid character position for minus sign(-)."
                End If
            Else
                Me.ToolStripStatusLabel1.Text = "Invalid character for Z value."
            End If
            ' Every rejected character reaches this point. The beep and e.Handled drop the key,
            ' and Exit Sub keeps the error message on the status bar.
            Beep()
            e.Handled = True
            Exit Sub
        Catch exc As Exception
            Me.ToolStripStatusLabel1.Text = "Error parsing Z value input. Reason: " & exc.Message
            Exit Sub
        End Try
        ' Reached only through Exit Try, that is, for accepted characters and control keys.
        Me.ToolStripStatusLabel1.Text = "Ready"
    End Sub

    ''' <summary>
    ''' Runs when focus leaves the box. The pattern accepts an optional minus, digits, and an
    ''' optional period with up to four decimals. A failed match cancels the focus change, so the
    ''' user must correct the entry.
    ''' </summary>
    Private Sub TextBoxDefaultZ_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles TextBoxDefaultZ.Validating
        Try
            ' Validate Dec numeric field
            Dim testReg As System.Text.RegularExpressions.Regex = New System.Text.RegularExpressions.Regex("^-?(\d{0,10})+(\.\d{0,4})?$")
            ' For example, -12.5 and 7. match, 1.23456 fails on its fifth decimal, and the empty
            ' string matches.
            If testReg.IsMatch(Me.TextBoxDefaultZ.Text) Then
                Me.ToolStripStatusLabel1.Text = "Ready"
            Else
                Beep()
                e.Cancel = True
                Me.ToolStripStatusLabel1.Text = "Invalid text string for Z value input."
            End If
        Catch exc As Exception
            Me.ToolStripStatusLabel1.Text = "Error validating Z value input. Reason: " & exc.Message
        End Try

        ' Set elevation value
        Select Case Me.TextBoxDefaultZ.Text.Trim
            ' A lone sign or period, or a sign followed by a period, is set to zero directly
            ' instead of being parsed.
            Case ".", "-", "-."
                Me.TextBoxDefaultZ.Text = "0.0000"
            ' Val reads the leading number and F4 fixes four decimals, so -12.5 becomes -12.5000
            ' and an empty box becomes 0.0000.
            Case Else
                ' Make sure z value is formatted number
                Me.TextBoxDefaultZ.Text = Val(Me.TextBoxDefaultZ.Text).ToString("F4")
        End Select

    End Sub

    ''' <summary>
    ''' The combo is enabled only when ordering is checked and an existing input was found.
    ''' ButtonProcess_Click reads the combo only while the box is checked.
    ''' </summary>
    Private Sub CheckBoxSortBy_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CheckBoxOrderBy.CheckedChanged
        Dim checked As Boolean = Me.CheckBoxOrderBy.Checked And Me.InputExists
        Me.ComboBoxGroupBy.Enabled = checked
    End Sub

    ''' <summary>
    ''' The checkbox caption names the view that the next click switches to. Checking extracts the
    ''' embedded PDF through modUtilities.StreamEmbeddedResource and navigates to the returned path.
    ''' Unchecking reloads the embedded HTML help, as on load.
    ''' </summary>
    Private Sub CheckBoxReadmeGuideToggle_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBoxReadmeGuideToggle.CheckedChanged
        If Me.CheckBoxReadmeGuideToggle.Checked Then
            Me.CheckBoxReadmeGuideToggle.Text = "Readme Text"
            Dim pdffile As String = modUtilities.StreamEmbeddedResource("LandXML Converter.pdf")
            Me.WebBrowserAbout.Navigate("file:///" & pdffile)
            Me.ToolStripStatusLabel1.Text = "Reference Guide " & pdffile
        Else
            Me.CheckBoxReadmeGuideToggle.Text = "Reference Guide"
            ' Repopulate help info
            Me.WebBrowserAbout.DocumentStream = Assembly.GetAssembly(Me.GetType).GetManifestResourceStream("LandXMLConvertFrm.HTMLPageHelp.htm")
            Me.ToolStripStatusLabel1.Text = "About " & My.Application.Info.ProductName
        End If
    End Sub


    ''' <summary>
    ''' Deletes each tracked preview copy. A file that cannot be deleted is skipped silently, and
    ''' the list is emptied afterwards.
    ''' </summary>
    Private Sub frmLandXMLConvert_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed
        ' Remove preview copies left in the temp folder
        For Each f As String In Me.TempFiles
            Try
                IO.File.Delete(f)
            Catch
            End Try
        Next
        Me.TempFiles.Clear()
    End Sub

    ''' <summary>
    ''' Removes the empty placeholder made by GetTempFileName and remembers the preview copy.
    ''' </summary>
    Private Sub TrackTempFile(ByVal tmpfile As String, ByVal suffix As String)
        ' The placeholder name is the tracked path minus its suffix: for tmp1.tmp.txt and suffix
        ' .txt, the empty tmp1.tmp is deleted. A failed delete is ignored, and the copy is
        ' recorded either way so FormClosed still removes it.
        Try
            IO.File.Delete(tmpfile.Substring(0, tmpfile.Length - suffix.Length))
        Catch
        End Try
        Me.TempFiles.Add(tmpfile)
    End Sub

#End Region
    'End of form events ********************************************************


End Class
