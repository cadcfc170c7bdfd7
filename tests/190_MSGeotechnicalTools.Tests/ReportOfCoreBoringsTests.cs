/*
 * Tests the report of core borings, run through its key-in with a ModalDriver answering the
 * dialog. The constructor makes a temporary working folder and writes two boreholes to XML there.
 * It then builds the cell library geotech.cel, whose models are the water, fluid-loss and pattern
 * cells, and report.dgn with the levels, dimension style and text style the settings name, and
 * loads the add-in. Answer fills the dialog; Elements and Texts read back what was drawn on a
 * model. Dispose resets the host, restores the working folder and deletes the temporary one.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using Bentley.Host;
using MSGeotechnicalTools;
using MSGeotechnicalTools.Forms;
using PELTELIN.CADD.Common.Xml;
using Ustation;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace MSGeotechnicalTools.Tests
{
    /// <summary>
    /// The report of core borings run by its key-in through ustation.exe's dispatch on a design file with the text and
    /// dimension styles and levels the settings name, a cell library with the water and pattern cells, and a borehole
    /// XML file made for the tests; the dialog is answered through its controls.
    /// </summary>
    public class ReportOfCoreBoringsTests : IDisposable
    {
        private readonly string dir = Path.Combine(Path.GetTempPath(), "geotech190-" + Guid.NewGuid().ToString("N"));
        /// <summary>
        /// The working folder belongs to the whole process, so it is kept here and restored in
        /// Dispose before dir is deleted.
        /// </summary>
        private readonly string startDir = Environment.CurrentDirectory;
        private readonly string xmlFile;

        public ReportOfCoreBoringsTests()
        {
            Directory.CreateDirectory(dir);
            // The settings name the cell library "geotech.cel", found in the working folder.
            Environment.CurrentDirectory = dir;
            xmlFile = Path.Combine(dir, "borings.xml");
            // The borehole XML does not depend on the host, so it is written before the reset.
            BoreHolesXMLData.SerializeBoreHolesXMLFile(Borings(), xmlFile);
            Ustation.Ustation.Reset();
            // geotech.cel is built and saved first, so report.dgn is the active design when the
            // add-in loads; the model names are the cell names checked in the drawn sheets.
            Ustation.Ustation.Run("file new \"" + Path.Combine(dir, "geotech.cel") + "\"",
                "model create 0hr-WaterElev", "place line -0.5,0 0.5,0", "model create 24hr-WaterElev", "place line -0.5,0 0.5,0",
                "model create FluidLoss", "place line -0.5,0 0.5,0", "model create Pat-Sand", "place line 0,0 1,1", "file save",
                "file new \"" + Path.Combine(dir, "report.dgn") + "\"",
                "level create TextGeotech", "level create GeotechMisc", "level create Soilboxes_dp", "level create water_px",
                "dimstyle create PELTELIN_GeoLab");
            // the design file's text style, as the file keeps it (height; width; underlined, in master units)
            HostRuntime.ActiveDesign.Properties["TextStyle:PELTELIN (Small)"] = "0.1;0.1;0";
            // The add-in loads only after the text style is stored, so it can find that style.
            Ustation.Ustation.Run("mdl load \"" + Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "MSGeotechnicalTools.dll") + "\"");
        }

        public void Dispose()
        {
            Ustation.Ustation.Reset();
            Environment.CurrentDirectory = startDir;
            Directory.Delete(dir, true);
        }

        private static BoreHolesXMLData Borings()
        {
            // B-1 has casing, 0-hour and 24-hour water depths, two strata (to 10 and 20), a blow
            // count, a fluid loss and a lab test; B-2 has only an elevation and one stratum to 8.
            BoreHolesXMLData data = new BoreHolesXMLData();
            BoreHole b1 = new BoreHole { BoreholeId = "B-1", Station = "101+00", Offset = "25 LT" };
            b1.Location.Elevation = "25";
            b1.Description.CasingLength = "6";
            b1.Description.ZeroHourWaterDepth = "4";
            b1.Description.TwentyFourWaterDepth = "5";
            b1.Strata.Add(new Stratum { StratumId = "1", Depth = 10, SoilPattern = "Sand", SoilDescription = "Gray fine sand", USCS = "SP" });
            b1.Strata.Add(new Stratum { StratumId = "2", Depth = 20, SoilPattern = "Asphalt", SoilDescription = "Asphalt" });
            b1.BlowCounts.Add(new BlowCount { Depth = 2.5, Count = "12" });
            b1.FluidLosses.Add(new FluidLoss { Depth = 15, Percentage = 40 });
            b1.LabTests.Add(new LabTest { SampleType = "Sample", StartDepth = "3", EndDepth = "4.5", Sample1 = "22", Sample3 = "11" });
            BoreHole b2 = new BoreHole { BoreholeId = "B-2" };
            b2.Location.Elevation = "21";
            b2.Strata.Add(new Stratum { StratumId = "1", Depth = 8, SoilPattern = "Sand", SoilDescription = "Sand" });
            data.BoreHoles.Add(b1);
            data.BoreHoles.Add(b2);
            return data;
        }

        private Action<FormReportOfCoreBorings> Answer(string file, string perSheet, bool structures = true)
        {
            // Both radio buttons are set, so exactly one report type is chosen; setting
            // DialogResult to OK accepts the dialog with these values.
            return form =>
            {
                form.textBoxFilename.Text = file;
                form.textBoxNumberOfBorings.Text = perSheet;
                form.textBoxYScale.Text = "100";
                form.textBoxPatternAdjust.Text = "1";
                form.radioButtonStructures.Checked = structures;
                form.radioButtonRoadway.Checked = !structures;
                form.DialogResult = DialogResult.OK;
            };
        }

        private static List<ElementData> Elements(string model, string type)
        {
            // Elements are filtered by their type string, such as "Shape" or "Cell", on the named
            // model.
            return HostRuntime.ActiveDesign.FindModel(model).Elements.Where(e => e.Type == type).ToList();
        }

        private static string Texts(string model)
        {
            // The lines of each text element or note header are joined with "/" and the elements
            // with "|", so a multi-line note can be matched as one string.
            return string.Join("|", HostRuntime.ActiveDesign.FindModel(model).Elements.Where(e => e.Type.StartsWith("Text") || e.Type == "NoteCellHeader")
                .Select(e => string.Join("/", TextData.Lines(e))));
        }

        [Fact]
        public void Keyin_DrawsEachSheetOfBoringsFromTheXmlFile()
        {
            string output;
            using (ModalDriver driver = new ModalDriver())
            {
                // One boring per sheet, so B-1 is drawn on BoreHoleSheet1 and B-2 on
                // BoreHoleSheet2.
                driver.On(Answer(xmlFile, "1"));
                output = Ustation.Ustation.Run("MSGeotechnicalTools ReportOfCoreBorings");
                Assert.Equal(new[] { "Drawing Complete" }, driver.Messages);
            }
            Assert.Contains("Active text style: PELTELIN (Small)", output);

            Assert.Equal("Drawing", HostRuntime.ActiveDesign.FindModel("BoreHoleSheet1").Type);
            Assert.Equal(360, HostRuntime.ActiveDesign.FindModel("BoreHoleSheet2").AnnotationScale);
            List<ElementData> boxes = Elements("BoreHoleSheet1", "Shape");
            // B-1's two strata give two soil boxes: Sand is patterned with the Pat-Sand cell and
            // Asphalt is filled.
            Assert.Equal(2, boxes.Count);
            Assert.All(boxes, b => Assert.Equal("Soilboxes_dp", b.Level));
            Assert.StartsWith("Pat-Sand;", boxes[0].Values["pattern"]);
            Assert.Equal("1", boxes[1].Values["fill"]);
            string texts = Texts("BoreHoleSheet1");
            Assert.Contains("Gray fine sand (SP)", texts);
            Assert.Contains("12", texts);
            Assert.Contains("40%", texts);
            // The lab test prints its depth range, then Sample1 as w% and Sample3 as PI, each on
            // its own line.
            Assert.Contains("Sample @ 3' to 4.5'/w% = 22/PI = 11", texts);
            Assert.Contains("Boring Terminated ", texts);
            // The water cells and the fluid-loss cell are placed in this order for B-1.
            Assert.Equal(new[] { "0hr-WaterElev", "24hr-WaterElev", "FluidLoss" }, Elements("BoreHoleSheet1", "Cell").Select(c => c.Values["name"]));
            // B-2's single stratum gives one box on the second sheet.
            Assert.Single(Elements("BoreHoleSheet2", "Shape"));
        }
    

        [Fact]
        public void Keyin_RoadwayReportNumbersTheStrataAndKeepsTheDialogValues()
        {
            using (ModalDriver driver = new ModalDriver())
            {
                // Two borings per sheet, so both fit on BoreHoleSheet1 and no second sheet is
                // made.
                driver.On(Answer(xmlFile, "2", structures: false));
                Ustation.Ustation.Run("MSGeotechnicalTools ReportOfCoreBorings");
                Assert.Equal(new[] { "Drawing Complete" }, driver.Messages);
            }
            Assert.Null(HostRuntime.ActiveDesign.FindModel("BoreHoleSheet2"));
            List<ElementData> boxes = Elements("BoreHoleSheet1", "Shape");
            // Three boxes: two for B-1 and one for B-2, none patterned or filled in the roadway
            // report.
            Assert.Equal(3, boxes.Count);
            Assert.All(boxes, b => Assert.False(b.Values.ContainsKey("pattern") || b.Values.ContainsKey("fill")));
            string texts = Texts("BoreHoleSheet1");
            Assert.Contains("at Depth 5ft", texts);
            Assert.DoesNotContain("Sample @", texts);
            // The roadway report leaves out lab samples and soil descriptions.
            Assert.DoesNotContain("Gray fine sand", texts);

            // the choices are kept for the next run
            using (FormReportOfCoreBorings form = new FormReportOfCoreBorings())
            {
                // A new form filled from the saved settings shows the last run's choices.
                ReportOfCoreBorings.LoadUserDialogSettings(form);
                Assert.Equal("2", form.textBoxNumberOfBorings.Text);
                Assert.True(form.radioButtonRoadway.Checked);
            }
        }

        [Fact]
        public void Keyin_CancelledDrawsNothingAndAnUnreadableFileIsReported()
        {
            using (ModalDriver driver = new ModalDriver())
            {
                // Cancelling shows no message and draws no sheet.
                driver.On<FormReportOfCoreBorings>(form => form.DialogResult = DialogResult.Cancel);
                Ustation.Ustation.Run("MSGeotechnicalTools ReportOfCoreBorings");
                Assert.Empty(driver.Messages);
            }
            Assert.Null(HostRuntime.ActiveDesign.FindModel("BoreHoleSheet1"));

            // This file is never created, so reading it fails.
            string missing = Path.Combine(dir, "none.xml");
            using (ModalDriver driver = new ModalDriver())
            {
                driver.On(Answer(missing, "1"));
                Ustation.Ustation.Run("MSGeotechnicalTools ReportOfCoreBorings");
                // a missing file is an IOException, reported as open elsewhere
                Assert.Equal("Error: \r\n" + missing + "is open in another application", driver.Messages.Single());
            }
            Assert.Null(HostRuntime.ActiveDesign.FindModel("BoreHoleSheet1"));
        }

        [Fact]
        public void BuildSheetListAndWordWrap_FollowTheirFormats()
        {
            // Entries are split on '|', each as "label;HeightxLength", so "22x34.5" gives height
            // 22 and length 34.5; an entry without ';' throws IndexOutOfRangeException.
            List<PELTELINSheetSizes> sheets = ReportOfCoreBorings.BuildSheetList("Half;11x17|Full;22x34.5");
            Assert.Equal(new[] { "Half", "Full" }, sheets.Select(s => s.Label));
            Assert.Equal(22, sheets[1].Height);
            Assert.Equal(34.5, sheets[1].Length);
            Assert.Throws<IndexOutOfRangeException>(() => ReportOfCoreBorings.BuildSheetList("Half"));

            // At width 10, adding "clay" to "soft gray" would make 14 characters, so it starts a
            // new line; a word longer than the width is cut at 10 characters, and empty input
            // gives one empty line.
            Assert.Equal(new[] { "soft gray", "clay with", "shells" }, ReportOfCoreBorings.WordWrap("soft gray clay with shells", 10));
            Assert.Equal(new[] { "abcdefghij", "klm" }, ReportOfCoreBorings.WordWrap("abcdefghijklm", 10));
            Assert.Equal(new[] { "" }, ReportOfCoreBorings.WordWrap("", 10));
        }
    

        [Fact]
        public void StyleLookups_SearchTheFileIgnoringCaseThenTheLibraries()
        {
            string library = Path.Combine(dir, "styles.dgnlib");
            // The library gets its own dimension and text styles and is saved; report.dgn is
            // reopened and the library is listed in MS_DGNLIBLIST.
            Ustation.Ustation.Run("file save", "file new \"" + library + "\"", "dimstyle create LibDims");
            HostRuntime.ActiveDesign.Properties["TextStyle:Library Text"] = "0.2;0.2;0";
            Ustation.Ustation.Run("file save", "file open \"" + Path.Combine(dir, "report.dgn") + "\"", "define MS_DGNLIBLIST " + library);

            // Names match regardless of case, the design file is searched before the library, and
            // an unknown name gives null.
            Assert.Equal("PELTELIN (Small)", ReportOfCoreBorings.GetTextStyleByName("peltelin (SMALL)").Name);
            Assert.Equal("Library Text", ReportOfCoreBorings.GetTextStyleByName("library text").Name);
            Assert.Null(ReportOfCoreBorings.GetTextStyleByName("Nowhere"));
            Assert.Equal("PELTELIN_GeoLab", ReportOfCoreBorings.GetDimensionStyleByName("peltelin_geolab").Name);
            Assert.Equal("LibDims", ReportOfCoreBorings.GetDimensionStyleByName("LIBDIMS").Name);
            Assert.Null(ReportOfCoreBorings.GetDimensionStyleByName("Nowhere"));
        }

        [Fact]
        public void DrawLegend_DrawsASquareAndNameForEachNamedPattern()
        {
            // Attaching geotech.cel makes the Pat-Sand cell available to the legend.
            Ustation.Ustation.Run("attach library geotech.cel");
            CoreBoringSettings settings = new CoreBoringSettings();
            double uor = HostRuntime.ActiveModel.UorPerMaster;
            // The empty name gets no square and no text, so three names give two squares.
            ReportOfCoreBorings.DrawLegend(new List<string> { "Sand", "", "Asphalt" }, new Bentley.GeometryNET.DPoint3d(0, 0), uor, settings);

            List<ElementData> squares = HostRuntime.ActiveModel.Elements.Where(e => e.Type == "Shape").ToList();
            Assert.Equal(2, squares.Count);
            Assert.StartsWith("Pat-Sand;", squares[0].Values["pattern"]);
            Assert.Equal("1", squares[1].Values["fill"]);
            // squares 10 units wide, 15 units apart, 20 units right of the origin
            Assert.Equal(20, squares[0].Points.Min(p => p.X) / uor, 6);
            // Dividing by UorPerMaster turns the stored points back into master units before
            // comparing.
            Assert.Equal(-15, squares[1].Points.Max(p => p.Y) / uor, 6);
            // The legend text follows the order of the names, with the empty one left out.
            Assert.Equal(new[] { "Sand", "Asphalt" }, HostRuntime.ActiveModel.Elements.Where(e => e.Type == "Text").Select(e => e.Values[TextData.Key]));
        }
    }
}
