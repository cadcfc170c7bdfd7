/*
 * Checks a project folder against the QC project reports stored inside it, and shows the result
 * three ways: as a colored folder tree, as a per-file grid and as an HTML report.
 * RunProjectVerifier runs the steps in a fixed order. It sets projectNumber from the folder name,
 * reads and hash-checks every QC report, and keys their items by relative path. It then scans the
 * physical files, records project-properties files, attaches report items and hash results,
 * derives the name, folder and percentage flags, sorts files into the three lists, and builds the
 * tree and the opening grid. GetRelativePath produces the shared key that links report items to
 * files, and it reads projectNumber, so SetProjectNumber must run before any key is made. Node
 * ForeColor values set during tree building are later read back by the grid views to decide Pass
 * or Fail rows. RunProjectReport writes HTML from the lists left by the last verification run.
 */
using PELTELIN.CADD.Common;
using QCReport;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Security.Principal;
using System.Windows.Forms;

namespace ProjectValidator
{
    public partial class ProjectValidatorForm : Form
    {
        private List<PVFile> allFiles = new List<PVFile>();
        /// <summary>
        /// Static, so the static DetermineFileColor can read it; RunProjectVerifier clears it
        /// before each run, otherwise entries from earlier projects would pile up.
        /// </summary>
        private static List<ProjectPropertiesFile> allProjectProperties = new List<ProjectPropertiesFile>();
        /// <summary>
        /// ProcessCounts refills this and the next two lists on every run; BuildBody and
        /// DeterminePDFHeight read them, so a report reflects the most recent verification.
        /// </summary>
        private List<PVFile> allDgnsWithIssues = new List<PVFile>();
        private List<PVFile> allDgnsWithoutIssues = new List<PVFile>();
        private List<PVFile> allNonDgns = new List<PVFile>();
        private string Version = "Northwind Project Validator v1.17";
        /// <summary>
        /// Null until a folder is chosen; RunProjectReport checks for null to refuse a report
        /// before any project was opened.
        /// </summary>
        private static string selectedFolderPath = null;
        /// <summary>
        /// Name of the opened folder; every relative path and ProjectIndex is anchored at the path
        /// segment equal to this value.
        /// </summary>
        private static string projectNumber = null;
        /// <summary>
        /// Both totals are recomputed by ProcessCounts on each run.
        /// </summary>
        private int totalfiles = 0;
        private int totaldgns = 0;
        public ProjectValidatorForm()
        {
            InitializeComponent();
            // Replaces the designer-set title, so the title bar shows the Version string instead.
            this.Text = Version;
        }
		
		/// <summary>
		/// Lets the user pick a local folder, browsing from My Computer. On OK it clears the grid
		/// columns, stores the path in the static field and reruns the whole verification;
		/// RefreshTreeView rebuilds the columns later.
		/// </summary>
		private void openProjectFolderToolStripMenuItem_Click(object sender, EventArgs e)
        {
            FolderBrowserDialog folderSelection = new FolderBrowserDialog();
            folderSelection.RootFolder = Environment.SpecialFolder.MyComputer;
            if (folderSelection.ShowDialog() == DialogResult.OK)
            {
                dataGridView1.Columns.Clear();
                
                selectedFolderPath = folderSelection.SelectedPath;

                RunProjectVerifier(null);
            }
        }

        /// <summary>
        /// Needs selectedFolderPath to be set first. Reports come first: if no usable QC report
        /// item is found, only a message is shown and the tree is left as it was. args is not read
        /// in this body.
        /// </summary>
        public void RunProjectVerifier(string[] args)
        {
            List<string> projectproperties = new List<string>();

            dataGridView1.Rows.Clear();
            // Must precede report reading, because the duplicate merge in
            // GetAllQCdFilesFromAllQCProjectReports compares GetRelativePath keys, which depend on
            // projectNumber.
            SetProjectNumber(selectedFolderPath);

            List<QCReportItem> allQCReportItems = GetAllQCdFilesFromAllQCProjectReports(selectedFolderPath);
            if (allQCReportItems.Count > 0)
            {
                // Keys are relative paths, so report items and disk files from different drive
                // roots still match as long as both paths contain the project folder name.
                Dictionary<string, QCReportItem> allQCdFilesDictionary = ConvertListItemsToDictItems(allQCReportItems);
                dataGridView1.Rows.Clear();
                SetProjectNumber(selectedFolderPath);

                // The lists are fields reused across runs and allProjectProperties is static, so
                // they are emptied before the new scan refills them.
                allFiles.Clear();
                allProjectProperties.Clear();
                allDgnsWithIssues.Clear();
                allDgnsWithoutIssues.Clear();
                allNonDgns.Clear();

                // Order matters here. ProjectPropertiesVerifier may add a placeholder file,
                // UpdatePVFilesWithQCdFiles adds report-only files and sets QCInspected,
                // UpdatePVFilesWithFileStatus needs that flag, and ProcessCounts needs every flag
                // set before sorting files into lists.
                Dictionary<string, PVFile> allPVFiles = GetAllPhysicalFileList(selectedFolderPath, allQCdFilesDictionary);
                ProjectPropertiesVerifier(allPVFiles);
                UpdatePVFilesWithQCdFiles(allPVFiles, allQCdFilesDictionary);
                UpdatePVFilesWithFileStatus(allPVFiles);
                ProcessCounts(allPVFiles);

                // Setting the root as selected in GetRootNode raises AfterSelect;
                // DisplayOpeningView then rebuilds the grid from that root.
                RefreshTreeView(allPVFiles);
                DisplayOpeningView(GetRootNode());
            }
            else
            {
                MessageBox.Show("No Project Report files found.  Please run QC project Report Generator.");
            }       
        }

        /// <summary>
        /// Treats any file whose bare name starts with "projectproperties", in any case, as a
        /// project properties file. Each match gets projectPropertiesExists and
        /// correctProjectPropertiesFileName set to true, plus flags for an .xml extension and for a
        /// _meta_info folder in its relative path.
        /// </summary>
        private void ProjectPropertiesVerifier(Dictionary<string, PVFile> allPVFiles)
        {
            foreach (KeyValuePair<string, PVFile> pvFilePair in allPVFiles)
            {
                if (Path.GetFileName(pvFilePair.Key).ToLower().StartsWith("projectproperties"))
                {
                    ProjectPropertiesFile projectPropertiesFile = new ProjectPropertiesFile();
                    projectPropertiesFile.FileName = pvFilePair.Value.FileName;
                    projectPropertiesFile.FullFileName = pvFilePair.Value.FullFileName;
                    projectPropertiesFile.projectPropertiesExists = true;
                    projectPropertiesFile.correctProjectPropertiesFileName = true;

                    if (Path.GetExtension(projectPropertiesFile.FullFileName).ToLower() == ".xml")
                    {
                        projectPropertiesFile.correctExtension = true;
                    }

                    // FileName holds the relative path, so this tests the folder part of that
                    // path, for example "\P1\_meta_info" for
                    // "\P1\_meta_info\ProjectProperties.xml".
                    if (Path.GetDirectoryName(projectPropertiesFile.FileName).ToLower().Contains("_meta_info"))
                    {
                        projectPropertiesFile.projectPropertiesExistsInMetaFolder = true;

                    }
                    allProjectProperties.Add(projectPropertiesFile);

                }
            }
            if (allProjectProperties.Count > 0)
            {

            }
            else
            {
                // When no project properties file exists, a placeholder entry at the expected
                // _meta_info location is added. It goes both to the file map, so it appears in the
                // tree, and to allProjectProperties. projectPropertiesExists is left unset on the
                // placeholder, which lets the report and the problem text flag it.
                PVFile pvfile = new PVFile();
                pvfile.FullFileName = selectedFolderPath + @"\_meta_info\" + "ProjectProperties.xml";
                pvfile.FileName = GetRelativePath(pvfile.FullFileName);
                allPVFiles.Add(pvfile.FileName,pvfile);

                ProjectPropertiesFile ppfile = new ProjectPropertiesFile();
                ppfile.FileName = pvfile.FileName;
                ppfile.correctProjectPropertiesFileName = true;
                ppfile.FullFileName = pvfile.FullFileName;
                allProjectProperties.Add(ppfile);
            }

        }

        /// <summary>
        /// Selects the first root node, which fires treeView1_AfterSelect, and returns the
        /// selection. After RefreshTreeView cleared the tree, an empty tree leaves SelectedNode
        /// null.
        /// </summary>
        private TreeNode GetRootNode()
        {
            TreeNodeCollection nodes = this.treeView1.Nodes;
            if (nodes.Count > 0)
            {
                this.treeView1.SelectedNode = nodes[0];
            }
            return treeView1.SelectedNode;
        }

