/*
 * Drives the Summary Tables palette from start to finish. The constructor writes a summary-table
 * definition XML and a one-sheet XLSX template into the templates folder under the local data
 * folder. The test saves a drawing with one sod line and three curb lines on CL, runs the takeoff
 * command through a scripted session, opens the palettes, picks the table and the output folder,
 * and clicks Create Summary Tables. The workbook and CSV left in the output folder are then read
 * back with EPPlus to check where rows land and how they overflow onto a second worksheet. Dispose
 * closes every open form and deletes the two template files and the test folder.
 */
using System;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using Acad;
using Autodesk.AutoCAD.Geometry;
using GalviVio;
using OfficeOpenXml;
using Xunit;
using Environment = PELTELIN.CADD.Civil3D.Core.PELTELINAutoCADEnvironment;

namespace QuantityTakeoffManagerCore.Tests
{
    /// <summary>
    /// The takeoff window's Reports... second page (062's Summary Tables palette): Create Summary Tables writes the
    /// chosen table's workbook (and CSV) from its template and definition under the local data folder.
    /// </summary>
    public class SummaryTablesPaletteTests : IDisposable
    {
        /// <summary>
        /// Temp folder holding the catalog and the drawing; Dispose deletes it, and with it the
        /// output folder.
        /// </summary>
        private readonly TakeoffDrawing data = new TakeoffDrawing();
        private static string Plugin => Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "QuantityTakeoffManagerCore.dll");
        /// <summary>
        /// LocalDirectoryReg is joined with no separator added, so a null registry value makes this
        /// a path relative to the working folder.
        /// </summary>
        private static string Templates => (Environment.LocalDirectoryReg ?? "") + "Data/Templates/XLSX/Summary Reports";
        /// <summary>
        /// Inside the test folder, so deleting the test folder also removes the generated files.
        /// </summary>
        private string Output => Path.Combine(data.Dir, "out");
        /// <summary>
        /// Base name shared by the definition, the template and the output file patterns; the list
        /// entry selected below is expected to be this name with spaces for underscores.
        /// </summary>
        private const string Table = "Summary_of_Curb_and_Traffic_Separators";

        /// <summary>
        /// LogFilePath and ErrorsFound are static, so each test points the log into its own folder
        /// and clears the flag.
        /// </summary>
        public SummaryTablesPaletteTests()
        {
            QuantityTakeoffManager.LogFilePath = Path.Combine(data.Dir, "log", "TakeoffManagerLogFile.txt");
            QuantityTakeoffManager.ErrorsFound = false;
            Directory.CreateDirectory(Templates);
            Directory.CreateDirectory(Output);
            // Rows 5 and 6 of worksheet "Curb" (two a worksheet), further ones on copies "Curb 2", ...
            File.WriteAllText(Path.Combine(Templates, Table + ".xml"),
                "<SummaryTableDefinition><ComputationSummaryBox description=\"Curb\"><SpreadsheetType>Standard</SpreadsheetType>" +
                "<Worksheet1 name=\"Curb\" startRow=\"5\" endRow=\"6\"/><WorksheetNaming name=\"Curb \" startSuffix=\"1\"/>" +
                "<PayItems><PayItem name=\"" + TakeoffDrawing.Curb + "\"/></PayItems><SummaryTableHeader/>" +
                "<Columns><Column name=\"Pay Item\" source=\"PayItemNumber\"/><Column name=\"Begin Station\" source=\"BeginStation\"/>" +
                "<Column name=\"End Station\" source=\"EndStation\"/><Column name=\"Quantity\" source=\"QuantityP\"/></Columns>" +
                "</ComputationSummaryBox></SummaryTableDefinition>");
            // The template has only the "Curb" worksheet, with a title in A1; the test later finds
            // that title in the output, which shows the output is built from this template.
            using (var package = new ExcelPackage())
            {
                package.Workbook.Worksheets.Add("Curb").Cells["A1"].Value = "SUMMARY OF CURB AND TRAFFIC SEPARATORS";
                package.SaveAs(new FileInfo(Path.Combine(Templates, Table + ".xlsx")));
            }
        }

        public void Dispose()
        {
            foreach (var f in Application.OpenForms.OfType<Form>().ToList()) f.Dispose();
            File.Delete(Path.Combine(Templates, Table + ".xml"));
            File.Delete(Path.Combine(Templates, Table + ".xlsx"));
            data.Dispose();
        }

        private static T F<T>(object o, string name) => ModalDriver.Field<T>(o, name);

