/*
 * Rewrites old drainage index callouts in MicroStation design files to new index numbers. Process
 * holds a fixed old-to-new text table, asks FormMain for a project folder, collects the
 * drxsrd*.dgn files beneath it through LoadDrainageFilenames and hands them to
 * ProcessDrainageFile. That method opens each file unless it is already active, runs
 * FindAndReplaceText on each model, then saves the file and closes it again. Along the way it
 * gathers the replacements per file into one shared dictionary, which Process lists in FormResults
 * or reports as empty.
 */
using Bentley.Interop.MicroStationDGN;
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using System.IO;
using System.Linq;
using DrainageIndexSwapper.Properties;

namespace DrainageIndexSwapper
{
    public class KeyinCommands
    {
        public KeyinCommands() { }

        /// <summary>
        /// Entry point for the keyin; the argument text is not read. The results check runs even
        /// when the dialog is cancelled or returns no folder, so both cases end with the no-matches
        /// message.
        /// </summary>
        public static void Process(string unparsed)
        {
            // Keys are matched as exact, case-sensitive substrings, so a callout written as "INDEX
            // NO.'S 200, AND 220" needs its own entry beside "INDEX NO.'S 200 AND 220". Add throws
            // on a repeated key, so each new key must be distinct.
            Dictionary<string, string> findReplaceList = new Dictionary<string, string>();

            findReplaceList.Add("INDEX NO. 216", "INDEX 425-061");
            findReplaceList.Add("INDEX NO. 250", "INDEX 430-030");
            findReplaceList.Add("INDEX NO. 251", "INDEX 430-031");
            findReplaceList.Add("INDEX NO. 258", "INDEX N/A");
            findReplaceList.Add("INDEX NO. 260", "INDEX 430-010");
            findReplaceList.Add("INDEX NO. 261", "INDEX 430-011");
            findReplaceList.Add("INDEX NO. 266", "INDEX 430-040");
            findReplaceList.Add("INDEX NO. 268", "INDEX N/A");
            findReplaceList.Add("INDEX NO. 270", "INDEX 430-020");
            findReplaceList.Add("INDEX NO. 272", "INDEX 430-021");
            findReplaceList.Add("INDEX NO. 273", "INDEX 430-022");
            findReplaceList.Add("INDEX NO.'S 200 AND 201", "INDEX 425-010 AND 425-001");
            findReplaceList.Add("INDEX NO.'S 200 AND 203", "INDEX 425-001");
            findReplaceList.Add("INDEX NO.'S 200 AND 210", "INDEX 425-020");
            findReplaceList.Add("INDEX NO.'S 200 AND 211", "INDEX 425-021");
            findReplaceList.Add("INDEX NO.'S 200 AND 212", "INDEX 425-022");
            findReplaceList.Add("INDEX NO.'S 200 AND 213", "INDEX 425-023");
            findReplaceList.Add("INDEX NO.'S 200 AND 220", "INDEX 425-040");
            findReplaceList.Add("INDEX NO.'S 200, AND 220", "INDEX 425-040");
            findReplaceList.Add("INDEX NO.'S 200 AND 233", "INDEX 425-053");
            findReplaceList.Add("INDEX NO.'S 200 AND 282", "INDEX 425-060");
            findReplaceList.Add("INDEX NO.'S 201 AND 220", "INDEX 425-040");
            findReplaceList.Add("INDEX NO.'S 201, AND 220", "INDEX 425-040");
            findReplaceList.Add("INDEX NO.'S 201 AND 233", "INDEX 425-053");
            findReplaceList.Add("INDEX NO.'S 200, 201, 217, AND 410", "INDEX 425-030 AND 521-001");
            findReplaceList.Add("INDEX NO.'S 200, 201, AND 217", "INDEX 425-030");
            findReplaceList.Add("INDEX NO.'S 200, 201, AND 218", "INDEX 425-031");
            findReplaceList.Add("INDEX NO.'S 200, 201, AND 219", "INDEX 425-032");
            findReplaceList.Add("INDEX NO.'S 200, 201, AND 220", "INDEX 425-040");
            findReplaceList.Add("INDEX NO.'S 200, 201, AND 230", "INDEX 425-050");
            findReplaceList.Add("INDEX NO.'S 200, 201, AND 231", "INDEX 425-051");
            findReplaceList.Add("INDEX NO.'S 200, 201, AND 232", "INDEX 425-052");
            findReplaceList.Add("INDEX NO.'S 200, 201, AND 233", "INDEX 425-053");
            findReplaceList.Add("INDEX NO.'S 200, 201, AND 234", "INDEX 425-054");
            findReplaceList.Add("INDEX NO.'S 200, 201, AND 235", "INDEX 425-055");

            // Outer key is a file's full path, and the inner dictionary maps each old text found
            // in that file to its replacement. ProcessDrainageFile fills it and the results grid
            // reads it.
            Dictionary<string, Dictionary<string, string>> fileList = new Dictionary<string, Dictionary<string, string>>();

            FormMain formMain = new FormMain();
            if (formMain.ShowDialog() == DialogResult.OK && formMain.projectDirectoryInfo != null)
            {

                DirectoryInfo projectDirectoryInfo = formMain.projectDirectoryInfo;
                List<FileInfo> drainageFileInfoList = LoadDrainageFilenames(projectDirectoryInfo, "drxsrd*.dgn");
                ProcessDrainageFile(projectDirectoryInfo, drainageFileInfoList, findReplaceList, fileList);
            }
            if (fileList.Count > 0)
            {   
                FormResults formResults = new FormResults();
                foreach (var item in fileList)
                {              
                    foreach (var itemChild in item.Value)
                    {
                        // Each inner pair becomes one row: column 0 holds the file path, 1 the old
                        // text and 2 the new text. A file with three distinct matched keys gives
                        // three rows.
                        int index = formResults.dataGridViewResults.Rows.Add();
                        formResults.dataGridViewResults.Rows[index].Cells[0].Value = item.Key;
                        formResults.dataGridViewResults.Rows[index].Cells[1].Value = itemChild.Key;
                        formResults.dataGridViewResults.Rows[index].Cells[2].Value = itemChild.Value;
                    }
                }
                formResults.ShowDialog();
            }
            else
            {
                MessageBox.Show("No text matches found to be replaced");
            }
        }

