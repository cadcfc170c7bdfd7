/*
 * Applies revision changes to the sheets the user marked in the navigator grid. It writes the
 * current revision number into each marked row, flags design files whose sheet fields differ from
 * their original text, and saves a renumbering XML document to the temp folder. For every sheet in
 * that document with revision block text, it adds the sheet to a summary group and copies its
 * design file once to a dated ".old" backup. It then starts Process_Renumbering. When that process
 * raises its finished event, the summary is appended to SheetInfoRevisions.txt in the project
 * root. The summary lists are created in ApplyRevisionChanges, so SaveRevisionSummary depends on
 * that method running first.
 */
using System;
using System.Xml;
using System.IO;
using System.Collections;
using BRIVABEX.Helpers;

namespace BRIVABEX.SheetInfo.Methods._LaunchProcess
{
    internal class Revisions
    {
        //	Declare global references...
        internal Application App;

        //	Declare global paths/strings...
        internal string RenumberingDocPath = "";
        internal string SavedDesignFilePath = "";

        internal XmlDocument RenumberingDoc;
        /// <summary>
        /// Full paths of design files already backed up in this run. The list is re-sorted after
        /// every Add so that BinarySearch in PrepareRevisionFile gives correct answers.
        /// </summary>
        internal ArrayList RevisionFileList;
        /// <summary>
        /// This list runs parallel to RevisionSummarySheetNumbers. Entry i here is a
        /// "COMPONENT|rev_date" key, and entry i there is the comma-separated sheet numbers for
        /// that key.
        /// </summary>
        internal ArrayList RevisionSummaryGroups;
        internal ArrayList RevisionSummarySheetNumbers;

        internal Revisions(Application app)
        {
            App = app;
        }

        //******************************************************************************************
        //		This method is used to launch Process_Renumbering to enumerate, compare and detect
        //	changes in files/headers and set them to renumber appropriately...
        //******************************************************************************************
        internal void ApplyRevisionChanges()
        {
            string basicErrorMessage = "Unable to apply revision changes.\n\n";

            // If setup fails, the method returns without a message, because the startup log may
            // not exist yet.
            try
            {
                App.InitializeTempFolder();
                App.SheetInfo.SetProjectPaths();
                App.CreateStartupLog();
            }
            catch
            {
                return;
            }
            XmlNode logNode = App.AppendLogEntryNode("LaunchProcess.ApplyRevisionChanges", true);
            App.AppendLogEntry(logNode, "Temp folder initialized.", App.TempFolderPath);		

            App.AppendLogEntry(logNode, "Create renumbering document to handle revisions...");
            try
            {
                // The revision numbers and file-modified flags are written before
                // CreateRenumberingXmlDocument is called, so anything it reads from the navigator
                // data already carries them.
                UpdateRevisionNumbers();		//	update revision numbers...
                SetFileModifiedFlags();		//	set file modified flags...

                //		***************************************************************************
                //		Build renumbering document
                RenumberingDocPath = App.TempFolderPath + "SheetInfo_Renumbering.xml";
                RenumberingDoc = 
                    App.LaunchProcess.Renumbering.CreateRenumberingXmlDocument();
                // The document is saved to the same temp path that Renumbering.Initialize loads it
                // from.
                RenumberingDoc.Save(RenumberingDocPath);
                App.AppendLogEntry(logNode, "Renumbering document created.", RenumberingDocPath);		
                //		***************************************************************************

                RevisionSummaryGroups = new ArrayList();
                RevisionSummarySheetNumbers = new ArrayList();
                // All three lists are replaced on each run, so a summary never carries groups from
                // an earlier run.
                RevisionFileList = new ArrayList();
                string xpath = "/RenumberingMetadata/Files/File/SheetMetadata";
                XmlNodeList sheetNodes = RenumberingDoc.SelectNodes(xpath);
                for(int x = sheetNodes.Count, i = 0; i < x; i++)
                {
                    XmlNode revBlockTextNode = 
                        this.App.Revisions.GetSheetRevBlockTextNode(sheetNodes[i]);
                    // Only sheets for which GetSheetRevBlockTextNode returns a node are summarized
                    // and have their design file backed up.
                    if(revBlockTextNode != null)
                    {
                        UpdateRevisionSummary(sheetNodes[i]);
                        // ParentNode is the File element, which carries the fullpath attribute
                        // that PrepareRevisionFile reads.
                        PrepareRevisionFile(sheetNodes[i].ParentNode);
                    }
                }
                // Revision mode is left only when every step above succeeded. Any exception shows
                // a box and returns before the second process is launched.
                App.MainForm.ExitRevisionMode();
            }
            catch(Exception e)
            {
                App.ShowExceptionBox(e);
                return;
            }
            // The handler is subscribed before StartAndWait so the finished event cannot be
            // missed. The handler removes itself when it runs.
            App.LaunchProcess.ProcessingFinishedEvent += new 
                ProcessingFinishedDelegate(LaunchProcess_ProcessingFinishedEvent);
            App.AppendLogEntry(logNode, "Launching second process...", "Process_Renumbering");
            try
            {
                string NavigatorIndexType = App.MainForm.CurrentNavigatorIndexType;
                string navigatorIndexFullPath = App.MainForm.CurrentNavigatorIndexFullPath;
                App.LaunchProcess.StartAndWait(false, "Process_Renumbering", 
                    NavigatorIndexType, navigatorIndexFullPath, "");
            }
            catch(Exception e)
            {
                App.ShowWarningBox(basicErrorMessage  + e.Message);
                App.AppendLogEntry(logNode, "Exception", e.Message);		
            }
        }//	END of ApplyRevisionChanges()

