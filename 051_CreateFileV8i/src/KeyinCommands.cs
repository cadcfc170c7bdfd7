/*
 * Runs the add-in's key-ins that open the file-creation form and reset its remembered choices.
 * CommandKeyin builds the form from saved settings and the active design file, subscribes once to
 * the form's static button event, and shows the form. CreateFileButtonPushed then writes the
 * form's current choices back to settings. Depending on the button pushed, it copies a seed file
 * to the output name and then either fills the copy in the background or opens it as the active
 * file. The settings object is the state shared between opening the form and handling its buttons,
 * and ClearSettings blanks it.
 */
using System;

using System.Windows.Forms;
using CreateFileGUI;
using Bentley.MicroStation;
using Bentley.Interop.MicroStationDGN;
using CreateFileV8i.Properties;
using Bentley.MicroStation.InteropServices;
using System.IO;

namespace CreateFileV8i
{
    class KeyinCommands
    {
        /// <summary>
        /// Passed to each form CommandKeyin creates; being public and static, it can be set before
        /// the key-in runs.
        /// </summary>
        public static CaddPlatform caddPlatform = CaddPlatform.Microstation;
        /// <summary>
        /// Guards the one-time subscription to the form's static event across repeated key-ins.
        /// </summary>
        private static bool initialRun = true;
             
        /// <summary>
        /// The unparsed key-in argument is not used.
        /// </summary>
        public static void CommandKeyin (string unparsed)
        {
            // A new form is built on each key-in from the last saved choices plus the active
            // file's full path.
            CreateFileGUI.FormCreateFile fca = new CreateFileGUI.FormCreateFile(
            KeyinCommands.caddPlatform,
            CreateFileV8i.Properties.Settings.Default.activeProjectList,
            CreateFileV8i.Properties.Settings.Default.activeDiscipline,
            CreateFileV8i.Properties.Settings.Default.activeFileGroup,
            CreateFileV8i.Properties.Settings.Default.activeFileType,
            CreateFileV8i.Properties.Settings.Default.activeCounty,
            Utilities.ComApp.ActiveDesignFile.FullName);

              if (initialRun)
              {
                  // The event belongs to the FormCreateFile type, not to this instance, so
                  // subscribing on every key-in would make each button press run the handler once
                  // per earlier key-in.
                  FormCreateFile.CreateFileButtonPushed += new EventHandler<CustomEventArgs>(CreateFileButtonPushed);
                  initialRun = false;
              }
              // Paired with the qcstart key-in sent when the form reports its close button.
              Utilities.ComApp.CadInputQueue.SendCommand("qcinspector qcstop", false);
            fca.AttachAsTopLevelForm(Program.Instance, true);
            fca.Show();
        }

        public static void ClearSettings(string unparsed)
        {
            // After these five are blanked and saved, the next CommandKeyin hands empty strings to
            // the form.
            CreateFileV8i.Properties.Settings.Default.activeProjectList = string.Empty;
            CreateFileV8i.Properties.Settings.Default.activeDiscipline = string.Empty;
            CreateFileV8i.Properties.Settings.Default.activeFileGroup = string.Empty;
            CreateFileV8i.Properties.Settings.Default.activeFileType = string.Empty;
            CreateFileV8i.Properties.Settings.Default.activeCounty = string.Empty;
            CreateFileV8i.Properties.Settings.Default.Save();
        }

        /// <summary>
        /// Returns the text before the character that precedes "_meta_info": for
        /// "C:\p\x\_meta_info.xml" the backslash is dropped, giving "C:\p\x". No match, or a match
        /// at index 0, gives an empty string.
        /// </summary>
        private static string GetProjectPath(string filename)
        {
            int index = filename.IndexOf("_meta_info");
            if (index > 0)
               return filename.Substring(0, index - 1);
            else
                return string.Empty;
        }