        /// <summary>
        /// Fills the grid with every descendant of firstNode, not including the node itself. Nodes
        /// whose text has no extension are counted as folders and get no row. Rows use the column
        /// order File, Folder, Status, Issue created in RefreshTreeView, and red or green node
        /// colors become Fail or Pass rows.
        /// </summary>
        private void DisplayOpeningView(TreeNode firstNode)
        {
            int totalFolders = 0;
            int totalFiles = 0;
            dataGridView1.Rows.Clear();
            tempNodes.Clear();
            RecurseTreeNodesForFolderDisplay(firstNode);
            foreach (TreeNode node in tempNodes)
            {
                if (Path.GetExtension(node.Text) == "")
                {
                    totalFolders++;
                }
                else
                {
                    PVFile projectFile = (PVFile)node.Tag;
                    DataGridViewRow row = new DataGridViewRow();
                    row.CreateCells(dataGridView1);
                    row.Cells[0].Value = Path.GetFileName(projectFile.FullFileName);
                    // The Folder cell holds the parent DirectoryInfo of the file path; the grid
                    // displays its name.
                    row.Cells[1].Value = new DirectoryInfo(projectFile.FullFileName).Parent;
                    if (node.ForeColor == Color.Red)
                    {
                        row.DefaultCellStyle.BackColor = Color.Pink;
                        row.Cells[2].Value = "Fail";
                        // The row is added before the Issue cell is filled. GetProblemsWithFile
                        // always returns a list with exactly one joined string, so index 0 is
                        // always present.
                        dataGridView1.Rows.Add(row);
                        List<string> problems = GetProblemsWithFile(projectFile);
                        row.Cells[3].Value = problems[0];
                    }
                    else if (node.ForeColor == Color.Green)
                    {
                        row.DefaultCellStyle.BackColor = Color.LightGreen;
                        row.Cells[2].Value = "Pass";
                        row.Cells[3].Value = "No Issues found.";
                        dataGridView1.Rows.Add(row);
                    }
                    else
                    {
                        row.DefaultCellStyle.BackColor = Color.White;
                        dataGridView1.Rows.Add(row);
                    }
                    totalFiles++;
                }
            }
            // Sorts by the Status column text in descending order, so "Pass" rows come before
            // "Fail" rows.
            dataGridView1.Sort(dataGridView1.Columns["Status"], ListSortDirection.Descending);
        }

        /// <summary>
        /// Only files matched to a QC report item are updated. The two name and folder flags come
        /// from phrases in the report status text, and Percentage comes from the compliance text.
        /// </summary>
        private void UpdatePVFilesWithFileStatus(Dictionary<string, PVFile> allPVFiles)
        {
            foreach (KeyValuePair<string, PVFile> pvFile in allPVFiles)
            {
                if (pvFile.Value.QCInspected)
                {
                    if (ValidFileNameCheck(pvFile.Value.QCInspectedFile._QCStatus))
                    {
                        pvFile.Value.ValidFileName = true;
                    }
                    else
                    {
                        pvFile.Value.ValidFileName = false;
                    }
                    if (CorrectFolderCheck(pvFile.Value.QCInspectedFile._QCStatus))
                    {
                        pvFile.Value.CorrectFolder = true;
                    }
                    else
                    {
                        pvFile.Value.CorrectFolder = false;
                    }
                    // For example, a compliance string starting "95%" gives "95" and then 95, and
                    // one whose text before '%' contains "Failed" gives -1. Convert.ToInt32 throws
                    // FormatException if the text before the first '%' is not an integer.
                    pvFile.Value.Percentage = Convert.ToInt32(GetPercentageFromString(pvFile.Value.QCInspectedFile._ComplianceString));
                }
            }
        }

        /// <summary>
        /// Dictionary.Add throws on a repeated key. The caller passes the merged list, in which
        /// each relative path appears only once.
        /// </summary>
        private Dictionary<string, QCReportItem> ConvertListItemsToDictItems(List<QCReportItem> allQCReportItems)
        {
            Dictionary<string, QCReportItem> newDictionary = new Dictionary<string, QCReportItem>();

            foreach (QCReportItem qcReportItem in allQCReportItems)
            {
                newDictionary.Add(GetRelativePath(qcReportItem._DesignFilename), qcReportItem);
            }
            return newDictionary;

        }
        /// <summary>
        /// Reads one report file and accepts its items only when the hash recomputed from the
        /// content equals the hash stored in the file. Each field has its label stripped. On a
        /// mismatch it shows a message and returns an empty list. Unlike the multi-report reader,
        /// it neither trims dates nor merges repeated paths.
        /// </summary>
        private List<QCReportItem> GetAllQCdFilesFromQCProjectReport(string selectedFolderPath, string qcProjectReportFile)
        {
            List<QCReportItem> allQCReportItems = new List<QCReportItem>();
            QCReportFile qcReportFile = new QCReportFile();
            qcReportFile.ReadQCReportFile(qcProjectReportFile);
            qcReportFile.storedQCReportHashcode = qcReportFile.GetQCReportStoredHashCode(qcProjectReportFile);
            string generatedHashcode = qcReportFile.GenerateReportHashcode();
            if (generatedHashcode == qcReportFile.storedQCReportHashcode)
            {
                foreach (QCReportItem qcReportItem in qcReportFile._QCItems)
                {
                    QCReportItem qcReportItemToReturn = new QCReportItem();

                    qcReportItemToReturn._ComplianceString = RemoveAllDataBeforeColon(qcReportItem._ComplianceString);
                    qcReportItemToReturn._DesignFilename = RemoveAllDataBeforeColon(qcReportItem._DesignFilename);
                    qcReportItemToReturn._ExceptionList = qcReportItem._ExceptionList;
                    qcReportItemToReturn._HashCodeString = RemoveAllDataBeforeColon(qcReportItem._HashCodeString);
                    qcReportItemToReturn._LastModifiedDate = RemoveAllDataBeforeColon(qcReportItem._LastModifiedDate);
                    qcReportItemToReturn._LastModifiedUser = RemoveAllDataBeforeColon(qcReportItem._LastModifiedUser);
                    qcReportItemToReturn._QCStatus = RemoveAllDataBeforeColon(qcReportItem._QCStatus);
                    qcReportItemToReturn._Rule = RemoveAllDataBeforeColon(qcReportItem._Rule);

                    allQCReportItems.Add(qcReportItemToReturn);
                }
            }
            else
            {
                MessageBox.Show("The QC Project Report file has been modified from its original state.  Please rerun QC Project Report Generator.");
            }
            return allQCReportItems;
        }

        /// <summary>
        /// Finds every QC report in the project and reads each one in turn. A report whose
        /// recomputed hash differs from its stored hash is skipped with a message. Items from the
        /// accepted reports are merged so that each relative path appears once, keeping the item
        /// with the latest modified date.
        /// </summary>
        private List<QCReportItem> GetAllQCdFilesFromAllQCProjectReports(string selectedFolderPath)
        {
            List<QCReportItem> allQCReportItems = new List<QCReportItem>();

            var allQCReportFiles = GetAllQCReportFilesInProjectFolder(selectedFolderPath);
            foreach (var qcpr in allQCReportFiles)
            {
                QCReportFile qcReportFile = new QCReportFile();
                qcReportFile.ReadQCReportFile(qcpr);
                qcReportFile.storedQCReportHashcode = qcReportFile.GetQCReportStoredHashCode(qcpr);
                string generatedHashcode = qcReportFile.GenerateReportHashcode();
                if (generatedHashcode == qcReportFile.storedQCReportHashcode)
                {
                    foreach (QCReportItem qcReportItem in qcReportFile._QCItems)
                    {
                        // Labels are stripped from each field. The modified date is also cut at
                        // the first 'F' and trimmed, so ConvertToDateTimeString receives only the
                        // date and time text.
                        var newReportItem = new QCReportItem
                        {
                            _ComplianceString = RemoveAllDataBeforeColon(qcReportItem._ComplianceString),
                            _DesignFilename = RemoveAllDataBeforeColon(qcReportItem._DesignFilename),
                            _ExceptionList = qcReportItem._ExceptionList,
                            _HashCodeString = RemoveAllDataBeforeColon(qcReportItem._HashCodeString),
                            _LastModifiedDate = RemoveAllDataBeforeColon(qcReportItem._LastModifiedDate).Split('F')[0].Trim(),
                            _LastModifiedUser = RemoveAllDataBeforeColon(qcReportItem._LastModifiedUser),
                            _QCStatus = RemoveAllDataBeforeColon(qcReportItem._QCStatus),
                            _Rule = RemoveAllDataBeforeColon(qcReportItem._Rule)
                        };
                        // A relative path already seen from an earlier item or report is merged
                        // rather than appended.
                        if (allQCReportItems.Any(x => GetRelativePath(x._DesignFilename) == GetRelativePath(newReportItem._DesignFilename)))
                        {
                            //duplicate item
                            QCReportItem keeper = new QCReportItem();
                            // Finds the stored item with the same key and compares modified times.
                            // The newer item wins, and on equal times the existing one stays. The
                            // winner replaces the stored item in place, so list order and
                            // uniqueness are kept.
                            int indextoremove = -1;
                            foreach (QCReportItem existingitem in allQCReportItems)
                            {
                                if (GetRelativePath(existingitem._DesignFilename) == GetRelativePath(newReportItem._DesignFilename))
                                {
                                    var existingdatetime = ConvertToDateTimeString(existingitem._LastModifiedDate);
                                    var newdatetime = ConvertToDateTimeString(newReportItem._LastModifiedDate);
                                    if (existingdatetime >= newdatetime)
                                    {
                                        keeper = existingitem;
                                    }
                                    else
                                    {
                                        keeper = newReportItem;
                                    }
                                    indextoremove = allQCReportItems.IndexOf(existingitem);
                                }
                            }
                            allQCReportItems[indextoremove] = keeper;

                        }
                        else
                            allQCReportItems.Add(newReportItem);
                    }
                }
                else
                {
                    // Names the rejected report; the loop continues with the remaining reports.
                    MessageBox.Show("QC Project Report File (" + qcpr + ") has been modified from its original state.  Please rerun QC Project Report Generator.");
                }
            }
            return allQCReportItems;
        }

