/*
 * Builds the landscape program in-process the way its startup does, but without the host's window
 * link, over a temporary project folder with _meta_info and landscp subfolders, then drives it
 * through RunMessage strings, toolbar clicks and reflection on private members. Start wires the
 * application, its message handler, the build and tabulation method objects and the folder paths,
 * loads the landscape documents and shows the main toolbar form; every test but the first calls
 * it. The driver records any message shown, and Dispose lets the main form close, disposes it and
 * the driver, resets the host and removes the folder.
 */
using System;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Runtime.Serialization;
using System.Windows.Forms;
using System.Xml;
using APP.Landscape.Forms.ToolbarChildForms;
using Bentley.Host;
using NPOI.HSSF.UserModel;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

// Peltelin.Landscape.net: loaded through ustation.exe's mdl load it starts only for a controlling window ("hwnd,flag"
// as third command-line word); the window-message link (user32) can't be made here, so the program is built as
// Startup builds it with a dispatcher without its window (host messages answer empty), on a project folder made for
// the test, and the host's messages are fed to RunMessage.
public class LandscapeTests : IDisposable
{
    /// <summary>
    /// Covers public and non-public, instance and static members, so private handlers and fields
    /// can be reached by name.
    /// </summary>
    private const BindingFlags Any = BindingFlags.Instance | BindingFlags.Static | BindingFlags.Public | BindingFlags.NonPublic;
    private static string Bin => AppDomain.CurrentDomain.BaseDirectory;
    /// <summary>
    /// A unique project folder per test, removed in Dispose.
    /// </summary>
    private readonly string project = Path.Combine(Path.GetTempPath(), "landscape-" + Guid.NewGuid().ToString("N"));
    /// <summary>
    /// Created per test; its Messages list is what the tests check for shown messages.
    /// </summary>
    private readonly Ustation.ModalDriver driver = new Ustation.ModalDriver();
    private APP.Application app;

    public LandscapeTests()
    {
        Ustation.Ustation.Reset();
        Directory.CreateDirectory(Path.Combine(project, "_meta_info"));
        Directory.CreateDirectory(Path.Combine(project, "landscp"));
    }

    public void Dispose()
    {
        // The null check covers the test that never calls Start, where app stays null.
        if (app?.MainForm != null)
        {
            app.MainForm.AllowToClose = true;
            app.MainForm.Close();
            app.MainForm.Dispose();
        }
        driver.Dispose();
        Ustation.Ustation.Reset();
        // A failed delete is swallowed, so a file still held open cannot fail the test during
        // cleanup.
        try { Directory.Delete(project, true); } catch { }
    }

    /// <summary>
    /// Finds the method by name on the runtime type; a name with overloads would make GetMethod
    /// throw instead of choosing one.
    /// </summary>
    private static object Call(object target, string method, params object[] args)
        => target.GetType().GetMethod(method, Any).Invoke(target, args);

    // The program as Startup and LoadMainForm build it once the host has named the active design file's project.
    private APP.Application Start()
    {
        app = new APP.Application();
        // GetUninitializedObject makes the message handler without running any constructor, so
        // none of its window setup happens; only App and MessageTimer are set by hand.
        var messages = (APP.ApplicationMessages)FormatterServices.GetUninitializedObject(typeof(APP.ApplicationMessages));
        messages.App = app;
        messages.MessageTimer = new Timer();
        app.Messaging = messages;
        app.BuildMethods = new APP.Landscape.Methods.BuildMethods(app);
        app.QuantityTabulationMethods = new APP.Landscape.Methods.QuantityTabulationMethods(app);
        // TrimEnd followed by adding '/' leaves exactly one trailing '/' when the base ends in
        // '/', e.g. "/bin/" stays "/bin/".
        app.AssemblyFolderPath = Bin.TrimEnd('/') + "/";
        app.ComponentFolderPath = Path.Combine(project, "landscp");
        // The messages recorded so far become the failure text if the documents cannot be loaded.
        Assert.True(app.GetLandscapeDocuments(), string.Join("|", driver.Messages));
        app.MainForm = new APP.Landscape.Forms.MainToolbarForm(app);
        app.MainForm.Show();
        return app;
    }

    [Fact]
    public void Load_without_a_controlling_window_reports_it_and_starts_nothing()
    {
        // The key-in returns without waiting for the add-in, so the loop pumps messages for up to
        // three seconds until a message appears.
        HostRuntime.Keyin("mdl load \"" + Path.Combine(Bin, "Peltelin.Landscape.net.dll") + "\"");
        var clock = System.Diagnostics.Stopwatch.StartNew();
        while (clock.ElapsedMilliseconds < 3000 && driver.Messages.Count == 0)
        {
            System.Windows.Forms.Application.DoEvents();
            System.Threading.Thread.Sleep(10);
        }
        // Exactly one message and no toolbar form: the add-in stops after reporting the missing
        // window.
        Assert.Single(driver.Messages);
        Assert.Empty(System.Windows.Forms.Application.OpenForms.OfType<APP.Landscape.Forms.MainToolbarForm>());
    }

