/*
 * A MicroStation add-in whose keyin opens a create-file dialog and whose button handler turns the
 * dialog's choices into a new design file. The keyin fills the dialog from saved settings, a
 * standards XML path and a seed folder, attaches it to the add-in instance and shows it modally
 * while qcinspector is stopped. Each button press saves the chosen project list, discipline, file
 * group, file type and county, then dispatches on the button type. "create" copies the seed and
 * assigns a coordinate system by keyin. "createopen" copies the seed with workset info from a
 * project .dgnws, or creates it through COM, then sets properties, runs the listed actions and
 * writes a coordinate system to every model. "close" restarts qcinspector.
 */
using System;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using System.Reflection;

using Microsoft.Win32; 

using Bentley.DgnPlatformNET;
using Bentley.DgnPlatformNET.Elements;  
using Bentley.DgnPlatformNET.DgnEC;
using Bentley.GeometryNET;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Schema;
using Bentley.MstnPlatformNET;
using Bentley.Interop.MicroStationDGN;
using static Bentley.MstnPlatformNET.InteropServices.Utilities;




using CreateFileGUI;

namespace CreateFileORD
{
    [AddIn(MdlTaskID = "CreateFileORD") ]
    internal sealed class Program : AddIn
    {
        /// <summary>
        /// Set by the constructor and returned by Instance; the keyin passes it to the dialog so
        /// the form is attached to this add-in.
        /// </summary>
        public static Program Addin;
        /// <summary>
        /// Gets the running instance of the add-in
        /// </summary> 
        internal static Program Instance
        {
            get { return Addin; }
        }
 
        /// <summary>
        /// Storing this in Addin is what makes Instance non-null once the add-in has been
        /// constructed.
        /// </summary>
        private Program(System.IntPtr mdlDesc) : base(mdlDesc)
        {
            Addin = this;
        }

        /// <summary>
        ///  Registers the reload and unload handlers
        /// </summary>
        protected override int Run(string[] commandLine)
        {
            // Both handlers are empty, so subscribing them has no effect beyond registration.
            base.ReloadEvent += new AddIn.ReloadEventHandler(CreateFileORD_ReloadEvent);
            base.UnloadedEvent += new AddIn.UnloadedEventHandler(CreateFileORD_UnloadedEvent);

            return 0;
        }

        private void CreateFileORD_ReloadEvent(AddIn sender, AddIn.ReloadEventArgs eventArgs)
        {
        }

        private void CreateFileORD_UnloadedEvent(AddIn sender, AddIn.UnloadedEventArgs eventArgs)
        {
        }

        protected override void OnUnloading(UnloadingEventArgs eventArgs)
        {
            base.OnUnloading(eventArgs);
        }

        #region private members
        private static System.Resources.ResourceManager resourceManager
        {
            get
            {
                return Properties.Resources.ResourceManager;
            }
        }
        #endregion
    }

    /// <summary>
    /// Methods taking a single unparsed string are keyin entry points; the remaining members
    /// support the dialog's button handler.
    /// </summary>
    class KeyinCommands
    {
        /// <summary>
        /// Passed unchanged into every FormCreateFile built by CommandKeyin.
        /// </summary>
        public static CaddPlatform caddPlatform = CaddPlatform.eMicroStation;

