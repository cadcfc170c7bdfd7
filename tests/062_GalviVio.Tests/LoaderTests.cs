/*
 * Runs three of the data loaders on input built for each case: report rows from an in-memory
 * takeoff, and the tabulation definition and pay-item categories from XML files. xUnit makes a new
 * instance per case, so each case has its own GUID-named temporary folder, created in the
 * constructor and deleted with its contents in Dispose. Message boxes the loaders raise are caught
 * by Acad's ModalDriver and read from its Messages list.
 */
using System;
using System.IO;
using System.Linq;
using Acad;
using GalviVio.Data_Classes;
using GalviVio.Data_Loaders;
using Xunit;

namespace GalviVio.Tests
{
    /// <summary>062's loaders: takeoff report rows, the tabulation definition, pay-item categories.</summary>
    public class LoaderTests : IDisposable
    {
        private readonly string dir = Path.Combine(Path.GetTempPath(), "galvivio-loaders-" + Guid.NewGuid().ToString("N"));

        public LoaderTests() => Directory.CreateDirectory(dir);

        public void Dispose() => Directory.Delete(dir, true);

        /// <summary>
        /// Builds one element carrying three pay items with units EA, LF and SY, so each report
        /// type picks out exactly one of them. The station and offset values exercise rounding and
        /// station formatting.
        /// </summary>
        private static QuantityTakeoffData Takeoff()
        {
            var data = new QuantityTakeoffData();
            data.BaselineAlignment.Name = "cl";
            var element = new QuantityTakeoffObjectData { ObjectTypeName = "Line", ObjectName = "curb", StartStation = 1234.5, EndStation = 1300, MinOffset = -12.346, MaxOffset = 3 };
            foreach (var (id, unit, quantity) in new[] { ("A", "EA", 2.6), ("B", "LF", 12.346), ("C", "SY", 7.0) })
                element.PayItemDataList.Add(new PayItemData
                {
                    PayItemId = id, Description = "item " + id, ComputedQuantity = quantity,
                    ComputeMethodData = new PayItemComputeMethodData { UnitOfMeasure = unit }
                });
            data.QuantityTakeoffObjectsList.Add(element);
            return data;
        }

        [Fact]
        public void ReportRows_AreThePayItemsOfTheReportsUnitKind_RoundedToTheUnitsPlaces()
        {
            // Count report: only the EA item A is returned, with 2.6 rounded to 3.0. With the flag
            // true, the alignment and object names come back upper-cased, the stations print as
            // 12+34.50 and 13+00.00, and the minimum offset -12.346 prints as -12.35.
            var count = Assert.Single(QuantityTakeoffReportDataDataLoader.GetQuantityTakeoffReportData(Takeoff(), "Count Takeoff Report", true));
            Assert.Equal(("A", 3.0, "CL", "CURB", "12+34.50", "13+00.00", "-12.35"),
                (count.PayItemId, count.Quantity, count.BaselineAlignment, count.ObjectName, count.StartStation, count.EndStation, count.MinOffset));
            // Linear report: only the LF item B is returned, with 12.346 rounded to 12.35. With
            // the flag false, the alignment name stays "cl".
            var linear = Assert.Single(QuantityTakeoffReportDataDataLoader.GetQuantityTakeoffReportData(Takeoff(), "Linear Takeoff Report", false));
            Assert.Equal(("B", 12.35, "cl"), (linear.PayItemId, linear.Quantity, linear.BaselineAlignment));
        }

        [Fact]
        public void AnUnknownReportType_ShowsTheErrorAndGivesNoRows()
        {
            using (var driver = new ModalDriver())
            {
                // An unrecognized report type yields an empty list rather than throwing, after
                // showing a message box.
                Assert.Empty(QuantityTakeoffReportDataDataLoader.GetQuantityTakeoffReportData(Takeoff(), "Weight Report", false));
                Assert.Contains(driver.Messages, m => m.StartsWith("Unable to load Quantity Takeoff Report Data!"));
            }
        }