        /// <summary>
        /// Parses text shaped like month/day/year hour:minute:second followed by an AM/PM token.
        /// Each numeric part is padded to two digits so ParseExact with the invariant culture
        /// accepts it; for example the time "9:5:3 PM" becomes "09:05:03 PM". Text with fewer
        /// slashes, spaces or colons makes an index or parse call throw.
        /// </summary>
        private DateTime ConvertToDateTimeString(string wrongDateString)
        {
            string datetocheck = "";
            //fix the 1 digit months
            string monthstring = wrongDateString.Split('/')[0];
            if (monthstring.Count() < 2)
            {
                monthstring = "0" + monthstring;
            }
            //fix the 1 digit day
            string daystring = wrongDateString.Split('/')[1];
            if (daystring.Count() < 2)
            {
                daystring = "0" + daystring;
            }
            string yearstring = wrongDateString.Split('/')[2].Split(' ')[0];
            string hourstring = wrongDateString.Split('/')[2].Split(' ')[1].Split(':')[0];
            if (hourstring.Count() < 2)
            {
                hourstring = "0" + hourstring;
            }
            string minstring = wrongDateString.Split('/')[2].Split(' ')[1].Split(':')[1];
            if (minstring.Count() < 2)
            {
                minstring = "0" + minstring;
            }
            string secundastring = wrongDateString.Split('/')[2].Split(' ')[1].Split(':')[2];
            if (secundastring.Count() < 2)
            {
                secundastring = "0" + secundastring;
            }
            // The AM/PM token is the third space-separated piece of the whole string.
            string part4string = wrongDateString.Split(' ')[2];
            datetocheck = monthstring + "/" + daystring + "/" + yearstring + " " + hourstring + ":" + minstring + ":" + secundastring + " " + part4string;
            return DateTime.ParseExact(datetocheck, "MM/dd/yyyy hh:mm:ss tt", System.Globalization.CultureInfo.InvariantCulture);
        }
        /// <summary>
        /// Walks every file under the folder. It keeps files whose full path contains "eng_data" or
        /// "_meta_info", in any case, and whose name starts with "qcprojectreport" or
        /// "projectqcreport". The folder test looks at the whole path, so a matching folder name
        /// above the project folder also qualifies.
        /// </summary>
        private List<string> GetAllQCReportFilesInProjectFolder(string selectedFolderPath)
        {
            List<string> qcreports = new List<string>();
            var individualFiles = Directory.GetFiles(selectedFolderPath, "*", SearchOption.AllDirectories).ToList();
            foreach (var file in individualFiles)
            {
                var filetocheck = Path.GetFileName(file).ToLower();
                if (file.ToLower().Contains("eng_data") || file.ToLower().Contains("_meta_info"))
                {
                    //qcprojectreports
                    if (filetocheck.StartsWith("qcprojectreport") || filetocheck.StartsWith("projectqcreport"))
                    {
                        qcreports.Add(file);
                    }
                }
            }
            return qcreports;
        }
        /// <summary>
        /// Counts design files by key extension, then splits every entry into the three report
        /// lists using the DGNorDWG flag. A design file lands in the no-issues list only when all
        /// checks pass. The null check on QCInspectedFile comes before the percentage parse, so
        /// &amp;&amp; short-circuiting keeps report-less files out of the parse.
        /// </summary>
        private void ProcessCounts(Dictionary<string, PVFile> allPVFiles)
        {
            totaldgns = 0;
            totalfiles = allPVFiles.Count();
            allDgnsWithIssues.Clear();
            allNonDgns.Clear();
            allDgnsWithoutIssues.Clear();

            foreach (string x in allPVFiles.Keys)
            {
                if (Path.GetExtension(x).ToLower() == ".dgn" || Path.GetExtension(x).ToLower() == ".dwg")
                {
                    totaldgns++;
                }
            }
            foreach (var y in allPVFiles.Values)
            {
                if (y.DGNorDWG)
                {
                    // The percentage is parsed again from the compliance text rather than read
                    // from Percentage. For example, 90 passes but 89, or -1 for a "Failed"
                    // compliance, sends the file to the issues list.
                    if ((y.CorrectFolder) && (y.ProjectIndex != -1) && (y.QCInspectedFile != null) && (Convert.ToInt32(GetPercentageFromString(y.QCInspectedFile._ComplianceString)) >= 90) && (y.PhysicalFile) && (y.ValidFileName)
                         && (y.CorrectFolder) && (y.HashVerified) && (y.Duplicate == false))
                    {
                        allDgnsWithoutIssues.Add(y);
                    }
                    else
                    {
                        allDgnsWithIssues.Add(y);
                    }
                }
                else
                {
                    allNonDgns.Add(y);
                }
            }
        }

        /// <summary>
        /// Returns the text before the first '%', or the whole string when there is no '%'. That
        /// text is replaced by "-1" when it contains "Failed". For example "87%..." gives "87".
        /// </summary>
        private static string GetPercentageFromString(string complianceString)
        {
            string percentageString = "-1";
            percentageString = complianceString.Split('%')[0];
            if (percentageString.Contains("Failed"))
            {
                percentageString = "-1";
            }
            return percentageString;
        }

        /// <summary>
        /// First pass: each file with a report item under the same relative key gets that item and
        /// QCInspected. HashVerified is set only when the report hash string equals the formatted
        /// SHA1 that Utilities computes for the file on disk. Second pass: report items with no
        /// matching file become entries with PhysicalFile false, keyed the same way, so they show
        /// as missing files in the tree and the report.
        /// </summary>
        private void UpdatePVFilesWithQCdFiles(Dictionary<string, PVFile> allPVFiles, Dictionary<string, QCReportItem> QCdFiles)
        {
            foreach (PVFile pvFile in allPVFiles.Values)
            {
                if (QCdFiles.ContainsKey(GetRelativePath(pvFile.FullFileName)))
                {
                    pvFile.QCInspectedFile = QCdFiles[GetRelativePath(pvFile.FullFileName)];
                    pvFile.QCInspected = true;
                    if (pvFile.DGNorDWG)
                    {
                        pvFile.DGNorDWG = true;
                    }
                    if (pvFile.QCInspectedFile._HashCodeString == Utilities.GetFormattedSHA1HashCode(pvFile.FullFileName))
                    {
                        pvFile.HashVerified = true;
                    }
                }
            }
            foreach (QCReportItem q in QCdFiles.Values)
            {
                if (!allPVFiles.ContainsKey(GetRelativePath(q._DesignFilename)))
                {
                    PVFile pvf = new PVFile();
                    pvf.FullFileName = q._DesignFilename;
                    pvf.FileName = GetRelativePath(q._DesignFilename);
                    // The report path may not contain the project folder, in which case this is
                    // -1; PopulateTreeView then attaches the entry under the first root node.
                    pvf.ProjectIndex = GetProjectIndexForFile(q._DesignFilename);
                    pvf.QCInspectedFile = q;
                    pvf.QCInspected = true;
                    pvf.PhysicalFile = false;
                    if (Path.GetExtension(q._DesignFilename).ToLower() == ".dgn" || Path.GetExtension(q._DesignFilename).ToLower() == ".dwg")
                    {
                        pvf.DGNorDWG = true;
                    }
                    allPVFiles.Add(GetRelativePath(pvf.FullFileName), pvf);
                }
            }
        }

        private void AreThereDuplicates(Dictionary<string, PVFile> pvFiles)
        {

        }

