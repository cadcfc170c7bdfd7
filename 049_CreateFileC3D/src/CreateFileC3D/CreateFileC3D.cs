/*
 * Adds AutoCAD commands that open a file-creation dialog and then act on its button pushes. The
 * CreateFile command finds the active data shortcut folder through a registry value and an XML
 * file, and reads a county from that project's metadata. It moves that folder to the front of a
 * '|'-separated project list and hands the list and the saved choices to a modeless form.
 * Initialize hooks a static handler to the form's button event. That handler saves the form's
 * choices to user settings, copies a seed drawing to the output path, opens it, sets a coordinate
 * system and runs the form's semicolon-separated commands. The static dataShortFolder, set by
 * CreateFile, is what the handler checks the output path against. The XML classes map the shortcut
 * folders file for XmlSerializer.
 */
using System;
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.Runtime;
using CreateFileGUI;
using Civil = Autodesk.Civil.ApplicationServices;
using System.IO;
using Microsoft.Win32;
using System.Xml;
using Application = Autodesk.AutoCAD.ApplicationServices.Application;
using Exception = System.Exception;
using System.Xml.Serialization;
using System.Windows.Forms;
using System.Collections.Generic;
using System.Xml.Linq;

namespace CreateFileC3D
{
    /// <summary>
    /// Instance methods are commands. The IExtensionApplication members run at load and unload and
    /// own the event subscription. projectCounty belongs to one instance, while dataShortFolder and
    /// caddPlatform are static and shared with the static handler.
    /// </summary>
    public class CreateFileC3D : IExtensionApplication
    {
        /// <summary>
        /// County name from the last CreateFile run on this instance. It stays empty when no
        /// metadata county is found, and CreateFile then falls back to the saved activeCounty.
        /// </summary>
        private string projectCounty = string.Empty;

        /// <summary>
        /// Clears the five saved dialog choices so the next form opens without them.
        /// DSShortcutRegistryPath is left unchanged.
        /// </summary>
        [CommandMethod("CreateFileClearPrefs", CommandFlags.Modal)]
        public void CreateFileClearPrefs()
        {
            Properties.Settings.Default.activeProjectList = string.Empty;
            Properties.Settings.Default.activeDiscipline = string.Empty;
            Properties.Settings.Default.activeFileGroup = string.Empty;
            Properties.Settings.Default.activeFileType = string.Empty;
            Properties.Settings.Default.activeCounty = string.Empty;
            // Without Save, the cleared values would change only in memory for this session.
            Properties.Settings.Default.Save();
        }

        // The CommandMethod attribute can be applied to any public  member 
        // function of any public class.
        // The function should take no arguments and return nothing.
        // If the method is an intance member then the enclosing class is 
        // intantiated for each document. If the member is a static member then
        // the enclosing class is NOT intantiated.
        //
        // NOTE: CommandMethod has overloads where you can provide helpid and
        // context menu.

        [CommandMethod("CreateFile", CommandFlags.Session)]
        public void CreateFile()
        {
            // Refreshed on every run and shared with the handler. It is empty when the registry or
            // XML lookup fails, and null when the file has no current shortcut folder.
            dataShortFolder = GetDataShortcutProjectFolder();
            string projectList = Properties.Settings.Default.activeProjectList;
            if (dataShortFolder != null && dataShortFolder != string.Empty)
            {
                projectCounty = GetCountyFromProjectID(dataShortFolder + @"\_Meta_Info\projectid.xml");
                // Builds the list with the current folder first. Example with folder C:\P\A: an
                // empty list becomes 'C:\P\A|', and 'C:\P\B|' becomes 'C:\P\A|C:\P\B|'.
                if (string.IsNullOrEmpty(projectList))
                    projectList = dataShortFolder + "|";
                else
                {
                    // This is a case-insensitive substring test, so a saved entry whose text
                    // contains the folder counts as present.
                    if (projectList.IndexOf(dataShortFolder, 0, StringComparison.CurrentCultureIgnoreCase) == -1)
                    {
                        projectList = dataShortFolder + "|" + projectList;
                    }
                    else
                    {
                        // Rebuilds the list with the folder first and drops every entry that
                        // contains it. For example, 'C:\P\B|C:\P\A' becomes 'C:\P\A|C:\P\B|'.
                        string[] dirs = projectList.Split('|');
                        projectList = dataShortFolder + "|";
                        foreach (string dir in dirs)
                        {
                            if (dir.IndexOf(dataShortFolder, 0, StringComparison.CurrentCultureIgnoreCase) == -1)
                                projectList = projectList + dir + "|";
                        }
                    }
                }
            }
            // When no folder or no metadata county was found, the county saved at the last button
            // push is used instead.
            if (string.IsNullOrEmpty(projectCounty))
                projectCounty = Properties.Settings.Default.activeCounty;
            // The saved discipline, group and file type become the form's starting choices. The
            // active drawing's name is read from MdiActiveDocument, so a document must be open.
            FormCreateFile gui = new FormCreateFile(
                caddPlatform,
                projectList,
                Properties.Settings.Default.activeDiscipline,
                Properties.Settings.Default.activeFileGroup,
                Properties.Settings.Default.activeFileType,
                projectCounty,
                Application.DocumentManager.MdiActiveDocument.Name);
            // The dialog is modeless, so this command returns at once. The file work happens
            // later, in CreateFileButtonPushed, through the static event.
            Application.ShowModelessDialog(gui);
        }