        /// <summary>
        /// Builds the dialog's inputs in order: the active file name, the standards file path and
        /// the seed folder, then the saved selections from settings.
        /// </summary>
        public static void CommandKeyin(string unparsed)
        {
            string activeFile = GetPWCorrectedFilename();
            string standardsFile = System.Reflection.Assembly.GetExecutingAssembly().Location;
            string seedpath = string.Empty;

            // The DLL path is lowercased, the relative DLL location is cut off and the standards
            // file is appended, e.g. c:\x\apps\createfile\createfileord.dll becomes
            // c:\x\standardsData\CADDStandards.xml; if the path does not end that way nothing is
            // removed and the suffix is appended to the whole lowercased path.
            standardsFile = standardsFile.ToLower().Replace(@"apps\createfile\createfileord.dll", string.Empty) + @"standardsData\CADDStandards.xml";
            // PELTELIN_STANDARDSDATA overrides the derived path only when the file it points at
            // exists; otherwise the DLL-relative default stays in effect.
            if (ConfigurationManager.IsVariableDefined("PELTELIN_STANDARDSDATA"))
            {
                string envStandardsfile = ConfigurationManager.GetVariable("PELTELIN_STANDARDSDATA") + @"\CADDStandards.xml"; ;
                if (File.Exists(envStandardsfile))
                {
                    standardsFile = envStandardsfile;
                }
            }
            // MS_SEEDFILES is used only when it names an existing directory; otherwise the dialog
            // gets an empty seed path.
            if (ConfigurationManager.IsVariableDefined("MS_SEEDFILES"))
            {
                string msseedpath = ConfigurationManager.GetVariable("MS_SEEDFILES");
                if (Directory.Exists(msseedpath))
                {
                    seedpath = msseedpath;
                }
            }
            //Using the engineering properties settings from the add in to populate the Create file Engineering properties
            FormCreateFile formCreateFile = new FormCreateFile(caddPlatform, Properties.Settings.Default.activeProjectList, Properties.Settings.Default.activeDiscipline, Properties.Settings.Default.activeFileGroup, Properties.Settings.Default.activeFileType, Properties.Settings.Default.activeCounty, activeFile, standardsFile, seedpath);
            // The button event is static on FormCreateFile, so the flag limits subscription to the
            // first keyin; without it each keyin would add another handler and one press would run
            // the handler several times.
            if (initialRun)
            {
                FormCreateFile.CreateFileButtonPushed += new System.EventHandler<CustomEventArgs>(CreateFileButtonPushed);
                initialRun = false;
            }

            formCreateFile.AttachAsTopLevelForm(Program.Instance, true);
            // qcinspector is stopped while the dialog is open; the "close" branch of the button
            // handler starts it again.
            if (AddIn.IsAddInLoaded("qcinspector")) ComApp.CadInputQueue.SendCommand("qcinspector qcstop", false);
            // Modal, so the keyin returns only after the dialog closes; button presses reach
            // CreateFileButtonPushed while it is open.
            formCreateFile.ShowDialog();
        }

        public static string GetPWCorrectedFilename()
        {
            string activeFile = ComApp.ActiveWorkspace.ConfigurationVariableValue("_DgnFile", false);
            // _PELTELINFile takes precedence over _DgnFile when it can be read; any exception
            // keeps the _DgnFile value.
            try
            {
                activeFile = ComApp.ActiveWorkspace.ConfigurationVariableValue("_PELTELINFile", false);
            }
            catch
            {

            }

            return activeFile;
        }

        /// <summary>
        /// Blanks the five saved selections and saves them, so the next dialog opens with no
        /// project list or selections.
        /// </summary>
        public static void ClearSettings(string unparsed)
        {
            Properties.Settings.Default.activeProjectList = string.Empty;
            Properties.Settings.Default.activeDiscipline = string.Empty;
            Properties.Settings.Default.activeFileGroup = string.Empty;
            Properties.Settings.Default.activeFileType = string.Empty;
            Properties.Settings.Default.activeCounty = string.Empty;
            Properties.Settings.Default.Save();
        }

        /// <summary>
        /// Returns the text before the separator that precedes "_meta_info", e.g.
        /// c:\p\proj\_meta_info\a gives c:\p\proj; not found, or found at index 0, gives an empty
        /// string.
        /// </summary>
        private static string GetProjectPath(string filename)
        {
            int pos1 = filename.IndexOf("_meta_info");
            if (pos1 > 0)
            {
                return filename.Substring(0, pos1 - 1);
            }
            
            return string.Empty;
        }

        private static bool initialRun = true;
        /// <summary>
        /// Holds the project combo text from the most recent button press.
        /// </summary>
        private static string selectedProject = string.Empty;