        /// <summary>
        /// Lists every file under the folder in sorted order and keys each by relative path.
        /// Duplicate is set on every file whose bare name, compared case-sensitively, occurs more
        /// than once anywhere in the tree. For example, two copies of "a.dgn" in different
        /// subfolders are both flagged.
        /// </summary>
        private Dictionary<string, PVFile> GetAllPhysicalFileList(string folderpath, Dictionary<string, QCReportItem> qcdFiles)
        {
            //this method gets all the files in the project folder and flags files whose names occur more than once.
            Dictionary<string, PVFile> allPhysicalFiles = new Dictionary<string, PVFile>();

            var individualFiles = Directory.GetFiles(folderpath, "*.*", SearchOption.AllDirectories).OrderBy(f => f).ToList();
            var duplicates = Directory.GetFiles(folderpath, "*", SearchOption.AllDirectories)
                .GroupBy(filePath => Path.GetFileName(filePath))
                .Where(files => files.Count() > 1);

            foreach (var file in individualFiles)
            {
                PVFile pvFile = new PVFile();
                pvFile.FullFileName = file;
                pvFile.FileName = GetRelativePath(file);
                pvFile.DGNorDWG = IsDesignFile(file);
                pvFile.PhysicalFile = true;
                var filestocheck = Path.GetFileName(pvFile.FileName);
                foreach (var y in duplicates)
                {
                    if (y.Key == filestocheck)
                    {
                        pvFile.Duplicate = true;
                    }
                }
                // Dictionary.Add throws if two paths reduce to the same relative key.
                allPhysicalFiles.Add(GetRelativePath(pvFile.FullFileName), pvFile);
            }
            return allPhysicalFiles;
        }

        /// <summary>
        /// Compares the extension case-insensitively, so ".DGN" and ".Dwg" both count as design
        /// files.
        /// </summary>
        private static bool IsDesignFile(string filename)
        {
            bool DGNorDWG = false;
            if (Path.GetExtension(filename).ToLower() == ".dgn" || Path.GetExtension(filename).ToLower() == ".dwg")
            {
                DGNorDWG = true;
            }
            return DGNorDWG;
        }

        /// <summary>
        /// Uses the last path segment equal to projectNumber, because the loop does not stop at the
        /// first match. For example, with projectNumber "P1", "C:\x\P1\eng\a.dgn" becomes
        /// "\P1\eng\a.dgn", with a leading backslash. Without a match the result is "P1\a.dgn",
        /// with no leading backslash. PopulateTreeView skips split index 0, so the leading
        /// backslash decides which segment is shown first.
        /// </summary>
        private string GetRelativePath(string fullFileName)
        {
            //converts the full file path to the relative path starting at the projectnumber folder.
            //if the file doesn't contain the project number folder, it returns the project number followed by the file name.
            string iFoldId = projectNumber;
            string[] foldArray = fullFileName.Split('\\', '/');

            string ltruncName = "";

            int intI = -1;

            for (int i = 0; i < foldArray.Count(); i++)
            {
                if (foldArray[i] == iFoldId)
                    intI = i;
            }

            if (intI == -1)
            {
                //if it doesn't have a folder truncation, get the last part of the foldArray for the truncation
                ltruncName = projectNumber + "\\" + foldArray.Last();
            }
            else
            {
                for (int j = intI; j < foldArray.Count(); j++)
                {
                    ltruncName = ltruncName + @"\" + foldArray[j];
                }
            }
            return ltruncName;
        }
        /// <summary>
        /// projectNumber ends up equal to the folder's own name, found by scanning the path
        /// segments. If no segment equals that name, the static field keeps its previous value.
        /// </summary>
        private void SetProjectNumber(string ProjectFile)
        {
            //this sets the project number global variable based on the project folder
            string projectmanagerpath = new DirectoryInfo(ProjectFile).Name;
            string[] fieldArray = ProjectFile.Split('\\', '/');

            int intI = 0;

            foreach (string field in fieldArray)
            {
                intI = intI + 1;
                if (field == projectmanagerpath)
                {
                    projectNumber = field;
                    break;
                }
            }
        }
        /// <summary>
        /// Drops everything up to and including the first colon and the single character after it.
        /// For example "Status: Passed" gives "Passed", and "File: C:\p\a.dgn" gives "C:\p\a.dgn"
        /// because later colons are kept. Empty text after the first colon gives "". Input with no
        /// colon throws IndexOutOfRangeException at split[1].
        /// </summary>
        private string RemoveAllDataBeforeColon(string completestring)
        {
            //this method removes the labels before the colon from the qcproject report file. 
            int i = completestring.IndexOf(':');
            string[] split = completestring.Split(':');
            if (split[1] == "")
            {
                return "";
            }
            
            return completestring.Substring(i + 2);
        }

        /// <summary>
        /// Returns the index of the last path segment equal to projectNumber, or -1 if none
        /// matches. For example "C:\x\P1\a.dgn" with "P1" gives 2.
        /// </summary>
        private int GetProjectIndexForFile(string fullFileName)
        {
            //this method returns the position of the project number folder in the file path, or -1 if it is not there.

            string[] foldArray = fullFileName.Split('\\', '/');

            int intI = -1;

            for (int i = 0; i < foldArray.Count(); i++)
            {
                if (foldArray[i] == projectNumber)
                    intI = i;
            }
            return intI;
        }
        /// <summary>
        /// Rebuilds the tree and recreates the four grid columns. DisplayOpeningView and
        /// treeView1_AfterSelect fill cells by position in this order, and Sort finds the column by
        /// the name "Status".
        /// </summary>
        private void RefreshTreeView(Dictionary<string, PVFile> PhysicalFiles)
        {
            //this method takes all the files and assigns them to the treeview and assigns folder and file colors based on the verification information contained in each file
            treeView1.Nodes.Clear();
            dataGridView1.Columns.Clear();
            treeView1.PathSeparator = "\\";

            PopulateTreeView(treeView1, PhysicalFiles, '\\');

            dataGridView1.Columns.Add("File", "File");
            dataGridView1.Columns.Add("Folder", "Folder");
            dataGridView1.Columns.Add("Status", "Status");
            dataGridView1.Columns.Add("Issue", "Issue");
            dataGridView1.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill;


        }

        /// <summary>
        /// Collects nodes depth-first, placing each node before its children.
        /// </summary>
        private void getallTreeNode(TreeNodeCollection nodes, List<TreeNode> ltn)
        {
            //this is a method to collect all the tree nodes into a list.
            foreach (TreeNode tn in nodes)
            {
                ltn.Add(tn);

                if (tn.Nodes.Count > 0)
                {
                    getallTreeNode(tn.Nodes, ltn);
                }
            }
        }




        /// <summary>
        /// Builds one node per path segment. Each node's key is the cumulative path with a trailing
        /// separator, and its text is the segment; for example "\P1\eng\a.dgn" makes keys "P1\",
        /// "P1\eng\" and "P1\eng\a.dgn\". Keys are sorted deepest first, and Find with
        /// searchAllChildren reuses nodes that already exist. Only newly created file nodes get a
        /// color from DetermineFileColor; reused file nodes only get their Tag. A final pass
        /// recolors the whole tree.
        /// </summary>
        private static void PopulateTreeView(TreeView treeView, Dictionary<string, PVFile> incomingPVFiles, char pathSeparator)
        {
            TreeNode lastNode = null;
            string lsubPathAgg;
            var list = incomingPVFiles.OrderByDescending(f => f.Key.Split('\\').Count());
            foreach (KeyValuePair<string, PVFile> file in list)
            {
                lsubPathAgg = string.Empty;
                for (int i = 1; i < file.Key.Split(pathSeparator).Count(); i++)
                {
                    // Entries without the project folder in their path are forced under the first
                    // root node, which must already exist when they are reached.
                    if (file.Value.ProjectIndex == -1)
                    {
                        lastNode = treeView.Nodes[0];
                    }
                    lsubPathAgg += file.Key.Split(pathSeparator)[i] + pathSeparator;
                    TreeNode[] nodes = treeView.Nodes.Find(lsubPathAgg, true);
                    if (nodes.Length == 0)
                    {
                        if (lastNode == null)
                        {
                            lastNode = treeView.Nodes.Add(lsubPathAgg, file.Key.Split(pathSeparator)[i]);
                        }
                        else
                        {
                            lastNode = lastNode.Nodes.Add(lsubPathAgg, file.Key.Split(pathSeparator)[i]);
                            if (Path.GetExtension(lastNode.Text) != "")
                            {
                                lastNode.Tag = file.Value;
                                lastNode.ForeColor = DetermineFileColor(file.Value);
                            }
                        }
                    }
                    else
                    {
                        lastNode = nodes[0];
                        if (Path.GetExtension(lastNode.Text) != "")
                        {
                            lastNode.Tag = file.Value;
                        }
                    }
                }
            }
            // Folder colors depend on file colors, so this pass runs only after every file node
            // has been created.
            var zNodes = treeView.Nodes;
            foreach (TreeNode treeNode in zNodes)
            {
                VerifyFolderTreeNodeColor(treeNode);
            }
        }

