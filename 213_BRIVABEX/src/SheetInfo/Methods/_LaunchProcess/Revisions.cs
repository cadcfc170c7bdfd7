/*
 * Applies a revision pass to the navigator's sheets. It stamps the chosen revision number on rows
 * marked for revision, flags design files whose sheet fields differ from their originals, writes a
 * renumbering XML document to the temp folder and starts a second process. While walking the
 * sheets that carry revision block text, it groups sheet numbers by component and revision date
 * and copies each affected design file once to a dated .old backup. When the second process raises
 * its finished event, the summary is sorted and appended to a text file in the project root.
 */
using System;
using System.IO;
using System.Collections;
using System.Data;
using System.Xml;
using BRIVABEX.Delegates;
using BRIVABEX.Helpers;

namespace BRIVABEX.SheetInfo.Methods._LaunchProcess
{

    internal class Revisions
    {
        internal Application App;
        /// <summary>
        /// Built by ApplyRevisionChanges and saved to RenumberingDocPath; its File/SheetMetadata
        /// nodes drive the summary and the backups.
        /// </summary>
        internal XmlDocument RenumberingDoc;
        /// <summary>
        /// Full paths of design files already backed up in this run, kept sorted after every add so
        /// PrepareRevisionFile can use BinarySearch on it.
        /// </summary>
        internal ArrayList RevisionFileList;
        /// <summary>
        /// Parallel to RevisionSummarySheetNumbers: entry i here is a key of upper-cased component
        /// and revision date joined by '|', and entry i there is the comma-joined sheet numbers for
        /// that key.
        /// </summary>
        internal ArrayList RevisionSummaryGroups;
        internal ArrayList RevisionSummarySheetNumbers;
        internal string RenumberingDocPath = "";
        internal string SavedDesignFilePath = "";

        internal Revisions(Application app)
        {
            this.App = app;
        }   //  SheetInfo application object

        internal void ApplyRevisionChanges()
        {
            string error_prefix = "Unable to apply revision changes.\n\n";
            string error_message = "";

            //  do not clear drawing library, but assure that core folders exist
            try
            {
                // If any setup step throws, the method returns with no message, since the log
                // entry node is only created after these steps succeed.
                this.App.InitializeTempFolder();
                this.App.SheetInfo.SetProjectPaths();
                this.App.CreateStartupLog();
            }
            catch
            {
                return;
            }
            XmlNode log_node = this.App.AppendLogEntryNode("LaunchProcess.ApplyRevisionChanges", true);
            this.App.AppendLogEntry(log_node, "Create renumbering document to handle revisions...");

            //  update revision numbers and file modified flags
            try
            {
                // Both steps change the navigator data before the renumbering document is created
                // on the next lines.
                this.UpdateRevisionNumbers();
                this.SetFileModifiedFlags();

                //  create renumbering document
                this.RenumberingDocPath = App.TempFolderPath + "SheetInfo_Renumbering.xml";
                this.RenumberingDoc = App.LaunchProcess.Renumbering.CreateRenumberingXmlDocument();
                this.RenumberingDoc.Save(this.RenumberingDocPath);
                this.App.AppendLogEntry(log_node, "Renumbering document created.", this.RenumberingDocPath);

                //  build the revision summary information
                this.RevisionSummaryGroups = new ArrayList();
                this.RevisionSummarySheetNumbers = new ArrayList();
                this.RevisionFileList = new ArrayList();
                string xpath = "/RenumberingMetadata/Files/File/SheetMetadata";
                XmlNodeList ndl_sheets = this.RenumberingDoc.SelectNodes(xpath);
                int count = ndl_sheets.Count;
                for (int i = 0; i < count; i++)
                {
                    // Only sheets with revision block text are summarized and backed up;
                    // ParentNode is the File element, whose fullpath attribute names the design
                    // file to copy.
                    if (App.Revisions.GetSheetRevBlockTextNode(ndl_sheets[i]) != null)
                    {
                        this.UpdateRevisionSummary(ndl_sheets[i]);
                        this.PrepareRevisionFile(ndl_sheets[i].ParentNode);
                    }
                }

                this.App.MainForm.ExitRevisionMode();
            }
            catch (Exception ex_)
            {
                // A failure here returns before the finished handler is attached, so no summary
                // file is written for this run.
                this.App.ShowExceptionBox(ex_);
                return;
            }

            //  setup to call when processing is complete
            this.App.LaunchProcess.ProcessingFinishedEvent += new ProcessingFinishedDelegate(this.LaunchProcess_ProcessingFinishedEvent);
            
            this.App.AppendLogEntry(log_node, "Launching second process...", "Process_Renumbering");

            try
            {
                //  launch CMBatch, load CMBATCH_SHEETINFO, and connect to SheetInfo
                string index_type = this.App.MainForm.CurrentNavigatorIndexType;
                string index_path = this.App.MainForm.CurrentNavigatorIndexFullPath;
                // The handler attached above saves the revision summary once the second process
                // signals completion.
                this.App.LaunchProcess.StartAndWait(false, "Process_Renumbering", index_type, index_path, "");
            }
            catch (System.Exception ex_)
            {
                error_message = error_prefix + ex_.Message;
                this.App.ShowWarningBox(error_message);
                this.App.AppendLogEntry(log_node, "Exception", ex_.Message);
                return;
            }

        }