    [Fact]
    public void Startup_copies_the_global_catalogue_and_makes_the_project_document_with_its_categories()
    {
        Start();
        // The global catalogue is copied into the component folder, and the project document
        // written there lists the two categories in order.
        Assert.True(File.Exists(Path.Combine(project, "landscp", "Peltelin.Landscape.Global.xml")));
        var doc = new XmlDocument();
        doc.Load(Path.Combine(project, "landscp", "Peltelin.Landscape.Project.xml"));
        Assert.Equal(new[] { "Trees", "Hedges" },
            doc.SelectNodes("/LandscapeProjectDocument/Categories/Category/@name").Cast<XmlNode>().Select(n => n.Value));
        Assert.NotNull(app.MainForm.ProjectManager);
        Assert.Empty(driver.Messages);
    }

    [Fact]
    public void Toolbar_buttons_open_and_close_their_panels()
    {
        Start();
        // Tags are searched across both toolbars; First throws if no button carries the tag.
        ToolBarButton Button(string tag) => app.MainForm.toolBar1.Buttons.Cast<ToolBarButton>()
            .Concat(app.MainForm.toolBar2.Buttons.Cast<ToolBarButton>()).First(b => (string)b.Tag == tag);
        // The private click handler is invoked with event args for that button, as a real click
        // would pass them.
        void Click(string tag) => Call(app.MainForm, "HandleToolbarButtonClick", new ToolBarButtonClickEventArgs(Button(tag)));

        Click("GENERATE_REPORTS");
        Assert.True(app.MainForm.GenerateReports.Visible);
        // Clicking a panel's button a second time hides it, and opening the project manager hides
        // the reports panel.
        Click("GENERATE_REPORTS");
        Assert.False(app.MainForm.GenerateReports.Visible);
        Click("PROJECT_MANAGER");
        Assert.True(app.MainForm.ProjectManager.Visible);
        Assert.False(app.MainForm.GenerateReports.Visible);
    }

    [Fact]
    public void Match_existing_item_fills_the_current_item_and_place_new_starts_the_linear_tool_with_its_symbology()
    {
        Start();
        var messages = app.Messaging;
        // An element whose item is in no catalogue matches nothing.
        Assert.Equal("", messages.RunMessage("MatchExistingItem:<Adhocs item_id=\"999\" />"));
        string adhocs = "<Adhocs item_id=\"201\"><Adhoc name=\"PeltelinLandscape_Placement\" value=\"Hedge Row\" />"
            + "<Adhoc name=\"PeltelinLandscape_InstalledSize\" value=\"7 Gal\" /></Adhocs>";
        // Item 201 is in the catalogue, so matching succeeds and the adhoc values fill the current
        // item's fields; InstalledSize lands in the Installed Size field.
        Assert.Equal("SUCCESS", messages.RunMessage("MatchExistingItem:" + adhocs));
        CurrentItemSettingsForm current = app.MainForm.CurrentItemSettings;
        Assert.Equal("7 Gal", current.CurrentItemNode.SelectSingleNode("Fields/Field[@name='Installed Size']/@value").Value);
        // Matching enables Place New Item, the first button of toolBar1.
        Assert.True(app.MainForm.toolBar1.Buttons[0].Enabled);

        // Place New Item: the item's LINEAR setting starts the host's place linear command with the tool settings.
        var place = new ToolBarButtonClickEventArgs(app.MainForm.toolBar1.Buttons[0]);
        Call(app.MainForm, "HandleToolbarButtonClick", place);
        // CurrentCommand records which host command the click started.
        Assert.Equal("PLACE_LINEAR", app.CurrentCommand);
        var settings = new XmlDocument();
        // The tool settings XML carries the item's symbology and its adhocs, including the item id
        // as PeltelinLandscape_Item_ID.
        settings.LoadXml(app.MainForm.ToolSettings.GetToolSettings());
        Assert.Equal("LS_Hedge", settings.SelectSingleNode("/ToolSettings/Symbology/@level").Value);
        Assert.Equal("3", settings.SelectSingleNode("/ToolSettings/Symbology/@weight").Value);
        Assert.Equal("201", settings.SelectSingleNode("//Adhoc[@name='PeltelinLandscape_Item_ID']/@value").Value);
        Assert.Equal("7 Gal", settings.SelectSingleNode("//Adhoc[@name='PeltelinLandscape_InstalledSize']/@value").Value);
    }

