/*
 * Exercises the PELTELIN.CADD.Reports library against fixture files in the test output's Data
 * folder, and writes every result into a fresh temp folder. TestData builds a two-row Guardrail
 * summary PDF. The PDF tests reuse that PDF as input for merging, bookmarking and footers, and
 * read pages back as raw content-stream text. Other classes load XML and workbook definitions,
 * build a Trnsport import from an export plus summary totals, and write, reread and hash a QC
 * report file. Each test makes its own folder, so no test depends on another's output.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text;
using PELTELIN.CADD.Reports;
using PELTELIN.CADD.Reports.Data;
using PELTELIN.CADD.Reports.Xml.Data;
using Xunit;
using SummaryTableData = PELTELIN.CADD.Reports.Core.Report_Data_Classes.SummaryTableData;

namespace PELTELIN.CADD.Reports.Tests
{
    static class TestData
    {
        /// <summary>
        /// Resolves a name under the Data folder beside the test assembly, which is where the
        /// fixture files are expected.
        /// </summary>
        public static string File(string name) => Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Data", name);

        public static string NewTempDir()
        {
            // A GUID in "N" format (32 hex digits, no hyphens) makes each folder name unique, so
            // tests never see each other's files.
            string d = Path.Combine(Path.GetTempPath(), "t068_" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(d);
            return d;
        }

        /// <summary>
        /// Returns the page's raw content stream, not extracted text. PDF literal strings appear
        /// there inside parentheses, which is why assertions search for "(2)" and the like.
        /// Decoding with code page 1252 maps each byte to one character, so the ASCII text stays
        /// searchable.
        /// </summary>
        public static string PageText(string pdf, int page)
        {
            // The reader is closed in finally, so the file is released before later steps merge or
            // stamp it.
            var reader = new iTextSharp.text.pdf.PdfReader(pdf);
            try { return Encoding.GetEncoding(1252).GetString(reader.GetPageContent(page)); }
            finally { reader.Close(); }
        }

        public static int PageCount(string pdf)
        {
            var reader = new iTextSharp.text.pdf.PdfReader(pdf);
            try { return reader.NumberOfPages; }
            finally { reader.Close(); }
        }

        public static string SummaryPdf(string dir, string name, string title)
        {
            // The same definitions file is used twice: once to pick the "Guardrail" definition and
            // again by the PDF writer itself.
            string defs = File("SummaryReports.xml");
            var definition = SummaryReportDefinitionsXmlData.GetSummaryReportDefinition("Guardrail", defs);
            // The quantities are chosen to show unit rounding: 12.456 in LF and 2.4 in EA.
            var rows = new List<SummaryTableData>
            {
                new SummaryTableData { PayItemNumber = "0536  1 1", PayItemDescription = "GUARDRAIL", UnitOfMeasure = "LF", QuantityP = 12.456 },
                new SummaryTableData { PayItemNumber = "0536 85 24", PayItemDescription = "GUARDRAIL END", UnitOfMeasure = "EA", QuantityP = 2.4 },
            };
            string pdf = Path.Combine(dir, name);
            PDFUtilities.CreatePdfSummaryReport(title, definition, rows, defs, pdf);
            return pdf;
        }
    }

    public class PdfUtilitiesTests
    {
        [Fact]
        public void CreatePdfSummaryReport_WritesALedgerTableWithUnitRounding()
        {
            // Builds one Guardrail summary in a new folder; its title must then appear in the page
            // text.
            string pdf = TestData.SummaryPdf(TestData.NewTempDir(), "summary.pdf", "SUMMARY OF GUARDRAIL");

            var reader = new iTextSharp.text.pdf.PdfReader(pdf);
            var size = reader.GetPageSize(1);
            reader.Close();
            // 1224 points is 17 inches at the PDF default of 72 points per inch, so this checks
            // the sheet width.
            Assert.Equal(1224f, size.Width);
            string text = TestData.PageText(pdf, 1);
            Assert.Contains("SUMMARY OF GUARDRAIL", text);
            // LF keeps 12.456 as written, while EA turns 2.4 into the whole number 2. The
            // parentheses make "(2)" match only a string that is exactly "2".
            Assert.Contains("(12.456)", text);
            Assert.Contains("(2)", text);
            Assert.Contains("(...)", text);
            // A column named in the definitions but not included must not reach the header.
            Assert.DoesNotContain("Design Notes", text);
        }

        [Fact]
        public void MergePdfFilesWithBookmarks_BookmarksSignatureAndEachFile()
        {
            string dir = TestData.NewTempDir();
            // Builds three one-page reports: a signature page plus two that are merged behind it.
            string sig = TestData.SummaryPdf(dir, "signature.pdf", "SIGNATURE");
            string a = TestData.SummaryPdf(dir, "a.pdf", "REPORT A");
            string b = TestData.SummaryPdf(dir, "b.pdf", "REPORT B");
            string output = Path.Combine(dir, "merged.pdf");

            // The signature file is passed apart from the list and is expected first in the
            // output.
            PDFUtilities.MergePdfFilesWithBookmarks(new List<string> { a, b }, output, sig);

            var reader = new iTextSharp.text.pdf.PdfReader(output);
            var marks = iTextSharp.text.pdf.SimpleBookmark.GetBookmark(reader);
            reader.Close();
            // After a fixed "Signature Page" entry, the bookmark titles are the full input paths
            // with ".pdf" removed.
            Assert.Equal(new[] { "Signature Page", a.Replace(".pdf", ""), b.Replace(".pdf", "") }, marks.Select(m => (string)m["Title"]));
            // The "Page" entry begins with the page number. The signature is page 1 and a is page
            // 2, so b's bookmark points to page 3.
            Assert.StartsWith("3 ", (string)marks[2]["Page"]);
            Assert.Contains("SIGNATURE", TestData.PageText(output, 1));
        }

        [Fact]
        public void CreateProjectPDF_MergesInOrder_AndFooterNumbersPages()
        {
            string dir = TestData.NewTempDir();
            string a = TestData.SummaryPdf(dir, "a.pdf", "REPORT A");
            string b = TestData.SummaryPdf(dir, "b.pdf", "REPORT B");
            string merged = Path.Combine(dir, "project.pdf");
            string footed = Path.Combine(dir, "footed.pdf");

            // The inputs are given b before a, to show that list order, not name order, sets the
            // page order.
            PDFUtilities.CreateProjectPDF(new List<string> { b, a }, merged);
            // The footer pass reads the merged file and writes a separate output, which is the one
            // checked.
            PDFUtilities.AddPageFoooter(merged, footed);

            Assert.Equal(2, TestData.PageCount(footed));
            Assert.Contains("REPORT B", TestData.PageText(footed, 1));
            // Each page is numbered against the total, so the second of two pages reads "Page 2 of
            // 2".
            Assert.Contains("Page 2 of 2", TestData.PageText(footed, 2));
        }

        [Fact]
        public void MergePdfFiles_MissingInput_Throws()
        {
            string dir = TestData.NewTempDir();
            // ThrowsAny accepts any IOException subtype, such as FileNotFoundException, for an
            // input path that was never created.
            Assert.ThrowsAny<IOException>(() => PDFUtilities.MergePdfFiles(new List<string> { Path.Combine(dir, "none.pdf") }, Path.Combine(dir, "out.pdf")));
        }
    }

    public class DefinitionLoaderTests
    {
        [Fact]
        public void SummaryTableDefinitions_AreReadFromXmlAndWorkbook()
        {
            var basic = SummaryTableDefinitionXmlData.GetSummaryTableDefinitionData(TestData.File("SummaryTable.xml"));
            // The plain XML loader yields three pay item ids from SummaryTable.xml.
            Assert.Equal(3, basic.PayItemIdsList.Count);

            // The expanded loader also opens the workbook. Its ids are compared in order, and its
            // second worksheet name is read as well.
            var expanded = ExpandedSummaryTableDefinitionData.GetExpandedSummaryTableDefinitionData(TestData.File("SummaryTable.xml"), TestData.File("SummaryTable.xlsx"));
            Assert.Equal(new[] { "0536  1 1", "0536 85 24", "0536 73" }, expanded.PayItemIdsList);
            Assert.Equal("Tabulation", expanded.WorksheetName2);
        }

        [Fact]
        public void MasterAndConnectDefinitions_AreRead()
        {
            var master = SummaryTableMasterDefinitionData.GetSummaryTableMasterDefinition(TestData.File("SummaryTableMaster.xml"));
            // EndRow is kept as a string, not a number.
            Assert.Equal("60", master.EndRow);
            Assert.Equal(new[] { "A", "E" }, master.Columns.Select(c => c.DataColumn));

            var connect = ConnectTableDefinitionDataLoader.GetConnectTableDefinitionData(TestData.File("ConnectTableDefinition.xml"));
            Assert.Equal("Guardrail", connect.ReportName);
            // Index 1 is the second column entry of the connect table definition.
            Assert.Equal("Plan quantity", connect.ConnectTableColumnDataList[1].Description);
        }

        [Fact]
        public void SummaryReportDefinitions_AreReadAndRoundTrip()
        {
            string defs = TestData.File("SummaryReports.xml");
            var all = SummaryReportDefinitionsXmlData.GetSummaryReportDefinitions(defs);
            Assert.Equal(2, all.ReportDefinitions.Count);
            // The header definition is loaded separately and attached before serializing, so the
            // round trip covers it too.
            all.ReportHeaderDefinition = SummaryReportDefinitionsXmlData.GetSummaryReportHeaderDefinition(defs);

            string output = Path.Combine(TestData.NewTempDir(), "defs.xml");
            SummaryReportDefinitionsXmlData.SerializeSummaryReportDefinitions(all, output);
            // Reading back the written file must keep the second report's name and all eight
            // header cells.
            var read = SummaryReportDefinitionsXmlData.DeserializeSummaryReportDefinitions(output);
            Assert.Equal("Signing", read.ReportDefinitions[1].ReportName);
            Assert.Equal(8, read.ReportHeaderDefinition.HeaderCells.Count);
        }

        [Fact]
        public void SummaryReportsMaster_IsReadFromTheDataShippedBesideTheLibrary()
        {
            // No path is given, so the three definitions must come from the data deployed beside
            // the library, in this order.
            var data = SummaryReportsDefinitionData.GetSummaryReportDefinitions();
            Assert.Equal(new[] { "Guardrail", "Signing", "Pavement Marking" }, data.SummaryReportDefinitions.Select(d => d.Name));
        }
    }

    public class TrnsportXmlTests
    {
        [Fact]
        public void ImportXml_IsBuiltFromExportAndSummaryTotals()
        {
            // The export supplies the project data; the summary rows supply pay items and their
            // totals as strings.
            var export = TrnsportExportXmlData.DeserializeTrnsportExportXML(TestData.File("TrnsportExport.xml"));
            var rows = new List<SummaryTableData>
            {
                new SummaryTableData { PayItemNumber = "0700  1 11", UnitOfMeasure = "EA", TotalQuantityP = "3.6", GroupId = "2" },
                new SummaryTableData { PayItemNumber = "0536  1 1", UnitOfMeasure = "LF", TotalQuantityP = "120.456", GroupId = "1" },
            };

            var import = TrnsportImportXmlData.LoadTrnsportImportXMLData(export, rows);
            string output = Path.Combine(TestData.NewTempDir(), "import.xml");
            TrnsportImportXmlData.SerializeTrnsportImportXML(import, output);

            // The rows are given out of order, but the import lists its pay items by ascending id.
            Assert.Equal(new[] { "0536  1 1", "0700  1 11" }, import.PayItem.Select(p => p.PayItemId.Id));
            // 120.456 in LF becomes "120.46", rounded to two decimal places, while 3.6 in EA
            // becomes "4", a whole count.
            Assert.Equal("120.46", import.PayItem[0].Cost.Quantity);
            Assert.Equal("4", import.PayItem[1].Cost.Quantity);
            // The project number from the export must reach the serialized file.
            Assert.Contains("12345-1-52-01", File.ReadAllText(output));
        }
    }

    public class QCReportFileDataTests
    {
        static QCReportFileData Report()
        {
            // Each QCReportItem field is a full labelled line such as "QC Status: Passed", the
            // same text the reread checks.
            var item = new QCReportItem("Filename: PLANRD01.dgn", "QC Status: Passed", "Compliance: 100%", "Rule: PLANRD", "Last Modified by: jo", "Last Modified date: 1/2/2026", "SHA Hashcode: AB-CD");
            // Exceptions are keyed by name, and the first item's "Level" entry must survive the
            // round trip.
            item.ExceptionList.Add("Level", new ExceptionEntry { NumEntries = 2, Description = "Bad level" });
            return new QCReportFileData
            {
                StatusHeader = "PELTELIN QCInspector Status Report",
                ReportDate = "Report Date: 1/3/2026",
                ReportUser = "Report Run By: jo",
                QCItems = new List<QCReportItem> { item, new QCReportItem("Filename: PLANRD02.dgn", "QC Status: Failed", "Compliance: 50%", "Rule: PLANRD", "Last Modified by: al", "Last Modified date: 1/2/2026", "SHA Hashcode: EF") },
            };
        }

        [Fact]
        public void WriteThenRead_KeepsItemsAndTheStoredHashMatches()
        {
            string path = Path.Combine(TestData.NewTempDir(), "QCReport.txt");
            // Writing reports success as true rather than throwing.
            Assert.True(Report().WriteQCReportFile(path));

            var read = new QCReportFileData();
            Assert.True(read.ReadQCReportFile(path));

            Assert.Equal(2, read.QCItems.Count);
            Assert.Equal("Bad level", read.QCItems[0].ExceptionList["Level"].Description);
            Assert.Equal("QC Status: Failed", read.QCItems[1].QCStatus);
            // The stored hash is read back from the file, separately from the items.
            string stored = read.GetQCReportStoredHashCode(path);
            // The pattern expects twenty two-digit upper-case hex bytes joined by hyphens.
            Assert.Matches("^[0-9A-F]{2}(-[0-9A-F]{2}){19}$", stored);
            // When the file is untouched, a hash recomputed from the items just read equals the
            // stored one.
            Assert.Equal(stored, read.GenerateReportHashCode());
        }

        [Fact]
        public void EditedReport_NoLongerMatchesItsStoredHash()
        {
            string path = Path.Combine(TestData.NewTempDir(), "QCReport.txt");
            Report().WriteQCReportFile(path);
            // One status line is edited after writing, while the stored hash line stays as
            // written.
            File.WriteAllText(path, File.ReadAllText(path).Replace("QC Status: Failed", "QC Status: Passed"));

            var read = new QCReportFileData();
            Assert.True(read.ReadQCReportFile(path));
            Assert.NotEqual(read.GetQCReportStoredHashCode(path), read.GenerateReportHashCode());
        }

        [Fact]
        public void Read_LinesOutOfOrder_OrMissingFile_GivesFalse()
        {
            string dir = TestData.NewTempDir();
            string path = Path.Combine(dir, "QCReport.txt");
            // Three lines with Rule ahead of QC Status, and no other fields, must make the read
            // return false.
            File.WriteAllLines(path, new[] { "Filename: a.dgn", "Rule: x", "QC Status: y" });
            Assert.False(new QCReportFileData().ReadQCReportFile(path));
            // A missing file gives false, not an exception.
            Assert.False(new QCReportFileData().ReadQCReportFile(Path.Combine(dir, "none.txt")));
            // A new report with no items set gives false when written.
            Assert.False(new QCReportFileData().WriteQCReportFile(Path.Combine(dir, "empty.txt")));
        }
    }
}
