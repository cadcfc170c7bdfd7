/*
 * Keeps a QC inspection report in memory and moves it to and from a plain-text file.
 * ReadQCReportFile fills the three header fields and builds one QCReportItem per labelled item
 * block, with optional exception entries; WriteQCReportFile writes the same layout under a hash
 * line that GenerateReportHashCode computes from the header and item text. Fields hold whole
 * trimmed lines, labels included, so a written file passes the reader's label checks again.
 */
using PELTELIN.CADD.Reports.Data;
using System;
using System.Collections.Generic;
using System.Text;
using System.IO;
using PELTELIN.CADD.Common;

namespace PELTELIN.CADD.Reports.Data
{
	[Serializable]
	public class QCReportFileData
	{
		#region Public variables

		public string QCReportFilename;
		/// <summary>
		/// These three hold whole trimmed lines, labels included; they stay null until read or
		/// assigned, and a reread keeps the old value when the file lacks the matching line.
		/// </summary>
		public string StatusHeader;
		public string ReportDate;
		public string ReportUser;
		/// <summary>
		/// ReadQCReportFile only resets this to empty when it meets the hash line; the hash value
		/// itself is what GetQCReportStoredHashCode returns.
		/// </summary>
		public string StoredQCReportHashCode = string.Empty;

		#endregion

		#region Public properties

		/// <summary>
		/// Replaced by a new list on each read of an existing file; null or empty means there is
		/// nothing to hash or write.
		/// </summary>
		public List<QCReportItem> QCItems;

		#endregion

		#region Public functions

		/// <summary>
		/// Concatenates the header fields, every item's fields and its exception entries, each
		/// end-trimmed and with no separators. Writes that text to hashdump.txt in the temp folder
		/// and hashes the file through Common.Utilities.GetFormattedSHA1HashCode. Returns empty
		/// when there are no items, and each call overwrites the same temp file.
		/// </summary>
		public string GenerateReportHashCode()
		{
			string retval = string.Empty;

			string tempPath = Path.GetTempPath() + "hashdump.txt";

			if(QCItems != null && QCItems.Count > 0)
			{
				StringBuilder dump = new StringBuilder();

				// Report header
				dump.Append(StatusHeader.TrimEnd());
				dump.Append(ReportDate.TrimEnd());
				dump.Append(ReportUser.TrimEnd());

				// Report items
				foreach(QCReportItem item in QCItems)
				{
					dump.Append(item.DesignFilename.TrimEnd());
					dump.Append(item.QCStatus.TrimEnd());
					dump.Append(item.ComplianceString.TrimEnd());
					dump.Append(item.Rule.TrimEnd());
					dump.Append(item.LastModifiedDate.TrimEnd());
					dump.Append(item.LastModifiedUser.TrimEnd());
					dump.Append(item.HashCodeString.TrimEnd());

					// Exceptions
					if (item.ExceptionList.Count > 0)
					{
						// ExceptionEntry has no ToString override, so each value adds only its
						// type name; the exception names and their number change the hash, while
						// counts and descriptions do not.
						foreach (KeyValuePair<string, ExceptionEntry> exceptionItem in item.ExceptionList)
						{
							dump.Append(exceptionItem.Key.ToString().TrimEnd());
							dump.Append(exceptionItem.Value.ToString().TrimEnd());
						}
					}
				}

				// Generate hash code
				File.WriteAllText(tempPath, dump.ToString().TrimEnd());

				if(File.Exists(tempPath))
				{
					// Get hashcode
					retval = Common.Utilities.GetFormattedSHA1HashCode(tempPath);
				}
			}

			return retval;
		}

