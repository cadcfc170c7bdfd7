/*
 * Drives the CoordinateSystemReporter plug-in through a scripted AcadSession and checks its
 * palette's handlers against two drawings made for each test: a.dwg at the top of a temp folder
 * and b.dwg in its sub folder, each with its own coordinate-system code. Start loads the plug-in
 * and finds the palette window. The tests then set private fields and call private handlers by
 * name through ModalDriver, whose Messages collect the message boxes shown meanwhile. Parallel
 * runs are off for the assembly because the tests share the open-forms list and a process
 * environment variable. One test instead starts acad.exe under mono and reads its console output.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using Acad;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.Civil.ApplicationServices;
using OfficeOpenXml;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace CoordinateSystemReporter.Tests
{
    /// <summary>The CoordinateSystemReporter command typed into acad.exe's dispatch, and its palette's handlers.</summary>
    public class CoordinateSystemReporterTests : IDisposable
    {
        /// <summary>
        /// A fresh folder per test, since xUnit builds a new instance for each test; Dispose
        /// removes it with everything inside.
        /// </summary>
        private readonly string dir = Path.Combine(Path.GetTempPath(), "csr-" + Guid.NewGuid().ToString("N"));
        private static string Plugin => Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "CoordinateSystemReporter.dll");
        /// <summary>
        /// Kept so Dispose can close the palette that Start found; it stays null if Start was never
        /// called.
        /// </summary>
        private Form palette;

        public CoordinateSystemReporterTests()
        {
            // Creating the sub folder also creates dir, so both drawings below have somewhere to
            // go.
            Directory.CreateDirectory(Path.Combine(dir, "sub"));
            Drawing(Path.Combine(dir, "a.dwg"), "FL83-EF");
            Drawing(Path.Combine(dir, "sub", "b.dwg"), "UTM83-17");
        }

        public void Dispose()
        {
            palette?.Dispose();
            Directory.Delete(dir, true);
        }

        /// <summary>
        /// Saves a bare new drawing whose only change is its Civil coordinate-system code.
        /// </summary>
        private static void Drawing(string path, string code)
        {
            using (var db = new Database(true, true))
            {
                CivilDocument.GetCivilDocument(db).Settings.DrawingSettings.UnitZoneSettings.CoordinateSystemCode = code;
                db.SaveAs(path, DwgVersion.Current);
            }
        }

        /// <summary>Loads the plug-in and types the command; returns the palette's control.</summary>
        private UC_CSRMain Start()
        {
            // The script loads the DLL, starts a new drawing, then types the command; console
            // output goes to a writer that is never read.
            var session = new AcadSession(new StringReader("NETLOAD " + Plugin + "\nNEW\nCoordinateSystemReporter\n"), new StringWriter());
            session.Run();
            Assert.Null(session.LastError);
            // Last takes the most recently opened window with that title, in case an earlier one
            // is still listed.
            palette = Application.OpenForms.Cast<Form>().Last(f => f.Text == "Coordinate System Reporter");
            Assert.True(palette.Visible);
            return palette.Controls.OfType<UC_CSRMain>().Single();
        }

        private static void RunClick(UC_CSRMain uc, string folder)
        {
            // Sets the private folder box directly, then invokes the private Run handler with the
            // control as sender, as a click would.
            ModalDriver.Field<TextBox>(uc, "textBoxFolderPath").Text = folder;
            ModalDriver.Call(uc, "buttonRun_Click", uc, EventArgs.Empty);
        }

        [Fact]
        public void Browse_StartsAtTheProjectsFolderAndPutsTheChosenFolderInTheBox()
        {
            var uc = Start();
            // Set after Start and cleared in finally so that only this click sees it. Answering OK
            // without picking leaves the box showing the folder the dialog opened on, which the
            // assert then compares with dir.
            Environment.SetEnvironmentVariable("PELTELIN2023.C3D.PROJECTS", dir);
            try
            {
                // The folder dialog is answered with OK on the folder it starts in.
                using (new ModalDriver().On<Form>(f => f.DialogResult = DialogResult.OK))
                    ModalDriver.Call(uc, "buttonBrowse_Click", uc, EventArgs.Empty);
            }
            finally { Environment.SetEnvironmentVariable("PELTELIN2023.C3D.PROJECTS", null); }
            Assert.Equal(dir, ModalDriver.Field<TextBox>(uc, "textBoxFolderPath").Text);
        }

        [Fact]
        public void Run_ReadsTheCoordinateSystemOfEveryDrawingInTheFolderTree()
        {
            var uc = Start();
            using (var driver = new ModalDriver())
            {
                // The ModalDriver scope catches any message box; none is expected.
                RunClick(uc, dir);
                Assert.Empty(driver.Messages);
            }
            // Sorted because the search order isn't fixed; finding b.dwg shows that the sub folder
            // is searched.
            Assert.Equal(new[] { "a.dwg:FL83-EF", "b.dwg:UTM83-17" },
                         uc.dwgFiles.Select(f => f.FileName + ":" + f.CoordinateSystem).OrderBy(x => x));
            var grid = ModalDriver.Field<DataGridView>(uc, "dataGridViewDrawings");
            // The grid's data source is a list of DWGFile with one entry per drawing.
            Assert.Equal(2, ((List<DWGFile>)grid.DataSource).Count);
        }

        [Fact]
        public void Run_ReportsADrawingThatWillNotReadAndGoesOn()
        {
            // A .dwg file holding plain text, which cannot be opened as a drawing.
            File.WriteAllText(Path.Combine(dir, "broken.dwg"), "not a drawing");
            var uc = Start();
            using (var driver = new ModalDriver())
            {
                RunClick(uc, dir);
                Assert.Single(driver.Messages);
                // One message names the bad file, and both good drawings are still collected, so
                // the run carries on past the failure.
                Assert.StartsWith("Error searching for .dwg files: " + Path.Combine(dir, "broken.dwg"), driver.Messages[0]);
            }
            Assert.Equal(2, uc.dwgFiles.Count);
        }

        [Fact]
        public void Run_OnAMissingFolder_ReportsAndLeavesTheGridAlone()
        {
            var uc = Start();
            using (var driver = new ModalDriver())
            {
                // A folder that does not exist gives the same message prefix, and dwgFiles stays
                // null, so the list is never assigned.
                RunClick(uc, Path.Combine(dir, "missing"));
                Assert.Single(driver.Messages);
                Assert.StartsWith("Error searching for .dwg files: ", driver.Messages[0]);
            }
            Assert.Null(uc.dwgFiles);
        }

        [Fact]
        public void Export_WritesOneRowPerDrawingUnderTheHeaders()
        {
            var uc = Start();
            // Run comes first so that dwgFiles holds both drawings; GenerateExcelFile is then
            // called directly with the path a save dialog would give.
            using (new ModalDriver()) RunClick(uc, dir);
            string xlsx = Path.Combine(dir, "CoordinateReport.xlsx");
            // The method behind Export once its save dialog has given the path.
            ModalDriver.Call(uc, "GenerateExcelFile", xlsx);

            using (var p = new ExcelPackage(new FileInfo(xlsx)))
            {
                var ws = p.Workbook.Worksheets["Coordinates"];
                Assert.Equal(new object[] { "Filepath", "Filename", "CoordinateSystem" }, new[] { ws.Cells["A1"].Value, ws.Cells["B1"].Value, ws.Cells["C1"].Value });
                // Rows 2 and 3 are read as filename:code and sorted, since row order follows the
                // search; an empty A4 means there are exactly two data rows.
                var rows = Enumerable.Range(2, 2).Select(r => ws.Cells["B" + r].Value + ":" + ws.Cells["C" + r].Value).OrderBy(x => x);
                Assert.Equal(new[] { "a.dwg:FL83-EF", "b.dwg:UTM83-17" }, rows);
                Assert.Null(ws.Cells["A4"].Value);
            }
        }

        /// <summary>acad.exe itself, as the README starts it (with this DLL loaded too, to list the open windows): the
        /// palette's resources name another version of a library than the one the plug-in ships beside it.</summary>
        [Fact]
        public void CoordinateSystemReporter_InTheHostProgram_OpensThePalette()
        {
            // Five levels up from the test's output folder, the base the acad.exe path below is
            // built on.
            string root = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../../.."));
            // acad.exe gets both DLLs and NEW as arguments; stdin and stdout are redirected so
            // that commands can be typed and output read.
            var info = new System.Diagnostics.ProcessStartInfo("mono", "\"" + root + "/stubs/acad/bin/Debug/net48/acad.exe\" \"NETLOAD " + Plugin +
                "\" \"NETLOAD " + typeof(CoordinateSystemReporterTests).Assembly.Location + "\" NEW") { UseShellExecute = false, RedirectStandardInput = true, RedirectStandardOutput = true };
            using (var p = System.Diagnostics.Process.Start(info))
            {
                // Closing stdin after QUIT ends the input, and ReadToEnd waits until the process
                // stops writing, so the assert sees all the output, including ListWindows' line.
                p.StandardInput.Write("CoordinateSystemReporter\nListWindows\nQUIT\n");
                p.StandardInput.Close();
                Assert.Contains("Windows: Coordinate System Reporter", p.StandardOutput.ReadToEnd());
            }
        }

        /// <summary>A command of this DLL for the run in acad.exe: prints the titles of the windows shown.</summary>
        [Autodesk.AutoCAD.Runtime.CommandMethod("ListWindows")]
        public static void ListWindows() => Console.WriteLine("Windows: " + string.Join(", ", Application.OpenForms.Cast<Form>().Where(f => f.Visible).Select(f => f.Text)));
    }
}