        /// <summary>
        /// Files that no longer exist are skipped. The file that is already active is edited in
        /// place and left open, and any other file is opened for editing and closed after saving.
        /// </summary>
        private static void ProcessDrainageFile(DirectoryInfo projectDirectoryInfo, List<FileInfo> drainageFileInfoList, Dictionary<string, string> findReplaceList, Dictionary<string, Dictionary<string, string>> fileList)
        {
            Cursor.Current = Cursors.WaitCursor;

            foreach (var drainageFileInfo in drainageFileInfoList)
            {
                if (drainageFileInfo.Exists)
                {
                    DesignFile designFile;
                    if (Program.ComApp.ActiveDesignFile.FullName != drainageFileInfo.FullName)
                    {
                        designFile = Program.ComApp.OpenDesignFileForProgram(drainageFileInfo.FullName, false);
                    }
                    else
                    {
                        designFile = Program.ComApp.ActiveDesignFile;
                    }

                    Program.ComApp.MessageCenter.StatusMessage = "Processing file: " + drainageFileInfo.FullName;
                    if (designFile != null)
                    {
                        Dictionary<string, string> oldNew = new Dictionary<string, string>();
                        foreach (ModelReference modelReference in designFile.Models)
                        {
                            FindAndReplaceText(modelReference, findReplaceList, oldNew);
                        }

                        // Only files where at least one key matched get an entry. GetFiles returns
                        // each path once, so this Add does not meet a repeated key.
                        if (oldNew != null && oldNew.Count > 0)
                        {
                            fileList.Add(drainageFileInfo.FullName, oldNew);
                        }

                        // Every processed file is saved, whether or not any text changed.
                        designFile.Save();

                        // The same path test as above keeps the user's active file open while
                        // closing the files opened here.
                        if (Program.ComApp.ActiveDesignFile.FullName != drainageFileInfo.FullName)
                        {
                            designFile.Close();
                        }
                    }
                }
            }
            Cursor.Current = Cursors.Default;
        }

