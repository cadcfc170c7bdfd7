/*
 * Holds a QC status report as serializable objects and moves it between a text file and memory.
 * ReadQCReportFile parses the header lines, then one QCReportItem per "Filename:" block with
 * optional exception entries, into _QCItems. WriteQCReportFile writes the same layout back, with a
 * hash line at the top. GenerateReportHashcode builds that hash from the trimmed header and item
 * text, and GetQCReportStoredHashCode reads the hash line back from a file so a caller can compare
 * the two. Writing and hashing both return early when _QCItems is null or empty, so the report
 * must be read or filled in first.
 */
using System;
using System.Collections.Generic;
using System.IO;
using PELTELIN.CADD.Common.Core;

namespace QCReport; 

/// <summary>
/// This object is used for storing all of the information from a QCReport.txt file in a serializable object
/// </summary>
[Serializable] public class QCReportFile //QCReportFile
{
    /// <summary>
    /// Set by ReadQCReportFile to the path it parsed; hashing and writing do not use it.
    /// </summary>
    public string _QCReportFilename;
    /// <summary>
    /// Header lines are kept whole, label included, as trimmed by ReadQCReportFile, e.g. "Report
    /// Date: X".
    /// </summary>
    public string _StatusHeader;
    public string _ReportDate;
    public string _ReportUser;
    public List<QCReportItem> _QCItems;
    /// <summary>
    /// ReadQCReportFile resets this to empty when it meets the hash line, and
    /// GetQCReportStoredHashCode uses its own local instead of this field.
    /// </summary>
    public string storedQCReportHashcode = string.Empty;

    /// <summary>
    /// Returns the hash of the report contents, or an empty string when there are no items. Each
    /// field is trimmed at the end before joining, so trailing spaces do not change the result. The
    /// file name and stored hash are left out, so the hash line written at the top of a file does
    /// not feed into its own value.
    /// </summary>
    public string GenerateReportHashcode()
    {
        string sha1Hashcode = string.Empty;
        // The joined text goes through a fixed file in the temp folder, overwritten on each call,
        // because the SHA-1 helper takes a file path.
        string hashdumpfile = Path.GetTempPath() + "hashdump.txt";

        if (_QCItems != null)
            if (_QCItems.Count > 0)
            {
                System.Text.StringBuilder sb = new System.Text.StringBuilder();

                sb.Append(_StatusHeader.TrimEnd());
                sb.Append(_ReportDate.TrimEnd());
                sb.Append(_ReportUser.TrimEnd());
                foreach (QCReportItem item in _QCItems)
                {
                    sb.Append(item._DesignFilename.TrimEnd());
                    sb.Append(item._QCStatus.TrimEnd());
                    sb.Append(item._ComplianceString.TrimEnd());
                    sb.Append(item._Rule.TrimEnd());
                    sb.Append(item._LastModifiedDate.TrimEnd());
                    sb.Append(item._LastModifiedUser.TrimEnd());
                    sb.Append(item._HashCodeString.TrimEnd());
                    if (item._ExceptionList.Count > 0)
                    {
                        // Keys and values are appended in the order the dictionary yields them,
                        // each trimmed.
                        foreach (KeyValuePair<string, _ExceptionEntry> kvp in item._ExceptionList)
                        {
                            sb.Append(kvp.Key.ToString().TrimEnd());
                            sb.Append(kvp.Value.ToString().TrimEnd());
                        }
                    }
                }

                // Fields are joined with no separators between them, and the whole text is trimmed
                // once more before writing.
                File.WriteAllText(hashdumpfile, (sb.ToString()).TrimEnd());

                if (File.Exists(hashdumpfile))
                {
                    sha1Hashcode = Utilities.GetFormattedSHA1HashCode(hashdumpfile);
                }
            }

        return sha1Hashcode;
    }

    /// <summary>
    /// Parses a report file into this object and returns false if the file is missing or an item
    /// breaks the expected layout. _QCItems is replaced only when the file exists. On an early
    /// false return, the items read so far stay in _QCItems and the item being built is dropped.
    /// </summary>
    public bool ReadQCReportFile(string qcReportFilename)
    {
        bool retCode = true;

        if (File.Exists(qcReportFilename))
        {
            _QCItems = new List<QCReportItem>();
            _QCReportFilename = qcReportFilename;

            using StreamReader sr = new StreamReader(qcReportFilename);

            string line;
            while ((line = sr.ReadLine()) != null)
            {
                if (line.StartsWith("QCReport Hashcode:"))
                {
                    storedQCReportHashcode = "";
                }
                // Header labels are matched case-sensitively at the start of the line, and the
                // whole trimmed line is stored.
                if (line.StartsWith(@"PELTELIN QCInspector Status Report"))
                {
                    _StatusHeader = line.Trim();
                }
                else if (line.StartsWith(@"Report Date:"))
                {
                    _ReportDate = line.Trim();
                }
                else if (line.StartsWith(@"Report Run By:"))
                {
                    _ReportUser = line.Trim();
                }
                else if (line.StartsWith("Filename:"))
                {
                    // A "Filename:" line starts an item that must be followed by exactly six
                    // labelled lines in fixed order. Those labels are compared case-insensitively
                    // by uppercasing both sides, and each line is stored whole, label included.
                    QCReportItem reportItem = new QCReportItem();
                    reportItem._DesignFilename = line.Trim();

                    line = sr.ReadLine();
                    if (!line.ToUpper().StartsWith(@"QC Status".ToUpper()))
                        return false;

                    reportItem._QCStatus = line.Trim();

                    line = sr.ReadLine();
                    if (!line.ToUpper().StartsWith(@"Compliance".ToUpper()))
                        return false;

                    reportItem._ComplianceString = line.Trim();

                    line = sr.ReadLine();
                    if (!line.ToUpper().StartsWith(@"Rule".ToUpper()))
                        return false;

                    reportItem._Rule = line.Trim();

                    line = sr.ReadLine();
                    if (!line.ToUpper().StartsWith(@"Last Modified date".ToUpper()))
                        return false;

                    reportItem._LastModifiedDate = line.Trim();

                    line = sr.ReadLine();
                    if (!line.ToUpper().StartsWith(@"Last Modified by".ToUpper()))
                        return false;

                    reportItem._LastModifiedUser = line.Trim();

                    line = sr.ReadLine();
                    if (!line.ToUpper().StartsWith(@"SHA Hashcode".ToUpper()))
                        return false;

                    reportItem._HashCodeString = line.Trim();

                    // The line after the hash line is always consumed. It is either the start of
                    // an exception block or, in files written by WriteQCReportFile, the blank line
                    // that ends an item.
                    line = sr.ReadLine();
                    if (line.Contains(@"Begin Exceptions"))
                    {
                        bool isEndExceptions = false;
                        // Each pass reads one entry as three lines (name, occurrences,
                        // description) plus a fourth line that is either the separator or the end
                        // marker, matching the layout WriteQCReportFile produces.
                        while (!isEndExceptions)
                        {
                            Dictionary<string, _ExceptionEntry> qcExceptionDic = new Dictionary<string, _ExceptionEntry>();
                            _ExceptionEntry qcExceptionEntry = new _ExceptionEntry();

                            bool seEntryNameFound = true;

                            #region find exception entry name
                            string exceptionEntryName = string.Empty;
                            line = sr.ReadLine();
                            if (line.ToUpper().Contains("Exception Name".ToUpper()))
                            {
                                // The tag is found by an uppercased substring test, then the
                                // exact-case label is removed; e.g. "    Exception Name: Foo"
                                // gives "Foo".
                                exceptionEntryName = line.Replace(@"Exception Name:", string.Empty).Trim();

                            }
                            else
                            {
                                seEntryNameFound = false;
                            }
                            #endregion

                            #region find number of occurances
                            bool seNumberOfOccurancesFound = true;
                            line = sr.ReadLine();
                            if (line.ToUpper().Contains("Number of Occurances".ToUpper()))
                            {
                                qcExceptionEntry.numEntriesString = line.Replace(@"Number of Occurances:", string.Empty).Trim();

                                string strNum = qcExceptionEntry.numEntriesString.Replace(@"Number of Occurances:", string.Empty);
                                strNum = strNum.Trim();
                                // A count that is not an integer makes Convert.ToInt32 throw
                                // FormatException, which propagates out of this method.
                                qcExceptionEntry.numEntries = Convert.ToInt32(strNum);
                            }
                            else
                            {
                                seNumberOfOccurancesFound = false;
                            }
                            #endregion

                            #region find description tag
                            bool seDescriptionFound = true;
                            line = sr.ReadLine();
                            if (line.ToUpper().Contains("Description".ToUpper()))
                            {
                                qcExceptionEntry.description = line.Replace(@"Description:", string.Empty).Trim();
                            }
                            else
                            {
                                seDescriptionFound = false;
                            }
                            #endregion

                            // This fourth line decides below whether the loop continues.
                            line = sr.ReadLine();

                            #region check for duplicate exception name entry
                            try
                            {
                                // A repeated name makes Dictionary.Add throw. The catch shows an
                                // error box, keeps the first entry and carries on parsing.
                                reportItem._ExceptionList.Add(exceptionEntryName, qcExceptionEntry); //add the read in data to the QC Report file entries
                            }
                            catch (Exception)
                            {
                                // The message names the exceptions file by taking the stored Rule
                                // line, removing "Rule:" and adding "_exception.csv"; e.g. "Rule:
                                // R1" gives " R1_exception.csv".
                                string msg = "Duplicate exception name encountered in exception file: "
                                    + reportItem._Rule.Replace("Rule:", "") + "_exception.csv" + "\r\n" +
                                    "QC Exception Name: " + exceptionEntryName;
                                System.Windows.Forms.MessageBox.Show(msg, "QC Exceptions Error", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error);
                            }
                            #endregion

                            #region determine if we are at the end of exceptions
                            if (line.ToUpper().Contains("END EXCEPTIONS"))
                            {
                                isEndExceptions = true;
                            }
                            #endregion

                            // Missing tags are checked only after the entry has been added and the
                            // end marker tested, so a malformed entry is already stored before
                            // false is returned.
                            if (seEntryNameFound == false || seNumberOfOccurancesFound == false || seDescriptionFound == false)
                                return false;

                        }

                    }
                    // An item without an exception block is still added, with an empty exception
                    // list.
                    _QCItems.Add(reportItem);
                }
            }

            sr.Close();
        }
        else
        {
            retCode = false;
        }

        return retCode;
    }

    /// <summary>
    /// Writes the report in the layout ReadQCReportFile parses, headed by a fresh hash, and returns
    /// true. With no items it writes nothing and returns false. An existing file at the path is
    /// overwritten.
    /// </summary>
    public bool WriteQCReportFile(string qcReportFilename)
    {
        bool retCode = false;

        if (_QCItems != null)
            if (_QCItems.Count > 0)
            {
                string sha1Hashcode = GenerateReportHashcode();

                using StreamWriter sw = new StreamWriter(qcReportFilename);

                // The hash is computed from the in-memory fields before any line is written.
                sw.WriteLine("QCReport Hashcode: " + sha1Hashcode);

                // The reader skips these blank lines because they match no label.
                sw.WriteLine("");

                sw.WriteLine(_StatusHeader);
                sw.WriteLine("");
                sw.WriteLine(_ReportDate);
                sw.WriteLine("");
                sw.WriteLine(_ReportUser);
                sw.WriteLine("");
                foreach (QCReportItem item in _QCItems)
                {
                    sw.WriteLine(item._DesignFilename);
                    sw.WriteLine(item._QCStatus);
                    sw.WriteLine(item._ComplianceString);
                    sw.WriteLine(item._Rule);
                    sw.WriteLine(item._LastModifiedDate);
                    sw.WriteLine(item._LastModifiedUser);
                    sw.WriteLine(item._HashCodeString);

                    if (item._ExceptionList != null && item._ExceptionList.Count > 0)
                    {
                        // counter puts a separator between entries but not after the last one;
                        // e.g. three entries give two separator lines. The reader consumes each
                        // separator, or the end marker, as the fourth line of an entry.
                        int counter = 1;
                        sw.Write("    ---- Begin Exceptions ----" + "\r\n");
                        foreach (KeyValuePair<string, _ExceptionEntry> kvp in item._ExceptionList)
                        {
                            // The integer numEntries is written here, not numEntriesString.
                            sw.WriteLine("    Exception Name: " + kvp.Key.Trim() +
                                "\r\n    Number of Occurances: " + kvp.Value.numEntries.ToString() +
                                "\r\n    Description: " + kvp.Value.description);

                            if (counter < item._ExceptionList.Count)
                            {
                                sw.WriteLine("    ------------------------");
                            }

                            counter++;
                        }
                        sw.Write("    ---- End Exceptions ----" + "\r\n");
                    }

                    // After an item without exceptions, the reader consumes this blank line as the
                    // line following the hash line. After an exception block, it is skipped as an
                    // ordinary line.
                    sw.WriteLine("");
                }
                sw.Close();

                retCode = true;
            }

        return retCode;
    }

    /// <summary>
    /// Scans the whole file and returns the trimmed text after the last "QCReport Hashcode:" label.
    /// It returns an empty string if the file is missing or has no such line.
    /// </summary>
    public string GetQCReportStoredHashCode(string qcReportFilename)
    {
        FileInfo mFileInfo = new FileInfo(qcReportFilename);
        bool FileExists = mFileInfo.Exists;

        // This local hides the field of the same name, so this method leaves the instance's stored
        // hash unchanged.
        string storedQCReportHashcode = string.Empty;

        if (!(string.IsNullOrEmpty(qcReportFilename)))
            if (File.Exists(qcReportFilename))
            {
                using StreamReader sr = new StreamReader(qcReportFilename);

                string line;
                while ((line = sr.ReadLine()) != null)
                {
                    if (line.StartsWith("QCReport Hashcode:"))
                    {
                        storedQCReportHashcode = line.Replace("QCReport Hashcode:", string.Empty).Trim();
                    }

                }
            }

        return storedQCReportHashcode;
    }
}

