/*
 * Drives the bradelio.ui program inside the test process. Each test either builds the startup form
 * and fires its Activated handler by reflection (Start), or runs its static Main under a 20-second
 * guard timer (RunMain). It then pushes private menu handlers and reads private fields by name. A
 * shared driver from the Ustation namespace answers the dialogs the program opens, records their
 * texts in Messages and supplies the paths that file dialogs return. The constructor deletes the
 * Licensing and Settings folders under the root. Dispose deletes them again, along with the
 * per-test temporary folder and every open form from the program's assembly. Tests run one at a
 * time because these folders and Application.OpenForms are shared.
 */
using System;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using System.Xml;
using APP.Bradelio.Editor.Panels.ToolbarPanel.EditorPanels.MenuEditorPanel;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

// bradelio.ui: the program as its startup form starts it on first activation (the licence check first: without a
// licence file the program writes its own 30-day Demonstration licence beside its root folder). Without arguments
// it opens the UI editor, with APPSTARTER=NAME the app starter; a host's window handle as first argument links it to
// the host by window messages (user32, not to be had here), so the host's commands are fed to RunMessage.
public class BradelioTests : IDisposable
{
    /// <summary>
    /// Reaches public and non-public, instance and static members, so Call and Field can get at
    /// private event handlers and designer fields.
    /// </summary>
    private const BindingFlags Any = BindingFlags.Instance | BindingFlags.Static | BindingFlags.Public | BindingFlags.NonPublic;
    /// <summary>
    /// The trailing separator is cut so that Directory.GetParent climbs from the assembly folder
    /// itself; with a trailing slash the first GetParent would return that same folder.
    /// </summary>
    private static readonly string Bin = AppDomain.CurrentDomain.BaseDirectory.TrimEnd('/', '\\');
    // The root folder: the assembly folder's grandparent (the folder is not named Program).
    private static readonly string Root = Directory.GetParent(Directory.GetParent(Bin).FullName).FullName;
    /// <summary>
    /// This file exists only after a start has written it, so each test that rewrites it calls
    /// Start first.
    /// </summary>
    private static readonly string LicenseFile = Path.Combine(Root, "Licensing", "bradelio.ui.lic");
    private static readonly string SettingsFile = Path.Combine(Root, "Settings", "bradelio.ui.xml");
    /// <summary>
    /// A unique folder per test instance, made from a GUID, for saved documents and stand-alone
    /// scripts.
    /// </summary>
    private readonly string folder = Path.Combine(Path.GetTempPath(), "bradelio-" + Guid.NewGuid().ToString("N"));
    /// <summary>
    /// Handlers registered with On and OnFileDialog answer the program's dialogs; Messages also
    /// collects the texts of boxes the program shows, as the save-failure test reads without
    /// registering a handler.
    /// </summary>
    private readonly Ustation.ModalDriver driver = new Ustation.ModalDriver();
    /// <summary>
    /// Holds the last form built by Start so Dispose can release it; a second Start overwrites it.
    /// </summary>
    private APP.ApplicationStartupForm startup;

    public BradelioTests()
    {
        Directory.CreateDirectory(folder);
        // With both folders gone, each test's first activation writes a fresh evaluation licence
        // and finds no settings file unless the test writes one.
        foreach (string dir in new[] { Path.Combine(Root, "Licensing"), Path.Combine(Root, "Settings") })
            if (Directory.Exists(dir)) Directory.Delete(dir, true);
    }

    public void Dispose()
    {
        // OpenForms is copied with ToList first, because disposing a form removes it from that
        // collection while it is being walked; forms from other assemblies are left alone.
        foreach (Form form in System.Windows.Forms.Application.OpenForms.Cast<Form>().ToList())
            if (form.GetType().Assembly == typeof(APP.Application).Assembly) form.Dispose();
        startup?.Dispose();
        driver.Dispose();
        // Each delete is tried on its own so that a folder never created (often Settings) does not
        // stop the remaining deletes or fail the test.
        foreach (string dir in new[] { folder, Path.Combine(Root, "Licensing"), Path.Combine(Root, "Settings") })
            try { Directory.Delete(dir, true); } catch { }
    }