		/// <summary>
		/// Returns false when the file is missing or when an item or exception line lacks its
		/// expected label. Lines that match no prefix, such as blank lines, are skipped, and items
		/// parsed before a malformed block stay in QCItems.
		/// </summary>
		public bool ReadQCReportFile(string qcReportFilename)
		{
			bool retval = true;

			if(File.Exists(qcReportFilename))
			{
				// Initialize QCItems list
				QCItems = new List<QCReportItem>();


				// Store the filename
				QCReportFilename = qcReportFilename;

				// Open the file
				StreamReader sReader = new StreamReader(qcReportFilename);
				string fileLine;


				// Header and Filename prefixes match case-sensitively. The six lines after a
				// Filename line are checked in upper case and must come in a fixed order.
				while((fileLine = sReader.ReadLine()) != null)
				{
					if(fileLine.StartsWith("QCReport Hashcode:"))
					{
						StoredQCReportHashCode = string.Empty;
					}

					// Read report overview data
					if(fileLine.StartsWith("PELTELIN QCInspector Status Report"))
						StatusHeader = fileLine.Trim();
					else if(fileLine.StartsWith("Report Date:"))
						ReportDate = fileLine.Trim();
					else if(fileLine.StartsWith("Report Run By:"))
						ReportUser = fileLine.Trim();

					// Read report item
					else if(fileLine.StartsWith("Filename:"))
					{
						QCReportItem reportItem = new QCReportItem();
						reportItem.DesignFilename = fileLine.Trim();

						// Validate properties
						fileLine = sReader.ReadLine();
						if(!fileLine.ToUpper().StartsWith("QC STATUS"))
							return false;
						reportItem.QCStatus = fileLine.Trim();

						fileLine = sReader.ReadLine();
						if(!fileLine.ToUpper().StartsWith("COMPLIANCE"))
							return false;
						reportItem.ComplianceString = fileLine.Trim();

						fileLine = sReader.ReadLine();
						if(!fileLine.ToUpper().StartsWith("RULE"))
							return false;
						reportItem.Rule = fileLine.Trim();

						fileLine = sReader.ReadLine();
						if(!fileLine.ToUpper().StartsWith("LAST MODIFIED DATE"))
							return false;
						reportItem.LastModifiedDate = fileLine.Trim();

						fileLine = sReader.ReadLine();
						if(!fileLine.ToUpper().StartsWith("LAST MODIFIED BY"))
							return false;
						reportItem.LastModifiedUser = fileLine.Trim();

						fileLine = sReader.ReadLine();
						if(!fileLine.ToUpper().StartsWith("SHA HASHCODE"))
							return false;
                        reportItem.HashCodeString = fileLine.Trim();

                        // Check for exceptions
                        fileLine = sReader.ReadLine();
                        // The line after the hash line is consumed either way. When it is not the
                        // exceptions marker it is discarded; that is the blank line
                        // WriteQCReportFile puts after each item.
                        if (fileLine.Contains("Begin Exceptions"))
                        {
                            // Read loop for exceptions
                            bool endofexceptions = false;
                            // Each pass reads a name line, a count line and a description line,
                            // then one more line. The dashed separator the writer puts between
                            // entries continues the loop, and the End Exceptions line stops it.
                            // Two exceptions therefore read as three lines, a separator, three
                            // lines, then End.
                            while (!endofexceptions)
                            {
                                ExceptionEntry exEntry = new ExceptionEntry();

                                string exceptionName = string.Empty;
                                bool validformat = true;

                                // Get exception name
                                fileLine = sReader.ReadLine();
                                if (fileLine.ToUpper().Contains("EXCEPTION NAME"))
                                {
                                    // The label is checked in upper case but removed
                                    // case-sensitively; Trim strips the writer's four-space
                                    // indent.
                                    exceptionName = fileLine.Replace("Exception Name:", string.Empty).Trim();
                                }
                                else
                                {
                                    validformat = false;
                                }

                                // Get number of entries
                                fileLine = sReader.ReadLine();
                                if (fileLine.ToUpper().Contains("NUMBER OF OCCURRENCES"))
                                {
                                    exEntry.NumEntriesString = fileLine.Replace("Number of Occurrences:", string.Empty).Trim();
                                    
                                    string exNum = exEntry.NumEntriesString.Replace("Number of Occurrences:", string.Empty);
                                    exNum = exNum.Trim();

                                    // Convert.ToInt32 throws FormatException on non-numeric text
                                    // instead of making the method return false.
                                    exEntry.NumEntries = Convert.ToInt32(exNum);

                                }
                                else
                                {
                                    validformat = false;
                                }

                                // Get description
                                fileLine = sReader.ReadLine();
                                if (fileLine.ToUpper().Contains("DESCRIPTION"))
                                {
                                    exEntry.Description = fileLine.Replace("Description:", string.Empty).Trim();
                                }
                                else
                                {
                                    validformat = false;
                                }

                                // Add to dictionary; duplicate exception names are skipped.
                                fileLine = sReader.ReadLine();
                                // Dictionary.Add throws ArgumentException on a repeated key, so
                                // the first entry under a name is kept.
                                try
                                {
                                    reportItem.ExceptionList.Add(exceptionName, exEntry);
                                }
                                catch (Exception)
                                {
                                }

                                // Check for end, or set end if it exists.
                                if (fileLine.ToUpper().Contains("END EXCEPTIONS"))
                                {
                                    endofexceptions = true;
                                }

                                if (!validformat)
                                    return false;
                            }
                        }

                        QCItems.Add(reportItem);
					}
				}

				// Close the file
				sReader.Close();
			}
			else
			{
				retval = false;
			}

			return retval;
		}

