/*
 * Runs the Linked Data Manager add-in end to end inside the Ustation host. Each test builds a
 * fresh project folder holding a plan and a notes file, then loads the add-in with "mdl load". It
 * then presses toolbar buttons, calls grid context-menu handlers and answers modal dialogs. A
 * ModalDriver registered before each click answers any dialog or message box it opens and records
 * their texts. Placed graphics are read back from the active model's elements, and the grid's ID
 * column ties each row to a cell. The host and the add-in's static MainForm field are shared by
 * every test, so Dispose clears them and the tests run one at a time.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using Bentley.Host;
using DocumentFormat.OpenXml;
using DocumentFormat.OpenXml.Packaging;
using DocumentFormat.OpenXml.Wordprocessing;
using Ustation;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace LinkedDataManager.Tests
{
    /// <summary>
    /// The Linked Data Manager loaded through ustation.exe's "mdl load" on a plan file in a project folder (one with
    /// _meta_info) made for each test; the main form's toolbar and grid menu start the jobs, the link dialog is answered
    /// through its own controls and "point absolute" places the graphics.
    /// </summary>
    public class LinkedDataManagerTests : IDisposable
    {
        /// <summary>
        /// A fresh folder for each test instance; the plan, docs, reports and settings files a test
        /// writes all live below it and go with the recursive delete in Dispose.
        /// </summary>
        private readonly string dir = Path.Combine(Path.GetTempPath(), "ldm-" + Guid.NewGuid().ToString("N"));
        /// <summary>
        /// The add-in is loaded from the test output folder, so the DLL has to be copied beside the
        /// test assembly.
        /// </summary>
        private static string AddIn => Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Peltelin.LDM.dll");
        /// <summary>
        /// Passing true makes a missing type throw at once instead of returning null; the type is
        /// used to reach the non-public static MainForm field and GetTempFolderPath.
        /// </summary>
        private static Type ApplicationType => Type.GetType("App.Application, Peltelin.LDM", true);
        private string Plan => Path.Combine(dir, "plan.dgn");
        /// <summary>
        /// The file most tests link, always named by the relative path ".\docs\notes.txt"; its
        /// three lines become the linked text.
        /// </summary>
        private string Notes => Path.Combine(dir, "docs", "notes.txt");

        public LinkedDataManagerTests()
        {
            // The _meta_info folder is what makes dir a project folder for the add-in.
            Directory.CreateDirectory(Path.Combine(dir, "_meta_info"));
            Directory.CreateDirectory(Path.Combine(dir, "docs"));
            File.WriteAllLines(Notes, new[] { "GENERAL NOTES", "1. Line one", "2. Line two" });
            // The host is reset before the new plan is made, so no design or model from an earlier
            // test remains.
            Ustation.Ustation.Reset();
            // One Run call both creates the plan and defines _PELTELINFile to the same path.
            Ustation.Ustation.Run("file new \"" + Plan + "\"", "define _PELTELINFile \"" + Plan + "\"");
            // Each test starts from the user settings template (no saved user settings).
            File.Delete(Path.Combine((string)ApplicationType.GetMethod("GetTempFolderPath", BindingFlags.Static | BindingFlags.NonPublic).Invoke(null, null), "UserSettings.xml"));
        }

        public void Dispose()
        {
            // ToList copies the open forms first, because disposing a form removes it from
            // OpenForms during the loop; only forms from the add-in's assembly are disposed.
            foreach (Form form in System.Windows.Forms.Application.OpenForms.Cast<Form>().ToList())
                if (form.GetType().Assembly.GetName().Name == "Peltelin.LDM")
                    form.Dispose();
            // The static field would otherwise keep this test's disposed form for the next test.
            ApplicationType.GetField("MainForm", BindingFlags.Static | BindingFlags.NonPublic).SetValue(null, null);
            Ustation.Ustation.Reset();
            Directory.Delete(dir, true);
        }

        /// <summary>
        /// Read on every use, so after a second Start it returns whatever form the add-in holds
        /// then.
        /// </summary>
        private static Form MainForm => (Form)ApplicationType.GetField("MainForm", BindingFlags.Static | BindingFlags.NonPublic).GetValue(null);

        private static DataGridView Grid => ModalDriver.Field<DataGridView>(MainForm, "dataGridView1");

        /// <summary>
        /// With the default "- DIALOG" argument the manager is shown, as the first test checks;
        /// DoEvents lets the queued show and grid fill run before the caller asserts.
        /// </summary>
        private static string Start(string arguments = "- DIALOG")
        {
            string output = Ustation.Ustation.Run("mdl load \"" + AddIn + "\" " + arguments);
            System.Windows.Forms.Application.DoEvents();
            return output;
        }

        /// <summary>
        /// PerformClick runs the handler synchronously, so any modal it opens must already have a
        /// ModalDriver handler or the call blocks.
        /// </summary>
        private static void Click(string button)
        {
            ModalDriver.Field<ToolStripButton>(MainForm, button).PerformClick();
        }

        private static List<ElementData> Elements(string type)
        {
            // Type is the element type string, for example "Cell".
            return HostRuntime.ActiveModel.Elements.Where(e => e.Type == type).ToList();
        }

        /// <summary>Fills the link dialog (source file, description) and presses OK.</summary>
        private static Action<Form> Link(string source, string description)
        {
            // A callback rather than direct filling, because the dialog's controls exist only
            // while ModalDriver is handling the shown form.
            return form =>
            {
                ModalDriver.Field<ComboBox>(form, "cboSourcePath").Text = source;
                ModalDriver.Field<TextBox>(form, "txtDescription").Text = description;
                ModalDriver.Field<Button>(form, "btnOK").PerformClick();
            };
        }

        /// <summary>New Link through the toolbar with the dialog answered, then a data point placing the graphics.</summary>
        private List<string> NewLink(string source, string description, string point = "10,20")
        {
            // The handler checks Name so only the link dialog is filled. After OK, the "point
            // absolute" data point places the graphics. The returned messages are the message box
            // texts seen, so an empty list means no error was shown.
            using (ModalDriver driver = new ModalDriver().On<Form>(f => { if (f.Name == "LinkInfoForm") Link(source, description)(f); }))
            {
                Click("btnNewLink");
                // The point is given in master units; tests divide element coordinates by
                // UorPerMaster to compare, so "10,20" reads back as 10 and 20.
                Ustation.Ustation.Run("point absolute " + point);
                System.Windows.Forms.Application.DoEvents();
                return driver.Messages;
            }
        }

        private static void Select(int row)
        {
            // Clearing first leaves exactly this row selected; the Description cell is made
            // current so the row is both the current and the selected one.
            Grid.ClearSelection();
            Grid.CurrentCell = Grid.Rows[row].Cells["Description"];
            Grid.Rows[row].Selected = true;
        }

        [Fact]
        public void Start_WithDialogShowsTheManagerWithTheLinksOfTheModel()
        {
            Start();
            Assert.True(MainForm.Visible);
            // The new plan has no links, so the grid, found here through the control tree, is
            // empty.
            Assert.Empty(MainForm.Controls.Find("dataGridView1", true).Cast<DataGridView>().Single().Rows.Cast<DataGridViewRow>());
        }
    
        [Fact]
        public void NewLink_TextFilePlacesItsLinesAsALinkedCellAndListsTheLink()
        {
            Start();

            List<string> messages = NewLink(@".\docs\notes.txt", "Notes");

            Assert.Empty(messages);
            ElementData cell = Assert.Single(Elements("Cell"));
            Assert.Equal("PELTELIN.LDM.Text", cell.Values["name"]);
            // Element points are in units of resolution; dividing by UorPerMaster brings them back
            // to the 10,20 of the data point, within 6 decimal places.
            double uor = HostRuntime.ActiveModel.UorPerMaster;
            Assert.Equal(10, cell.Points[0].X / uor, 6);
            Assert.Equal(20, cell.Points[0].Y / uor, 6);
            // The cell's xdata under the add-in's name carries the relative source path; its
            // removal is what DeleteLink checks below.
            Assert.Contains(@".\docs\notes.txt", cell.Values["xdata:PELTELIN.LDM"]);
            DataGridViewRow row = Assert.Single(Grid.Rows.Cast<DataGridViewRow>());
            Assert.Equal("Notes", row.Cells["Description"].Value);
            Assert.Equal("TXT", row.Cells["Type"].Value);
            // The row's ID column holds the element id as a long; it is how grid rows and cells
            // are matched.
            Assert.Equal(cell.Id, (long)row.Cells["ID"].Value);
        }

        /// <summary>A two-page Word document (a page break before its third paragraph).</summary>
        private string MakeDocument()
        {
            string path = Path.Combine(dir, "docs", "spec.docx");
            using (WordprocessingDocument document = WordprocessingDocument.Create(path, WordprocessingDocumentType.Document))
            {
                MainDocumentPart part = document.AddMainDocumentPart();
                // The third paragraph opens with a page break before its text, so "Section 2"
                // starts page two and the document has two pages.
                part.Document = new Document(new Body(
                    new Paragraph(new Run(new Text("SPECIFICATIONS"))),
                    new Paragraph(new Run(new Text("Section 1"))),
                    new Paragraph(new Run(new Break { Type = BreakValues.Page }, new Text("Section 2")))));
            }
            return path;
        }

        [Fact]
        public void NewLink_WordDocumentPlacesItsPagesWithBoundariesAsALinkedCell()
        {
            MakeDocument();
            Start();

            NewLink(@".\docs\spec.docx", "Specs");

            ElementData cell = Assert.Single(Elements("Cell"));
            Assert.Equal("PELTELIN.LDM.Word", cell.Values["name"]);
            DataGridViewRow row = Assert.Single(Grid.Rows.Cast<DataGridViewRow>());
            Assert.Equal("DOC", row.Cells["Type"].Value);
            // Two Letter pages side by side (a paper inch a plot scale of 0.0833), placed at the data point: the range
            // starts at the first page's corner and spans both pages and the spacing between them.
            double[] range = cell.Values["range"].Split(',').Select(v => double.Parse(v, System.Globalization.CultureInfo.InvariantCulture) / HostRuntime.ActiveModel.UorPerMaster).ToArray();
            // Values are scaled to master units. Index 0 is the low X and index 2 the high X, as
            // the width check uses them. The data point's X is 10 at index 0 and its Y is 20 at
            // index 3.
            Assert.Equal(10, range[0], 6);
            Assert.Equal(20, range[3], 6);
            // Worked width: two 8.5-inch pages plus one inch between them is 18 inches; times
            // 0.0833 that is at least 1.4994 master units.
            Assert.True(range[2] - range[0] >= (2 * 8.5 + 1) * 0.0833);
        }

        [Fact]
        public void NewLink_ExcelTableNeedsTheSpreadsheetProgram()
        {
            // A minimal workbook: one empty worksheet named "Table".
            string book = Path.Combine(dir, "docs", "table.xlsx");
            using (SpreadsheetDocument document = SpreadsheetDocument.Create(book, SpreadsheetDocumentType.Workbook))
            {
                WorkbookPart workbook = document.AddWorkbookPart();
                workbook.Workbook = new DocumentFormat.OpenXml.Spreadsheet.Workbook();
                WorksheetPart sheet = workbook.AddNewPart<WorksheetPart>();
                sheet.Worksheet = new DocumentFormat.OpenXml.Spreadsheet.Worksheet(new DocumentFormat.OpenXml.Spreadsheet.SheetData());
                // The sheet entry refers to the worksheet part through its relationship id, which
                // GetIdOfPart returns.
                workbook.Workbook.AppendChild(new DocumentFormat.OpenXml.Spreadsheet.Sheets(new DocumentFormat.OpenXml.Spreadsheet.Sheet { Id = workbook.GetIdOfPart(sheet), SheetId = 1, Name = "Table" }));
            }
            Start();

            // No data point is sent here; the message must show up right after the dialog's OK.
            using (ModalDriver driver = new ModalDriver().On<Form>(f => { if (f.Name == "LinkInfoForm") Link(@".\docs\table.xlsx", "Table")(f); }))
            {
                Click("btnNewLink");
                Assert.Contains(driver.Messages, m => m.Contains("not supported"));
            }
            // The refused link places no graphics.
            Assert.Empty(Elements("Cell"));
        }

        [Fact]
        public void DeleteLink_KeepsTheGraphicsWithoutTheirLink()
        {
            Start();
            NewLink(@".\docs\notes.txt", "Notes");
            Select(0);

            // Every message box is answered OK; exactly one appears, and it has to mention keeping
            // the design file data.
            using (ModalDriver driver = new ModalDriver().OnMessageBox(text => DialogResult.OK))
            {
                Click("btnDeleteLink");
                Assert.Contains("keep the design file data", Assert.Single(driver.Messages));
            }

            ElementData cell = Assert.Single(Elements("Cell"));
            // The cell stays but its link xdata is gone, and the grid drops the row.
            Assert.False(cell.Values.ContainsKey("xdata:PELTELIN.LDM"));
            Assert.Empty(Grid.Rows.Cast<DataGridViewRow>());
        }

        [Fact]
        public void DeleteLinkAndGraphics_RemovesTheCellAndTheLink_CancelKeepsBoth()
        {
            Start();
            NewLink(@".\docs\notes.txt", "Notes");
            Select(0);

            // Cancel comes first and must change nothing, so the same row is still selected for
            // the OK pass that deletes both.
            using (new ModalDriver().OnMessageBox(text => DialogResult.Cancel))
                Click("btnDeleteLinkAndGraphics");
            Assert.Single(Elements("Cell"));
            Assert.Single(Grid.Rows.Cast<DataGridViewRow>());

            using (new ModalDriver().OnMessageBox(text => DialogResult.OK))
                Click("btnDeleteLinkAndGraphics");
            Assert.Empty(Elements("Cell"));
            Assert.Empty(Grid.Rows.Cast<DataGridViewRow>());
        }

        [Fact]
        public void LinkInfo_NewDescriptionRebuildsTheCellInPlace()
        {
            Start();
            NewLink(@".\docs\notes.txt", "Notes");
            Select(0);

            // The same source with a new description, through the Link Info button on the selected
            // row.
            using (new ModalDriver().On<Form>(f => { if (f.Name == "LinkInfoForm") Link(@".\docs\notes.txt", "General notes")(f); }))
                Click("btnLinkInfo");

            ElementData cell = Assert.Single(Elements("Cell"));
            double uor = HostRuntime.ActiveModel.UorPerMaster;
            // The rebuilt cell keeps the original 10,20 origin, and the grid row's ID follows the
            // cell that now exists.
            Assert.Equal(10, cell.Points[0].X / uor, 6);
            Assert.Equal(20, cell.Points[0].Y / uor, 6);
            DataGridViewRow row = Assert.Single(Grid.Rows.Cast<DataGridViewRow>());
            Assert.Equal("General notes", row.Cells["Description"].Value);
            Assert.Equal(cell.Id, (long)row.Cells["ID"].Value);
        }

        [Fact]
        public void UpdateNow_RebuildsTheCellFromTheChangedFile()
        {
            Start();
            NewLink(@".\docs\notes.txt", "Notes");
            long oldId = Assert.Single(Elements("Cell")).Id;
            // The appended line changes the text, and the write time is moved a minute ahead so it
            // differs from the time when the file was linked.
            File.AppendAllText(Notes, "3. Line three\n");
            File.SetLastWriteTime(Notes, DateTime.Now.AddMinutes(1));
            Select(0);

            // The context-menu handler is called directly with a null sender, without showing the
            // menu.
            ModalDriver.Call(MainForm, "contextMenu_updateNow", null, EventArgs.Empty);

            ElementData cell = Assert.Single(Elements("Cell"));
            // The rebuild puts a new element in place of the old one, and the grid row follows the
            // new id.
            Assert.NotEqual(oldId, cell.Id);
            Assert.Equal(cell.Id, (long)Assert.Single(Grid.Rows.Cast<DataGridViewRow>()).Cells["ID"].Value);
            // The rebuilt text keeps its size (the old cell's scale, 1): its range is not collapsed onto the origin.
            double[] range = Array.ConvertAll(cell.Values["range"].Split(','), v => double.Parse(v, System.Globalization.CultureInfo.InvariantCulture));
            Assert.True(range[2] > range[0] && range[3] > range[1], cell.Values["range"]);
        }

        [Fact]
        public void Start_ListsTheLinksAlreadyInTheModel()
        {
            Start();
            NewLink(@".\docs\notes.txt", "Notes");
            // Clearing the field lets the second Start build a new form, whose single row has to
            // come from the link stored in the model.
            ApplicationType.GetField("MainForm", BindingFlags.Static | BindingFlags.NonPublic).SetValue(null, null);

            Start();

            DataGridViewRow row = Assert.Single(Grid.Rows.Cast<DataGridViewRow>());
            Assert.Equal("Notes", row.Cells["Description"].Value);
            Assert.Equal(@".\docs\notes.txt", row.Cells["SourcePath"].Value);
        }

        [Fact]
        public void UserSettings_OkSavesTheDefaultsForNewLinks()
        {
            Start();

            // Only the user settings form is handled: Lock Graphics is checked, then OK.
            using (new ModalDriver().On<Form>(f =>
            {
                if (f.Name != "UserSettingsForm") return;
                ModalDriver.Field<System.Windows.Forms.CheckBox>(f, "chkLockGraphics").Checked = true;
                ModalDriver.Field<Button>(f, "btnOK").PerformClick();
            }))
                Click("btnUserSettings");

            // The constructor deleted this file, so what is read here was written by this OK;
            // "True" is matched without regard to case.
            string saved = Path.Combine((string)ApplicationType.GetMethod("GetTempFolderPath", BindingFlags.Static | BindingFlags.NonPublic).Invoke(null, null), "UserSettings.xml");
            Assert.Contains("<LockGraphics>True</LockGraphics>", File.ReadAllText(saved), StringComparison.OrdinalIgnoreCase);
        }

        [Fact]
        public void ProjectSettings_SaveAsWritesTheProjectSettingsFile()
        {
            Start();
            string file = Path.Combine(dir, "ldm-project.xml");

            // Any file dialog is answered with the path file. The settings grid's first column
            // holds key paths such as "Text/TextHeight", which map to the XML path checked at the
            // end.
            using (new ModalDriver().OnFileDialog(d => file).On<Form>(f =>
            {
                if (f.Name != "ProjectSettingsForm") return;
                DataGridView grid = ModalDriver.Field<DataGridView>(f, "grid");
                grid.Rows.Cast<DataGridViewRow>().Single(r => (string)r.Cells[0].Value == "Text/TextHeight").Cells[1].Value = "2.5";
                // Clicked from the form's own message loop, where the save dialog is answered.
                f.BeginInvoke(new Action(() =>
                {
                    // Posted through BeginInvoke so the click runs inside the form's own modal
                    // loop, where the save dialog can be answered; closing the form afterwards
                    // lets Click return.
                    ModalDriver.Field<Button>(f, "btnSaveAs").PerformClick();
                    f.Close();
                }));
            }))
                Click("btnProjectSettings");

            System.Xml.XmlDocument saved = new System.Xml.XmlDocument();
            saved.Load(file);
            Assert.Equal("2.5", saved.SelectSingleNode("/LinkedDataManager/ProjectSettings/Text/TextHeight").InnerText);
        }

        [Fact]
        public void ModelActivate_ListsTheNewModelsLinksAndShowsTheManagerAgain()
        {
            Start();
            NewLink(@".\docs\notes.txt", "Notes");
            // The new model has no links of its own.
            Ustation.Ustation.Run("model create Sheet");

            // Activating the model makes the add-in show the manager again, with the new model's
            // empty list; the host's output names the active model.
            string output = Ustation.Ustation.Run("model active Sheet");
            System.Windows.Forms.Application.DoEvents();

            Assert.Contains("Active model: Sheet", output);
            Assert.True(MainForm.Visible);
            Assert.Empty(Grid.Rows.Cast<DataGridViewRow>());

            // Going back to Default lists Notes again, so the list follows whichever model is
            // active.
            Ustation.Ustation.Run("model active Default");
            System.Windows.Forms.Application.DoEvents();
            Assert.Equal("Notes", Assert.Single(Grid.Rows.Cast<DataGridViewRow>()).Cells["Description"].Value);
        }

        [Fact]
        public void QuantityReports_OkChoosesTheReportAndTheProjectDatabase()
        {
            string reports = Path.Combine(dir, "reports");
            Directory.CreateDirectory(reports);
            // The report's description attribute becomes the list item text; the xlsx and mdb
            // files are created empty and nothing here reads their content.
            File.WriteAllText(Path.Combine(reports, "Drainage.xml"), "<ComputationSummaryBox description=\"Drainage summary\" />");
            File.WriteAllText(Path.Combine(reports, "Drainage.xlsx"), "");
            File.WriteAllText(Path.Combine(dir, "docs", "qty.mdb"), "");
            // The reports folder is given to the add-in through this configuration variable.
            Ustation.Ustation.Run("define PELTELIN_LDM_REPORTS \"" + reports + "\"");
            Start();

            // Created by reflection with nonPublic true, so a non-public constructor is also
            // accepted.
            Type formType = Type.GetType("App.Forms.QuantityReportsForm, Peltelin.LDM", true);
            using (Form form = (Form)Activator.CreateInstance(formType, true))
            using (ModalDriver driver = new ModalDriver().OnFileDialog(d => Path.Combine(dir, "docs", "qty.mdb")))
            {
                form.Show();
                // The Activated handler is called directly to fill the reports list.
                ModalDriver.Call(form, "QuantityReportsForm_Activated", form, EventArgs.Empty);
                ListView list = ModalDriver.Field<ListView>(form, "ReportsListView");
                Assert.Equal("Drainage summary", Assert.Single(list.Items.Cast<ListViewItem>()).Text);

                // No database chosen yet: OK says so and chooses nothing.
                list.Items[0].Selected = true;
                // With a report selected but no database, OK shows exactly this one message.
                ModalDriver.Call(form, "btnOK_Click", form, EventArgs.Empty);
                Assert.Equal("Quantity Manager database not selected.", Assert.Single(driver.Messages));

                // Browse is answered with the qty.mdb path, so the second OK has both choices.
                ModalDriver.Call(form, "btnDatabaseBrowse_Click", form, EventArgs.Empty);
                ModalDriver.Call(form, "btnOK_Click", form, EventArgs.Empty);

                // The results are read from non-public instance fields: the OK flag, the full path
                // of the report's XML, and the chosen database.
                Assert.True((bool)formType.GetField("SelectedOK", BindingFlags.Instance | BindingFlags.NonPublic).GetValue(form));
                Assert.Equal(Path.Combine(reports, "Drainage.xml"), formType.GetField("SelectedReportPath", BindingFlags.Instance | BindingFlags.NonPublic).GetValue(form));
                Assert.EndsWith("qty.mdb", (string)formType.GetField("SelectedDatabasePath", BindingFlags.Instance | BindingFlags.NonPublic).GetValue(form));
            }
        }

        [Fact]
        public void GridMenu_FitShowsTheLinkInViewOne_LockLocksItsCell()
        {
            Start();
            NewLink(@".\docs\notes.txt", "Notes");
            Select(0);

            // The handler is called directly; the cell origin, in master units, has to fall
            // between view one's origin and origin plus extents on both axes.
            ModalDriver.Call(MainForm, "contextMenu_fitView", null, EventArgs.Empty);
            ViewState view = ViewState.Of(HostRuntime.ActiveDesign, 1);
            ElementData cell = Assert.Single(Elements("Cell"));
            double uor = HostRuntime.ActiveModel.UorPerMaster;
            Assert.True(view.Origin.X <= cell.Points[0].X / uor && cell.Points[0].X / uor <= view.Origin.X + view.Extents.X);
            Assert.True(view.Origin.Y <= cell.Points[0].Y / uor && cell.Points[0].Y / uor <= view.Origin.Y + view.Extents.Y);

            // Toggling the lock adds a "locked" value to the cell and sets the grid's Locked
            // column to true.
            ModalDriver.Call(MainForm, "contextMenu_lockToggle", null, EventArgs.Empty);
            Assert.True(cell.Values.ContainsKey("locked"));
            Assert.Equal(true, Assert.Single(Grid.Rows.Cast<DataGridViewRow>()).Cells["Locked"].Value);
        }
}
}