    /// <summary>
    /// The lookup gives no parameter types, so an overloaded name throws AmbiguousMatchException
    /// and a misspelt one ends in a NullReferenceException on Invoke.
    /// </summary>
    private static object Call(object target, string method, params object[] args)
        => target.GetType().GetMethod(method, Any).Invoke(target, args);

    /// <summary>
    /// The field is looked up on the runtime type, so a private field declared only on a base class
    /// is not found.
    /// </summary>
    private static T Field<T>(object target, string name) => (T)target.GetType().GetField(name, Any).GetValue(target);

    /// <summary>
    /// Depth first: each child followed by all of its descendants, so panels nested at any depth
    /// inside the toolbar panel are included.
    /// </summary>
    private static System.Collections.Generic.IEnumerable<Control> All(Control parent)
        => parent.Controls.Cast<Control>().SelectMany(c => new[] { c }.Concat(All(c)));

    private APP.Application Start(params string[] args)
    {
        startup = new APP.ApplicationStartupForm(args);
        // The Activated handler is called directly with a null sender, so the program's
        // first-activation start runs without the form ever being shown.
        Call(startup, "ApplicationStartupForm_Activated", null, EventArgs.Empty);
        return startup.App;
    }

    /// <summary>Runs the program's Main as its start does; false when it had not ended after 20 s (then ended here).</summary>
    private static bool RunMain(params string[] args)
    {
        // Only the guard's Tick sets this to false.
        bool ended = true;
        // A WinForms timer ticks on the message loop that Main runs, so after 20000 ms it can end
        // that loop with ExitThread; the using stops the timer once Main returns, so it cannot
        // fire during a later test.
        using (var guard = new Timer { Interval = 20000, Enabled = true })
        {
            guard.Tick += (s, e) => { ended = false; System.Windows.Forms.Application.ExitThread(); };
            // Main is static, so the target is null, and the string array is wrapped as its single
            // argument; Invoke blocks until Main's message loop ends.
            typeof(APP.ApplicationStartupForm).GetMethod("Main", Any).Invoke(null, new object[] { args });
        }
        return ended;
    }

    [Fact]
    public void Program_started_without_arguments_opens_the_editor_and_File_Exit_ends_it()
    {
        // Records the window title, then pushes File > Exit; that must end Main's loop for RunMain
        // to return true.
        driver.On<APP.Bradelio.Editor.EditorForm>(editor =>
        {
            driver.Messages.Add(editor.Text);
            Call(editor, "MM_FileExit_Click", null, EventArgs.Empty);
        });
        Assert.True(RunMain());
        // A single recorded entry means no message box appeared alongside the editor.
        Assert.Equal(new[] { "Bradelio UI Editor" }, driver.Messages);
    }

    [Fact]
    public void Program_refusing_a_changed_licence_file_ends()
    {
        // The first start writes the licence; the editor and startup form are then disposed so
        // that Main begins from nothing.
        Start().Editor.Dispose();
        startup.Dispose();
        // Only the licence type word is changed. Main must show exactly one message and end its
        // own loop, which RunMain reports as true.
        File.WriteAllText(LicenseFile, File.ReadAllText(LicenseFile).Replace("Demonstration", "Distribution"));
        driver.On<BRIVABEX.Dialogs.MessageDialog>(box =>
        {
            driver.Messages.Add(box.rtbMessage.Text.Trim());
            box.btnOK.PerformClick();
        });
        Assert.True(RunMain());
        Assert.Equal(new[] { "The Bradelio UI licence file is not valid." }, driver.Messages);
    }

