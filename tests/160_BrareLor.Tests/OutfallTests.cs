/*
 * Runs the BrareLor drainage-outfall key-ins through Ustation.Run on files that each test builds
 * in its own temp folder. The constructor makes the working folder current, writes a cell library
 * with a DrainageOutfall model, opens a new design file with the CGPOutfall level, adds an item
 * type library whose nine properties are all strings, and only then loads the application. Dispose
 * closes any open BrareLor forms, resets the session and restores the working folder before
 * deleting it. Tests read placed elements through the item-type property handler and read the
 * report workbook back with ClosedXML. The session and working folder are process-wide, so tests
 * are not run in parallel.
 */
using System;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using Bentley.DgnPlatformNET.DgnEC;
using Bentley.DgnPlatformNET.Elements;
using Bentley.MstnPlatformNET;
using BrareLor;
using ClosedXML.Excel;
using Ustation;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace BrareLor.Tests
{
    /// <summary>The drainage outfall key-ins typed into ustation.exe's dispatch, on a design file, cell library and item type
    /// library made for each test.</summary>
    public class OutfallTests : IDisposable
    {
        /// <summary>
        /// Property names of the DrainageOutfall item type, each created as a string; the placement
        /// test reads Outfall_Info, Alignment, Station and Latitude back by these names.
        /// </summary>
        private static readonly string[] Properties = { "Outfall_Info", "Description", "Latitude", "Longitude", "Alignment", "Station", "Offset", "Drainage_Area", "Receiving_Water" };
        private readonly string dir = Path.Combine(Path.GetTempPath(), "brarelor-" + Guid.NewGuid().ToString("N"));
        /// <summary>
        /// Saved before the constructor changes it, so Dispose can put it back.
        /// </summary>
        private readonly string startDir = Environment.CurrentDirectory;

        public OutfallTests()
        {
            Directory.CreateDirectory(dir);
            // the settings name the cell library "drplan.cel", found in the working folder
            Environment.CurrentDirectory = dir;
            // Clears session state before the files are built, so nothing carries over from an
            // earlier test.
            Ustation.Ustation.Reset();
            // The cell library is saved before the second file new makes outfalls.dgn active; its
            // DrainageOutfall model holds a single line one unit long, centred on the origin.
            Ustation.Ustation.Run("file new \"" + Path.Combine(dir, "drplan.cel") + "\"", "model create DrainageOutfall", "place line -0.5,0 0.5,0", "file save",
                "file new \"" + Path.Combine(dir, "outfalls.dgn") + "\"", "level create CGPOutfall");
            // Created in the active file, which after the previous Run is outfalls.dgn.
            ItemTypeLibrary library = ItemTypeLibrary.Create("DrainageAttributes", Session.Instance.GetActiveDgnFile());
            ItemType itemType = library.AddItemType("DrainageOutfall");
            foreach (string property in Properties)
                itemType.AddProperty(property).Type = CustomProperty.TypeKind.String;
            library.Write();
            // The application is loaded last, once the files, level and item types exist.
            Ustation.Ustation.Run("mdl load \"" + Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "BrareLor.dll") + "\"");
        }

        public void Dispose()
        {
            // ToList copies the forms first, because disposing a form changes the open-forms list
            // that is being enumerated.
            foreach (Form form in Application.OpenForms.OfType<BrareLorForm>().ToList())
                form.Dispose();
            Ustation.Ustation.Reset();
            // The working folder is moved off dir before the folder is deleted.
            Environment.CurrentDirectory = startDir;
            Directory.Delete(dir, true);
        }

        /// <summary>
        /// Searches all nested controls and takes the first match with that name as a TextBox.
        /// </summary>
        private static void Fill(BrareLorForm form, string name, string text)
        {
            ((TextBox)form.Controls.Find(name, true)[0]).Text = text;
        }

        /// <summary>Dialog: the form opens; its outfall data and (with no civil alignment here) a name put in its list are
        /// placed with each data point; a reset ends the tool. Report writes the outfalls' workbook.</summary>
        [Fact]
        public void DialogPlacesOutfallCellsWithItemTypeAndReportListsThem()
        {
            using (ModalDriver driver = new ModalDriver())
            {
                Ustation.Ustation.Run("BrareLor Dialog");
                BrareLorForm form = Application.OpenForms.OfType<BrareLorForm>().Single();
                ComboBox alignments = (ComboBox)form.Controls.Find("comboBoxAlignment", true)[0];
                // This file has no civil alignment, so the list starts empty and the test adds a
                // name to choose.
                Assert.Equal(0, alignments.Items.Count);
                alignments.Items.Add("CL-1");
                alignments.SelectedIndex = 0;
                Fill(form, "textBoxOutfallInfo", "OF-1");
                Fill(form, "textBoxDescription", "Ditch outfall");
                Fill(form, "textBoxDrainageArea", "2.5 ac");
                Fill(form, "textBoxReceivingWater", "Lake Ola");
                // One data point places one cell; the reset ends the tool and closes the form,
                // which the next asserts check.
                Ustation.Ustation.Run("point absolute 100,200", "reset");
                Assert.Empty(driver.Messages);
                Assert.Empty(Application.OpenForms.OfType<BrareLorForm>());
            }

            // Single also proves that the placement made exactly one element.
            long id = (long)Session.Instance.GetActiveDgnModel().GetElements().Single().ElementId;
            var app = Bentley.MstnPlatformNET.InteropServices.Utilities.ComApp;
            var handler = app.CreatePropertyHandler(app.ActiveModelReference.GetElementByID(ref id));
            // Returns null for a name the handler cannot select, instead of reading the value of
            // an earlier selection.
            Func<string, object> value = name => handler.SelectByAccessString(name) ? handler.GetValue() : null;
            Assert.Equal("OF-1", value("Outfall_Info"));
            Assert.Equal("CL-1", value("Alignment"));
            Assert.Equal("00+00.00", value("Station"));
            Assert.Equal("0", value("Latitude"));

            string report = Path.Combine(dir, "CGPOutfallReport.xlsx");
            // The file dialog is answered with the report path.
            using (new ModalDriver().OnFileDialog(d => report))
                Ustation.Ustation.Run("BrareLor Report");
            using (XLWorkbook workbook = new XLWorkbook(report))
            {
                IXLWorksheet sheet = workbook.Worksheet("Drainage Outfall");
                Assert.Equal("Outfall Info:", sheet.Cell("A1").GetString());
                Assert.Equal("OF-1", sheet.Cell("A2").GetString());
                Assert.Equal("Ditch outfall", sheet.Cell("B2").GetString());
                Assert.Equal("0, 0", sheet.Cell("C2").GetString());
                // Column D joins alignment, station and offset with slashes; column C joins
                // latitude and longitude with a comma.
                Assert.Equal("CL-1 / 00+00.00 / 00", sheet.Cell("D2").GetString());
                Assert.Equal("Lake Ola", sheet.Cell("F2").GetString());
                // An empty A3 means one data row, for the one placed cell.
                Assert.True(sheet.Cell("A3").IsEmpty());
            }
        }

        /// <summary>In a 3D model the outfall cell is placed at the data point's elevation.</summary>
        [Fact]
        public void DialogPlacesTheOutfallCellAtThePointsElevation()
        {
            using (new ModalDriver())
                Ustation.Ustation.Run("model 3d", "BrareLor Dialog", "point absolute 100,200,5", "reset");

            var model = Session.Instance.GetActiveDgnModel();
            ((DisplayableElement)model.GetElements().Single()).GetSnapOrigin(out var origin);
            // The origin is in units of resolution, so z = 5 master units is 5 × UorPerMaster, for
            // example 50000 at 10000 per master unit; it is compared to 6 decimal places.
            Assert.Equal(5 * model.GetModelInfo().UorPerMaster, origin.Z, 6);
        }

        /// <summary>A report that cannot be saved tells the user so.</summary>
        [Fact]
        public void ReportThatCannotBeSavedShowsTheError()
        {
            // A plain file sits where the report's folder should be, so no path beneath it can be
            // created.
            File.WriteAllText(Path.Combine(dir, "notafolder"), "");
            using (ModalDriver driver = new ModalDriver().OnFileDialog(d => Path.Combine(dir, "notafolder", "report.xlsx")))
            {
                Ustation.Ustation.Run("BrareLor Report");
                Assert.Equal(new[] { "Error saving file" }, driver.Messages);
            }
        }

        /// <summary>With no alignment chosen the placement stops with its error box after the cell is placed, before the
        /// item type is attached; Report then writes the headers only.</summary>
        [Fact]
        public void PlacementWithoutAlignmentShowsTheErrorAndReportHasHeadersOnly()
        {
            using (ModalDriver driver = new ModalDriver())
            {
                // No alignment is chosen before the data point.
                Ustation.Ustation.Run("BrareLor Dialog", "point absolute 5,5", "reset");
                Assert.StartsWith("Error occured placing drainage outfall cell", Assert.Single(driver.Messages));
            }
            // The cell stays in the model even though the placement reported an error.
            Assert.Single(Session.Instance.GetActiveDgnModel().GetElements());

            string report = Path.Combine(dir, "empty.xlsx");
            using (new ModalDriver().OnFileDialog(d => report))
                Ustation.Ustation.Run("BrareLor Report");
            using (XLWorkbook workbook = new XLWorkbook(report))
            {
                IXLWorksheet sheet = workbook.Worksheet("Drainage Outfall");
                // The header row is still written, ending in F1; an empty A2 means there are no
                // outfall rows.
                Assert.Equal("Receiving Water:", sheet.Cell("F1").GetString());
                Assert.True(sheet.Cell("A2").IsEmpty());
            }
        }
    }
}
