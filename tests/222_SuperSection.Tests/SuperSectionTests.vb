Imports System.IO
Imports SuperSection
Imports Ustation
Imports Xunit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The bridge-section form as the program starts it (Sub New reads SuperSectionData.xml and SuperSectionSettings.xml
''' beside the program), its File, copy, option, hover and Draw handlers, and the beam-to-beam width and suggested scale
''' they rest on. Message boxes and file dialogs are answered by the host stand-in's ModalDriver.
''' </summary>
Public Class SuperSectionTests
    Implements IDisposable

    ''' <summary>
    ''' Each test gets its own folder, so saved .ssx files and the Draw test's files never collide.
    ''' </summary>
    Private ReadOnly dir As String = Path.Combine(Path.GetTempPath(), "supersection222-" & Guid.NewGuid().ToString("N"))
    ''' <summary>
    ''' Field initializers run before the body of Sub New, so the driver is ready before the form is
    ''' built. That is why message boxes raised while the form loads its files are captured, and the
    ''' first test can check for none.
    ''' </summary>
    Private ReadOnly driver As New ModalDriver()
    Private ReadOnly form As frmSuperSection

    Public Sub New()
        Directory.CreateDirectory(dir)
        ' A new form per test means every test starts from the data file's values, such as deck
        ' width 40.
        form = New frmSuperSection()
    End Sub

    ''' <summary>
    ''' The driver is released first, then the form, then the folder with all files written into it.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        driver.Dispose()
        form.Dispose()
        Directory.Delete(dir, True)
    End Sub

    Private Function Box(Of T As Control)(name As String) As T
        ' Find with True searches nested group boxes and tab pages too. (0) takes the first match,
        ' and an empty result throws.
        Return CType(form.Controls.Find(name, True)(0), T)
    End Function

    Private Sub Click(handler As String)
        ' Calls a handler by its name, with a Nothing sender and EventArgs.Empty, without going
        ' through the button itself.
        ModalDriver.Call(form, handler, Nothing, EventArgs.Empty)
    End Sub

    <Fact>
    Public Sub Start_FillsTheFormFromTheDataFileAndSuggestsTheScaleTheSectionFits()
        ' The assertion message joins any captured messages, so a failure shows what was asked.
        Assert.True(driver.Messages.Count = 0, String.Join("|", driver.Messages))
        Assert.Equal("40", Box(Of TextBox)("txtDeckWidth").Text)
        Assert.Equal("Type II", Box(Of ComboBox)("cboxMainBeams").SelectedItem)
        Assert.Equal("32"" F-Shape", Box(Of ComboBox)("cboxLeftTrafficBarrier").SelectedItem)
        ' Coping to coping: 2 x (20 gutter + 1.5 railing + 0.25 coping offset) = 43.5; at 1/2" (24) it is 1.81 wide,
        ' past the sheet's 1.25; at 1/4" (48) it is 0.91.
        Assert.Equal("1/4"" = 1'-0""", CType(Box(Of ComboBox)("cboxScale").SelectedItem, SuperSectionSettingsDrawingOptionsTextScalesScale).Label)
    End Sub

    <Fact>
    Public Sub CopyLeft_CopiesTheLeftGirderToTheMainAndRightGirders()
        Box(Of TextBox)("txtLeftTopFlangeWidth").Text = "2.5"
        Box(Of TextBox)("txtLeftWebHeight").Text = "6"
        ' Both clicks copy from the left girder: first into the main girder, then into the right
        ' one.
        Click("cmdMainCopyLeft_Click")
        Click("cmdRightCopyLeft_Click")
        Assert.Equal("2.5", Box(Of TextBox)("txtTopFlangeWidth").Text)
        Assert.Equal("6", Box(Of TextBox)("txtWebHeight").Text)
        Assert.Equal("2.5", Box(Of TextBox)("txtRightTopFlangeWidth").Text)
        Assert.Equal("6", Box(Of TextBox)("txtRightWebHeight").Text)
    End Sub

    <Fact>
    Public Sub SaveAsThenOpen_WritesTheSectionAndReadsItBackAfterAskingToSaveChanges()
        Dim file As String = Path.Combine(dir, "bridge.ssx")
        ' The file dialog answers with the test's path, and any message box is answered No.
        driver.OnFileDialog(Function(d) file).OnMessageBox(Function(text) DialogResult.No)
        Box(Of TextBox)("txtDeckWidth").Text = "44"
        Click("SaveAsToolStripMenuItem_Click")
        Assert.Contains("<DeckWidth>44</DeckWidth>", System.IO.File.ReadAllText(file))
        ' After Save As, the form's caption ends with the saved path.
        Assert.EndsWith(file, form.Text)

        Box(Of TextBox)("txtDeckWidth").Text = "60"
        ' Toggling the check box, on top of the width change, leaves unsaved changes. Opening then
        ' asks about them; answering No drops the 60 and loads the file's 44.
        Box(Of CheckBox)("cbDrawBeam").Checked = Not Box(Of CheckBox)("cbDrawBeam").Checked
        Click("OpenToolStripMenuItem_Click")
        Assert.Contains(driver.Messages, Function(m) m.StartsWith("Current data has been modified."))
        Assert.Equal("44", Box(Of TextBox)("txtDeckWidth").Text)
    End Sub

    <Fact>
    Public Sub Exit_AsksToSaveChangesBeforeClosing()
        ' The form is shown first so that its Visible becoming False proves the exit closed it.
        form.Show()
        Box(Of CheckBox)("cbDrawBeam").Checked = Not Box(Of CheckBox)("cbDrawBeam").Checked
        driver.OnMessageBox(Function(text) DialogResult.No)
        Click("cmdExit_Click")
        Assert.Contains(driver.Messages, Function(m) m.StartsWith("Current data has been modified."))
        Assert.False(form.Visible)
    End Sub

    <Fact>
    Public Sub FlatSlab_DisablesTheBeamDefinitionAndSpacing()
        Dim definition As GroupBox = Box(Of GroupBox)("gbBeamDefinition"), spacing As GroupBox = Box(Of GroupBox)("gbBeamSpacing")
        Box(Of CheckBox)("cbFlatSlab").Checked = True
        Assert.False(definition.Enabled)
        Assert.False(spacing.Enabled)
        Box(Of CheckBox)("cbFlatSlab").Checked = False
        Assert.True(definition.Enabled)
        Assert.True(spacing.Enabled)
    End Sub

    <Fact>
    Public Sub HoverOverARightGirderField_ShowsTheGirderHelpAndLeavingClearsIt()
        Dim field As TextBox = Box(Of TextBox)("txtRightTopFlangeWidth")
        ' The hover and leave handlers are given the right girder text box as sender.
        ModalDriver.Call(form, "txtRightGirder_MouseHover", field, EventArgs.Empty)
        Assert.Equal("Enter steel girder properties", Box(Of Label)("lblBeamTooltip").Text)
        Assert.NotNull(Box(Of PictureBox)("pbBeams").Image)
        ModalDriver.Call(form, "txtRightGirder_MouseLeave", field, EventArgs.Empty)
        Assert.Equal("", Box(Of Label)("lblBeamTooltip").Text)
        Assert.Null(Box(Of PictureBox)("pbBeams").Image)
    End Sub

    <Fact>
    Public Sub ConstantSpacing_SpansTheWidthBetweenTheOuterBeams()
        Dim constant As CheckBox = Box(Of CheckBox)("cbConstantBeamSpacing")
        constant.Checked = Not constant.Checked
        ' Each change of Checked runs the box's CheckedChanged handler, so toggling twice leaves
        ' it as it was but makes the form recompute the spacing.
        constant.Checked = Not constant.Checked
        ' 43.5 coping to coping less the two 3.5 beam offsets, over the one space between two beams.
        Assert.Equal("2", Box(Of TextBox)("txtNumberOfBeams").Text)
        Assert.Equal("36.5", Box(Of TextBox)("txtBeamSpace1").Text)
    End Sub

    <Fact>
    Public Sub Draw_CopiesTheSeedOverTheDestinationBeforeStartingTheHost()
        Dim seed As String = Path.Combine(dir, "seed.dgn"), target As String = Path.Combine(dir, "section.dgn")
        Dim host As String = Path.Combine(dir, "ustation.exe"), config As String = Path.Combine(dir, "user.ucf")
        System.IO.File.WriteAllText(seed, "seed")
        System.IO.File.WriteAllText(target, "old drawing")
        ' The host path points at a text file, so starting the host cannot succeed. The assertion
        ' on target shows the seed was copied over "old drawing" before that attempt.
        System.IO.File.WriteAllText(host, "not a program")
        System.IO.File.WriteAllText(config, "")
        Box(Of TextBox)("txtUstation").Text = host
        Box(Of TextBox)("txtUserConfig").Text = config
        Box(Of TextBox)("txtSeedFile").Text = seed
        Box(Of TextBox)("txtDestinationPath").Text = target
        Click("cmdDraw_Click")
        Assert.Equal("seed", System.IO.File.ReadAllText(target))
        Assert.Contains(driver.Messages, Function(m) m.StartsWith("Could not attach to MicroStation session"))
    End Sub

    <Fact>
    Public Sub Draw_StopsOnMissingPathsAndOnFewerThanTwoBeams()
        ' All four path boxes are emptied, so Draw reaches the missing-path check.
        For Each name As String In {"txtUstation", "txtUserConfig", "txtSeedFile", "txtDestinationPath"}
            Box(Of TextBox)(name).Text = ""
        Next
        Click("cmdDraw_Click")
        Assert.Contains(driver.Messages, Function(m) m.Contains("filename location not specified"))
        ' Clearing the messages makes the next assertion see only what the second click produced.
        driver.Messages.Clear()
        Box(Of TextBox)("txtNumberOfBeams").Text = "1"
        Click("cmdDraw_Click")
        ' The paths are still empty, yet this is the only message, so a beam count below two stops
        ' Draw before any path is checked.
        Assert.Equal({"Number of Beams must be atleast 2"}, driver.Messages)
    End Sub

    <Fact>
    Public Sub SaveAfterOpen_WritesTheEditedFormToTheOpenedFile()
        Dim first As String = Path.Combine(dir, "first.ssx"), second As String = Path.Combine(dir, "second.ssx")
        driver.OnFileDialog(Function(d) first)
        Click("SaveAsToolStripMenuItem_Click")
        ' second starts as an exact copy of first. Save after Open must write to second, and first
        ' keeps the data file's 40.
        System.IO.File.Copy(first, second)
        driver.OnFileDialog(Function(d) second)
        Click("OpenToolStripMenuItem_Click")
        Box(Of TextBox)("txtDeckWidth").Text = "52"
        Click("SaveToolStripMenuItem_Click")
        Assert.Contains("<DeckWidth>52</DeckWidth>", System.IO.File.ReadAllText(second))
        Assert.Contains("<DeckWidth>40</DeckWidth>", System.IO.File.ReadAllText(first))
    End Sub

    <Fact>
    Public Sub VariableSpacing_SavesTheLastBoxesAndPassesOverEmptyOnes()
        Dim file As String = Path.Combine(dir, "spacings.ssx")
        driver.OnFileDialog(Function(d) file)
        ' Unchecking constant spacing lets the individual spacing boxes be saved.
        Box(Of CheckBox)("cbConstantBeamSpacing").Checked = False
        Box(Of TextBox)("txtBeamSpace1").Text = "8.5"
        Box(Of TextBox)("txtBeamSpace2").Text = ""
        Box(Of TextBox)("txtBeamSpace15").Text = "9"
        Click("SaveAsToolStripMenuItem_Click")
        ' Reading the file back with SuperSectionData.Read shows the spacings 8.5 and 9 kept in
        ' box order, with the empty box skipped.
        Assert.Equal({8.5, 9.0}, SuperSectionData.Read(file).Beams.BeamSpacings.Select(Function(s) s.Value))
    End Sub

    <Fact>
    Public Sub SteelGirders_DisableTheDiaphragmReinforcing()
        Box(Of RadioButton)("rbSteelGirder").Checked = True
        Assert.False(Box(Of GroupBox)("gbDiaphragmReinforcing").Enabled)
    End Sub

    <Fact>
    Public Sub Draw_WithFewerThanTwoBeams_BringsTheBeamsTabForward()
        ' The TabControl's name is "tabPageDraw"; the page tested is found by its own name.
        Dim tabs As TabControl = Box(Of TabControl)("tabPageDraw")
        tabs.SelectedTab = Box(Of TabPage)("tbPageSlab")
        Box(Of TextBox)("txtNumberOfBeams").Text = "1"
        Click("cmdDraw_Click")
        ' Same compares references: the Beams page object itself becomes the selected tab.
        Assert.Same(Box(Of TabPage)("tbPageBeams"), tabs.SelectedTab)
    End Sub
End Class
