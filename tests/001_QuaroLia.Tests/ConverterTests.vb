Imports System.IO
Imports System.Windows.Forms
Imports Ustation
Imports Xunit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The converter loaded through ustation.exe's "mdl load" (its Run reads QuaroLia.dll.config, loads the shipped rules
''' workbook and shows the main form modally); each test works the form from its own message loop through the form's
''' menu and button handlers, with file dialogs and message boxes answered, then closes it.
''' </summary>
Public Class ConverterTests
    Implements IDisposable

    ''' <summary>
    ''' Each test gets its own directory under the temp path, named by a fresh GUID, so files
    ''' written by one run never meet another's; xUnit builds a new instance for every test, so the
    ''' constructor and Dispose bracket each one.
    ''' </summary>
    Private ReadOnly dir As String = Path.Combine(Path.GetTempPath(), "quarolia-" & Guid.NewGuid().ToString("N"))

    ''' <summary>
    ''' The add-in is looked for beside the test assembly, so QuaroLia.dll, its config, the rules
    ''' workbook and the Samples folder must all be copied to the test output directory.
    ''' </summary>
    Private Shared ReadOnly Property AddIn As String
        Get
            Return Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "QuaroLia.dll")
        End Get
    End Property

    ''' <summary>
    ''' The sample sits in the per-test directory, and the tests read the converter's Sample-New.itl
    ''' from that same directory.
    ''' </summary>
    Private ReadOnly Property Sample As String
        Get
            Return Path.Combine(dir, "Sample.itl")
        End Get
    End Property

    Public Sub New()
        Directory.CreateDirectory(dir)
        ' The tests open, save and export against this copy, so the shipped sample under the base
        ' directory is never written to.
        File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Samples", "Sample.itl"), Sample)
        ' Reset is called here and again in Dispose, so every test starts and ends with the host
        ' in its reset state.
        Ustation.Ustation.Reset()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Ustation.Ustation.Reset()
        ' The recursive delete removes the copied sample and everything the test wrote into the
        ' directory.
        Directory.Delete(dir, True)
    End Sub

    ''' <summary>Loads the add-in; the action runs on its main form, which is closed after it (answering No to a save prompt).</summary>
    Private Function Load(ByVal action As Action(Of Form), ByVal files As Func(Of FileDialog, String), ByVal messages As List(Of String)) As String
        Using driver As New ModalDriver()
            ' Every file dialog gets whatever path the files function returns for it, and every
            ' message box is answered No, which is how a save prompt on close is declined.
            driver.OnFileDialog(files).OnMessageBox(Function(text) DialogResult.No)
            driver.On(Of Form)(Sub(f)
                                   ' Only the main form drives the action; any other form shown
                                   ' during the run is left alone.
                                   If f.Name <> "formMain" Then Exit Sub
                                   ' BeginInvoke queues the action on the form's thread, so it
                                   ' runs from the form's own message loop once that loop pumps,
                                   ' not inside the callback that reported the form.
                                   f.BeginInvoke(New Action(Sub()
                                                                Try
                                                                    action(f)
                                                                Finally
                                                                    ' The form is closed even when the action throws, so
                                                                    ' the modal run can return and the test does not
                                                                    ' hang.
                                                                    f.Close()
                                                                End Try
                                                            End Sub))
                               End Sub)
            ' Run returns only after the modal main form closes; its text is the host output that
            ' tests search for messages such as "Converter Complete.".
            Dim output As String = Ustation.Ustation.Run("mdl load """ & AddIn & """")
            ' The driver's messages are copied out here because the driver is disposed at End
            ' Using.
            If messages IsNot Nothing Then messages.AddRange(driver.Messages)
            Return output
        End Using
    End Function

    Private Shared Sub Click(ByVal form As Form, ByVal handler As String)
        ' The handlers are not public, so they are reached through ModalDriver.Call by name, with
        ' the form itself as sender.
        ModalDriver.Call(form, handler, form, EventArgs.Empty)
    End Sub

    ''' <summary>A list view of the form by its name (the form's WithEvents controls are properties).</summary>
    Private Shared Function List(ByVal form As Form, ByVal name As String) As ListView
        ' Public and non-public instance properties are both searched. A wrong name makes
        ' GetProperty return Nothing and GetValue throw, and a control of another type fails the
        ' DirectCast.
        Return DirectCast(form.GetType().GetProperty(name, Reflection.BindingFlags.Instance Or Reflection.BindingFlags.Public Or Reflection.BindingFlags.NonPublic).GetValue(form), ListView)
    End Function

    ''' <summary>Brings the tab holding the list to the front, as a user does before working in it.</summary>
    Private Shared Sub ShowTab(ByVal list As ListView)
        Dim parent As Control = list.Parent
        While parent IsNot Nothing
            ' Every TabPage among the ancestors is selected in its TabControl, so a list inside
            ' nested tabs ends up in front.
            If TypeOf parent Is TabPage Then DirectCast(parent.Parent, TabControl).SelectedTab = DirectCast(parent, TabPage)
            parent = parent.Parent
        End While
        ' DoEvents lets the tab switch be processed before the list is used.
        Application.DoEvents()
        ' Reading Handle forces the list's window to be created, which a control on a never-shown
        ' tab may not yet have.
        Dim handle As IntPtr = list.Handle
    End Sub

    <Fact>
    Public Sub Open_ConvertsTheTemplateLibraryByTheRules_AndSaveWritesTheNewFile()
        Dim changes As New List(Of String())
        ' The rows are copied inside the action because the form is closed once Load returns.
        ' Every dialog here is given the sample.
        Dim output As String = Load(Sub(f)
                                        Click(f, "OpenToolStripMenuItem_Click")
                                        For Each item As ListViewItem In List(f, "ListViewChangeList").Items
                                            ' Each row becomes an array of its sub-item texts: the
                                            ' point name, then the feature definitions, the
                                            ' converted one at index 2.
                                            changes.Add(item.SubItems.Cast(Of ListViewItem.ListViewSubItem).Select(Function(s) s.Text).ToArray())
                                        Next
                                        Click(f, "SaveToolStripMenuItem_Click")
                                    End Sub, Function(d) Sample, Nothing)

        Assert.Contains(changes, Function(c) c(0) = "CL" AndAlso c(1) = "Centerline" AndAlso c(2) = "Linear\Centerline")
        Assert.Contains(changes, Function(c) c(0) = "LT_EOP" AndAlso c(2) = "Linear\EOP")
        Assert.Contains(changes, Function(c) c(0) = "RT_CURB" AndAlso c(2) = "Linear\Curb")
        ' Save writes the converted library beside the opened file, with "-New" added to its name.
        Dim saved As String = File.ReadAllText(Path.Combine(dir, "Sample-New.itl"))
        Assert.Contains("style=""Linear\Centerline""", saved)
        Assert.Contains("style=""Linear\Curb""", saved)
        Assert.Contains("Converter Complete.", output)
    End Sub

    <Fact>
    Public Sub ExportExceptions_WritesTheExceptionListsToATextFile()
        Dim exported As String = Path.Combine(dir, "exceptions.txt")
        Load(Sub(f)
                 Click(f, "OpenToolStripMenuItem_Click")
                 Click(f, "ToolStripMenuItemExportExceptions_Click")
             End Sub, Function(d) If(TypeOf d Is OpenFileDialog, Sample, exported), Nothing)

        Dim text As String = File.ReadAllText(exported)
        Assert.Contains("START LIST OF EXCEPTIONS FOR - ListViewPointExceptions", text)
        Assert.Contains("LT_DITCH", text)
    End Sub

    <Fact>
    Public Sub Start_WithoutTheRulesWorkbookReportsItAndShowsNoForm()
        ' Moving the rules workbook away makes startup fail. The Finally puts it back even when an
        ' assertion fails; the later tests need it, and no test runs alongside this one because
        ' parallelization is disabled.
        File.Move(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "QuaroLia.Rules.xlsx"), Path.Combine(dir, "rules.xlsx"))
        Try
            Dim shown As Boolean = False
            Dim output As String = Load(Sub(f) shown = True, Function(d) Nothing, Nothing)
            Assert.Contains("Conversion rules file not found", output)
            ' The action runs only for the main form, so shown staying False proves the form never
            ' appeared.
            Assert.False(shown)
        Finally
            File.Move(Path.Combine(dir, "rules.xlsx"), Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "QuaroLia.Rules.xlsx"))
        End Try
    End Sub
    <Fact>
    Public Sub CustomRules_ThenReconvert_UsesTheChosenWorkbook()
        Dim custom As String = Path.Combine(dir, "custom.xlsx")
        File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "QuaroLia.Rules.xlsx"), custom)
        ' The copy is opened editable, and the edited strings are written when the document is
        ' disposed at End Using.
        Using document = DocumentFormat.OpenXml.Packaging.SpreadsheetDocument.Open(custom, True)
            For Each t As DocumentFormat.OpenXml.Spreadsheet.Text In document.WorkbookPart.SharedStringTablePart.SharedStringTable.Descendants(Of DocumentFormat.OpenXml.Spreadsheet.Text)()
                ' A shared string may be used by several cells, so changing it renames the target
                ' in every cell that holds it.
                If t.Text = "Linear\Centerline" Then t.Text = "Linear\CL Custom"
            Next
        End Using
        Dim converted As String = Nothing
        Load(Sub(f)
                 Click(f, "OpenToolStripMenuItem_Click")
                 ' The rules are first loaded from the shipped workbook on Open, then replaced by
                 ' the custom one; Reconvert must use the replacement.
                 Click(f, "ToolStripMenuItemCustomRules_Click")
                 Click(f, "ReconvertToolStripMenuItem_Click")
                 For Each item As ListViewItem In List(f, "ListViewChangeList").Items
                     If item.Text = "CL" Then converted = item.SubItems(2).Text
                 Next
             End Sub, Function(d) If(d.Filter IsNot Nothing AndAlso d.Filter.ToLower.Contains("xls"), custom, Sample), Nothing)

        Assert.Equal("Linear\CL Custom", converted)
    End Sub

    <Fact>
    Public Sub CreateITLLists_ListsTheLibrariesPoints_AndSavePointsListWritesThem()
        Dim pointsFile As String = Path.Combine(dir, "points.csv")
        Load(Sub(f)
                 ' Creating the list asks for a library through an open dialog (given the sample);
                 ' saving the points list uses another dialog, which gets the CSV path.
                 Click(f, "ToolStripMenuItemCreateList_Click")
                 Click(f, "ButtonSavePointsList_Click")
             End Sub, Function(d) If(TypeOf d Is OpenFileDialog, Sample, pointsFile), Nothing)

        Dim lines As String() = File.ReadAllLines(pointsFile)
        Assert.True(lines.Length > 1)
        Assert.Contains(lines, Function(l) l.StartsWith("CL"))
        Assert.Contains(lines, Function(l) l.StartsWith("LT_DITCH"))
    End Sub

    <Fact>
    Public Sub ChangePointData_GivesTheSelectedExceptionThePickedFeatureDefinition()
        Dim picked As String = Nothing
        ' Exceptions are caught inside the action and asserted afterwards, so a failure is
        ' reported by the test instead of being raised inside the form's message loop.
        Dim failure As Exception = Nothing
        Load(Sub(f)
                 Try
                     Click(f, "OpenToolStripMenuItem_Click")
                     Dim exceptions As ListView = List(f, "ListViewPointExceptions")
                     Dim row As ListViewItem = exceptions.Items.Cast(Of ListViewItem).Single(Function(i) i.Text = "LT_DITCH")
                     ' The exception list is on its own tab, shown as a user picks a row there.
                     ShowTab(exceptions)
                     row.Selected = True
                     Dim features As ComboBox = DirectCast(f.GetType().GetProperty("ComboBoxFeatureDefinitionsConverted", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.Public Or Reflection.BindingFlags.NonPublic).GetValue(f), ComboBox)
                     ' The last feature definition is picked; any entry would do, since the test
                     ' only compares the saved name with the picked text.
                     features.SelectedIndex = features.Items.Count - 1
                     picked = features.Text
                     Click(f, "ButtonChangePointData_Click")
                     Click(f, "SaveToolStripMenuItem_Click")
                 Catch ex As Exception
                     failure = ex
                 End Try
             End Sub, Function(d) Sample, Nothing)

        Assert.Null(failure)
        Dim saved As New Xml.XmlDocument()
        saved.Load(Path.Combine(dir, "Sample-New.itl"))
        Assert.False(String.IsNullOrEmpty(picked))
        ' The XPath finds the Point named LT_DITCH and reads its featureName attribute; a missing
        ' point or attribute makes SelectSingleNode return Nothing and Value throw.
        Assert.Equal(picked, saved.SelectSingleNode("//Point[@name='LT_DITCH']/@featureName").Value)
    End Sub

    <Fact>
    Public Sub About_ShowsTheAboutBox()
        Dim shown As String = Nothing
        ' Load is not used here because it acts only on the main form, while this test must also
        ' answer the about box.
        Using driver As New ModalDriver()
            driver.On(Of Form)(Sub(f)
                                   If f.Name = "AboutBox1" Then
                                       ' The about box records its title and closes itself, so the
                                       ' click handler returns and the main form can then close.
                                       shown = f.Text
                                       f.Close()
                                   ElseIf f.Name = "formMain" Then
                                       f.BeginInvoke(New Action(Sub()
                                                                    Click(f, "AboutToolStripMenuItem_Click")
                                                                    f.Close()
                                                                End Sub))
                                   End If
                               End Sub)
            Ustation.Ustation.Run("mdl load """ & AddIn & """")
        End Using
        Assert.Equal("About QuaroLia", shown)
    End Sub
    <Fact>
    Public Sub ChangeListColumnClick_SortsTheRowsByThatColumn()
        Dim before As String() = Nothing
        Dim after As String() = Nothing
        Load(Sub(f)
                 Click(f, "OpenToolStripMenuItem_Click")
                 Dim changes As ListView = List(f, "ListViewChangeList")
                 before = changes.Items.Cast(Of ListViewItem).Select(Function(item) item.Text).ToArray()
                 ShowTab(changes)
                 ' The converted feature definitions' column (the third).
                 ModalDriver.Call(f, "ListViewChangeList_ColumnClick", changes, New ColumnClickEventArgs(2))
                 after = changes.Items.Cast(Of ListViewItem).Select(Function(item) item.Text).ToArray()
             End Sub, Function(d) Sample, Nothing)

        Assert.Equal(New String() {"CL", "LT_EOP", "RT_CURB"}, before)
        ' Sorted by the converted definition: Linear\Centerline before Linear\Curb ("Ce" before
        ' "Cu") before Linear\EOP, which gives CL, RT_CURB, LT_EOP.
        Assert.Equal(New String() {"CL", "RT_CURB", "LT_EOP"}, after)
    End Sub

    ''' <summary>ustation.exe itself, as the README starts it: the add-in reads the config beside its DLL, not the program's.</summary>
    <Fact>
    Public Sub MdlLoad_InTheHostProgram_ReadsTheConfigBesideTheAddIn()
        Dim output = HostProgram.Run("ustation", "", "Configuration data read from", "-c", "mdl load " & AddIn)
        ' With the add-in at <base>\QuaroLia.dll, the line must name <base>\QuaroLia.dll.config,
        ' the file beside the DLL.
        Assert.Contains("Configuration data read from, " & AddIn & ".config.", output)
    End Sub
End Class