    [Fact]
    public void Start_without_arguments_writes_the_evaluation_licence_and_shows_the_editor()
    {
        APP.Application app = Start();
        // A fresh start with no licence shows no message box at all.
        Assert.Empty(driver.Messages);
        Assert.True(app.Editor.Visible);
        Assert.False(app.Licensing.DistributedVersion);

        string licence = File.ReadAllText(LicenseFile);
        Assert.Contains("License Type:      Demonstration", licence);
        // The expected date is today plus 30 days in yyyy.MM.dd form, computed here the same way.
        Assert.Contains("Expiration Date:   " + DateTime.Now.AddDays(30).ToString("yyyy.MM.dd"), licence);
        Assert.Equal("90-1077", app.Licensing.LicenseNumber);

        // Help > About shows the version and the licence.
        driver.On<BRIVABEX.Dialogs.AboutDialog>(about =>
        {
            // The version and the licence text are joined with '|' so that one recorded entry
            // carries both.
            driver.Messages.Add(about.lblVersion.Text + "|" + about.txtLicense.Text);
            about.btnOK.PerformClick();
        });
        Call(app.Editor, "MM_HelpAbout_Click", null, EventArgs.Empty);
        // Single also checks that exactly one dialog was answered.
        Assert.StartsWith(APP.Versioning.VersionInformation.FullVersion + "|", driver.Messages.Single());
        Assert.Contains("License Number:    90-1077", driver.Messages.Single());
    }

    [Fact]
    public void A_changed_licence_file_is_refused_and_the_program_ends()
    {
        Start().Editor.Dispose();
        startup.Dispose();
        // The evaluation licence with its expiration moved a year on: the hash no longer matches.
        string licence = File.ReadAllText(LicenseFile);
        // Only the year after the label is replaced: if the written expiration year is Y, the file
        // now reads Y+1 and the rest of the line is unchanged.
        File.WriteAllText(LicenseFile, licence.Replace("Expiration Date:   " + DateTime.Now.AddDays(30).ToString("yyyy"),
            "Expiration Date:   " + DateTime.Now.AddDays(30).AddYears(1).ToString("yyyy")));

        driver.On<BRIVABEX.Dialogs.MessageDialog>(box =>
        {
            driver.Messages.Add(box.rtbMessage.Text.Trim());
            box.btnOK.PerformClick();
        });
        // This goes through Start rather than RunMain so the App can be inspected after the
        // refusal: no editor is made and the exit flag is set.
        APP.Application app = Start();
        Assert.Equal(new[] { "The Bradelio UI licence file is not valid." }, driver.Messages);
        Assert.Null(app.Editor);
        Assert.True(app.ExitingApplication);
    }

    [Fact]
    public void Toolbar_editor_builds_a_menu_and_saves_it_signed()
    {
        APP.Application app = Start();
        var editor = app.Editor;
        // Opens the toolbar editor, then a new menu document, which adds one menu editor panel
        // whose tree root reads Untitled.
        Call(editor, "MM1_FileToobarEditor_Click", null, EventArgs.Empty);
        Call(editor, "MM_FileNewMenu_Click", null, EventArgs.Empty);
        MenuEditorPanel panel = All(editor.ToolbarPanel).OfType<MenuEditorPanel>().Single();
        TreeView tree = Field<TreeView>(panel, "treeView1");
        Assert.Equal("Untitled", tree.Nodes[0].Text);

        // The root is selected again before each append, so every child goes under it whatever
        // node the previous append left selected; the children are appended in the order submenu,
        // command, separator.
        tree.SelectedNode = tree.Nodes[0];
        Call(editor, "MM3_AppendNewSubMenuChild_Click", null, EventArgs.Empty);
        tree.SelectedNode = tree.Nodes[0];
        Call(editor, "MM3_AppendNewCommandChild_Click", null, EventArgs.Empty);
        tree.SelectedNode = tree.Nodes[0];
        Call(editor, "MM3_AppendNewSeparatorChild_Click", null, EventArgs.Empty);
        Assert.Equal(3, tree.Nodes[0].Nodes.Count);
        Assert.True(panel.IsModified());

        string path = Path.Combine(folder, "tools.xml");
        // Every file dialog from here on is answered with this path in the scratch folder.
        driver.OnFileDialog(d => path);
        Call(editor, "MM_FileSaveAs_Click", null, EventArgs.Empty);
        Assert.Empty(driver.Messages);
        var doc = new XmlDocument();
        doc.Load(path);
        // The saved children keep their append order, as SubMenu, MenuItem and Separator under
        // /Menu/MenuItems.
        Assert.Equal(new[] { "SubMenu", "MenuItem", "Separator" },
            doc.SelectNodes("/Menu/MenuItems/*").Cast<XmlNode>().Select(n => n.Name));
        // GetAttribute returns an empty string for a missing attribute, so this checks both that
        // file_lock is present and that it is not empty.
        Assert.NotEqual("", doc.DocumentElement.GetAttribute("file_lock"));
        // A successful save updates the panel's path, clears its modified flag and adds the file
        // to the recent list.
        Assert.Equal(path, panel.DocPath);
        Assert.False(panel.IsModified());
        Assert.Contains(path, app.Editor.UserSettings.ToolbarEditorRecentFiles.Cast<string>());
    }