        /// <summary>
        /// Returns the name of the county whose number matches the first County value in the file.
        /// It returns an empty string when the file is missing, has no County element, or when
        /// loading or the lookup throws.
        /// </summary>
        private string GetCountyFromProjectID(string ProjectIDXML)
        {
            FileInfo fi = new FileInfo(ProjectIDXML);
            if (fi.Exists)
            {
                try
                {
                    XElement xml = XElement.Load(ProjectIDXML);
                    IEnumerable<XElement> elements = xml.Elements();
                    List<string> counties = new List<string>();
                    // Descendants searches every depth, so a County element is found wherever it
                    // is nested. Only the first one is used.
                    foreach (var row in xml.Descendants("County"))
                        counties.Add(row.Value);

                    if (counties.Count > 0)
                    {
                        PELTELIN.CADD.Common.Core.CountyData cd = PELTELIN.CADD.Common.Core.Counties.GetCountyByNumber(counties[0]);
                        return cd.Name;
                    }
                    else return "";
                }
                catch (Exception)
                {
                    return "";
                }
            }
            else
                return "";
        }

        /// <summary>
        /// Subscribes the static handler once per load. Terminate removes the same delegate so it
        /// no longer fires after unload.
        /// </summary>
        void IExtensionApplication.Initialize() 
        {
            FormCreateFile.CreateFileButtonPushed += CreateFileButtonPushed;
        }
        void IExtensionApplication.Terminate() 
        {
            FormCreateFile.CreateFileButtonPushed -= CreateFileButtonPushed;
        }
        /// <summary>
        /// Platform passed to every form this class creates. This initializer fixes it at AutoCAD.
        /// </summary>
        public static CreateFileGUI.CaddPlatform caddPlatform = CaddPlatform.AutoCAD;
        /// <summary>
        /// Static so that the static handler can compare the output path with the folder found by
        /// the last CreateFile run.
        /// </summary>
        private static string dataShortFolder = string.Empty;
        /// <summary>
        /// Copies the seed over any existing output and returns true. A missing seed shows a
        /// message and returns false without copying. Errors from the copy itself propagate to the
        /// caller.
        /// </summary>
        private static bool CopyFile(string seedfilename, string outfilename)
        {
            bool bAns = false;
            FileInfo fi = new FileInfo(seedfilename);
            if (fi.Exists)
            {
                System.IO.File.Copy(seedfilename, outfilename, true);
                FileAttributes attributes = File.GetAttributes(outfilename);
                FileInfo fi0 = new FileInfo(outfilename);
                // File.Copy keeps the seed's attributes, so a read-only seed would otherwise
                // produce a read-only drawing.
                fi0.IsReadOnly = false;
                // The copy keeps the seed's write time, so it is stamped with the current time
                // here.
                fi0.LastWriteTime = DateTime.Now;
                bAns = true;
            }
            else
                System.Windows.Forms.MessageBox.Show("Template file: " + seedfilename + "\r\n Cannot be found");
            return bAns;
        }
        /// <summary>
        /// Runs when the form raises its button event, and sender must be the FormCreateFile. It
        /// saves the form's choices first, then does file work only for 'createopen'. Any exception
        /// is swallowed, and the cursor is reset in finally.
        /// </summary>
        private static void CreateFileButtonPushed(object sender, CreateFileGUI.CustomEventArgs e)
        {
            FormCreateFile fcf;
            try
            {
                System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor;
                fcf = (FormCreateFile)sender;
                // Only controls placed directly on the form are visited. Controls nested inside
                // containers are not matched by name.
                foreach (Control c in fcf.Controls)
                {
                    switch (c.Name)
                    {
                        case "comboBoxProject":
                            ComboBox cbp = (ComboBox)c;
                            string dirs = string.Empty;
                            // Joins the combo items into a '|' list, skipping any item whose text
                            // is already contained in it. Example: items A, B, A give '|A|B',
                            // which becomes 'A|B' after trimming.
                            foreach (string item in cbp.Items)
                            {
                                if (!dirs.Contains(item))
                                {
                                    dirs = dirs + "|" + item;
                                }
                            }
                            dirs = dirs.TrimStart('|');
                            Properties.Settings.Default.activeProjectList = dirs;
                            break;
                        case "comboBoxDiscipline":
                            ComboBox cbd = (ComboBox)c;
                            Properties.Settings.Default.activeDiscipline = cbd.Text;
                            break;
                        case "comboBoxFileGroup":
                            ComboBox cbf = (ComboBox)c;
                            Properties.Settings.Default.activeFileGroup = cbf.Text;
                            break;
                        case "dataGridViewFileType":
                            DataGridView dgv = (DataGridView)c;
                            // With no current row the saved file type is kept.
                            if (dgv.CurrentRow != null)
                                Properties.Settings.Default.activeFileType = (string)dgv.CurrentRow.Cells[0].Value;
                            break;
                        case "comboBoxCounty":
                            ComboBox cbc = (ComboBox)c;
                            Properties.Settings.Default.activeCounty = cbc.Text;
                            break;
                    }
                }
                // Saved before any file steps, so the choices persist even if the user declines or
                // the copy fails.
                Properties.Settings.Default.Save();
                if (fcf.buttonTypePushed == "createopen")
                {
                    // The output path and folder are compared case-insensitively as substrings.
                    // Answering No returns before any file work.
                    if (!fcf.outputFilename.ToLower().Contains((dataShortFolder ?? string.Empty).ToLower()))
                    {
                        // Ask if the user wants to proceed with project folder other than the current project shortcut
                        if (System.Windows.Forms.MessageBox.Show("Selected output project folder does not match current datashortcut project folder\r\n"
                            + "Do you want to proceed?", "Project Folder", System.Windows.Forms.MessageBoxButtons.YesNo) == System.Windows.Forms.DialogResult.No)
                            return;
                    }
                    FileInfo fi = new FileInfo(fcf.outputFilename);
                    // bExist means go ahead. It is true for a new file or a confirmed replace, and
                    // false when the target is the open drawing or the user cancels.
                    bool bExist = true;
                    if (fi.Exists)
                    {
                        // Lowercased comparison of the output path with the active document's
                        // name.
                        if (fcf.outputFilename.ToLower() == Application.DocumentManager.MdiActiveDocument.Name.ToLower())                        
                        {
                            System.Windows.Forms.MessageBox.Show("Can not overwrite current open design file");                        
                            bExist = false;
                        }
                        else
                        {
                            if (System.Windows.Forms.MessageBox.Show("File: " + fcf.outputFilename + " already exists. Would you like to replace file?", "File Exists", System.Windows.Forms.MessageBoxButtons.OKCancel) == System.Windows.Forms.DialogResult.OK)
                            {
                                bExist = true;
                            }
                            else
                            {
                                bExist = false;
                            }
                        }
                    }
                    if (bExist)
                    {
                        // The new drawing is opened only when the seed was actually copied.
                        bool bCopied = CopyFile(fcf.seedFilename, fcf.outputFilename);
                        if (bCopied)
                        {
                            // Opens the drawing read-write. CivilApplication.ActiveDocument, read
                            // next, is taken to be this newly opened drawing.
                            Document doc = Application.DocumentManager.Open(fcf.outputFilename, false);
                            Civil.CivilDocument civildoc = Civil.CivilApplication.ActiveDocument;
                            // Actions to perform on new drawing
                            using (doc.LockDocument())
                            {
                                // Set Coordinate system if specified                                
                                try
                                {
                                    // The combo text is matched by its last two letters, ignoring
                                    // case. For example, text ending in 'EF' selects the second
                                    // code. Any other ending leaves the drawing's code unchanged.
                                    // A failure to set the code shows a message, but the commands
                                    // below still run.
                                    string coordinateSystem = fcf.comboBoxCoordinateSystem.Text;
                                    if (coordinateSystem.ToLower().EndsWith("nf", StringComparison.OrdinalIgnoreCase))
                                    {
                                        civildoc.Settings.DrawingSettings.UnitZoneSettings.CoordinateSystemCode = "NSRS11.FL-NF";
                                    }
                                    else if (coordinateSystem.EndsWith("ef", StringComparison.OrdinalIgnoreCase))
                                    {
                                        civildoc.Settings.DrawingSettings.UnitZoneSettings.CoordinateSystemCode = "NSRS11.FL-EF";
                                    }
                                    else if (coordinateSystem.EndsWith("wf", StringComparison.OrdinalIgnoreCase))
                                    {
                                        civildoc.Settings.DrawingSettings.UnitZoneSettings.CoordinateSystemCode = "NSRS11.FL-WF";
                                    }
                                }
                                catch
                                {
                                    System.Windows.Forms.MessageBox.Show("Error, could not set coordinate system to: " + fcf.comboBoxCoordinateSystem.Text);
                                }
                                // End Set Coordinate system if specified

                                string actions = fcf.textBoxAction.Text;
                                // Each ';'-separated piece is sent to the editor. Empty pieces,
                                // such as one after a trailing ';', are skipped, as are the two
                                // plot scale strings, ignoring case. Example: 'zoom e;plotscale
                                // set;' runs only 'zoom e'.
                                string[] commands = actions.Split(';');
                                if (commands.Length >= 1)
                                {
                                    foreach (string command in commands)
                                    {
                                        string cmd = command.ToLower();
                                        if (cmd.ToLower() == "mdl l plotscale" || cmd.ToLower() == "plotscale set")
                                            continue;
                                        if (!string.IsNullOrEmpty(command))
                                        {
                                            try
                                            {
                                                // Commands go to MdiActiveDocument rather than doc.
                                                // A failing command is ignored so that the remaining
                                                // commands still run.
                                                Application.DocumentManager.MdiActiveDocument.Editor.Command(command);
                                            }
                                            catch
                                            {
                                                // Eat the exception, still get the coordinate system set
                                            }
                                        }
                                    }
                                }
                            }
                            // Save sequence number
                            fcf.IncrementSequenceNumber();
                        }
                    }
                }
                else if (fcf.buttonTypePushed == "close")
                {
                    // Nothing for now
                }
            }
            catch (Exception)
            {

            }
            finally
            {
                // Restores the cursor on every path, including the early return and swallowed
                // exceptions.
                System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default;
            }
        }

