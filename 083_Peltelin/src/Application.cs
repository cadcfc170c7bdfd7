/*
 * Central object shared by the program's dialogs, holding the settings document, open forms, temp
 * paths and a text channel to a host window. The constructor loads settings from the assembly
 * folder, then reads the first startup argument as a parent window handle. With a handle it opens
 * messaging, overlays criteria-file sections onto the settings, and then either runs the host's
 * startup command or shows a form. Without one it builds a hidden main form, runs a LandXML
 * conversion and closes. Every exchange with the host goes through SendMessage and PostMessage,
 * and all message box overloads end in one that places a custom box over the main form.
 */
using System;
using System.IO;
using System.Xml;
using System.Diagnostics;
using System.Windows.Forms;
using Microsoft.Win32;

using Peltelin.Helpers;
using Peltelin.Messaging;
using Peltelin.XS.Methods.Drainage;

namespace Peltelin
{
    /// <summary>
    /// One instance is built per run from the startup form; most members are internal, so dialogs
    /// constructed with this object read and set them directly.
    /// </summary>
    internal class Application
    {
        internal ApplicationStartupForm StartupForm;
        internal string[] StartupArgs;

        internal ApplicationConfig Config;
        internal ApplicationMessages Messaging;

        internal Peltelin.Dialogs.MessageBoxEx.MessageBoxEx MessageBoxEx;
        internal BRIVABEX.Dialogs.WorkingDialog.WorkingDialogThreadWrapper WorkingDialog;
        internal Peltelin.XS.Dialogs.Main MainForm;
        internal Peltelin.XS.Methods.FormatMethods FormatMethods;

        internal Peltelin.XS.Dialogs.Digitizer Digitizer;
        internal Peltelin.XS.Dialogs.Drainage Drainage;
        internal Peltelin.XS.Dialogs.Embankment Embankment;
        internal Peltelin.XS.Dialogs.PlaceXSCells PlaceXSCells;
        
        /// <summary>
        /// Loaded from the assembly folder at startup. Its Drainage, Earthwork and PlaceXSCells
        /// sections are updated in place from the criteria file, and batch processing reads its
        /// SearchFile entries.
        /// </summary>
        internal System.Xml.XmlDocument xmlSettings;
        internal System.Data.DataSet XsDataSet;
        /// <summary>
        /// Set from the assembly location in the constructor; the settings file, the fallback
        /// criteria file and the batch processor executable are looked up beside it.
        /// </summary>
        internal string AssemblyFolderPath = "";
        /// <summary>
        /// TempFolderPath is filled by SetTempFolderPaths; TempDgnFilePath and SeedDgnFilePath are
        /// filled only by OpenTemporaryDesignFile.
        /// </summary>
        internal string TempFolderPath = "";
        internal string TempDgnFilePath = "";
        internal string SeedDgnFilePath = "";

        /// <summary>
        /// Defaults in use until a caller changes them through the properties below; the
        /// constructor does not touch them.
        /// </summary>
        private int xs_ratio_value = 1;
        private double line_gap_tolerance = 0.1;
        private string dialog_title_root = "";
        private double xs_buffer_above_elev = 150.0;
        private double xs_buffer_below_elev = 75.0;

        /// <summary>
        /// Held as object; ActivateModalForm casts it to Form when it is set.
        /// </summary>
        internal object ModalForm;      
        /// <summary>
        /// PrimaryForm is the form that ShowChildForm centers child forms on; ChildForm is the last
        /// form passed to ShowChildForm.
        /// </summary>
        internal Form PrimaryForm;
        internal Form ChildForm;

        internal struct PointD
        {
            internal double x;
            internal double y;
            internal double z;
            internal bool point_defined;
        }
        