    [Fact]
    public void A_menu_or_button_whose_save_fails_stays_modified()
    {
        APP.Application app = Start();
        Call(app.Editor, "MM1_FileToobarEditor_Click", null, EventArgs.Empty);
        // The "gone" folder is never created, so the save has to fail.
        string path = Path.Combine(folder, "gone", "tools.xml");
        driver.OnFileDialog(d => path);
        // The same check runs for a new menu and then a new button, each saved to the failing
        // path.
        foreach (string newDocument in new[] { "MM_FileNewMenu_Click", "MM_FileNewButton_Click" })
        {
            Call(app.Editor, newDocument, null, EventArgs.Empty);
            Call(app.Editor, "MM_FileSaveAs_Click", null, EventArgs.Empty);
            // Last takes the error box recorded for the document kind just saved.
            Assert.StartsWith("Unable to save.", driver.Messages.Last());
            // The current panel is fetched through the private GetCurrentPanel and cast to the
            // common base, so one modified check serves both kinds.
            Assert.True(((APP.Bradelio.Editor.Panels.ToolbarPanel.EditorPanels._EditorPanel)Call(app.Editor.ToolbarPanel, "GetCurrentPanel")).IsModified());
        }
    }

    [Fact]
    public void Closing_a_changed_menu_tab_and_choosing_Cancel_keeps_it_open()
    {
        APP.Application app = Start();
        Call(app.Editor, "MM1_FileToobarEditor_Click", null, EventArgs.Empty);
        Call(app.Editor, "MM_FileNewMenu_Click", null, EventArgs.Empty);
        TreeView tree = Field<TreeView>(All(app.Editor.ToolbarPanel).OfType<MenuEditorPanel>().Single(), "treeView1");
        tree.SelectedNode = tree.Nodes[0];
        Call(app.Editor, "MM3_AppendNewCommandChild_Click", null, EventArgs.Empty);

        // The close handler is private; the type of its second parameter is read from the
        // signature, and an instance is built with its parameterless constructor so its Cancel
        // flag can be read afterwards.
        MethodInfo close = app.Editor.ToolbarPanel.GetType().GetMethod("DocumentTabs_TabItemClose", Any);
        object args = Activator.CreateInstance(close.GetParameters()[1].ParameterType);
        // Mono's box gives its No button the Cancel result as well, so Cancel is clicked by its text.
        driver.Dispose();
        // From here the box is answered by this timer: every 30 ms it looks for a Mono
        // MessageBoxForm and pushes the button captioned Cancel.
        using (var cancel = new Timer { Interval = 30, Enabled = true })
        {
            cancel.Tick += (s, e) => System.Windows.Forms.Application.OpenForms.Cast<Form>().Where(f => f.GetType().Name == "MessageBoxForm")
                .SelectMany(f => f.Controls.OfType<Button>()).FirstOrDefault(b => b.Text == "Cancel")?.PerformClick();
            // The close asks about the unsaved change in a modal box; its loop keeps pumping
            // messages, so the timer ticks while Invoke waits.
            close.Invoke(app.Editor.ToolbarPanel, new object[] { null, args });
        }
        // Cancel set on the event args vetoes the close, so the one menu panel is still there.
        Assert.True((bool)args.GetType().GetProperty("Cancel").GetValue(args));
        Assert.Single(All(app.Editor.ToolbarPanel).OfType<MenuEditorPanel>());
    }

