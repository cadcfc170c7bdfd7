/*
 * Loads the SheetInfo.net add-in through the host's mdl load keyin and checks how it quits or
 * unloads without a controlling window. The other tests build its Application object by
 * reflection, leaving constructors unrun where needed, and pass messages to RunMessage as the host
 * would. Covered are reading a sheet number from sheet XML, deferring "?"-prefixed messages to a
 * timer, showing the navigator with its help and About forms, continuing sheet ids in a loaded
 * index, writing one-line data fields, and generating component index workbooks. Leftover program
 * forms are disposed and the host is reset after each test.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Runtime.Serialization;
using System.Windows.Forms;
using Bentley.Host;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

// SheetInfo.net: loaded through ustation.exe's mdl load it starts only for a controlling window ("hwnd,flag" as third
// command-line word) and talks to it by window messages (user32, not to be had here); the tests build the program as
// Startup builds it, with a dispatcher without its window (host requests answer empty), and feed it the messages.
public class SheetInfoTests : IDisposable
{
    /// <summary>
    /// Reaches private and static members alike, for the fields and handlers the tests read or
    /// invoke.
    /// </summary>
    private const BindingFlags Any = BindingFlags.Instance | BindingFlags.Static | BindingFlags.Public | BindingFlags.NonPublic;
    /// <summary>
    /// The add-in DLL is expected next to the test assembly.
    /// </summary>
    private static string AddIn => Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "SheetInfo.net.dll");
    private readonly Ustation.ModalDriver driver = new Ustation.ModalDriver();

    /// <summary>
    /// Runs before each test: the reset clears host state and the handler stops the program's
    /// message boxes from blocking.
    /// </summary>
    public SheetInfoTests()
    {
        Ustation.Ustation.Reset();
        // The program's own message box: its text is kept and it is answered OK.
        driver.On<BRIVABEX.Dialogs.MessageBoxEx.MessageBoxEx>(box =>
        {
            driver.Messages.Add(box.Text);
            box.Close("OK");
        });
    }

    public void Dispose()
    {
        foreach (Form form in System.Windows.Forms.Application.OpenForms.Cast<Form>().ToList())
            if (form.GetType().Assembly == typeof(BRIVABEX.Application).Assembly) form.Dispose();
        driver.Dispose();
        Ustation.Ustation.Reset();
    }

    /// <summary>
    /// Sends the mdl load keyin and returns everything the host printed while the add-in started.
    /// </summary>
    private static string Load(string arguments)
    {
        TextWriter previous = HostRuntime.Out;
        var output = new StringWriter();
        // Host output is redirected into a buffer and restored in finally, even when the keyin
        // throws.
        HostRuntime.Out = output;
        try
        {
            // Trim drops the trailing space when no arguments are given.
            HostRuntime.Keyin(("mdl load \"" + AddIn + "\" " + arguments).Trim());
            var clock = Stopwatch.StartNew();
            // Waits at most 1.5 seconds, pumping window messages every 10 ms so timer-driven
            // startup code can run, and stops early once Quit or UNLOAD appears.
            while (clock.ElapsedMilliseconds < 1500 && !output.ToString().Contains("Quit") && !output.ToString().Contains("UNLOAD"))
            {
                System.Windows.Forms.Application.DoEvents();
                System.Threading.Thread.Sleep(10);
            }
        }
        finally { HostRuntime.Out = previous; }
        return output.ToString();
    }

    [Fact]
    public void Load_without_a_controlling_window_quits_an_init_app_session_or_unloads_the_mdl_side()
    {
        // A zero window handle in "hwnd,flag" means no controlling window, so the init-app session
        // quits.
        Assert.Contains("Quit", Load("SHEETINFO 0,1"));
        // Reset between loads, so the second load starts from a fresh host.
        Ustation.Ustation.Reset();
        Assert.Contains("MDL UNLOAD SHEETINFO", Load(""));
    }

    // The program as Startup builds it, without the messaging window.
    private static BRIVABEX.Application Build(out BRIVABEX.ApplicationMessages messages)
    {
        // Every method object takes the app in its constructor, so the app must exist first.
        var app = new BRIVABEX.Application();
        // AddInMain is created without running its constructor, so it makes no contact with the
        // host.
        var addin = FormatterServices.GetUninitializedObject(typeof(BRIVABEX.Application).Assembly.GetType("BRIVABEX.AddInMain"));
        typeof(BRIVABEX.Application).GetField("AddIn", Any).SetValue(app, addin);
        app.AssemblyFolderPath = AppDomain.CurrentDomain.BaseDirectory.TrimEnd('/') + "/";
        app.Renumbering = new BRIVABEX.SheetInfo.Methods.Renumbering(app);
        app.Revisions = new BRIVABEX.SheetInfo.Methods.Revisions(app);
        app.SheetInfo = new BRIVABEX.SheetInfo.Methods.SheetInfo(app);
        app.Index = new BRIVABEX.SheetInfo.Methods.Index(app);
        app.LaunchProcess = new BRIVABEX.SheetInfo.Methods.LaunchProcess(app);
        app.Navigator = new BRIVABEX.SheetInfo.Methods.Navigator(app);
        app.Process = new BRIVABEX.SheetInfo.Methods.Process(app);
        app.Settings = new BRIVABEX.ApplicationSettings(app);
        // The dispatcher is also created uninitialized, so its window is never made; App and a
        // fresh MessageTimer are set by hand because RunMessage and deferred messages use them.
        messages = (BRIVABEX.ApplicationMessages)FormatterServices.GetUninitializedObject(typeof(BRIVABEX.ApplicationMessages));
        messages.App = app;
        typeof(BRIVABEX.ApplicationMessages).GetField("MessageTimer", Any).SetValue(messages, new Timer());
        // Temp folder and startup log come last, after all members they may use are in place.
        app.InitializeTempFolder(false);
        app.CreateStartupLog();
        return app;
    }

    [Fact]
    public void Sheet_number_is_read_from_a_sheet_xml()
    {
        Build(out var messages);
        Assert.Equal("B-12", messages.RunMessage("GetSheetNumberFromSheetXml:<SheetMetadata><SheetType>USERVERSION01</SheetType><AdHocPoints><Point><SheetNumber>B-12</SheetNumber></Point></AdHocPoints></SheetMetadata>"));
        // Text that is not XML yields an empty string rather than an exception.
        Assert.Equal("", messages.RunMessage("GetSheetNumberFromSheetXml:not xml"));
    }

    [Fact]
    public void Dialog_is_deferred_then_the_navigator_shows_and_exit_closes_it()
    {
        var app = Build(out var messages);
        // A "?"-prefixed message returns empty at once and arms the timer, whose tag names the
        // deferred message.
        Assert.Equal("", messages.RunMessage("?DIALOG"));
        var timer = (Timer)typeof(BRIVABEX.ApplicationMessages).GetField("MessageTimer", Any).GetValue(messages);
        Assert.Equal("MessageTimer_?DIALOG", timer.Tag);
        // Stopped so the timer cannot fire during the test; MainForm still null shows nothing ran
        // yet.
        timer.Stop();
        Assert.Null(app.MainForm);

        // The deferred message's replay asks the program for ShowMainForm (through its messaging object, which
        // needs the window): the dispatcher's own ShowMainForm is what it runs.
        messages.RunMessage("ShowMainForm");
        Assert.NotNull(app.MainForm);
        // The recorded message texts are the failure message, to show why the form is not visible.
        Assert.True(app.MainForm.Visible, string.Join("|", driver.Messages));

        // Help: the instructions (the embedded help document) and About (the add-in's version).
        app.MainForm.GetType().GetMethod("mnuHelpContents_Click", Any).Invoke(app.MainForm, new object[] { null, EventArgs.Empty });
        Assert.True(app.HelpForm.Visible);
        Assert.StartsWith("SheetInfo Navigator", app.HelpForm.rtbHelp.Text);
        app.MainForm.GetType().GetMethod("mnuHelpAbout_Click", Any).Invoke(app.MainForm, new object[] { null, EventArgs.Empty });
        var about = Assert.IsType<BRIVABEX.SheetInfo.ChildForms.AboutDialog>(app.ChildForm);
        Assert.Equal(BRIVABEX.Versioning.VersionInformation.GetFullVersion(), about.lblText.Text);

        messages.RunMessage("ExitInstance");
        // Either disposed or hidden counts as closed.
        Assert.True(app.MainForm.IsDisposed || !app.MainForm.Visible);
    }

    [Fact]
    public void Two_messages_deferred_before_the_tick_both_run()
    {
        var app = Build(out var messages);
        messages.RunMessage("ShowMainForm");
        var shown = app.MainForm.Location;
        // Hidden here so the later check can show that the deferred reload brought it back.
        app.HideMainForm();
        Assert.Equal("", messages.RunMessage("?RELOAD"));
        Assert.Equal("", messages.RunMessage("?DIALOG"));
        var timer = (Timer)typeof(BRIVABEX.ApplicationMessages).GetField("MessageTimer", Any).GetValue(messages);
        var tick = typeof(BRIVABEX.ApplicationMessages).GetMethod("MessageTimer_Tick", Any);
        // Ticks by hand, at most five times, so a timer that never stops fails the assertion
        // instead of hanging the test.
        for (int i = 0; i < 5 && timer.Enabled; i++) tick.Invoke(messages, new object[] { null, EventArgs.Empty });
        Assert.False(timer.Enabled);
        // The reload ran too: it showed the hidden navigator again.
        Assert.Equal(shown, app.MainForm.Location);
    }

    [Fact]
    public void Sheets_appended_to_a_loaded_index_continue_its_sheet_ids()
    {
        var app = Build(out _);
        // A unique temporary file, deleted in finally whatever the outcome.
        string path = Path.Combine(Path.GetTempPath(), "sheetinfo-index-" + Guid.NewGuid().ToString("N") + ".xml");
        File.WriteAllText(path, "<KeySheetFiles><DgnMetadata ref_id='1'><SheetMetadata ref_id='1' /><SheetMetadata ref_id='2' /></DgnMetadata></KeySheetFiles>");
        try
        {
            app.Index.Build.LoadFromFile(path);
            var dgn = app.Index.IndexXmlDoc.SelectSingleNode("/KeySheetFiles/DgnMetadata");
            app.Index.Build.AppendSheetMetadataNodes(dgn, "<SheetMetadata />");
            // The loaded ids 1 and 2 are continued, so the appended node gets 3.
            Assert.Equal(new[] { "1", "2", "3" }, dgn.SelectNodes("SheetMetadata").Cast<System.Xml.XmlNode>().Select(n => n.Attributes["ref_id"].Value));
        }
        finally { File.Delete(path); }
    }

    [Fact]
    public void A_one_line_field_is_written_to_a_sheet_holding_two_of_its_data_fields()
    {
        var doc = new System.Xml.XmlDocument();
        // Two SHEETNUMBER fields on lines y=1 and y=2, both marked update='no'.
        doc.LoadXml("<SheetMetadata><DataFields>" +
            "<DataField name='SHEETNUMBER' filenumber='0' y='1' text='3' update='no' component='' />" +
            "<DataField name='SHEETNUMBER' filenumber='0' y='2' text='' update='no' component='' />" +
            "</DataFields></SheetMetadata>");
        var sheet = new BRIVABEX.SheetInfo.XmlWrappers.DgnMetadata.SheetNodeWrapper(null, doc.DocumentElement);
        // A field with one text line set to "12"; at least one of the two sheet nodes must take
        // that text and be flagged update='yes'.
        var field = new BRIVABEX.SheetInfo.XmlWrappers.DgnMetadata.SheetDataField("SHEETNUMBER", 1);
        field.TextLines[0].Text = "12";

        sheet.SetSheetDataField(field);

        Assert.Contains(doc.SelectNodes("//DataField").Cast<System.Xml.XmlNode>(), n => n.Attributes["text"].Value == "12" && n.Attributes["update"].Value == "yes");
    }

    [Fact]
    public void Component_index_files_list_each_components_sheets_in_print_order_with_runs_merged()
    {
        var app = Build(out var messages);
        // Shows the navigator first; the tables filled below are taken from its data set.
        messages.RunMessage("ShowMainForm");
        string project = Path.Combine(Path.GetTempPath(), "sheetinfo-" + Guid.NewGuid().ToString("N")) + "/";
        Directory.CreateDirectory(project);
        try
        {
            app.ProjectFolderPath = project;
            // The static instance is set so code that reaches the program through it finds this
            // app; finally clears it again.
            typeof(BRIVABEX.Application).GetField("Instance", Any).SetValue(null, app);
            var sheets = app.NavigatorDataSet.Tables["SheetMetadata"];
            var dgns = app.NavigatorDataSet.Tables["DgnMetadata"];
            var models = app.NavigatorDataSet.Tables["ModelMetadata"];
            var dgn = dgns.NewRow(); dgn["Filename"] = "ROADWAY\\plan.dgn"; dgns.Rows.Add(dgn);
            var model = models.NewRow(); model["Dgn_ID"] = dgn["ID"]; model["ModelName"] = "Default"; models.Rows.Add(model);
            void Sheet(string number, string description, string order, string sequence)
            {
                var row = sheets.NewRow();
                row["Dgn_ID"] = dgn["ID"]; row["Model_ID"] = model["ID"];
                row["SheetNumber"] = number; row["SheetDescription1"] = description; row["SheetDescription2"] = "";
                row["SheetPrintOrder"] = order; row["SheetComponent"] = sequence == "1" ? "Roadway" : "Signing";
                row["SheetComponentSequence"] = sequence;
                sheets.Rows.Add(row);
            }
            // Added out of print order and with two of the same description, so the output must
            // sort by print order and merge sheets 2 and 3.
            Sheet("3", "PLAN-PROFILE", "01.003", "1");
            Sheet("1", "KEY SHEET", "01.001", "1");
            Sheet("2", "PLAN-PROFILE", "01.002", "1");
            Sheet("S-1", "SIGNING PLAN", "02.001", "2");

            var form = new BRIVABEX.SheetInfo.ChildForms.GenerateComponentIndexFiles(app);
            app.ShowChildForm(form);
            Assert.Equal(new[] { "Roadway", "Signing" }, form.lstComponents.Items.Cast<object>().Select(o => o.ToString()).OrderBy(n => n));
            // Signing is unchecked, so only the Roadway index is generated.
            form.lstComponents.SetItemChecked(form.lstComponents.Items.IndexOf("Signing"), false);
            form.btnGenerate.PerformClick();

            NPOI.SS.UserModel.IWorkbook book;
            using (var stream = File.OpenRead(Path.Combine(project, "ROADWAY", "ComponentIndex.xlsx")))
                book = NPOI.SS.UserModel.WorkbookFactory.Create(stream);
            var sheet = book.GetSheetAt(0);
            // Null-safe, so a missing row or cell reads as null.
            string Text(int row, int col) => sheet.GetRow(row)?.GetCell(col)?.ToString();
            Assert.Equal("1", Text(1, 0));
            // Trimmed because the description cell text may carry padding.
            Assert.Equal("KEY SHEET", Text(1, 1).Trim());
            Assert.Equal("2 - 3", Text(2, 0));
            Assert.Equal("PLAN-PROFILE", Text(2, 1).Trim());
            // No row after the merged range: the index holds only the key sheet and the 2 - 3 run.
            Assert.Null(Text(3, 0));
            Assert.False(Directory.Exists(Path.Combine(project, "SIGNING")));
        }
        finally
        {
            typeof(BRIVABEX.Application).GetField("Instance", Any).SetValue(null, null);
            // A failed cleanup is ignored so it cannot hide the test's own result.
            try { Directory.Delete(project, true); } catch { }
        }
    }
}
