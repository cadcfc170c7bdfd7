/*
 * Tests the publisher component, fetched by ProgId after a NETLOAD, by feeding it ECSO plot data
 * built in code and checking the PDFs, error records and console output it produces. The
 * constructor points ACAD_PLOTTERS at an empty plotters folder under the work folder. Tests that
 * need the PDF device copy FDOTPDF.pc3 into that folder, and one test leaves it out to get a setup
 * error. Drawing writes a DWG with named paper layouts, and PlotData wraps a drawing and its
 * layouts in the sheet-set, drawing and sheet hierarchy with output paths under "out".
 */
using System;
using System.IO;
using System.Linq;
using Acad;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Interop;
using PELTELIN.CADD.Civil3D.Core;
using Xunit;

namespace PELTELIN.CADD.Civil3D.Tests
{
    /// <summary>The publisher component as the connector reaches it: made by ProgId through the host's application
    /// object once the plug-in is loaded, plotting the listed layouts of each drawing.</summary>
    public class SheetSetPublisherTests : IDisposable
    {
        private readonly WorkFolder work = new WorkFolder();
        private readonly string plotters;
        private static string Plugin => Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "PELTELIN.CADD.Civil3D.dll");

        public SheetSetPublisherTests()
        {
            plotters = Path.Combine(work.Dir, "plotters");
            Directory.CreateDirectory(plotters);
            // This variable is process-wide, so Dispose clears it before the folder is removed.
            Environment.SetEnvironmentVariable("ACAD_PLOTTERS", plotters);
        }

        public void Dispose()
        {
            Environment.SetEnvironmentVariable("ACAD_PLOTTERS", null);
            work.Dispose();
        }

        private static ISheetSetPublisher Publisher()
        {
            // Console output is discarded here and LastError is not checked; only the load
            // matters.
            var session = new AcadSession(new StringReader("NETLOAD " + Plugin), new StringWriter());
            session.Run();
            return (ISheetSetPublisher)new AcadApplication().GetInterfaceObject("PELTELIN.CADD.Civil3D.SheetSetPublisher");
        }

        private string Drawing(string name, params string[] layoutNames)
        {
            string path = Path.Combine(work.Dir, name);
            using (var db = new Database(true, true))
            using (var tr = db.TransactionManager.StartTransaction())
            {
                var bt = (BlockTable)tr.GetObject(db.BlockTableId, OpenMode.ForWrite);
                // Adds one more block for every name after the first, named *Paper_Space0,
                // *Paper_Space1 and so on; three names add two blocks.
                for (int i = 1; i < layoutNames.Length; i++) bt.Add(new BlockTableRecord { Name = "*Paper_Space" + (i - 1) });
                int n = 0;
                foreach (ObjectId id in bt)
                {
                    var btr = (BlockTableRecord)tr.GetObject(id, OpenMode.ForRead);
                    // Model space and non-layout blocks are skipped. Names are handed out in
                    // block-table order, and n indexes layoutNames.
                    if (!btr.IsLayout || btr.Name.Equals(BlockTableRecord.ModelSpace, StringComparison.OrdinalIgnoreCase)) continue;
                    ((Layout)tr.GetObject(btr.LayoutId, OpenMode.ForWrite)).LayoutName = layoutNames[n++];
                }
                // The transaction is committed before SaveAs so the renamed layouts are in the
                // file.
                tr.Commit();
                db.SaveAs(path, DwgVersion.Current);
            }
            return path;
        }

        private ECSO_PlotData PlotData(string drawing, params string[] layouts)
        {
            var file = new ECSO_PlotDrawingFileData(drawing);
            foreach (string layout in layouts)
                file.PlotSheetDataList.Add(new ECSO_PlotSheetData(layout, Path.Combine(work.Dir, "out", layout.Replace(' ', '_')), true));
            var set = new ECSO_PlotSheetSetFileData(Path.Combine(work.Dir, "roadway.dst"));
            set.PlotDrawingFileDataList.Add(file);
            // Device and media names come from PELTELINAutoCADEnvironment, so the plot uses the
            // same settings as the product.
            var data = new ECSO_PlotData(PELTELINAutoCADEnvironment.PlotDeviceName, PELTELINAutoCADEnvironment.MediaName);
            data.PlotSheetSetFileDataList.Add(set);
            return data;
        }