        //------------------------------------------------------------------------------------------
        //		This method is called when the revisions processing completes for the Navigator
        //	index file...
        //------------------------------------------------------------------------------------------
        private void LaunchProcess_ProcessingFinishedEvent()
        {
            // Removing a new delegate instance works because delegates compare equal by target and
            // method. Unsubscribing here keeps later processing runs from writing the summary
            // again.
            App.LaunchProcess.ProcessingFinishedEvent -= new 
                ProcessingFinishedDelegate(LaunchProcess_ProcessingFinishedEvent);
            SaveRevisionSummary();
        }//	end of LaunchProcess_ProcessingFinishedEvent
		
        internal void SetFileModifiedFlags()
        {
            System.Data.DataTable dt = App.NavigatorDataSet.Tables["DgnMetadata"];
            foreach(System.Data.DataRow dgnNode in dt.Rows)
            {
                // Every row is reset first, so a file counts as modified only if a difference is
                // found in this pass.
                dgnNode["FileModified"] = false;
                string dgnFilePath = (string)dgnNode["Filename"];
                // Example: a Filename of "dgn/a.dgn" becomes "\dgn\a.dgn" and is then prefixed
                // with the navigator root folder.
                dgnFilePath = dgnFilePath.Replace("/", "\\");
                if(dgnFilePath[0] != '\\') {dgnFilePath = "\\" + dgnFilePath;}
                dgnFilePath = App.MainForm.NavigatorRootProjectFolder + dgnFilePath;
                if(File.Exists(dgnFilePath))
                {
                    System.Data.DataRow[] DgnSheetRows = dgnNode.GetChildRows("DgnSheet");
                    foreach(System.Data.DataRow sheetNode in DgnSheetRows)
                    {
                        string currentFieldString = App.Navigator.BuildDataSet.GetSheetRowFieldString(sheetNode);
                        string originalFieldString = (string)sheetNode["OriginalFieldString"];
                        // One differing sheet is enough to mark the whole file, so the loop stops
                        // at the first mismatch.
                        if(currentFieldString != originalFieldString)
                        {
                            dgnNode["FileModified"] = true;
                            break;
                        }
                    }
                }
            }
        }//	end of SetFileModifiedFlags()
		
