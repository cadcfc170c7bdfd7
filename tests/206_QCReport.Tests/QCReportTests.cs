/*
 * Round-trips a two-item QC report through WriteQCReportFile and ReadQCReportFile, checking that
 * items and their exception entries survive. It also checks that the hash stored in the file
 * equals one regenerated from the read items, and that editing the text breaks that match. The
 * remaining tests cover input that must give false or an empty hash.
 */
using System;
using System.Collections.Generic;
using System.IO;
using Xunit;

namespace QCReport.Tests
{
    public class QCReportFileTests
    {
        static string TempFile(string name)
        {
            // Each call gets its own GUID folder, so tests never share a report file.
            string d = Path.Combine(Path.GetTempPath(), "t206_" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(d);
            return Path.Combine(d, name);
        }

        static QCReportFile Report()
        {
            var item = new QCReportItem("Filename: PLANRD01.dgn", "QC Status: Passed", "Compliance: 100%", "Rule: PLANRD", "Last Modified by: jo", "Last Modified date: 1/2/2026", "SHA Hashcode: AB-CD");
            // Exception entries are keyed by name, so each key can appear only once per item.
            item._ExceptionList.Add("Level", new _ExceptionEntry { numEntries = 2, description = "Bad level" });
            item._ExceptionList.Add("Color", new _ExceptionEntry { numEntries = 1, description = "Bad color" });
            return new QCReportFile
            {
                _StatusHeader = "PELTELIN QCInspector Status Report",
                _ReportDate = "Report Date: 1/3/2026",
                _ReportUser = "Report Run By: jo",
                _QCItems = new List<QCReportItem>
                {
                    item,
                    new QCReportItem("Filename: PLANRD02.dgn", "QC Status: Failed", "Compliance: 50%", "Rule: PLANRD", "Last Modified by: al", "Last Modified date: 1/2/2026", "SHA Hashcode: EF"),
                },
            };
        }

        [Fact]
        public void WriteThenRead_KeepsItemsAndTheStoredHashMatches()
        {
            string path = TempFile("QCReport.txt");
            Assert.True(Report().WriteQCReportFile(path));

            var read = new QCReportFile();
            Assert.True(read.ReadQCReportFile(path));

            Assert.Equal(2, read._QCItems.Count);
            Assert.Equal(2, read._QCItems[0]._ExceptionList["Level"].numEntries);
            Assert.Equal("Bad color", read._QCItems[0]._ExceptionList["Color"].description);
            Assert.Equal("SHA Hashcode: EF", read._QCItems[1]._HashCodeString);
            string stored = read.GetQCReportStoredHashCode(path);
            // Twenty uppercase hex pairs joined by dashes: the 20 bytes of a SHA-1 digest.
            Assert.Matches("^[0-9A-F]{2}(-[0-9A-F]{2}){19}$", stored);
            // Hashing the items as read gives the stored value back only if nothing changed
            // between writing and reading.
            Assert.Equal(stored, read.GenerateReportHashcode());
        }

        [Fact]
        public void EditedReport_NoLongerMatchesItsStoredHash()
        {
            string path = TempFile("QCReport.txt");
            Report().WriteQCReportFile(path);
            // Changes the second item's compliance but leaves the stored hash as it was.
            File.WriteAllText(path, File.ReadAllText(path).Replace("Compliance: 50%", "Compliance: 100%"));

            var read = new QCReportFile();
            Assert.True(read.ReadQCReportFile(path));
            Assert.NotEqual(read.GetQCReportStoredHashCode(path), read.GenerateReportHashcode());
        }

        [Fact]
        public void Read_LinesOutOfOrder_MissingFile_OrNoItems_GiveFalse()
        {
            string path = TempFile("QCReport.txt");
            // Rule comes before Compliance here, the reverse of the order the writer uses, so
            // reading must fail.
            File.WriteAllLines(path, new[] { "Filename: a.dgn", "QC Status: ok", "Rule: x", "Compliance: y" });
            Assert.False(new QCReportFile().ReadQCReportFile(path));
            Assert.False(new QCReportFile().ReadQCReportFile(path + ".none"));
            // A report with no items is not written at all, and the call returns false.
            Assert.False(new QCReportFile { _QCItems = new List<QCReportItem>() }.WriteQCReportFile(TempFile("empty.txt")));
            Assert.Equal("", new QCReportFile().GenerateReportHashcode());
        }

        [Fact]
        public void StoredHash_OfAFileWithoutOne_IsEmpty()
        {
            string path = TempFile("QCReport.txt");
            // The file holds only a header line and no stored hash, so the stored hash comes back
            // empty.
            File.WriteAllText(path, "PELTELIN QCInspector Status Report\r\n");
            Assert.Equal("", new QCReportFile().GetQCReportStoredHashCode(path));
        }
    }
}