        /// <summary>
        /// Unsubscribes first so a later finished event does not save the summary again; removing a
        /// new delegate works because delegates with the same target and method compare equal.
        /// </summary>
        private void LaunchProcess_ProcessingFinishedEvent()
        {
            App.LaunchProcess.ProcessingFinishedEvent -= new ProcessingFinishedDelegate(this.LaunchProcess_ProcessingFinishedEvent);
            this.SaveRevisionSummary();
        }

        /// <summary>
        /// Clears FileModified on every DgnMetadata row, then sets it again for files that exist on
        /// disk and have at least one DgnSheet child whose current field string differs from its
        /// OriginalFieldString.
        /// </summary>
        internal void SetFileModifiedFlags()
        {

            //  get the dgn data table
            DataTable tb_dgn = App.NavigatorDataSet.Tables["DgnMetadata"];

            //  process dgn rows
            string filename;
            string full_path;
            foreach (DataRow datarow_dgn in tb_dgn.Rows)
            {
                //  turn off the file modified flag
                datarow_dgn["FileModified"] = false;

                //  get the design file fullpath
                filename = (string)datarow_dgn["Filename"];
                // Normalizes the stored name to backslashes with one leading backslash so it joins
                // the root folder cleanly, e.g. "sub/a.dgn" becomes "\sub\a.dgn".
                filename = filename.Replace("/", "\\");
                if (filename[0] != '\\')
                {
                    filename = '\\' + filename;
                }
                full_path = App.MainForm.NavigatorRootProjectFolder + filename;

                // Files missing from disk keep the flag off.
                if (System.IO.File.Exists(full_path))
                {

                    DataRow[] sheets_datarow = datarow_dgn.GetChildRows("DgnSheet");
                    foreach (DataRow sheet_datarow in sheets_datarow)
                    {
                        string data_field_string = this.App.Navigator.BuildDataSet.GetSheetRowFieldString(sheet_datarow);
                        string orig_field_string = (string)sheet_datarow["OriginalFieldString"];
                        if (data_field_string != orig_field_string)
                        {
                            datarow_dgn["FileModified"] = true;
                            // One differing sheet is enough to mark the file, so the scan of its
                            // sheets stops here.
                            break;
                        }
                    }
                }
          }
        }

        /// <summary>
        /// Sheets sharing both component and revision date end up in one entry. Example: component
        /// "abc" with date "X" gives key "ABC|X"; a later sheet 5 with the same key turns the
        /// stored "3" into "3,5".
        /// </summary>
        internal void UpdateRevisionSummary(XmlNode sheet_node)
        {
            //  get revision summary
            string sheet_component = XmlHelper.GetInnerText(sheet_node, "./SheetComponent");
            string sheet_number = XmlHelper.GetInnerText(sheet_node, "./SheetNumber");
            string date = XmlHelper.GetAttributeValue(sheet_node, "./RevBlockText", "rev_date");
            string sort = sheet_component.ToUpper() + "|" + date;

            //  look for a matching existing entry
            int count_entries = 0;
            bool found = false;
            string nav_sort;
            foreach (object nav_entry in this.RevisionSummaryGroups)
            {
                nav_sort = (string)nav_entry;
                if (sort == nav_sort)
                {
                    found = true;
                    break;
                }
                count_entries++;
            }

            //  append to existing or create new
            if (found)
            {
                // count_entries is the index of the matching key and so also of its sheet number
                // list. The Trim calls drop stray commas: an empty stored list plus "7" gives "7"
                // rather than ",7".
                string sheet_numbers = (string)this.RevisionSummarySheetNumbers[count_entries];
                sheet_numbers = sheet_numbers.Trim(',');
                sheet_numbers = sheet_numbers + "," + sheet_number;
                sheet_numbers = sheet_numbers.Trim(',');
                this.RevisionSummarySheetNumbers[count_entries] = sheet_numbers;
            }
            else
            {
                this.RevisionSummaryGroups.Add(sort);
                this.RevisionSummarySheetNumbers.Add(sheet_number);
            }

        }

