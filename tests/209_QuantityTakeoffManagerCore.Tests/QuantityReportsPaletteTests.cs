using System;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using Acad;
using Autodesk.AutoCAD.Geometry;
using GalviVio;
using Microsoft.Reporting.WinForms;
using Xunit;
using Environment = PELTELIN.CADD.Civil3D.Core.PELTELINAutoCADEnvironment;

namespace QuantityTakeoffManagerCore.Tests
{
    /// <summary>
    /// The takeoff window's Reports... (062's Quantity Reports palette in its palette set): Compute Takeoff on the
    /// baseline alignment's station range opens the takeoff report, whose Create Trnsport File writes the pay items;
    /// Select Pay Items narrows the takeoff to the checked pay items.
    /// </summary>
    public class QuantityReportsPaletteTests : IDisposable
    {
        private readonly TakeoffDrawing data = new TakeoffDrawing();
        private static string Plugin => Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "QuantityTakeoffManagerCore.dll");
        // The pay-item categories the selection palette groups by, under the local data folder (the working folder
        // when the registry names none).
        private static string Categories => (Environment.LocalDirectoryReg ?? "") + "Data/Pay Item Data/FloridaCategories.XML";

        public QuantityReportsPaletteTests()
        {
            QuantityTakeoffManager.LogFilePath = Path.Combine(data.Dir, "log", "TakeoffManagerLogFile.txt");
            QuantityTakeoffManager.ErrorsFound = false;
            data.Save(
                TakeoffDrawing.Tagged(new Point3d(100, 10, 0), new Point3d(220, 10, 0), "CL", new[] { TakeoffDrawing.Sod }),
                TakeoffDrawing.Tagged(new Point3d(1500, 10, 0), new Point3d(1600, 10, 0), "CL", new[] { TakeoffDrawing.Curb }),
                TakeoffDrawing.Tagged(new Point3d(100, 510, 0), new Point3d(150, 510, 0), "SR", new[] { TakeoffDrawing.Sod }));
        }

        public void Dispose()
        {
            foreach (var f in Application.OpenForms.OfType<Form>().ToList()) f.Dispose();
            data.Dispose();
        }

        private static T F<T>(object o, string name) => ModalDriver.Field<T>(o, name);

        /// <summary>The command's window on the drawing and catalog, then Reports...: the palette on CL.</summary>
        private static QuantityReportsPalette OpenPalette(TakeoffDrawing data)
        {
            var session = new AcadSession(new StringReader(string.Join("\n", "NETLOAD " + Plugin, "OPEN " + data.Drawing, "QuantityTakeoffManagerCore")), new StringWriter());
            session.Run();
            Assert.Null(session.LastError);
            var form = Application.OpenForms.OfType<QuantityTakeoffManagerForm>().Last();
            F<TextBox>(form, "textBoxPayItemFile").Text = data.Catalog;
            ModalDriver.Call(form, "buttonPalettes_Click", form, EventArgs.Empty);
            // The palette set's window: a tab a palette.
            var palette = Application.OpenForms.OfType<Form>().Where(f => f.Visible)
                .SelectMany(f => f.Controls.OfType<TabControl>()).SelectMany(t => t.TabPages.Cast<TabPage>())
                .SelectMany(p => p.Controls.OfType<QuantityReportsPalette>()).Single();
            var alignments = F<ComboBox>(palette, "comboBoxBaselineAlignments");
            Assert.Equal(new[] { "<None>", "CL", "SR" }, alignments.Items.Cast<object>().Select(alignments.GetItemText).ToArray());
            alignments.SelectedIndex = 1;
            return palette;
        }