        internal struct EmbankmentData
        {
            internal string fin_no;
            internal string location;
            internal string alignment;
            internal string begin_station;
            internal string begin_region;
            internal string end_station;
            internal string end_region;
            internal string limit_type;
            internal string limit_display;
            internal double surface;
            internal double road_base;
            internal double subgrade;
            internal double undercut;
            internal double pad1;
            internal double pad2;
            internal double pad3;
            internal double pad4;
            internal string pad1_name;
            internal string pad2_name;
            internal string pad3_name;
            internal string pad4_name;
        }

        internal struct ReferenceElement
        {
            internal string text;
            internal double baseline_value;
            internal double start_X;
            internal double start_Y;
            internal double start_Z;
            internal double end_X;
            internal double end_Y;
            internal double end_Z;
            internal bool baseline_defined;
            internal bool point_defined;
        }

        /// <summary>
        /// Startup runs in two phases, local files first and then the host connection; an error in
        /// either phase is shown in a box, after which the startup form is closed.
        /// </summary>
        internal Application(ApplicationStartupForm startup_form)
        {           
            this.StartupForm = startup_form;
            this.StartupArgs = startup_form.Arguments;
            this.ModalForm = null;
            
            try
            {                                            
                // Config must exist before SetTempFolderPaths, which asks it for the temp path
                // first, and AssemblyFolderPath must be set before the settings file below is
                // loaded from it.
                Peltelin.Helpers.AssemblyHelper ah = new AssemblyHelper();
                string dll_path = ah.GetAssembly().Location;
                System.IO.FileInfo di = new System.IO.FileInfo(dll_path);
                this.AssemblyFolderPath = di.DirectoryName;
                Config = new ApplicationConfig(this);
                this.FormatMethods = new Peltelin.XS.Methods.FormatMethods(this);
                SetTempFolderPaths();
                this.xmlSettings = new System.Xml.XmlDocument();
                // A null XmlResolver stops the loader from fetching external resources, such as a
                // DTD, that the file refers to.
                this.xmlSettings.XmlResolver = null;
                this.xmlSettings.Load(this.AssemblyFolderPath + "\\Peltelin.XS.xml");              
            }
             catch (Exception ex)
            {
                // A missing or unreadable settings file ends startup here, before messaging is
                // created.
                ShowExceptionBox(ex);
                StartupForm.Close();
                return;
            }

            IntPtr parent_wnd = new IntPtr(0);
            bool app_startup_ok = false;

            try
            {
                // The first argument is parsed as a number and used as a window handle. A
                // non-numeric argument throws and is swallowed, and an argument of 0 also leaves
                // app_startup_ok false, so both cases, like an empty argument list, take the
                // standalone branch.
                if (StartupArgs.Length >= 1)
                {
                    parent_wnd = new System.IntPtr(long.Parse(StartupArgs[0]));
                }
                if (parent_wnd != new System.IntPtr(0))
                {
                    app_startup_ok = true;
                }
            }
            catch
            {                
            }

            if (app_startup_ok)
            {               
                try
                {
                    this.Messaging = new ApplicationMessages(this, parent_wnd);                    
                    // Messaging must be created before any SendMessage below, because SendMessage
                    // returns an empty string while Messaging is null.
                    StartupForm.StartAbortTimer(parent_wnd);

                    // The returned folder path is joined to the file name with no separator added,
                    // so it must end in one. If the file is not found there, the copy beside the
                    // assembly is used, and a load failure is caught below, reported, and closes
                    // the startup form.
                    string adfp = SendMessage("GetActiveDesignFolderPath");
                    adfp += "Peltelin.XS.Criteria.xml";
                    if (!File.Exists(adfp))
                    {
                        adfp = this.AssemblyFolderPath + "\\Peltelin.XS.Criteria.xml";
                    }

                    System.Xml.XmlDocument criteria_doc = new System.Xml.XmlDocument();
                    criteria_doc.XmlResolver = null;
                    criteria_doc.Load(adfp);

                    // Update default metadata with criteria from PELTELIN.XS.Criteria.xml for Drainage
                    System.Xml.XmlNode default_drainage = xmlSettings.SelectSingleNode("/XSSettingsMetaData/Drainage");
                    System.Xml.XmlNode criteria_drainage = criteria_doc.SelectSingleNode("/XSSettingsMetaData/Drainage");
                    // Each of the three sections is merged only when both documents contain it; a
                    // section missing on either side leaves the loaded settings as they were.
                    if (default_drainage != null && criteria_drainage != null)
                    {
                        Peltelin.Helpers.XmlHelper.CopyChildNodes(default_drainage, criteria_drainage);
                    }

                    // Update default metadata with criteria from PELTELIN.XS.Criteria.xml for Earthwork
                    System.Xml.XmlNode default_earthwork = xmlSettings.SelectSingleNode("/XSSettingsMetaData/Earthwork");
                    System.Xml.XmlNode criteria_earthwork = criteria_doc.SelectSingleNode("/XSSettingsMetaData/Earthwork");
                    if (default_earthwork != null && criteria_earthwork != null)
                    {
                        Peltelin.Helpers.XmlHelper.CopyChildNodes(default_earthwork, criteria_earthwork);
                    }

                    // Update default metadata with criteria from PELTELIN.XS.Criteria.xml for PlaceXSCells
                    System.Xml.XmlNode default_xscells = xmlSettings.SelectSingleNode("/XSSettingsMetaData/PlaceXSCells");
                    System.Xml.XmlNode criteria_xscells = criteria_doc.SelectSingleNode("/XSSettingsMetaData/PlaceXSCells");
                    if (default_xscells != null && criteria_xscells != null)
                    {
                        Peltelin.Helpers.XmlHelper.CopyChildNodes(default_xscells, criteria_xscells);
                    }

                    // If startup command was batch, then load it as a message
                    string startup_command = SendMessage("GetStartupCommand");
                    // A non-empty command other than LOADXSDIGITIZER is run through Messaging as
                    // if it came from the host. An empty command or LOADXSDIGITIZER opens a form,
                    // and LoadMainForm asks for the startup command again to choose between the
                    // main form and the digitizer.
                    if (startup_command.Length > 0 && startup_command != "LOADXSDIGITIZER")
                    {
                        this.Messaging.RunMessage(startup_command);
                    }
                    else
                    {
                        string lan_path = SendMessage("GetActiveDesignFilePath");
                        LoadMainForm(lan_path);
                    }                    
                }
                catch (Exception ex)
                {
                    ShowExceptionBox(ex);
                    StartupForm.Close();
                }
            }
            // Case where for whatever reason PELTELIN.XS was run NOT from inside PELTELIN/MicroStation
            else
            {
                try
                {
                    // With no host, Messaging stays null, so SendMessage calls here return empty
                    // strings; HIDDEN makes LoadMainForm create the main form without showing it.
                    LoadMainForm("HIDDEN");
                    // You MUST create a design file first before calling ConvertLandXMLtoGEN
                    this.Digitizer = new Peltelin.XS.Dialogs.Digitizer(this);
                    this.Digitizer.bLandXmlFile = true;
                    this.Digitizer.ConvertLandXMLtoGEN();
                }
                catch (Exception ex)
                {
                    ShowExceptionBox(ex);
                }
                // The startup form is closed whether or not the conversion succeeded.
                StartupForm.Close();
            }           
        }
       
