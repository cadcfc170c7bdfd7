/*
 * Provides the signs toolbox settings panel inside AutoCAD, where the user picks a custom guide
 * file, block folders and a post block library, opens related documents and logs, and checks that
 * the blocks named in the signs XML exist in the library drawings. The constructor builds and
 * themes the controls. The button handlers either write the chosen path into a text box or user
 * setting, or ask the shared appSettings and the toolbox assembly to refresh. The validation
 * handler reads the XML up to three times, opening library drawings as side databases into one
 * shared list. Each later read looks blocks up in that list. It writes a text report to the log
 * folder, opens it, and disposes every database it opened.
 */
namespace APP.PeltelinSigns.Forms
{
    using System;
    using System.Collections.Generic;
    using System.Linq;
    using System.IO;
    using System.Text;
    using System.Windows;
    using System.Windows.Media;
    using System.Windows.Shapes;
    using System.Windows.Forms;
    using System.Windows.Controls;

    using Autodesk.AutoCAD.DatabaseServices;
    using Autodesk.AutoCAD.ApplicationServices;
    using System.Xml;
    using System.Diagnostics;
    using Common;

    public partial class ToolboxSettings : System.Windows.Controls.UserControl
    {
        /// <summary>
        /// InitializeComponent must run before InitializeUI, because InitializeUI sets the
        /// visibility of named controls that InitializeComponent creates from the XAML.
        /// </summary>
        public ToolboxSettings()
        {
            this.InitializeComponent();
            this.InitializeUI();
            this.Loaded += new RoutedEventHandler(this.Form_Loaded);
        }

        private void Form_Loaded(object sender, RoutedEventArgs e)
        {
        }

        /// <summary>
        /// Applies the shared theme, then hides the alignment, station precision, zoom view and
        /// tooltip controls. It shows the C3D file-location group and collapses the ORD group, so
        /// only the AutoCAD path settings stay visible.
        /// </summary>
        private void InitializeUI()
        {
            // controls that are not exposed on advanced ribbon tab
            SignsCommon.UserControlUtility.SetTheme(this);
            this.labelAlignment.Visibility = Visibility.Collapsed;
            this.cboAlignment.Visibility = Visibility.Collapsed;
            this.labelStationPrecision.Visibility = Visibility.Collapsed;
            this.cboStationPrecision.Visibility = Visibility.Collapsed;
            this.labelZoomView.Visibility = Visibility.Collapsed;
            this.cboZoomView.Visibility = Visibility.Collapsed;
            this.C3DFileLocations.Visibility = Visibility.Visible;
            this.ORDFileLocations.Visibility = Visibility.Collapsed;
            this.borderShowToolTips.Visibility = Visibility.Collapsed;
        }

        /// <summary>
        /// Folder that holds the log files; btnValidateBlocks_Click writes its Blocks.txt report
        /// here.
        /// </summary>
        private string SignsAppLogFileSpec { get { return LogUtility.SignsAppLogFileSpec; } }

        private string CellsLogFileName { get { return "Cells.txt"; } }
        /// <summary>
        /// These three paths are read from the shared appSettings on every access, so they follow
        /// any later change to those settings.
        /// </summary>
        private string PeltelinSignsXmlDocPath { get { return PeltelinSigns.appSettings.peltelinXmlDoc.PeltelinSignsXmlDocPath; } }
        private string DocFolder { get { return PeltelinSigns.appSettings.DocFolder; } }
        private string DefaultsPath { get {return PeltelinSigns.appSettings.DefaultsPath;    } }

