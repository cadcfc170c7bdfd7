/*
 * Drives the ribbon tab editor end to end: each test copies the shipped XML and icon into a fresh
 * folder and starts a host session that loads the forms assembly. It then types the editor command
 * and lets ModalDriver handlers act inside each modal form as it appears, and finally reads the
 * saved XML back to see what OK or Cancel left on disk. The registry value naming that folder is
 * written once, in the static constructor, and RegistryCleanup removes it after the class's last
 * test, so all tests share one folder path but get fresh files. Two tests build a ButtonForm
 * directly to check its load, preview and help handling. Parallel runs are off because the tests
 * share the registry value, the folder and Application.OpenForms.
 */
using System;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using Acad;
using Microsoft.Win32;
using ObreRo.Forms;
using TalleRio.Data_Classes;
using TalleRio.Data_Loaders;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace ObreRo.Forms.Tests
{
    /// <summary>
    /// The ribbon tab editor opened by its command through acad.exe's dispatch, and its panel and button forms. The
    /// software folder (machine registry PELTELIN2027.C3D.LOCAL, read once a process) is a temporary folder; the code's
    /// backslash paths below it are literal file names under Mono (folders under MONO_IOMAP=all): the files are made
    /// under the code's own names.
    /// </summary>
    /// <summary>Takes the machine registry value the tests set away again after the last test.</summary>
    public class RegistryCleanup : IDisposable
    {
        /// <summary>
        /// The false argument makes the delete quiet when the key is already gone.
        /// </summary>
        public void Dispose() => Registry.LocalMachine.DeleteSubKeyTree(@"SOFTWARE\PELTELIN\PELTELIN2027.C3D", false);
    }

    public class ObreRoFormsTests : IClassFixture<RegistryCleanup>, IDisposable
    {
        /// <summary>
        /// Static, so the one path written to the registry in the static constructor is the same
        /// one every test instance fills and deletes.
        /// </summary>
        private static readonly string Local = Path.Combine(Path.GetTempPath(), "obrero103-" + Guid.NewGuid().ToString("N"));
        private static readonly string Xml = Local + @"\APPS\TalleRio\ElviRio.xml";
        private static readonly string Bin = AppDomain.CurrentDomain.BaseDirectory;

        /// <summary>
        /// Runs once per process, before any test, which matches the code reading the registry
        /// value only once.
        /// </summary>
        static ObreRoFormsTests()
        {
            using (var k = Registry.LocalMachine.CreateSubKey(@"SOFTWARE\PELTELIN\PELTELIN2027.C3D")) k.SetValue("PELTELIN2027.C3D.LOCAL", Local);
        }

        private readonly AcadSession session;

        public ObreRoFormsTests()
        {
            // Under MONO_IOMAP=all the backslashes are folders.
            Directory.CreateDirectory(Local + "/APPS/TalleRio/Images");
            // The overwrite flag replaces the previous test's edited file, so each test starts
            // from the shipped content.
            File.Copy(Path.Combine(Bin, "ElviRio.xml"), Xml, true);
            // This copy goes through the same mapping as the XML above; the next copy places the
            // icon under its literal name as well.
            File.Copy(Path.Combine(Bin, "Tool16.png"), Local + @"\APPS\TalleRio\Images\Tool16.png", true);
            // The preview's Bitmap opens the file natively, by its literal (backslash) name, whatever MONO_IOMAP says.
            using (var cp = System.Diagnostics.Process.Start(new System.Diagnostics.ProcessStartInfo("cp", "\"" + Path.Combine(Bin, "Tool16.png") + "\" \"" + Local + @"\APPS\TalleRio\Images\Tool16.png" + "\"") { UseShellExecute = false }))
                cp.WaitForExit();
            // Commands are passed one at a time through Execute, so the input source returns null
            // and output is discarded.
            session = new AcadSession(() => null, new StringWriter());
            session.Execute("NEW");
            session.Execute("NETLOAD " + Path.Combine(Bin, "ObreRo.Forms.dll"));
        }

        public void Dispose()
        {
            // ToList snapshots the collection first, because closing a form removes it from
            // OpenForms during the loop; a failed test leaves no form behind for the next one.
            foreach (var f in Application.OpenForms.Cast<Form>().ToList()) f.Close();
            // Removes the flat temp files whose names start with the folder's name, which are the
            // files made under literal backslash names.
            foreach (var f in Directory.GetFiles(Path.GetTempPath(), Path.GetFileName(Local) + "*")) File.Delete(f);
            Directory.Delete(Local, true);
        }

        /// <summary>
        /// Searches the whole control tree; Single throws when the name is missing or found twice,
        /// so a renamed control fails the test loudly.
        /// </summary>
        private static T C<T>(Form form, string name) where T : Control => (T)form.Controls.Find(name, true).Single();
        private static void Click(Form form, string button) => C<Button>(form, button).PerformClick();

        private static RibbonTabData Saved() => ElviRioXMLLoader.DeserializeElviRioXMLFile(Xml, FileAccess.Read);

        /// <summary>Types RibbonTabEditor; the action runs in the editor once it is shown.</summary>
        private ModalDriver Edit(Action<RibbonTabEditorForm> inEditor, Action<ModalDriver> more = null)
        {
            var driver = new ModalDriver();
            // BeginInvoke queues the action so it runs from the editor's own message loop once the
            // modal form is up, not inside its show call.
            driver.On<RibbonTabEditorForm>(f => f.BeginInvoke(new Action(() => inEditor(f))));
            more?.Invoke(driver);
            // Disposing the driver when the command returns ends its handlers; LastError stays
            // null only if the command finished without an error.
            using (driver)
            {
                session.Execute("RibbonTabEditor");
                Assert.Null(session.LastError);
            }
            // Returned so a caller can still read the messages the driver collected.
            return driver;
        }

        [Fact]
        public void RibbonTabEditor_ShowsTheTabAndItsPanels_OkSavesTheFile()
        {
            string title = null;
            int panels = 0;
            // Seeding "Old" makes the final assertion prove that OK wrote the edited value instead
            // of the shipped one.
            File.WriteAllText(Xml, File.ReadAllText(Xml).Replace("<Description>Drafting tools</Description>", "<Description>Old</Description>"));
            Edit(f =>
            {
                title = f.Text;
                panels = C<DataGridView>(f, "dataGridViewPanels").Rows.Count;
                ((RibbonPanelSourceData)C<DataGridView>(f, "dataGridViewPanels").Rows[0].DataBoundItem).Description = "Drafting tools";
                Click(f, "btnOk");
            });
            Assert.StartsWith("PELTELIN Ribbon Tab Editor (v", title);
            Assert.Equal(1, panels);
            Assert.Equal("Drafting tools", Saved().RibbonPanelData.RibbonPanelSourceDataList.Single().Description);
        }

        [Fact]
        public void AddPanel_WithARibbonButton_IsSavedOnOk()
        {
            Edit(f =>
            {
                // Add opens a SubPanelForm, and its button then opens a ButtonForm; the handlers
                // registered below fill each in turn.
                Click(f, "btnAdd");
                Click(f, "btnOk");
            }, d => d.On<SubPanelForm>(s => s.BeginInvoke(new Action(() =>
            {
                C<TextBox>(s, "textBox1").Text = "Survey";
                // WriteValue pushes the text into the bound object at once, since no focus change
                // happens to do it.
                C<TextBox>(s, "textBox1").DataBindings[0].WriteValue();
                Click(s, "btnAddRibbonButton");
                Click(s, "btnOk");
            }))).On<ButtonForm>(b => b.BeginInvoke(new Action(() =>
            {
                C<TextBox>(b, "txtButtonText").Text = "Points";
                C<TextBox>(b, "txtButtonCommand").Text = "POINT";
                C<RadioButton>(b, "radioButtonURL").Checked = true;
                // ValidateChildren commits the typed values the way leaving each box would.
                b.ValidateChildren();
                Click(b, "btnOk");
            }))));

            // The new panel comes after the one panel already in the file, so it is the last.
            var panel = Saved().RibbonPanelData.RibbonPanelSourceDataList.Last();
            Assert.Equal("Survey", panel.Title);
            var button = panel.RibbonButtonDataList.Single();
            // Orientation and size are never set here, so "Vertical" and "Large" are the values
            // the form supplies by default.
            Assert.Equal(new[] { "Points", "POINT", "URL", "Vertical", "Large" }, new[] { button.Text, button.CommandParameter, button.CommandType, button.Orientation, button.Size });
        }

        [Fact]
        public void EditPanel_ByDoubleClick_ChangesItsSlideOutButton()
        {
            Edit(f =>
            {
                var grid = C<DataGridView>(f, "dataGridViewPanels");
                grid.CurrentCell = grid.Rows[0].Cells[0];
                // The handler is called by name with a two-click MouseEventArgs, after setting
                // CurrentCell so it knows which panel row to edit.
                ModalDriver.Call(f, "dataGridViewPanels_MouseDoubleClick", grid, new MouseEventArgs(MouseButtons.Left, 2, 0, 0, 0));
                Click(f, "btnOk");
            }, d => d.On<SubPanelForm>(s => s.BeginInvoke(new Action(() =>
            {
                var grid = C<DataGridView>(s, "dataGridViewSlideOutPanelButtons");
                grid.CurrentCell = grid.Rows[0].Cells[0];
                Click(s, "btnEditSlideOutButton");
                Click(s, "btnOk");
            }))).On<ButtonForm>(b => b.BeginInvoke(new Action(() =>
            {
                C<TextBox>(b, "txtButtonCommand").Text = "LAYMCUR";
                b.ValidateChildren();
                Click(b, "btnOk");
            }))));

            var slideOut = Saved().RibbonPanelData.RibbonPanelSourceDataList.Single().RibbonRowPanelData.RibbonButtonDataList.Single();
            Assert.Equal("LAYMCUR", slideOut.CommandParameter);
        }

        [Fact]
        public void Cancel_LeavesTheFile_AndACancelledPanelIsNotAdded()
        {
            string before = File.ReadAllText(Xml);
            // Starts at -1 so an action that never ran cannot pass as a count.
            int panels = -1;
            Edit(f =>
            {
                Click(f, "btnAdd");
                panels = C<DataGridView>(f, "dataGridViewPanels").Rows.Count;
                Click(f, "btnCancel");
            }, d => d.On<SubPanelForm>(s => s.BeginInvoke(new Action(s.Close))));
            Assert.Equal(1, panels);
            Assert.Equal(before, File.ReadAllText(Xml));
        }

        [Fact]
        public void ButtonForm_LoadSetsTheCommandTypeAndPreview_AMissingImageIsReported()
        {
            // "Other" is not a value of any radio button; loading the form rewrites it to
            // "Command", as the first assertion checks.
            var data = new ButtonData { CommandType = "Other", Image = "Tool16.png", ToolTipData = new ToolTipData() };
            using (var form = new ButtonForm("dataGridViewMainPanelButtons", data))
            using (var driver = new ModalDriver())
            {
                form.Show();
                Assert.Equal("Command", data.CommandType);
                Assert.NotNull(C<PictureBox>(form, "pictureBoxButton").Image);
                Assert.False(C<TextBox>(form, "txtButtonLargeImage").Enabled);

                // Checking a radio button updates the bound data at once, before any OK.
                C<RadioButton>(form, "radioButtonPELTELINApplication").Checked = true;
                Assert.Equal("Application", data.CommandType);

                // The preview method is called directly; its error message box is captured by the
                // driver and names the backslash path under the Images folder.
                ModalDriver.Call(form, "DisplayButtonImagePreview", "Missing.png");
                Assert.Contains(driver.Messages, m => m.StartsWith("Error: Unable to Find or Display Image!") && m.Contains(@"\APPS\TalleRio\Images\Missing.png"));
            }
        }

        [Fact]
        public void TestHelp_OpensThePreviewOnTheHelpFolderOrTheLink_ABadLinkIsReported()
        {
            var data = new ButtonData { ToolTipData = new ToolTipData() };
            using (var form = new ButtonForm("dataGridViewPanelButtons", data))
            {
                form.Show();
                var shown = new System.Collections.Generic.List<string>();
                // Each help preview that opens records its browser's name and closes itself, so
                // the count shows how many clicks opened a preview.
                using (var driver = new ModalDriver().On<HelpPreviewForm>(h =>
                {
                    shown.Add(C<WebBrowser>(h, "webBrowserHelpPreview").Name);
                    h.BeginInvoke(new Action(h.Close));
                }))
                {
                    C<TextBox>(form, "txtButtonHelpSource").Text = "Tools.html";
                    Click(form, "btnTestButtonHelp");
                    C<TextBox>(form, "txtButtonHelpSource").Text = "http://[bad";
                    Click(form, "btnTestButtonHelp");
                    C<TextBox>(form, "txtButtonHelpSource").Text = " ";
                    Click(form, "btnTestButtonHelp");
                    // Of the three sources tried (a relative page, a malformed link and a blank),
                    // two open a preview and exactly one is reported as invalid.
                    Assert.Equal(2, shown.Count);
                    Assert.Single(driver.Messages, m => m.StartsWith("Invalid Help Source Location!"));
                }
            }
        }
    }
}