    [Fact]
    public void Tab_list_editor_saves_a_new_list_and_opens_it_again()
    {
        APP.Application app = Start();
        Call(app.Editor, "MM1_FileTabListEditor_Click", null, EventArgs.Empty);
        var panel = app.Editor.TabListPanel;
        panel.txtDisplay.Text = "Sheets";
        // Cells in grid column order: name, command, bold, then two empty values; empty values are
        // expected to be left out of the file, as the fore_color check shows.
        panel.gridItems.Rows.Add("Plan", "PLAN KEYIN", "TRUE", "", "");

        string path = Path.Combine(folder, "sheets.xml");
        driver.OnFileDialog(d => path);
        Call(app.Editor, "MM5_FileSaveAs_Click", null, EventArgs.Empty);
        var doc = new XmlDocument();
        doc.Load(path);
        Assert.Equal("Sheets", doc.DocumentElement.GetAttribute("display"));
        XmlElement item = (XmlElement)doc.SelectSingleNode("/List/ListItems/ListItem");
        Assert.Equal("Plan", item.GetAttribute("name"));
        Assert.Equal("PLAN KEYIN", item.GetAttribute("command"));
        Assert.Equal("TRUE", item.GetAttribute("bold"));
        Assert.False(item.HasAttribute("fore_color"));
        // The tab list is written with a file_lock attribute as well.
        Assert.NotEqual("", doc.DocumentElement.GetAttribute("file_lock"));

        Call(app.Editor, "MM5_FileNew_Click", null, EventArgs.Empty);
        // The placeholder row that a DataGridView keeps for new entries is not counted, so the new
        // list has zero rows.
        Assert.Equal(0, panel.gridItems.Rows.Cast<DataGridViewRow>().Count(r => !r.IsNewRow));
        // Open receives the same file-dialog answer, so it reads back the file just saved.
        Call(app.Editor, "MM5_FileOpen_Click", null, EventArgs.Empty);
        Assert.Equal(path, panel.DocPath);
        Assert.Equal("Plan", panel.gridItems.Rows[0].Cells["name"].Value);
        Assert.False(panel.IsModified());
        Assert.Empty(driver.Messages);
    }

    [Fact]
    public void App_starter_runs_the_first_existing_program_of_its_settings_entry()
    {
        // The Settings folder is created again, since the constructor deleted it.
        Directory.CreateDirectory(Path.GetDirectoryName(SettingsFile));
        string program = Path.Combine(folder, "job.sh");
        File.WriteAllText(program, "#!/bin/sh\nexit 0\n");
        // Entry CPJOB lists a missing .exe before the shell script; the starter is expected to
        // take the first path that exists, here the script.
        File.WriteAllText(SettingsFile, "<ApplicationSettings><AppStarter><AppStart name=\"CPJOB\"><AppPaths>"
            + "<AppPath>" + Path.Combine(folder, "missing.exe") + "</AppPath><AppPath>" + program + "</AppPath>"
            + "</AppPaths></AppStart></AppStarter></ApplicationSettings>");

        APP.Application app = Start("APPSTARTER=CPJOB");
        var starter = app.AppStarter;
        Assert.True(starter.Visible);
        Assert.Equal("CPJOB", starter.lblAppName.Text);
        Assert.Equal(program, starter.ExePath);
        // The app starter start still creates the editor (reading Visible needs it) but does not
        // show it.
        Assert.Null(app.Editor.Visible ? app.Editor : null);

        starter.Dispose();
        // A name with no settings entry leaves ExePath empty and Start disabled; Close still sets
        // the exit flag.
        app = Start("APPSTARTER=OTHER");
        Assert.Equal("", app.AppStarter.ExePath);
        Assert.False(app.AppStarter.btnStart.Enabled);
        app.AppStarter.btnClose.PerformClick();
        Assert.True(app.ExitingApplication);
    }