    [Fact]
    public void Project_manager_selects_the_item_in_a_sorted_grid()
    {
        Start();
        app.MainForm.ShowProjectManager();
        var manager = app.MainForm.ProjectManager;
        // The grid is private; its data source is a DataView, so its sort can be changed under the
        // grid.
        var grid = (DataGrid)manager.GetType().GetField("dgGlobalItems", Any).GetValue(manager);
        var view = (System.Data.DataView)grid.DataSource;
        // Sorting descending reorders the rows, so grid row indexes no longer follow table order;
        // the check reads each selected row's id through the view.
        view.Sort = "ref_id DESC";

        // Dgn Add selects the Global row of the drawing's item before copying it.
        Call(manager, "SelectDataGridRow", grid, "101");
        // Exactly one row is selected, and it is the one whose ref_id is 101.
        Assert.Equal(new[] { "101" }, Enumerable.Range(0, view.Count).Where(grid.IsSelected).Select(r => view[r]["ref_id"].ToString()));
    }

    [Fact]
    public void Item_view_lists_the_settings_of_a_group_named_with_an_apostrophe()
    {
        Start();
        // The XPath union renames both the Canopy group and each item's settings_group that refers
        // to it, keeping them linked under a name whose apostrophe would end a single-quoted XPath
        // literal.
        foreach (XmlAttribute name in app.GlobalDocument.SelectNodes("//SettingsGroup[@name='Canopy']/@name|//Item/@settings_group[.='Canopy']"))
            name.Value = "Owner's Canopy";
        var view = app.MainForm.ModalItemSettings;
        // Building the view for item 101 must still find the renamed group and list its two
        // settings names, with the first selected.
        view.BuildGlobalItemView("101");
        var settings = (ComboBox)view.GetType().GetField("cboSettingsName", Any).GetValue(view);
        Assert.Equal(new[] { "Large Tree", "Palm" }, settings.Items.Cast<string>());
        Assert.Equal("Large Tree", settings.Text);
    }

    [Fact]
    public void Item_adhocs_list_names_the_placement_and_one_adhoc_a_category_field()
    {
        Start();
        // The placement is the project's item's setting (the item is added to the project first).
        app.AddToProject(app.GlobalDocument.SelectSingleNode("//Item[@ref_id='102']"));
        var doc = new XmlDocument();
        // The adhoc list comes back as XML, and its full order is checked, placement first.
        doc.LoadXml(app.Messaging.RunMessage("GetItemAdHocsList:102"));
        Assert.Equal(new[] { "PeltelinLandscape_Placement", "PeltelinLandscape_Symb", "PeltelinLandscape_CommonName",
            "PeltelinLandscape_InstalledSize", "PeltelinLandscape_Native", "PeltelinLandscape_SumQty" },
            doc.SelectNodes("/Adhocs/Adhoc/@name").Cast<XmlNode>().Select(n => n.Value));
        Assert.Equal("Palm", doc.SelectSingleNode("/Adhocs/Adhoc[1]/@value").Value);
    }

    [Fact]
    public void Edit_existing_adhocs_shows_the_element_fields_and_update_keeps_its_id()
    {
        Start();
        // The element id 77 rides on the Adhocs element and must survive the edit.
        string adhocs = "<Adhocs element_id=\"77\" item_id=\"101\"><Adhoc name=\"PeltelinLandscape_Placement\" type=\"String\" value=\"Large Tree\" />"
            + "<Adhoc name=\"PeltelinLandscape_CommonName\" type=\"String\" value=\"Live Oak\" />"
            + "<Adhoc name=\"PeltelinLandscape_InstalledSize\" type=\"String\" value=\"100 Gal\" /></Adhocs>";
        // Editing shows the existing-item form filled from the element's adhoc values.
        Assert.Equal("SUCCESS", app.Messaging.RunMessage("EditExistingAdhocs:" + adhocs));
        ExistingItemSettingsForm existing = app.MainForm.ExistingItemSettings;
        Assert.True(existing.Visible);
        Assert.Equal("100 Gal", existing.ExistingItemNode.SelectSingleNode("Fields/Field[@name='Installed Size']/@value").Value);

        var result = new XmlDocument();
        // GetAdhocValues rebuilds the adhocs from the form, carrying the element id and both field
        // values back.
        result.LoadXml(existing.GetAdhocValues());
        Assert.Equal("77", result.SelectSingleNode("/Adhocs/@element_id").Value);
        Assert.Equal("100 Gal", result.SelectSingleNode("//Adhoc[@name='PeltelinLandscape_InstalledSize']/@value").Value);
        Assert.Equal("Live Oak", result.SelectSingleNode("//Adhoc[@name='PeltelinLandscape_CommonName']/@value").Value);
        // Update hides the form.
        existing.btnUpdateItem.PerformClick();
        Assert.False(existing.Visible);
    }