        /// <summary>
        /// Brings the registered modal form to the front; nothing happens when none is registered.
        /// </summary>
        internal void ActivateModalForm()
        {
            if (ModalForm != null)
            {
                Form f = (ModalForm as Form);
                f.Activate();
            }
        }

        internal int XsRatioValue
        {
            get { return this.xs_ratio_value; }
            set { this.xs_ratio_value = value;  }
        }

        internal double LineGapTolerance
        {
            get { return this.line_gap_tolerance; }
            set { this.line_gap_tolerance = value; }
        }
        
        internal string DialogTitleRoot
        {
            get { return this.dialog_title_root; }
            set { this.dialog_title_root = value; }
        }

        internal double XsBufferAboveElev
        {
            get { return this.xs_buffer_above_elev; }
            set { this.xs_buffer_above_elev = value; }
        }

        internal double XsBufferBelowElev
        {
            get { return this.xs_buffer_below_elev; }
            set { this.xs_buffer_below_elev = value; }
        }

        /// <summary>
        /// AllowClose is set on the main form before its Close is called; the startup form is
        /// closed whether or not a main form was ever created.
        /// </summary>
        internal void ExitApplication()
        {
            if (this.MainForm != null)
            {
                this.MainForm.AllowClose = true;
                this.MainForm.Close();
            }
            StartupForm.Close();
        }