/// <summary>
/// This object is used for storing QC exception entries from the exceptions.txt file and the QCReport.txt file
/// </summary>
[Serializable] public class _ExceptionEntry
{
    /// <summary>
    /// The count parsed from the "Number of Occurances:" line; WriteQCReportFile writes this value.
    /// </summary>
    public int numEntries;
    /// <summary>
    /// The count text as read, with the label removed.
    /// </summary>
    public string numEntriesString;
    public string description;
}

/// <summary>
/// This object is used for storing the QCReportItem entries from the QCReport.txt file
/// </summary>
[Serializable] public class QCReportItem //QCReportItem
{
    /// <summary>
    /// Each string holds a whole report line, label included, as ReadQCReportFile stores it.
    /// </summary>
    public string _DesignFilename;
    public string _QCStatus;
    public string _ComplianceString;
    public string _Rule;
    public string _LastModifiedUser;
    public string _LastModifiedDate;
    public string _HashCodeString;
    /// <summary>
    /// The initializer gives every item an empty dictionary, including items built by the second
    /// constructor, which does not set it.
    /// </summary>
    public Dictionary<string, _ExceptionEntry> _ExceptionList = new Dictionary<string, _ExceptionEntry>();

    #region --default constructors--
    /// <summary>
    /// Starts every string empty, so hashing, which trims each field, does not meet null on a fresh
    /// item.
    /// </summary>
    public QCReportItem()
    {
        _DesignFilename = string.Empty;
        _QCStatus = string.Empty;
        _ComplianceString = string.Empty;
        _Rule = string.Empty;
        _LastModifiedUser = string.Empty;
        _LastModifiedDate = string.Empty;
        _HashCodeString = string.Empty;
        _ExceptionList = new Dictionary<string, _ExceptionEntry>();

    }

    public QCReportItem(string designFilename, string qcstatus,
        string compliance, string rule,
        string lastModifiedUser, string lastModifiedDate, string hashCode)
    {
        _DesignFilename = designFilename;
        _QCStatus = qcstatus;
        _ComplianceString = compliance;
        _Rule = rule;
        _LastModifiedUser = lastModifiedUser;
        _LastModifiedDate = lastModifiedDate;
        _HashCodeString = hashCode;
    }

    #endregion
}