        /// <summary>
        /// Lets the user pick one file as the custom guide. Cancelling returns before the text box
        /// changes.
        /// </summary>
        private void btnCustom_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                OpenFileDialog ofd = new OpenFileDialog();
                ofd.Multiselect = false;
                if (ofd.ShowDialog() != DialogResult.OK) { return; }
               // If the name differs from the current text, setting Text raises
               // tbCustom_TextChanged, which refreshes panel definitions in appSettings and the
               // toolbox assembly. The explicit refresh below still runs when the same file is
               // picked again and no change event fires.
               tbCustom.Text = ofd.FileName;
                PeltelinSigns.appSettings.RefreshPanelDefs();
            }
            catch (Exception ex) { LogUtility.LogEx(ex); }
        }

        /// <summary>
        /// Stores the chosen folder in the userBrowse user setting instead of a text box.
        /// Cancelling leaves the setting unchanged.
        /// </summary>
        private void btnBrowseFolder_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                FolderBrowserDialog fbd = new FolderBrowserDialog();
                fbd.RootFolder = System.Environment.SpecialFolder.MyComputer;
                if (fbd.ShowDialog() != DialogResult.OK) { return; }
                string selectedPath = fbd.SelectedPath;
                // Ensures a trailing backslash so later code can append a file name directly, e.g.
                // "C:\Libs" becomes "C:\Libs\" while "C:\Libs\" is kept as is.
                if (selectedPath.Length > 0 && selectedPath[selectedPath.Length - 1] != '\\'){ selectedPath += "\\";}
                Dralelin.Properties.Settings.Default.userBrowse = selectedPath;
            }
            catch (Exception ex) { LogUtility.LogEx(ex); }
        }

        /// <summary>
        /// Picks the post block library and stores its path relative to the organization workspace
        /// path in tbPostBlockLib. On any failed check it calls ShowPanelPostCellPathError and
        /// leaves the text box unchanged.
        /// </summary>
        private void btnPostBlockLib_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                OpenFileDialog ofd = new OpenFileDialog();
                ofd.Multiselect = false;

                string path = OrganizationUtility.PELTELINWorkspacePath();
                // The panel block folder text ends in a backslash, so GetDirectoryName returns
                // that folder itself. For example, "C:\WS\" + "blocks\" starts the dialog in
                // "C:\WS\blocks".
                if (tbPanelBlockFolder.Text.Trim().Length > 0) //if exists set init to location
                { ofd.InitialDirectory = System.IO.Path.GetDirectoryName(path + tbPanelBlockFolder.Text); }
                if (ofd.ShowDialog() != DialogResult.OK) { return; }

                string fullpath = ofd.FileName;

                // Contains matches ".cel" anywhere in the full path and is case-sensitive, so a
                // name such as "Posts.CEL" is rejected here.
                if (!ofd.FileName.Contains(".cel"))
                {
                    ShowPanelPostCellPathError(ofd.FileName + " does not appear to be a cel library.", labelPostBlockLib, tbPostBlockLib);
                    return;
                }
                else if ((fullpath.Length - path.Length) < 1)
                {
                    ShowPanelPostCellPathError(ofd.FileName + " was not found in " + path, labelPostBlockLib, tbPostBlockLib);
                    return;
                }
                else
                {
                    // The expression reduces to Substring(path.Length), which keeps only the part
                    // after the workspace prefix. For example, path "C:\WS\" (6 chars) and file
                    // "C:\WS\lib\posts.cel" (19 chars) give Substring(6) = "lib\posts.cel".
                    string subPath = fullpath.Substring(fullpath.Length - (fullpath.Length - path.Length));
                    // The prefix is cut by length alone, so this existence check on the rebuilt
                    // full path is what rejects a file picked outside the workspace.
                    if (!File.Exists(path + subPath))
                    {
                        ShowPanelPostCellPathError(path + subPath + " was not found in " + path, labelPostBlockLib, tbPostBlockLib);
                        return;
                    }
                    tbPostBlockLib.Text = subPath;
                }
            }
            catch (Exception ex) { LogUtility.LogEx(ex); }
        }

        /// <summary>
        /// Lets the user pick the panel block folder, starting from the folder currently in the
        /// text box. The result gets the same trailing-backslash rule as btnBrowseFolder_Click.
        /// </summary>
        private void btnPanelBlockFolder_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                FolderBrowserDialog fbd = new FolderBrowserDialog();
                fbd.RootFolder = System.Environment.SpecialFolder.MyComputer;

                Common.OrganizationUtility.PELTELINOrganization();
                fbd.SelectedPath  = tbPanelBlockFolder.Text;
                if (fbd.ShowDialog() != DialogResult.OK) { return; }
                string selectedPath = fbd.SelectedPath;
                if (selectedPath.Length > 0 && selectedPath[selectedPath.Length - 1] != '\\') { selectedPath += "\\"; }
                tbPanelBlockFolder.Text = selectedPath;
            }
            catch (Exception ex) { LogUtility.LogEx(ex); }
        }

        /// <summary>
        /// Shows the message, then highlights the label's foreground colour and the text box border
        /// colour through these WPF property paths so the user can see which field failed.
        /// </summary>
        private void ShowPanelPostCellPathError(string errormessage,FrameworkElement feLabel,FrameworkElement feTextBox)
        {
            Active.InfoMessage(errormessage);
            ToolboxCommon.HighlightStep(feLabel, "Foreground.Color", false);
            ToolboxCommon.HighlightStep(feTextBox, "(Border.BorderBrush).(SolidColorBrush.Color)", false);
        }

        /// <summary>
        /// Any change of sort option re-sorts the assemblies immediately; the selected value is not
        /// read here.
        /// </summary>
        private void cbSorting_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            PeltelinSigns.SortAssemblies();
        }

        /// <summary>
        /// Restores defaults by loading folder settings first and then the default toolbox
        /// settings, keeping the order SettingsUtility is given here.
        /// </summary>
        private void btnDefaults_Click(object sender, RoutedEventArgs e)
        {
            var sUtility = new SettingsUtility(true);
            sUtility.LoadFolderSettings();
            sUtility.LoadDefaultToolboxSettings();
        }

        /// <summary>
        /// Refreshes both the shared appSettings panel definitions and the toolbox assembly's copy,
        /// so both use the new custom file.
        /// </summary>
        private void tbCustom_TextChanged(object sender, TextChangedEventArgs e)
        {
            PeltelinSigns.appSettings.RefreshPanelDefs();
            SignsApp.peltelinSigns.toolboxAssembly.RefreshPanelDefs();
        }

        private void btnApplication_Click(object sender, RoutedEventArgs e)
        {
            // Process.Start opens the folder or file with the shell's default handler. Failures,
            // such as a missing path, are only logged.
            try { Process.Start(DocFolder); }
            catch (Exception ex) { LogUtility.LogEx(ex); }
        }


        private void btnPELTELINSignsXml_Click(object sender, RoutedEventArgs e)
        {
            try { Process.Start(PeltelinSignsXmlDocPath); }
            catch (Exception ex) { LogUtility.LogEx(ex); }
        }

        private void btnSettingsDefaultXml_Click(object sender, RoutedEventArgs e)
        {
            try { Process.Start(DefaultsPath); }
            catch (Exception ex) { LogUtility.LogEx(ex); }
        }


        private void btnErrorLog_Click(object sender, RoutedEventArgs e)
        {
            LogUtility.OpenLogFile();
        }

        /// <summary>
        /// Checks the signs XML against the block libraries in up to three forward-only reads:
        /// library files for each panel class, panel blocks inside those libraries, then post
        /// blocks in the post library. Each read adds a passed/total line to the report.
        /// </summary>
        private void btnValidateBlocks_Click(object sender, RoutedEventArgs e)
        {
            // Declared outside the try so the finally block can dispose every database opened,
            // even after a failure. Order matters: the post library is added last, and the third
            // read relies on dbs.Last().
            List<Database> dbs = new List<Database>();
            try
            {
                if (!File.Exists(PeltelinSignsXmlDocPath))
                {
                    var msg = "PELTELIN.Signs.xml not found.";
                    System.Windows.MessageBox.Show(msg, "Error", MessageBoxButton.OK, MessageBoxImage.Hand);
                    return;
                }
                // The user can cancel here before any drawing is opened.
                var result= System.Windows.MessageBox.Show("Block validation will take about 30 seconds to generate report." 
                    + Environment.NewLine + "Continue?", "Block Validation", MessageBoxButton.OKCancel);
                if(result != System.Windows.MessageBoxResult.OK)
                {
                    return;
                }

                var readerpanellib_xmlXmlDoc = System.Xml.XmlReader.Create(PeltelinSignsXmlDocPath);
                // The reader's line information gives the XML line number quoted in each report
                // entry.
                var panellib_xmlXmlDoc_ = (IXmlLineInfo)readerpanellib_xmlXmlDoc;

                StringBuilder logSB = new StringBuilder();

                 /////for counting passed/failed blocks
                int counter = 0; //panel count
                // The counters are shared by the three reads and reset after each summary line.
                // Counter counts checked elements, and passedcount counts the ones that passed.
                int passedcount = 0;
                /////for counting passed/failed blocks 

                string lvl0 = string.Empty;
                string lvl1 = string.Empty;
                string lvl2 = string.Empty;
                string lvl3 = string.Empty;
                string lvl4 = string.Empty;
                string lvl5 = string.Empty;
                string guide = string.Empty;
                string library = string.Empty;

                //check to see if custom.dwg exists
                if (!File.Exists(Dralelin.Properties.Settings.Default.userCustomGuide))
                {
                    logSB.AppendLine("Custom file not found \"" + Dralelin.Properties.Settings.Default.userCustomGuide + "\"");
                }
                else
                {/////LOAD THE GUIDE PANEL DWG
                    // Side database with no default drawing. GetDocument may return null for it; a
                    // null lock is allowed in a using statement and then no lock is taken.
                    Database customGuidedb = new Database(false, false);//no default drawing and don't initialize it
                    Autodesk.AutoCAD.ApplicationServices.Document doc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.GetDocument(customGuidedb);
                    try
                    {
                        //Get the Document LOCK
                        using (DocumentLock loc = doc != null ? doc.LockDocument() : null)
                        {
                            // Opens the file read-only with read sharing, so other sessions can
                            // still use the library while it is checked.
                            customGuidedb.ReadDwgFile(Dralelin.Properties.Settings.Default.userCustomGuide, FileOpenMode.OpenForReadAndReadShare, true, null);
                            dbs.Add(customGuidedb);
                        }
                    }
                    catch
                    {
                        // A load failure is only logged. The guide is then missing from dbs, so
                        // later classes that use it try to open it again.
                        logSB.AppendLine("Custom file failed to load \"" + Dralelin.Properties.Settings.Default.userCustomGuide + "\"");
                    }
                }
                // First read: for each Class element at depth 2 under a depth-1 SignPanels
                // element, it resolves and opens that class's library drawing. Depth 0 is the XML
                // root.
                while (readerpanellib_xmlXmlDoc.Read())
                {
                    if (readerpanellib_xmlXmlDoc.NodeType == XmlNodeType.Element)
                    {
                        if (readerpanellib_xmlXmlDoc.Depth == 1)
                        {
                            lvl0 = readerpanellib_xmlXmlDoc.Name;
                        }
                        else if (readerpanellib_xmlXmlDoc.Depth == 2 && lvl0 == "SignPanels" && readerpanellib_xmlXmlDoc.Name == "Class")
                        {
                            counter++;
                            // A class without a library attribute counts toward the total but not
                            // toward passed.
                            if (string.IsNullOrEmpty(readerpanellib_xmlXmlDoc.GetAttribute("library")))
                            {
                                logSB.AppendLine("Line " + panellib_xmlXmlDoc_.LineNumber.ToString() + ": Class missing \"library\" attribute.");
                            }
                            else
                            {
                                guide = readerpanellib_xmlXmlDoc.GetAttribute("name");
                                 library = readerpanellib_xmlXmlDoc.GetAttribute("library");

                                string libraryPath = string.Empty;
                                // UseGuideSign decides whether the class's blocks live in the
                                // custom guide file or in panel block folder + library name, e.g.
                                // "C:\Blocks\" + "lib.dwg".
                                if(PeltelinSigns.appSettings.UseGuideSign(guide))
                                {
                                    libraryPath = Dralelin.Properties.Settings.Default.userCustomGuide;
                                }
                                else { libraryPath= Dralelin.Properties.Settings.Default.userPanelBlockFolder + library; }

                                //if this library file has already been opened, then move to the next one
                                if (dbs.Any(database => database.OriginalFileName == (libraryPath)))
                                {
                                    passedcount++;
                                }
                                //check to see if the library.dwg exists
                                else if (!File.Exists(libraryPath))
                                {
                                    logSB.AppendLine("Line " + panellib_xmlXmlDoc_.LineNumber.ToString() + ": Library file not found \"" + libraryPath + "\"");
                                }
                                else
                                {/////LOAD THE PANEL LIB DWG
                                    Database db = new Database(false, false);//no default drawing and don't initialize it
                                    Autodesk.AutoCAD.ApplicationServices.Document doc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.GetDocument(db);
                                    try
                                    {
                                        //Get the Document LOCK
                                        using (DocumentLock loc = doc != null ? doc.LockDocument() : null)
                                        {
                                            db.ReadDwgFile(libraryPath, FileOpenMode.OpenForReadAndReadShare, true, null);
                                            dbs.Add(db);
                                        }
                                    }
                                    catch
                                    {
                                        logSB.AppendLine("Line " + panellib_xmlXmlDoc_.LineNumber.ToString() + ": Library file failed to load \"" + libraryPath + "\"");
                                        // Skips the passed increment below for a library that
                                        // failed to load.
                                        continue;
                                    }
                                    passedcount++;
                                }
                            }
                        }
                    }
                }
                logSB.AppendLine("Library files passed: " + passedcount.ToString() + "/" + counter.ToString());
                logSB.AppendLine("");

                passedcount = 0;
                counter = 0;
                panellib_xmlXmlDoc_ = null;
                readerpanellib_xmlXmlDoc = null;

                // XmlReader only reads forward, so a new reader is created to start the second
                // read from the top.
                readerpanellib_xmlXmlDoc = System.Xml.XmlReader.Create(PeltelinSignsXmlDocPath);
                panellib_xmlXmlDoc_ = (IXmlLineInfo)readerpanellib_xmlXmlDoc;
                while (readerpanellib_xmlXmlDoc.Read())
                {
                    if (readerpanellib_xmlXmlDoc.NodeType == XmlNodeType.Element)
                    {
                        if (readerpanellib_xmlXmlDoc.Depth == 1)
                        {
                            lvl0 = readerpanellib_xmlXmlDoc.Name;
                        }
                        else if (readerpanellib_xmlXmlDoc.Depth == 2)
                        {
                            // Any depth-2 element sets the class name and library used by the
                            // Panel elements under it.
                            lvl1 = readerpanellib_xmlXmlDoc.Name;

                            guide = readerpanellib_xmlXmlDoc.GetAttribute("name");
                            library = readerpanellib_xmlXmlDoc.GetAttribute("library");
                        }
                        else if (readerpanellib_xmlXmlDoc.Depth == 3 && lvl0 == "SignPanels" && lvl1 == "Class" && readerpanellib_xmlXmlDoc.Name == "Panel")
                        {
                            counter++;
                            if (string.IsNullOrEmpty(readerpanellib_xmlXmlDoc.GetAttribute("block"))) //no attribute
                            {
                                logSB.AppendLine("Line " + panellib_xmlXmlDoc_.LineNumber.ToString() + ": Panel missing \"block\" attribute.");
                            }
                            else
                            {
                                var panelblock = readerpanellib_xmlXmlDoc.GetAttribute("block");

                                string libraryPath = string.Empty;
                                if (PeltelinSigns.appSettings.UseGuideSign(guide))
                                {
                                    libraryPath = Dralelin.Properties.Settings.Default.userCustomGuide;
                                }
                                else { libraryPath = Dralelin.Properties.Settings.Default.userPanelBlockFolder + library; }

                                //if this library file has been opened, then proceed, if not, skip
                                if (dbs.Any(database => database.OriginalFileName == (libraryPath)))
                                {
                                    //open library db or guide db(custom.dwg)
                                    Database db = dbs.First(database => database.OriginalFileName == libraryPath);

                                    // A read-only open/close transaction is enough for a lookup.
                                    // The continue inside the using still disposes the transaction
                                    // and skips the passed increment.
                                    using (Transaction trans = db.TransactionManager.StartOpenCloseTransaction())
                                    {
                                        BlockTable bt = (BlockTable)trans.GetObject(db.BlockTableId, OpenMode.ForRead);
                                        if (!bt.Has(panelblock))
                                        {
                                            logSB.AppendLine("Line " + panellib_xmlXmlDoc_.LineNumber.ToString() + ": Panel \"" + panelblock + "\" not found in \""
                                                + libraryPath + "\".");
                                            continue;
                                        }
                                    }
                                    passedcount++;
                                }
                            }
                        }
                    }
                }
                logSB.AppendLine("Panel blocks passed: " + passedcount.ToString() + "/" + counter.ToString());
                logSB.AppendLine("");

                passedcount = 0;
                counter = 0;

                // Records whether the post library loaded, because the third read depends on it
                // being the last entry in dbs.
                var _db = false;//store if data was loaded
                if (!File.Exists(Dralelin.Properties.Settings.Default.userPostBlockLib))
                {
                    logSB.AppendLine("Post file not found \"" + Dralelin.Properties.Settings.Default.userPostBlockLib + "\"");
                }
                else
                {/////LOAD THE POST LIB DWG
                    Database pdb = new Database(false, false);//no default drawing and don't initialize it
                    Autodesk.AutoCAD.ApplicationServices.Document doc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.GetDocument(pdb);
                    try
                    {
                        //Get the Document LOCK
                        using (DocumentLock loc = doc != null ? doc.LockDocument() : null)
                        {
                            pdb.ReadDwgFile(Dralelin.Properties.Settings.Default.userPostBlockLib, FileOpenMode.OpenForReadAndReadShare, true, null);
                            dbs.Add(pdb);
                            _db = true;
                        }
                    }
                    catch
                    {
                        logSB.AppendLine("Post file failed to load \"" + Dralelin.Properties.Settings.Default.userPostBlockLib + "\"");
                    }
                }
              
                    // If the post library is missing or failed to load, the third read is skipped
                    // and the report has no post summary line.
                    if (_db)
                    {
                    readerpanellib_xmlXmlDoc = System.Xml.XmlReader.Create(PeltelinSignsXmlDocPath);
                    panellib_xmlXmlDoc_ = (IXmlLineInfo)readerpanellib_xmlXmlDoc;
                
                // Third read: it tracks element names at depths 1 to 6 and checks depth-7 elements
                // only under SignPosts/Options/InstallationMethod/Mounting/State/SignType,
                // whatever their own name.
                while (readerpanellib_xmlXmlDoc.Read())
                { //get the entire depth that is needed so it can process a block lib based on a path
                    if (readerpanellib_xmlXmlDoc.NodeType == XmlNodeType.Element)
                    {
                        if (readerpanellib_xmlXmlDoc.Depth == 1)
                        {
                            lvl0 = readerpanellib_xmlXmlDoc.Name;
                        }
                        else if (readerpanellib_xmlXmlDoc.Depth == 2)
                        {
                            lvl1 = readerpanellib_xmlXmlDoc.Name;
                        }
                        else if (readerpanellib_xmlXmlDoc.Depth == 3)
                        {
                            lvl2 = readerpanellib_xmlXmlDoc.Name;
                        }
                        else if (readerpanellib_xmlXmlDoc.Depth == 4)
                        {
                            lvl3 = readerpanellib_xmlXmlDoc.Name;
                        }
                        else if (readerpanellib_xmlXmlDoc.Depth == 5)
                        {
                            lvl4 = readerpanellib_xmlXmlDoc.Name;
                        }
                        else if (readerpanellib_xmlXmlDoc.Depth == 6)
                        {
                            lvl5 = readerpanellib_xmlXmlDoc.Name;
                        }
                        else if (readerpanellib_xmlXmlDoc.Depth == 7 && lvl0 == "SignPosts" && lvl1 == "Options" && lvl2 == "InstallationMethod"
                                            && lvl3 == "Mounting" && lvl4 == "State" && lvl5 == "SignType")
                        {
                            counter++;
                            if (string.IsNullOrEmpty(readerpanellib_xmlXmlDoc.GetAttribute("block_name"))) //no attribute
                            {
                                logSB.AppendLine("Line " + panellib_xmlXmlDoc_.LineNumber.ToString() + ": Post missing \"block_name\" attribute.");
                            }
                            else
                            {
                                var postblocks= readerpanellib_xmlXmlDoc.GetAttribute("block_name");

                                //open post db
                                Database db = dbs.Last();//the last was the post library
                                using (Transaction trans = db.TransactionManager.StartOpenCloseTransaction())
                                {
                                    BlockTable bt = (BlockTable)trans.GetObject(db.BlockTableId, OpenMode.ForRead);
                                    if (!bt.Has(postblocks))
                                    {
                                        logSB.AppendLine("Line " + panellib_xmlXmlDoc_.LineNumber.ToString() + ": Post \"" + postblocks + "\" not found in \""
                                            + Dralelin.Properties.Settings.Default.userPostBlockLib + "\".");
                                        continue;
                                    }
                                }
                                passedcount++;
                            }
                        }
                    }
                }
                logSB.AppendLine("Post blocks passed: " + passedcount.ToString() + "/" + counter.ToString());
                }

                // Overwrites Blocks.txt in the log folder with the full report and then opens it
                // with the default viewer.
                StreamWriter fai = new StreamWriter(SignsAppLogFileSpec + "\\Blocks.txt");
                fai.Write(logSB.ToString());
                fai.Close();

                Process.Start(SignsAppLogFileSpec + "\\Blocks.txt");
            }
            catch (Exception ex)
            {
                // On an exception only the message is logged, with the method name as prefix, and
                // no report is written or opened.
                Common.LogUtility.Log("ToolboxSettings.cs - btnValidateBlocks_Click" + ex.Message);
            }
            finally
            {
                // Disposes each side database opened during validation, including ones opened
                // before an exception.
                foreach (Database db in dbs)
                {
                    if(db!=null)
                    db.Dispose();
                }
            }
        }

        private void cbTheme_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            // Reapplies the theme to the whole application whenever the theme selection changes.
            SignsApp.peltelinSigns.SetTheme();
        }

        private void cboAlignment_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {

        }
    }
}