        /// <summary>
        /// Starts from red and only upgrades. A design file turns green only when every check
        /// passes: report item present, hash verified, percentage at least 90, on disk, not
        /// duplicated, valid name, correct folder and inside the project folder. A project
        /// properties file turns green only when its allProjectProperties entry has every flag set
        /// and that list holds exactly one entry. Any other file is black, meaning not checked.
        /// </summary>
        private static Color DetermineFileColor(PVFile filetocheck)
        {
            //this determines if a file should be colore red, green, or black.
            //red = fails
            //green = pass
            //black = doesn't apply.
            Color colortoreturn;
            colortoreturn = new Color();
            colortoreturn = Color.Red;
            if (filetocheck.DGNorDWG)
            {
                if (filetocheck.QCInspectedFile != null)
                {
                    if (filetocheck.HashVerified)
                    {
                        if (filetocheck.Percentage >= 90)
                        {
                            if (filetocheck.PhysicalFile)
                            {
                                if (filetocheck.Duplicate == false)
                                {
                                    if (filetocheck.ValidFileName)
                                    {
                                        if (filetocheck.CorrectFolder)
                                        {
                                            if (filetocheck.ProjectIndex != -1)
                                            {
                                                colortoreturn = Color.Green;
                                            }
                                        }
                                    }
                                }
                            }
                        }

                    }
                }
            }
            else
            {
                if (Path.GetFileName(filetocheck.FileName).ToLower().StartsWith("projectproperties"))
                {
                    foreach (ProjectPropertiesFile ppf in allProjectProperties)
                    {

                        // Entries are matched by relative path; with no matching entry the color
                        // stays red.
                        if (ppf.FileName == filetocheck.FileName)
                        {
                            if (ppf.projectPropertiesExists)
                            {
                                if (ppf.correctProjectPropertiesFileName)
                                {
                                    if (ppf.projectPropertiesExistsInMetaFolder)
                                    {
                                        if (ppf.correctExtension)
                                        {
                                            if (allProjectProperties.Count == 1)
                                            {
                                                colortoreturn = Color.Green;
                                            }
                                            else
                                            {
                                                colortoreturn = Color.Red;
                                            }
                                        }
                                        else
                                        {
                                            colortoreturn = Color.Red;
                                        }
                                    }
                                    else
                                    {
                                        colortoreturn = Color.Red;
                                    }
                                }
                                else
                                {
                                    colortoreturn = Color.Red;
                                }
                            }
                            else
                            {
                                colortoreturn = Color.Red;
                            }
                        }
                    }
                }
                else
                {
                    colortoreturn = Color.Black;
                }
            }
            return colortoreturn;
        }

        /// <summary>
        /// True unless the status text contains "invalid filename" in any case.
        /// </summary>
        private static bool ValidFileNameCheck(string statusString)
        {
            bool Exists = true;
            if (statusString.ToLower().Contains("invalid filename"))
            {
                Exists = false;
            }
            return Exists;
        }

        /// <summary>
        /// True unless the status text contains the wrong-discipline-folder phrase, matched in any
        /// case.
        /// </summary>
        private static bool CorrectFolderCheck(string statusString)
        {
            bool Exists = true;
            if (statusString.ToLower().Contains("file not located in correct discipline folder"))
            {
                Exists = false;
            }
            return Exists;
        }
        /// <summary>
        /// Fills the grid for the selected node. A file node first gets its own row; it counts as a
        /// file only when it has a Tag, an extension, and a file name equal to the node text. Every
        /// descendant then follows, as in DisplayOpeningView. Folder nodes have no Tag, so only
        /// their contents are listed. The status label reports the folder and file counts.
        /// </summary>
        private void treeView1_AfterSelect(object sender, TreeViewEventArgs e)
        {
            int totalFolders = 0;
            int totalFiles = 0;
            PVFile incomingfile = (PVFile)e.Node.Tag;
            dataGridView1.Rows.Clear();
            tempNodes.Clear();


            if (incomingfile != null)
            {
                if (Path.GetExtension(incomingfile.FullFileName) != "" && Path.GetFileName(incomingfile.FullFileName) == e.Node.Text)
                {
                    DataGridViewRow row = new DataGridViewRow();
                    row.CreateCells(dataGridView1);
                    row.Cells[0].Value = Path.GetFileName(incomingfile.FullFileName);
                    row.Cells[1].Value = new DirectoryInfo(incomingfile.FullFileName).Parent;
                    if (e.Node.ForeColor == Color.Red)
                    {
                        row.DefaultCellStyle.BackColor = Color.Pink;
                        row.Cells[2].Value = "Fail";
                        dataGridView1.Rows.Add(row);
                        List<string> problems = GetProblemsWithFile(incomingfile);
                        row.Cells[3].Value = problems[0];
                    }
                    else if (e.Node.ForeColor == Color.Green)
                    {
                        row.DefaultCellStyle.BackColor = Color.LightGreen;
                        row.Cells[2].Value = "Pass";
                        row.Cells[3].Value = "No issues found.";
                        dataGridView1.Rows.Add(row);
                    }
                    else
                    {
                        row.DefaultCellStyle.BackColor = Color.White;
                        dataGridView1.Rows.Add(row);
                    }
                    totalFiles++;
                }
            }
            RecurseTreeNodesForFolderDisplay(e.Node);
            foreach (TreeNode node in tempNodes)
            {
                if (Path.GetExtension(node.Text) == "")
                {
                    totalFolders++;
                }
                else
                {
                    PVFile projectFile = (PVFile)node.Tag;
                    DataGridViewRow row = new DataGridViewRow();
                    row.CreateCells(dataGridView1);
                    row.Cells[0].Value = Path.GetFileName(projectFile.FullFileName);
                    row.Cells[1].Value = new DirectoryInfo(projectFile.FullFileName).Parent;
                    if (node.ForeColor == Color.Red)
                    {
                        row.DefaultCellStyle.BackColor = Color.Pink;
                        row.Cells[2].Value = "Fail";
                        dataGridView1.Rows.Add(row);
                        List<string> problems = GetProblemsWithFile(projectFile);
                        row.Cells[3].Value = problems[0];
                    }
                    else if (node.ForeColor == Color.Green)
                    {
                        row.DefaultCellStyle.BackColor = Color.LightGreen;
                        row.Cells[2].Value = "Pass";
                        row.Cells[3].Value = "No Issues found.";
                        dataGridView1.Rows.Add(row);
                    }
                    else
                    {
                        row.DefaultCellStyle.BackColor = Color.White;
                        dataGridView1.Rows.Add(row);
                    }
                    totalFiles++;
                }
            }
            // Resets the splitter on every selection; for example a 996-pixel-wide container puts
            // the tree pane at 249 pixels.
            ResizeSplitContainer();
            dataGridView1.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill;
            dataGridView1.Sort(dataGridView1.Columns["Status"], ListSortDirection.Descending);
            toolStripStatusLabel1.Text = totalFolders.ToString() + " folders found. " + totalFiles.ToString() + " files found.";
        }

        /// <summary>
        /// Joins every problem that applies into one comma-separated string and returns it as the
        /// only element of a list; it is empty when nothing applies. The checks run in a fixed
        /// order: missing on disk, project-properties problems or absence from any report, failed
        /// QC status, duplicate, and hash mismatch.
        /// </summary>
        private List<string> GetProblemsWithFile(PVFile fileData)
        {
            List<string> problems = new List<string>();
            string problem = "";
            if (fileData.QCInspected)
            {
                if (fileData.PhysicalFile == false)
                {
                    if (problem != "")
                    {
                        problem += ",";

                    }
                    problem += "Exists in a QC report but doesn't exist in the project.";
                }

            }
            // Project properties files never get a report item, so their problems come from the
            // matching allProjectProperties entry instead.
            if (fileData.QCInspectedFile == null)
            {
                if (Path.GetFileName(fileData.FileName).ToLower().StartsWith("projectproperties"))
                {
                    if (allProjectProperties.Count > 1)
                    {
                        if (problem != "")
                        {
                            problem += ",";

                        }
                        problem += "Multiple project properties files found in project folder.";
                    }
                    foreach (ProjectPropertiesFile fl in allProjectProperties)
                    {
                        if (fl.FileName == fileData.FileName)
                        {
                            if (fl.projectPropertiesExists == false)
                            {
                                if (problem != "")
                                {
                                    problem += ",";

                                }
                                problem += "No ProjectProperties.xml file found in project _meta_info folder.";
                            }
                            else
                            {
                                if (!fl.correctExtension)
                                {
                                    if (problem != "")
                                    {
                                        problem += ",";

                                    }
                                    problem += "The project properties file can only have .xml as the extension.";
                                }
                                if (!fl.projectPropertiesExistsInMetaFolder)
                                {
                                    if (problem != "")
                                    {
                                        problem += ",";

                                    }
                                    problem += "The project properties file should only exist in the _meta_info folder.";
                                }
                                if (!fl.correctProjectPropertiesFileName)
                                {
                                    if (problem != "")
                                    {
                                        problem += ",";

                                    }
                                    problem += "Incorrect filename.";
                                }
                            }
                        }
                    }
                }
                else
                {
                    problem += "Doesn't exist in a QC report but exists in the project folder.";
                }
            }

            // The failure reason is taken from the report status text through GetFailedQCStatus.
            if ((fileData.QCInspectedFile != null) && (fileData.QCInspectedFile._QCStatus.Contains("Failed")))
            {
                if (problem != "")
                {
                    problem += ",";
                }
                problem += GetFailedQCStatus(fileData.QCInspectedFile._QCStatus);
            }

            if ((fileData.QCInspectedFile != null) && (fileData.Duplicate == true))
            {
                if (problem != "")
                {
                    problem += ",";
                }
                problem += "Duplicate File";
            }

            if ((fileData.QCInspectedFile != null) && (fileData.PhysicalFile) && (fileData.HashVerified == false))
            {
                if (problem != "")
                {
                    problem += ",";
                }
                problem += "File content does not match content from Project QC Report.";
            }
            problems.Add(problem);
            return problems;
        }

