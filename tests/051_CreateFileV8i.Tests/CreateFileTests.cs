/*
 * Tests the CreateFileV8i add-in as installed. Install copies the built DLLs once per process into
 * a temp apps folder and writes the standards next to their seed. Each test then rewrites that
 * seed with a Seeded level, opens a separate active.dgn, loads the add-in from the apps folder and
 * clears its choices. The Create key-in leaves a modeless FormCreateFile open: Open finds it among
 * Application.OpenForms, and Push sets the project and county and clicks a button. Capture
 * redirects HostRuntime.Out to collect what the click printed. A ModalDriver answers the message
 * boxes, and Dispose closes any forms still open before clearing choices and resetting the host.
 */
using System;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using Bentley.Host;
using Ustation;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace CreateFileV8i.Tests
{
    /// <summary>
    /// The add-in installed as the tools are: its DLLs in <root>\apps\createfile, the standards (one roadway rule) and
    /// their seed file in <root>\standardsdata, where the dialog looks for them. Installed once, as a loaded assembly
    /// stays where it was loaded from.
    /// </summary>
    internal static class Install
    {
        /// <summary>
        /// One root per process, made the first time any Install member is touched.
        /// </summary>
        public static readonly string Root = Path.Combine(Path.GetTempPath(), "createfilev8i-" + Guid.NewGuid().ToString("N"));
        public static readonly string AddIn;

        static Install()
        {
            // The build output is found by going five folders up from the test binaries into the
            // add-in's Debug net48 folder.
            string build = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "..", "..", "051_CreateFileV8i", "src", "bin", "Debug", "net48"));
            string apps = Path.Combine(Root, "apps", "createfile");
            string standards = Path.Combine(Root, "standardsdata");
            Directory.CreateDirectory(apps);
            Directory.CreateDirectory(standards);
            // Every DLL except Bentley.Host.dll goes into the apps folder.
            foreach (string dll in Directory.GetFiles(build, "*.dll").Where(f => Path.GetFileName(f) != "Bentley.Host.dll"))
                File.Copy(dll, Path.Combine(apps, Path.GetFileName(dll)));
            // CreateFileTests loads the add-in from this copy, not from the build folder.
            AddIn = Path.Combine(apps, "CreateFileV8i.dll");
            // Two actions with an empty entry between them; CreateOpen expects only the line, and
            // an Editor of Actions.
            File.WriteAllText(Path.Combine(standards, "CADDStandards.xml"),
                "<CADDStandards><Rules><Rule Name=\"PLANRD\"><Files>" +
                "<File FileMask=\"PLANRD%\"><Discipline>Roadway</Discipline><FileGroup>Plans</FileGroup><Description>Roadway Plan</Description>" +
                "<SeedFile>Seed2D.dgn</SeedFile><Action>place line 0,0 1,1;;file property Editor Actions</Action></File>" +
                "</Files></Rule></Rules></CADDStandards>");
            // Kept until the process exits, because every test shares the install.
            AppDomain.CurrentDomain.ProcessExit += (s, e) => Directory.Delete(Root, true);
        }
    }

    /// <summary>The CreateFileV8i key-ins typed into ustation.exe's dispatch; the modeless dialog is then worked by hand.</summary>
    public class CreateFileTests : IDisposable
    {
        private readonly string dir = Path.Combine(Path.GetTempPath(), "createfilev8i-" + Guid.NewGuid().ToString("N"));
        private readonly string project;
        /// <summary>
        /// Shared by all tests; each constructor writes it again with a fresh Seeded level.
        /// </summary>
        private readonly string seed = Path.Combine(Install.Root, "standardsdata", "Seed2D.dgn");

        public CreateFileTests()
        {
            project = Path.Combine(dir, "Proj");
            Directory.CreateDirectory(project);
            Ustation.Ustation.Reset();
            // The seed is saved before a separate active.dgn is opened, so the seed is never the
            // open file. The load and ClearSettings then start each test from empty choices.
            Ustation.Ustation.Run("file new \"" + seed + "\"", "level create Seeded", "file save",
                "file new \"" + Path.Combine(dir, "active.dgn") + "\"", "mdl load \"" + Install.AddIn + "\"", "CreateFileV8i ClearSettings");
        }

        public void Dispose()
        {
            // ToList takes a copy first, because closing a form removes it from OpenForms while
            // the loop runs.
            foreach (Form form in Application.OpenForms.Cast<Form>().ToList())
                form.Close();
            Ustation.Ustation.Run("CreateFileV8i ClearSettings");
            Ustation.Ustation.Reset();
            Directory.Delete(dir, true);
        }

        private string Output => Path.Combine(project, "Roadway", "PLANRD01.dgn");

        /// <summary>
        /// Looks among the form's top-level controls only, by name, so the form's type is never
        /// referenced.
        /// </summary>
        private static Control C(Form form, string name) => form.Controls[name];

        /// <summary>Types the key-in and returns what it printed and the dialog it left open.</summary>
        private static (string output, Form form) Open()
        {
            // The key-in returns while the modeless dialog stays open.
            string output = Ustation.Ustation.Run("CreateFileV8i Create");
            // Last, because a test can open a second dialog while an earlier one is still listed.
            Form form = Application.OpenForms.Cast<Form>().Last(f => f.GetType().Name == "FormCreateFile");
            return (output, form);
        }

        /// <summary>Sets the project and county and pushes the button; returns what the host printed meanwhile.</summary>
        private string Push(Form form, string button, string projectText = null, ModalDriver driver = null)
        {
            if (projectText != null)
                C(form, "comboBoxProject").Text = projectText;
            ((ComboBox)C(form, "comboBoxCounty")).SelectedItem = "Leon";
            // Without a caller's driver a new one handles the message boxes. Either way it is
            // disposed after the click, so callers that need its messages pass their own.
            using (driver ?? new ModalDriver())
                return Capture(() => ((Button)C(form, button)).PerformClick());
        }

        private static string Capture(Action action)
        {
            TextWriter previous = HostRuntime.Out;
            StringWriter output = new StringWriter();
            HostRuntime.Out = output;
            // The previous writer comes back even if the click throws, so later key-ins print to
            // the host again.
            try { action(); } finally { HostRuntime.Out = previous; }
            return output.ToString();
        }

        [Fact]
        public void CommandKeyin_StopsTheInspectorAndShowsTheDialogOnTheInstalledStandards()
        {
            var (output, form) = Open();

            // Opening the dialog first types the inspector's stop key-in.
            Assert.Contains("> qcinspector qcstop", output);
            Assert.True(form.Visible);
            Assert.Equal("Roadway", C(form, "comboBoxDiscipline").Text);
            // The first file-type row holds the rule's mask.
            Assert.Equal("PLANRD%", ((DataGridView)C(form, "dataGridViewFileType")).CurrentRow.Cells[0].Value);
        }

        [Fact]
        public void Create_CopiesTheSeedAndAssignsTheCoordinateSystem()
        {
            var (_, form) = Open();
            Push(form, "buttonCreate", project);

            Assert.True(File.Exists(Output));
            // Load reads the file from disk, which is how the seed's level and GCS are checked
            // without opening the file.
            Assert.NotNull(DesignFileFormat.Load(Output).FindLevel("Seeded"));
            // The file is opened for the program only: the active file stays.
            Assert.Equal(Path.Combine(dir, "active.dgn"), HostRuntime.ActiveDesign.Path);
            // The coordinate system is written into the new file only; the next line checks the
            // active file got none.
            Assert.Equal("FL83-NF", DesignFileFormat.Load(Output).Properties["GCS"]);
            Assert.False(HostRuntime.ActiveDesign.Properties.ContainsKey("GCS"));
            // The sequence has moved on to 2 for the next file.
            Assert.Equal(2, ((NumericUpDown)C(form, "numericUpDownSequence")).Value);
        }

        [Fact]
        public void CreateOpen_OpensTheNewFileAndRunsItsActions()
        {
            var (_, form) = Open();
            Push(form, "buttonCreateOpen", project);

            Assert.Equal(Output, HostRuntime.ActiveDesign.Path);
            Assert.Equal(new[] { "Line" }, HostRuntime.ActiveModel.Elements.Select(e => e.Type));
            // Actions only run for CreateOpen, so Editor reaches the new active file.
            Assert.Equal("Actions", HostRuntime.ActiveDesign.Editor);
            Assert.Equal("FL83-NF", HostRuntime.ActiveDesign.Properties["GCS"]);
        }

        [Fact]
        public void CreateOpen_WithNoCoordinateSystem_AssignsNone()
        {
            var (_, form) = Open();
            C(form, "comboBoxProject").Text = project;
            ((ComboBox)C(form, "comboBoxCoordinateSystem")).SelectedItem = "None";
            string output;
            using (new ModalDriver())
                output = Capture(() => ((Button)C(form, "buttonCreateOpen")).PerformClick());

            Assert.Equal(Output, HostRuntime.ActiveDesign.Path);
            // With None no assign key-in is typed at all.
            Assert.DoesNotContain("geocoordinate assign", output);
        }

        [Fact]
        public void Close_RestartsTheInspectorAndTheChoicesStayForTheNextDialog()
        {
            var (_, form) = Open();
            string output = Push(form, "buttonClose", project);
            // Close types the inspector's start key-in, undoing the stop made by Open.
            Assert.Contains("> qcinspector qcstart", output);

            var (_, next) = Open();
            // The next dialog shows the saved project and county.
            Assert.Equal(project, C(next, "comboBoxProject").Text);
            Assert.Equal("Leon", C(next, "comboBoxCounty").Text);

            Ustation.Ustation.Run("CreateFileV8i ClearSettings");
            var (_, cleared) = Open();
            // After ClearSettings the project box is empty.
            Assert.Equal(string.Empty, C(cleared, "comboBoxProject").Text);
        }

        [Fact]
        public void Close_WithNoFileTypeRow_StillRestartsTheInspector()
        {
            var (_, form) = Open();
            ((DataGridView)C(form, "dataGridViewFileType")).CurrentCell = null;
            string output = Push(form, "buttonClose", project);

            Assert.Contains("> qcinspector qcstart", output);
        }

        [Fact]
        public void AnExistingFile_IsKeptWhenTheUserCancels_AndTheOpenFileIsNeverReplaced()
        {
            Directory.CreateDirectory(Path.GetDirectoryName(Output));
            File.WriteAllText(Output, "old");
            var (_, form) = Open();
            var driver = new ModalDriver().OnMessageBox(t => DialogResult.Cancel);
            Push(form, "buttonCreate", project, driver);
            // Cancel on the overwrite prompt keeps the old contents.
            Assert.Contains(driver.Messages, m => m.Contains("already exists"));
            Assert.Equal("old", File.ReadAllText(Output));

            var (_, second) = Open();
            C(second, "comboBoxProject").Text = project;
            // Saving the seed as Output makes the target path the open design, so the next Create
            // aims at it.
            Ustation.Ustation.Run("file open \"" + seed + "\"", "file saveas \"" + Output + "\"");
            var refusing = new ModalDriver();
            // Null keeps the project text set above, before the file was opened.
            Push(second, "buttonCreate", null, refusing);
            Assert.Contains("Can not overwrite current open design file", refusing.Messages);
        }
    }
}