		/// <summary>
		/// Returns false and writes nothing when there are no items. The hash is computed before
		/// the file is opened and does not cover the hash line itself. An existing file at the path
		/// is overwritten.
		/// </summary>
		public bool WriteQCReportFile(string qcReportFilename)
		{
			bool retval = false;

			if(QCItems != null && QCItems.Count > 0)
			{
				// Generate hashcode
				string hashCodeString = GenerateReportHashCode();

				// Write QCReport file
				using (StreamWriter sWriter = new StreamWriter(qcReportFilename))
				{
					// Write Report Header
					sWriter.WriteLine("QCReport Hashcode: " + hashCodeString);
					sWriter.WriteLine("");
					sWriter.WriteLine(StatusHeader);
					sWriter.WriteLine("");

					sWriter.WriteLine(ReportDate);
					sWriter.WriteLine("");

					sWriter.WriteLine(ReportUser);
					sWriter.WriteLine("");

                    // Writes and formats exception data
					foreach(QCReportItem item in QCItems)
					{
						// Fields are written exactly as stored, so they must already carry their
						// labels, such as QC Status, for ReadQCReportFile's checks to pass.
						sWriter.WriteLine(item.DesignFilename);
						sWriter.WriteLine(item.QCStatus);
						sWriter.WriteLine(item.ComplianceString);
						sWriter.WriteLine(item.Rule);
						sWriter.WriteLine(item.LastModifiedDate);
						sWriter.WriteLine(item.LastModifiedUser);
						sWriter.WriteLine(item.HashCodeString);
                        
                        if (item.ExceptionList != null && item.ExceptionList.Count > 0)
                        {
                            int exceptionNum = 1;
                            sWriter.Write("    ---- Begin Exceptions ----\r\n");
                            foreach (KeyValuePair<string, ExceptionEntry> exception in item.ExceptionList)
                            {
                                // One WriteLine carries all three lines; the count comes from
                                // NumEntries, not from NumEntriesString.
                                sWriter.WriteLine(
                                    "    Exception Name: "       + exception.Key.Trim() + "\r\n" +
                                    "    Number of Occurrences: "+ exception.Value.NumEntries.ToString() + "\r\n" +
                                    "    Description: "          + exception.Value.Description
                                    );

                                // The separator goes only between entries, never after the last,
                                // because the reader treats the line after a description as either
                                // a separator or the end marker.
                                if (exceptionNum < item.ExceptionList.Count)
                                {
                                    sWriter.WriteLine("    ------------------------");
                                }

                                exceptionNum++;
                            }

                            sWriter.Write("    ---- End Exceptions ----\r\n");
                        }

                        sWriter.WriteLine("");
					}

					// Close the file
					sWriter.Close();

					retval = true;
				}
			}

			return retval;
		}

		/// <summary>
		/// Returns the text after the QCReport Hashcode label on the last such line. Returns empty
		/// when the name is empty or the file does not exist, and checks nothing else in the file.
		/// </summary>
		public string GetQCReportStoredHashCode(string qcReportFilename)
		{
			// Check if file exists
			FileInfo fInfo = new FileInfo(qcReportFilename);
			bool fileExists = fInfo.Exists;

			string retval = string.Empty;

			if(!string.IsNullOrEmpty(qcReportFilename) && File.Exists(qcReportFilename))
			{
				// Open the file
				StreamReader sReader = new StreamReader(qcReportFilename);
				string fileLine;


				while((fileLine = sReader.ReadLine()) != null)
				{
					if(fileLine.StartsWith("QCReport Hashcode:"))
					{
						retval = fileLine.Replace("QCReport Hashcode:", string.Empty).Trim();
					}
				}

				// Close the file
				sReader.Close();
			}

			return retval;
		}

		#endregion
	}

    /// <summary>
    /// Holds an occurrence count both as the text read and as an integer, plus a description; the
    /// exception name is the key in QCReportItem.ExceptionList.
    /// </summary>
    [Serializable]
    public class ExceptionEntry
    {
        public int NumEntries = 0;
        public string NumEntriesString = string.Empty;
        public string Description = string.Empty;
	}


	/// <summary>
	/// Defaults are empty strings and an empty ExceptionList, so a default-constructed item can be
	/// hashed and written without null checks.
	/// </summary>
	[Serializable]
	public class QCReportItem
	{
		public string DesignFilename = string.Empty;
		public string QCStatus = string.Empty;
		public string ComplianceString = string.Empty;
		public string Rule = string.Empty;
		public string LastModifiedUser = string.Empty;
		public string LastModifiedDate = string.Empty;
		public string HashCodeString = string.Empty;

        // [Key] == Exception Name, [Value] == ExceptionEntry
        public Dictionary<string, ExceptionEntry> ExceptionList = new Dictionary<string, ExceptionEntry>();

		/// <summary>
		/// Class constructor
		/// </summary>
		public QCReportItem()
		{

		}

		/// <summary>
		/// Overloaded constructor
		/// </summary>
		/// <param name="designFilename"></param>
		/// <param name="qcStatus"></param>
		/// <param name="compliance"></param>
		/// <param name="rule"></param>
		/// <param name="lastModifiedUser"></param>
		/// <param name="lastModifiedDate"></param>
		/// <param name="hashCode"></param>
		public QCReportItem(string designFilename, string qcStatus, string compliance, string rule, string lastModifiedUser, string lastModifiedDate, string hashCode)
		{
			DesignFilename = designFilename;
			QCStatus = qcStatus;
			ComplianceString = compliance;
			Rule = rule;
			LastModifiedUser = lastModifiedUser;
			LastModifiedDate = lastModifiedDate;
			HashCodeString = hashCode;
		}
	}
}
