/*
 * Tests the ClipPDF add-in, loaded into the Ustation host with "mdl load". The constructor builds
 * a key-map workspace in a temporary folder: a county XML naming a PDF and a download URL on a
 * free local port, a seed design with a Border level, a cell library with the border and
 * north-arrow cells, and a starting design. It also defines the host variables that point at the
 * seed and the key-map folder. Load, Browse and NewDgn push the form's handlers in the order that
 * most tests need, and the later tests build on the new sheet with data points. The add-in's saved
 * settings are reset before and after each test, so a value saved by the Close test does not reach
 * the others.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Reflection;
using System.Text;
using System.Threading;
using System.Windows.Forms;
using Bentley.Host;
using ClipPDF;
using Ustation;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace ClipPDF.Tests
{
    /// <summary>
    /// The ClipPDF add-in loaded through ustation.exe's "mdl load" (its form shown by Run), its form's handlers pushed
    /// on a key-map workspace made for each test: a county definition file and its PDF, a seed file and a cell library.
    /// </summary>
    public class ClipPdfTests : IDisposable
    {
        private readonly string dir = Path.Combine(Path.GetTempPath(), "clippdf-" + Guid.NewGuid().ToString("N"));
        private readonly string keymaps;
        private readonly string sheets;
        private readonly string countyFile;
        private readonly string seed;
        private readonly int port;
        private static string AddIn => Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "ClipPDF.dll");

        public ClipPdfTests()
        {
            // The key-map folder keeps a trailing separator, and it is defined that way as
            // PELTELIN_KEYMAP_TXT.
            keymaps = Path.Combine(dir, "keymaps") + Path.DirectorySeparatorChar;
            sheets = Path.Combine(dir, "sheets");
            Directory.CreateDirectory(keymaps);
            Directory.CreateDirectory(sheets);
            // The port is chosen before the county file is written, because the download URL
            // contains it.
            port = FreePort();
            // 1224 x 792 points; at 72 points to the inch that is 17 x 11, and 17 is the raster
            // width that the NewDgn test expects.
            WritePdf(Path.Combine(keymaps, "county.pdf"), 1224, 792);
            countyFile = Path.Combine(keymaps, "Alachua.xml");
            // bdrscale 2 and arwscale 0.5 reappear as the scales of the border and north-arrow
            // cells after ClipMap.
            File.WriteAllText(countyFile,
                "<ApplicationSettings><County gcs=\"FL83-NF\" pdf=\"county.pdf\" scale=\"1&quot;=4miles\" bdrscale=\"2\" arwscale=\"0.5\" />" +
                "<DownloadUrl value=\"http://localhost:" + port + "/maps/\" /></ApplicationSettings>");
            seed = Path.Combine(dir, "keymap-seed.dgn");
            ResetSettings();
            Ustation.Ustation.Reset();
            string library = Path.Combine(dir, "keymap.cel");
            Ustation.Ustation.Run("file new \"" + library + "\"",
                "model create KSRoadway", "place line 0,0 15,9",
                "model create KSRoadwayFF", "place line 0,0 15,9",
                "model create KMNorthArr4M", "place line 0,0 0,1",
                "file save",
                "file new \"" + seed + "\"", "level create Border", "file save",
                "file new \"" + Path.Combine(sheets, "start.dgn") + "\"",
                "attach library \"" + library + "\"",
                "define MX_KEYMAP_SEEDFILE \"" + seed + "\"",
                "define PELTELIN_KEYMAP_TXT \"" + keymaps + "\"");
        }

        public void Dispose()
        {
            foreach (MainForm form in Application.OpenForms.OfType<MainForm>().ToList())
            {
                form.Close();
                form.Dispose();
            }
            Ustation.Ustation.Reset();
            ResetSettings();
            Directory.Delete(dir, true);
        }

        private static void ResetSettings()
        {
            // The Settings class is found by name in the add-in's assembly; Reset restores its
            // defaults and Reload reads them back.
            var settings = (System.Configuration.ApplicationSettingsBase)typeof(MainForm).Assembly.GetType("ClipPDF.Properties.Settings")
                .GetProperty("Default", BindingFlags.Static | BindingFlags.Public).GetValue(null);
            settings.Reset();
            settings.Reload();
        }

        private static object Setting(string name)
        {
            var settings = (System.Configuration.ApplicationSettingsBase)typeof(MainForm).Assembly.GetType("ClipPDF.Properties.Settings")
                .GetProperty("Default", BindingFlags.Static | BindingFlags.Public).GetValue(null);
            return settings[name];
        }

        private static int FreePort()
        {
            // Port 0 lets the system choose a free port; the listener is stopped again so that
            // HttpListener can bind the same number.
            TcpListener listener = new TcpListener(IPAddress.Loopback, 0);
            listener.Start();
            int free = ((IPEndPoint)listener.LocalEndpoint).Port;
            listener.Stop();
            return free;
        }

        /// <summary>A one-page PDF of this page size (points).</summary>
        private static void WritePdf(string path, int width, int height)
        {
            // A minimal one-page PDF whose MediaBox holds the requested page size.
            File.WriteAllText(path, "%PDF-1.4\n1 0 obj << /Type /Catalog /Pages 2 0 R >> endobj\n" +
                "2 0 obj << /Type /Pages /Kids [3 0 R] /Count 1 >> endobj\n" +
                "3 0 obj << /Type /Page /Parent 2 0 R /MediaBox [0 0 " + width + " " + height + "] >> endobj\ntrailer << /Root 1 0 R >>\n%%EOF\n");
        }

        /// <summary>Loads the add-in through the host's key-in; its Run shows the form.</summary>
        private static MainForm Load()
        {
            string output = Ustation.Ustation.Run("mdl load \"" + AddIn + "\"");
            // The host reports Run's return code in its output, and 0 is required.
            Assert.Contains("ClipPDF Run returned 0", output);
            // The static App property is non-public; its public mainDlg field holds the form that
            // Run showed.
            MainForm form = (MainForm)typeof(AddInMain).GetField("mainDlg").GetValue(
                typeof(AddInMain).GetProperty("App", BindingFlags.Static | BindingFlags.NonPublic).GetValue(null));
            Assert.True(form.Visible);
            return form;
        }

        private static void Push(MainForm form, string handler)
        {
            ModalDriver.Call(form, handler, null, EventArgs.Empty);
        }

        private void Browse(MainForm form)
        {
            // The file dialog is answered with the county file, and the driver is disposed once
            // the handler returns.
            using (new ModalDriver().OnFileDialog(d => countyFile))
                Push(form, "btnCoBrowse_Click");
        }

        /// <summary>Pushes New... and takes the name the form suggests in the design file's folder.</summary>
        private string NewDgn(MainForm form)
        {
            string suggested = null;
            // The answer is the folder and name that the dialog suggests, so the sheet is created
            // where the form proposed; the captured path is returned to the test.
            using (new ModalDriver().OnFileDialog(d => suggested = Path.Combine(d.InitialDirectory, d.FileName)))
                Push(form, "btnDGNNew_Click");
            return suggested;
        }

        private static List<ElementData> Elements(string type)
        {
            return HostRuntime.ActiveModel.Elements.Where(e => e.Type == type).ToList();
        }

        private static double Uor => HostRuntime.ActiveModel.UorPerMaster;

        [Fact]
        public void Load_ShowsTheFormOnTheActiveDesignFile()
        {
            MainForm form = Load();

            Assert.Equal(Path.Combine(sheets, "start.dgn"), form.txtDGNFile.Text);
        }

        [Fact]
        public void Browse_ReadsTheCountysCoordinateSystemAndScale()
        {
            MainForm form = Load();

            Browse(form);

            Assert.Equal(countyFile, ModalDriver.Field<TextBox>(form, "txtCoMap").Text);
            Assert.Equal("FL83-NF", ModalDriver.Field<Label>(form, "lblGCS").Text);
            Assert.Equal(1, ModalDriver.Field<ComboBox>(form, "cboScale").SelectedIndex);
        }

        [Fact]
        public void NewDgn_MakesTheNextSheetFromTheSeedWithTheCoordinateSystemAndThePdf()
        {
            // An existing keysrd07.dgn makes the next free sheet name keysrd08.dgn.
            File.WriteAllText(Path.Combine(sheets, "keysrd07.dgn"), "");
            MainForm form = Load();
            Browse(form);

            string sheet = NewDgn(form);

            Assert.Equal(Path.Combine(sheets, "keysrd08.dgn"), sheet);
            Assert.Equal(sheet, HostRuntime.ActiveDesign.Path);
            Assert.NotNull(HostRuntime.ActiveDesign.FindLevel("Border"));
            Assert.Equal("FL83-NF", HostRuntime.ActiveDesign.Properties["GCS"]);
            ElementData raster = Assert.Single(Elements("Raster"));
            Assert.Equal(Path.Combine(keymaps, "county.pdf"), raster.Values["file"]);
            // The raster width in master units follows the page width: 1224 points / 72 = 17.
            Assert.Equal(17, raster.Points[1].X / Uor, 6);
        }

        [Fact]
        public void NewDgn_WithDownload_AttachesThePdfServedAtTheCountysUrl()
        {
            // Serves exactly one request on the county's download URL, answering with a 1728 x
            // 1152 PDF.
            using (HttpListener server = new HttpListener())
            {
                server.Prefixes.Add("http://localhost:" + port + "/maps/");
                server.Start();
                string requested = null;
                Thread serve = new Thread(() =>
                {
                    HttpListenerContext context = server.GetContext();
                    requested = context.Request.Url.AbsolutePath;
                    string pdf = Path.Combine(dir, "served.pdf");
                    WritePdf(pdf, 1728, 1152);
                    byte[] body = File.ReadAllBytes(pdf);
                    context.Response.OutputStream.Write(body, 0, body.Length);
                    context.Response.Close();
                });
                serve.Start();
                MainForm form = Load();
                Browse(form);
                ModalDriver.Field<CheckBox>(form, "chkUseWebPDF").Checked = true;

                NewDgn(form);

                Assert.True(serve.Join(10000));
                // The requested path is the URL's path followed by the county's pdf attribute:
                // /maps/ plus county.pdf.
                Assert.Equal("/maps/county.pdf", requested);
                // 1728 points / 72 = 24, so the served PDF, not the local one, is attached.
                Assert.Equal(24, Assert.Single(Elements("Raster")).Points[1].X / Uor, 6);
            }
        }

        [Fact]
        public void NewDgn_WithoutTheSeedFile_MakesNoFile()
        {
            // With the seed missing, no sheet is created, the active design stays start.dgn and no
            // raster is attached.
            Ustation.Ustation.Run("define MX_KEYMAP_SEEDFILE \"" + Path.Combine(dir, "missing.dgn") + "\"");
            MainForm form = Load();
            Browse(form);

            string sheet = NewDgn(form);

            Assert.False(File.Exists(sheet));
            Assert.Equal(Path.Combine(sheets, "start.dgn"), HostRuntime.ActiveDesign.Path);
            Assert.Empty(Elements("Raster"));
        }

        [Fact]
        public void Attach_ReplacesTheAttachedPdf()
        {
            MainForm form = Load();
            Browse(form);
            NewDgn(form);

            Push(form, "btnAttach_Click");

            // Attaching again replaces the raster, leaving exactly one.
            Assert.Single(Elements("Raster"));
        }

        [Fact]
        public void Go_DataPointFillsTheClipCorners()
        {
            MainForm form = Load();
            Browse(form);
            NewDgn(form);
            form.txtWidth.Text = "0.160";
            form.txtHeight.Text = "0.100";

            Push(form, "btnGO_Click");
            // The data point 2,3 becomes the low corner; the high corner adds the width and
            // height: 2 + 0.160 = 2.16 and 3 + 0.100 = 3.1, shown with four decimals.
            string output = Ustation.Ustation.Run("point absolute 2,3");

            Assert.Contains("Tool exited: CaptureClipCoordinates", output);
            Assert.Equal(new[] { "2.0000", "3.0000", "2.1600", "3.1000" },
                new[] { form.txtXLow.Text, form.txtYLow.Text, form.txtXHigh.Text, form.txtYHigh.Text });
        }

        [Fact]
        public void ClipMap_PlacesTheScaledBorderAndNorthArrowAndClipsThePdf()
        {
            MainForm form = Load();
            Browse(form);
            NewDgn(form);
            form.txtWidth.Text = "0.160";
            form.txtHeight.Text = "0.160";
            Push(form, "btnGO_Click");
            Ustation.Ustation.Run("point absolute 2,3");

            Push(form, "btnClipMap_Click");

            List<ElementData> cells = Elements("Cell");
            Assert.Equal(new[] { "KSRoadway", "KMNorthArr4M" }, cells.Select(c => c.Values["name"]));
            // Border at the lower-left corner less 7.7 x 4.4 border scales, plus half the width and 0.7 of the height.
            Assert.Equal(-13.32, cells[0].Points[0].X / Uor, 6);
            Assert.Equal(-5.688, cells[0].Points[0].Y / Uor, 6);
            Assert.Equal(2, cells[0].Number("scale"), 6);
            // North arrow one border scale right of the upper corner, 0.2 of the height down, at the arrow scale.
            Assert.Equal(4.16, cells[1].Points[0].X / Uor, 6);
            Assert.Equal(3.128, cells[1].Points[0].Y / Uor, 6);
            Assert.Equal(0.5, cells[1].Number("scale"), 6);
            ElementData shape = Assert.Single(Elements("Shape"));
            // The clip shape reaches the high corner's X of 2.16, and the raster's clip list
            // starts with the corners at z 0.
            Assert.Equal(2.16, shape.Points.Max(p => p.X) / Uor, 6);
            Assert.StartsWith("2,3,0,2.16,3,0,", Assert.Single(Elements("Raster")).Values["clip"]);
        }

        [Fact]
        public void ClipMap_FederalFunding_PlacesTheFederalAidBorder()
        {
            MainForm form = Load();
            Browse(form);
            NewDgn(form);
            // With federal funding checked, ClipMap places the FF variant of the border cell
            // first.
            ModalDriver.Field<CheckBox>(form, "chkFedFund").Checked = true;

            Push(form, "btnClipMap_Click");

            Assert.Equal("KSRoadwayFF", Elements("Cell").First().Values["name"]);
        }

        [Fact]
        public void Settings_ShowsAndHidesTheProxyPanel()
        {
            MainForm form = Load();

            Push(form, "btnSettings_Click");
            // The form grows to 485 to show the proxy panel and shrinks back to 335 when it is
            // hidden.
            Assert.Equal(485, form.Size.Height);
            Assert.Equal("Hide Settings", ModalDriver.Field<Button>(form, "btnSettings").Text);

            Push(form, "btnSettings_Click");
            Assert.Equal(335, form.Size.Height);
        }

        [Fact]
        public void SizeBoxes_KeepTheRangeAndTheScrollBarsInStep()
        {
            MainForm form = Load();
            HScrollBar scrollX = ModalDriver.Field<HScrollBar>(form, "scrSizeX");
            // The driver answers any message box that the bad input below raises.
            using (ModalDriver driver = new ModalDriver())
            {
                form.txtWidth.Text = "0.250";
                Push(form, "txtWidth_Leave");
                // A width of 0.250 moves the bar to 210; further down, setting the bar to 120
                // writes 0.160 into the box.
                Assert.Equal(210, scrollX.Value);

                form.txtWidth.Text = "0.5";
                Push(form, "txtWidth_Leave");
                // 0.5 is outside the range: the text is kept and the bar stays at 210.
                Assert.Equal("0.5", form.txtWidth.Text);
                Assert.Equal(210, scrollX.Value);

                form.txtWidth.Text = "wide";
                Push(form, "txtWidth_Leave");
                // Text that is not a number is replaced by 0.04.
                Assert.Equal("0.04", form.txtWidth.Text);

                scrollX.Value = 120;
                Assert.Equal("0.160", form.txtWidth.Text);

                form.txtXLow.Text = "left";
                Push(form, "txtXLow_Leave");
                // A low X that is not a number is replaced by 0.0.
                Assert.Equal("0.0", form.txtXLow.Text);
            }
        }

        [Fact]
        public void Close_SavesTheValuesForTheNextLoad()
        {
            MainForm form = Load();
            Browse(form);
            // These values and the county file are saved by Close and must be restored by the next
            // load, with the GCS read again from the saved county file.
            ModalDriver.Field<ComboBox>(form, "cboType").SelectedIndex = 6;
            form.txtXLow.Text = "12.5";

            Push(form, "lblClose_Click");

            Assert.True(form.IsDisposed || !form.Visible);
            Assert.Equal(countyFile, Setting("KeymapFile"));
            Assert.Equal(6, Setting("kmType"));
            Assert.Equal("12.5", Setting("kmLLX"));

            Ustation.Ustation.Run("mdl load \"" + AddIn + "\"");
            MainForm next = (MainForm)typeof(AddInMain).GetField("mainDlg").GetValue(
                typeof(AddInMain).GetProperty("App", BindingFlags.Static | BindingFlags.NonPublic).GetValue(null));
            Assert.NotSame(form, next);
            Assert.Equal("12.5", next.txtXLow.Text);
            Assert.Equal(6, ModalDriver.Field<ComboBox>(next, "cboType").SelectedIndex);
            Assert.Equal("FL83-NF", ModalDriver.Field<Label>(next, "lblGCS").Text);
        }

        [Fact]
        public void Unload_KeepsTheHostRunning()
        {
            // Runs ustation.exe under mono as a separate process so that unloading the add-in
            // cannot end the test process; key-ins are fed through standard input.
            var start = new System.Diagnostics.ProcessStartInfo("mono",
                "\"" + Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "ustation.exe") + "\"")
            {
                RedirectStandardInput = true,
                RedirectStandardOutput = true,
                UseShellExecute = false,
            };
            using (var host = System.Diagnostics.Process.Start(start))
            {
                host.StandardInput.WriteLine("mdl load \"" + AddIn + "\"");
                host.StandardInput.WriteLine("mdl unload ClipPDF");
                host.StandardInput.WriteLine("define AFTER_UNLOAD 1");
                // Closing standard input ends the host's key-in input.
                host.StandardInput.Close();
                // Output is read to the end before waiting, so a full output pipe cannot keep the
                // host from exiting.
                string output = host.StandardOutput.ReadToEnd();
                Assert.True(host.WaitForExit(60000));

                Assert.Contains("ClipPDF Run returned 0", output);
                // AFTER_UNLOAD in the output shows that the host still handled a key-in after the
                // unload.
                Assert.Contains("AFTER_UNLOAD", output);
                Assert.Equal(0, host.ExitCode);
            }
        }

        [Fact]
        public void Reload_ShowsTheFormAgainWhenItWasClosed()
        {
            MainForm first = Load();
            // Hiding the form makes the next load build a new form and show it.
            first.Hide();

            Ustation.Ustation.Run("mdl load \"" + AddIn + "\"");

            MainForm second = (MainForm)typeof(AddInMain).GetField("mainDlg").GetValue(
                typeof(AddInMain).GetProperty("App", BindingFlags.Static | BindingFlags.NonPublic).GetValue(null));
            Assert.NotSame(first, second);
            Assert.True(second.Visible);
            // The first form is disposed here, as it is the hidden one.
            first.Dispose();
        }
    }
}
