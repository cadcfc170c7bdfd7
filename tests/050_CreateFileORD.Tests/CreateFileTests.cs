/*
 * Drives the CreateFileORD add-in end to end through the Ustation host. The constructor writes a
 * standards XML with one rule into a fresh temp folder and builds a seed design. It then defines
 * the configuration variables that point at both, loads the add-in and clears its saved choices.
 * Create types the Create key-in while a ModalDriver works the modal FormCreateFile: it fills in
 * the project and county, pushes one button and closes the form. Tests then check the files, the
 * active design and its properties, and the messages the driver collected. The assembly runs tests
 * one at a time, because they all go through the static HostRuntime and the add-in's saved
 * choices.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using Bentley.Host;
using CreateFileGUI;
using Ustation;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace CreateFileORD.Tests
{
    /// <summary>
    /// The CreateFileORD key-ins typed into ustation.exe's dispatch: the standards (one roadway rule) and the seed folder
    /// come from configuration variables, the seed is a design file made for each test.
    /// </summary>
    public class CreateFileTests : IDisposable
    {
        /// <summary>
        /// A new GUID per test instance, so no test sees another's files; Dispose deletes the whole
        /// tree.
        /// </summary>
        private readonly string dir = Path.Combine(Path.GetTempPath(), "createfileord-" + Guid.NewGuid().ToString("N"));
        private readonly string project;
        /// <summary>
        /// The add-in is expected beside the test assembly, and mdl load is given this full path.
        /// </summary>
        private static string AddIn => Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "CreateFileORD.dll");

        public CreateFileTests()
        {
            string standards = Path.Combine(dir, "standards");
            string seeds = Path.Combine(dir, "seed");
            // Output expects the new file in a Roadway folder under this project, the discipline
            // named in the standards.
            project = Path.Combine(dir, "Proj", "Road1");
            Directory.CreateDirectory(standards);
            Directory.CreateDirectory(seeds);
            Directory.CreateDirectory(project);
            // The mask PLANRD% becomes PLANRD01.dgn for the first file, the 01 coming from the
            // sequence. The Action holds three key-ins separated by semicolons, and the work-set
            // test checks what each one leaves behind.
            File.WriteAllText(Path.Combine(standards, "CADDStandards.xml"),
                "<CADDStandards><Rules><Rule Name=\"PLANRD\"><Files>" +
                "<File FileMask=\"PLANRD%\"><Discipline>Roadway</Discipline><FileGroup>Plans</FileGroup><Description>Roadway Plan</Description>" +
                "<SeedFile>Seed2D.dgn</SeedFile><Action>place line 0,0 1,1;plotscale set;file property Editor {sheetdescription}</Action></File>" +
                "</Files></Rule></Rules></CADDStandards>");
            // Reset clears whatever an earlier test left in the host before anything is typed.
            Ustation.Ustation.Reset();
            // The seed is saved with a Seeded level so a copy of it can be recognised, and
            // active.dgn is then opened so the seed is not the open file. Only after the variables
            // are defined is the add-in loaded and its saved choices wiped.
            Ustation.Ustation.Run("file new \"" + Path.Combine(seeds, "Seed2D.dgn") + "\"", "level create Seeded",
                "file save", "file new \"" + Path.Combine(dir, "active.dgn") + "\"",
                "define PELTELIN_STANDARDSDATA \"" + standards + "\"", "define MS_SEEDFILES \"" + seeds + "\"",
                "define CONNECTUSER_NAME Tester", "define CONNECTUSER_ORGANIZATION District",
                "mdl load \"" + AddIn + "\"", "CreateFileORD ClearSettings");
        }

        public void Dispose()
        {
            // Choices are cleared while the add-in is still loaded, before Reset unloads the host
            // state.
            Ustation.Ustation.Run("CreateFileORD ClearSettings");
            Ustation.Ustation.Reset();
            Directory.Delete(dir, true);
        }

        /// <summary>
        /// Sequence 1 in PLANRD% under the Roadway discipline folder.
        /// </summary>
        private string Output => Path.Combine(project, "Roadway", "PLANRD01.dgn");

        /// <summary>Types the key-in; in the dialog it sets the project (when given) and county and pushes a button.</summary>
        private (string output, ModalDriver driver, FormCreateFile form) Create(string projectText, string button, Func<string, DialogResult> answer = null)
        {
            // Both are written inside the dialog's callback and read only after the key-in
            // returns.
            FormCreateFile form = null;
            Exception failed = null;
            // Message boxes get OK unless a test passes its own answer. BeginInvoke queues the
            // work on the form's message loop, so the controls are set once the dialog is running.
            var driver = new ModalDriver().OnMessageBox(answer ?? (t => DialogResult.OK)).On<FormCreateFile>(f => f.BeginInvoke(new Action(() =>
            {
                form = f;
                // Null leaves the project box as the add-in filled it, which is how the tests see
                // saved or cleared choices.
                if (projectText != null)
                    f.comboBoxProject.Text = projectText;
                f.comboBoxCounty.SelectedItem = "Polk";
                // What the button throws is kept: left to the dialog's loop it would wait on Mono's unhandled-exception window.
                try { ModalDriver.Field<Button>(f, button).PerformClick(); } catch (Exception ex) { failed = ex; }
                // Closing ends the modal loop, so Run below returns whichever button was pushed.
                f.Close();
            })));
            using (driver)
            {
                // Run returns what the host printed while the key-in ran.
                string output = Ustation.Ustation.Run("CreateFileORD Create");
                // Exactly one dialog must appear per key-in.
                Assert.Single(driver.Forms);
                Assert.DoesNotContain("Key-in failed", output);
                // A button that threw fails the test only now, after the dialog has closed.
                Assert.Null(failed);
                // Callers still read driver.Messages after this using block has disposed the
                // driver.
                return (output, driver, form);
            }
        }

        private static string Property(string name)
        {
            string value;
            // Null for a property the active design lacks, so a test can assert it was never set.
            return HostRuntime.ActiveDesign.Properties.TryGetValue(name, out value) ? value : null;
        }

        [Fact]
        public void Create_CopiesTheSeedOpensItAndAssignsTheCountysCoordinateSystem()
        {
            // Plain Create still leaves the copy as the active design; the sequence then moves on
            // to 2 for the next file.
            var (output, _, form) = Create(project, "buttonCreate");

            Assert.True(File.Exists(Output));
            Assert.Equal(Output, HostRuntime.ActiveDesign.Path);
            Assert.NotNull(HostRuntime.ActiveDesign.FindLevel("Seeded"));
            Assert.Contains("> geocoordinate assign FL83-WF", output);
            Assert.Equal("FL83-WF", Property("GCS"));
            Assert.Equal(2, form.numericUpDownSequence.Value);
            // The dialog's attached add-in must be the loaded program's Program class.
            Assert.Equal("CreateFileORD.Program", form.AttachedAddIn.GetType().FullName);
        }

        [Fact]
        public void CreateOpen_InAWorkSet_StampsTheWorkSetTitleAndAuthorAndRunsTheActions()
        {
            // The project's work set file (Proj\Road1.dgnws) names the work set.
            Ustation.Ustation.Run("file new \"" + Path.Combine(dir, "Proj", "Road1.dgnws") + "\"");
            // The work-set name is saved as a property of Road1.dgnws, which is then left by
            // reopening active.dgn.
            HostRuntime.ActiveDesign.Properties["WorkSet"] = "Road1";
            Ustation.Ustation.Run("file save", "file open \"" + Path.Combine(dir, "active.dgn") + "\"");

            // The project is taken apart at its last backslash (a Windows path) to find the work set file.
            var (output, _, _) = Create(project.Replace('/', '\\'), "buttonCreateOpen");

            // Backslashes are turned back into forward slashes, because the project was given with
            // backslashes.
            Assert.Equal(Output, HostRuntime.ActiveDesign.Path.Replace('\\', '/'));
            Assert.Equal("Road1", Property("WorkSet"));
            Assert.Equal("Roadway Plan", Property("Title"));
            Assert.Equal("Tester", HostRuntime.ActiveDesign.Author);
            Assert.Equal("District", Property("Company"));
            // Exactly one element, the line placed by the first action.
            Assert.Equal(new[] { "Line" }, HostRuntime.ActiveModel.Elements.Select(e => e.Type));
            // The plotscale set action never appears in the host's output.
            Assert.DoesNotContain("plotscale set", output);
            // "{sheetdescription}" is dropped and the description appended in quotes.
            Assert.Equal("Roadway Plan", HostRuntime.ActiveDesign.Editor);
            Assert.Equal("FL83-WF", Property("GCS"));
        }

        [Fact]
        public void CreateOpen_WithoutAWorkSet_CreatesTheFileFromTheSeed()
        {
            // With no Road1.dgnws the file still comes from the seed; the Title still comes from
            // the rule's Description, but no WorkSet property is set.
            Create(project, "buttonCreateOpen");

            Assert.Equal(Output, HostRuntime.ActiveDesign.Path);
            Assert.Null(Property("WorkSet"));
            Assert.Equal("Roadway Plan", Property("Title"));
            Assert.NotNull(HostRuntime.ActiveDesign.FindLevel("Seeded"));
        }

        [Fact]
        public void Create_WithNoProject_AsksForOneAndCreatesNothing()
        {
            // With no project the button only shows its message, and active.dgn stays the active
            // file.
            var (_, driver, _) = Create(null, "buttonCreate");

            Assert.Equal(new[] { "Choose a project and a file type to name the new file" }, driver.Messages);
            Assert.Equal(Path.Combine(dir, "active.dgn"), HostRuntime.ActiveDesign.Path);
        }

        [Fact]
        public void TheChoicesAreSavedAndClearSettingsForgetsThem()
        {
            // The Close button saves the choices, so a second dialog opened without project text
            // shows the saved project.
            Create(project, "buttonClose");
            var (_, _, form) = Create(null, "buttonClose");
            Assert.Equal(project, form.comboBoxProject.Text);
            Assert.Equal("Polk", form.comboBoxCounty.Text);

            Ustation.Ustation.Run("CreateFileORD ClearSettings");
            (_, _, form) = Create(null, "buttonClose");
            // After ClearSettings both the project box and the form's output file name are empty.
            Assert.Equal(string.Empty, form.comboBoxProject.Text);
            Assert.Equal(string.Empty, form.outputFilename);
        }

        [Fact]
        public void AnExistingFile_IsReplacedOnlyWhenTheUserAgrees()
        {
            Directory.CreateDirectory(Path.GetDirectoryName(Output));
            File.WriteAllText(Output, "old");

            // The driver's answer to the overwrite prompt decides: Cancel keeps the old contents
            // here.
            var (_, driver, _) = Create(project, "buttonCreate", t => DialogResult.Cancel);
            Assert.Contains(driver.Messages, m => m.Contains("already exists"));
            Assert.Equal("old", File.ReadAllText(Output));

            // OK replaces the file and leaves the copy active.
            Create(project, "buttonCreate", t => DialogResult.OK);
            Assert.Equal(Output, HostRuntime.ActiveDesign.Path);
        }

        [Fact]
        public void TheOpenFile_IsNeverOverwritten()
        {
            Create(project, "buttonCreate");
            var (_, driver, _) = Create(project, "buttonCreate");    // the sequence starts again at 01, the open file

            // The second Create targets PLANRD01.dgn again, which the first made the active
            // design, so the add-in refuses.
            Assert.Contains("Can not overwrite current open design file", driver.Messages);
        }

        [Fact]
        public void AMissingSeed_IsReportedAndNothingIsCreated()
        {
            // Deleting the seed after setup makes the lookup fail when the button is pushed.
            File.Delete(Path.Combine(dir, "seed", "Seed2D.dgn"));

            var (_, driver, _) = Create(project, "buttonCreate");

            // The failure is reported as a message starting "Seed file: ". No output file is made
            // and the active file is unchanged.
            Assert.Contains(driver.Messages, m => m.StartsWith("Seed file: "));
            Assert.False(File.Exists(Output));
            Assert.Equal(Path.Combine(dir, "active.dgn"), HostRuntime.ActiveDesign.Path);
        }
    }
}
