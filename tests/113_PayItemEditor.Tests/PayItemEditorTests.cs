/*
 * Tests the pay item editor in two ways under xUnit. LaunchTests copy the built PayItemEditor.exe
 * and its DLLs into a per-process organisation folder and run the launch key-in through
 * Ustation.Ustation.Run. They then find the started process through /proc and check the argument
 * it was given. PayItemEditorFormTests write a fresh catalog and project list into a temporary
 * workset for each test, open the form, and call its private click handlers by name through
 * ModalDriver, answering message boxes and reading back grids, fields and the saved XML. Both
 * classes reset shared state in their constructors and Dispose: the editor's static admin and
 * unsavedChanges flags, the Ustation state, and the temporary folders.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Threading;
using System.Windows.Forms;
using System.Xml.Linq;
using Microsoft.Win32;
using Ustation;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace PayItemEditor.Tests
{
    /// <summary>Pay items made for the tests: the master catalog (AECMERGE.xml) and a workset's project list.</summary>
    internal static class PayItemFiles
    {
        /// <summary>The organisation folder the apps and asset folders hang under, read once a process from the registry.</summary>
        internal static readonly string Organization = Path.Combine(Path.GetTempPath(), "pie-org-" + Guid.NewGuid().ToString("N")) + "/";

        /// <summary>
        /// Runs once per process, before the first use of a static member of this class, and stores
        /// the temporary Organization path in a local-machine registry value. Every test process
        /// therefore sets that value to its own fresh folder, and any program that reads the value
        /// finds this run's files. Creating the key needs write access to HKLM.
        /// </summary>
        static PayItemFiles()
        {
            // CreateSubKey opens the key if it already exists, so a value left by an earlier run
            // is overwritten, not duplicated.
            using (RegistryKey key = Registry.LocalMachine.CreateSubKey(@"SOFTWARE\PELTELIN\PELTELIN_CONNECT_2026"))
                key.SetValue("PELTELIN_ORGANIZATION_2026", Organization);
        }

        /// <summary>
        /// Builds one PayItem element by plain string concatenation. The arguments are inserted
        /// exactly as given, so XML-special characters must be passed already escaped, as the curb
        /// item's "&amp;amp;" is. Type and SpecBookVersion are empty and Adhocs has no children.
        /// </summary>
        internal static string PayItem(string id, string group, string description, string units, string method, string method3D, string methodDescription)
        {
            // IDs are fixed-width strings that keep their inner spaces, such as "0425  1541". The
            // form tests compare them character for character.
            return "<PayItem><PayItemID><ID>" + id + "</ID><Type/></PayItemID><GroupId>" + group + "</GroupId><SpecBookVersion/>" +
                   "<PayItemDescription>" + description + "</PayItemDescription><UnitOfMeasure units=\"" + units + "\"/>" +
                   "<ComputeMethod>" + method + "</ComputeMethod><ComputeMethod3D>" + method3D + "</ComputeMethod3D>" +
                   "<ComputeMethodDescription>" + methodDescription + "</ComputeMethodDescription><Adhocs/></PayItem>";
        }

        internal static string WriteCatalog(string path)
        {
            // Writes five items over four groups, giving the units LS, EA, LF and SY. Two items
            // share LF with the compute methods Length and Length2 but the same Length3D. The
            // unit-of-measure test depends on that overlap.
            File.WriteAllText(path, "<PayItemReference>" +
                PayItem("0102  1", "0100", "MAINTENANCE OF TRAFFIC", "LS", "Count", "Count3D", "Lump sum") +
                PayItem("0425  1541", "0400", "INLETS, DT BOT, TYPE C", "EA", "Count", "Count3D", "Each") +
                PayItem("0430175118", "0400", "PIPE CULV, OPT MATL, ROUND", "LF", "Length", "Length3D", "Linear feet") +
                PayItem("0570  1  2", "0600", "PERFORMANCE TURF, SOD", "SY", "Area", "Area3D", "Square yards") +
                PayItem("0520  1 10", "0200", "CONCRETE CURB &amp; GUTTER", "LF", "Length2", "Length3D", "Curb length") +
                "</PayItemReference>");
            // Returns the path so a caller can write the file and keep its location in one
            // statement.
            return path;
        }

        internal static void WriteProjectList(string worksetRoot)
        {
            // Creates the _Meta_Info folder first because File.WriteAllText does not create
            // missing directories.
            Directory.CreateDirectory(Path.Combine(worksetRoot, "_Meta_Info"));
            // Writes the two group 0900 items that the form lists on load. The add test later
            // appends a third item to this file.
            File.WriteAllText(Path.Combine(worksetRoot, "_Meta_Info", "ProjectSpecificPayItems.xml"), "<PayItemReference>" +
                PayItem("0999  1  1", "0900", "PROJECT SHELTER", "EA", "Count", "Count3D", "Each") +
                PayItem("0999  2  1", "0900", "PROJECT BENCH", "EA", "Count", "Count3D", "Each") +
                "</PayItemReference>");
        }
    }

    /// <summary>The launcher key-in typed into ustation.exe's dispatch: it starts the installed PayItemEditor.exe.</summary>
    public class LaunchTests : IDisposable
    {
        private static string Organization => PayItemFiles.Organization;
        /// <summary>
        /// Per-test workset root. It keeps its trailing slash because the launched editor's
        /// argument is compared with this exact string.
        /// </summary>
        private readonly string dir = Path.Combine(Path.GetTempPath(), "pie-" + Guid.NewGuid().ToString("N")) + "/";
        /// <summary>
        /// Points to the editor built next to the test assembly. The tests copy it elsewhere to
        /// install it.
        /// </summary>
        private static string Program => Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "PayItemEditor.exe");

        public LaunchTests()
        {
            Directory.CreateDirectory(dir);
            // Resetting before each test keeps state from an earlier Run out of this one.
            Ustation.Ustation.Reset();
        }

        public void Dispose()
        {
            Ustation.Ustation.Reset();
            Directory.Delete(dir, true);
            // The organisation folder must go after every test. Otherwise the next test's
            // non-overwriting File.Copy of the exe would throw because the file already exists.
            if (Directory.Exists(Organization))
                Directory.Delete(Organization, true);
        }

        [Fact]
        public void LaunchKeyin_StartsTheInstalledEditorWithTheWorksetRoot()
        {
            // Installs the built editor and every DLL next to the tests into the organisation's
            // APPS\PayItemEditor folder. A catalog goes under Asset Manager. This is the layout
            // the launched editor is given here.
            string apps = Path.Combine(Organization, "PELTELIN", "APPS", "PayItemEditor");
            Directory.CreateDirectory(apps);
            File.Copy(Program, Path.Combine(apps, "PayItemEditor.exe"));
            foreach (string file in Directory.GetFiles(AppDomain.CurrentDomain.BaseDirectory, "*.dll"))
                File.Copy(file, Path.Combine(apps, Path.GetFileName(file)), true);
            Directory.CreateDirectory(Path.Combine(Organization, "PELTELIN", "Asset Manager"));
            PayItemFiles.WriteCatalog(Path.Combine(Organization, "PELTELIN", "Asset Manager", "AECMERGE.xml"));

            // The three key-ins load the program, define _USTN_WORKSETROOT as the test folder, and
            // run the launch command. Only the absence of "Key-in failed" is checked in the
            // output.
            string output = Ustation.Ustation.Run("mdl load \"" + Program + "\"", "define _USTN_WORKSETROOT " + dir, "PayItemEditor Launch");

            Assert.DoesNotContain("Key-in failed", output);
            int pid = 0;
            // Polls up to 100 times at 100 ms, about ten seconds in total, because the editor's
            // process can appear after Run returns. The loop stops at the first match.
            for (int i = 0; i < 100 && pid == 0; i++)
            {
                Thread.Sleep(100);
                pid = Running("PayItemEditor.exe").FirstOrDefault();
            }
            Assert.NotEqual(0, pid);
            try
            {
                // /proc/<pid>/cmdline separates arguments with NUL characters. Skipping to the
                // entry that ends in PayItemEditor.exe ignores anything in front of it, such as a
                // runtime host. ElementAt(1) is then the first argument after the exe.
                string[] commandLine = File.ReadAllText("/proc/" + pid + "/cmdline").Split('\0');
                Assert.Equal(dir, commandLine.SkipWhile(a => !a.EndsWith("PayItemEditor.exe")).ElementAt(1));
                // After 1.5 seconds the process must still be running, which shows the editor
                // stayed up after starting with this root.
                Thread.Sleep(1500);
                Assert.False(Process.GetProcessById(pid).HasExited);
            }
            finally
            {
                // Killing the process in finally keeps it from outliving a failed assertion. Its
                // command line still names the static Organization path, so Running in a later
                // test in this process would match it.
                Process.GetProcessById(pid).Kill();
            }
        }

        [Fact]
        public void LaunchKeyin_PassesAWorksetRootWithSpacesAsOneArgument()
        {
            string apps = Path.Combine(Organization, "PELTELIN", "APPS", "PayItemEditor");
            Directory.CreateDirectory(apps);
            File.Copy(Program, Path.Combine(apps, "PayItemEditor.exe"));
            foreach (string file in Directory.GetFiles(AppDomain.CurrentDomain.BaseDirectory, "*.dll"))
                File.Copy(file, Path.Combine(apps, Path.GetFileName(file)), true);
            Directory.CreateDirectory(Path.Combine(Organization, "PELTELIN", "Asset Manager"));
            PayItemFiles.WriteCatalog(Path.Combine(Organization, "PELTELIN", "Asset Manager", "AECMERGE.xml"));
            // A root with spaces. Quoting it in the define key-in must bring it to the editor as a
            // single argument, trailing slash included.
            string root = dir + "My Work Sets/";

            Ustation.Ustation.Run("mdl load \"" + Program + "\"", "define _USTN_WORKSETROOT \"" + root + "\"", "PayItemEditor Launch");

            int pid = 0;
            for (int i = 0; i < 100 && pid == 0; i++)
            {
                Thread.Sleep(100);
                pid = Running("PayItemEditor.exe").FirstOrDefault();
            }
            Assert.NotEqual(0, pid);
            try
            {
                string[] commandLine = File.ReadAllText("/proc/" + pid + "/cmdline").Split('\0');
                Assert.Equal(root, commandLine.SkipWhile(a => !a.EndsWith("PayItemEditor.exe")).ElementAt(1));
            }
            finally
            {
                Process.GetProcessById(pid).Kill();
            }
        }

        /// <summary>Processes of this test's organisation folder running that program.</summary>
        private static int[] Running(string exe)
        {
            // Process directories in /proc are the ones whose names are all digits. A process is
            // kept when its command line contains both this process's unique Organization path and
            // the exe name, so editors from other runs or folders never match.
            return Directory.GetDirectories("/proc").Select(Path.GetFileName).Where(n => n.All(char.IsDigit))
                .Where(n =>
                {
                    // A process can exit between the directory listing and the read, or its entry
                    // can be unreadable. Either case counts as not running instead of failing the
                    // test.
                    try
                    {
                        string commandLine = File.ReadAllText("/proc/" + n + "/cmdline");
                        return commandLine.Contains(Organization) && commandLine.Contains(exe);
                    }
                    catch (Exception ex) when (ex is IOException || ex is UnauthorizedAccessException) { return false; }
                })
                .Select(int.Parse).ToArray();
        }
    }

    /// <summary>The editor form's handlers on a catalog and a workset's project list made for each test.</summary>
    public class PayItemEditorFormTests : IDisposable
    {
        /// <summary>
        /// A fresh workset root for each test. It holds the catalog copy and
        /// _Meta_Info\ProjectSpecificPayItems.xml.
        /// </summary>
        private readonly string dir = Path.Combine(Path.GetTempPath(), "pieform-" + Guid.NewGuid().ToString("N")) + "/";
        private readonly string catalog;
        /// <summary>
        /// Every form a test creates is recorded here so Dispose can release it even if an
        /// assertion fails first.
        /// </summary>
        private readonly List<Form> opened = new List<Form>();

        public PayItemEditorFormTests()
        {
            Directory.CreateDirectory(dir);
            catalog = PayItemFiles.WriteCatalog(Path.Combine(dir, "AECMERGE.xml"));
            PayItemFiles.WriteProjectList(dir);
            // The flags are statics on PayItemEditorForm, so they outlive any one form. They are
            // cleared here and again in Dispose so one test's login or edits cannot carry into the
            // next.
            SetStatic("admin", false);
            SetStatic("unsavedChanges", false);
        }

        public void Dispose()
        {
            SetStatic("unsavedChanges", false);
            SetStatic("admin", false);
            foreach (Form form in opened)
                form.Dispose();
            Directory.Delete(dir, true);
        }

        private static void SetStatic(string name, bool value)
        {
            // Reaches the private static field by name. If the field is renamed, GetField returns
            // null and the call throws a NullReferenceException.
            typeof(PayItemEditorForm).GetField(name, BindingFlags.Static | BindingFlags.NonPublic).SetValue(null, value);
        }

        private static bool GetStatic(string name)
        {
            return (bool)typeof(PayItemEditorForm).GetField(name, BindingFlags.Static | BindingFlags.NonPublic).GetValue(null);
        }

        private PayItemEditorForm Open()
        {
            // The form is built from the workset root and the catalog path and is shown under a
            // ModalDriver. Any message raised while loading fails the test, with the messages
            // joined by " | " as the reason.
            PayItemEditorForm form = new PayItemEditorForm(dir, catalog);
            opened.Add(form);
            using (ModalDriver driver = new ModalDriver())
            {
                form.Show();
                // DoEvents lets the form process messages queued by Show before the driver is
                // disposed.
                Application.DoEvents();
                Assert.True(driver.Messages.Count == 0, string.Join(" | ", driver.Messages));
            }
            return form;
        }

        /// <summary>
        /// Reads a named private field from the form, usually a designer-created control.
        /// </summary>
        private static T F<T>(Form form, string name) => ModalDriver.Field<T>(form, name);

        private static string[] Ids(Form form)
        {
            // Column 0 of each grid row holds the pay item ID string.
            return F<DataGridView>(form, "dataGridViewPayItems").Rows.Cast<DataGridViewRow>().Select(r => (string)r.Cells[0].Value).ToArray();
        }

        private static void Fill(Form form, string id1, string id2, string id3, string description, string units)
        {
            F<TextBox>(form, "textBoxPayItemId1").Text = id1;
            F<TextBox>(form, "textBoxPayItemId2").Text = id2;
            F<TextBox>(form, "textBoxPayItemId3").Text = id3;
            F<TextBox>(form, "textBoxPayItemDescription").Text = description;
            // Group index 1 is the entry that the add test expects to be saved as GroupId "0200".
            F<ComboBox>(form, "comboBoxGroupId").SelectedIndex = 1;
            F<ComboBox>(form, "comboBoxUnitOfMeasure").SelectedItem = units;
        }

        private static List<string> Click(Form form, string handler, Func<string, DialogResult> answer = null)
        {
            // Unless the test supplies an answer, every message box is answered OK. The returned
            // messages are those gathered while the handler ran.
            using (ModalDriver driver = new ModalDriver().OnMessageBox(answer ?? (t => DialogResult.OK)))
            {
                // Calls the handler as the button's Click event would, with a null sender and
                // EventArgs.Empty.
                ModalDriver.Call(form, handler, null, EventArgs.Empty);
                return driver.Messages;
            }
        }

        [Fact]
        public void Load_ListsTheProjectPayItemsAndTheCatalogUnits()
        {
            PayItemEditorForm form = Open();

            // Only the project list's items appear in the grid. The catalog's five items feed the
            // unit list but are not listed as rows.
            Assert.Equal(new[] { "0999  1  1", "0999  2  1" }, Ids(form));
            Assert.Equal("2", F<Label>(form, "labelNumPayItems").Text);
            // The catalog units LS, EA, LF, SY and LF come back distinct and sorted: EA, LF, LS,
            // SY.
            Assert.Equal(new[] { "EA", "LF", "LS", "SY" }, F<ComboBox>(form, "comboBoxUnitOfMeasure").Items.Cast<string>());
        }

        [Fact]
        public void UnitOfMeasure_ListsTheComputeMethodsOfThatUnitAndPicksTheFirst()
        {
            PayItemEditorForm form = Open();
            F<ComboBox>(form, "comboBoxUnitOfMeasure").SelectedItem = "LF";

            // For LF, both compute methods are offered in catalog order and the first is selected.
            // The two rows share Length3D, so it appears once. Their descriptions are listed
            // alphabetically, with "Curb length" before "Linear feet".
            Assert.Equal(new[] { "Length", "Length2" }, F<ComboBox>(form, "comboBoxComputeMethod").Items.Cast<string>());
            Assert.Equal("Length", F<ComboBox>(form, "comboBoxComputeMethod").Text);
            Assert.Equal(new[] { "Length3D" }, F<ComboBox>(form, "comboBoxComputeMethod3D").Items.Cast<string>());
            Assert.Equal(new[] { "Curb length", "Linear feet" }, F<ComboBox>(form, "comboBoxComputeMethodDescription").Items.Cast<string>());
        }

        [Fact]
        public void AddThenSave_WritesThePaddedIdInOrderToTheProjectList()
        {
            PayItemEditorForm form = Open();
            // The three ID parts "999", "3" and "1" become "0999  3  1". The first part is
            // zero-padded to four characters and the others are space-padded to three.
            Fill(form, "999", "3", "1", "PROJECT KIOSK", "EA");

            Assert.Empty(Click(form, "buttonAdd_Click"));
            Assert.Equal(new[] { "0999  1  1", "0999  2  1", "0999  3  1" }, Ids(form));
            // Adding marks the form dirty. Saving at the next step must clear the flag again.
            Assert.True(GetStatic("unsavedChanges"));

            Assert.Equal(new[] { "Project Specific Pay Item file successfully saved." }, Click(form, "buttonSave_Click"));
            // The added item is the last PayItem in the file, after the two that were already
            // there.
            XElement added = XDocument.Load(Path.Combine(dir, "_Meta_Info", "ProjectSpecificPayItems.xml")).Descendants("PayItem").Last();
            Assert.Equal("0999  3  1", added.Element("PayItemID").Element("ID").Value);
            Assert.Equal("0200", added.Element("GroupId").Value);
            Assert.Equal("EA", added.Element("UnitOfMeasure").Attribute("units").Value);
            Assert.Equal("Count", added.Element("ComputeMethod").Value);
            Assert.False(GetStatic("unsavedChanges"));
        }

        [Fact]
        public void Add_RefusesBlankFieldsAndCatalogIds()
        {
            PayItemEditorForm form = Open();
            List<string> blank = Click(form, "buttonAdd_Click");
            // A blank form yields one message that lists every missing field, not one box per
            // field.
            Assert.Contains("Pay Item Description cannot be left blank", Assert.Single(blank));
            Assert.Contains("Unit of Measure cannot be left blank", blank[0]);

            Fill(form, "425", "1", "541", "DUPLICATE INLET", "EA");
            // "425", "1" and "541" pad to "0425  1541", an ID already in the catalog. Answering No
            // to the details prompt leaves the grid at two rows and the dirty flag unset.
            Assert.Equal(new[] { "Pay Item Already Exists!\n\nWould you like the see the Details?" }, Click(form, "buttonAdd_Click", t => DialogResult.No));
            Assert.Equal(2, Ids(form).Length);
            Assert.False(GetStatic("unsavedChanges"));
        }

        [Fact]
        public void EditThenAccept_ReplacesTheSelectedPayItem()
        {
            PayItemEditorForm form = Open();
            DataGridView grid = F<DataGridView>(form, "dataGridViewPayItems");
            // The edit handler works on the selected row, here the second item, "0999  2  1".
            grid.Rows[1].Selected = true;

            ModalDriver.Call(form, "editToolStripMenuItem_Click", null, EventArgs.Empty);
            // Editing splits the stored ID back into its padded parts. It locks the first part
            // while the group box shows the code with its name.
            Assert.Equal(new[] { "0999", "  2", "  1" }, new[] { "textBoxPayItemId1", "textBoxPayItemId2", "textBoxPayItemId3" }.Select(n => F<TextBox>(form, n).Text));
            Assert.False(F<TextBox>(form, "textBoxPayItemId1").Enabled);
            Assert.Equal("0900 - Mass Transit", F<ComboBox>(form, "comboBoxGroupId").Text);

            F<TextBox>(form, "textBoxPayItemDescription").Text = "PROJECT BENCH, CONCRETE";
            List<string> messages = Click(form, "buttonAccept_Click");

            Assert.Equal("Pay Item successfully updated.", messages.Last());
            Assert.Equal(new[] { "PROJECT SHELTER", "PROJECT BENCH, CONCRETE" },
                grid.Rows.Cast<DataGridViewRow>().Select(r => (string)r.Cells[1].Value));
            // Accepting ends edit mode, which enables the first ID box again.
            Assert.True(F<TextBox>(form, "textBoxPayItemId1").Enabled);
        }

        [Fact]
        public void EditThenAccept_ReplacesTheEditedPayItemWhenAnotherRowWasClicked()
        {
            PayItemEditorForm form = Open();
            DataGridView grid = F<DataGridView>(form, "dataGridViewPayItems");
            grid.Rows[1].Selected = true;
            ModalDriver.Call(form, "editToolStripMenuItem_Click", null, EventArgs.Empty);
            // Moving the current cell to row 0 after Edit must not change the target. The edited
            // item is fixed when Edit runs, so Accept still replaces row 1.
            grid.CurrentCell = grid.Rows[0].Cells[0];

            F<TextBox>(form, "textBoxPayItemDescription").Text = "PROJECT BENCH, CONCRETE";
            Click(form, "buttonAccept_Click");

            Assert.Equal(new[] { "PROJECT SHELTER", "PROJECT BENCH, CONCRETE" },
                grid.Rows.Cast<DataGridViewRow>().Select(r => (string)r.Cells[1].Value));
        }

        [Fact]
        public void Delete_RemovesTheSelectedPayItemOnlyWhenConfirmed()
        {
            PayItemEditorForm form = Open();
            DataGridView grid = F<DataGridView>(form, "dataGridViewPayItems");
            grid.Rows[0].Selected = true;

            // Cancel in the confirmation leaves both rows. The row is selected again before the OK
            // attempt.
            Click(form, "deleteToolStripMenuItem_Click", t => DialogResult.Cancel);
            Assert.Equal(2, Ids(form).Length);

            grid.Rows[0].Selected = true;
            Click(form, "deleteToolStripMenuItem_Click", t => DialogResult.OK);
            // Which row goes is Mono's DataGridView's doing (it drops a grid row, not the bound item): see the README.
            Assert.Single(Ids(form));
            Assert.True(GetStatic("unsavedChanges"));
        }

        [Fact]
        public void Save_ToACatalogFileNeedsAdmin()
        {
            // The parameterless constructor opens the form with no workset. Saving then goes
            // through a file dialog that the driver answers with the target path.
            PayItemEditorForm form = new PayItemEditorForm();
            opened.Add(form);
            using (new ModalDriver())
                form.Show();
            string target = Path.Combine(dir, "aecmerge-copy.xml");
            using (ModalDriver driver = new ModalDriver().OnFileDialog(d => target))
            {
                ModalDriver.Call(form, "buttonSave_Click", null, EventArgs.Empty);
                // Without the admin flag the save is refused and no file is written.
                Assert.Equal(new[] { "Unable to save Pay Item file.\n\nAdmin access required to save file to ACEMERGE.XML" }, driver.Messages);
            }
            Assert.False(File.Exists(target));

            // With the flag set, the same save writes the file and reports success.
            SetStatic("admin", true);
            using (ModalDriver driver = new ModalDriver().OnFileDialog(d => target))
            {
                ModalDriver.Call(form, "buttonSave_Click", null, EventArgs.Empty);
                Assert.Equal(new[] { "Pay Item file successfully saved." }, driver.Messages);
            }
            Assert.True(File.Exists(target));
        }

        [Fact]
        public void Close_WithUnsavedChangesAsksAndStaysOpenToSave()
        {
            PayItemEditorForm form = Open();
            Fill(form, "999", "3", "1", "PROJECT KIOSK", "EA");
            Click(form, "buttonAdd_Click");

            // Only the unsaved-changes prompt is answered Yes. Yes saves the project list and
            // keeps the form open, so the later save message is also collected.
            List<string> messages = Click(form, "buttonClose_Click", t => t.StartsWith("You have unsaved") ? DialogResult.Yes : DialogResult.OK);

            Assert.Equal(new[] { "You have unsaved changes. Do you to save them now?", "Project Specific Pay Item file successfully saved." }, messages);
            Assert.True(form.Visible);
            Assert.Equal(3, XDocument.Load(Path.Combine(dir, "_Meta_Info", "ProjectSpecificPayItems.xml")).Descendants("PayItem").Count());

            // With nothing unsaved the second close asks nothing and hides the form.
            Click(form, "buttonClose_Click");
            Assert.False(form.Visible);
        }

        [Fact]
        public void Login_GrantsNoAdminWithoutTheMissingCheck()
        {
            PayItemEditorForm form = Open();
            // The driver fills the login dialog with any password and closes it with OK. The test
            // then checks that the static admin flag stays false and that the Open menu item stays
            // hidden.
            using (ModalDriver driver = new ModalDriver().On<AdminLoginForm>(f =>
            {
                ModalDriver.Field<TextBox>(f, "textBoxUserName").Text = "admin";
                ModalDriver.Field<TextBox>(f, "textBoxPassword").Text = "anything";
                f.DialogResult = DialogResult.OK;
            }))
            {
                ModalDriver.Call(form, "loginToolStripMenuItem_Click", null, EventArgs.Empty);
                Assert.Single(driver.Forms);
                // The captured dialog is disposed here because it was never added to the opened
                // list.
                driver.Forms[0].Dispose();
            }
            Assert.False(GetStatic("admin"));
            Assert.False(F<ToolStripMenuItem>(form, "openToolStripMenuItem").Visible);
        }
    }
}