        /// <summary>
        /// Runs after the second process finishes; it sorts each group's sheet numbers, then
        /// appends one line per group to SheetInfoRevisions.txt in the project root, creating the
        /// file on first use.
        /// </summary>
        internal void SaveRevisionSummary()
        {
            //  sort sheets for each nav group
            for (int i = 0; i < this.RevisionSummarySheetNumbers.Count; i++)
            {
                string sheet_numbers = (string)this.RevisionSummarySheetNumbers[i];
                string[] subs = sheet_numbers.Split(',');
                ArrayList sorted = new ArrayList(subs);
                // The default comparer orders the numbers as strings, so "10" comes before "9".
                sorted.Sort();
                sheet_numbers = "";
                foreach (object item in sorted)
                {
                    if (sheet_numbers.Length > 0) sheet_numbers += ",";
                    sheet_numbers += (string)item;
                }
                this.RevisionSummarySheetNumbers[i] = sheet_numbers;
            }

            //  save file
            StreamWriter sw = null;
            try
            {
                string file_path = this.App.MainForm.NavigatorRootProjectFolder + @"\SheetInfoRevisions.txt";
                FileInfo fi = new FileInfo(file_path);
                if (fi.Exists)
                {
                    sw = fi.AppendText();
                }
                else
                {
                    sw = fi.CreateText();
                }
                for (int i = 0; i < this.RevisionSummaryGroups.Count; i++)
                {
                    string nav_title ="";
                    string nav_sort = this.RevisionSummaryGroups[i].ToString();
                    string[] subs = nav_sort.Split('|');
                    // Each line gives component, sheet numbers, then the date, e.g. key "ABC|X"
                    // with "3,5" writes "ABC 3,5 (Revised X)".
                    nav_title = subs[0] + " ";
                    nav_title += this.RevisionSummarySheetNumbers[i].ToString();
                    nav_title += " (Revised " + subs[1] + ")";
                    sw.WriteLine(nav_title);
                }
            }
            catch
            {
            }
            finally
            {
                // Write errors are swallowed by the empty catch above; whatever was written is
                // still flushed and the file closed here.
                if (sw != null)
                {
                    sw.Flush();
                    sw.Close();
                }
            }
        }

        /// <summary>
        /// Copies each design file at most once per run: BinarySearch finds paths already copied,
        /// and each new path is added and the list re-sorted so later searches stay valid.
        /// File.Copy may overwrite, though the target name is chosen to be one not yet on disk.
        /// </summary>
        internal void PrepareRevisionFile(XmlNode dgn_node)
        {
            string original_fullpath = XmlHelper.GetAttributeValue(dgn_node, "fullpath");
            int index = this.RevisionFileList.BinarySearch(original_fullpath);
            if (index >= 0) return;
            string new_fullpath = this.GetRevisionCopyFullPath(original_fullpath);
            System.IO.File.Copy(original_fullpath, new_fullpath, true);
            this.RevisionFileList.Add(original_fullpath);
            this.RevisionFileList.Sort();
        }

        /// <summary>
        /// The backup name takes an underscore and the current date as a suffix and switches the
        /// extension to .old; if the date cannot be formatted, a random number below 1000000 is
        /// used instead.
        /// </summary>
        private string GetRevisionCopyFullPath(string original_fullpath)
        {
            //  set a short date string
            string date_str = "";
            try
            {
                date_str = DateTime.Now.ToString("yyyy-MM-dd");
            }
            catch
            {
                try
                {
                    Random rnd = new Random();
                    date_str = rnd.Next(1000000).ToString();
                }
                catch
                {
                    date_str = "";
                }
            }

            //  calculate new fullpath with datestamp
            string suffix = "_" + date_str;
            string new_fullpath = BRIVABEX.Helpers.FileSystemHelper.AppendSuffixToFileName(original_fullpath, suffix);
            new_fullpath = BRIVABEX.Helpers.FileSystemHelper.ReplaceExtension(new_fullpath, ".old");

            //  add numbers 001, 002, etc. until a valid number is found
            int count = 1;
            string suffix2;
            while (System.IO.File.Exists(new_fullpath))
            {
                suffix2 = suffix + "_" + count.ToString("000");
                new_fullpath = BRIVABEX.Helpers.FileSystemHelper.AppendSuffixToFileName(original_fullpath, suffix2);
                new_fullpath = BRIVABEX.Helpers.FileSystemHelper.ReplaceExtension(new_fullpath, ".old");
                count++;
            }

            return new_fullpath;
        }

        /// <summary>
        /// Writes MainForm.RevisionNumber into SheetRevision for each row whose SelectedForRevision
        /// parses as true; a missing or unparsable value counts as false.
        /// </summary>
        internal void UpdateRevisionNumbers()
        {
            try
            {
                // Any failure, including a grid source that is not a DataView, is ignored and
                // leaves the method without refreshing; a failing row is skipped and the loop goes
                // on.
                System.Data.DataView dataview = (System.Data.DataView)this.App.MainForm.NavigatorView.dataGrid1.DataSource;
                for (int dataindex = 0; dataindex < dataview.Count; dataindex++)
                {
                    try
                    {
                        bool selected_for_revision = false;
                        try
                        {
                            selected_for_revision = bool.Parse(dataview[dataindex].Row["SelectedForRevision"].ToString());
                        }
                        catch
                        {
                            selected_for_revision = false;
                        }

                        if (selected_for_revision)
                        {
                            dataview[dataindex].Row["SheetRevision"] = App.MainForm.RevisionNumber;
                        }
                    }
                    catch
                    {
                    }
                }
                this.App.MainForm.NavigatorView.dataGrid1.Refresh();
            }
            catch
            {
            }
        }

    }   //  class
}   //  namespace