        [Fact]
        public void ComputeTakeoff_ReportsThePayItemsInTheStationRange_AndCreateTrnsportFileWritesThem()
        {
            string trnsportFile = Path.Combine(data.Dir, "trnsport.csv");
            using (var driver = new ModalDriver())
            {
                var palette = OpenPalette(data);
                Assert.Equal("20+00.00", F<TextBox>(palette, "txtEndingStation").Text);
                F<TextBox>(palette, "txtEndingStation").Text = "10+00.00'";
                ModalDriver.Call(palette, "btnComputeTakeoff_Click", palette, EventArgs.Empty);
                // The catalog made for the test is no default one: the legacy warning is answered OK.
                Assert.StartsWith("Warning: You are about to run the Quantity Takeoff Manager against a legacy pay item data source.", driver.Messages.Single());

                var report = Application.OpenForms.OfType<ReportViewerForm>().Single();
                var viewer = F<ReportViewer>(report, "reportViewer");
                Assert.Equal("", viewer.ErrorMessage);
                Assert.Equal("Area Takeoff Report", F<ComboBox>(report, "comboBoxReportType").Text);
                // The sod on CL before station 10+00 (120 ft long, two square yards a foot); the curb beyond the range
                // and the sod on SR are left out.
                var row = Assert.Single(viewer.Grid.Rows.Cast<DataGridViewRow>());
                Assert.Equal(TakeoffDrawing.Sod, ((string)row.Cells["PayItemId"].Value).Trim());
                Assert.Equal(240.0, Convert.ToDouble(row.Cells["Quantity"].Value));

                driver.On<TrnsportExportForm>(f => f.BeginInvoke((Action)(() =>
                {
                    try
                    {
                        F<TextBox>(f, "textBoxOutputFile").Text = trnsportFile;
                        ModalDriver.Call(f, "buttonCreate_Click", f, EventArgs.Empty);
                    }
                    finally
                    {
                        if (!f.IsDisposed && f.Visible) f.Close();
                    }
                })));
                ModalDriver.Call(report, "btnCreateTrnsportFile_Click", report, EventArgs.Empty);
                Assert.StartsWith("Trnsport File Successfully Created!", driver.Messages.Last());
            }
            Assert.Equal(new[] { TakeoffDrawing.Sod + ",240,SY,\"PERFORMANCE TURF, SOD\"" }, File.ReadAllLines(trnsportFile));
        }

        [Fact]
        public void SelectPayItems_KeepsOnlyTheCheckedPayItems()
        {
            Directory.CreateDirectory(Path.GetDirectoryName(Categories));
            File.WriteAllText(Categories, "<categories><category title=\"0500\" description=\"BASE AND SURFACE\" start=\"500\" end=\"599\"/></categories>");
            try
            {
                using (var driver = new ModalDriver())
                {
                    var palette = OpenPalette(data);
                    ModalDriver.Call(palette, "btnSelectPayItems_Click", palette, EventArgs.Empty);
                    var tree = palette.PayItemPalette.Controls.OfType<TreeView>().Single();
                    var category = tree.Nodes.Cast<TreeNode>().Single();
                    Assert.Equal(new[] { TakeoffDrawing.Curb, TakeoffDrawing.Sod }, category.Nodes.Cast<TreeNode>().Select(n => (string)n.Tag).OrderBy(t => t).ToArray());
                    category.Nodes.Cast<TreeNode>().Single(n => (string)n.Tag == TakeoffDrawing.Curb).Checked = true;

                    ModalDriver.Call(palette, "btnComputeTakeoff_Click", palette, EventArgs.Empty);
                    var report = Application.OpenForms.OfType<ReportViewerForm>().Single();
                    // Only the curb was checked: the area report is empty, the linear one lists the curb.
                    var viewer = F<ReportViewer>(report, "reportViewer");
                    Assert.Empty(viewer.Grid.Rows.Cast<DataGridViewRow>());
                    F<ComboBox>(report, "comboBoxReportType").Text = "Linear Takeoff Report";
                    var row = Assert.Single(viewer.Grid.Rows.Cast<DataGridViewRow>());
                    Assert.Equal(TakeoffDrawing.Curb, ((string)row.Cells["PayItemId"].Value).Trim());
                    Assert.Equal(100.0, Convert.ToDouble(row.Cells["Quantity"].Value));
                }
            }
            finally
            {
                File.Delete(Categories);
            }
        }
    }
}
