/*
 * Reads and writes a line-based QC report text file and computes a hash over its contents.
 * ReadQCReportFile fills the header fields and one QCReportItem per design block.
 * WriteQCReportFile prints the same fields back in that layout, preceded by a "QCReport Hashcode:"
 * line. GetQCReportStoredHashCode reads only that line back. GenerateReportHashcode hashes the
 * header and item fields the writer prints but none of the blank or marker lines, so layout alone
 * does not change it. Writing and hashing both do nothing unless _QCItems is non-empty.
 */
using PELTELIN.CADD.Common;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.IO;
using System.Windows.Forms;

namespace QCReport
{
    /// <summary>
    /// Only ReadQCReportFile sets _QCReportFilename; WriteQCReportFile takes its target path as an
    /// argument and never prints this field.
    /// </summary>
    [Serializable]
    public class QCReportFile
    {
        public string _QCReportFilename;
        /// <summary>
        /// Each header field holds a whole trimmed line with its label still on it, e.g. "Report
        /// Date: ...", and the writer prints it back unchanged.
        /// </summary>
        public string _StatusHeader;
        public string _ReportDate;
        public string _ReportUser;
        public List<QCReportItem> _QCItems;

        public string storedQCReportHashcode = string.Empty;

        /// <summary>
        /// Returns an empty string when there are no items. Otherwise it joins the header fields,
        /// then each item's seven fields and its exception key/value pairs, with trailing
        /// whitespace trimmed and no separator between pieces. It then hashes that text through a
        /// temp file.
        /// </summary>
        public string GenerateReportHashcode()
        {
            string calculatedHashcode = string.Empty;
            // GetTempPath ends with a directory separator, so plain concatenation gives a valid
            // path; the fixed name means each call overwrites the previous dump.
            string tempDumpFile = Path.GetTempPath() + "hashdump.txt";
            if (_QCItems != null && _QCItems.Count > 0)
            {
                // Concatenate all string components of the report info into a string
                // This is the source which will be hashed
                StringBuilder hashSource = new StringBuilder();
                hashSource.Append(_StatusHeader.TrimEnd());
                hashSource.Append(_ReportDate.TrimEnd());
                hashSource.Append(_ReportUser.TrimEnd());
                foreach (var rItem in _QCItems)
                {
                    hashSource.Append(rItem._DesignFilename.TrimEnd());
                    hashSource.Append(rItem._QCStatus.TrimEnd());
                    hashSource.Append(rItem._ComplianceString.TrimEnd());
                    hashSource.Append(rItem._Rule.TrimEnd());
                    hashSource.Append(rItem._LastModifiedDate.TrimEnd());
                    hashSource.Append(rItem._LastModifiedUser.TrimEnd());
                    hashSource.Append(rItem._HashCodeString.TrimEnd());
                    if (rItem._ExceptionList.Count > 0)
                    {
                        // The items are stored in a dictionary in the order they were read, therefore
                        // they will always be written out in the same order and will reconstruct
                        // the same hashcode source string.
                        foreach (KeyValuePair<string,_ExceptionEntry> e in rItem._ExceptionList)
                        {
                            hashSource.Append(e.Key.ToString().TrimEnd());
                            hashSource.Append(e.Value.ToString().TrimEnd());
                        }
                    }
                }
                // Write that concatenated string to a temp file
                // String builder is not an acceptible input to the SHA1 hashcode method. Requires file
                File.WriteAllText(tempDumpFile, hashSource.ToString().TrimEnd());
                if (File.Exists(tempDumpFile))
                {
                    // Call SHA1 hashcode method from Utilities to hash the contents of the file
                    calculatedHashcode = Utilities.GetFormattedSHA1HashCode(tempDumpFile);
                }
            } // if (_QCItems != null && _QCItems.Count > 0)
            return calculatedHashcode;
        }