        [Fact]
        public void CreateSummaryTables_WritesTheTablesPayItemRowsIntoTheWorkbookAndCsv()
        {
            // Four lines on CL, where station equals x: sod 100 to 220, and curbs 300 to 400 (100
            // ft), 500 to 550 (50 ft) and 600 to 620 (20 ft).
            data.Save(
                TakeoffDrawing.Tagged(new Point3d(100, 10, 0), new Point3d(220, 10, 0), "CL", new[] { TakeoffDrawing.Sod }),
                TakeoffDrawing.Tagged(new Point3d(300, 10, 0), new Point3d(400, 10, 0), "CL", new[] { TakeoffDrawing.Curb }),
                TakeoffDrawing.Tagged(new Point3d(500, 10, 0), new Point3d(550, 10, 0), "CL", new[] { TakeoffDrawing.Curb }),
                TakeoffDrawing.Tagged(new Point3d(600, 10, 0), new Point3d(620, 10, 0), "CL", new[] { TakeoffDrawing.Curb }));
            // The driver collects the texts of message boxes shown while it lives; the success
            // message is checked in driver.Messages.
            using (var driver = new ModalDriver())
            {
                var session = new AcadSession(new StringReader(string.Join("\n", "NETLOAD " + Plugin, "OPEN " + data.Drawing, "QuantityTakeoffManagerCore")), new StringWriter());
                session.Run();
                Assert.Null(session.LastError);
                var form = Application.OpenForms.OfType<QuantityTakeoffManagerForm>().Last();
                // The takeoff window's pay-item file box is pointed at the test catalog before
                // Reports... is clicked.
                F<TextBox>(form, "textBoxPayItemFile").Text = data.Catalog;
                ModalDriver.Call(form, "buttonPalettes_Click", form, EventArgs.Empty);
                // Single fails unless exactly one Summary Tables palette sits in a tab page of a
                // visible form.
                var palette = Application.OpenForms.OfType<Form>().Where(f => f.Visible)
                    .SelectMany(f => f.Controls.OfType<TabControl>()).SelectMany(t => t.TabPages.Cast<TabPage>())
                    .SelectMany(p => p.Controls.OfType<SummaryTablesPalette>()).Single();

                // Selects the second entry, the first alignment after the leading one, which is
                // CL.
                F<ComboBox>(palette, "comboBoxBaselineAlignments").SelectedIndex = 1;
                var tables = F<ListBox>(palette, "listBoxSummaryTables");
                tables.SelectedItem = "Summary of Curb and Traffic Separators";
                F<TextBox>(palette, "txtFileOutputDirectory").Text = Output;
                // CSV output is turned on so it can be checked, and opening the output files is
                // turned off so no viewer is started.
                F<CheckBox>(palette, "checkBoxCreateCSVFiles").Checked = true;
                F<CheckBox>(palette, "checkBoxOpenOutputFiles").Checked = false;
                ModalDriver.Call(palette, "btnCreateSummaryTables_Click", palette, EventArgs.Empty);
                Assert.Contains(driver.Messages, m => m.StartsWith("Summary Table File(s) Successfully Created!"));
            }

            // The output name is the table name, a space and a suffix; Single also asserts that
            // exactly one workbook was written.
            var workbook = Assert.Single(Directory.GetFiles(Output, Table + " *.xlsx"));
            using (var package = new ExcelPackage(new FileInfo(workbook)))
            {
                // The three curbs in station order, two a worksheet; the sod is no pay item of this table.
                var first = package.Workbook.Worksheets["Curb"];
                Assert.Equal("SUMMARY OF CURB AND TRAFFIC SEPARATORS", first.Cells["A1"].Text);
                // First curb in row 5: pay item, begin 300, end 400, quantity 100 (length 100
                // times catalog QF 1).
                Assert.Equal(new[] { TakeoffDrawing.Curb, "300", "400", "100" }, new[] { "A5", "B5", "C5", "D5" }.Select(c => first.Cells[c].Text.Trim()).ToArray());
                Assert.Equal("500", first.Cells["B6"].Text);
                var second = package.Workbook.Worksheets["Curb 2"];
                // The third curb overflows rows 5 and 6 of "Curb" onto the copy "Curb 2": begin
                // 600, quantity 620 - 600 = 20.
                Assert.Equal(new[] { "600", "20" }, new[] { "B5", "D5" }.Select(c => second.Cells[c].Text).ToArray());
            }
            var csv = File.ReadAllLines(Assert.Single(Directory.GetFiles(Output, Table + " *.csv")));
            Assert.Equal("Pay Item,Begin Station,End Station,Quantity", csv[0]);
            // A header line plus one line for each of the three curbs; the sod line is not
            // written.
            Assert.Equal(4, csv.Length);
        }
    }
}
