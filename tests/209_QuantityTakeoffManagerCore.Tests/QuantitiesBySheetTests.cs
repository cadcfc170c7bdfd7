using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using Acad;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;
using Autodesk.Civil.DatabaseServices;
using GalviVio.Forms;
using OfficeOpenXml;
using Xunit;
using Entity = Autodesk.AutoCAD.DatabaseServices.Entity;
using Environment = PELTELIN.CADD.Civil3D.Core.PELTELINAutoCADEnvironment;

namespace QuantityTakeoffManagerCore.Tests
{
    /// <summary>
    /// The takeoff window's By Sheet (062's QuantitiesBySheetForm on 064's view frames): a drawing with two sheets
    /// along CL meeting at station 1000, the tabulation definition and workbook template under the local data folder.
    /// </summary>
    public class QuantitiesBySheetTests : IDisposable
    {
        private readonly TakeoffDrawing data = new TakeoffDrawing();
        private static string Plugin => Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "QuantityTakeoffManagerCore.dll");
        // The window reads its templates from <local folder>Data\Templates\XLSX\Summary Reports\ (the working folder when
        // the registry names none).
        private static string Templates => (Environment.LocalDirectoryReg ?? "") + "Data/Templates/XLSX/Summary Reports";
        private string Output => Path.Combine(data.Dir, "out");

        public QuantitiesBySheetTests()
        {
            QuantityTakeoffManager.LogFilePath = Path.Combine(data.Dir, "log", "TakeoffManagerLogFile.txt");
            Directory.CreateDirectory(Templates);
            Directory.CreateDirectory(Output);
            File.WriteAllText(Path.Combine(Templates, "Tabulation_of_QuantitiesSPM.xml"),
                "<Definitions><ComputationSummaryBox description=\"Tabulation\"><SpreadsheetType>Standard</SpreadsheetType>" +
                "<Worksheets baseName=\"Sheet\" startRow=\"3\"/><TabulationColumns start=\"D\" count=\"1\" headerRow=\"2\"/>" +
                "<Columns><Column name=\"A\" source=\"PayItemId\"/><Column name=\"B\" source=\"PayItemDescription\"/><Column name=\"C\" source=\"UnitOfMeasure\"/></Columns>" +
                "</ComputationSummaryBox></Definitions>");
            using (var package = new ExcelPackage())
            {
                package.Workbook.Worksheets.Add("Sheet1").Cells["A1"].Value = "TABULATION OF QUANTITIES";
                package.SaveAs(new FileInfo(Path.Combine(Templates, "Tabulation_of_QuantitiesSPM.xlsx")));
            }
        }

        public void Dispose()
        {
            foreach (var f in Application.OpenForms.OfType<Form>().ToList()) f.Close();
            File.Delete(Path.Combine(Templates, "Tabulation_of_QuantitiesSPM.xml"));
            File.Delete(Path.Combine(Templates, "Tabulation_of_QuantitiesSPM.xlsx"));
            data.Dispose();
        }

        /// <summary>The drawing: CL from (0,0) along +x, sheets C-101 (stations 0-1000) and VF-2 (1000-2000), the elements.</summary>
        private void Save(params Entity[] elements)
        {
            data.Save(elements);
            using (var db = new Database(false, true))
            {
                db.ReadDwgFile(data.Drawing, FileOpenMode.OpenForReadAndAllShare, true, null);
                using (var tr = db.TransactionManager.StartTransaction())
                {
                    var ms = (BlockTableRecord)tr.GetObject(SymbolUtilityServices.GetBlockModelSpaceId(db), OpenMode.ForWrite);
                    var cl = ms.Cast<ObjectId>().First(id => tr.GetObject(id, OpenMode.ForRead) is Alignment a && a.Name == "CL");
                    var group = new ViewFrameGroup { Name = "VFG" };
                    ms.AppendEntity(group);
                    group.AddViewFrame(ms.AppendEntity(new ViewFrame
                    {
                        Name = "VF-1", AlignmentId = cl, StartStation = 0, EndStation = 1000, Sheet = "Layout1 | C-101",
                        Corner1 = new Point2d(0, -100), Corner2 = new Point2d(1050, -100), Corner3 = new Point2d(1050, 100), Corner4 = new Point2d(0, 100)
                    }));
                    group.AddViewFrame(ms.AppendEntity(new ViewFrame
                    {
                        Name = "VF-2", AlignmentId = cl, StartStation = 1000, EndStation = 2000,
                        Corner1 = new Point2d(950, -100), Corner2 = new Point2d(2000, -100), Corner3 = new Point2d(2000, 100), Corner4 = new Point2d(950, 100)
                    }));
                    group.AddMatchLine(ms.AppendEntity(new MatchLine { AlignmentId = cl, Station = 1000, FirstPoint = new Point2d(1000, -80), SecondPoint = new Point2d(1000, 80) }));
                    tr.Commit();
                }
                db.SaveAs(data.Drawing, DwgVersion.Current);
            }
        }