        /// <summary>
        /// The sender is the dialog; settings are written from its controls before the button type
        /// is checked, so even "close" saves the current selections.
        /// </summary>
        private static void CreateFileButtonPushed(object sender, CustomEventArgs e)
        {
            FormCreateFile localFormCreateFile = (FormCreateFile)sender;
            string sheetdesc = string.Empty;
            string author = ConfigurationManager.GetVariable("CONNECTUSER_NAME");
            string company = ConfigurationManager.GetVariable("CONNECTUSER_ORGANIZATION");
            // Only the form's direct child controls are visited and matched by name.
            foreach (System.Windows.Forms.Control ctrl in localFormCreateFile.Controls)
            {
                switch (ctrl.Name)
                {
                    case "comboBoxProject":
                        ComboBox cbo = (ComboBox)ctrl;
                        selectedProject = cbo.Text;
                        string projectlist = string.Empty;
                        foreach (string item in cbo.Items)
                        {
                            // Items are joined with a leading bar that is trimmed next, e.g. A and
                            // B give "|A|B" then "A|B"; no items give an empty string.
                            projectlist += "|" + item;
                        }
                        projectlist = projectlist.TrimStart(new char[] { '|' });
                        Properties.Settings.Default.activeProjectList = projectlist;
                        break;
                    case "comboBoxDiscipline":
                        ComboBox cbo1 = (ComboBox)ctrl;
                        Properties.Settings.Default.activeDiscipline = cbo1.Text;
                        break;
                    case "comboBoxFileGroup":
                        ComboBox cbo2 = (ComboBox)ctrl;
                        Properties.Settings.Default.activeFileGroup = cbo2.Text;
                        break;
                    case "dataGridViewFileType":
                        DataGridView dg1 = (DataGridView)ctrl;
                        // The file type is in column 0 and the sheet description in column 1.
                        // With no current row the saved file type is kept.
                        if (dg1.CurrentRow != null)
                        {
                            Properties.Settings.Default.activeFileType = (string)dg1.CurrentRow.Cells[0].Value;
                            // sheetdesc stays empty when no row is current and is later used as
                            // the file title and in actions.
                            sheetdesc = (string)dg1.CurrentRow.Cells[1].Value;
                        }
                        break;
                    case "comboBoxCounty":
                        ComboBox cbo3 = (ComboBox)ctrl;
                        Properties.Settings.Default.activeCounty = cbo3.Text;
                        break;
                    default:
                        break;
                }

            }
            // One save after the loop persists all the values gathered above.
            Properties.Settings.Default.Save();
            
            if (localFormCreateFile.buttonTypePushed == "create")
            {
                FileInfo tf = new FileInfo(localFormCreateFile.outputFilename);
                bool overwriteFile = true;
                if (tf.Exists)
                {
                    // Paths are compared case-insensitively so the open design file cannot be
                    // replaced under a different casing.
                    if (localFormCreateFile.outputFilename.ToLower() == ComApp.ActiveDesignFile.FullName.ToLower())
                    {
                        MessageBox.Show("Can not overwrite current open design file");
                        overwriteFile = false;
                    }
                    else
                    {
                        if (MessageBox.Show("File: " + localFormCreateFile.outputFilename + " already exists. Would you like to replace file?", "File Exists", MessageBoxButtons.OKCancel) == DialogResult.OK)
                        {
                            overwriteFile = true;
                        }
                        else
                        {
                            overwriteFile = false;
                        }
                    }
                }
                if (overwriteFile)
                {
                    bool status = false;
                    // CopyFile reports a missing seed itself and returns false, in which case no
                    // file is opened and the sequence number is not advanced.
                    status = CopyFile(localFormCreateFile.seedFilename, localFormCreateFile.outputFilename);
                    if (status)
                    {
                        Session.Instance.NewDesignFile(localFormCreateFile.outputFilename);
                        DgnFile dgnfile = Session.Instance.GetActiveDgnFile();
                        string cs = localFormCreateFile.comboBoxCoordinateSystem.Text;
                        // The coordinate system combo text is appended to the keyin as the name to
                        // assign.
                        ComApp.CadInputQueue.SendCommand("geocoordinate assign " + cs, false);
                        // The sequence number advances only after a successful copy.
                        localFormCreateFile.IncrementSequenceNumber();
                    }
                }
            }
            else if (localFormCreateFile.buttonTypePushed == "createopen")
            {
                FileInfo tf = new FileInfo(localFormCreateFile.outputFilename);
                bool overwriteFile = true;
                if (tf.Exists)
                {
                    if (localFormCreateFile.outputFilename.ToLower() == ComApp.ActiveDesignFile.FullName.ToLower())
                    {
                        MessageBox.Show("Can not overwrite current open design file");
                        overwriteFile = false;
                    }
                    else
                    {
                        if (MessageBox.Show("File: " + localFormCreateFile.outputFilename + " already exists. Would you like to replace file?", "File Exists", MessageBoxButtons.OKCancel) == DialogResult.OK)
                        {
                            overwriteFile = true;
                        }
                        else
                        {
                            overwriteFile = false;
                        }
                    }
                }

                if (overwriteFile)
                {
                    // The project text is split at its last backslash into a parent path and a
                    // folder name, e.g. C:\Work\ProjA gives C:\Work and ProjA, and the workset
                    // file C:\Work\ProjA.dgnws. Without a backslash no workset is tried.
                    string projectwsfolder = localFormCreateFile.comboBoxProject.Text;
                    int slashpos = projectwsfolder.LastIndexOf('\\');
                    bool usingWorkset = false;
                    if (slashpos >= 0)
                    {
                        string projectpath = localFormCreateFile.comboBoxProject.Text.Substring(0, slashpos);
                        projectwsfolder = projectwsfolder.Replace(projectpath, string.Empty).Replace("\\", string.Empty);
                        // False when the .dgnws or the seed is missing, which sends control to the
                        // COM create branch.
                        usingWorkset = CreateWorksetFile(localFormCreateFile.seedFilename, localFormCreateFile.outputFilename, projectpath + "\\" + projectwsfolder + ".dgnws");
                    }
                    if (usingWorkset)
                    {

                        // CreateWorksetFile has already copied the seed to the output, so the file
                        // is only opened here.
                        DesignFile df = ComApp.OpenDesignFile(localFormCreateFile.outputFilename, false, Bentley.Interop.MicroStationDGN.MsdV7Action.AskUser);
                        df.Title = sheetdesc;
                        df.Author = author;
                        df.Company = company;
                        
                    }
                    else
                    {
                        DesignFile df = ComApp.CreateDesignFile(localFormCreateFile.seedFilename, localFormCreateFile.outputFilename, true);
                        df.Title = sheetdesc;
                        df.Author = author;
                        df.Company = company;
                    }
                    // Advanced on both branches, whether or not a workset was used.
                    localFormCreateFile.IncrementSequenceNumber();
                    string actions = localFormCreateFile.textBoxAction.Text;
                    // Split returns at least one entry, so an empty action box yields one empty
                    // entry, which the empty check below skips.
                    string[] actionlist = actions.Split(';');
                    if (actionlist.Length > 0)
                    {
                        foreach (string action in actionlist)
                        {
                            // Matching is on the lowercased action and exact, so an entry with
                            // extra spaces is not skipped.
                            string caction = action.ToLower();
                            //adding this check for older seed files that still have Plot scale change command
                            if (caction.ToLower() == "mdl l plotscale" || caction.ToLower() == "plotscale set")
                            {
                                continue;
                            }
                            if (!string.IsNullOrEmpty(action))
                            {
                                try
                                {
                                    string actioncommand = action;
                                    // The placeholder is removed and the quoted description
                                    // appended, e.g. "Print {SheetDescription}" with "Plan"
                                    // becomes print  "Plan"; the whole command is lowercased in
                                    // this case only.
                                    if (action.ToLower().Contains("{sheetdescription}"))
                                    {
                                        actioncommand = actioncommand.ToLower().Replace("{sheetdescription}", string.Empty);
                                        actioncommand = actioncommand + " \"" + sheetdesc + "\"";
                                    }
                                    // Exceptions from one command are swallowed so the remaining
                                    // actions still run.
                                    ComApp.CadInputQueue.SendCommand(actioncommand, false);
                                }
                                catch
                                {

                                }
                            }
                        }
                    }
                        // A GCS is built from the combo text for each model in the active design
                        // file and written to that model.
                        foreach (ModelReference modelRef in ComApp.ActiveDesignFile.Models)
                        {
                           //get GCS from Name selected
                           GeographicCoordinateSystem GCSSystem = ComApp.CreateGCSFromKeyName(localFormCreateFile.comboBoxCoordinateSystem.Text);
                           modelRef.WriteGCS(GCSSystem, true, false);
                   }
                }

            }
            else if (localFormCreateFile.buttonTypePushed == "close")
            {
                // Restarts the qcinspector that CommandKeyin stopped before showing the dialog.
                if (AddIn.IsAddInLoaded("qcinspector")) ComApp.CadInputQueue.SendCommand("qcinspector qcstart", false);
            }
        }