        /// <summary>
        /// A status containing "&lt;90%" maps to a fixed message. Any other status returns the text
        /// between the first '(' and the next ')'; for example "Failed (Invalid Filename)" gives
        /// "Invalid Filename". A status without '(' throws IndexOutOfRangeException.
        /// </summary>
        private string GetFailedQCStatus(string qCStatus)
        {
            //parese out the failure message
            string transformedString = "";
            if (qCStatus.Contains("<90%"))
            {
                transformedString = "<90% per Northwind CADD Rule Tables.  See CADD Manual.";
            }
            else
            {
                transformedString = qCStatus.Split('(')[1].Split(')')[0];
            }
            return transformedString;
        }

        /// <summary>
        /// Leaves: non-design files are set to black, except project properties names. Those become
        /// green when the extension is .xml and the node is not already red, and red otherwise.
        /// Design leaves become green unless they are already red. A folder becomes green unless it
        /// or any leaf below it is red, and its children are then processed. Black and uncolored
        /// leaves count as passing, so a folder holding only black files turns green.
        /// </summary>
        private static void VerifyFolderTreeNodeColor(TreeNode treeNode)
        {
            if (treeNode.Nodes.Count == 0)
            {
                if (Path.GetExtension(treeNode.Text.ToLower()) != ".dgn" && Path.GetExtension(treeNode.Text.ToLower()) != ".dwg")
                {
                    if (treeNode.Text.ToLower().StartsWith("projectproperties"))
                    {
                        if (Path.GetExtension(treeNode.Text).ToLower() == ".xml")
                        {
                            if (areAllNodesGreen(treeNode))
                            {
                                treeNode.ForeColor = Color.Green;
                            }
                            else
                            {
                                treeNode.ForeColor = Color.Red;
                            }
                        }
                        else
                        {
                            treeNode.ForeColor = Color.Red;
                        }
                    }
                    else
                    {
                        treeNode.ForeColor = Color.Black;
                    }
                }
                else
                {
                    if (areAllNodesGreen(treeNode))
                    {
                        treeNode.ForeColor = Color.Green;
                    }
                    else
                    {
                        treeNode.ForeColor = Color.Red;
                    }
                }
            }
            else
            {
                if (areAllNodesGreen(treeNode))
                {
                    treeNode.ForeColor = Color.Green;
                }
                else
                {
                    treeNode.ForeColor = Color.Red;
                }
                foreach (TreeNode newNode in treeNode.Nodes)
                {
                    VerifyFolderTreeNodeColor(newNode);
                }
            }
        }

        /// <summary>
        /// Shared buffer of collected descendants; each caller clears it before calling
        /// RecurseTreeNodesForFolderDisplay.
        /// </summary>
        private static List<TreeNode> tempNodes = new List<TreeNode>();
        /// <summary>
        /// Appends every descendant, parent before children, and leaves out the starting node.
        /// </summary>
        private static void RecurseTreeNodesForFolderDisplay(TreeNode treeNode)
        {
            foreach (TreeNode childNode in treeNode.Nodes)
            {
                tempNodes.Add(childNode);
                RecurseTreeNodesForFolderDisplay(childNode);
            }
        }

        /// <summary>
        /// Returns false when the node itself is red, when any leaf below it is red, or when a
        /// folder below it fails the same test. Any other color, including black or the default,
        /// counts as passing.
        /// </summary>
        private static bool areAllNodesGreen(TreeNode nodeToCheck)
        {
            //a method to check if all of the children under a folder node are colored green.
            //if so, the father is colored green.
            if (nodeToCheck.ForeColor == Color.Red)
            {
                return false;
            }
            else
            {
                foreach (TreeNode childNode in nodeToCheck.Nodes)
                {
                    if (childNode.Nodes.Count == 0)
                    {
                        if (childNode.ForeColor == Color.Red)
                        {
                            return false;
                        }
                    }
                    else
                    {
                        if (!areAllNodesGreen(childNode))
                        {
                            return false;
                        }
                    }
                }
                return true;
            }
        }
        private void ResizeSplitContainer()
        {
            splitContainer1.SplitterDistance = (int)(splitContainer1.ClientSize.Width * .25);
        }


        /// <summary>
        /// Runs the report in interactive mode, so the written file is opened afterward.
        /// </summary>
        public void createReportToolStripMenuItem_Click(object sender, EventArgs e)
        {
           RunProjectReport(null);
          
        }
        /// <summary>
        /// Requires a project path and an existing _meta_info folder under it. The report uses the
        /// lists from the last run of RunProjectVerifier. A non-null args suppresses opening the
        /// file, so the report can be written without user interaction.
        /// </summary>
        public void RunProjectReport(string[] args)
        {
            if (selectedFolderPath != null)
            {
                if (Directory.Exists(selectedFolderPath + @"\_meta_info"))
                {
                    CreateHTMLReport(allDgnsWithIssues, allDgnsWithoutIssues, allNonDgns, args);
                }
                else
                {
                    MessageBox.Show("Not a valid project directory.");
                }
            }
            else
            {
                MessageBox.Show("You must open a project first.");
            }
        }

        /// <summary>
        /// Overwrites the same report file in the _meta_info folder on every run. Process.Start on
        /// the file path opens it with the program associated with .html files. The list parameters
        /// are not used; BuildBody reads the form's fields.
        /// </summary>
        private void CreateHTMLReport(List<PVFile> allDgnsWithIssues, List<PVFile> allDgnsWithoutIssues, List<PVFile> allNonDgns, string[] args)
        {
            string reportpath = selectedFolderPath + @"\_meta_info\ProjectValidatorReport.html";
            string html = BuildHTML();
            File.WriteAllText(reportpath, html);
            if (args == null)
            {
                System.Diagnostics.Process.Start(reportpath);
            }
        }

        /// <summary>
        /// The header opens the html and head elements and the footer closes html, so the three
        /// parts only form a complete page together.
        /// </summary>
        private string BuildHTML()
        {
            string outstring = "";
            outstring += BuildHeader();
            outstring += BuildBody();
            outstring += BuildFooter();
            return outstring;

        }

        /// <summary>
        /// Emits the page script. Clicking an accordion button toggles "active" and switches the
        /// following panel's maxHeight between its scrollHeight, which opens it, and null, which
        /// returns it to the CSS height of 0. Clicking a header cell re-sorts every row after the
        /// first: numerically when both cells are numbers, otherwise with localeCompare.
        /// </summary>
        private string BuildFooter()
        {
            string outstring = "";
            outstring += "<script type=\"text/javascript\">" + Environment.NewLine;
            outstring += "var acc = document.getElementsByClassName(\"accordion\");" + Environment.NewLine;
            outstring += "var i;" + Environment.NewLine;

            outstring += "for (i = 0; i < acc.length; i++) {" + Environment.NewLine;
            outstring += "acc[i].addEventListener(\"click\", function() {" + Environment.NewLine;
            outstring += "this.classList.toggle(\"active\");" + Environment.NewLine;
            outstring += "var panel = this.nextElementSibling;" + Environment.NewLine;
            outstring += "if (panel.style.maxHeight){" + Environment.NewLine;
            outstring += "panel.style.maxHeight = null;" + Environment.NewLine;
            outstring += "} else {" + Environment.NewLine;
            outstring += "panel.style.maxHeight = panel.scrollHeight + \"px\";" + Environment.NewLine; 
            outstring += "}" + Environment.NewLine;
            outstring += "});" + Environment.NewLine;
            outstring += "}" + Environment.NewLine;

            outstring += "const getCellValue = (tr, idx) => tr.children[idx].innerText || tr.children[idx].textContent;" + Environment.NewLine;

            outstring += "const comparer = (idx, asc) => (a, b) => ((v1, v2) => v1 !== '' && v2 !== '' && !isNaN(v1) && !isNaN(v2) ? v1 - v2 : v1.toString().localeCompare(v2))(getCellValue(asc ? a : b, idx), getCellValue(asc ? b : a, idx));" + Environment.NewLine;

            outstring += "document.querySelectorAll('th').forEach(th => th.addEventListener('click', (() => {" + Environment.NewLine;
            outstring += "const table = th.closest('table');" + Environment.NewLine;
            outstring += "Array.from(table.querySelectorAll('tr:nth-child(n+2)'))" + Environment.NewLine;
            // The direction flag lives on this, which inside these arrow functions is the script's
            // global object, so the direction flips on each header click across all tables.
            outstring += ".sort(comparer(Array.from(th.parentNode.children).indexOf(th), this.asc = !this.asc))" + Environment.NewLine;
            outstring += ".forEach(tr => table.appendChild(tr) );" + Environment.NewLine;
            outstring += "})));" + Environment.NewLine; 

            outstring += "</script>" + Environment.NewLine;

            outstring += "</html>" + Environment.NewLine;
            return outstring;
        }

