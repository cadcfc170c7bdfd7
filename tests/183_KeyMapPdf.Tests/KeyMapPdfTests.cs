/*
 * Drives the KeyMapPdf add-in through the host's key-ins. Each test builds a one-page PDF, two
 * cell libraries, a seed design with level MapOutline_dp and a start design that attaches
 * keymap.cel and defines MX_KEYMAP_SEEDFILE, then works from that folder. Load runs "mdl load" and
 * takes the form from the add-in's static App instance. Tests push the form's click handlers in
 * the order Browse, New DGN, Define Clip Area, Clip Map, and Enabled tracks the four buttons at
 * each step. WriteSettings overwrites the shipped settings file and Dispose restores it, with user
 * settings reset both before and after.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using Bentley.Host;
using KeyMapPdf;
using Ustation;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace KeyMapPdf.Tests
{
    /// <summary>
    /// The KeyMapPdf add-in loaded through ustation.exe's "mdl load" (Run reads KeyMapPdf.Settings.xml and shows the
    /// form), its staged form's handlers pushed on a PDF, seed file and cell libraries made for each test.
    /// </summary>
    public class KeyMapPdfTests : IDisposable
    {
        /// <summary>
        /// xUnit creates a new instance for every test, so each test gets its own folder.
        /// </summary>
        private readonly string dir = Path.Combine(Path.GetTempPath(), "keymappdf-" + Guid.NewGuid().ToString("N"));
        private readonly string pdf;
        /// <summary>
        /// Captured before the constructor changes the working folder, so Dispose can put it back.
        /// </summary>
        private readonly string previousDirectory = Environment.CurrentDirectory;
        private static string AddIn => Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "KeyMapPdf.dll");
        private static string SettingsFile => Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "KeyMapPdf.Settings.xml");
        /// <summary>
        /// Read when the instance is made, before any test overwrites the file, so Dispose can
        /// restore the shipped types that Load_ListsTheKeyMapTypesAndStartsAtBrowse expects.
        /// </summary>
        private readonly string shippedSettings = File.ReadAllText(SettingsFile);

        public KeyMapPdfTests()
        {
            Directory.CreateDirectory(dir);
            pdf = Path.Combine(dir, "county.pdf");
            // The MediaBox is 1224 by 792 points; at 72 points an inch that is 17 by 11, the PDF
            // size the clip checks rely on, with 11 as the shorter side.
            File.WriteAllText(pdf, "%PDF-1.4\n1 0 obj << /Type /Catalog /Pages 2 0 R >> endobj\n" +
                "2 0 obj << /Type /Pages /Kids [3 0 R] /Count 1 >> endobj\n" +
                "3 0 obj << /Type /Page /Parent 2 0 R /MediaBox [0 0 1224 792] >> endobj\ntrailer << /Root 1 0 R >>\n%%EOF\n");
            // Clears values a previous test saved, such as the ones written by
            // Close_SavesTheMapTypeAndFunding.
            ResetSettings();
            Ustation.Ustation.Reset();
            string seed = Path.Combine(dir, "keymap-seed.dgn");
            // One script makes keymap.cel with two cell models, zone.cel with one, the seed design
            // with the outline level, and a start design that attaches keymap.cel and names the
            // seed through MX_KEYMAP_SEEDFILE.
            Ustation.Ustation.Run("file new \"" + Path.Combine(dir, "keymap.cel") + "\"",
                "model create KSRoadway", "place line 0,0 4,4",
                "model create KSLighting", "place line 0,0 4,4",
                "file save",
                "file new \"" + Path.Combine(dir, "zone.cel") + "\"",
                "model create KSZone", "place line 0,0 2,2",
                "file save",
                "file new \"" + seed + "\"", "level create MapOutline_dp", "file save",
                "file new \"" + Path.Combine(dir, "start.dgn") + "\"",
                "attach library \"" + Path.Combine(dir, "keymap.cel") + "\"",
                "define MX_KEYMAP_SEEDFILE \"" + seed + "\"");
            // A "Library:Cell" spec attaches Library.cel from the working folder.
            Environment.CurrentDirectory = dir;
        }

        public void Dispose()
        {
            Environment.CurrentDirectory = previousDirectory;
            // Copied to a list first, since closing forms changes OpenForms while it is being
            // enumerated.
            foreach (MainForm form in Application.OpenForms.OfType<MainForm>().ToList())
            {
                form.Close();
                form.Dispose();
            }
            Ustation.Ustation.Reset();
            // The file is restored before ResetSettings, so the reload picks up the shipped
            // content, not a test's.
            File.WriteAllText(SettingsFile, shippedSettings);
            ResetSettings();
            Directory.Delete(dir, true);
        }

        private static System.Configuration.ApplicationSettingsBase Settings
        {
            get
            {
                // The add-in's Settings class is looked up by name in its assembly, and its static
                // Default instance is read through reflection.
                return (System.Configuration.ApplicationSettingsBase)typeof(MainForm).Assembly.GetType("KeyMapPdf.Properties.Settings")
                    .GetProperty("Default", BindingFlags.Static | BindingFlags.Public).GetValue(null);
            }
        }

        private static void ResetSettings()
        {
            // Reset returns the user-scoped values to their defaults and Reload rereads the stored
            // values.
            Settings.Reset();
            Settings.Reload();
        }

        /// <summary>Key-map types and offsets for a test: the map offset is (1, 0.5).</summary>
        private static void WriteSettings(string types)
        {
            // Scales are 10, 20 and 40 percent for small, medium and large; the map offset is x 1,
            // y 0.5.
            File.WriteAllText(SettingsFile, "<keyMapPdf><keyMapTypes>" + types + "</keyMapTypes>" +
                "<keyMapScales><small value=\"10\" /><medium value=\"20\" /><large value=\"40\" /></keyMapScales>" +
                "<mapConfigSection><mapOffset x=\"1\" y=\"0.5\" z=\"0\" /><mapSize inches=\"4\" /></mapConfigSection></keyMapPdf>");
        }

        /// <summary>Loads the add-in through the host's key-in (Run shows the form), and lets the form take focus once.</summary>
        private static MainForm Load()
        {
            // The host's output must report a zero return from Run, or the form was never set up.
            string output = Ustation.Ustation.Run("mdl load \"" + AddIn + "\"");
            Assert.Contains("KeyMapPdf Run returned 0", output);
            MainForm form = MainDialog();
            Assert.True(form.Visible);
            // Pending window messages are processed before the Activated handler is called
            // directly, once.
            Application.DoEvents();
            ModalDriver.Call(form, "MainForm_Activated", form, EventArgs.Empty);
            return form;
        }

        private static MainForm MainDialog()
        {
            Type addIn = typeof(MainForm).Assembly.GetType("KeyMapPdf.AddInMain");
            // App is a non-public static field; mainDlg is then read from that instance.
            object app = addIn.GetField("App", BindingFlags.Static | BindingFlags.NonPublic).GetValue(null);
            return (MainForm)addIn.GetField("mainDlg").GetValue(app);
        }

        private static void Push(MainForm form, string handler)
        {
            // Handlers are called with a null sender, as the tests never rely on which control
            // raised them.
            ModalDriver.Call(form, handler, null, EventArgs.Empty);
        }

        private static bool[] Enabled(MainForm form)
        {
            // The order is Browse, Attach, Define Clip Area, Clip Map, matching the bool arrays
            // the tests expect.
            return new[] { "btnCoBrowse", "btnAttach", "btnGO", "btnClipMap" }.Select(b => ModalDriver.Field<Button>(form, b).Enabled).ToArray();
        }

        private void Browse(MainForm form)
        {
            using (new ModalDriver().OnFileDialog(d => pdf))
                Push(form, "btnCoBrowse_Click");
        }

        private string NewDgn(MainForm form)
        {
            string suggested = null;
            // The dialog is answered with its own initial directory and suggested name, so the
            // returned path is the file name the form proposed.
            using (new ModalDriver().OnFileDialog(d => suggested = Path.Combine(d.InitialDirectory, d.FileName)))
                Push(form, "btnDGNNew_Click");
            return suggested;
        }

        /// <summary>Define Clip Area, then a data point at (x, y) from the host.</summary>
        private static string DefineClip(MainForm form, string point)
        {
            Push(form, "btnGO_Click");
            // The point key-in answers the tool started by Define Clip Area, and the host's output
            // includes the transient square drawn.
            return Ustation.Ustation.Run("point absolute " + point);
        }

        private static List<string> ClipMap(MainForm form)
        {
            // Collects every message box shown while Clip Map runs.
            using (ModalDriver driver = new ModalDriver())
            {
                Push(form, "btnClipMap_Click");
                return driver.Messages;
            }
        }

        private static List<ElementData> Elements(string type)
        {
            return HostRuntime.ActiveModel.Elements.Where(e => e.Type == type).ToList();
        }

        /// <summary>
        /// Element points are stored in units of resolution; dividing by this gives master units
        /// for comparison with the clip point.
        /// </summary>
        private static double Uor => HostRuntime.ActiveModel.UorPerMaster;

        private static double[] Clip()
        {
            // Single asserts exactly one raster, whose clip value is comma-separated numbers
            // parsed with the invariant culture.
            return Assert.Single(Elements("Raster")).Values["clip"].Split(',').Select(v => double.Parse(v, CultureInfo.InvariantCulture)).ToArray();
        }

        [Fact]
        public void Load_ListsTheKeyMapTypesAndStartsAtBrowse()
        {
            MainForm form = Load();

            Assert.Equal(new[] { "Roadway", "Landscape", "Lighting", "Signal", "Sign/Mark" },
                ModalDriver.Field<ComboBox>(form, "cboType").Items.Cast<object>().Select(i => i.ToString()));
            // At start only Browse is enabled.
            Assert.Equal(new[] { true, false, false, false }, Enabled(form));
        }

        [Fact]
        public void Browse_TakesThePdfAndEnablesAttach()
        {
            MainForm form = Load();

            Browse(form);

            Assert.Equal(pdf, ModalDriver.Field<TextBox>(form, "txtCoMap").Text);
            Assert.Equal(new[] { true, true, false, false }, Enabled(form));
        }

        [Fact]
        public void NewDgn_MakesTheNextSheetOfTheTypeFromTheSeedAndAttachesThePdf()
        {
            // An existing sheet numbered 04 makes the form propose 05 as the next one.
            File.WriteAllText(Path.Combine(dir, "KEYSRD04.dgn"), "");
            MainForm form = Load();
            Browse(form);

            string sheet = NewDgn(form);

            Assert.Equal(Path.Combine(dir, "KEYSRD05.dgn"), sheet);
            Assert.Equal(sheet, HostRuntime.ActiveDesign.Path);
            Assert.Equal(sheet, form.txtDGNFile.Text);
            // The new sheet was made from the seed, so the seed's level is present.
            Assert.NotNull(HostRuntime.ActiveDesign.FindLevel("MapOutline_dp"));
            Assert.Equal(pdf, Assert.Single(Elements("Raster")).Values["file"]);
            Assert.Equal(new[] { true, true, true, false }, Enabled(form));
        }

        [Fact]
        public void Attach_AttachesThePdfAgainInPlaceOfTheOldOne()
        {
            MainForm form = Load();
            Browse(form);
            NewDgn(form);

            Push(form, "btnAttach_Click");

            // A single raster shows the old attachment was replaced, not added to.
            Assert.Single(Elements("Raster"));
            Assert.NotNull(form.pdfRaster);
            Assert.Equal(new[] { true, true, true, false }, Enabled(form));
        }

        [Fact]
        public void DefineClipArea_ShowsTheScaledSquareAndMovesToClip()
        {
            MainForm form = Load();
            Browse(form);
            NewDgn(form);

            // Tracing small scale: 10% of 11 is 1.1, half is 0.55, so X runs 4.45 to 5.55 and Y
            // 3.45 to 4.55.
            string output = DefineClip(form, "5,4");

            // Small is 10% of the PDF's shorter side (11 units): a 1.1 square about the point.
            Assert.Contains("Transient shown: 4.45,3.45 to 5.55,4.55", output);
            Assert.Equal(1.1, form.clipSquare.GetSize(), 6);
            // Once an area is defined the button toggles to clearing it and Clip Map becomes
            // enabled.
            Assert.Equal("Clear Clip Area", ModalDriver.Field<Button>(form, "btnGO").Text);
            Assert.Equal(new[] { true, true, true, true }, Enabled(form));
        }

        [Fact]
        public void ClipMap_ClipsThePdfDrawsTheOutlineAndPlacesTheKeyMapCell()
        {
            WriteSettings("<keyMapType code=\"RD\" display=\"Roadway\" standard_cell=\"KSRoadway\" federal_cell=\"none\" />");
            MainForm form = Load();
            Browse(form);
            NewDgn(form);
            DefineClip(form, "5,4");

            Assert.Empty(ClipMap(form));

            // The first two clip numbers are the square's left edge 4.45 and top edge 4.55.
            Assert.Equal(new[] { 4.45, 4.55 }, Clip().Take(2).Select(v => Math.Round(v, 6)));
            ElementData outline = Assert.Single(Elements("Shape"));
            Assert.Equal("MapOutline_dp", outline.Level);
            ElementData cell = Assert.Single(Elements("Cell"));
            Assert.Equal("KSRoadway", cell.Values["name"]);
            // The clip point less the map offset (1, 0.5).
            Assert.Equal(4, cell.Points[0].X / Uor, 6);
            Assert.Equal(3.5, cell.Points[0].Y / Uor, 6);
            // After clipping, the form drops its raster and goes back to allowing only Browse and
            // Attach.
            Assert.Null(form.pdfRaster);
            Assert.Equal(new[] { true, true, false, false }, Enabled(form));
        }

        [Fact]
        public void ClipMap_AttachesTheLibraryOfALibraryCellSpec()
        {
            // "zone:KSZone" names a library and a cell; zone.cel is found in the working folder
            // set by the constructor.
            WriteSettings("<keyMapType code=\"ZN\" display=\"Zone\" standard_cell=\"zone:KSZone\" federal_cell=\"none\" />");
            MainForm form = Load();
            Browse(form);
            NewDgn(form);
            DefineClip(form, "5,4");

            ClipMap(form);

            Assert.Equal("KSZone", Assert.Single(Elements("Cell")).Values["name"]);
        }

        [Fact]
        public void ClipMap_UndefinedFederalCell_IsRefusedBeforeTheCell()
        {
            // Checking federal funding makes the federal cell spec apply, and this one is refused
            // before any cell is placed.
            WriteSettings("<keyMapType code=\"RD\" display=\"Roadway\" standard_cell=\"KSRoadway\" federal_cell=\"None\" />");
            MainForm form = Load();
            Browse(form);
            NewDgn(form);
            ModalDriver.Field<CheckBox>(form, "chkFedFund").Checked = true;
            DefineClip(form, "5,4");

            List<string> messages = ClipMap(form);

            Assert.Equal(new[] { "The federal cell for \"Roadway\" is undefined. The PDF will not be clipped." }, messages);
            Assert.Empty(Elements("Cell"));
        }

        [Fact]
        public void ClipMap_CellMissingFromTheLibrary_GoesBackToDesign()
        {
            WriteSettings("<keyMapType code=\"RD\" display=\"Roadway\" standard_cell=\"KSMissing\" federal_cell=\"none\" />");
            MainForm form = Load();
            Browse(form);
            NewDgn(form);
            DefineClip(form, "5,4");

            List<string> messages = ClipMap(form);

            // A cell absent from keymap.cel gives this message, the button returns to Define Clip
            // Area, and Clip Map is disabled again.
            Assert.Equal(new[] { "Unable to create cell element 'KSMissing', the map will not be clipped." }, messages);
            Assert.Equal("Define Clip Area", ModalDriver.Field<Button>(form, "btnGO").Text);
            Assert.Equal(new[] { true, true, true, false }, Enabled(form));
        }

        [Fact]
        public void DefineClipArea_KeepsTheSquareInsideThePdf()
        {
            MainForm form = Load();
            Browse(form);
            NewDgn(form);
            ModalDriver.Field<RadioButton>(form, "largeScaleRB").Checked = true;

            // Tracing large scale: 40% of 11 is 4.4; centred on the point it would span X 14.7 to
            // 19.1 and Y -2.1 to 2.3, so it is shifted to X 12.6 to 17 and Y 0 to 4.4.
            string output = DefineClip(form, "16.9,0.1");

            // Large is 40%: a 4.4 square, pushed in from the right and bottom edges of the 17 x 11 PDF.
            Assert.Contains("Transient shown: 12.6,0 to 17,4.4", output);
        }

        [Fact]
        public void DefineClipArea_AfterThePdfWasDetached_GoesBackToAttach()
        {
            MainForm form = Load();
            Browse(form);
            NewDgn(form);
            // The PDF detached in the host, not through the form.
            var rasters = new Bentley.Interop.MicroStationDGN.ApplicationClass().RasterManager.Rasters;
            // The raster is selected so Detach removes it from the design behind the form's back.
            rasters[1].ExtendedInformation.IsSelected = true;
            rasters.Detach();

            using (ModalDriver driver = new ModalDriver())
            {
                Push(form, "btnGO_Click");
                Assert.Equal(new[] { "There was an issue reading the attached PDF, was it deleted or modified?" }, driver.Messages);
            }
            // No point-gathering tool is left running after the failed read.
            Assert.Null(HostRuntime.ActiveTool);
            Assert.Equal(new[] { true, true, false, false }, Enabled(form));
        }

        [Fact]
        public void Scale_PresetsAndPercentageStayInStep()
        {
            MainForm form = Load();
            NumericUpDown percentage = ModalDriver.Field<NumericUpDown>(form, "scaleNumeric");

            // Choosing a preset sets both the numeric box and the scroll bar to its percentage.
            ModalDriver.Field<RadioButton>(form, "mediumScaleRB").Checked = true;
            Assert.Equal(20, percentage.Value);
            Assert.Equal(20, ModalDriver.Field<HScrollBar>(form, "scaleScrollBar").Value);

            // A value matching no preset clears all three preset buttons, and GetScalePercentage
            // reports the typed value.
            percentage.Value = 37;
            Assert.False(ModalDriver.Field<RadioButton>(form, "smallScaleRB").Checked
                || ModalDriver.Field<RadioButton>(form, "mediumScaleRB").Checked
                || ModalDriver.Field<RadioButton>(form, "largeScaleRB").Checked);
            Assert.Equal(37, form.GetScalePercentage());
        }

        [Fact]
        public void NewDesignFile_ShowsTheNewFileName()
        {
            MainForm form = Load();
            string other = Path.Combine(dir, "other.dgn");

            // The form follows the host's new-file event and shows the new path.
            Ustation.Ustation.Run("file new \"" + other + "\"");

            Assert.Equal(other, form.txtDGNFile.Text);
        }

        [Fact]
        public void Close_SavesTheMapTypeAndFunding()
        {
            MainForm form = Load();
            Browse(form);
            ModalDriver.Field<ComboBox>(form, "cboType").SelectedIndex = 2;
            ModalDriver.Field<CheckBox>(form, "chkFedFund").Checked = true;

            // Closing the form stores the PDF path, the map type index and the funding box in the
            // add-in's settings.
            form.Close();

            Assert.Equal(pdf, Settings["KeymapFile"]);
            Assert.Equal(2, Settings["kmType"]);
            Assert.Equal(true, Settings["kmFF"]);
        }

        [Fact]
        public void Reload_ShowsANewFormWhenTheOldOneWasClosed()
        {
            MainForm first = Load();
            first.Close();

            // Loading again after the form closed makes and shows a new form instead of reusing
            // the closed one.
            Ustation.Ustation.Run("mdl load \"" + AddIn + "\"");

            MainForm second = MainDialog();
            Assert.NotSame(first, second);
            Assert.True(second.Visible);
            first.Dispose();
        }
    }
}