    [Fact]
    public void Host_commands_set_and_show_configuration_values()
    {
        APP.Application app = Start();
        // An AutoCAD host's start keeps the configuration in the program's own workspace (its users1-5 from the host).
        app.IsAutocad = true;
        app.Settings.LoadAutocadWorkspaceDocument();
        // GetUninitializedObject runs no constructor, so none of the host linking happens; only
        // App is assigned, which is all that RunMessage needs here.
        var messages = (APP.ApplicationMessages)System.Runtime.Serialization.FormatterServices
            .GetUninitializedObject(typeof(APP.ApplicationMessages));
        messages.App = app;
        // A SET command answers with an empty string.
        Assert.Equal("", messages.RunMessage("CMD_BRADELIO_UI_CONFIG_SET:BRADELIO_UI_TEST=one"));
        messages.RunMessage("CMD_BRADELIO_UI_CONFIG_SET:BRADELIO_UI_TEST2=$(BRADELIO_UI_TEST)/two");
        // SHOW returns the raw value and then its expansion: $(BRADELIO_UI_TEST) is replaced by
        // one, giving one/two.
        Assert.Equal("[BRADELIO_UI_TEST2]:\n$(BRADELIO_UI_TEST)/two\n\n[Expanded]:\none/two",
            messages.RunMessage("CMD_BRADELIO_UI_CONFIG_SHOW:BRADELIO_UI_TEST2"));
        // An unknown command also answers with an empty string instead of throwing.
        Assert.Equal("", messages.RunMessage("NoSuchCommand:x"));
        messages.RunMessage("ExitApplication");
        Assert.True(app.ExitingApplication);
    }

    [Fact]
    public void Host_command_opens_the_tab_list_when_no_list_file_is_found()
    {
        APP.Application app = Start();
        // The host start's tab list, on the shipped settings (no list items).
        app.TabList = new APP.Bradelio.TabList.TabListForm(app);
        // The list is loaded from the shipped settings, which hold no items, so no list file is
        // found.
        app.TabList.LoadTabList();
        var messages = (APP.ApplicationMessages)System.Runtime.Serialization.FormatterServices
            .GetUninitializedObject(typeof(APP.ApplicationMessages));
        messages.App = app;
        // The command answers with an empty string and shows the tab list form.
        Assert.Equal("", messages.RunMessage("StartTabListCommand"));
        Assert.True(app.TabList.Visible);
    }

    [Fact]
    public void Host_commands_show_a_value_that_refers_to_itself_without_expanding_it_forever()
    {
        APP.Application app = Start();
        app.IsAutocad = true;
        app.Settings.LoadAutocadWorkspaceDocument();
        var messages = (APP.ApplicationMessages)System.Runtime.Serialization.FormatterServices
            .GetUninitializedObject(typeof(APP.ApplicationMessages));
        messages.App = app;
        // BRADELIO_UI_PATH refers to itself, and BRADELIO_UI_FILE refers to it in turn.
        messages.RunMessage("CMD_BRADELIO_UI_CONFIG_SET:BRADELIO_UI_PATH=$(BRADELIO_UI_PATH);c:/x");
        messages.RunMessage("CMD_BRADELIO_UI_CONFIG_SET:BRADELIO_UI_FILE=$(BRADELIO_UI_PATH)/f");
        // The reference to itself is left as it is.
        Assert.EndsWith("[Expanded]:\n$(BRADELIO_UI_PATH);c:/x/f", messages.RunMessage("CMD_BRADELIO_UI_CONFIG_SHOW:BRADELIO_UI_FILE"));
    }

    [Fact]
    public void An_AutoCAD_configuration_reads_a_relative_include_from_its_own_folder_after_an_include_elsewhere()
    {
        Directory.CreateDirectory(Path.GetDirectoryName(SettingsFile));
        // a.cfg lives in the scratch folder and b.cfg in Settings, beside the main configuration.
        File.WriteAllText(Path.Combine(folder, "a.cfg"), "BRADELIO_UI_A = a\n");
        File.WriteAllText(Path.Combine(Root, "Settings", "b.cfg"), "BRADELIO_UI_B = b\n");
        // a.cfg is included by its absolute path and then b.cfg by its bare name; b.cfg must still
        // be found in the main file's folder, not in a.cfg's folder.
        File.WriteAllText(Path.Combine(Root, "Settings", "bradelio.ui.cfg"), "%include " + Path.Combine(folder, "a.cfg") + "\n%include b.cfg\n");

        APP.Application app = Start();
        app.IsAutocad = true;
        app.Settings.LoadAutocadWorkspaceDocument();
        Assert.Equal(new[] { "a", "b" }, new[] { app.GetConfigValue("BRADELIO_UI_A"), app.GetConfigValue("BRADELIO_UI_B") });
    }
}