        /// <summary>
        /// Writes four collapsible sections: design files with issues, design files without issues,
        /// non-design files, and project properties entries. Every name is HTML-encoded before
        /// output. In the issues table, each row writes one name cell and seven status cells in the
        /// same order as the eight headers, so adding a column needs both a header and a matching
        /// cell call.
        /// </summary>
        private string BuildBody()
        {
            string outstring = "";
            outstring += "<body>" + Environment.NewLine;
            outstring += "<h2>Project " + System.Net.WebUtility.HtmlEncode(projectNumber) + " Validation Report</h2>" + Environment.NewLine;
            outstring += "<p>Report Date: " + DateTime.Now.ToString() + "</p>" + Environment.NewLine;
            outstring += "<p>Report Created By: " + System.Net.WebUtility.HtmlEncode(WindowsIdentity.GetCurrent().Name) + "</p>" + Environment.NewLine;
            // The design total is the sum of the two design lists, so it includes report-only
            // entries that are not on disk.
            outstring += "<p>Total Design Files in Project: " + (allDgnsWithIssues.Count() + allDgnsWithoutIssues.Count()).ToString() + "</p>" + Environment.NewLine;
            outstring += "<p>Total Non-Design Files in Project: " + allNonDgns.Count().ToString() + "</p>" + Environment.NewLine;
            //design files with issues section
            outstring += "<button class=\"accordion\">Design Files with Issues (" + allDgnsWithIssues.Count().ToString() + ")</button>" + Environment.NewLine;
            outstring += "<div class=\"panel\">" + Environment.NewLine;
            outstring += "<table>" + Environment.NewLine;
            outstring += "<th style=\"color:blue;\">Folder\\File</th>"+Environment.NewLine;
            outstring += "<th style=\"color:blue;\">Incorrect Folder</th>" + Environment.NewLine;
            outstring += "<th style=\"color:blue;\">File Altered since QC Report</th>" + Environment.NewLine;
            outstring += "<th style=\"color:blue;\">File Missing since QC Report</th>" + Environment.NewLine;
            outstring += "<th style=\"color:blue;\">File Added since QC Report</th>" + Environment.NewLine;
            outstring += "<th style=\"color:blue;\">Duplicate</th>" + Environment.NewLine;
            outstring += "<th style=\"color:blue;\">Invalid Filename</th>" + Environment.NewLine;
            outstring += "<th style=\"color:blue;\"><90%</th>" + Environment.NewLine;

            foreach (PVFile file in allDgnsWithIssues)
            {
                outstring += "<tr>" + Environment.NewLine;
                outstring += "<td>" + System.Net.WebUtility.HtmlEncode(file.FileName) + "</td>" + Environment.NewLine;
                outstring += IncorrectFolderStatus(file);
                outstring += FileAlteredSinceStatus(file);
                outstring += FileMissingSinceStatus(file);
                outstring += FileAddedSinceStatus(file);
                outstring += DuplicateStatus(file);
                outstring += InvalidFilenameStatus(file);
                outstring += PercentageStatus(file);
                outstring += "</tr>" + Environment.NewLine;
            }
            outstring += "</table>" + Environment.NewLine;
            outstring += "</div>" + Environment.NewLine;

            //design files with no issues
            outstring += "<button class=\"accordion\">Design Files with No Issues ("
                + allDgnsWithoutIssues.Count().ToString() + ")</button>" + Environment.NewLine;
            outstring += "<div class=\"panel\">" + Environment.NewLine;
            outstring += "<table>" + Environment.NewLine;
            outstring += "<th>Folder\\File</th>" + Environment.NewLine;
            outstring += "<th>QC Check Percent</th>" + Environment.NewLine;

            foreach (PVFile file in allDgnsWithoutIssues)
            {
                outstring += "<tr>" + Environment.NewLine;
                outstring += "<td>" + System.Net.WebUtility.HtmlEncode(file.FileName) + "</td>" + Environment.NewLine;
                // QCInspectedFile is present here, because ProcessCounts puts a file in this list
                // only when it has a report item.
                outstring += "<td>" + System.Net.WebUtility.HtmlEncode(file.QCInspectedFile._ComplianceString) + "</td>" + Environment.NewLine;
                outstring += "</tr>" + Environment.NewLine;
            }
            outstring += "</table>" + Environment.NewLine;
            outstring += "</div>" + Environment.NewLine;
            //non design files in project
            outstring += "<button class=\"accordion\">Non-Design Files in Project ("
                + allNonDgns.Count().ToString() + ")</button>" + Environment.NewLine;
            outstring += "<div class=\"panel\">" + Environment.NewLine;
            foreach (PVFile file in allNonDgns)
            {
                outstring += "<p>" + Environment.NewLine;
                outstring += System.Net.WebUtility.HtmlEncode(file.FileName) + Environment.NewLine;
                outstring += "</p>" + Environment.NewLine;
            }
            outstring += "</div>" + Environment.NewLine;
            //project properties
            outstring += "<button class=\"accordion\">ProjectProperties("+allProjectProperties.Count.ToString()+")</button>" + Environment.NewLine;
            outstring += "<div class=\"panel\">" + Environment.NewLine;
            outstring += "<table>" + Environment.NewLine;
            outstring += "<th style=\"color:blue;\">Folder\\File</th>" + Environment.NewLine;
            outstring += "<th style=\"color:blue;\">Doesn't Exist</th>" + Environment.NewLine;
                outstring += "<th style=\"color:blue;\">Doesn't Exist In _meta_info Folder</th>" + Environment.NewLine;
            outstring += "<th style=\"color:blue;\">Multiple Project Properties Files</th>" + Environment.NewLine;        
            outstring += "<th style=\"color:blue;\">Filename Does Not Start With ProjectProperties</th>" + Environment.NewLine;

            // Each row writes a name cell and four status cells, matching the five headers. The
            // multiple-files cell is the same on every row, since it depends only on the list
            // size.
            foreach (ProjectPropertiesFile file in allProjectProperties)
            {
                outstring += "<tr>" + Environment.NewLine;
                outstring += "<td>" + System.Net.WebUtility.HtmlEncode(file.FileName) + "</td>" + Environment.NewLine;
                outstring += ProjectPropertiesExists(file);
                outstring += ProjectPropertiesExistsInMetaFolder(file);
                outstring += ProjectPropertiesMoreThan1();
                outstring += ProjectPropertiesFilenameNotExact(file);
                outstring += "</tr>" + Environment.NewLine;

            }
            outstring += "</table>" + Environment.NewLine;
            outstring += "</div>" + Environment.NewLine;
            outstring += "</body>" + Environment.NewLine;

            return outstring;
        }



        /// <summary>
        /// This and the following status helpers share one pattern: an empty white centered cell by
        /// default, and a pink cell with "X" when the checked condition fails.
        /// </summary>
        private string ProjectPropertiesExists(ProjectPropertiesFile file)
        {
            string issuevalue = "<td style=\"background-color: #ffffff;text-align:center;\"></td>" + Environment.NewLine;
            if (file.projectPropertiesExists == false)
            {
                issuevalue = "<td style=\"background-color: #ffad99;text-align:center;\">X</td>" + Environment.NewLine;
            }
            return issuevalue;

        }

        private string ProjectPropertiesExistsInMetaFolder(ProjectPropertiesFile file)
        {
            string issuevalue = "<td style=\"background-color: #ffffff;text-align:center;\"></td>" + Environment.NewLine;
            if (file.projectPropertiesExistsInMetaFolder == false)
            {
                issuevalue = "<td style=\"background-color: #ffad99;text-align:center;\">X</td>" + Environment.NewLine;
            }
            return issuevalue;
        }

