/*
 * Tests the Core edition of the reports library with definition XML, a workbook, a Trnsport export
 * and generated PDFs. TestData.Rows feeds SummaryPdf, and the PDF tests then merge, bookmark and
 * foot its one-page Guardrail reports, reading page text from the raw content stream. The
 * definition tests check lookup by name, ten-character pay item padding, header spans and a
 * serialize-deserialize round trip. The Trnsport test adds lump-sum and secondary-unit rows to
 * show how the import picks each quantity and unit.
 */
using System.Text;
using iTextSharp.text.pdf;
using PELTELIN.CADD.Reports.Core.Data_Loaders;
using PELTELIN.CADD.Reports.Core.Report_Data_Classes;
using PELTELIN.CADD.Reports.Core.Utilities;
using PELTELIN.CADD.Reports.Core.XML_Data_Classes;
using Xunit;

namespace PELTELIN.CADD.Reports.Core.Tests
{
    static class TestData
    {
        /// <summary>
        /// Fixture files are expected in a Data folder under the test output directory.
        /// </summary>
        public static string Dir => Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Data");
        public static string File(string name) => Path.Combine(Dir, name);

        public static string NewTempDir()
        {
            // Each call makes a new, uniquely named folder, so outputs never collide.
            string d = Path.Combine(Path.GetTempPath(), "t069_" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(d);
            return d;
        }

        /// <summary>
        /// Returns the undecoded content-stream bytes as Windows-1252 text. The shown strings sit
        /// among PDF operators, so assertions look only for substrings.
        /// </summary>
        public static string PageText(string pdf, int page)
        {
            var reader = new PdfReader(pdf);
            try { return Encoding.GetEncoding(1252).GetString(reader.GetPageContent(page)); }
            finally { reader.Close(); }
        }

        public static int PageCount(string pdf)
        {
            var reader = new PdfReader(pdf);
            try { return reader.NumberOfPages; }
            finally { reader.Close(); }
        }

        /// <summary>
        /// Builds a new list on each call, so no test can change another's rows. Only the first row
        /// sets QuantityF, and it sets it to an empty string.
        /// </summary>
        public static List<SummaryTableData> Rows() => new List<SummaryTableData>
        {
            new SummaryTableData { PayItemNumber = "0536  1 1", PayItemDescription = "GUARDRAIL", UnitOfMeasure = "LF", QuantityP = 12.456, QuantityF = "" },
            new SummaryTableData { PayItemNumber = "0536 85 24", PayItemDescription = "GUARDRAIL END", UnitOfMeasure = "EA", QuantityP = 2.4 },
        };

        public static string SummaryPdf(string dir, string name, string title)
        {
            string defs = File("SummaryReports.xml");
            var definition = SummaryReportDefinitions.GetSummaryReportDefinition("Guardrail", defs);
            string pdf = Path.Combine(dir, name);
            PDFUtilities.CreatePdfSummaryReport(title, definition, Rows(), defs, pdf);
            return pdf;
        }
    }

    public class SummaryReportDefinitionsTests
    {
        [Fact]
        public void Definitions_AreReadAndLookedUpByName()
        {
            string defs = TestData.File("SummaryReports.xml");

            var all = SummaryReportDefinitions.GetSummaryReportDefinitions(defs);
            // The definitions come back in file order.
            Assert.Equal(new[] { "Guardrail", "Signing" }, all.ReportDefinitions.Select(r => r.ReportName));
            // Pay item numbers are padded to ten characters.
            Assert.Equal("0536  1 1 ", all.ReportDefinitions[0].PayItems.PayItemNumbers[0].Number);
            // The second Guardrail pay item number is marked as not summarized.
            Assert.False(all.ReportDefinitions[0].PayItems.PayItemNumbers[1].Summarized);

            var signing = SummaryReportDefinitions.GetSummaryReportDefinition("Signing", defs);
            Assert.Equal("2", signing.PayItems.GroupId);
            // Lookup by name returns the "Signing" definition, with its group id as a string and
            // three columns.
            Assert.Equal(3, signing.ReportColumns.Columns.Count);

            var header = SummaryReportDefinitions.GetSummaryReportHeaderDefinition(defs);
            // Single throws unless exactly one header cell is named "Quantity"; its span of three
            // is kept as a string.
            Assert.Equal("3", header.HeaderCells.Single(h => h.Name == "Quantity").ColumnSpan);
        }