        /// <summary>
        /// Replaces text only in visible text elements and text nodes of one model. Keys are tried
        /// one after another against the text as already changed by earlier keys, so a replacement
        /// value containing another key would be replaced again. Each matched key is recorded once
        /// in oldNew, however many elements it hit.
        /// </summary>
        private static void FindAndReplaceText(ModelReference modelReference, Dictionary<string, string> findReplaceList, Dictionary<string, string> oldNew)
        {
            ElementScanCriteria elementScanCriteria = new ElementScanCriteria();
            elementScanCriteria.ExcludeAllTypes();
            elementScanCriteria.IncludeOnlyVisible();
            elementScanCriteria.IncludeType(MsdElementType.msdElementTypeText);
            elementScanCriteria.IncludeType(MsdElementType.msdElementTypeTextNode);


            // Scan through the model and replace text in the elements in it...
            ElementEnumerator elementEnumerator = modelReference.Scan(elementScanCriteria);
            while (elementEnumerator.MoveNext())
            {
                if (elementEnumerator.Current.IsTextElement())
                {
                    TextElement text = (TextElement)elementEnumerator.Current;

                    foreach (var item in findReplaceList)
                    {
                        // Replace changes every occurrence, e.g. "SEE INDEX NO. 260 AND INDEX NO.
                        // 260" becomes "SEE INDEX 430-010 AND INDEX 430-010" in one step.
                        if (text.Text.Contains(item.Key))
                        {
                            string tempText = text.Text;
                            tempText = tempText.Replace(item.Key, item.Value);
                            text.Text = tempText;
                            // Rewrite stores the changed element back in the model, and Redraw
                            // refreshes it on screen.
                            text.Rewrite();
                            text.Redraw(MsdDrawingMode.msdDrawingModeNormal);

                            if (!oldNew.ContainsKey(item.Key))
                            {
                                oldNew.Add(item.Key, item.Value);
                            }
                        }
                    }
                }
                else if (elementEnumerator.Current.IsTextNodeElement())
                {
                    TextNodeElement textNode = (TextNodeElement)elementEnumerator.Current;

                    foreach (var item in findReplaceList)
                    {
                        // Text node lines are numbered from 1 to TextLinesCount. Each changed line
                        // is rewritten at once, so a node with two matching lines is rewritten
                        // twice for one key.
                        for (int i = 1; i <= textNode.TextLinesCount; i++)
                        {
                            if (textNode.get_TextLine(i).Contains(item.Key))
                            {
                                string tempText = textNode.get_TextLine(i);
                                tempText = tempText.Replace(item.Key, item.Value);
                                textNode.set_TextLine(i, tempText);
                                textNode.Rewrite();
                                textNode.Redraw(MsdDrawingMode.msdDrawingModeNormal);

                                if (!oldNew.ContainsKey(item.Key))
                                {
                                    oldNew.Add(item.Key, item.Value);
                                }
                            }

                        }
                    }
                }
            }
        }

        /// <summary>
        /// Returns an empty list, not null, when the folder is missing. Otherwise it returns each
        /// file in the folder and all its subfolders whose name fits the wildcard pattern.
        /// </summary>
        private static List<FileInfo> LoadDrainageFilenames(DirectoryInfo directoryInfo, string baseFilename)
        {
            List<FileInfo> fileInfoList = new List<FileInfo>();
            if (directoryInfo.Exists)
            {
                //Get the matching files
                FileInfo[] fileInfo = null;
                fileInfo = directoryInfo.GetFiles(baseFilename, SearchOption.AllDirectories);

                if (fileInfo != null)
                {
                    fileInfoList = new List<FileInfo>(fileInfo);
                }
            }

            return fileInfoList;
        }

    }
}