        private static void CreateFileButtonPushed(Object sender, CustomEventArgs e)
        {
            // The sender must be a FormCreateFile, or this cast throws.
            FormCreateFile fcaCD = (FormCreateFile)sender;

            // Controls holds only the form's direct children, so a named control inside a
            // container is not matched here.
            foreach (System.Windows.Forms.Control c in fcaCD.Controls)
            {
                switch (c.Name)
                {
                    case "comboBoxProject":
                        ComboBox comboBoxPN = (ComboBox)c;
                        string activeProjectList = string.Empty;
                        // Each item must be a string or this loop throws; empty entries are
                        // skipped.
                        foreach (string i in comboBoxPN.Items)
                        {
                            if (i != string.Empty)
                            {
                                activeProjectList = activeProjectList + "|" + i;
                            }
                        }
                        // Items "", "A" and "B" build "|A|B", and trimming the leading separator
                        // leaves "A|B".
                        activeProjectList = activeProjectList.TrimStart(new char[] { '|' });
                        CreateFileV8i.Properties.Settings.Default.activeProjectList = activeProjectList;
                        break;
                    case "comboBoxDiscipline":
                        ComboBox comboBoxDisc = (ComboBox)c;
                        CreateFileV8i.Properties.Settings.Default.activeDiscipline = comboBoxDisc.Text;
                        break;
                    case "comboBoxFileGroup":
                        ComboBox comboBoxFG = (ComboBox)c;
                        CreateFileV8i.Properties.Settings.Default.activeFileGroup = comboBoxFG.Text;
                        break;
                    case "dataGridViewFileType":
                        DataGridView dataGridViewFT = (DataGridView)c;
                        // With no current row the saved file type is kept. The cast requires cell 0
                        // to hold a string or null.
                        if (dataGridViewFT.CurrentRow != null)
                            CreateFileV8i.Properties.Settings.Default.activeFileType = (string)dataGridViewFT.CurrentRow.Cells[0].Value;
                        break;
                    case "comboBoxCounty":
                        ComboBox comboBoxC = (ComboBox)c;
                        CreateFileV8i.Properties.Settings.Default.activeCounty = comboBoxC.Text;
                        break;
                    default:
                        break;
                }
            }
            //save settings
            CreateFileV8i.Properties.Settings.Default.Save();

            if (fcaCD.buttonTypePushed == "create")
            {
                FileInfo fiOutputFile = new FileInfo(fcaCD.outputFilename);
                bool isFileCreationValid = true;
                // A missing output file needs no confirmation and goes straight to the copy.
                if (fiOutputFile.Exists)
                {   
                    //check to see if active file is the file you are trying to 
                    //overwrite
                    if (fcaCD.outputFilename.ToLower() == Utilities.ComApp.ActiveDesignFile.FullName.ToLower())
                    {
                        MessageBox.Show("Can not overwrite current open design file");
                        isFileCreationValid = false;
                    }
                    else
                    {
                        // OK lets the copy overwrite the existing file; Cancel leaves it untouched
                        // and skips everything below.
                        if(MessageBox.Show("File: " + fcaCD.outputFilename +
                            " already exists. Would you like to replace file?", 
                            "File Exists", MessageBoxButtons.OKCancel)==DialogResult.OK)
                        {
                            isFileCreationValid = true;
                        }
                        else
                        {
                            isFileCreationValid = false;
                        }
                    }
                }
                
                if (isFileCreationValid)
                {
                    bool isFileCopied = false;
                    // A missing seed returns false, so no file is opened and the sequence number
                    // is not advanced.
                    isFileCopied = CopyFile(fcaCD.seedFilename, fcaCD.outputFilename);

                    if (isFileCopied)
                    {
                        //open file with name
                        DesignFile openFileDesignFile = Utilities.ComApp.OpenDesignFileForProgram(fcaCD.outputFilename, false);
                        
                        string geocoordinateSystem = fcaCD.comboBoxCoordinateSystem.Text;

                        // A key-in would reach the active file, so the coordinate system is written
                        // to each model of the new file; "None" leaves it unassigned.
                        if (geocoordinateSystem.ToLower() != "none")
                            foreach (Bentley.Interop.MicroStationDGN.ModelReference i in openFileDesignFile.Models)
                                i.WriteGCS(Utilities.ComApp.CreateGCSFromKeyName(geocoordinateSystem), true, false);

                        //increment sequence number for newly opened file
                        fcaCD.IncrementSequenceNumber();

                        // The background file is closed only after the coordinate system writes
                        // and the sequence increment.
                        openFileDesignFile.Close();
                    }
                }
            }
            else if (fcaCD.buttonTypePushed == "createopen")
            {
                // This branch runs the same existence and overwrite checks as create, but the copy
                // then becomes the active file, so later key-ins act on it.
                FileInfo fiOutputFile = new FileInfo(fcaCD.outputFilename);
                bool isFileCreationValid = true;
                if (fiOutputFile.Exists)
                {
                    //check to see if active file is the file you are trying to 
                    //overwrite
                    if (fcaCD.outputFilename.ToLower() == Utilities.ComApp.ActiveDesignFile.FullName.ToLower())
                    {
                        MessageBox.Show("Can not overwrite current open design file");
                        isFileCreationValid = false;
                    }
                    else
                    {
                        if (MessageBox.Show("File: " + fcaCD.outputFilename +
                            " already exists. Would you like to replace file?",
                            "File Exists", MessageBoxButtons.OKCancel) == DialogResult.OK)
                        {
                            isFileCreationValid = true;
                        }
                        else
                        {
                            isFileCreationValid = false;
                        }
                    }
                }
                
                if (isFileCreationValid)
                {
                    bool isFileCopied = false;
                    isFileCopied = CopyFile(fcaCD.seedFilename, fcaCD.outputFilename);

                    if (isFileCopied)
                    {
                        //increment sequence number for newly opened file
                        fcaCD.IncrementSequenceNumber();

                        //open file with name
                        Utilities.ComApp.OpenDesignFile(fcaCD.outputFilename, false, MsdV7Action.MsdV7ActionNone);

                        //if string action is empty or set to default do not do anything
                        string strAction = fcaCD.textBoxAction.Text;
                        // The action text is a semicolon-separated list of key-ins; "a;;b;" yields
                        // "a", "", "b" and "", and the empty pieces are skipped below.
                        string[] action = strAction.Split(new char[] { ';' });
                        if (action.Length > 0)
                        {
                            foreach (string i in action)
                            {
                                if (!String.IsNullOrEmpty(i))
                                {
                                    try
                                    {
                                        // If a key-in throws, it is skipped and the remaining
                                        // actions are still sent.
                                        Utilities.ComApp.CadInputQueue.SendCommand(i, false);
                                    }
                                    catch
                                    {
                                    }
                                }
                            }
                        }
                        
                        // After OpenDesignFile the active file is the new copy, so the assign
                        // key-in reaches it rather than the file that was open before.
                        foreach (Bentley.Interop.MicroStationDGN.ModelReference i in Utilities.ComApp.ActiveDesignFile.Models)
                        {
                            string geocoordinateSystem = fcaCD.comboBoxCoordinateSystem.Text;
                            if (geocoordinateSystem.ToLower() != "none")
                            {
                                Utilities.ComApp.CadInputQueue.SendCommand("geocoordinate assign " + geocoordinateSystem, false);
                            }
                        }
                    }
                }
            }
            else if (fcaCD.buttonTypePushed == "close")
            {
                // Restarts what CommandKeyin stopped before showing the form.
                Utilities.ComApp.CadInputQueue.SendCommand("qcinspector qcstart", false);
            }
        }

        /// <summary>
        /// Returns true only when the seed exists and the copy finished. Errors thrown by the copy
        /// itself are not caught here and reach the caller.
        /// </summary>
        private static bool CopyFile(string seedfilename, string outfilename)
        {
            bool isFileCopied = false;

            FileInfo fiSeedFile = new FileInfo(seedfilename);
            if (fiSeedFile.Exists)
            {
                // Overwrite is allowed because the caller has already confirmed replacing the file
                // or found that no file exists.
                File.Copy(seedfilename, outfilename, true);
                FileAttributes fa = File.GetAttributes(outfilename);
                FileInfo fiOutputFile = new FileInfo(outfilename);
                // A read-only seed passes that attribute to its copy, so it is cleared to let the
                // new file be written.
                fiOutputFile.IsReadOnly = false; //remove readonly

                //update date file is written to
                fiOutputFile.LastWriteTime = DateTime.Now;

                isFileCopied = true;
            }
            else
            {
                // When the seed is missing, the user is told and false is returned without
                // touching the output path.
                MessageBox.Show("Seed file: " + seedfilename + "\r\n Cannot be found");
            }

            return isFileCopied;
        }
    }
}