        /// <summary>A sod line on one sheet and a curb line on another; By Sheet on this pay item file, every sheet of the
        /// first group selected, then Calculate: the groups listed and the messages shown.</summary>
        private (string[] groups, List<string> messages) Calculate(string catalog)
        {
            Save(TakeoffDrawing.Tagged(new Point3d(100, 10, 0), new Point3d(220, 10, 0), "CL", new[] { TakeoffDrawing.Sod }),
                TakeoffDrawing.Tagged(new Point3d(1200, 10, 0), new Point3d(1300, 10, 0), "CL", new[] { TakeoffDrawing.Curb }));
            string[] groups = null;
            using (var driver = new ModalDriver())
            {
                // The window's choices are made as it opens; Calculate runs from the window's own message loop (its
                // message boxes are answered there), and the window is closed whatever happens.
                driver.On<QuantitiesBySheetForm>(f => f.BeginInvoke((Action)(() =>
                {
                    try
                    {
                        var list = ModalDriver.Field<ListBox>(f, "listBoxViewFrameGroups");
                        groups = list.Items.Cast<object>().Select(list.GetItemText).ToArray();
                        typeof(QuantitiesBySheetForm).GetField("_fileOutputDirectory", BindingFlags.Instance | BindingFlags.NonPublic).SetValue(f, Output);
                        list.SelectedIndex = 0;
                        ModalDriver.Field<DataGridView>(f, "dataGridViewFrames").SelectAll();
                        ModalDriver.Call(f, "buttonCalculate_Click", f, EventArgs.Empty);
                    }
                    finally
                    {
                        if (!f.IsDisposed && f.Visible) f.Close();
                    }
                })));
                var session = new AcadSession(new StringReader(string.Join("\n", "NETLOAD " + Plugin, "OPEN " + data.Drawing, "QuantityTakeoffManagerCore")), new StringWriter());
                session.Run();
                Assert.Null(session.LastError);
                var form = Application.OpenForms.OfType<QuantityTakeoffManagerForm>().Last();
                ModalDriver.Field<TextBox>(form, "textBoxPayItemFile").Text = catalog;
                ModalDriver.Call(form, "buttonQuantitiesBySheet_Click", form, EventArgs.Empty);
                return (groups, driver.Messages);
            }
        }

        [Fact]
        public void BySheet_TabulatesTheSelectedSheetsPayItemsIntoTheWorkbook()
        {
            var (groups, messages) = Calculate(data.Catalog);
            Assert.Contains(messages, m => m.StartsWith("Tabulation of Quantities Excel File Successfully Created!"));
            Assert.Equal(new[] { "VFG" }, groups);

            var workbook = Assert.Single(Directory.GetFiles(Output, "Tabulation_of_Quantities *.xlsx"));
            using (var package = new ExcelPackage(new FileInfo(workbook)))
            {
                // One sheet a worksheet (count 1), in the order the sheets were taken off: the first worksheet and its
                // copy "Sheet2", each with the template's title.
                var worksheets = package.Workbook.Worksheets.ToList();
                Assert.Equal(2, worksheets.Count);
                Assert.Equal("Sheet2", worksheets[1].Name);
                Assert.All(worksheets, w => Assert.Equal("TABULATION OF QUANTITIES", w.Cells["A1"].Text));
                Assert.Equal(new[] { "C-101", "VF-2" }, worksheets.Select(w => w.Cells["D2"].Text).OrderBy(t => t).ToArray());
                // A row a pay item (curb, then sod) on each worksheet; each sheet's quantities are those of the copies
                // clipped to it: the sod lies on C-101, the curb on VF-2.
                var first = worksheets.Single(w => w.Cells["D2"].Text == "C-101");
                var second = worksheets.Single(w => w.Cells["D2"].Text == "VF-2");
                Assert.Equal(new[] { TakeoffDrawing.Curb, "CONCRETE CURB", "LF", "" }, new[] { "A3", "B3", "C3", "D3" }.Select(c => first.Cells[c].Text).ToArray());
                Assert.Equal(new[] { TakeoffDrawing.Sod, "PERFORMANCE TURF, SOD", "SY", "240" }, new[] { "A4", "B4", "C4", "D4" }.Select(c => first.Cells[c].Text).ToArray());
                Assert.Equal(new[] { "100", "" }, new[] { "D3", "D4" }.Select(c => second.Cells[c].Text).ToArray());
            }
        }

        [Fact]
        public void BySheet_WhenThePayItemFileCannotBeLoaded_StopsAndWritesNoWorkbook()
        {
            var (_, messages) = Calculate(Path.Combine(data.Dir, "missing.xml"));
            Assert.Single(messages, m => m.StartsWith("Unable to load Pay Item data!"));
            Assert.DoesNotContain(messages, m => m.StartsWith("Tabulation of Quantities Excel File Successfully Created!"));
            Assert.Empty(Directory.GetFiles(Output, "*.xlsx"));
        }
    }
}