        [Fact]
        public void TabulationDefinition_ReadsTheBoxAndItsColumns()
        {
            string file = Path.Combine(dir, "Tabulation_of_QuantitiesSPM.xml");
            File.WriteAllText(file,
                "<Definitions><ComputationSummaryBox description=\"Tabulation\"><SpreadsheetType>Standard</SpreadsheetType>" +
                "<Worksheets baseName=\"Sheet\" startRow=\"5\"/><TabulationColumns start=\"D\" count=\"6\" headerRow=\"3\"/>" +
                "<Columns><Column name=\"Pay Item\" source=\"PayItemId\"/><Column name=\"Description\" source=\"PayItemDescription\"/></Columns>" +
                "</ComputationSummaryBox></Definitions>");
            // Attributes and element text come back as strings, including the start row "5" and
            // the count "6".
            var definition = TabulationOfQuantitiesDefinitionDataLoader.GetTabulationOfQuantitiesDefinitionData(file);
            Assert.Equal(("Tabulation", "Sheet", "5", "D", "6", "3"), (definition.Description, definition.WorksheetBaseName, definition.WorksheetStartRow,
                definition.TabulationColumns.Start, definition.TabulationColumns.Count, definition.TabulationColumns.HeaderRow));
            Assert.Equal(new[] { "Pay Item=PayItemId", "Description=PayItemDescription" }, definition.Columns.Select(c => c.Name + "=" + c.Source).ToArray());
        }

        [Fact]
        public void PayItemCategories_HoldTheCatalogItemsInTheirIdRange()
        {
            // The categories file stands under the local data folder the environment reads from the registry (the
            // working folder when the registry has none).
            string categories = PELTELIN.CADD.Civil3D.Core.PELTELINAutoCADEnvironment.LocalDirectoryReg + "Data/Pay Item Data/FloridaCategories.XML";
            // The data folder may not exist yet, so it is created before the file is written.
            Directory.CreateDirectory(Path.GetDirectoryName(Path.GetFullPath(categories)));
            File.WriteAllText(categories,
                "<categories><category title=\"0100\" description=\"General\" start=\"100\" end=\"199\"/>" +
                "<category title=\"0500\" description=\"Curbs\" start=\"500\" end=\"599\"/></categories>");
            string catalog = Path.Combine(dir, "AECMERGE.xml");
            // Four catalog ids: 0102 1 falls in 100–199, 0520 1 10 and 0570 1 2 fall in 500–599,
            // and 0999 9 falls in no category, so it appears in no list. Each category's PayItemId
            // holds its title.
            File.WriteAllText(catalog, "<PayItems>" + string.Concat(new[] { "0102 1", "0520 1 10", "0570 1 2", "0999 9" }.Select(id =>
                $"<PayItem><PayItemID><ID>{id}</ID></PayItemID><PayItemDescription>item {id}</PayItemDescription><UnitOfMeasure units=\"EA\"/><ComputeMethod>(A,EA,ELEMENT_COUNT*QF)</ComputeMethod></PayItem>")) + "</PayItems>");
            try
            {
                System.Collections.Generic.List<CategoryDisplayData> list;
                using (var driver = new ModalDriver())
                {
                    list = PayItemXmlDataLoader.GetCategorizedPayItems(catalog);
                    // Loading should raise no message box; any that do appear are listed in the
                    // failure text.
                    Assert.True(driver.Messages.Count == 0, string.Join("|", driver.Messages));
                }
                Assert.Equal(new[] { "0100: 0102 1", "0500: 0520 1 10,0570 1 2" },
                    list.Select(c => c.PayItemId + ": " + string.Join(",", c.PayItemsList.Select(p => p.PayItemId))).ToArray());
            }
            finally
            {
                // The categories file lies outside the temporary folder, so it is removed here
                // even when an assertion fails.
                File.Delete(categories);
            }
        }
    }
}