        public static string GetWorksetPath()
        {
            return string.Empty;
        }

        /// <summary>
        /// True whenever both the workset file and the seed exist, even if the workset holds no
        /// workset info, in which case the output is a plain copy of the seed. Otherwise false and
        /// nothing is copied.
        /// </summary>
        public static bool CreateWorksetFile(string seedFilename,string outputFilename, string worksetFilename)
        {
            if (File.Exists(worksetFilename))
            {
                if (File.Exists(seedFilename))
                {
                    // Overwrites an existing output; the caller has already asked the user or
                    // refused for the open file.
                    File.Copy(seedFilename, outputFilename, true);
                    FileAttributes attributes = File.GetAttributes(outputFilename);
                    FileInfo fi = new FileInfo(outputFilename);
                    // A copy of a read-only seed keeps the attribute, so it is cleared before the
                    // output is opened read-write below.
                    fi.IsReadOnly = false;

                    // The workset file is opened read-only as the source of the workset info.
                    DgnDocument wsDoc = DgnDocument.CreateForLocalFile(worksetFilename);
                    DgnFileOpenMode mode = DgnFileOpenMode.ReadOnly;
                    DgnFileOwner ownr = DgnFile.Create(wsDoc, mode);

                    StatusInt retInt = (StatusInt)(-1);
                    ownr.DgnFile.LoadDgnFile(out retInt);
                    DgnFile srcFile = ownr.DgnFile;

                    if (DgnWorkSetInfo.ExistsOnDgnFile(srcFile))
                    {
                        DgnWorkSetInfo wsInfo = DgnWorkSetInfo.ExtractFromDgnFile(srcFile);

                        DgnDocument outDoc = DgnDocument.CreateForLocalFile(outputFilename);
                        DgnFileOpenMode outMode = DgnFileOpenMode.ReadWrite;
                        DgnFileOwner outOwnr = DgnFile.Create(outDoc, outMode);

                        retInt = (StatusInt)(-1);
                        outOwnr.DgnFile.LoadDgnFile(out retInt);
                        DgnFile outFile = outOwnr.DgnFile;

                        // The extracted info is written into the output file opened read-write.
                        WorkSetStatus wsStatus = wsInfo.Write(outFile);
                        // The full save flag is set and the changes are saved before Release so
                        // the workset info written into the output is persisted.
                        outFile.SetFullSaveFlag();
                        outFile.ProcessChanges(DgnSaveReason.ApplInitiated);
                        outFile.Release();
                    }
                    // The source is released whether or not workset info was found.
                    srcFile.Release();
                    return true;
                }
                
                return false;

        }
        else
            {
                return false;
        }
            
        }

        /// <summary>
        /// Returns true only when the seed exists; otherwise it shows a message and leaves the
        /// output untouched.
        /// </summary>
        private static bool CopyFile(string seedfilename, string outfilename)
        {
            bool copystatus = false;
            FileInfo sf = new FileInfo(seedfilename);
            if (sf.Exists)
            {
                File.Copy(seedfilename, outfilename, true);
                FileAttributes attributes = File.GetAttributes(outfilename);
                FileInfo fi = new FileInfo(outfilename);
                // Cleared so a copy of a read-only seed can be opened for editing, and the write
                // time is set to now so the file shows as freshly created.
                fi.IsReadOnly = false;
                fi.LastWriteTime = System.DateTime.Now;
                copystatus = true;
            }
            else
            {
                MessageBox.Show("Seed file: " + seedfilename + "\r\n Cannot be found");
            }
            return copystatus;
        }

    }
}