        /// <summary>
        /// Only the first call builds a form, and later calls do nothing. The filename is only
        /// compared with HIDDEN and not otherwise used. When the host's startup command is
        /// LOADXSDIGITIZER, the digitizer replaces the main form as primary form and is shown,
        /// while the main form stays hidden.
        /// </summary>
        internal void LoadMainForm(string filename)
        {
            if (this.MainForm == null)
            {
                this.MainForm = new Peltelin.XS.Dialogs.Main(this);
                // By default, hook the MainForm into the Primary Form
                SetPrimaryForm(this.MainForm);
                if (filename != "HIDDEN")
                {
                    string msg = SendMessage("GetStartupCommand");
                    if (msg == "LOADXSDIGITIZER")
                    {
                        this.Digitizer = new Peltelin.XS.Dialogs.Digitizer(this);
                        // By default, hook the Digitizer into the Primary Form
                        SetPrimaryForm(this.Digitizer);
                        this.Digitizer.Show();
                    }
                    else
                    {
                        this.MainForm.Show();
                    }
                }
            }
        }

        /// <summary>
        /// Sends three commands in order: two program loads, then the keyin that moves the batch on
        /// to its next file.
        /// </summary>
        internal void ReceivedMessage_BatchStartup()
        {
            // This must be done here
            SendMessage("LoadMdlProgram:FDOTCONFIG");
            SendMessage("LoadMdlProgram:PLOTSCALE");
            SendMessage("SendKeyin:DRALELIN BATCH NEXT");
        }