        [Fact]
        public void PlotFiles_PlotsEachListedLayoutToItsPdf()
        {
            // Without this copy the FDOTPDF.pc3 device cannot be found, which is the case tested
            // by PlotFiles_ReportsLayoutsItCannotSetUp.
            File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Plotters", "FDOTPDF.pc3"), Path.Combine(plotters, "FDOTPDF.pc3"));
            Directory.CreateDirectory(Path.Combine(work.Dir, "out"));
            // The drawing has three layouts but only two are listed, so NOTES must produce no PDF.
            string dwg = Drawing("plans.dwg", "1 ROADWAY PLANS", "2 ROADWAY PLANS", "NOTES");

            ECSO_PlotErrorData errors = Publisher().PlotFiles(PlotData(dwg, "1 ROADWAY PLANS", "2 ROADWAY PLANS"), false);

            Assert.Empty(errors.PlotSheetErrorDataList);
            // File names are sorted so the assertion does not depend on plot order.
            Assert.Equal(new[] { "1_ROADWAY_PLANS.pdf", "2_ROADWAY_PLANS.pdf" },
                Directory.GetFiles(Path.Combine(work.Dir, "out")).Select(Path.GetFileName).OrderBy(f => f).ToArray());
            string pdf = File.ReadAllText(Path.Combine(work.Dir, "out", "1_ROADWAY_PLANS.pdf"));
            Assert.StartsWith("%PDF", pdf);
            // The parentheses appear escaped because they sit inside a PDF string literal. The
            // check covers the page's layout name and its media.
            Assert.Contains(@"(PAGE 1 ROADWAY PLANS | ANSI_B_\(11.00_x_17.00_Inches\))", pdf);
            // The drawing is closed again, unsaved.
            Assert.Empty(Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.Cast<object>());
        }

        [Fact]
        public void PlotFiles_ReportsADrawingItCannotOpen_AndPlotsTheNextOne()
        {
            File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Plotters", "FDOTPDF.pc3"), Path.Combine(plotters, "FDOTPDF.pc3"));
            Directory.CreateDirectory(Path.Combine(work.Dir, "out"));
            string missing = Path.Combine(work.Dir, "missing.dwg");
            ECSO_PlotData data = PlotData(missing, "1 ROADWAY PLANS");
            // The drawing list of a second PlotData is appended, so one sheet set holds the
            // missing drawing followed by a real one.
            data.PlotSheetSetFileDataList[0].PlotDrawingFileDataList.AddRange(PlotData(Drawing("plans.dwg", "2 ROADWAY PLANS"), "2 ROADWAY PLANS").PlotSheetSetFileDataList[0].PlotDrawingFileDataList);

            ECSO_PlotErrorData errors = Publisher().PlotFiles(data, false);

            var error = Assert.Single(errors.PlotSheetErrorDataList);
            Assert.Equal("Unable to Open Drawing: " + missing, error.MessageString);
            // The failure on the first drawing does not stop the second from being plotted.
            Assert.True(File.Exists(Path.Combine(work.Dir, "out", "2_ROADWAY_PLANS.pdf")));
        }

        [Fact]
        public void PlotFiles_ReportsLayoutsItCannotSetUp()
        {
            // No pc3 is copied in this test, so the plotters folder is empty.
            string dwg = Drawing("plans.dwg", "1 ROADWAY PLANS");

            ECSO_PlotErrorData errors = Publisher().PlotFiles(PlotData(dwg, "1 ROADWAY PLANS"), false);

            var error = Assert.Single(errors.PlotSheetErrorDataList);
            Assert.Equal("Unable to Validate Plot Layout Settings: 1 ROADWAY PLANS", error.MessageString);
            Assert.Equal(dwg, error.DrawingFilePath);
            // The error names both the drawing and the missing device.
            Assert.Contains("FDOTPDF.pc3", error.ErrorMessage);
        }

        [Fact]
        public void CycleLayouts_MakesEachLayoutCurrent()
        {
            string dwg = Drawing("plans.dwg", "PLAN 1", "PLAN 2");
            var output = new StringWriter();
            // The output writer is kept so the messages that CycleLayouts writes to the console
            // can be read.
            var session = new AcadSession(new StringReader("NETLOAD " + Plugin), output);
            session.Run();
            var publisher = (ISheetSetPublisher)new AcadApplication().GetInterfaceObject("PELTELIN.CADD.Civil3D.SheetSetPublisher");

            publisher.CycleLayouts(dwg);

            Assert.Contains("*** Setting Current Layout to: PLAN 1", output.ToString());
            Assert.Contains("*** Setting Current Layout to: PLAN 2", output.ToString());
            Assert.DoesNotContain("*** ERROR ***", output.ToString());
        }
    }
}