    [Fact]
    public void Quantity_tabulation_writes_each_sheets_item_quantities_into_the_excel_template()
    {
        Start();
        // A trailing '/' is added because the file name is joined to this path by plain
        // concatenation below.
        string temp = Path.Combine(project, "temp") + "/";
        Directory.CreateDirectory(temp);
        app.HostTempFolderPath = temp;
        // Two sheets: L-1 holds 3 of item 101 and 40 of item 201; L-2 holds item 101 twice, 2 and
        // 1.
        File.WriteAllText(temp + "QuantityTabulation.xml",
            "<SheetLandscapeItems><DgnMetadata>"
            + Sheet("L-1", 1, Item("101", "LO", "Live Oak", "65 Gal", "3"), Item("201", "CI", "Cocoplum", "3 Gal", "40"))
            + Sheet("L-2", 2, Item("101", "LO", "Live Oak", "65 Gal", "2"), Item("101", "LO", "Live Oak", "65 Gal", "1"))
            + "</DgnMetadata></SheetLandscapeItems>");

        var methods = app.QuantityTabulationMethods;
        // The private NewExcelFile flag is cleared before ProcessingFinished runs; the workbook is
        // then read back from the component folder.
        methods.GetType().GetField("NewExcelFile", Any).SetValue(methods, false);
        Call(methods, "ProcessingFinished");
        Assert.Empty(driver.Messages);

        HSSFWorkbook book;
        using (var stream = File.OpenRead(Path.Combine(project, "landscp", "QuantityTabulation.xls")))
            book = new HSSFWorkbook(stream);
        var sheet = book.GetSheetAt(0);
        // Takes 1-based row and column, as in cell names, and gives null for a missing row or
        // cell; Text(7, 9) reads row index 6, cell index 8, which is I7.
        string Text(int row, int col) => sheet.GetRow(row - 1)?.GetCell(col - 1)?.ToString();
        Assert.Equal(1, book.NumberOfSheets);
        Assert.Equal("L-1", Text(7, 9));
        Assert.Equal("L-2", Text(7, 11));
        // Item 101 takes row 15 and item 201 row 16.
        Assert.Equal("LO", Text(15, 3));
        Assert.Equal("Cocoplum", Text(16, 5));
        Assert.Equal("3", Text(15, 9));
        // L-2's two entries for item 101, 2 and 1, add up to 3; item 201 has none on L-2, so its
        // cell there stays empty.
        Assert.Equal("3", Text(15, 11));
        Assert.Equal("40", Text(16, 9));
        Assert.Null(Text(16, 11));
        // Row index 14, cell index 20 is U15, whose formula refers to S15.
        Assert.Equal("Sheet1!S15", sheet.GetRow(14).GetCell(20).CellFormula);
    }

    [Fact]
    public void Quantity_tabulation_of_an_item_without_its_quantity_says_so()
    {
        Start();
        string temp = Path.Combine(project, "temp") + "/";
        Directory.CreateDirectory(temp);
        app.HostTempFolderPath = temp;
        File.WriteAllText(temp + "QuantityTabulation.xml", "<SheetLandscapeItems><DgnMetadata>"
            + Sheet("L-1", 1, Item("101", "LO", "Live Oak", "65 Gal", "3").Replace("<Field name=\"Sum Qty\" value=\"3\" />", ""))
            + "</DgnMetadata></SheetLandscapeItems>");

        var methods = app.QuantityTabulationMethods;
        methods.GetType().GetField("NewExcelFile", Any).SetValue(methods, false);
        Call(methods, "ProcessingFinished");
        // Exactly one message reports the missing quantity.
        Assert.Single(driver.Messages);
    }

    /// <summary>
    /// One sheet's entry: the number goes in an attribute and the display name as text, followed by
    /// the item entries.
    /// </summary>
    private static string Sheet(string display, int number, params string[] items)
        => "<SheetMetadata><SheetNumber number=\"" + number + "\">" + display + "</SheetNumber><LandscapeItems>"
            + string.Concat(items) + "</LandscapeItems></SheetMetadata>";

    /// <summary>
    /// An item with its four fields; values are concatenated without escaping, so they must hold no
    /// quotes or angle brackets.
    /// </summary>
    private static string Item(string id, string symb, string name, string size, string qty)
        => "<Item ref_id=\"" + id + "\"><Fields><Field name=\"Symb\" value=\"" + symb + "\" /><Field name=\"Common Name\" value=\""
            + name + "\" /><Field name=\"Installed Size\" value=\"" + size + "\" /><Field name=\"Sum Qty\" value=\"" + qty
            + "\" /></Fields></Item>";
}