        /// <summary>
        /// Handles one file of a batch run. It reads search entries from the settings, runs the
        /// matching drainage searches against the current design file, then asks the host for the
        /// next file, which is how the batch advances.
        /// </summary>
        internal void ReceivedMessage_BatchProcess()
        {
          
            // The three lists are parallel: entry i of each comes from the same SearchFile node.
            System.Collections.ArrayList aFileNames = new System.Collections.ArrayList();
            System.Collections.ArrayList aCommands = new System.Collections.ArrayList();
            System.Collections.ArrayList aParameters = new System.Collections.ArrayList();

            // Step 1 - Get information from Peltelin.XS.xml about what files to process
            // for drainage operations - i.e. PlaceStructure processing...
           
            System.Xml.XmlNodeList search_files = this.xmlSettings.SelectNodes("/XSSettingsMetaData/Drainage/SearchFiles/SearchFile");

            foreach (System.Xml.XmlNode node in search_files)
            {
                string filename = Peltelin.Helpers.XmlHelper.GetAttributeValue(node, "filename");
                // Names are lowercased and cut at the first asterisk when that asterisk is not the
                // first character, leaving a prefix. For example, Drn*.dgn becomes drn; a name
                // with no asterisk is kept whole and must be a prefix of the design file name.
                filename = filename.ToLower();
                int wildcard_position = filename.IndexOf("*");
                if (wildcard_position > 0)
                {
                    filename = filename.Substring(0, wildcard_position);
                }
                string command = Peltelin.Helpers.XmlHelper.GetAttributeValue(node, "command");
                // Commands are uppercased, so the PIPERUN and STRUCTURE comparisons below ignore
                // the case used in the settings file.
                command = command.ToUpper();
                string parameter = Peltelin.Helpers.XmlHelper.GetAttributeValue(node, "parameter");
                aFileNames.Add(filename);
                aCommands.Add(command);
                aParameters.Add(parameter);
            }
            
            // Step 2 - Get the dgn filename from the DraleLin batch folder.
            // Run the appropriate command to see whether it needs to be processed
            // or whether it needs to be skipped

            string design_file_path = SendMessage("GetDesignFileFullPath");

            // Only the file name without its folder is matched, lowercased to agree with the
            // lowercased prefixes.
            System.IO.FileInfo fi = new System.IO.FileInfo(design_file_path);
            string batch_filename = fi.Name;
            batch_filename = batch_filename.ToLower();

            DrainageOperations drainage_ops = new DrainageOperations(this);

            // Every entry whose prefix the file name starts with is run, so one file can trigger
            // several searches, and commands other than PIPERUN and STRUCTURE are ignored. For
            // example, drn01.dgn matches the prefix drn and, with command STRUCTURE, calls
            // FindStructureText with that entry's parameter.
            for (int i = 0; i < aFileNames.Count; i++)
            {
                if (batch_filename.StartsWith(aFileNames[i].ToString()))
                {
                    if (aCommands[i].ToString() == "PIPERUN")
                    {
                        drainage_ops.FindPipeRuns();
                    }
                    if (aCommands[i].ToString() == "STRUCTURE")
                    {
                        drainage_ops.FindStructureText(aParameters[i].ToString());
                    }
                }
            }
                        
            // Step 3 - Load the next batch file
            SendMessage("SendKeyin:DRALELIN BATCH NEXT");
        }        
     
