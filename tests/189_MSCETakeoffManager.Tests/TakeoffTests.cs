using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using Bentley.DgnPlatformNET.DgnEC;
using Bentley.DgnPlatformNET.Elements;
using Bentley.MstnPlatformNET;
using Microsoft.Win32;
using Ustation;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace MSCETakeoffManager.Tests
{
    /// <summary>The take-off key-ins typed into ustation.exe's dispatch on a workset made for each test: a line (100
    /// master units) and a shape carrying item types with pay item numbers, the catalog AECMERGE.xml and the summary
    /// report definitions in the asset manager folder, the project's own pay items in the workset's _meta_info.</summary>
    public class TakeoffTests : IDisposable
    {
        private static readonly string Worksets = Path.Combine(Path.GetTempPath(), "takeoff-ws-" + Guid.NewGuid().ToString("N")) + "/";
        private readonly string assets = Path.Combine(Path.GetTempPath(), "takeoff-am-" + Guid.NewGuid().ToString("N"));
        private static string AddIn => Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "MSCETakeoffManager.dll");

        static TakeoffTests()
        {
            // The worksets folder of the project pay-item paths, read once from the registry.
            using (RegistryKey key = Registry.LocalMachine.CreateSubKey(@"SOFTWARE\PELTELIN\PELTELIN_CONNECT_2026"))
                key.SetValue("PELTELIN_WORKSETS_2026", Worksets);
        }

        public TakeoffTests()
        {
            Directory.CreateDirectory(assets);
            Directory.CreateDirectory(Path.Combine(Worksets, "PELTELIN", "Proj1", "_meta_info"));
            File.WriteAllText(Path.Combine(assets, "AECMERGE.xml"), "<PayItemReference>" +
                PayItem("0706  1  1", "PAINTED STRIPE", "LF", "LENGTH=IIF(QTY>0,QTY*QF,ELEMENT_LENGTH*QF)", "<Adhoc Name=\"LENGTH\" Value=\"0\"/><Adhoc Name=\"QF\" Value=\"2\"/>") +
                "</PayItemReference>");
            File.WriteAllText(Path.Combine(Worksets, "PELTELIN", "Proj1", "_meta_info", "ProjectSpecificPayItems.xml"), "<PayItemReference>" +
                PayItem("0999  1  1", "PROJECT AREA", "SY", "AREA=IIF(QTY>0,QTY*QF,ELEMENT_AREA*QF)", "<Adhoc Name=\"AREA\" Value=\"0\"/><Adhoc Name=\"QF\" Value=\"1\"/>") +
                "</PayItemReference>");
            File.WriteAllText(Path.Combine(assets, "SummaryReportDefinitions.xml"),
                "<SummaryReportDefinitions><SummaryReport reportName=\"Striping\" sortOrder=\"1\"><PayItems groupId=\"0706\"><PayItemNumber summarized=\"true\">0706  1  1</PayItemNumber></PayItems>" +
                "<ReportColumns startRow=\"1\" endRow=\"2\"/></SummaryReport></SummaryReportDefinitions>");
            Ustation.Ustation.Reset();
            Ustation.Ustation.Run("define PELTELIN_ASSETMANAGER " + assets,
                "file new \"" + Worksets + "PELTELIN\\Proj1\\design.dgn\"", "place line 0,0 100,0", "place shape 0,10 10,10 10,20 0,20",
                "place line 0,30 5,30");
            // The project's folder is cut from the file's name at the backslash after the worksets folder: the name as
            // the host gives it on Windows.
            Bentley.Host.HostRuntime.ActiveDesign.Path = Worksets + "PELTELIN\\Proj1\\design.dgn";
            Attach("Striping", 0, "0706  1  1", "6");
            Attach("Area", 1, "0999  1  1", "");
            Attach("Unknown", 2, "1234  5  1", "");
            Ustation.Ustation.Run("mdl load \"" + AddIn + "\"");
        }

        public void Dispose()
        {
            Ustation.Ustation.Reset();
            Directory.Delete(assets, true);
            Directory.Delete(Worksets, true);
        }

        private static string PayItem(string id, string description, string units, string method, string adhocs)
        {
            return "<PayItem><PayItemID><ID>" + id + "</ID><Type>1</Type></PayItemID><GroupId>" + id.Substring(0, 4) + "</GroupId><SpecBookVersion/>" +
                   "<PayItemDescription>" + description + "</PayItemDescription><UnitOfMeasure units=\"" + units + "\"/>" +
                   "<ComputeMethod>" + method + "</ComputeMethod><ComputeMethod3D>" + method + "</ComputeMethod3D><ComputeMethodDescription/><Adhocs>" + adhocs + "</Adhocs></PayItem>";
        }

        /// <summary>An item type library of one item type with a PayItemNumber and a Width, attached to the element of that index.</summary>
        private static void Attach(string itemTypeName, int elementIndex, string payItemNumber, string width)
        {
            ItemTypeLibrary library = ItemTypeLibrary.Create(itemTypeName + "Library", Session.Instance.GetActiveDgnFile());
            ItemType itemType = library.AddItemType(itemTypeName);
            itemType.AddProperty("PayItemNumber").DefaultValue = payItemNumber;
            itemType.AddProperty("Width").DefaultValue = width;
            library.Write();
            Element element = Session.Instance.GetActiveDgnModel().GetElements().Skip(elementIndex).First();
            new CustomItemHost(element, false).ApplyCustomItem(itemType);
        }

        /// <summary>Types the key-in; in the form it opens, pushes the button, then reads its grid (rows of cell texts)
        /// and closes it. Returns the rows and the message boxes shown.</summary>
        private static (List<string[]> rows, List<string> messages) Open<T>(string keyin, string button, string grid) where T : Form
        {
            var rows = new List<string[]>();
            using (ModalDriver driver = new ModalDriver().On<T>(f => f.BeginInvoke(new Action(() =>
            {
                ModalDriver.Field<Button>(f, button).PerformClick();
                foreach (DataGridViewRow row in ModalDriver.Field<DataGridView>(f, grid).Rows)
                    rows.Add(row.Cells.Cast<DataGridViewCell>().Select(c => Convert.ToString(c.Value)).ToArray());
                f.Close();
            }))))
            {
                string output = Ustation.Ustation.Run("MSCETakeoffManager " + keyin);
                Assert.DoesNotContain("Key-in failed", output);
                Assert.Single(driver.Forms);
                driver.Forms[0].Dispose();
                return (rows, driver.Messages);
            }
        }

        [Fact]
        public void OpenItemTypeInspector_ListsEachItemTypeInstanceWithItsPayItem()
        {
            var shown = Open<ItemTypeInspectorForm>("OpenItemTypeInspector", "buttonInspect", "dataGridViewItemTypes");

            Assert.Empty(shown.messages);
            // Pay item numbers are ten characters.
            Assert.Equal(new[] { "1|0706  1  1|6", "2|0999  1  1|", "3|1234  5  1|" }, shown.rows.Select(r => r[0] + "|" + r[1] + "|" + r[2]).OrderBy(t => t).ToArray());
        }

        [Fact]
        public void OpenQuantityDataExtractor_ComputesEachPayItemFromTheCatalogsMethod()
        {
            File.Delete(Path.Combine(Worksets, "PELTELIN", "Proj1", "_meta_info", "ProjectSpecificPayItems.xml"));
            var shown = Open<QuantityDataExtractorForm>("OpenQuantityDataExtractor", "buttonExtract", "dataGridViewQuantities");

            Assert.Empty(shown.messages);
            // The line: 100 long, ELEMENT_LENGTH*QF with the catalog's QF of 2. Pay items in no catalog keep no method.
            Assert.Contains(shown.rows, r => r[0] == "1" && r[1] == "0706  1  1" && r[2] == "PAINTED STRIPE" && r[3] == "100" && r[5] == "200" && r[6] == "LF");
            Assert.Contains(shown.rows, r => r[1] == "1234  5  1" && r[5] == "0");
        }

        [Fact]
        public void OpenQuantityDataExtractor_TakesProjectPayItemsAndMeasuresShapes()
        {
            var shown = Open<QuantityDataExtractorForm>("OpenQuantityDataExtractor", "buttonExtract", "dataGridViewQuantities");

            // The 10 x 10 shape: ELEMENT_AREA*QF from the workset's own pay items.
            Assert.Contains(shown.rows, r => r[1] == "0999  1  1" && r[2] == "PROJECT AREA" && r[4] == "100" && r[5] == "100" && r[6] == "SY");
        }

        [Fact]
        public void OpenQuantityDataExtractor_ReportsTheBlankInputOfAMethodThatCannotBeComputed()
        {
            File.WriteAllText(Path.Combine(assets, "AECMERGE.xml"), "<PayItemReference>" +
                PayItem("0706  1  1", "PAINTED STRIPE", "LF", "LENGTH=IIF(QTY>0,QTY*QF,ELEMENT_LENGTH*THICKNESS)", "<Adhoc Name=\"LENGTH\" Value=\"0\"/>") +
                "</PayItemReference>");

            var shown = Open<QuantityDataExtractorForm>("OpenQuantityDataExtractor", "buttonExtract", "dataGridViewQuantities");

            // The line has no Lift, so THICKNESS is blank: the take-off stops and names the element and the blank input.
            string message = Assert.Single(shown.messages);
            Assert.Contains("Pay Item Number: 0706  1  1", message);
            Assert.Contains("ElementID: 1", message);
            Assert.Contains("Thickness property is blank", message);
            Assert.Empty(shown.rows);
        }

        [Fact]
        public void OpenPayItemValidator_FlagsPayItemsInNeitherCatalog()
        {
            var shown = Open<PayItemValidatorForm>("OpenPayItemValidator", "buttonValidate", "dataGridViewPayItems");

            Assert.Equal(new[] { "0706  1  1|Valid", "0999  1  1|Valid", "1234  5  1|Not found" }, shown.rows.Select(r => r[1].Trim() + "|" + r[2]).OrderBy(t => t).ToArray());
        }

        [Fact]
        public void OpenQuantityTakeoffManager_SummarisesTheReportsPayItems()
        {
            var shown = Open<QuantityTakeoffManagerForm>("OpenQuantityTakeoffManager", "buttonCompute", "dataGridViewSummary");

            Assert.Empty(shown.messages);
            // Only the report's pay item; no alignment in the model: "Not Found", stations at zero.
            var row = Assert.Single(shown.rows);
            Assert.Equal(new[] { "0706  1  1", "PAINTED STRIPE", "Not Found", "00+00.00", "00+00.00", "LT/RT", "200", "LF" }, row);
        }

        [Fact]
        public void ConvertDoubleToStationFormat_SplitsHundredsWithAPlusAndAFootMark()
        {
            MethodInfo convert = typeof(ItemTypeInspectorForm).Assembly.GetType("MSCETakeoffManager.QuantityTakeoffManager")
                .GetMethod("ConvertDoubleToStationFormat", BindingFlags.Static | BindingFlags.NonPublic);

            Assert.Equal("12+34.57'", convert.Invoke(null, new object[] { 1234.567 }));
            Assert.Equal("0+05.00'", convert.Invoke(null, new object[] { 5.0 }));
        }
    }
}