        internal void UpdateRevisionSummary(XmlNode sheet_node)
        {
            string componentName = XmlHelper.GetInnerText(sheet_node, "./SheetComponent");
            string sheetNumber = XmlHelper.GetInnerText(sheet_node, "./SheetNumber");
            string revDate = XmlHelper.GetAttributeValue(sheet_node, "./RevBlockText", 
                "rev_date");
            // The component name is upper-cased, so "plan" and "PLAN" share a group; the revision
            // date must match exactly. Example: component "plan" with rev_date D gives the key
            // "PLAN|D".
            string groupKey = componentName.ToUpper() + "|" + revDate;
            int x = 0;
            bool found = false;
            // This is a linear search; when a match is found, x is left as its index into the
            // parallel list.
            foreach(string aStr in RevisionSummaryGroups)
            {
                if(groupKey == aStr) 
                {
                    found = true; 
                    break;
                }
                x++;
            }

            //	if found add sheet number...
            if(found)
            {
                //	Add the sheet number...
                string sheetNumbers = (string)RevisionSummarySheetNumbers[x];
                // Commas are trimmed before and after joining. For example, "3" plus "7" gives
                // "3,7", while "3" plus an empty sheet number gives "3," and is trimmed back to
                // "3".
                sheetNumbers = sheetNumbers.Trim(',');
                sheetNumbers = sheetNumbers + "," + sheetNumber;
                sheetNumbers = sheetNumbers.Trim(',');
                RevisionSummarySheetNumbers[x] = sheetNumbers;
            }
            //	else add new group/summary element...
            else
            {
                //	Add the group and the sheet number...
                RevisionSummaryGroups.Add(groupKey);
                RevisionSummarySheetNumbers.Add(sheetNumber);
            }
        }

        internal void SaveRevisionSummary()
        {
            StreamWriter sw = null;
            string groupKey;
            for(int x = 0; x < RevisionSummarySheetNumbers.Count; x++)
            {
                string sheetNumbers = RevisionSummarySheetNumbers[x].ToString();
                string[] arr = sheetNumbers.Split(',');
                ArrayList ar = new ArrayList(arr);
                // The numbers are sorted as strings, not as integers. For example, "9,10" becomes
                // "10,9".
                ar.Sort();
                sheetNumbers = "";
                foreach(string sheetNumber in ar) 
                {
                    if(sheetNumbers.Length > 0) {sheetNumbers = sheetNumbers + ",";}
                    sheetNumbers = sheetNumbers + sheetNumber;
                }
                RevisionSummarySheetNumbers[x] = sheetNumbers;
            }
            try
            {
                string RevisionSummaryFilePath = 
                    App.MainForm.NavigatorRootProjectFolder + "\\" 
                    + "SheetInfoRevisions.txt";
                FileInfo aFileInfo = new FileInfo(RevisionSummaryFilePath);
                // An existing file is appended to, so summaries from earlier runs are kept.
                if(aFileInfo.Exists) {sw = aFileInfo.AppendText();}
                else {sw = aFileInfo.CreateText();}

                string line, fileName, revDate;
                string[] aFields;
                for(int z = 0; z < RevisionSummaryGroups.Count; z++)
                {
                    line = "";
                    groupKey = RevisionSummaryGroups[z].ToString();
                    aFields = groupKey.Split('|');
                    fileName = aFields[0];
                    revDate = aFields[1];
                    line = fileName + " ";
                    line = line + RevisionSummarySheetNumbers[z].ToString();
                    // Each output line has the form "COMPONENT numbers (Revised date)". For
                    // example, "PLAN 3,7 (Revised D)".
                    line = line + " (Revised " + revDate + ")";
                    sw.WriteLine(line);
                }
            }
            catch
            {
                
            }
            finally
            {
                // Any error while writing is swallowed by the empty catch, but the writer is still
                // flushed and closed here.
                if(sw != null) {sw.Flush(); sw.Close();}
            }
        }//	END of SaveRevisionSummary