        [Fact]
        public void Definitions_SerializeThenDeserialize_RoundTrips()
        {
            string defs = TestData.File("SummaryReports.xml");
            var all = SummaryReportDefinitions.GetSummaryReportDefinitions(defs);
            // The header is attached before writing, so the round trip includes its eight cells.
            all.ReportHeaderDefinition = SummaryReportDefinitions.GetSummaryReportHeaderDefinition(defs);
            string output = Path.Combine(TestData.NewTempDir(), "out.xml");

            SummaryReportDefinitions.SerializeSummaryReportDefinitions(all, output);
            var read = SummaryReportDefinitions.DeserializeSummaryReportDefinitions(output);

            Assert.Equal(2, read.ReportDefinitions.Count);
            Assert.Equal(8, read.ReportHeaderDefinition.HeaderCells.Count);
            // The Include flags are compared column by column, in order, between the source and
            // the reread copy.
            Assert.Equal(all.ReportDefinitions[0].ReportColumns.Columns.Select(c => c.Include),
                         read.ReportDefinitions[0].ReportColumns.Columns.Select(c => c.Include));
        }

        [Fact]
        public void Deserialize_MissingFile_GivesNull()
        {
            // A missing file yields null rather than an exception.
            Assert.Null(SummaryReportDefinitions.DeserializeSummaryReportDefinitions(Path.Combine(TestData.NewTempDir(), "none.xml")));
        }
    }

    public class PdfUtilitiesTests
    {
        [Fact]
        public void CreatePdfSummaryReport_WritesIncludedColumnsWithUnitRounding()
        {
            string pdf = TestData.SummaryPdf(TestData.NewTempDir(), "summary.pdf", "SUMMARY OF GUARDRAIL");

            string text = TestData.PageText(pdf, 1);
            Assert.Contains("SUMMARY OF GUARDRAIL", text);
            Assert.Contains("GUARDRAIL END", text);
            // LF takes one place more than its two; EA (a count) none.
            Assert.Contains("12.456", text);
            // EA 2.4 shows as "(2)", the exact literal string "2".
            Assert.Contains("(2)", text);
            // Columns left out of the definition are left out of the header.
            Assert.DoesNotContain("Design Notes", text);
            // The header still carries the included "Pay Item No." column.
            Assert.Contains("Pay Item No.", text);
        }

        [Fact]
        public void MergePdfFilesWithBookmarks_PutsSignatureFirstAndBookmarksEachFile()
        {
            string dir = TestData.NewTempDir();
            string sig = TestData.SummaryPdf(dir, "signature.pdf", "SIGNATURE");
            string a = TestData.SummaryPdf(dir, "a.pdf", "REPORT A");
            string b = TestData.SummaryPdf(dir, "b.pdf", "REPORT B");
            string output = Path.Combine(dir, "merged.pdf");

            // The signature path is passed apart from the report list and goes first.
            PDFUtilities.MergePdfFilesWithBookmarks(new List<string> { a, b }, output, sig);

            // There is one page each for the signature, a and b.
            Assert.Equal(3, TestData.PageCount(output));
            Assert.Contains("SIGNATURE", TestData.PageText(output, 1));
            Assert.Contains("REPORT B", TestData.PageText(output, 3));
            var reader = new PdfReader(output);
            var marks = SimpleBookmark.GetBookmark(reader);
            reader.Close();
            Assert.Equal(3, marks.Count);
            // The titles come from the input paths without ".pdf", so b's title ends in "b".
            Assert.EndsWith("b", (string)marks[2]["Title"]);
            // The destination begins with page number 3, which is where b lands.
            Assert.StartsWith("3 ", (string)marks[2]["Page"]);
        }

        [Fact]
        public void CreateProjectPDF_MergesInOrder()
        {
            string dir = TestData.NewTempDir();
            string a = TestData.SummaryPdf(dir, "a.pdf", "REPORT A");
            string b = TestData.SummaryPdf(dir, "b.pdf", "REPORT B");
            string output = Path.Combine(dir, "project.pdf");

            // b is listed first, so page 1 must carry REPORT B.
            PDFUtilities.CreateProjectPDF(new List<string> { b, a }, output);

            Assert.Equal(2, TestData.PageCount(output));
            Assert.Contains("REPORT B", TestData.PageText(output, 1));
            Assert.Contains("REPORT A", TestData.PageText(output, 2));
        }

        [Fact]
        public void AddPageFooter_StampsPageNumbers()
        {
            string dir = TestData.NewTempDir();
            string a = TestData.SummaryPdf(dir, "a.pdf", "REPORT A");
            string b = TestData.SummaryPdf(dir, "b.pdf", "REPORT B");
            string merged = Path.Combine(dir, "merged.pdf");
            // Two one-page reports make a two-page file to stamp.
            PDFUtilities.MergePdfFiles(new List<string> { a, b }, merged);
            string output = Path.Combine(dir, "footed.pdf");

            PDFUtilities.AddPageFooter(merged, output);

            // The last page reads "Page 2 of 2", the current page against the total.
            Assert.Contains("Page 2 of 2", TestData.PageText(output, 2));
        }
    }

