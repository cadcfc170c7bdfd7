/*
 * Tests the CreateFile plug-in inside an acad.exe session. The Host fixture copies the built DLLs
 * into a temp apps folder, writes a standards file with one PLANRD rule and its Seed.dwt template,
 * netloads the plug-in and sets the registry path it reads. Each test adds a project folder whose
 * metadata gives county 16, a ShortcutFolders.xml that marks it current, and the registry root
 * pointing there. It then clears the saved preferences and opens a new drawing. CreateFile runs
 * the command and returns the visible dialog; Push clicks a button while answering message boxes.
 * Forms are closed per test, and the fixture cleans up the preferences, registry key and files at
 * the end.
 */
using System;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using Acad;
using Autodesk.AutoCAD.DatabaseServices;
using Microsoft.Win32;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace CreateFileC3D.Tests
{
    /// <summary>
    /// The plug-in installed as the tools are (its DLLs in <root>\apps\createfile, the standards with one roadway rule and
    /// its template in <root>\standardsdata), netloaded once into one acad.exe session: its Initialize subscribes the
    /// dialog's static event, so a second load would answer every button twice.
    /// </summary>
    public sealed class Host : IDisposable
    {
        /// <summary>
        /// Each test writes RoamableRootFolder under this current-user key, and the fixture deletes
        /// the whole tree when it is disposed.
        /// </summary>
        public const string RegistryPath = @"SOFTWARE\Autodesk\AutoCAD\R24.2\ACAD-6100:409";
        public readonly string Root = Path.Combine(Path.GetTempPath(), "createfilec3d-" + Guid.NewGuid().ToString("N"));
        public readonly AcadSession Session;
        public readonly StringWriter Output = new StringWriter();

        public Host()
        {
            // This climbs five folders from the test output to the repository, then goes into the
            // plug-in's Debug net48 build; all of its DLLs are copied so that its dependencies sit
            // beside it in apps.
            string build = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "..", "..", "049_CreateFileC3D", "src", "bin", "Debug", "net48"));
            string apps = Path.Combine(Root, "apps", "createfile");
            string standards = Path.Combine(Root, "standardsdata");
            Directory.CreateDirectory(apps);
            Directory.CreateDirectory(standards);
            foreach (string dll in Directory.GetFiles(build, "*.dll"))
                File.Copy(dll, Path.Combine(apps, Path.GetFileName(dll)));
            // The single rule's FileMask PLANRD% and Discipline Roadway give the expected
            // Roadway\PLANRD01.dwg; its Action adds the Roadway layer, and the tests check that
            // the layer exists and that the "mdl l plotscale" part is not echoed as a command.
            File.WriteAllText(Path.Combine(standards, "CADDStandards.xml"),
                "<CADDStandards><Rules><Rule Name=\"PLANRD\"><Files>" +
                "<File FileMask=\"PLANRD%\"><Discipline>Roadway</Discipline><FileGroup>Plans</FileGroup><Description>Roadway Plan</Description>" +
                "<TemplateFile>Seed.dwt</TemplateFile><SeedFile>Seed2D.dgn</SeedFile><Action>mdl l plotscale;LAYER New Roadway;;</Action></File>" +
                "</Files></Rule></Rules></CADDStandards>");
            // A new database with default contents is saved as the Seed.dwt named by TemplateFile.
            using (var db = new Database(true, true))
                db.SaveAs(Path.Combine(standards, "Seed.dwt"), DwgVersion.Current);
            // Output collects everything the session prints, and the tests read it later.
            Session = new AcadSession(() => null, Output);
            Session.Execute("NETLOAD " + Path.Combine(apps, "CreateFileC3D.dll"));
            // The plug-in's setting names the registry key it reads (set here: Mono writes a never-read user setting
            // back empty when the settings are saved).
            Type settings = AppDomain.CurrentDomain.GetAssemblies().Single(a => a.GetName().Name == "CreateFileC3D").GetType("CreateFileC3D.Properties.Settings");
            // The settings type can only be found after NETLOAD has loaded the assembly; the
            // static Default instance carries the key path.
            settings.GetProperty("DSShortcutRegistryPath").SetValue(settings.GetProperty("Default").GetValue(null), RegistryPath);
        }

        public void Dispose()
        {
            // Preferences are cleared first, before the registry key and the folders are removed.
            Session.Execute("CreateFileClearPrefs");
            // Passing false means no exception is thrown when a test has already deleted the key.
            Registry.CurrentUser.DeleteSubKeyTree(RegistryPath, false);
            Directory.Delete(Root, true);
        }
    }

    /// <summary>The CreateFile commands typed into acad.exe's dispatch; the modeless dialog is then worked by hand.</summary>
    public class CreateFileTests : IClassFixture<Host>, IDisposable
    {
        private readonly Host host;
        private readonly string dir = Path.Combine(Path.GetTempPath(), "createfilec3d-" + Guid.NewGuid().ToString("N"));
        private readonly string project;

        public CreateFileTests(Host host)
        {
            this.host = host;
            // The county code 16 in projectid.xml is what the dialog shows as Polk.
            project = Path.Combine(dir, "Projects", "P1");
            Directory.CreateDirectory(Path.Combine(project, "_Meta_Info"));
            File.WriteAllText(Path.Combine(project, "_Meta_Info", "projectid.xml"), "<ProjectId><Location><County>16</County></Location></ProjectId>");
            // The active data-shortcut project: the roamable root folder in the registry, its ShortcutFolders.xml.
            Directory.CreateDirectory(Path.Combine(dir, "Project Management"));
            // The working folder is the project's parent, and P1 is marked current (-1) while
            // "Other" is not, so the dialog starts on P1.
            File.WriteAllText(Path.Combine(dir, "Project Management", "ShortcutFolders.xml"),
                "<WorkingFolders><WorkingFolder path=\"" + Path.GetDirectoryName(project) + "\" current=\"-1\">" +
                "<ShortcutFolder path=\"Other\" current=\"0\"/><ShortcutFolder path=\"" + project + "\" desc=\"P1\" current=\"-1\"/>" +
                "</WorkingFolder></WorkingFolders>");
            // The root folder is stored with a trailing separator; the plug-in finds "Project
            // Management\ShortcutFolders.xml" under it.
            using (RegistryKey key = Registry.CurrentUser.CreateSubKey(Host.RegistryPath))
                key.SetValue("RoamableRootFolder", dir + Path.DirectorySeparatorChar);
            // Each test starts with no saved projects or county, in a new drawing inside its own
            // folder.
            host.Session.Execute("CreateFileClearPrefs");
            host.Session.Execute("NEW " + Path.Combine(dir, "active.dwg"));
        }

        public void Dispose()
        {
            // The dialog is modeless and stays open after a test, so every open form is copied and
            // then closed.
            foreach (Form form in Application.OpenForms.Cast<Form>().ToList())
                form.Close();
            Directory.Delete(dir, true);
        }

        /// <summary>
        /// The expected file is the project, then the Roadway discipline folder, then PLANRD with
        /// sequence 01.
        /// </summary>
        private string Output => Path.Combine(project, "Roadway", "PLANRD01.dwg");

        private static Control C(Form form, string name) => form.Controls[name];

        private Form CreateFile()
        {
            // Any message box while the command runs fails the check, and its texts are joined
            // into the failure message.
            using (var driver = new ModalDriver())
            {
                host.Session.Execute("CreateFile");
                Assert.True(driver.Messages.Count == 0, string.Join("|", driver.Messages));
            }
            Assert.Null(host.Session.LastError);
            // Earlier dialogs may still be in OpenForms, so the last visible FormCreateFile is
            // taken as the newest.
            return Application.OpenForms.Cast<Form>().Last(f => f.GetType().Name == "FormCreateFile" && f.Visible);
        }

        private static ModalDriver Push(Form form, string button, Func<string, DialogResult> answer = null)
        {
            // Each message box is answered OK unless told otherwise; the driver is returned after
            // disposal so the caller can read Messages.
            using (var driver = new ModalDriver().OnMessageBox(answer ?? (t => DialogResult.OK)))
            {
                ((Button)C(form, button)).PerformClick();
                return driver;
            }
        }

        private static string CoordinateSystem =>
            Autodesk.Civil.ApplicationServices.CivilApplication.ActiveDocument.Settings.DrawingSettings.UnitZoneSettings.CoordinateSystemCode;

        [Fact]
        public void CreateFile_ShowsTheDialogOnTheActiveShortcutProjectAndItsCounty()
        {
            Form form = CreateFile();

            Assert.Equal(project, C(form, "comboBoxProject").Text);
            Assert.Equal("Polk", C(form, "comboBoxCounty").Text);
            // The dialog shows FL83-WF, while the created drawing's code is NSRS11.FL-WF.
            Assert.Equal("FL83-WF", C(form, "comboBoxCoordinateSystem").Text);
            Assert.Equal(Output, C(form, "textBoxFilename").Text);
            // Only Create Open and Close are used, since the Create button is hidden.
            Assert.False(C(form, "buttonCreate").Visible);
        }

        [Fact]
        public void CreateOpen_CopiesTheTemplateOpensItSetsTheCoordinateSystemAndRunsTheActions()
        {
            Form form = CreateFile();
            Push(form, "buttonCreateOpen");

            Assert.True(File.Exists(Output));
            var doc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument;
            Assert.Equal(Output, doc.Name);
            Assert.Equal("NSRS11.FL-WF", CoordinateSystem);
            using (var tr = doc.Database.TransactionManager.StartTransaction())
                Assert.True(((LayerTable)tr.GetObject(doc.Database.LayerTableId, OpenMode.ForRead)).Has("Roadway"));
            Assert.DoesNotContain("Command: mdl l plotscale", host.Output.ToString());
            // The sequence number is moved on once for the created file.
            Assert.Equal(2, ((NumericUpDown)C(form, "numericUpDownSequence")).Value);
        }

        [Fact]
        public void AFolderOutsideTheShortcutProject_IsAskedAbout()
        {
            Form form = CreateFile();
            C(form, "comboBoxProject").Text = Path.Combine(dir, "Elsewhere");
            // Answering No to the mismatch question stops the run, so no file is created there.
            ModalDriver driver = Push(form, "buttonCreateOpen", t => DialogResult.No);

            Assert.Contains(driver.Messages, m => m.StartsWith("Selected output project folder does not match"));
            Assert.False(File.Exists(Path.Combine(dir, "Elsewhere", "Roadway", "PLANRD01.dwg")));
        }

        [Fact]
        public void AnExistingFile_IsReplacedOnlyWhenTheUserAgrees()
        {
            Directory.CreateDirectory(Path.GetDirectoryName(Output));
            File.WriteAllText(Output, "old");
            Form form = CreateFile();

            // Cancel leaves the old content in place; the later OK replaces it.
            ModalDriver driver = Push(form, "buttonCreateOpen", t => DialogResult.Cancel);
            Assert.Contains(driver.Messages, m => m.Contains("already exists"));
            Assert.Equal("old", File.ReadAllText(Output));

            Push(form, "buttonCreateOpen", t => DialogResult.OK);
            Assert.NotEqual("old", File.ReadAllText(Output));
        }

        [Fact]
        public void TheChoicesAreSaved_AndCreateFileClearPrefsForgetsThem()
        {
            Form form = CreateFile();
            // Close saves the typed project and the chosen county as preferences.
            C(form, "comboBoxProject").Text = Path.Combine(dir, "Second");
            ((ComboBox)C(form, "comboBoxCounty")).SelectedItem = "Leon";
            Push(form, "buttonClose");

            string[] Projects(Form f) => ((ComboBox)C(f, "comboBoxProject")).Items.Cast<string>().ToArray();
            // The active shortcut project comes first, then the others saved; the project's own county wins.
            Form next = CreateFile();
            Assert.Equal(new[] { project, Path.Combine(dir, "Second") }, Projects(next));
            Assert.Equal("Polk", C(next, "comboBoxCounty").Text);

            // Without an active shortcut project the saved county is used (in a drawing the command has not run in yet:
            // the county found stays with the command's instance of its drawing).
            Registry.CurrentUser.DeleteSubKeyTree(Host.RegistryPath, false);
            host.Session.Execute("NEW " + Path.Combine(dir, "other.dwg"));
            Assert.Equal("Leon", C(CreateFile(), "comboBoxCounty").Text);

            host.Session.Execute("CreateFileClearPrefs");
            host.Session.Execute("NEW " + Path.Combine(dir, "third.dwg"));
            Form cleared = CreateFile();
            // After CreateFileClearPrefs the project list is empty and no county is chosen.
            Assert.Empty(Projects(cleared));
            Assert.Equal(string.Empty, C(cleared, "comboBoxCounty").Text);
        }
    }
}
