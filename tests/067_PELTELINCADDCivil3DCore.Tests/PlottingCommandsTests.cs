/*
 * Drives the Core plug-in's plot commands through scripted AcadSession input, with the fixed
 * Windows paths those commands use mapped below a temporary folder per test. The constructor
 * creates that folder and an empty plotters folder, points ACAD_PLOTTERS at it and makes the
 * folder the working directory; Dispose undoes all three. InstallDrawing writes a drawing at the
 * mapped location and copies it to its literal backslash name as well, so that both stream opens
 * and File.Exists find it. Parallel runs are switched off because the working folder and
 * environment are shared by the process.
 */
using System;
using System.IO;
using System.Linq;
using Acad;
using Autodesk.AutoCAD.DatabaseServices;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace PELTELIN.CADD.Civil3D.Core.Tests
{
    /// <summary>The plot commands (mplot, plotLayouts, cycleLayouts) typed into acad.exe's dispatch. The commands name
    /// fixed Windows paths. Under this Mono with MONO_IOMAP=all a stream opens such a path as folders ("C:", "e", ...)
    /// below the working folder while File.Exists looks for the literal name there, so a drawing is installed at both.</summary>
    public class PlottingCommandsTests : IDisposable
    {
        /// <summary>
        /// A Guid in the name gives every test instance its own folder.
        /// </summary>
        private readonly string dir = Path.Combine(Path.GetTempPath(), "c3dcore-" + Guid.NewGuid().ToString("N"));
        private readonly string plotters;
        private readonly string oldCwd = Environment.CurrentDirectory;
        private static string Plugin => Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "PELTELIN.CADD.Civil3D.Core.dll");

        public PlottingCommandsTests()
        {
            Directory.CreateDirectory(dir);
            plotters = Path.Combine(dir, "plotters");
            Directory.CreateDirectory(plotters);
            Environment.SetEnvironmentVariable("ACAD_PLOTTERS", plotters);
            // The working folder is set last, after the folders exist, so that mapped relative
            // paths resolve below dir.
            Environment.CurrentDirectory = dir;
        }

        public void Dispose()
        {
            Environment.CurrentDirectory = oldCwd;
            Environment.SetEnvironmentVariable("ACAD_PLOTTERS", null);
            // The working folder is restored before the recursive delete, so the process is no
            // longer sitting inside the folder being removed.
            Directory.Delete(dir, true);
        }

        /// <summary>A fixed Windows path as the file below the working folder it reads here; its folder is made.</summary>
        private string Local(string windowsPath)
        {
            // For example, C:\Temp\x.dwfx becomes dir/C:/Temp/x.dwfx.
            string path = Path.Combine(dir, windowsPath.Replace('\\', '/'));
            Directory.CreateDirectory(Path.GetDirectoryName(path));
            return path;
        }

        /// <summary>Installs a drawing at a fixed Windows path (see above).</summary>
        private void InstallDrawing(string windowsPath, params string[] layoutNames)
        {
            MakeDrawing(Local(windowsPath), layoutNames);
            // A managed copy would be mapped too, so the literal name is made by cp.
            using (var cp = System.Diagnostics.Process.Start(new System.Diagnostics.ProcessStartInfo("cp")
                { Arguments = "\"" + Local(windowsPath) + "\" \"" + Path.Combine(dir, windowsPath) + "\"", UseShellExecute = false }))
                cp.WaitForExit();
        }

        private void InstallPdfPlotter() =>
            File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Plotters", "FDOTPDF.pc3"), Path.Combine(plotters, "FDOTPDF.pc3"));

        /// <summary>A drawing with a paper space layout for each name (the first on *Paper_Space).</summary>
        private static void MakeDrawing(string path, params string[] layoutNames)
        {
            using (var db = new Database(true, true))
            using (var tr = db.TransactionManager.StartTransaction())
            {
                var bt = (BlockTable)tr.GetObject(db.BlockTableId, OpenMode.ForWrite);
                // The same layout-building scheme as in the publisher tests: one extra paper-space
                // block for each name after the first.
                for (int i = 1; i < layoutNames.Length; i++) bt.Add(new BlockTableRecord { Name = "*Paper_Space" + (i - 1) });
                int n = 0;
                foreach (ObjectId id in bt)
                {
                    var btr = (BlockTableRecord)tr.GetObject(id, OpenMode.ForRead);
                    if (!btr.IsLayout || btr.Name.Equals(BlockTableRecord.ModelSpace, StringComparison.OrdinalIgnoreCase)) continue;
                    ((Layout)tr.GetObject(btr.LayoutId, OpenMode.ForWrite)).LayoutName = layoutNames[n++];
                }
                tr.Commit();
                db.SaveAs(path, DwgVersion.Current);
            }
        }

        private static string Run(params string[] lines)
        {
            var output = new StringWriter();
            var session = new AcadSession(new StringReader(string.Join("\n", lines)), output);
            session.Run();
            // The test fails here if any command in the script ended in an error.
            Assert.Null(session.LastError);
            return output.ToString();
        }

        [Fact]
        public void Mplot_PlotsEveryPaperLayoutAsPagesOfOneDwfx()
        {
            string dwg = Path.Combine(dir, "sheets.dwg");
            MakeDrawing(dwg, "Sheet A", "Sheet B");

            // Only the folder is created here. mplot writes the file at this fixed path itself.
            string plot = Local(@"c:\Temp\test-multi-sheet.dwfx");

            // OPEN makes the drawing current so that mplot plots its paper layouts.
            Run("NETLOAD " + Plugin, "OPEN " + dwg, "mplot");

            Assert.True(File.Exists(plot));
            var lines = File.ReadAllLines(plot);
            // The first line names the device. PAGE lines are sorted so page order does not
            // matter.
            Assert.Equal("PLOT DWFx ePlot (XPS Compatible).pc3", lines[0]);
            Assert.Equal(new[] { "PAGE Sheet A | ANSI_A_(8.50_x_11.00_Inches)", "PAGE Sheet B | ANSI_A_(8.50_x_11.00_Inches)" },
                lines.Where(l => l.StartsWith("PAGE")).OrderBy(l => l).ToArray());
        }

        [Fact]
        public void PlotLayouts_PlotsEachListedLayoutToItsOwnPdf()
        {
            InstallPdfPlotter();
            InstallDrawing(@"C:\e\AutoCAD Projects\222333444455\roadway\PLANRD1.dwg", "1 ROADWAY PLANS", "2 ROADWAY PLANS", "NOTES");

            // The prefix for the output PDFs; the plots are named PLANS1.pdf and PLANS2.pdf.
            string plans = Local(@"C:\e\AutoCAD Projects\222333444455\roadway\eng_data\PLANS");

            // The two empty strings answer the command's two prompts with empty input.
            Run("NETLOAD " + Plugin, "plotLayouts", "", "");

            Assert.StartsWith("%PDF", File.ReadAllText(plans + "1.pdf"));
            Assert.Contains(@"(PAGE 1 ROADWAY PLANS | ANSI_B_\(11.00_x_17.00_Inches\))", File.ReadAllText(plans + "1.pdf"));
            Assert.Contains(@"(PAGE 2 ROADWAY PLANS | ANSI_B_\(11.00_x_17.00_Inches\))", File.ReadAllText(plans + "2.pdf"));
            // The layout the list does not name is skipped.
            Assert.Equal(2, Directory.GetFiles(Path.GetDirectoryName(plans), "*.pdf").Length);
            // The drawing is closed without saving.
            Assert.Empty(Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.Cast<object>());
        }

        [Fact]
        public void PlotLayouts_WithoutThePdfPlotter_ReportsEachSheetAndPlotsNothing()
        {
            InstallDrawing(@"C:\e\AutoCAD Projects\222333444455\roadway\PLANRD1.dwg", "1 ROADWAY PLANS");
            // Only the output folder is prepared, and no plotter is installed.
            Local(@"C:\e\AutoCAD Projects\222333444455\roadway\eng_data\PLANS1");

            string output = Run("NETLOAD " + Plugin, "plotLayouts", "", "");

            Assert.Contains("*** ERROR ***", output);
            Assert.Contains("no plot device FDOTPDF.pc3", output);
            // No PDF may exist at any depth below the test folder.
            Assert.Empty(Directory.GetFiles(dir, "*.pdf", SearchOption.AllDirectories));
        }

        [Fact]
        public void CycleLayouts_MakesEachLayoutCurrentInPaperSpace()
        {
            InstallDrawing(@"C:\e\My Projects\222333444455\roadway\PLANRD1.dwg", "PLAN 1", "PLAN 2");

            string output = Run("NETLOAD " + Plugin, "cycleLayouts", "", "");

            Assert.Contains("*** Setting Current Layout to: PLAN 1", output);
            Assert.Contains("*** Setting Current Layout to: PLAN 2", output);
            // The last layout cycled to remains current, and TILEMODE 0 shows that paper space is
            // active.
            Assert.Contains("*** LayoutManager.Current.CurrentLayout: PLAN 2", output);
            Assert.Contains("*** TILEMODE = 0", output);
            Assert.DoesNotContain("*** ERROR ***", output);
        }
    }
}