        internal void PrepareRevisionFile(XmlNode dgn_node)
        {
            string dgnFullPath = XmlHelper.GetAttributeValue(dgn_node, "fullpath");
            // A negative result means the file has not been copied yet; a file listed twice in the
            // document is backed up only once.
            int fileIndex = RevisionFileList.BinarySearch(dgnFullPath);
            if(fileIndex >= 0) {return;}
            string revCopyFullPath = GetRevisionCopyFullPath(dgnFullPath);
            System.IO.File.Copy(dgnFullPath, revCopyFullPath, true);
            RevisionFileList.Add(dgnFullPath);
            RevisionFileList.Sort();
        }

        /// <summary>
        /// Builds the backup name by passing the suffix "_" plus the current date in yyyy-MM-dd
        /// form to AppendSuffixToFileName, then setting the extension to ".old" with
        /// ReplaceExtension.
        /// </summary>
        private string GetRevisionCopyFullPath(string original_fullpath)
        {
            //	Prepare date suffix for the copy name...
            string suffixStr = "";
            try
            {
                suffixStr = 
                    System.DateTime.Now.ToString("yyyy-MM-dd");
            }
            catch
            {
                try
                {
                    // A random number up to 999999 is used only if formatting the date throws. If
                    // that also fails, the suffix is just "_".
                    System.Random rndNum = new Random();
                    suffixStr = rndNum.Next(1000000).ToString();
                }
                catch
                {
                    suffixStr = "";
                }
            }
            string suffixStr2 = "_" + suffixStr;
            string modFullPath = 
                BRIVABEX.Helpers.FileSystemHelper.AppendSuffixToFileName(
                original_fullpath, suffixStr2);
            modFullPath = BRIVABEX.Helpers.FileSystemHelper.ReplaceExtension(modFullPath, ".old");

            //	If preliminary file name doesn't exist we're done...
            int index = 1;
            string suffixStr3;
            while(File.Exists(modFullPath))
            {	//	append number to suffixStr...
                // While a candidate exists, a counter is added after the date suffix: "_date_001",
                // then "_date_002", and so on. Numbers above 999 print with four or more digits.
                suffixStr3 = suffixStr2 + "_" + index.ToString("000");
                modFullPath = 
                    BRIVABEX.Helpers.FileSystemHelper.AppendSuffixToFileName(
                    original_fullpath, suffixStr3);			
                modFullPath = BRIVABEX.Helpers.FileSystemHelper.ReplaceExtension(modFullPath, ".old");
                index++;
            }//	end while(File.Exists(modFullPath) == true)

            //	Return complete copy name...
            return modFullPath;
        }

        //******************************************************************************************
        //		This method is used to apply revision numbers to all selected sheet before
        //	proceeding...
        //******************************************************************************************
        internal void UpdateRevisionNumbers()
        {
            try
            {
                // Only rows in the grid's current DataView are visited, so rows hidden by the
                // view's filter are never stamped.
                System.Data.DataView dv = 
                    (System.Data.DataView)App.MainForm.NavigatorView.dataGrid1.DataSource;
                for(int x = 0; x < dv.Count; x++)
                {
                    try
                    {
                        bool selected = false;
                        try
                        {
                            // A DBNull or non-boolean value turns into text that bool.Parse
                            // rejects. The exception is caught, so such a row counts as not
                            // selected.
                            selected = bool.Parse(dv[x].Row["SelectedForRevision"].ToString());
                        }
                        catch
                        {
                            selected = false;
                        }
                        if(selected)
                        {
                            // Each selected row receives the main form's current RevisionNumber.
                            // Errors on one row are swallowed so the remaining rows are still
                            // processed.
                            dv[x].Row["SheetRevision"] = App.MainForm.RevisionNumber;
                        }
                    }
                    catch
                    {

                    }
                }
                // The grid is refreshed so the new revision values appear at once.
                App.MainForm.NavigatorView.dataGrid1.Refresh();
            }
            catch
            {

            }
        }//	END of UpdateRevisionNumbers...
    }
}