        /// <summary>
        /// Reads the roaming root folder from the registry key named in settings, then loads
        /// ShortcutFolders.xml under it and returns the current shortcut folder. Any exception in
        /// this chain gives an empty string, including a missing key or a null result from Read. A
        /// file with no current entry gives null.
        /// </summary>
        private static string GetDataShortcutProjectFolder()
        {
            try
            {
                WorkingFolders workingFolders = new WorkingFolders();
                string _registryPath = Properties.Settings.Default.DSShortcutRegistryPath;
                string roamingPath = "";
                Microsoft.Win32.RegistryKey rkActive = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(_registryPath);

                roamingPath = (string)rkActive.GetValue("RoamableRootFolder");

                // Plain concatenation, so the stored root folder must end with a path separator.
                workingFolders = WorkingFolders.Read(roamingPath + @"Project Management\ShortcutFolders.xml");
                return workingFolders.GetActiveProject();
            }
            catch
            {
                return string.Empty;
            }
        }    
    }

    /// <summary>
    /// Root of the shortcut folders XML. Each WorkingFolder child element becomes one element of
    /// the array.
    /// </summary>
    [System.Xml.Serialization.XmlRoot(Namespace = "", IsNullable = false)]
    [System.Xml.Serialization.XmlTypeAttribute(AnonymousType = true)]
    public class WorkingFolders
    {