        /// <summary>
        /// Returns false if the file is missing or an item block breaks the expected line order,
        /// and true once every line is read. Each call starts a fresh _QCItems list but does not
        /// clear the header fields, so values from an earlier read stay if the new file lacks those
        /// lines.
        /// </summary>
        public bool ReadQCReportFile(string qcReportFilename)
        {
            bool retVal = true;
            if (File.Exists(qcReportFilename))
            {
                _QCItems = new List<QCReportItem>();
                _QCReportFilename = qcReportFilename;
                StreamReader reportFile = new StreamReader(qcReportFilename);
                string readLine;
                // Lines that match none of the labels, such as blank separators and the hash
                // line's value, are skipped.
                while ((readLine = reportFile.ReadLine()) != null)
                {
                    if (readLine.StartsWith("QCReport Hashcode:"))
                    {
                        storedQCReportHashcode = "";
                    }
                    // Check that we are actually reading a QC Report file and that it starts with the Status Header
                    // declaration
                    if (readLine.StartsWith("PELTELIN QCInspector Status Report"))
                    {
                        _StatusHeader = readLine.Trim();
                    }
                    else if (readLine.StartsWith("Report Date:"))
                    {
                        _ReportDate = readLine.Trim();
                    }
                    else if (readLine.StartsWith("Report Run By:"))
                    {
                        _ReportUser = readLine.Trim();
                    }
                    else if (readLine.StartsWith("Filename:"))
                    {
                        // An item is seven lines in fixed order: Filename, QC Status, Compliance,
                        // Rule, Last Modified Date, Last Modified By and SHA Hashcode. The label
                        // checks ignore case through ToUpper, and any mismatch returns false
                        // before the item is added.
                        QCReportItem nextReportItem = new QCReportItem();
                        nextReportItem._DesignFilename = readLine.Trim();
                        readLine = reportFile.ReadLine();
                        if (!readLine.ToUpper().StartsWith("QC STATUS")) { return false; }
                        nextReportItem._QCStatus = readLine.Trim();
                        readLine = reportFile.ReadLine();
                        if (!readLine.ToUpper().StartsWith("COMPLIANCE")) { return false; }
                        nextReportItem._ComplianceString = readLine.Trim();
                        readLine = reportFile.ReadLine();
                        if (!readLine.ToUpper().StartsWith("RULE")) { return false; }
                        nextReportItem._Rule = readLine.Trim();
                        readLine = reportFile.ReadLine();
                        if (!readLine.ToUpper().StartsWith("LAST MODIFIED DATE")) { return false; }
                        nextReportItem._LastModifiedDate = readLine.Trim();
                        readLine = reportFile.ReadLine();
                        if (!readLine.ToUpper().StartsWith("LAST MODIFIED BY")) { return false; }
                        nextReportItem._LastModifiedUser = readLine.Trim();
                        readLine = reportFile.ReadLine();
                        if (!readLine.ToUpper().StartsWith("SHA HASHCODE")) { return false; }
                        nextReportItem._HashCodeString = readLine.Trim();
                        // The line after the hash is always consumed. In a file written by
                        // WriteQCReportFile it is either the Begin Exceptions marker or the blank
                        // line that ends the item.
                        readLine = reportFile.ReadLine();
                        if (readLine.Contains("Begin Exceptions"))
                        {
                            bool bFoundExceptionEnd = false;
                            // Each pass reads four lines: name, count, description, then either a
                            // separator or the End Exceptions marker. For two exceptions the
                            // writer emits Begin, N1, C1, D1, separator, N2, C2, D2, End, so pass
                            // one stops on the separator and pass two ends the loop on End.
                            while (!bFoundExceptionEnd)
                            {
                                Dictionary<string, _ExceptionEntry> nextExceptionItem = new Dictionary<string,_ExceptionEntry>();
                                _ExceptionEntry eItem = new _ExceptionEntry();
                                bool bExceptionCheck = true;
                                string name = string.Empty;
                                readLine = reportFile.ReadLine();
                                // Contains is used instead of StartsWith because the writer
                                // indents these lines by four spaces; Replace removes the label
                                // and Trim removes the indent.
                                if (readLine.ToUpper().Contains("EXCEPTION NAME"))
                                {
                                    name = readLine.Replace("Exception Name:", string.Empty).Trim();
                                }
                                else
                                {
                                    bExceptionCheck = false;
                                }
                                readLine = reportFile.ReadLine();
                                if (readLine.ToUpper().Contains("NUMBER OF OCCURANCES"))
                                {
                                    eItem.numEntriesString = readLine.Replace("Number of Occurances:", string.Empty).Trim();
                                    string lineString = eItem.numEntriesString.Replace("Number of Occurances:", string.Empty);
                                    lineString = lineString.Trim();
                                    // A count that is not an integer makes Convert.ToInt32 throw
                                    // FormatException, which this method does not catch.
                                    eItem.numEntries = Convert.ToInt32(lineString);
                                }
                                else
                                {
                                    bExceptionCheck = false;
                                }
                                readLine = reportFile.ReadLine();
                                if (readLine.ToUpper().Contains("DESCRIPTION"))
                                {
                                    eItem.description = readLine.Replace("Description:", string.Empty).Trim();
                                }
                                else
                                {
                                    bExceptionCheck = false;
                                }
                                readLine = reportFile.ReadLine();
                                // Catch name collisions to prevent crashes
                                try
                                {
                                    // Dictionary.Add throws ArgumentException on a repeated name.
                                    // The catch keeps the first entry, shows the clash and goes on
                                    // reading.
                                    nextReportItem._ExceptionList.Add(name, eItem);
                                }
                                catch (Exception e)
                                {
                                    // For a rule line "Rule: X" this names the file "
                                    // X_exception.csv", keeping the space that followed the label.
                                    string shortMessage = "Duplicate exception name encountered in exception file: " + nextReportItem._Rule.Replace("Rule:","") + "_exception.csv";
                                    string message = shortMessage + "\r\nQC Exception Name: " + name;
                                    MessageBox.Show(message, "QC Exceptions Error", MessageBoxButtons.OK, MessageBoxIcon.Error);
                                }
                                if (readLine.ToUpper().Contains("END EXCEPTIONS"))
                                {
                                    bFoundExceptionEnd = true;
                                }
                                // The entry was already added above, so a malformed exception
                                // returns false only after all four of its lines are read.
                                if (!bExceptionCheck) return false;
                            }
                        }
                        // Items are appended in file order, which is the order the writer and the
                        // hash walk them.
                        _QCItems.Add(nextReportItem);
                    } // end "Filename:"
                } // end while((readLine = reportFile.ReadLine()) != null)
                reportFile.Close();
            } // end if (File.Exists(qcReportFilename))
            else
            {
                retVal = false;
            }
            return retVal;
        }

