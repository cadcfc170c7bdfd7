Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms
Imports LandXMLNamespace
Imports LandXMLConvertFrm
Imports Xunit

''' <summary>
''' The converter form's jobs through its own handlers, on a copy of site.xml in a temp folder.
''' The file dialogs behind the output buttons are modal and are not opened here.
''' </summary>
Public Class ConvertFormTests
    Implements IDisposable

    ''' <summary>
    ''' xUnit builds a new instance for each test, so each test gets its own temp folder. Dispose
    ''' deletes that folder with everything written into it.
    ''' </summary>
    Private ReadOnly dir As String = Path.Combine(Path.GetTempPath(), "lxc123_" & Guid.NewGuid().ToString("N"))
    Private ReadOnly input As String
    Private ReadOnly frm As frmLandXMLConvert

    ''' <summary>
    ''' site.xml is copied next to the test binaries and then into the folder, because the form
    ''' derives its default output paths from the input's own folder. Show raises Load, and DoEvents
    ''' lets it finish before any test reads a control.
    ''' </summary>
    Public Sub New()
        Directory.CreateDirectory(dir)
        input = Path.Combine(dir, "site.xml")
        File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "site.xml"), input)
        frm = New frmLandXMLConvert()
        frm.Show()
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' The dialog timers are stopped first, so none ticks against a form that is closing or already
    ''' disposed.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        For Each t As Timer In dialogTimers
            t.Stop()
        Next
        frm.Close()
        frm.Dispose()
        Directory.Delete(dir, True)
    End Sub

    ''' <summary>
    ''' Reaches a designer control by name through reflection. VB exposes WithEvents fields as
    ''' properties, so GetProperty finds them. An unknown name gives Nothing, and the call then
    ''' fails with a NullReferenceException.
    ''' </summary>
    Private Function Ctl(Of T)(name As String) As T
        Return CType(GetType(frmLandXMLConvert).GetProperty(name, BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance).GetValue(frm), T)
    End Function

    ''' <summary>
    ''' Calls a private event handler with the form as sender. When no args are given,
    ''' EventArgs.Empty is passed. A test that passes its own CancelEventArgs or KeyPressEventArgs
    ''' can read Cancel or Handled from that same object after the call.
    ''' </summary>
    Private Sub Handler(name As String, Optional e As EventArgs = Nothing)
        GetType(frmLandXMLConvert).GetMethod(name, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(frm, New Object() {frm, If(e, EventArgs.Empty)})
    End Sub

    ''' <summary>
    ''' The handlers report their messages in this status strip label, so tests read the outcome
    ''' here.
    ''' </summary>
    Private ReadOnly Property Status As String
        Get
            Return Ctl(Of ToolStripStatusLabel)("ToolStripStatusLabel1").Text
        End Get
    End Property

    ''' <summary>
    ''' Builds a default output path from the input's base name. For example, Out(".srv") gives
    ''' site.srv and Out("_Grouped.xml") gives site_Grouped.xml, both in the test folder.
    ''' </summary>
    Private Function Out(ext As String) As String
        Return Path.Combine(dir, "site" & ext)
    End Function

    <Fact>
    Public Sub Load_OffersTheFourGroupingsWithFeatureCodeFirst()
        Dim combo As ComboBox = Ctl(Of ComboBox)("ComboBoxGroupBy")
        ' The order matters as well as the members: FEATURECODE comes first and is also selected.
        Assert.Equal(New Object() {GroupBy.FEATURECODE, GroupBy.POINTGROUP, GroupBy.DESCCODE, GroupBy.FEATUREPOINTGROUP}, combo.Items.Cast(Of Object).ToArray())
        Assert.Equal(GroupBy.FEATURECODE, combo.SelectedItem)
        ' With no input file chosen yet, Process is off.
        Assert.False(Ctl(Of Button)("ButtonProcess").Enabled)
    End Sub

    <Fact>
    Public Sub InputFile_FillsTheFourDefaultOutputs()
        ' Setting Text raises TextChanged at once, so the four outputs are filled before the
        ' assertions run.
        Ctl(Of TextBox)("TextBoxInput").Text = input
        Assert.Equal(Out(".srv"), Ctl(Of TextBox)("TextBoxOutSRV").Text)
        Assert.Equal(Out(".kcp"), Ctl(Of TextBox)("TextBoxOutKCP").Text)
        Assert.Equal(Out(".inp"), Ctl(Of TextBox)("TextBoxOutINP").Text)
        Assert.Equal(Out("_Grouped.xml"), Ctl(Of TextBox)("TextBoxOutXML").Text)
        Assert.True(Ctl(Of Button)("ButtonProcess").Enabled)
        ' A path to no file leaves Process off.
        Ctl(Of TextBox)("TextBoxInput").Text = Path.Combine(dir, "none.xml")
        ' Process follows whether the input file exists, not whether the box merely has text.
        Assert.False(Ctl(Of Button)("ButtonProcess").Enabled)
    End Sub

    ''' <summary>
    ''' Walks depth-first, yielding each control before its children, so controls nested inside the
    ''' dialog's panels are found too.
    ''' </summary>
    Private Shared Iterator Function AllControls(c As Control) As IEnumerable(Of Control)
        For Each x As Control In c.Controls
            Yield x
            For Each y As Control In AllControls(x)
                Yield y
            Next
        Next
    End Function

    ''' <summary>
    ''' Answers the next file dialog the form opens with its Open or Save button, after typing
    ''' typed (a full path) into its file name box when given; otherwise it keeps the name the
    ''' handler put in it.
    ''' </summary>
    Private ReadOnly dialogTimers As New List(Of Timer)

    ''' <summary>
    ''' This must be called before the handler that opens the dialog. The handler blocks in the
    ''' dialog's modal loop, and this timer ticks on that loop on the same thread. Each call adds a
    ''' timer to dialogTimers, so Dispose can stop any timer still running.
    ''' </summary>
    Private Sub AcceptNextDialog(Optional typed As String = Nothing)
        Dim t As New Timer With {.Interval = 200}
        Dim handled As New List(Of Form)
        dialogTimers.Add(t)
        AddHandler t.Tick, Sub()
                               ' The forms are copied into an array because closing one changes
                               ' Application.OpenForms while it is being looped over.
                               Dim open As Form() = Application.OpenForms.Cast(Of Form).ToArray()
                               ' Done once the dialog is gone; until then a further dialog (an
                               ' error message it raised) is closed, so none waits for a click.
                               If handled.Count > 0 AndAlso Not open.Contains(handled(0)) Then
                                   ' The first handled form is the file dialog. Once it has left
                                   ' the open forms, the job is done and this timer stops for
                                   ' good.
                                   t.Stop()
                                   Exit Sub
                               End If
                               For Each f As Form In open
                                   ' Only modal forms other than the form under test count, and
                                   ' each is handled just once across ticks.
                                   If f Is frm OrElse Not f.Modal OrElse handled.Contains(f) Then Continue For
                                   handled.Add(f)
                                   ' The first modal form seen is taken to be the file dialog. Any
                                   ' later modal form is closed unanswered.
                                   If handled.Count > 1 Then
                                           f.Close()
                                       Continue For
                                   End If
                                   Dim controls As Control() = AllControls(f).ToArray()
                                   If typed IsNot Nothing Then
                                       ' The first drop-down combo box found is taken as the file
                                       ' name box, and the given full path is typed into it.
                                       controls.OfType(Of ComboBox).First(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown).Text = typed
                                   End If
                                   ' The mnemonic ampersand is stripped, so a caption such as
                                   ' "&Open" still matches "Open".
                                   Dim accept As Button = controls.OfType(Of Button).First(Function(x) x.Text.Replace("&", "") = "Open" OrElse x.Text.Replace("&", "") = "Save")
                                   ' Calls the button's protected OnClick, which raises Click just
                                   ' as pressing the dialog's accept button would.
                                   GetType(Button).GetMethod("OnClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(accept, New Object() {EventArgs.Empty})
                               Next
                           End Sub
        t.Start()
    End Sub

    <Fact>
    Public Sub InputFileButton_SetsAllFourOutputsAfterTheDialog()
        Ctl(Of TextBox)("TextBoxInput").Text = input
        Ctl(Of TextBox)("TextBoxOutSRV").Text = Path.Combine(dir, "other.srv")
        ' The dialog is armed first, because Handler does not return until the dialog has closed.
        AcceptNextDialog()
        Handler("ButtonInputFile_Click")
        Assert.Equal(input, Ctl(Of TextBox)("TextBoxInput").Text)
        ' The SRV output had been changed to other.srv, and it is back at its default after the
        ' dialog. So the input button resets all four outputs, not only the empty ones.
        Assert.Equal(Out(".srv"), Ctl(Of TextBox)("TextBoxOutSRV").Text)
        Assert.Equal("Ready", Status)
    End Sub

    <Fact>
    Public Sub OutputButtons_TakeTheNameChosenInTheDialog()
        Ctl(Of TextBox)("TextBoxInput").Text = input
        ' The SRV button's handler has no suffix; the other three end with their kind.
        For Each kind As String In {"SRV", "KCP", "INP", "XML"}
            Dim chosen As String = Path.Combine(dir, "chosen." & kind.ToLower())
            AcceptNextDialog(chosen)
            Handler(If(kind = "SRV", "ButtonOutputFile_Click", "ButtonOutputFile" & kind & "_Click"))
            Assert.Equal(chosen, Ctl(Of TextBox)("TextBoxOut" & kind).Text)
        Next
    End Sub

    <Fact>
    Public Sub SetButtons_ResetOneOutputToItsDefault()
        Ctl(Of TextBox)("TextBoxInput").Text = input
        For Each kind As String In {"SRV", "KCP", "INP", "XML"}
            Ctl(Of TextBox)("TextBoxOut" & kind).Text = Path.Combine(dir, "other.txt")
        Next
        ' Each Set button resets only its own output, from the input's path.
        Handler("ButtonSetSRV_Click")
        Handler("ButtonSetKCP_Click")
        Handler("ButtonSetINP_Click")
        Handler("ButtonSetXML_Click")
        Assert.Equal(Out(".srv"), Ctl(Of TextBox)("TextBoxOutSRV").Text)
        Assert.Equal(Out(".kcp"), Ctl(Of TextBox)("TextBoxOutKCP").Text)
        Assert.Equal(Out(".inp"), Ctl(Of TextBox)("TextBoxOutINP").Text)
        Assert.Equal(Out("_Grouped.xml"), Ctl(Of TextBox)("TextBoxOutXML").Text)

        ' Once the input no longer exists, a Set button leaves its output unchanged and reports
        ' the missing input in the status instead.
        Ctl(Of TextBox)("TextBoxInput").Text = Path.Combine(dir, "none.xml")
        Ctl(Of TextBox)("TextBoxOutSRV").Text = "keep.srv"
        Handler("ButtonSetSRV_Click")
        Assert.Equal("keep.srv", Ctl(Of TextBox)("TextBoxOutSRV").Text)
        Assert.Equal("Input file does not exist.", Status)
    End Sub

    <Fact>
    Public Sub DefaultZ_CheckRestoresThePresetAndValidationFormatsTheNumber()
        Ctl(Of TextBox)("TextBoxInput").Text = input
        Dim check As CheckBox = Ctl(Of CheckBox)("CheckBoxDefaultZ")
        Dim box As TextBox = Ctl(Of TextBox)("TextBoxDefaultZ")
        ' Unchecking empties and disables the box; checking refills it with the preset
        ' -99999.9900.
        check.Checked = False
        Assert.Equal("", box.Text)
        Assert.False(box.Enabled)
        check.Checked = True
        Assert.Equal("-99999.9900", box.Text)
        Assert.True(box.Enabled)

        ' A valid number is accepted and rewritten with four decimals, so "12.5" becomes
        ' "12.5000".
        box.Text = "12.5"
        Dim ok As New System.ComponentModel.CancelEventArgs()
        Handler("TextBoxDefaultZ_Validating", ok)
        Assert.False(ok.Cancel)
        Assert.Equal("12.5000", box.Text)

        ' Five decimals fail the mask, and the text is rounded to four.
        box.Text = "1.23456"
        ' "1.23456" is rejected with Cancel, yet the box still shows it rounded to four decimals:
        ' 1.2346.
        Dim bad As New System.ComponentModel.CancelEventArgs()
        Handler("TextBoxDefaultZ_Validating", bad)
        Assert.True(bad.Cancel)
        Assert.Equal("1.2346", box.Text)

        ' A lone minus sign is read as zero and shown as "0.0000".
        box.Text = "-"
        Handler("TextBoxDefaultZ_Validating", New System.ComponentModel.CancelEventArgs())
        Assert.Equal("0.0000", box.Text)
    End Sub

    <Fact>
    Public Sub DefaultZ_KeyPressLetsOnlyANumberThrough()
        Dim box As TextBox = Ctl(Of TextBox)("TextBoxDefaultZ")
        box.Text = "12.5"
        ' The caret position matters because a minus sign is allowed only at position 0.
        box.SelectionStart = box.TextLength
        Dim letter As New KeyPressEventArgs("a"c)
        Handler("TextBoxDefaultZ_KeyPress", letter)
        Assert.True(letter.Handled)
        Dim dot As New KeyPressEventArgs("."c)
        ' The text already holds one dot, so a second dot is refused and the status explains why.
        Handler("TextBoxDefaultZ_KeyPress", dot)
        Assert.True(dot.Handled)
        Assert.Equal("Too many decimal(.) characters.", Status)
        Dim digit As New KeyPressEventArgs("7"c)
        Handler("TextBoxDefaultZ_KeyPress", digit)
        Assert.False(digit.Handled)
        ' A minus sign only at the start.
        Dim minus As New KeyPressEventArgs("-"c)
        Handler("TextBoxDefaultZ_KeyPress", minus)
        Assert.True(minus.Handled)
        box.SelectionStart = 0
        Dim minusFirst As New KeyPressEventArgs("-"c)
        Handler("TextBoxDefaultZ_KeyPress", minusFirst)
        Assert.False(minusFirst.Handled)
    End Sub

    <Fact>
    Public Sub Process_WritesEveryOutputAndTheLog()
        Ctl(Of TextBox)("TextBoxInput").Text = input
        ' Process runs to the end inside this call, so every output file can be read right after
        ' it returns.
        Handler("ButtonProcess_Click")

        Dim srv As String() = File.ReadAllLines(Out(".srv"))
        ' The default z of the form stands in for CL11's missing elevation.
        Assert.Contains("L B 1 2000.00  5010.00 -99999.9900 CL CL11 CTR", srv)
        Assert.Contains("CP: CL10-12", File.ReadAllText(Out(".kcp")))
        Assert.Contains("STORE CHAIN CENTER CL10 CL11 CL12", File.ReadAllLines(Out(".inp")))
        Dim grouped As String = File.ReadAllText(Out("_Grouped.xml"))
        ' The grouped file is written without an XML declaration.
        Assert.DoesNotContain("<?xml", grouped)
        Assert.Contains("<CgPoints name=""CL"">", grouped)
        Assert.Contains("<PlanFeatures name=""Chains"">", grouped)
        ' Remove raw survey metadata is checked by default.
        Assert.DoesNotContain("<Survey", grouped)
        Dim log As String = File.ReadAllText(Out("_log.txt"))
        Assert.Contains("Converting to CAiCE SRV - " & Out(".srv"), log)
        Assert.Contains("Converting to GEOPAK INP - " & Out(".inp"), log)
        Assert.Contains("Writing LandXML - " & Out("_Grouped.xml"), log)
        ' A chain that names an undefined point is logged, and the run carries on to write the
        ' outputs.
        Assert.Contains("Point EP9 in chain is not defined", log)
        ' Process is on again once the run ends.
        Assert.True(Ctl(Of Button)("ButtonProcess").Enabled)
    End Sub

    <Fact>
    Public Sub Process_LeavesOutWhatTheCheckBoxesLeaveOut()
        Ctl(Of TextBox)("TextBoxInput").Text = input
        ' A stale INP is put in place so the test can show it is removed even though no new INP is
        ' written.
        File.WriteAllText(Out(".inp"), "old")
        Ctl(Of CheckBox)("CheckBoxINPPoints").Checked = False
        Ctl(Of CheckBox)("CheckBoxINPChains").Checked = False
        Ctl(Of CheckBox)("CheckBoxSRVChains").Checked = False
        Ctl(Of CheckBox)("CheckBoxXMLChains").Checked = False
        Ctl(Of CheckBox)("CheckBoxRemoveSurveyMetadata").Checked = False
        Ctl(Of CheckBox)("CheckBoxOrderBy").Checked = False
        Handler("ButtonProcess_Click")

        ' The old INP is deleted before the run and none is written.
        Assert.False(File.Exists(Out(".inp")))
        ' With SRV chains off, the SRV file has no chain blocks, which are the lines starting with
        ' BEGIN.
        Assert.DoesNotContain(File.ReadAllLines(Out(".srv")), Function(l) l.StartsWith("BEGIN"))
        Dim grouped As String = File.ReadAllText(Out("_Grouped.xml"))
        Assert.DoesNotContain("<PlanFeatures", grouped)
        Assert.Contains("<Survey>", grouped)
        ' Without Order By every point stays in one group.
        Assert.Equal(1, System.Text.RegularExpressions.Regex.Matches(grouped, "<CgPoints ").Count)
        Assert.Contains("<CgPoint name=""STN1"">", grouped)
    End Sub

    <Fact>
    Public Sub Process_UnreadableInputIsLogged()
        ' A truncated document cannot be parsed. The failure goes to the log, and no SRV is
        ' written.
        File.WriteAllText(input, "<LandXML><CgPoints>")
        Ctl(Of TextBox)("TextBoxInput").Text = input
        Handler("ButtonProcess_Click")
        Assert.Contains("FAILED: Could not read LandXML file", File.ReadAllText(Out("_log.txt")))
        Assert.False(File.Exists(Out(".srv")))
    End Sub

    <Fact>
    Public Sub ReadmeToggle_WritesTheGuidePdf()
        Ctl(Of CheckBox)("CheckBoxReadmeGuideToggle").Checked = True
        ' The guide is written to the temp folder under a fixed name, and the status shows that
        ' full path.
        Dim pdf As String = Path.Combine(Path.GetTempPath(), "LandXML Converter.pdf")
        Assert.True(File.Exists(pdf))
        Assert.StartsWith("%PDF", File.ReadAllText(pdf))
        Assert.Equal("Reference Guide " & pdf, Status)
        Ctl(Of CheckBox)("CheckBoxReadmeGuideToggle").Checked = False
        ' Unchecking puts back the plain caption.
        Assert.Equal("Reference Guide", Ctl(Of CheckBox)("CheckBoxReadmeGuideToggle").Text)
    End Sub

End Class
