/*
 * Builds a CSV report of design file properties for a set of files the user picks. ShowDialog
 * seeds FormMain with the workset root folder, then takes each chosen file in turn: it reuses the
 * active design file when the paths match ignoring case, or else opens the file. It copies the
 * file's properties into a BentleyFileProperties object and closes any file it opened itself. Once
 * every file is done, a save dialog picks the output path, each record is written as one row
 * through CsvField, and the finished file is launched.
 */
using Bentley.MstnPlatformNET;
using Bentley.MstnPlatformNET.InteropServices;
using Bentley.Interop.MicroStationDGN;
using System;
using System.Collections.Generic;
using System.IO;
using Bentley.MstnPlatformNET.WinForms;
using System.Windows.Forms;


namespace BentleyFilePropertyReporter
{
    /// <summary>
    /// Keyin commands for the addin.
    /// </summary>
    class KeyinCommands
    {

        
        #region ShowDialog    
        /// <summary>
        /// Runs the whole report in one pass: folder and file selection, reading every file, then
        /// saving. FormMain supplies the file list, and nothing is written unless both dialogs
        /// return OK.
        /// </summary>
        public static void ShowDialog(string unparsed)
        {
            // Stays empty when the configuration variable is not defined, so the form then opens
            // with no starting folder.
            string defaultPath = string.Empty;
            if (Utilities.ComApp.ActiveWorkspace.IsConfigurationVariableDefined("_USTN_WORKSETSROOT")==true)
                {
                // The workset root becomes the suggested folder for both the file picker and the
                // later save dialog.
                defaultPath = Utilities.ComApp.ActiveWorkspace.ConfigurationVariableValue("_USTN_WORKSETSROOT",
                    false);
            }

            //Create an instance of the main form
            FormMain reportForm = new FormMain();
            
            // The form can change folderPath, and the save dialog later reads it back from the
            // form rather than using defaultPath.
            reportForm.folderPath = defaultPath;
            

            //Show it
            if (reportForm.ShowDialog() == DialogResult.OK)
            {
                //List to hold all the information
                List<BentleyFileProperties> reportData = new List<BentleyFileProperties>();

                //File counter
                int fileCount = 1;

                // With an empty list nothing is processed and no save dialog appears; the else
                // branch only shows a message box.
                if (reportForm.fileNames.Count > 0)
                {
                    // The wait cursor stays on for the whole loop and is reset only after every
                    // file has been read.
                    Cursor.Current = System.Windows.Forms.Cursors.WaitCursor;

                    for (int i = 0; i < reportForm.fileNames.Count; i++)
                    {
                       
                        // fileCount starts at 1, so for three files the messages read "1 of 3", "2
                        // of 3" and "3 of 3" followed by the path.
                        MessageCenter.Instance.ShowMessage(MessageType.Info, "Processing File: " + fileCount.ToString() + " of " +
                  reportForm.fileNames.Count.ToString() + ": " + reportForm.fileNames[i], "Processing Files", MessageAlert.None);
                        // The counter advances even when a file later fails to open, so the
                        // numbering always matches the position in the list.
                        fileCount++;

                        

                        //Assume the file is already open and then look at the
                        //Active DesignFile
                        bool fileAlreadyOpen = true;
                       // The active file is checked first so the one already open in the session
                       // is read in place and is never closed by this loop.
                       DesignFile processFile = Utilities.ComApp.ActiveDesignFile;

                        //Check if its the active design file
                        if (processFile.FullName.ToLower() != reportForm.fileNames[i].ToLower())
                        {
                            //If not open the file
                           processFile = Utilities.ComApp.OpenDesignFileForProgram(reportForm.fileNames[i],false);
                            // Marks the file as opened here, so it is closed after its properties
                            // are read.
                            fileAlreadyOpen = false;
                        }


                       // A file that cannot be opened is skipped entirely and gets no row in the
                       // report.
                       if (processFile != null)
                        {
                            //Create an instance of the BentleyFileProperties class to collect the information
                            BentleyFileProperties bfp = new BentleyFileProperties();

                            //Handler for properties import
                            PropertyHandler propertyReader = Utilities.ComApp.CreatePropertyHandler(processFile);

                            //Files info
                            try
                            {
                                // Each property read has its own try block, so one failing
                                // accessor costs only that column and the rest of the record is
                                // still filled.
                                bfp.FileName = reportForm.fileNames[i];
                            }
                            catch
                            {
                                // A single space, not an empty string, is the placeholder for a
                                // value that could not be read.
                                bfp.FileName = " ";
                            }

                            try
                            {
                                bfp.Author = processFile.Author;
                            }
                            catch
                            {
                                bfp.Author = " ";
                            }

                            //Revision Number
                            try
                            {
                                bfp.RevisionNumber = processFile.RevisionNumber;
                            }
                            catch
                            {
                                bfp.RevisionNumber = " ";
                            }

                            //Editor
                            try
                            {
                                bfp.Editor = processFile.Editor;
                            }
                            catch
                            {
                                bfp.Editor = " ";
                            }

                            //Last Saved By
                            try
                            {
                                bfp.LastSavedBy = processFile.LastSavedBy;
                            }
                            catch
                            {
                                bfp.LastSavedBy = " ";
                            }

                            //Date Saved
                            try
                            {
                                // ToShortDateString formats with the current culture, so the date
                                // layout in the CSV depends on the machine's regional settings.
                                bfp.DateSaved = processFile.DateLastSaved.ToShortDateString();
                            }
                            catch
                            {
                                bfp.DateSaved = " ";
                            }

                            //Date Created
                            try
                            {
                                bfp.DateCreated = processFile.DateCreated.ToShortDateString();
                            }
                            catch
                            {
                                bfp.DateCreated = " ";
                            }

                            //Date Plotted
                            try
                            {
                                bfp.DatePlotted = processFile.DateLastPlotted.ToShortDateString();
                            }
                            catch
                            {
                                bfp.DatePlotted = " ";
                            }


                            //File format
                            try
                            {
                                // Format is turned into text with ToString, so the report shows
                                // the name of the format value.
                                bfp.Format = processFile.Format.ToString();
                            }
                            catch
                            {
                                bfp.Format = " ";
                            }

                            //Get the total editing time
                            try
                            {
                                bfp.TotalEditingTime = processFile.TotalEditingTime.ToString();
                            }
                            catch
                            {
                                bfp.TotalEditingTime = " ";
                            }
                            


                            try
                            {
                                bfp.TotalEditingTime = processFile.TotalEditingTime.ToString();
                            }
                            catch
                            {
                                bfp.TotalEditingTime = " ";
                            }

                            //Design File Properties
                            bfp.Levels = " ";
                            // These placeholders are set before polling, so a property that is not
                            // found keeps the single space.
                            bfp.FileSize = " ";
                            bfp.RevisionCount = " ";
                            bfp.OriginalFormat = " ";

                            // One try block covers all six lookups, so an exception partway
                            // through leaves the remaining properties at their placeholders or
                            // null, while values already read are kept.
                            try
                            {
                                //Get the revision count & Original format
                                //These properties are not directly accessible from code - we can poll the
                                //file properties with access strings
                                if (propertyReader.SelectByAccessString("FileSize"))
                                {
                                    // SelectByAccessString reports whether the named property
                                    // exists on this file, and GetValue then reads whichever
                                    // property is currently selected.
                                    bfp.FileSize = propertyReader.GetValue().ToString();
                                }

                                if (propertyReader.SelectByAccessString("DesignRevisionCount"))
                                {
                                    // The value is appended to the placeholder, so a revision
                                    // count of 12 is stored as " 12" with a leading space.
                                    bfp.RevisionCount += (propertyReader.GetValue().ToString());
                                }

                                if (propertyReader.SelectByAccessString("OriginalFileFormat"))
                                {
                                    bfp.OriginalFormat = propertyReader.GetValue().ToString();
                                }

                                if (propertyReader.SelectByAccessString("Levels"))
                                {
                                    bfp.Levels = propertyReader.GetValue().ToString();
                                }

                                if (propertyReader.SelectByAccessString("LevelsUsed"))
                                {
                                    // LevelsUsed and Models have no placeholder, so they remain
                                    // null when not found and CsvField writes them as empty
                                    // fields.
                                    bfp.LevelsUsed = propertyReader.GetValue().ToString();
                                }

                                if (propertyReader.SelectByAccessString("Models"))
                                {
                                    bfp.Models = propertyReader.GetValue().ToString();
                                }
                            }
                            catch { };


                            //Add the contents of the class object to the list
                            reportData.Add(bfp);

                            //If the file was opened for processing,
                            //close it
                            if (fileAlreadyOpen == false)
                                processFile.Close();
                        }
                    }

                    //We're finished, Ask where to save the CSV file
                    Cursor.Current = System.Windows.Forms.Cursors.Default;

                    //Create the save file dialog
                    SaveFileDialog saveFileDialog = new SaveFileDialog();

                    //Stta with the default path first
                    saveFileDialog.InitialDirectory = reportForm.folderPath;
                    // Only the file name is suggested; the folder comes from the form's folderPath
                    // set on the line above.
                    saveFileDialog.FileName = "FilePropertyReport.csv";

                    //Show it
                    if (saveFileDialog.ShowDialog() == DialogResult.OK)
                    {
                        // The wait cursor covers the writing of every row and is reset once the
                        // writer is closed.
                        Cursor.Current = System.Windows.Forms.Cursors.WaitCursor;
                        //We have somewhere to save the report
                        //Create a stream writer
                        StreamWriter streamWriter = new StreamWriter(saveFileDialog.FileName);

                        //Write the column headings
                        streamWriter.WriteLine("Filename,Author,File Size,Revision Number,Revision Count, Editor,Last Saved By," +
                          "Date Saved,Date Created, Date Plotted, Current Format,Original Format, Total Editing Time," + 
                          "No. Levles, No. Levels Used, No. Models");

                        //write the report
                        foreach (BentleyFileProperties bfp in reportData)
                        {
                            // Values containing commas, quotes or line breaks are quoted so they
                            // stay in their own column.
                            streamWriter.WriteLine(CsvField(bfp.FileName) + "," +
                                CsvField(bfp.Author) + "," +
                                CsvField(bfp.FileSize) + "," +
                                CsvField(bfp.RevisionNumber) + "," +
                                CsvField(bfp.RevisionCount) + "," +
                                CsvField(bfp.Editor) + "," +
                                CsvField(bfp.LastSavedBy) + "," +
                                CsvField(bfp.DateSaved) + "," +
                                CsvField(bfp.DateCreated) + "," +
                                CsvField(bfp.DatePlotted) + "," +
                                CsvField(bfp.Format) + "," +
                                CsvField(bfp.OriginalFormat) + "," +
                                CsvField(bfp.TotalEditingTime) + "," +
                                CsvField(bfp.Levels) + "," +
                                CsvField(bfp.LevelsUsed) + "," +
                                CsvField(bfp.Models));
                        }

                        //close the writer
                        streamWriter.Close();
                        // The cursor is restored before the message box so the user is not shown a
                        // wait cursor while the box is up.
                        Cursor.Current = System.Windows.Forms.Cursors.Default;
                       // After the message is dismissed, the saved CSV is handed to the operating
                       // system to open with its associated program.
                       MessageBox.Show("Processing Complete");

                        //Open the file
                        System.Diagnostics.Process.Start(saveFileDialog.FileName);
                    }
                }
                else
                {
                    //We didnt find any DGN files in the folder
                    MessageBox.Show("No files of selected type found in folder");
                }
            }
        }
        #endregion

        /// <summary>
        /// Turns one report value into a CSV field following the usual quoting convention. Header
        /// names and field order in ShowDialog match column for column, 16 of each.
        /// </summary>
        private static string CsvField(string value)
        {
            // Null becomes an empty field, which is how an unread LevelsUsed or Models appears in
            // the output.
            if (value == null) return string.Empty;
            // Values without a comma, quote, carriage return or line feed are written unchanged,
            // for example a single space placeholder or a plain date.
            if (value.IndexOfAny(new char[] { ',', '"', '\r', '\n' }) < 0) return value;
            // Wraps the value in quotes and doubles any quote inside it, so Smith, J becomes
            // "Smith, J" and 2"x4" becomes "2""x4""".
            return "\"" + value.Replace("\"", "\"\"") + "\"";
        }
    } //end class KeyinCommands
} //end namespace