        /// <summary>
        /// Marks the cell when correctProjectPropertiesFileName is false.
        /// </summary>
        private string ProjectNumberDefineDoesntMatch(ProjectPropertiesFile file)
        {
            string issuevalue = "<td style=\"background-color: #ffffff;text-align:center;\"></td>" + Environment.NewLine;
            if (file.correctProjectPropertiesFileName == false)
            {
                issuevalue = "<td style=\"background-color: #ffad99;text-align:center;\">X</td>" + Environment.NewLine;
            }
            return issuevalue;

        }
        private string ProjectPropertiesFilenameNotExact(ProjectPropertiesFile file)
        {
            string issuevalue = "<td style=\"background-color: #ffffff;text-align:center;\"></td>" + Environment.NewLine;
            if (file.correctProjectPropertiesFileName == false)
            {
                issuevalue = "<td style=\"background-color: #ffad99;text-align:center;\">X</td>" + Environment.NewLine;
            }
            return issuevalue;

        }
        private string ProjectPropertiesMoreThan1()
        {
            string issuevalue = "<td style=\"background-color: #ffffff;text-align:center;\"></td>" + Environment.NewLine;
            if (allProjectProperties.Count > 1)
            {
                issuevalue = "<td style=\"background-color: #ffad99;text-align:center;\">X</td>" + Environment.NewLine;
            }
            return issuevalue;
        }
        /// <summary>
        /// Only files that appear in a QC report can be flagged.
        /// </summary>
        private string InvalidFilenameStatus(PVFile file)
        {
            string issuevalue = "<td style=\"background-color: #ffffff;text-align:center;\"></td>" + Environment.NewLine;
            if (file.QCInspected)
            {
                if (file.ValidFileName == false)
                {
                    issuevalue = "<td style=\"background-color: #ffad99;text-align:center;\">X</td>" + Environment.NewLine;
                }
            }
            return issuevalue;
        }
        private string DuplicateStatus(PVFile file)
        {
            string issuevalue = "<td style=\"background-color: #ffffff;text-align:center;\"></td>" + Environment.NewLine;
            if (file.Duplicate == true)
            {
                issuevalue = "<td style=\"background-color: #ffad99;text-align:center;\">X</td>" + Environment.NewLine;
            }
            return issuevalue;
        }
        /// <summary>
        /// Flags files on disk that appear in no accepted QC report.
        /// </summary>
        private string FileAddedSinceStatus(PVFile file)
        {
            string issuevalue = "<td style=\"background-color: #ffffff;text-align:center;\"></td>" + Environment.NewLine;
            if (file.PhysicalFile)
            {
                if (file.QCInspected == false)
                {
                    issuevalue = "<td style=\"background-color: #ffad99;text-align:center;\">X</td>" + Environment.NewLine;
                }
            }
            return issuevalue;
        }

        /// <summary>
        /// Flags report items that have no matching file on disk.
        /// </summary>
        private string FileMissingSinceStatus(PVFile file)
        {
            string issuevalue = "<td style=\"background-color: #ffffff;text-align:center;\"></td>" + Environment.NewLine;
            if (file.QCInspected)
            {
                if (file.PhysicalFile == false)
                {
                    issuevalue = "<td style=\"background-color: #ffad99;text-align:center;\">X</td>" + Environment.NewLine;
                }
            }
            return issuevalue;
        }

        /// <summary>
        /// Flags files on disk whose current hash differs from the one recorded in their report.
        /// </summary>
        private string FileAlteredSinceStatus(PVFile file)
        {
            string issuevalue = "<td style=\"background-color: #ffffff;text-align:center;\"></td>" + Environment.NewLine;
            if (file.QCInspected)
            {
                if (file.PhysicalFile)
                {
                    if (file.HashVerified == false)
                    {
                        issuevalue = "<td style=\"background-color: #ffad99;text-align:center;\">X</td>" + Environment.NewLine;
                    }
                }
            }
            return issuevalue;
        }

        /// <summary>
        /// Flags inspected files below 90, including -1 from a "Failed" compliance. The flag is not
        /// set when the status mentions an invalid filename or the in-correct discipline folder
        /// phrase.
        /// </summary>
        private string PercentageStatus(PVFile file)
        {
            string issuevalue = "<td style=\"background-color: #ffffff;text-align:center;\"></td>" + Environment.NewLine;
            if (file.QCInspected)
            {
                if (file.Percentage < 90)
                {
                    if (file.QCInspectedFile._QCStatus.ToLower().Contains("invalid filename") == false && file.QCInspectedFile._QCStatus.ToLower().Contains("file located in in-correct discipline folder") == false)
                    {
                        issuevalue = "<td style=\"background-color: #ffad99;text-align:center;\">X</td>" + Environment.NewLine;
                    }
                }
            }
            return issuevalue;
        }
        private string IncorrectFolderStatus(PVFile file)
        {
            string issuevalue = "<td style=\"background-color: #ffffff;text-align:center;\"></td>" + Environment.NewLine;
            if (file.QCInspected)
            {
                if (file.CorrectFolder == false)
                {
                    issuevalue = "<td style=\"background-color: #ffad99;text-align:center;\">X</td>" + Environment.NewLine;
                }
            }
            return issuevalue;
        }
        /// <summary>
        /// Emits the page start and the styles: accordion buttons with a marker that changes when
        /// the button is active, panels collapsed to max-height 0 with a height transition,
        /// clickable header cells, and bordered tables.
        /// </summary>
        private string BuildHeader()
        {
            string outstring = "";
            outstring += "<!DOCTYPE html>" + Environment.NewLine;
            outstring += "<html>" + Environment.NewLine;
            outstring += "<head>" + Environment.NewLine;
            outstring += "<meta name = \"viewport\" content = \"width=device-width, initial-scale=1\">" + Environment.NewLine;
            outstring += "<style>" + Environment.NewLine;
            outstring += ".accordion {background-color: #eee;color: #444;\tcursor: pointer;padding: 18px;width: 75%;border: none;text-align: left;outline: none;font-size: 15px;transition: 0.4s;font-weight: bold;}" + Environment.NewLine;
            outstring += ".accordion:after {content: '\\002B';color: #777;font-weight: bold;float: right;margin-left: 5px;}" + Environment.NewLine;
            outstring += ".active, .accordion:hover {background-color: #ccc;}" + Environment.NewLine;
            outstring += ".active:after {content: \"\\2212\";}" + Environment.NewLine;
            outstring += ".panel {padding: 0 18px;background-color: white;max-height: 0;overflow: hidden;transition: max-height 0.2s ease-out;}" + Environment.NewLine;
            outstring += "th {cursor: pointer;}" + Environment.NewLine;
            outstring += "table, th, td {border: 1px solid black;}" + Environment.NewLine;
            outstring += "</style>" + Environment.NewLine;
            outstring += "</head>" + Environment.NewLine;
            return outstring;
        }
        /// <summary>
        /// Splits a list into consecutive chunks of at most size items. For example, five items
        /// with size 2 give chunks of 2, 2 and 1. An empty list gives one empty chunk. With size 0,
        /// the first item adds an empty chunk and every item then lands in the second chunk.
        /// </summary>
        public static List<List<T>> SplitNoLinq<T>(List<T> collection, int size)
        {
            var chunks = new List<List<T>>();
            int count = 0;
            List<T> inreamlist = new List<T>();
            foreach (var item in collection)
            {
                if (count++ == size)
                {
                    chunks.Add(inreamlist);
                    inreamlist = new List<T>();
                    count = 1;
                }
                inreamlist.Add(item);

            }
            chunks.Add(inreamlist);
            return chunks;
        }

        /// <summary>
        /// Each file with issues counts 40 and each problem string counts 20, plus 50.
        /// GetProblemsWithFile always returns exactly one string, so three files give 3*40 + 3*20 +
        /// 50 = 230.
        /// </summary>
        private double DeterminePDFHeight()
        {
            double heightvalue = 0;
            int issuescounted = 0;
            int filescounted = 0;
            foreach (PVFile allDgnsFailed in allDgnsWithIssues)
            {
                filescounted++;
                List<string> problems = GetProblemsWithFile(allDgnsFailed);
                foreach (string problem in problems)
                {
                    issuescounted++;
                }
            }
            heightvalue = filescounted * 40 + issuescounted * 20 + 50;
            return heightvalue;
        }

        /// <summary>
        /// Opens the OpenProjectByURL dialog, and only a Yes result is accepted: its URLText
        /// becomes the project path and verification reruns. Stale grid columns are removed later
        /// by RefreshTreeView.
        /// </summary>
        private void openToolStripMenuItem_Click(object sender, EventArgs e)
        {
            OpenProjectByURL selector = new OpenProjectByURL();
            if (selector.ShowDialog() == DialogResult.Yes)
            {
                selectedFolderPath = selector.URLText;
                RunProjectVerifier(null);
            }
        }
    }
}