    public class SummaryTableDefinitionDataLoaderTests
    {
        [Fact]
        public void GetSummaryTableDefinitionData_ReadsWorksheetPayItemsAndColumns()
        {
            // Reads only the XML definition; no workbook is passed here.
            var data = SummaryTableDefinitionDataLoader.GetSummaryTableDefinitionData(TestData.File("SummaryTable.xml"));

            Assert.Equal("Summary", data.WorksheetName1);
            Assert.Equal(new[] { "0536  1 1", "0536 85 24", "0536 73" }, data.PayItemIdsList);
            // Exactly one column must have Source "Adhoc", or Single throws.
            Assert.Equal("Remarks", data.SummaryTableColumnDataList.Single(c => c.Source == "Adhoc").Adhoc);
        }

        [Fact]
        public void GetExpandedSummaryTableDefinitionData_TakesPayItemIdsFromTheWorkbook()
        {
            // The expanded loader reads the XML and then the workbook, which supplies the ids and
            // their cell locations.
            var data = SummaryTableDefinitionDataLoader.GetExpandedSummaryTableDefinitionData(TestData.File("SummaryTable.xml"), TestData.File("SummaryTable.xlsx"));

            Assert.Equal("Tabulation", data.WorksheetName2);
            Assert.Equal(new[] { "0536  1 1", "0536 85 24", "0536 73" }, data.PayItemIdsList);
            // The second id location points at column E.
            Assert.Equal("E", data.PayItemIdLocationDataList[1].Column);
        }
    }

    public class TrnsportXmlTests
    {
        [Fact]
        public void ImportXml_IsBuiltFromExportAndSummaryTotals()
        {
            var export = TrnsportExportXMLData.DeserializeTrnsportExportXML(TestData.File("TrnsportExport.xml"));
            // The project number is read from the export's Overview.
            Assert.Equal("12345-1-52-01", export.Overview.Number);

            var rows = new List<SummaryTableData>
            {
                new SummaryTableData { PayItemNumber = "0700  1 11", UnitOfMeasure = "EA", TotalQuantityP = "3.6", GroupId = "2" },
                new SummaryTableData { PayItemNumber = "0536  1 1", UnitOfMeasure = "LF", TotalQuantityP = "120.456", GroupId = "1" },
                new SummaryTableData { PayItemNumber = "0101  1", UnitOfMeasure = "LS", TotalQuantityP = "1", GroupId = "1" },
                new SummaryTableData { PayItemNumber = "0570  1 2", UnitOfMeasure = "SY", SecondaryQuantityUnit = "AC", SecondaryQuantityTotal = "0.4567", TotalQuantityP = "100", GroupId = "1" },
            };
            // Four rows across two group ids, given out of id order.
            var import = TrnsportImportXMLData.LoadTrnsportImportXMLData(export, rows);
            string output = Path.Combine(TestData.NewTempDir(), "import.xml");
            TrnsportImportXMLData.SerializeTrnsportImportXML(import, output);

            // Pay items come out sorted by id regardless of row order.
            Assert.Equal(new[] { "0101  1", "0536  1 1", "0570  1 2", "0700  1 11" }, import.PayItem.Select(p => p.PayItemId.Id));
            Assert.Equal("1", import.PayItem[0].Cost.Quantity);
            // The LS row is marked as lump sum and keeps its quantity of 1.
            Assert.Equal("true", import.PayItem[0].LumpSum);
            // 120.456 LF rounds to two places, giving "120.46".
            Assert.Equal("120.46", import.PayItem[1].Cost.Quantity);
            // A secondary unit replaces the primary one and its total.
            Assert.Equal("AC", import.PayItem[2].UnitOfMeasure.Units);
            // 0.4567 rounds to two places, giving 0.46.
            Assert.Equal("0.46", import.PayItem[2].Cost.Quantity);
            // 3.6 EA rounds to the whole count 4.
            Assert.Equal("4", import.PayItem[3].Cost.Quantity);
            // The group ids "1" and "2" give two pay item groups.
            Assert.Equal(2, import.PayItemGroup.Length);
            string xml = File.ReadAllText(output);
            Assert.Contains("SR 20 Resurfacing", xml);
            // The serialized XML carries the export's project name and the "inf" namespace prefix
            // on the project element.
            Assert.Contains("inf:InfrastructureProject", xml);
        }
    }
}