        private WorkingFoldersWorkingFolder[] workingFolderField;

        [System.Xml.Serialization.XmlElementAttribute("WorkingFolder")]
        public WorkingFoldersWorkingFolder[] WorkingFolder
        {
            get
            {
                return this.workingFolderField;
            }
            set
            {
                this.workingFolderField = value;
            }
        }
        /// <summary>
        /// Deserializes the file. On any error it shows a message, using the inner exception's text
        /// when there is one, and returns null. The inner try in finally absorbs the case where the
        /// stream never opened and fs is still null.
        /// </summary>
        public static WorkingFolders Read(string fname)
        {
            XmlSerializer s = null;
            FileStream fs = null;
            try
            {
                s = new XmlSerializer(typeof(WorkingFolders));
                fs = new FileStream(fname, FileMode.Open, FileAccess.Read);
                return (WorkingFolders)s.Deserialize(fs);

            }
            catch (Exception exc)
            {
                MessageBox.Show("Error in ProjectId Read routine\r\n File: " + fname + "\r\n" + (exc.InnerException ?? exc).Message.ToString(), "Error");
            }
            finally
            {
                try
                {
                    fs.Close();
                }
                catch
                {                    
                }
            }
            return null;
        }

        /// <summary>
        /// Returns the path of the first shortcut folder whose current is -1, taken from the first
        /// working folder whose current is -1 and that holds such a shortcut; it returns null when
        /// none exists. Example: working folders with current 0 and -1, where the second holds
        /// shortcuts with 0 and -1, give the second shortcut's path.
        /// </summary>
        public string GetActiveProject()
        {
            foreach (WorkingFoldersWorkingFolder wf in workingFolderField)
            {
                if (wf.current == -1)
                {
                   foreach (WorkingFoldersWorkingFolderShortcutFolder sc in wf.ShortcutFolder)
                    {
                        if (sc.current == -1)
                            return sc.path;
                    }
                }
            }
            return null;
        }
    }

