using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using Bentley.GeometryNET;
using Bentley.Host;
using Ustation;
using Xunit;
using ComApp = Bentley.MstnPlatformNET.InteropServices.Utilities;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace CADDtoGISLevels.Tests
{
    /// <summary>
    /// CADDtoGISLevels' key-ins typed into ustation.exe's dispatch, over a project folder made for each test: plan1.dgn
    /// (a normal model and a sheet model "Sheet 1" with a title-block cell; a plan file, so both count as sheets) and
    /// roads.dgn (a normal model, left out, and sheet model "S2"), with a _meta_info folder for the CSVs.
    /// </summary>
    public class SheetLevelTests : IDisposable
    {
        private readonly string dir = Path.Combine(Path.GetTempPath(), "caddtogis-" + Guid.NewGuid().ToString("N"));
        /// <summary>
        /// This is captured before the constructor changes it, so Dispose can restore it. Otherwise
        /// later tests would resolve relative paths inside a deleted folder.
        /// </summary>
        private readonly string previousDirectory = Environment.CurrentDirectory;
        private string Project => Path.Combine(dir, "project");
        private string MetaInfo => Path.Combine(Project, "_meta_info");

        public SheetLevelTests()
        {
            // Creating _meta_info also creates the project folder it sits in.
            Directory.CreateDirectory(MetaInfo);
            // The Dialog key-in logs to c:\temp (a relative folder "c:" here, in the test's own folder).
            Directory.CreateDirectory(Path.Combine(dir, "c:", "temp"));
            Environment.CurrentDirectory = dir;

            DesignData plan = DesignData.CreateNew(Path.Combine(Project, "plan1.dgn"));
            plan.AddLevel("ROAD");
            plan.AddLevel("_civil_construction");
            plan.AddLevel("BORDER");
            // The default model's only line is on ROAD, so its csv is expected to hold just ROAD.
            Line(plan.Models[0], "ROAD");
            ModelData sheet = plan.AddModel("Sheet 1");
            sheet.Type = "Sheet";
            sheet.SheetName = "PL-1";
            sheet.Description = "plan sheet";
            Line(sheet, "BORDER");
            // The _civil_construction line is on the sheet model only so that the tests can show
            // the level is left out of the csv.
            Line(sheet, "_civil_construction");
            // The title cell's Top and Bottom values are listed joined with a backslash, "ROADWAY
            // PLAN\STA 10+00", and because the cell sits on BORDER it adds no extra level.
            ElementData title = new ElementData { Type = "Cell", Level = "BORDER" };
            title.Points.Add(new DPoint3d(0, 0, 0));
            title.Values["name"] = "TITLE";
            title.Values["TitleBlock.SheetTitle_Top"] = "ROADWAY PLAN";
            title.Values["TitleBlock.SheetTitle_Bottom"] = "STA 10+00";
            sheet.Add(title);
            // The file is saved to disk because the key-ins find it by scanning the folder, not
            // through the host.
            DesignFileFormat.Save(plan, plan.Path);

            DesignData roads = DesignData.CreateNew(Path.Combine(Project, "roads.dgn"));
            roads.AddLevel("CURB");
            // The normal model of roads.dgn is not listed, because roads.dgn is not a plan file.
            Line(roads.Models[0], "CURB");
            ModelData s2 = roads.AddModel("S2");
            s2.Type = "Sheet";
            s2.SheetName = "RD-2";
            Line(s2, "CURB");
            DesignFileFormat.Save(roads, roads.Path);

            Ustation.Ustation.Reset();
            // active.dgn lies outside the project folder, so it is never listed. The add-in is
            // loaded from the assembly the test compiled against, the same one that holds the
            // FormMain the driver waits for.
            Ustation.Ustation.Run("file new \"" + Path.Combine(dir, "active.dgn") + "\"",
                "mdl load \"" + typeof(FormMain).Assembly.Location + "\"");
        }

        public void Dispose()
        {
            Ustation.Ustation.Reset();
            Environment.CurrentDirectory = previousDirectory;
            Directory.Delete(dir, true);
        }

        private static void Line(ModelData model, string level)
        {
            ElementData line = new ElementData { Type = "Line", Level = level };
            line.Points.Add(new DPoint3d(0, 0, 0));
            // The line runs 10000 units along X, and nothing in the tests depends on its length.
            line.Points.Add(new DPoint3d(10000, 0, 0));
            model.Add(line);
        }

        /// <summary>
        /// The test fails if the host's output reports a failed key-in, and the output is returned
        /// for tests that check progress text.
        /// </summary>
        private string Keyin(string keyin, ModalDriver driver)
        {
            string output = Ustation.Ustation.Run(keyin);
            Assert.DoesNotContain("Key-in failed", output);
            return output;
        }

        /// <summary>Answers FormMain: the project folder loaded, the listed sheets kept, then OK (or Cancel).</summary>
        private static ModalDriver PickSheets(string project, List<string> listed, bool ok = true)
        {
            ModalDriver driver = new ModalDriver();
            // The handler runs the steps in order: set the path, load the list, copy the items,
            // then OK or Cancel. The copy has to happen before OK closes the form.
            driver.On<FormMain>(form =>
            {
                ModalDriver.Field<TextBox>(form, "textBoxProjectPath").Text = project;
                // The private click handlers are invoked by name with a null sender instead of
                // clicking the buttons.
                ModalDriver.Call(form, "buttonLoad_Click", null, EventArgs.Empty);
                listed.AddRange(ModalDriver.Field<CheckedListBox>(form, "checkedListBoxSheets").Items.Cast<string>());
                ModalDriver.Call(form, ok ? "buttonOK_Click" : "buttonCancel_Click", null, EventArgs.Empty);
            });
            return driver;
        }

        [Fact]
        public void Dialog_ListsTheFoldersSheetsAndWritesALevelCsvPerSheet()
        {
            List<string> listed = new List<string>();
            using (ModalDriver driver = PickSheets(Project, listed))
            {
                Keyin("CADDtoGISLevels Dialog", driver);
                Assert.Equal(new[] { "Processing Complete" }, driver.Messages);
            }

            // Sheet models of every file, and all models of plan files; the title block's two lines replace the description.
            Assert.Equal(new[]
            {
                "plan1.dgn [Default] Default ",
                "plan1.dgn [Sheet 1] PL-1 ROADWAY PLAN\\STA 10+00",
                "roads.dgn [S2] RD-2 ",
            }, listed);
            // Rows from the Dialog key-in give the file with a leading slash, "/plan1.dgn",
            // followed by the model name.
            Assert.Equal(new[] { "ROAD,/plan1.dgn,Default" }, File.ReadAllLines(Path.Combine(MetaInfo, "plan1.dgn_Default.csv")));
            Assert.Equal(new[] { "BORDER,/plan1.dgn,Sheet 1" }, File.ReadAllLines(Path.Combine(MetaInfo, "plan1.dgn_Sheet 1.csv")));
            Assert.Equal(new[] { "CURB,/roads.dgn,S2" }, File.ReadAllLines(Path.Combine(MetaInfo, "roads.dgn_S2.csv")));
        }

        [Fact]
        public void DialogNET_LoadsEachPickedSheetThroughDgnPlatform()
        {
            List<string> listed = new List<string>();
            string output;
            using (ModalDriver driver = PickSheets(Project, listed))
            {
                output = Keyin("CADDtoGISLevels DialogNET", driver);
                Assert.Equal(new[] { "Processing Complete" }, driver.Messages);
            }

            // Three sheets: Default and Sheet 1 of plan1.dgn plus S2 of roads.dgn.
            Assert.Contains("Processing sheet 3 of 3 sheets", output);
            Assert.Contains("Processing Complete:  3 sheets processed", output);
        }

        [Fact]
        public void Dialog_WithoutTheTempFolder_StillWritesEachSheetsCsv()
        {
            // Removing the relative "c:" folder leaves the log nowhere to go, and the csv must
            // still be written.
            Directory.Delete(Path.Combine(dir, "c:"), true);
            using (ModalDriver driver = PickSheets(Project, new List<string>()))
                Keyin("CADDtoGISLevels Dialog", driver);
            Assert.Equal(new[] { "CURB,/roads.dgn,S2" }, File.ReadAllLines(Path.Combine(MetaInfo, "roads.dgn_S2.csv")));
        }

        [Fact]
        public void DialogNET_SheetOfAFileGoneAfterThePick_IsListedAsAnErrorAndNotCounted()
        {
            List<string> failed = new List<string>();
            string output;
            using (ModalDriver driver = new ModalDriver())
            {
                driver.On<FormMain>(form =>
                {
                    ModalDriver.Field<TextBox>(form, "textBoxProjectPath").Text = Project;
                    ModalDriver.Call(form, "buttonLoad_Click", null, EventArgs.Empty);
                    // The file is deleted after the list is loaded but before OK, so the listed S2
                    // sheet can no longer be opened.
                    File.Delete(Path.Combine(Project, "roads.dgn"));
                    ModalDriver.Call(form, "buttonOK_Click", null, EventArgs.Empty);
                });
                driver.On<FormErrors>(form =>
                {
                    // Column 1 of each error row holds the model name. Closing the form lets the
                    // key-in finish.
                    failed.AddRange(form.dataGridViewErrors.Rows.Cast<DataGridViewRow>().Select(r => (string)r.Cells[1].Value));
                    form.Close();
                });
                output = Keyin("CADDtoGISLevels DialogNET", driver);
            }

            // Only the two plan1.dgn sheets count, 2 rather than 3.
            Assert.Contains("Processing Complete:  2 sheets processed", output);
            Assert.Equal(new[] { "S2" }, failed);
        }

        [Fact]
        public void Dialog_Cancelled_ProcessesNothing()
        {
            List<string> listed = new List<string>();
            using (ModalDriver driver = PickSheets(Project, listed, false))
            {
                Keyin("CADDtoGISLevels Dialog", driver);
                Assert.Equal(new[] { "Processing Complete" }, driver.Messages);
            }
            // Cancelling still ends with "Processing Complete", but no csv is written.
            Assert.Empty(Directory.GetFiles(MetaInfo));
        }

        [Fact]
        public void ScanModel_WritesVisiblePlottedLevelsOfTheModelAndItsReferences()
        {
            // This works on roads.dgn's default model: the three new levels get lines below, and
            // each is then excluded in a different way.
            Ustation.Ustation.Run("file open \"" + Path.Combine(Project, "roads.dgn") + "\"", "level create HIDDEN", "level create NOPLOT",
                "level create SKETCH");
            DesignData active = HostRuntime.ActiveDesign;
            ModelData model = active.Models[0];
            Line(model, "HIDDEN");
            Line(model, "NOPLOT");
            Line(model, "SKETCH");
            // The last line added is the SKETCH one, so only SKETCH is marked as construction
            // class.
            model.Elements.Last().Values["class"] = "Construction";
            var com = ComApp.ComApp;
            // These edits go through the COM object model: NOPLOT stops plotting, and HIDDEN is
            // switched off in view 1.
            com.ActiveDesignFile.Levels["NOPLOT"].Plot = false;
            com.ActiveDesignFile.Levels["HIDDEN"].set_IsDisplayedInView(com.ActiveDesignFile.Views[1], false);
            Bentley.Interop.MicroStationDGN.Point3d origin = new Bentley.Interop.MicroStationDGN.Point3d();
            // plan1.dgn's Sheet 1 is attached as a reference with both origins at zero, so its
            // levels are scanned along with the model's own.
            com.ActiveModelReference.Attachments.Add(Path.Combine(Project, "plan1.dgn"), "Sheet 1", "border", "", ref origin, ref origin, true, true);

            using (ModalDriver driver = new ModalDriver())
            {
                Keyin("CADDtoGISLevels ScanModel", driver);
                Assert.Equal(new[] { "Processing Complete" }, driver.Messages);
            }

            // The reference's levels first; _civil_construction, the hidden and non-plotting levels and construction class left out.
            Assert.Equal(new[] { "BORDER,plan1.dgn,Sheet 1", "CURB,roads.dgn,Default" },
                File.ReadAllLines(Path.Combine(MetaInfo, "roads.dgn_Default.csv")));
        }

        [Fact]
        public void COMway_WritesTheActiveModelsCsvIntoItsFolder()
        {
            // Making S2 active is what names the csv roads.dgn_S2.
            Ustation.Ustation.Run("file open \"" + Path.Combine(Project, "roads.dgn") + "\"", "model active S2");

            using (ModalDriver driver = new ModalDriver())
                Keyin("CADDtoGISLevels COMway", driver);

            // Like ScanModel, COMway writes the file name without the leading slash that the
            // Dialog rows have.
            Assert.Equal(new[] { "CURB,roads.dgn,S2" }, File.ReadAllLines(Path.Combine(MetaInfo, "roads.dgn_S2.csv")));
        }
    }
}
