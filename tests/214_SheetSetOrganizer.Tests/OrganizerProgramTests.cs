/*
 * Runs the organizer's Main through reflection and drives its main window from inside that
 * window's own message loop, one project folder per test. The constructor builds the folder on
 * disk. RunProgram registers a callback for the main window, posts the test's action to it,
 * records any exception, disposes every other open window and closes the main one, which lets Main
 * return. The exception is then rethrown on the test thread. Most tests first open the project
 * through the recent-projects handler, then call private menu handlers by name and check the grid,
 * the recorded messages or the files written to disk. Parallel runs are disabled for the assembly
 * because Application.OpenForms is shared by the whole process.
 */
using System;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using Acad;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace SheetSetOrganizer.Tests
{
    /// <summary>
    /// The older organizer program run from its Main: each test answers the main window once it is shown (through
    /// the window's own message loop), then closes it, which ends Main.
    /// </summary>
    public class OrganizerProgramTests : IDisposable
    {
        // A project folder: the _meta_info files a valid structure needs, a sheet set file, and the organizer's manifest
        // with one foreign sheet (FOREIGN-1.PDF, sheet F-1).
        private readonly string project = Path.Combine(Path.GetTempPath(), "SSO214-" + Guid.NewGuid().ToString("N"));

        /// <summary>
        /// Builds the starting project: the _meta_info files, an empty sheet set file, one foreign
        /// PDF at the project root, and a manifest that points to that PDF through the relative
        /// path .\FOREIGN-1.PDF.
        /// </summary>
        public OrganizerProgramTests()
        {
            Directory.CreateDirectory(Path.Combine(project, "_meta_info"));
            File.WriteAllText(Path.Combine(project, "_meta_info", "projectId.xml"), "<ProjectId/>");
            File.WriteAllText(Path.Combine(project, "_meta_info", "manifest.xml"), "<Manifest/>");
            // The sheet set file is empty, so opening the project yields the "Unable to Extract
            // Sheet Set File Data" message that the open test expects first.
            File.WriteAllText(Path.Combine(project, "ROADWAY.dst"), "");
            // The properties file is written from a default instance by the library's own
            // serializer instead of as hand-written XML.
            PELTELIN.CADD.Common.Xml.ProjectPropertiesXmlData.SerializeProjectPropertiesXMLFile(new PELTELIN.CADD.Common.Xml.ProjectPropertiesXmlData(),
                Path.Combine(project, "_meta_info", "ProjectProperties.xml"));
            File.WriteAllText(Path.Combine(project, "FOREIGN-1.PDF"), "%PDF-1.4");
            // One foreign sheet, F-1, in component 1 "Roadway Plans". AddSecondForeignSheet puts
            // F-2 in the same component, which gives MoveUp two sheets it can reorder within one
            // component.
            var manifest = new PELTELIN.CADD.Common.SSOManifestXMLData();
            manifest.ForeignSheets.ForeignSheetsList.Add(new PELTELIN.CADD.Common.SSOManifestXMLData.ForeignSheetXMLData
            {
                FilePath = @".\FOREIGN-1.PDF", SheetNumber = "F-1", SheetTitle = "SURVEY", SheetName = "F-1 SURVEY", SheetDescription = "SURVEY DATA", ComponentRefId = "1", ComponentName = "Roadway Plans"
            });
            // The manifest utilities object is disposable, and the using block releases it once
            // the file has been written.
            using (var utilities = new PELTELIN.CADD.Common.SSOManifestXMLUtilities())
                utilities.SerializeSSOManifestXMLFile(manifest, Path.Combine(project, "_meta_info", "SheetSetOrganizer.xml"));
        }

        public void Dispose()
        {
            // An IOException while deleting is swallowed so that a file still held open does not
            // fail the test. In that case the temp folder stays behind.
            try { Directory.Delete(project, true); } catch (IOException) { }
        }

        /// <summary>File › Recent Projects › the project folder, then the sheet sets list's "Foreign Sheets" checked.</summary>
        private void OpenProject(MainMenu form)
        {
            // The clicked item's text is the project path. The handler is called directly, with
            // the form as sender, in place of a real menu click. This must run on the UI thread,
            // that is, inside a RunProgram action.
            var item = new ToolStripMenuItem(project);
            ModalDriver.Call(form, "recentProjectsToolStripMenuItem_DropDownItemClicked", form, new ToolStripItemClickedEventArgs(item));
            // The tests that open the project find F-1 in the grid only after the "Foreign Sheets"
            // entry of the sheet sets list is checked.
            F<ListView>(form, "listViewDSTFiles").Items["Foreign Sheets"].Checked = true;
        }

        /// <summary>
        /// Reads the sheet numbers in the grid's display order. Convert.ToString turns a null cell
        /// value into an empty string instead of throwing.
        /// </summary>
        private static string[] SheetNumbers(MainMenu form) =>
            F<DataGridView>(form, "dataGridViewSheets").Rows.Cast<DataGridViewRow>().Select(r => Convert.ToString(r.Cells["SheetNumber"].Value)).ToArray();
        /// <summary>
        /// The organizer's assembly, reached through MainMenu. It is used to find the non-public
        /// Program.Main.
        /// </summary>
        private static readonly Assembly Program = typeof(SheetSetOrganizer.MainMenu).Assembly;

        /// <summary>Runs Main; the action gets the shown main window and its driver, and the window is closed after it.</summary>
        private static void RunProgram(Action<MainMenu, ModalDriver> action)
        {
            // The action runs on the UI thread inside Main's message loop. An exception there
            // would surface inside Main and not in the test, so it is stored and rethrown once
            // Main has returned.
            Exception failure = null;
            using (var driver = new ModalDriver())
            {
                // BeginInvoke posts the action to the window's queue, so it runs while the loop is
                // pumping messages and not during the call that shows the window.
                driver.On<MainMenu>(form => form.BeginInvoke((Action)(() =>
                {
                    try { action(form, driver); }
                    catch (Exception e) { failure = e; }
                    finally
                    {
                        // Report viewers, the legend, the about box and any dialogs left open are
                        // disposed first. ToList takes a snapshot, because disposing a form
                        // changes OpenForms while it is being enumerated.
                        foreach (var f in Application.OpenForms.Cast<Form>().Where(f => f != form).ToList()) f.Dispose();
                        // Closing the main window ends the message loop, so the Invoke below
                        // returns.
                        form.Close();
                    }
                })));
                // Main is static and non-public, so it is looked up with those binding flags and
                // called with an empty argument array.
                var main = Program.GetType("SheetSetOrganizer.Program").GetMethod("Main", BindingFlags.Static | BindingFlags.NonPublic);
                // Blocks the test thread until the main window has closed.
                main.Invoke(null, new object[] { new string[0] });
            }
            // The closed windows' fonts are finalized here, while no window draws: libgdiplus once crashed (double free
            // in GdipDeleteFont) when the finalizer freed them while the next test's window was at work.
            GC.Collect();
            GC.WaitForPendingFinalizers();
            // The stored exception is wrapped as the inner exception, which keeps its original
            // stack trace.
            if (failure != null) throw new Exception("The main window's handler failed", failure);
        }

        /// <summary>
        /// Reads a private field of a form by name, for example a grid or a menu item.
        /// </summary>
        private static T F<T>(object o, string name) => ModalDriver.Field<T>(o, name);

        [Fact]
        public void Main_ShowsTheOrganizerWindow_WithTheProjectMenusDisabledUntilAProjectIsOpen()
        {
            // The flags start at the opposite of their expected values, so if the action never
            // ran, the assertions fail.
            string title = null;
            bool plotEnabled = true, openEnabled = false;
            string[] menus = null;
            RunProgram((form, driver) =>
            {
                title = form.Text;
                // Removing the ampersands strips the access-key markers, so "&File" compares as
                // "File".
                menus = F<MenuStrip>(form, "menuStrip1").Items.Cast<ToolStripItem>().Select(i => i.Text.Replace("&", "")).ToArray();
                plotEnabled = F<ToolStripMenuItem>(form, "allSheetsToolStripMenuItem").Enabled;
                openEnabled = F<ToolStripMenuItem>(form, "projectToolStripMenuItem").Enabled;
            });
            Assert.Equal(new[] { "File", "Plot", "Create", "View", "Revisions", "Tools", "Settings", "Help" }, menus);
            // With no project open, the plot menu's "all sheets" item is expected to be disabled,
            // while the item that opens a project stays enabled.
            Assert.False(plotEnabled);
            Assert.True(openEnabled);
            Assert.NotEmpty(title);
        }
    
        [Fact]
        public void OpenProject_ReportsTheSheetSetsCannotBeExtracted_AndShowsTheManifestsForeignSheets()
        {
            string[] sheets = null;
            // Starts out false, so the test fails unless opening the project enables plotting.
            bool plotEnabled = false;
            RunProgram((form, driver) =>
            {
                OpenProject(form);
                sheets = SheetNumbers(form);
                plotEnabled = F<ToolStripMenuItem>(form, "allSheetsToolStripMenuItem").Enabled;
                // The messages the driver recorded come in order: first the extraction failure for
                // the empty sheet set file, then the load confirmation with the project path.
                Assert.StartsWith("Unable to Extract Sheet Set File Data", driver.Messages[0]);
                Assert.StartsWith("Project: " + project + " Succesfully Loaded!", driver.Messages[1]);
            });
            // The host's sheet sets are reached through the connector, which can't start here; the foreign sheet stays.
            Assert.Equal(new[] { "F-1" }, sheets);
            Assert.True(plotEnabled);
        }

        [Fact]
        public void ImportForeignSheets_AddsThePickedFilesToTheManifestAndTheGrid()
        {
            // The second PDF is written before Main runs, because the file dialog answer below
            // returns its path.
            File.WriteAllText(Path.Combine(project, "FOREIGN-2.PDF"), "%PDF-1.4");
            string[] sheets = null;
            RunProgram((form, driver) =>
            {
                OpenProject(form);
                // The file dialog is answered with the new PDF, and the import window's handler is
                // registered before the menu click that shows it.
                driver.OnFileDialog(d => Path.Combine(project, "FOREIGN-2.PDF"));
                driver.On<ImportForeignSheetsForm>(f => f.BeginInvoke((Action)(() =>
                {
                    // The import window has a single grid, whose first row is the picked file.
                    // That row is given a sheet number and a title before the import button's
                    // handler runs.
                    var grid = f.Controls.OfType<DataGridView>().Single();
                    grid.Rows[0].Cells["SheetNumber"].Value = "F-2";
                    grid.Rows[0].Cells["SheetTitle"].Value = "BORINGS";
                    ModalDriver.Call(f, "btnImport_Click", f, EventArgs.Empty);
                })));
                ModalDriver.Call(form, "importForeignSheetsToolStripMenuItem_Click", form, EventArgs.Empty);
                sheets = SheetNumbers(form);
            });
            // Sorted before the comparison, so the position the new row takes in the grid does not
            // matter.
            Assert.Equal(new[] { "F-1", "F-2" }, sheets.OrderBy(n => n).ToArray());
            // Read from disk after Main has ended, which shows that the import was saved into the
            // manifest and did not stay only in the grid.
            var manifest = File.ReadAllText(Path.Combine(project, "_meta_info", "SheetSetOrganizer.xml"));
            Assert.Contains("BORINGS", manifest);
            Assert.Contains("FOREIGN-2.PDF", manifest);
        }

        [Fact]
        public void AllSheetsReport_ListsTheProjectsSheets()
        {
            string[] rows = null;
            string error = null;
            RunProgram((form, driver) =>
            {
                OpenProject(form);
                ModalDriver.Call(form, "allSheetsReportToolStripMenuItem_Click", form, EventArgs.Empty);
                // Single requires exactly one report window to be open. RunProgram disposes it
                // after the action.
                var report = Application.OpenForms.OfType<ReportViewerForm>().Single();
                var viewer = F<Microsoft.Reporting.WinForms.ReportViewer>(report, "SheetSetReportViewer");
                error = viewer.ErrorMessage;
                rows = viewer.Grid.Rows.Cast<DataGridViewRow>().Select(r => Convert.ToString(r.Cells["SheetNumber"].Value)).ToArray();
            });
            // An empty error message together with the single row F-1 shows that the report was
            // built from the opened project's sheets.
            Assert.Equal("", error);
            Assert.Equal(new[] { "F-1" }, rows);
        }

        [Fact]
        public void OutOfDatePlotFilesReport_ListsTheSheetsPlottedBeforeTheirDrawing_AndPassesOverForeignSheets()
        {
            // A sheet of a sheet set (as the connector would extract it) whose drawing was written after its plot file.
            string dwg = Path.Combine(project, "PLAN-1.dwg"), plot = Path.Combine(project, "PLAN-1");
            File.WriteAllText(dwg, "");
            File.WriteAllText(plot + ".pdf", "%PDF-1.4");
            // The plot file is dated one hour back, while the drawing was written just now. The
            // drawing is therefore about an hour newer than its plot, which makes the plot out of
            // date.
            File.SetLastWriteTime(plot + ".pdf", DateTime.Now.AddHours(-1));
            string[] rows = null;
            RunProgram((form, driver) =>
            {
                OpenProject(form);
                // The sheet goes straight into the window's private master list instead of coming
                // from extraction. Its plot path has no extension, and the extension is kept
                // separately, so together they name PLAN-1.pdf.
                F<System.Collections.Generic.List<PELTELIN.CADD.Civil3D.Core.ECSO_SheetData>>(form, "masterSheetDataList").Add(
                    new PELTELIN.CADD.Civil3D.Core.ECSO_SheetData { SheetNumber = "P-1", DwgFilePath = dwg, PlotFilePath = plot, PlotFileExtension = ".pdf" });
                ModalDriver.Call(form, "outOfDatePlotFilesReportToolStripMenuItem_Click", form, EventArgs.Empty);
                var report = Application.OpenForms.OfType<ReportViewerForm>().Single();
                rows = F<Microsoft.Reporting.WinForms.ReportViewer>(report, "SheetSetReportViewer").Grid.Rows.Cast<DataGridViewRow>()
                    .Select(r => Convert.ToString(r.Cells["SheetNumber"].Value)).ToArray();
            });
            // Only P-1 is listed: the foreign sheet F-1 has no drawing and is not reported.
            Assert.Equal(new[] { "P-1" }, rows);
        }

        [Fact]
        public void CreateProjectIndexXML_WritesTheSheetsIntoProjectIndexXml()
        {
            RunProgram((form, driver) =>
            {
                OpenProject(form);
                ModalDriver.Call(form, "createProjectIndexXMLToolStripMenuItem_Click", form, EventArgs.Empty);
                // The success message is the last one recorded, after the open messages.
                Assert.StartsWith("ProjectIndex.xml Successfully Created!", driver.Messages.Last());
            });
            string index = File.ReadAllText(Path.Combine(project, "ProjectIndex.xml"));
            // The index is checked for the sheet number F-1 and for FOREIGN-1, the name of the
            // foreign sheet's file.
            Assert.Contains("F-1", index);
            Assert.Contains("FOREIGN-1", index);
        }

        [Fact]
        public void PlotAllSheets_WithOnlyForeignSheets_FindsNothingToPlot()
        {
            RunProgram((form, driver) =>
            {
                OpenProject(form);
                ModalDriver.Call(form, "plotMissingFilesToolStripMenuItem_Click", form, EventArgs.Empty);
                // The foreign sheet is the only sheet, and this exact message is expected when no
                // sheet qualifies for plotting.
                Assert.Equal("No Sheets with Missing Plot Files Found!", driver.Messages.Last());
            });
        }

        [Fact]
        public void LegendAndAbout_OpenTheirWindows()
        {
            string[] titles = null;
            RunProgram((form, driver) =>
            {
                // No project is opened for this test. After both calls return, both windows are
                // found in OpenForms, so they stay open without blocking the calls.
                ModalDriver.Call(form, "legendToolStripMenuItem_Click", form, EventArgs.Empty);
                ModalDriver.Call(form, "aboutToolStripMenuItem_Click", form, EventArgs.Empty);
                // Sorted by type name, so the order in which the windows opened does not matter.
                titles = Application.OpenForms.Cast<Form>().Where(f => f is LegendForm || f is AboutBox).Select(f => f.GetType().Name).OrderBy(n => n).ToArray();
            });
            Assert.Equal(new[] { "AboutBox", "LegendForm" }, titles);
        }

        [Fact]
        public void CreateSheetIndexHTML_WritesSheetndxWithTheSheets_AndViewShowsWhyItCannotOpenIt()
        {
            RunProgram((form, driver) =>
            {
                OpenProject(form);
                ModalDriver.Call(form, "createSheetIndexHTMLToolStripMenuItem_Click", form, EventArgs.Empty);
                Assert.Equal("sheetndx.htm Successfully Created!", driver.Messages.Last());
                // The second call tries to open the file just written and is expected to report a
                // failure instead of opening it.
                ModalDriver.Call(form, "viewSheetIndexHTMLToolStripMenuItem_Click", form, EventArgs.Empty);
                // No program opens documents here: the failure is reported.
                Assert.StartsWith("Unable to open sheetndx.htm!", driver.Messages.Last());
            });
            string index = File.ReadAllText(Path.Combine(project, "sheetndx.htm"));
            Assert.Contains("F-1", index);
        }

        [Fact]
        public void ViewProjectPDF_ReportsAMissingFile()
        {
            RunProgram((form, driver) =>
            {
                OpenProject(form);
                // The project folder holds no Project.pdf, so the handler reports it as missing.
                ModalDriver.Call(form, "viewProjectPDFDocumentToolStripMenuItem_Click", form, EventArgs.Empty);
                Assert.StartsWith("Project.pdf not found!", driver.Messages.Last());
            });
        }

        [Fact]
        public void ValidateProjectFiles_PassesForCompleteSheets_AndReportsABlankSheetName()
        {
            string[] errors = null;
            RunProgram((form, driver) =>
            {
                OpenProject(form);
                ModalDriver.Call(form, "validateProjectFilesToolStripMenuItem_Click", form, EventArgs.Empty);
                // The first run passes on the unchanged sheet, with a message that ends in a
                // newline.
                Assert.Equal("Project Files Successfully Validated!\n", driver.Messages.Last());

                // The grid is bound to the sheet objects themselves, so clearing SheetName on the
                // bound item is what the second validation run sees.
                var sheet = (PELTELIN.CADD.Civil3D.Core.ECSO_SheetData)F<DataGridView>(form, "dataGridViewSheets").Rows[0].DataBoundItem;
                sheet.SheetName = "";
                ModalDriver.Call(form, "validateProjectFilesToolStripMenuItem_Click", form, EventArgs.Empty);
                var report = Application.OpenForms.OfType<ReportViewerForm>().Single();
                errors = F<Microsoft.Reporting.WinForms.ReportViewer>(report, "SheetSetReportViewer").Grid.Rows.Cast<DataGridViewRow>()
                    .Select(r => Convert.ToString(r.Cells["SheetNumber"].Value)).ToArray();
            });
            // After the blank name, validation shows a report window instead of the success
            // message, and F-1 is among its rows.
            Assert.Contains("F-1", errors);
        }

        [Fact]
        public void EditForeignSheets_SavesTheEditedTitleIntoTheManifest()
        {
            string[] titles = null;
            RunProgram((form, driver) =>
            {
                OpenProject(form);
                // The editor's grid lists the foreign sheets, and its first row, F-1, gets the new
                // title before Save runs.
                driver.On<ForeignSheetsEditorForm>(f => f.BeginInvoke((Action)(() =>
                {
                    var grid = f.Controls.OfType<DataGridView>().Single();
                    grid.Rows[0].Cells["SheetTitle"].Value = "SURVEY CONTROL";
                    ModalDriver.Call(f, "btnSave_Click", f, EventArgs.Empty);
                })));
                ModalDriver.Call(form, "editForeignSheetsToolStripMenuItem_Click", form, EventArgs.Empty);
                titles = F<DataGridView>(form, "dataGridViewSheets").Rows.Cast<DataGridViewRow>().Select(r => Convert.ToString(r.Cells["SheetTitle"].Value)).ToArray();
            });
            // The new title is checked both in the main grid after the editor closes and in the
            // manifest file on disk.
            Assert.Equal(new[] { "SURVEY CONTROL" }, titles);
            Assert.Contains("SURVEY CONTROL", File.ReadAllText(Path.Combine(project, "_meta_info", "SheetSetOrganizer.xml")));
        }

        [Fact]
        public void EditSelectedSheets_AppliesTheTickedFieldsToTheSheet()
        {
            string title = null;
            bool saveEnabled = false;
            RunProgram((form, driver) =>
            {
                OpenProject(form);
                var grid = F<DataGridView>(form, "dataGridViewSheets");
                // Only the selected rows are edited. The first row, F-1, is selected before the
                // multi-edit window opens.
                grid.Rows[0].Selected = true;
                driver.On<MultiEditForm>(f => f.BeginInvoke((Action)(() =>
                {
                    var fields = F<ListView>(f, "dgListView");
                    // Only fields ticked in the list are applied, so SheetTitle is ticked before
                    // its text box is filled.
                    fields.Items.Cast<ListViewItem>().Single(i => i.Text == "SheetTitle").Checked = true;
                    F<TextBox>(f, "txtSheetTitle").Text = "SURVEY CONTROL";
                    ModalDriver.Call(f, "btnApply_Click", f, EventArgs.Empty);
                })));
                ModalDriver.Call(form, "editSelectedSheetsToolStripMenuItem_Click", form, EventArgs.Empty);
                title = ((PELTELIN.CADD.Civil3D.Core.ECSO_SheetData)grid.Rows[0].DataBoundItem).SheetTitle;
                // btnSaveChanges is a field the test can reach directly. Enabling it is expected
                // once a sheet has been changed.
                saveEnabled = form.btnSaveChanges.Enabled;
            });
            Assert.Equal("SURVEY CONTROL", title);
            Assert.True(saveEnabled);
        }

        [Fact]
        public void EditSelectedSheets_AppliesTheTickedCustomPropertyToTheSheet()
        {
            string value = null;
            RunProgram((form, driver) =>
            {
                OpenProject(form);
                var grid = F<DataGridView>(form, "dataGridViewSheets");
                grid.Rows[0].Selected = true;
                var sheet = (PELTELIN.CADD.Civil3D.Core.ECSO_SheetData)grid.Rows[0].DataBoundItem;
                // The sheet is given a custom property, Contract, with an empty value, so the
                // multi-edit window has a property to list.
                sheet.CustomPropertyBagDataList.Add(new PELTELIN.CADD.Civil3D.Core.ECSO_CustomPropertyBagData { Name = "Contract", Value = "" });
                driver.On<MultiEditForm>(f => f.BeginInvoke((Action)(() =>
                {
                    var properties = F<DataGridView>(f, "dataGridViewCustomProperties");
                    // The click on column 0, row 0 runs through the window's own handler before
                    // the new value is written into column 2 of that row.
                    ModalDriver.Call(f, "dataGridViewCustomProperties_CellClick", properties, new DataGridViewCellEventArgs(0, 0));
                    properties.Rows[0].Cells[2].Value = "E-1234";
                    ModalDriver.Call(f, "btnApply_Click", f, EventArgs.Empty);
                })));
                ModalDriver.Call(form, "editSelectedSheetsToolStripMenuItem_Click", form, EventArgs.Empty);
                // The bound sheet object itself is read, so the value is checked on the data and
                // not only in a cell.
                value = sheet.CustomPropertyBagDataList.Single().Value;
            });
            Assert.Equal("E-1234", value);
        }

        [Fact]
        public void UserSettings_ShowsOnlyTheTickedColumns()
        {
            string[] visible = null;
            RunProgram((form, driver) =>
            {
                driver.On<UserSettingsForm>(f => f.BeginInvoke((Action)(() =>
                {
                    // Each checkbox's Tag holds a grid column name. Only SheetNumber and
                    // SheetTitle are left ticked.
                    foreach (CheckBox box in F<GroupBox>(f, "groupBoxSheetColumnDisplay").Controls)
                        box.Checked = (string)box.Tag == "SheetNumber" || (string)box.Tag == "SheetTitle";
                    ModalDriver.Call(f, "btnApply_Click", f, EventArgs.Empty);
                })));
                ModalDriver.Call(form, "userSettingsToolStripMenuItem_Click", form, EventArgs.Empty);
                visible = F<DataGridView>(form, "dataGridViewSheets").Columns.Cast<DataGridViewColumn>().Where(c => c.Visible).Select(c => c.Name).ToArray();
            });
            // The visible columns are compared in grid order and must be exactly these two.
            Assert.Equal(new[] { "SheetNumber", "SheetTitle" }, visible);
        }

        /// <summary>A second foreign sheet (FOREIGN-2.PDF, sheet F-2) in the same component, in the manifest.</summary>
        private void AddSecondForeignSheet()
        {
            // Called before RunProgram, because the manifest is read when the project is opened.
            // It reads back the constructor's manifest, appends F-2 and writes the manifest again.
            File.WriteAllText(Path.Combine(project, "FOREIGN-2.PDF"), "%PDF-1.4");
            var manifestPath = Path.Combine(project, "_meta_info", "SheetSetOrganizer.xml");
            using (var utilities = new PELTELIN.CADD.Common.SSOManifestXMLUtilities())
            {
                var manifest = utilities.DeserializeSSOManifestXMLFile(manifestPath);
                manifest.ForeignSheets.ForeignSheetsList.Add(new PELTELIN.CADD.Common.SSOManifestXMLData.ForeignSheetXMLData
                {
                    FilePath = @".\FOREIGN-2.PDF", SheetNumber = "F-2", SheetTitle = "BORINGS", SheetName = "F-2 BORINGS", SheetDescription = "BORING DATA",
                    ComponentRefId = "1", ComponentName = "Roadway Plans"
                });
                utilities.SerializeSSOManifestXMLFile(manifest, manifestPath);
            }
        }

        [Fact]
        public void MoveUp_MovesTheSelectedSheetBeforeThePreviousOneOfItsComponent()
        {
            AddSecondForeignSheet();
            string[] before = null, after = null;
            RunProgram((form, driver) =>
            {
                OpenProject(form);
                var grid = F<DataGridView>(form, "dataGridViewSheets");
                before = SheetNumbers(form);
                // The selection is cleared first so that only F-2 is selected when Move Up runs.
                grid.ClearSelection();
                grid.Rows.Cast<DataGridViewRow>().Single(r => Convert.ToString(r.Cells["SheetNumber"].Value) == "F-2").Selected = true;
                ModalDriver.Call(form, "moveUpToolStripMenuItem_Click", form, EventArgs.Empty);
                after = SheetNumbers(form);
            });
            Assert.Equal(new[] { "F-1", "F-2" }, before);
            // F-2 moves ahead of F-1, the sheet before it in the same component.
            Assert.Equal(new[] { "F-2", "F-1" }, after);
        }

        [Fact]
        public void OpenProject_MarksASheetWhosePlotFileIsSigned_WhateverTheCaseOfItsExtension()
        {
            // The PDF and its manifest path are changed to a lower-case extension, while
            // signature.xml names the file as ./FOREIGN-1.PDF. The match therefore has to hold
            // across the case of the extension and the form of the path separator.
            File.Move(Path.Combine(project, "FOREIGN-1.PDF"), Path.Combine(project, "FOREIGN-1.pdf"));
            var manifestPath = Path.Combine(project, "_meta_info", "SheetSetOrganizer.xml");
            using (var utilities = new PELTELIN.CADD.Common.SSOManifestXMLUtilities())
            {
                var manifest = utilities.DeserializeSSOManifestXMLFile(manifestPath);
                manifest.ForeignSheets.ForeignSheetsList[0].FilePath = @".\FOREIGN-1.pdf";
                utilities.SerializeSSOManifestXMLFile(manifest, manifestPath);
            }
            File.WriteAllText(Path.Combine(project, "_meta_info", "signature.xml"),
                "<Signature><Project.Files><File><URL>./FOREIGN-1.PDF</URL></File></Project.Files></Signature>");
            // Starts out false, so the assertion fails unless the opened sheet is marked signed.
            bool signed = false;
            RunProgram((form, driver) =>
            {
                OpenProject(form);
                signed = ((PELTELIN.CADD.Civil3D.Core.ECSO_SheetData)F<DataGridView>(form, "dataGridViewSheets").Rows[0].DataBoundItem).Signed;
            });
            Assert.True(signed);
        }

        [Fact]
        public void ReNumberSheets_NumbersTheSelectedSheetsFromTheStartWithThePrefix()
        {
            AddSecondForeignSheet();
            string[] numbers = null, names = null;
            RunProgram((form, driver) =>
            {
                OpenProject(form);
                var grid = F<DataGridView>(form, "dataGridViewSheets");
                // Both rows are selected, so both are renumbered, in grid order.
                grid.SelectAll();
                driver.On<ReNumberSheetsForm>(f => f.BeginInvoke((Action)(() =>
                {
                    F<TextBox>(f, "txtPrefix").Text = "G";
                    F<NumericUpDown>(f, "numericUpDownStarting").Value = 10;
                    F<NumericUpDown>(f, "numericUpDownIncrement").Value = 5;
                    ModalDriver.Call(f, "btnReNumber_Click", f, EventArgs.Empty);
                })));
                ModalDriver.Call(form, "reNumberSheetsToolStripMenuItem_Click", form, EventArgs.Empty);
                numbers = SheetNumbers(form);
                names = grid.Rows.Cast<DataGridViewRow>().Select(r => Convert.ToString(r.Cells["SheetName"].Value)).ToArray();
            });
            // With prefix G, start 10 and increment 5, the first sheet becomes G-10 and the second
            // 10 + 5 = 15, that is G-15.
            Assert.Equal(new[] { "G-10", "G-15" }, numbers);
            // Each sheet name is rebuilt from the new number followed by the title, so F-1 SURVEY
            // becomes G-10 SURVEY.
            Assert.Equal(new[] { "G-10 SURVEY", "G-15 BORINGS" }, names);
        }

        [Fact]
        public void EditSelectedCells_WritesTheValueIntoTheSelectedSheetsColumn()
        {
            string title = null;
            RunProgram((form, driver) =>
            {
                OpenProject(form);
                var grid = F<DataGridView>(form, "dataGridViewSheets");
                grid.Rows[0].Selected = true;
                driver.On<CellEditForm>(f => f.BeginInvoke((Action)(() =>
                {
                    F<TextBox>(f, "txtValue").Text = "CONTROL SURVEY";
                    ModalDriver.Call(f, "btnApply_Click", f, EventArgs.Empty);
                })));
                // The text of the clicked item, "Sheet Title", chooses the column that the cell
                // editor writes into the selected sheet.
                ModalDriver.Call(form, "editSelectedCellsToolStripMenuItem_DropDownItemClicked", form,
                    new ToolStripItemClickedEventArgs(new ToolStripMenuItem("Sheet Title")));
                title = ((PELTELIN.CADD.Civil3D.Core.ECSO_SheetData)grid.Rows[0].DataBoundItem).SheetTitle;
            });
            Assert.Equal("CONTROL SURVEY", title);
        }

        [Fact]
        public void EditSelectedCells_AllowPlotting_EnablesSaving()
        {
            // allowPlotting starts out true and saveEnabled false, the opposite of the expected
            // results.
            bool allowPlotting = true, saveEnabled = false;
            RunProgram((form, driver) =>
            {
                OpenProject(form);
                var grid = F<DataGridView>(form, "dataGridViewSheets");
                grid.Rows[0].Selected = true;
                driver.On<CellEditForm>(f => f.BeginInvoke((Action)(() =>
                {
                    // The cell editor shows a checkbox for Allow Plotting. It is cleared before
                    // Apply runs.
                    F<CheckBox>(f, "checkBoxAllowPlotting").Checked = false;
                    ModalDriver.Call(f, "btnApply_Click", f, EventArgs.Empty);
                })));
                ModalDriver.Call(form, "editSelectedCellsToolStripMenuItem_DropDownItemClicked", form,
                    new ToolStripItemClickedEventArgs(new ToolStripMenuItem("Allow Plotting")));
                allowPlotting = ((PELTELIN.CADD.Civil3D.Core.ECSO_SheetData)grid.Rows[0].DataBoundItem).AllowPlotting;
                saveEnabled = form.btnSaveChanges.Enabled;
            });
            Assert.False(allowPlotting);
            // Changing the flag through the cell editor also enables the save button.
            Assert.True(saveEnabled);
        }
    }
}