        /// <summary>
        /// Returns false and creates no file when there are no items. The hash comes from the
        /// in-memory fields before anything is written, so the hash line is not part of its own
        /// source. StreamWriter replaces any existing file at that path.
        /// </summary>
        public bool WriteQCReportFile(string qcReportFilename)
        {
            bool retVal = false;
            if (_QCItems != null && _QCItems.Count > 0)
            {
                string hashcode = GenerateReportHashcode();
                using (StreamWriter reportFile = new StreamWriter(qcReportFilename))
                {
                    reportFile.WriteLine("QCReport Hashcode: "+hashcode);
                    reportFile.WriteLine("");
                    reportFile.WriteLine(_StatusHeader);
                    reportFile.WriteLine("");
                    reportFile.WriteLine(_ReportDate);
                    reportFile.WriteLine("");
                    reportFile.WriteLine(_ReportUser);
                    reportFile.WriteLine("");
                    foreach (var rItem in _QCItems)
                    {
                        reportFile.WriteLine(rItem._DesignFilename);
                        reportFile.WriteLine(rItem._QCStatus);
                        reportFile.WriteLine(rItem._ComplianceString);
                        reportFile.WriteLine(rItem._Rule);
                        reportFile.WriteLine(rItem._LastModifiedDate);
                        reportFile.WriteLine(rItem._LastModifiedUser);
                        reportFile.WriteLine(rItem._HashCodeString);

                        // An item with no exceptions goes straight to the blank line, which the
                        // reader consumes as the line after SHA Hashcode.
                        if (rItem._ExceptionList != null && rItem._ExceptionList.Count > 0)
                        {
                            int count = 1;
                            reportFile.Write("    ---- Begin Exceptions ----\r\n");
                            foreach (var eItem in rItem._ExceptionList)
                            {
                                // One WriteLine emits three indented lines. It prints numEntries
                                // rather than numEntriesString, so a count read as "007" is
                                // written back as "7".
                                reportFile.WriteLine("    Exception Name: " + eItem.Key.Trim() + 
                                    "\r\n    Number of Occurances: " + eItem.Value.numEntries.ToString() +
                                    "\r\n    Description: " + eItem.Value.description);
                                // The reader expects each entry's fourth line to be either a
                                // separator or the End marker. A separator after the last entry
                                // would make its next pass read End as an exception name and
                                // return false.
                                if (count < rItem._ExceptionList.Count) // do not do this on the last one as it will muck up the index
                                {
                                    reportFile.WriteLine("    ------------------------");
                                }
                                count++;
                            }
                            reportFile.Write("    ---- End Exceptions ----\r\n");
                        } //  if (rItem._ExceptionList != null && rItem._ExceptionList.Count > 0)
                        reportFile.WriteLine("");
                    }
                    reportFile.Close();
                    retVal = true;
                }
            }
            return retVal;
        }

        /// <summary>
        /// Scans the whole file and returns the trimmed text after the last "QCReport Hashcode:"
        /// label. It returns an empty string when the name is empty, the file is missing or no such
        /// line exists, and it changes no fields.
        /// </summary>
        public string GetQCReportStoredHashCode(string qcReportFilename)
        {
            FileInfo fi = new FileInfo(qcReportFilename);
            bool x = fi.Exists;
            string stored = string.Empty;
            if (!string.IsNullOrEmpty(qcReportFilename) && File.Exists(qcReportFilename))
            {
                StreamReader reportFile = new StreamReader(qcReportFilename);
                string readLine;
                while ((readLine = reportFile.ReadLine()) != null)
                {
                    if (readLine.StartsWith("QCReport Hashcode:"))
                    {
                        stored = readLine.Replace("QCReport Hashcode:", string.Empty).Trim();
                    } // end "QCReport Hashcode:"
                } // end while((readLine = reportFile.ReadLine()) != null)
                reportFile.Close();
            } // end if (File.Exists(qcReportFilename))
            return stored;
        }
    }
}