    /// <summary>
    /// One WorkingFolder element, with its path and current flag as attributes and its
    /// ShortcutFolder children as an array.
    /// </summary>
    [System.Xml.Serialization.XmlTypeAttribute(AnonymousType = true)]
    public class WorkingFoldersWorkingFolder
    {

        private WorkingFoldersWorkingFolderShortcutFolder[] shortcutFolderField;

        private string pathField;

        /// <summary>
        /// Signed, so it can hold the -1 value that GetActiveProject looks for.
        /// </summary>
        private sbyte currentField;

        [System.Xml.Serialization.XmlElementAttribute("ShortcutFolder")]
        public WorkingFoldersWorkingFolderShortcutFolder[] ShortcutFolder
        {
            get
            {
                return this.shortcutFolderField;
            }
            set
            {
                this.shortcutFolderField = value;
            }
        }

        [System.Xml.Serialization.XmlAttributeAttribute()]
        public string path
        {
            get
            {
                return this.pathField;
            }
            set
            {
                this.pathField = value;
            }
        }

        [System.Xml.Serialization.XmlAttributeAttribute()]
        public sbyte current
        {
            get
            {
                return this.currentField;
            }
            set
            {
                this.currentField = value;
            }
        }
    }

    /// <summary>
    /// One ShortcutFolder element. GetActiveProject uses only path and current, while desc and uuid
    /// are read but unused here.
    /// </summary>
    [System.Xml.Serialization.XmlTypeAttribute(AnonymousType = true)]
    public class WorkingFoldersWorkingFolderShortcutFolder
    {

        private string pathField;

        private string descField;

        private sbyte currentField;

        private string uuidField;

        [System.Xml.Serialization.XmlAttributeAttribute()]
        public string path
        {
            get
            {
                return this.pathField;
            }
            set
            {
                this.pathField = value;
            }
        }

        [System.Xml.Serialization.XmlAttributeAttribute()]
        public string desc
        {
            get
            {
                return this.descField;
            }
            set
            {
                this.descField = value;
            }
        }

        [System.Xml.Serialization.XmlAttributeAttribute()]
        public sbyte current
        {
            get
            {
                return this.currentField;
            }
            set
            {
                this.currentField = value;
            }
        }

        [System.Xml.Serialization.XmlAttributeAttribute()]
        public string uuid
        {
            get
            {
                return this.uuidField;
            }
            set
            {
                this.uuidField = value;
            }
        }
    }
}