        /// <summary>
        /// The config value is used when it is non-empty. Otherwise the LocalPath value of a
        /// LocalMachine registry key is used, with a separator added if needed and a Temp subfolder
        /// appended; for example, d:\work becomes d:\work\Temp\Peltelin.XS\. A missing key or
        /// value, or a blank value, lands in the catch, and the fixed default is used. Both
        /// fallback paths end in a backslash, which OpenTemporaryDesignFile needs because it
        /// appends a file name directly.
        /// </summary>
        private void SetTempFolderPaths()
        {
            this.TempFolderPath = this.Config.GetTempFolderPath();
            if (this.TempFolderPath == "")
            {
                string default_temp_folder = @"c:\Temp\Peltelin.XS\";
                try
                {
                    RegistryKey key = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(@"SOFTWARE\PELTELIN\PELTELIN2004");
                    this.TempFolderPath = (string)key.GetValue("LocalPath");
                    this.TempFolderPath = this.TempFolderPath.Trim();
                    if (this.TempFolderPath.Length <= 0)
                    {
                        throw new System.Exception("Invalid folder path");
                    }
                    if (!this.TempFolderPath.EndsWith(@"/") && !this.TempFolderPath.EndsWith(@"\"))
                    {
                        this.TempFolderPath += @"\";
                    }
                    this.TempFolderPath += @"Temp\Peltelin.XS\";
                }
                catch
                {
                    this.TempFolderPath = default_temp_folder;
                }
            }
        }

        /// <summary>
        /// Leaves an empty temp folder by deleting the existing one with its contents and creating
        /// it again. The loop retries a failing delete up to 100 times and stops once the folder is
        /// gone. The delete after the loop has no local catch, so a folder that still cannot be
        /// removed reaches the outer handler, which tells the user and throws to the caller.
        /// </summary>
        internal void InitializeTempFolder()
        {
            try
            {
                if (Directory.Exists(this.TempFolderPath))
                {
                    for (int n = 0; n < 100; n++)
                    {
                        try
                        {
                            if (Directory.Exists(this.TempFolderPath))
                            {
                                Directory.Delete(this.TempFolderPath, true);
                            }
                            else
                            {
                                break;
                            }                            
                        }
                        catch
                        { 
                        }
                    }
                    if (Directory.Exists(this.TempFolderPath))
                    {
                        Directory.Delete(this.TempFolderPath, true);
                    }                    
                }
                // CreateDirectory also builds any missing parent folders.
                Directory.CreateDirectory(this.TempFolderPath);
            }
            catch
            {
                string msg = "PELTELIN.XS was unable to create or clean out the temp folder:\n\n" + this.TempFolderPath + "\n\n";
                msg += "Try creating or emptying this folder manually.\n";
                msg += "You may have a Windows permissions issue, or another process\n";
                msg += "has one of the files in use.  You will need to fix this problem before\n";
                msg += "PELTELIN.XS will be able to perform the operation that you requested.";
                ShowMessageBox(msg);
                throw new System.Exception("Unable to initialize temp folder: " + this.TempFolderPath);
            }
        }
    
        internal string GetTempFolderPath()
        {
            return this.TempFolderPath;
        }

        /// <summary>
        /// Switches the host to a fresh copy of the seed design file in the temp folder and returns
        /// the path of the file that was open before, so the caller can reopen it. The temp folder
        /// must already exist, as InitializeTempFolder leaves it, or the copy fails.
        /// </summary>
        internal string OpenTemporaryDesignFile()
        {
            string current_dgn_filepath = SendMessage("GetDesignFileFullPath");
            this.TempDgnFilePath = this.TempFolderPath + @"Peltelin.XS.temp.dgn";
            this.SeedDgnFilePath = SendMessage("GetSeedFilePath");           
            if (File.Exists(this.SeedDgnFilePath) == false)
            {
                throw new System.Exception("Unable to create and open temp design file");
            }
            try
            {
                // Overwrite is true, so a temp file left by an earlier call is replaced.
                File.Copy(this.SeedDgnFilePath, this.TempDgnFilePath, true);
            }
            catch (System.Exception copy_ex)
            {
                throw new System.Exception("Unable to create and open temp design file: " + copy_ex.Message);
            }            
            // Only a reply of false counts as failure; any other reply, including an empty one, is
            // taken as success.
            if (SendMessage("OpenMicroStationDesignFile:" + this.TempDgnFilePath) == "false")
            {
                throw new System.Exception("Unable to create and open temp design file");
            }
            SendMessage("MinimizeMicroStation");
            return current_dgn_filepath;            
        }
       
        /// <summary>
        /// Looks for the batch executable beside the assembly first, then at the AppPath value of a
        /// LocalMachine registry key. A missing key, value or file is turned into one exception
        /// whose message starts with the registry text and carries the inner message.
        /// </summary>
        internal string GetBatchProcessorExePath()
        {
            string batch_processor_path = this.AssemblyFolderPath + "\\cm.batch.exe";
            if (File.Exists(batch_processor_path))
            {
                return batch_processor_path;
            }
            try
            {
                Microsoft.Win32.RegistryKey key = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(@"SOFTWARE\DraleLin\DraleLin.Batch");
                batch_processor_path = (string)key.GetValue("AppPath");
                if (File.Exists(batch_processor_path))
                {
                    return batch_processor_path;
                }
                throw new System.Exception("File not found (" + batch_processor_path + ")");
            }
            catch (System.Exception ex)
            {
                string msg = "Batch processor not found in registry:\n\n";
                msg += ex.Message;
                throw new System.Exception(msg);
            }
        }

        internal string GetMicroStationExePath()
        {
            string msdir = SendMessage("ExpandConfigValue:MSDIR");
            if (!msdir.EndsWith(@"/") && !msdir.EndsWith(@"\"))
            {
                msdir += @"\";
            }
            msdir += "ustation.exe";
            if (!File.Exists(msdir))
            {
                throw new System.Exception("MicroStation not found from MSDIR.\n\nFile not found: " + msdir);
            }
            return msdir;
        
        }

        /// <summary>
        /// Every request to the host passes through here; without messaging, as in the standalone
        /// branch, callers get an empty string instead of a reply.
        /// </summary>
        internal string SendMessage(string message)
        {
            if (this.Messaging == null)
            {
                return "";
            }
            return this.Messaging.Messenger.SendMessage(message);
        }
        
        /// <summary>
        /// Counterpart of SendMessage that returns no reply; does nothing without messaging.
        /// </summary>
        internal void PostMessage(string message)
        {
            if (this.Messaging == null)
            {
                return;
            }
            this.Messaging.Messenger.PostMessage(message);
        }

        /// <summary>
        /// Reports whether a custom message box is open and focuses it if so. ShowMessageBox sets
        /// MessageBoxEx back to null once the box returns, so this is true only while a box is up,
        /// and any error yields false.
        /// </summary>
        internal bool MessageBoxExFocus()
        {
            try
            {
                if (this.MessageBoxEx != null && this.MessageBoxEx.Visible == true)
                {
                    this.MessageBoxEx.Focus();
                    return true;
                }
            }
            catch
            {
            }
            return false;
        }

        internal void ShowWarningBox(string message)
        {
            ShowMessageBox(message, MessageBoxButtons.OK, MessageBoxIcon.Warning);
        }

        /// <summary>
        /// Returns the clicked button's result as a string, with the first button as default.
        /// </summary>
        internal string ShowQuestionBox(string message, string caption, MessageBoxButtons buttons)
        {
            return ShowMessageBox(message, caption, buttons, MessageBoxIcon.Question, 1);
        }

        /// <summary>
        /// Shows the message and stack trace as a warning; if that path throws, the standard
        /// message box shows the same text.
        /// </summary>
        internal void ShowExceptionBox(Exception ex)
        {
            try
            {
                this.ShowWarningBox(ex.Message + "\n\n" + ex.StackTrace);
            }
            catch
            {
                MessageBox.Show(ex.Message + "\n\n" + ex.StackTrace);
            }
        }

        /// <summary>
        /// These overloads fill in OK buttons, the caption PELTELIN XS and default button 1 where
        /// the caller gives none, and all of them end in the five-argument overload.
        /// </summary>
        internal void ShowMessageBox(string message)
        {
            ShowMessageBox(message, MessageBoxButtons.OK, MessageBoxIcon.Information);
        }

        internal void ShowMessageBox(string message, MessageBoxIcon icon)
        {
            ShowMessageBox(message, MessageBoxButtons.OK, icon);
        }

        internal string ShowMessageBox(string message, MessageBoxButtons buttons, MessageBoxIcon icon)
        {
            return ShowMessageBox(message, "PELTELIN XS", buttons, icon, 1);
        }

        internal string ShowMessageBox(string message, MessageBoxButtons buttons, MessageBoxIcon icon, int default_button)
        {
            return ShowMessageBox(message, "PELTELIN XS", buttons, icon, default_button);
        }

        internal string ShowMessageBox(string message, string caption, MessageBoxButtons buttons, MessageBoxIcon icon)
        {
            return ShowMessageBox(message, caption, buttons, icon, 1);
        }

        /// <summary>
        /// A new custom box is created on every call. The WinForms icon is mapped to the custom
        /// icon enum by name, and a name with no counterpart there falls back to Information. Any
        /// failure while building or showing the custom box falls through to the standard
        /// MessageBox with the same text, caption, buttons and icon, and the name of its
        /// DialogResult, such as OK, is returned.
        /// </summary>
        internal string ShowMessageBox(string message, string caption, MessageBoxButtons buttons, MessageBoxIcon icon, int default_button)
        {
            string s_result = "";
            try
            {
                this.MessageBoxEx = null;
                this.MessageBoxEx = Peltelin.Dialogs.MessageBoxEx.MessageBoxExManager.CreateMessageBox(null);
                this.MessageBoxEx.Caption = caption;
                this.MessageBoxEx.Text = message;
                this.MessageBoxEx.AddButtons(buttons);
                this.MessageBoxEx.SetDefaultButton(default_button);
                try
                {

                    object o = Enum.Parse(typeof(Peltelin.Dialogs.MessageBoxEx.MessageBoxExIcon), icon.ToString());
                    this.MessageBoxEx.Icon = (Peltelin.Dialogs.MessageBoxEx.MessageBoxExIcon)o;
                }
                catch
                {
                    this.MessageBoxEx.Icon = Peltelin.Dialogs.MessageBoxEx.MessageBoxExIcon.Information;
                }
                this.MessageBoxEx.SetApplicationObject(this);
                this.MessageBoxEx.DoLayout();

                // Get the center point of PELTELIN.XS.Main which pretty much is the
                // center of the primary form (or possibly detached - doesn't matter)
                int x, y;
                // Centers the box horizontally on the main form and places it 55 pixels below the
                // form's top. For example, a main form at (100, 200) that is 600 wide, with a box
                // 300 wide, gives x = 100 + 300 - 150 = 250 and y = 255. If either value is
                // negative, the box is centered on the primary screen instead.
                x = this.MainForm.Location.X + (this.MainForm.Width/2) - (this.MessageBoxEx.Width/2);
                // Small primary forms really need to be moved down
                y = this.MainForm.Location.Y + 55;
                // Now, handle extreme cases where form center is off screen
                if (x < 0 || y < 0)
                {
                    System.Drawing.Rectangle rectangle = System.Windows.Forms.Screen.PrimaryScreen.Bounds;
                    x = rectangle.Width/2 - (this.MessageBoxEx.Width/2);
                    y = System.Windows.Forms.Screen.PrimaryScreen.Bounds.Height/2 - (this.MessageBoxEx.Height/2);
                }
                // Now set the top left corner of MessageBoxEx
                this.MessageBoxEx.Location = new System.Drawing.Point(x, y);
                s_result = this.MessageBoxEx.Show(this.MainForm);
            }
            catch
            {
                DialogResult d_result = MessageBox.Show(message, caption, buttons, icon);
                s_result = d_result.ToString();
            }
            // Cleared after the box closes, so MessageBoxExFocus reports false when no box is
            // shown.
            this.MessageBoxEx = null;
            return s_result;
        }

        /// <summary>
        /// The as cast gives a null PrimaryForm for anything that is not a Form.
        /// </summary>
        internal void SetPrimaryForm(object form_object)
        {
            this.PrimaryForm = (form_object as Form);
        }

        /// <summary>
        /// Asks the host to own the child window by handle, which creates the handle if the form
        /// has none yet. The form is then placed horizontally centered on PrimaryForm, 18 pixels
        /// below its top, and shown. For example, PrimaryForm at x 100 with width 400 and a child
        /// 200 wide gives x = 100 + 200 - 100 = 200. Any exception is swallowed, so the child may
        /// simply not appear.
        /// </summary>
        internal void ShowChildForm(object form_object)
        {
            try
            {                              
                this.ChildForm = (form_object as Form);
                // By making it a child form to Main app (in the MicroStation process)
                SendMessage("SetAppWindowOwned:" + this.ChildForm.Handle.ToString());
                // Calculate where to put the child form...
                int x, y;
                // The center point of the PrimaryForm
                x = this.PrimaryForm.Location.X + (this.PrimaryForm.Width / 2);
                // The center point of ChildForm would be the width/2 less...
                x = x - (this.ChildForm.Width / 2);
                // A little lower so that the TitleBar does not cover distance forms
                y = this.PrimaryForm.Location.Y + 18;
                this.ChildForm.SetDesktopLocation(x, y);
                this.ChildForm.Show();
            }
            catch
            {
            }
        }
    }
}
