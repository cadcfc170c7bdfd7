/*
 * Hosts the toolbox settings panel for a MicroStation sign application, bound to the host MainForm
 * so it can switch that form's tab alignment. It lets the user pick the panel cell folder and the
 * post cell library under the organization root, and stores only the part of each path after that
 * root. It opens documentation, the XML and defaults files, and the error log with their
 * associated programs. It also validates cells: it reads the signs XML twice, attaches each
 * referenced cell library in MicroStation, and checks that every named panel and post cell exists.
 * The results go to a text report, which is then opened.
 */
using Bentley.GeometryNET;
using Bentley.Interop.MicroStationDGN;
using Bentley.MstnPlatformNET;
using SignsCommon;
using System;
using System.Linq;
using System.Xml;
using System.Windows;
using System.Windows.Controls;
using System.Text;
using System.IO;
using Path = System.IO.Path;
using BraviLia;

namespace APP.PeltelinSigns.Forms
{
    /// <summary>
    /// Interaction logic for toolboxsettings.xaml
    /// </summary>
    public partial class ToolboxSettings : UserControl
    {
        /// <summary>
        /// Set to true only by the MainForm constructor, after m_frm is assigned. Handlers that
        /// touch m_frm check it, so events raised during InitializeComponent, or on a control built
        /// with the parameterless constructor, do nothing.
        /// </summary>
        private bool isInitialized = false;
        /// <summary>
        /// Host form whose tabMain alignment is changed by the alignment combo box; stays null when
        /// the parameterless constructor is used.
        /// </summary>
        private MainForm m_frm;
        public ToolboxSettings(MainForm frm)
            : base()
        {

            // InitializeComponent must run before m_frm and isInitialized are set. This keeps any
            // SelectionChanged raised while the XAML loads behind the isInitialized guard.
            InitializeComponent();

            m_frm = frm;

            isInitialized = true;

            // InitializeUI sets theme, visibility and label text on named XAML elements, so it can
            // only run after InitializeComponent has created them.
            InitializeUI();

            // The dark theme is merged when the control loads rather than at construction.
            this.Loaded += new RoutedEventHandler(Form_Loaded);

        }


        /// <summary>
        /// Builds the control without a host form; isInitialized stays false, so the alignment
        /// handler never uses the null m_frm.
        /// </summary>
        public ToolboxSettings()
            : base()
        {

            InitializeComponent();

            InitializeUI();
            this.Loaded += new RoutedEventHandler(Form_Loaded);


        }

        private void Form_Loaded(object sender, System.Windows.RoutedEventArgs e)
        {
            try
            {
                // The dark resource dictionary is merged only when Windows reports dark mode;
                // otherwise the resources set by InitializeUI stay as they are.
                if (Common.ThemeUtility.IsWindowsInDarkMode())
                {
                    this.Resources.MergedDictionaries.Add(new System.Windows.ResourceDictionary() { Source = new Uri("pack://application:,,,/BraviLia;component/Forms/ThemeDark.xaml", UriKind.Absolute) });
                }
            }
            catch (System.Exception ex)
            {
                // A failed theme check or resource load is only logged, so the control still shows
                // with its default look.
                Common.LogUtility.LogEx(ex);
            }
        }

        private void InitializeUI()
        {

            // Applies the shared theme first; the visibility and label changes that follow
            // override the XAML defaults.
            SignsCommon.UserControlUtility.SetTheme(this);

            //adv Option visibility
            borderUserTwist.Visibility = System.Windows.Visibility.Collapsed;
            // The alignment, decimal, sorting and C3D controls are collapsed, and only the ORD
            // file location group is shown.
            borderUserAlignmentMove.Visibility = System.Windows.Visibility.Collapsed;
            borderAlignmentRemove.Visibility = System.Windows.Visibility.Collapsed;
            labelDecimalPlaces.Visibility = System.Windows.Visibility.Collapsed;
            cbDecimalPlaces.Visibility = System.Windows.Visibility.Collapsed;
            labelSorting.Visibility = System.Windows.Visibility.Collapsed;
            cbSorting.Visibility = System.Windows.Visibility.Collapsed;
            C3DFileLocations.Visibility = System.Windows.Visibility.Collapsed;
            ORDFileLocations.Visibility = System.Windows.Visibility.Visible;

            string organization = Common.OrganizationUtility.PELTELINOrganization();
            // Writes the organization root into the ORDOrganization setting each time the UI is
            // built; the browse handlers below read the same root again from OrganizationUtility.
            Cadmanage.Properties.Settings.Default.ORDOrganization = organization;
            // Labels are set to refer to cells, since panels come from a cell folder and posts
            // from a cell library.
            labelPanelBlockFolder.Content = "Panel Cell Folder:";
            labelPostBlockLib.Content = "Post Cell Library:";

            borderShowToolTips.Visibility = System.Windows.Visibility.Visible;

        }

        /// <summary>
        /// Folder that receives the cell validation report; a backslash and CellsLogFileName are
        /// added to it when the report path is built.
        /// </summary>
        private string SignsAppLogFileSpec
        {
            get
            {
                return Common.LogUtility.SignsAppLogFileSpec;
            }
        }

        /// <summary>
        /// File name of the cell validation report. It is written, replacing any earlier report, in
        /// the SignsAppLogFileSpec folder.
        /// </summary>
        private string CellsLogFileName
        {
            get
            {
                return "Cells.txt";
            }
        }


        #region "File Locations"
        /// <summary>
        /// Full path of the signs XML that ValidateCellsAvailable parses and the XML documentation
        /// button opens. It is read from the shared app settings on each access.
        /// </summary>
        private string PeltelinSignsXmlDocPath
        {
            get
            {
                return BraviLia.SignsApp.appSettings.peltelinXmlDoc.PeltelinSignsXmlDocPath;
            }
        }



        private string DocFolder
        {
            get
            {
                return BraviLia.SignsApp.appSettings.DocFolder;
            }
        }



        private string DefaultsPath
        {
            get
            {
                return BraviLia.SignsApp.appSettings.DefaultsPath;
            }
        }




        #endregion

        #region "File Locations Events"
        #region "Cells"
        private void btnCustom_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                // Single-file picker; the chosen full path goes into tbCustom unchanged, and
                // Cancel leaves the text as it was.
                System.Windows.Forms.OpenFileDialog fDialog = new System.Windows.Forms.OpenFileDialog();
                fDialog.Multiselect = false;
                if (fDialog.ShowDialog() == System.Windows.Forms.DialogResult.OK)
                {
                    tbCustom.Text = fDialog.FileName;
                }
            }
            catch (Exception ex)
            {
                Common.LogUtility.LogEx(ex);
            }

        }



        #endregion

        private void btnBrowseFolder_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                System.Windows.Forms.FolderBrowserDialog folderBrowserDialog1 = new System.Windows.Forms.FolderBrowserDialog();

                // Browsing starts at the computer root, so any drive can be picked.
                folderBrowserDialog1.RootFolder = Environment.SpecialFolder.MyComputer;

                if (folderBrowserDialog1.ShowDialog() == System.Windows.Forms.DialogResult.OK)
                {

                    string fRECmdFileLocations = folderBrowserDialog1.SelectedPath;
                    // Adds a trailing backslash so the stored folder can be joined directly to a
                    // file name. An empty path is stored as empty.
                    if (fRECmdFileLocations.Length > 0)
                    {
                        if (fRECmdFileLocations[fRECmdFileLocations.Length - 1] != '\\')
                        {
                            fRECmdFileLocations += '\\';
                        }
                    }

                    // The chosen folder goes straight into the userBrowse setting, with no check
                    // against the organization root.
                    Cadmanage.Properties.Settings.Default.userBrowse = fRECmdFileLocations;
                }

            }
            catch (Exception ex)
            {
                Common.LogUtility.LogEx(ex);
            }

        }

        private void btnPostBlockLib_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                System.Windows.Forms.OpenFileDialog fBrowse = new System.Windows.Forms.OpenFileDialog();
                fBrowse.Multiselect = false;

                // The post library must sit under this organization root; the text box keeps only
                // the part after it.
                string organization = Common.OrganizationUtility.PELTELINOrganization();
                if (tbPanelBlockFolder.Text.Trim().Length > 0)
                {
                    // The dialog opens in the directory part of the root plus the panel folder
                    // text. For example, if that text is "Panels\", Path.GetDirectoryName returns
                    // the root plus "Panels", so browsing starts in the panel folder.
                    fBrowse.InitialDirectory = Path.GetDirectoryName(organization + tbPanelBlockFolder.Text);
                }

                // File Dialog to browse
                if (fBrowse.ShowDialog() == System.Windows.Forms.DialogResult.OK)
                {
                    string PanelOrg = fBrowse.FileName;
                    // The name must contain ".cel" anywhere. Otherwise the error is shown, the
                    // label and box are highlighted, and the text box keeps its old value.
                    if (!fBrowse.FileName.Contains(@".cel"))
                    {
                        ShowPanelPostCellPathError(fBrowse.FileName + " does not appear to be a cel library.", labelPostBlockLib, tbPostBlockLib);
                        return;
                    }

                    // Rejects a chosen path that is no longer than the organization string,
                    // because nothing would be left after removing the root.
                    if (PanelOrg.Length - organization.Length < 1)
                    {
                        ShowPanelPostCellPathError(fBrowse.FileName + " was not found in " +organization , labelPostBlockLib, tbPostBlockLib);
                        return;
                    }
                    // The expression reduces to Substring(organization.Length): it drops as many
                    // leading characters as the organization string has. For example, with a
                    // 12-character root and a 30-character file path, the last 18 characters are
                    // kept as the relative library path.
                    string postLib = PanelOrg.Substring(PanelOrg.Length - (PanelOrg.Length - organization.Length));
                    // Rebuilds the full path from the root and the relative part. The relative
                    // value is stored only if that file exists.
                    if (!File.Exists(organization + postLib))
                    {
                        ShowPanelPostCellPathError(organization + postLib + " was not found in " + organization, labelPostBlockLib, tbPostBlockLib);
                        return;
                    }
                    tbPostBlockLib.Text = postLib;
               }
            }
            catch (Exception ex)
            {
                Common.LogUtility.LogEx(ex);
            }
        }

        private void btnPanelBlockFolder_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                System.Windows.Forms.FolderBrowserDialog fBrowse = new System.Windows.Forms.FolderBrowserDialog();

                // The folder dialog starts from the computer root, then jumps to the currently
                // configured panel folder if one is set.
                fBrowse.RootFolder = Environment.SpecialFolder.MyComputer;

                string organization = Common.OrganizationUtility.PELTELINOrganization();
                if (tbPanelBlockFolder.Text.Trim().Length > 0)
                {
                    fBrowse.SelectedPath = organization + tbPanelBlockFolder.Text;
                }

                // File Dialog to browse
                if (fBrowse.ShowDialog() == System.Windows.Forms.DialogResult.OK)
                {

                    string PanelOrg = fBrowse.SelectedPath;
                    if (PanelOrg.Length > 0)
                    {
                        // A trailing backslash is added before the root is stripped. This keeps
                        // the stored folder ending in a separator, which ValidateCellsAvailable
                        // relies on when it appends a library name directly.
                        if (PanelOrg[PanelOrg.Length - 1] != '\\')
                        {
                            PanelOrg += '\\';
                        }
                    }
                    // Same length rule as the post library: the chosen folder plus its trailing
                    // backslash must be longer than the organization string.
                    if (PanelOrg.Length - organization.Length < 1)
                    {
                        ShowPanelPostCellPathError(PanelOrg + " is not a sub folder of " + organization, labelPanelBlockFolder, tbPanelBlockFolder);
                        return;
                    }
                    // Reduces to Substring(organization.Length). The remaining relative folder,
                    // ending in a backslash, is stored only if root plus folder is an existing
                    // directory.
                    string postFolder = PanelOrg.Substring(PanelOrg.Length - (PanelOrg.Length - organization.Length));
                    if (!Directory.Exists(organization + postFolder))
                    {
                        ShowPanelPostCellPathError(organization + postFolder + " is not a sub folder of " + organization, labelPanelBlockFolder, tbPanelBlockFolder);
                        return;
                    }
                    tbPanelBlockFolder.Text = postFolder;
                }
            }
            catch (Exception ex)
            {
                Common.LogUtility.LogEx(ex);
            }
        }

        /// <summary>
        /// Shared error path for both cell pickers. It posts the message through Active.InfoMessage
        /// and marks both the label text and the text box border with ToolboxCommon.HighlightStep.
        /// </summary>
        private void ShowPanelPostCellPathError(string errormessage, FrameworkElement feLabel, FrameworkElement feTextBox)
        {
            Active.InfoMessage(errormessage);
            ToolboxCommon.HighlightStep(feLabel, "Foreground.Color", false);
            ToolboxCommon.HighlightStep(feTextBox, "(Border.BorderBrush).(SolidColorBrush.Color)", false);
        }
        #endregion

        private void cbSorting_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {


        }





        #region "Defaults Settings XML"

        private void btnDefaults_Click(object sender, RoutedEventArgs e)
        {
            // Folder settings are loaded before the default toolbox settings, on a new
            // SettingsUtility created with true.
            SettingsUtility fAppSettings = new SettingsUtility(true);
            fAppSettings.LoadFolderSettings();
            fAppSettings.LoadDefaultToolboxSettings(true);
        }

        private void tbCustom_TextChanged(object sender, TextChangedEventArgs e)
        {

        }
        #endregion

        #region "Documentation"
        private void btnApplication_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                // Process.Start on a folder or file path opens it with its associated program.
                // Errors, such as a missing path, are only logged.
                System.Diagnostics.Process.Start(DocFolder);
            }
            catch (Exception ex)
            {
                Common.LogUtility.LogEx(ex);
            }
        }
        private void btnPELTELINSignsXml_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                System.Diagnostics.Process.Start(PeltelinSignsXmlDocPath);
            }
            catch (Exception ex)
            {
                Common.LogUtility.LogEx(ex);
            }
        }
        private void btnSettingsDefaultXml_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                System.Diagnostics.Process.Start(DefaultsPath);
            }
            catch (Exception ex)
            {
                Common.LogUtility.LogEx(ex);
            }
        }

        private void btnErrorLog_Click(object sender, RoutedEventArgs e)
        {
            // Opening the log file is left entirely to LogUtility, so there is no local error
            // handling here.
            Common.LogUtility.OpenLogFile();
        }


        #endregion


        /// <summary>
        /// Returns 1 once the report has been written and opened. It returns 0 if the XML file is
        /// missing, if the user cancels the warning, or if any exception is thrown and logged. The
        /// caller only shows this code in the message center.
        /// </summary>
        private int ValidateCellsAvailable()
        {
            try
            {
                string orgName = Common.OrganizationUtility.PELTELINOrganization();
                // Stops before any dialog or parsing if the signs XML is not found on disk.
                if (File.Exists(PeltelinSignsXmlDocPath) == false)
                {
                    MessageBox.Show("PELTELIN.Signs.xml not found.", "Error", MessageBoxButton.OK, MessageBoxImage.Error);

                    return 0;
                }

                // The user must confirm with OK; Cancel or closing the box returns 0 without
                // reading anything.
                if (MessageBox.Show("Cell validation will take several minutes to generate report." + Environment.NewLine + "Continue?", "Cell Validation", MessageBoxButton.OKCancel) != MessageBoxResult.OK)
                {
                    return 0;
                }
                SignsApp.microstation.MessageCenter.AddMessage(PeltelinSignsXmlDocPath, "", MsdMessageCenterPriority.msdMessageCenterPriorityInfo, false);
                System.Text.StringBuilder sb = new StringBuilder();

                // These two counters are reused by both passes. The first counts cells found, the
                // second counts matching elements checked; both are reset between the panel and
                // post passes.
                int numberOfvalidatedPanels = 0;
                int numberOfPanelsWithNameAttribute = 0;
                string line = string.Empty;
                string depth1Name = string.Empty;
                string depth2Name = string.Empty;
                string depth3Name = string.Empty;
                string depth4Name = string.Empty;
                string depth5Name = string.Empty;
                string depth6Name = string.Empty;
                string classAttrName = string.Empty;
                string libName = string.Empty;

                numberOfPanelsWithNameAttribute = 0;
                numberOfvalidatedPanels = 0;

                #region "panel cells read"
                // First pass: a forward-only XmlReader, with IXmlLineInfo supplying the line
                // number of each element named in the report.
                using (XmlReader reader = XmlReader.Create(PeltelinSignsXmlDocPath))
                {
                    IXmlLineInfo lineinfo = reader as IXmlLineInfo;
                    while (reader.Read())
                    {
                        //get the name of the class that contains cells
                        // < SignPanels>
                        //  < Class name = "SignPanel" library = "Custom/StdArrowD_dgn.cel" >
                        //      < Panel block = "4SW-1O" />
                        if (reader.NodeType == XmlNodeType.Element)
                        {
                            // Depth counts from 0 at the root. The latest element names at depths
                            // 1 and 2 are kept as ancestors for deeper elements, which works
                            // because the reader visits parents before their children.
                            if (reader.Depth == 1)
                            {
                                depth1Name = reader.Name;
                            }
                            if (reader.Depth == 2)
                            {
                                depth2Name = reader.Name;
                                // The Class element's name and library attributes apply to every
                                // Panel below it until the next depth-2 element replaces them.
                                classAttrName = reader.GetAttribute("name");
                                libName = reader.GetAttribute("library");
                            }
                            if (reader.Depth == 3)
                            {
                                if (depth1Name == "SignPanels")
                                {
                                    if (depth2Name == "Class")
                                    {
                                        // Only Panel elements directly under SignPanels/Class are
                                        // counted, whether or not their block attribute is valid.
                                        if (reader.Name == "Panel")
                                        {
                                            numberOfPanelsWithNameAttribute++;
                                            if (string.IsNullOrEmpty(reader.GetAttribute("block")))
                                            {
                                                sb.AppendLine("Line " + lineinfo.LineNumber + ": Panel missing \"block\" attribute.");
                                                // continue moves to the next reader.Read(), so this
                                                // panel is reported and skipped without touching
                                                // MicroStation.
                                                continue;
                                            }
                                            else
                                            {
                                                string blockName = reader.GetAttribute("block");
                                                string fullyQPanelLibName = string.Empty;

                                                // Guide-sign classes use the single userCustomGuide
                                                // library path as it is. Other classes build the
                                                // path from root, panel folder and the class's
                                                // library attribute, such as
                                                // "Custom/StdArrowD_dgn.cel" in the sample above.
                                                if (SignsApp.appSettings.UseGuideSign(classAttrName))
                                                {
                                                    fullyQPanelLibName = Cadmanage.Properties.Settings.Default.userCustomGuide;
                                                }
                                                else
                                                {
                                                    fullyQPanelLibName = orgName + Cadmanage.Properties.Settings.Default.userPanelBlockFolder + libName;
                                                }

                                                // A missing library is reported once per panel that
                                                // refers to it, not once per class.
                                                if (File.Exists(fullyQPanelLibName) == false)
                                                {
                                                    sb.AppendLine(":Library: " + fullyQPanelLibName + ": is missing.");

                                                    continue;
                                                }
                                                // The library is attached again for each panel, so
                                                // the collection built below lists the cells of the
                                                // library just attached.
                                                SignsApp.microstation.AttachCellLibrary(fullyQPanelLibName, MsdConversionMode.msdConversionModeDefault);
                                                if (SignsApp.microstation.IsCellLibraryAttached == true)
                                                {
                                                    // Looks for a cell whose name exactly matches the
                                                    // block attribute, including 3D and parametric cells
                                                    // in the search.
                                                    CellLibraryInfo cellPanel = new CellLibraryCollection(CellLibraryOptions.Include3d | CellLibraryOptions.IncludeParametric).FirstOrDefault(a => a.Name == blockName);
                                                    if (cellPanel == null)
                                                    {
                                                        sb.AppendLine("Line " + lineinfo.LineNumber + ": Panel \"" + blockName + "\" not found in \"" + libName + "\".");
                                                        continue;
                                                    }
                                                    // A panel counts as passed only when its library is
                                                    // attached and the cell is found.
                                                    numberOfvalidatedPanels++;
                                                }
                                            }



                                        }
                                    }
                                }
                            }


                        }
                    }

                }
                #endregion
                // Panel summary. For example, 20 Panel elements with 18 cells found gives "Panel
                // cells passed: 18/20".
                sb.AppendLine("Panel cells passed: " + numberOfvalidatedPanels + "/" + numberOfPanelsWithNameAttribute);
                sb.AppendLine("");
                numberOfPanelsWithNameAttribute = 0;
                numberOfvalidatedPanels = 0;
                #region "post cells read"
                // Second pass reopens the file from the start, because XmlReader cannot rewind.
                using (XmlReader reader = XmlReader.Create(PeltelinSignsXmlDocPath))
                {
                    IXmlLineInfo lineinfo = reader as IXmlLineInfo;
                    while (reader.Read())
                    {
                        // < SignPosts>
                        //  < Options>
                        //      < InstallationMethod>
                        //          < Mounting>
                        //              < State>
                        //                  < SignType>
                        //                      < Size width = "30" height = "42" />
                        //                      < Schematic block_name = "FG102-42" mounting_height = "9 ' 0""/>

                        if (reader.NodeType == XmlNodeType.Element)
                        {
                            // Names at depths 1 to 6 are tracked as the current ancestor chain, so
                            // a depth-7 element can be matched against the full SignPosts path
                            // shown above.
                            if (reader.Depth == 1)
                            {
                                depth1Name = reader.Name;
                            }
                            if (reader.Depth == 2)
                            {
                                depth2Name = reader.Name;
                            }
                            if (reader.Depth == 3)
                            {
                                depth3Name = reader.Name;
                            }

                            if (reader.Depth == 4)
                            {
                                depth4Name = reader.Name;
                            }
                            if (reader.Depth == 5)
                            {
                                depth5Name = reader.Name;
                            }
                            if (reader.Depth == 6)
                            {
                                depth6Name = reader.Name;
                            }
                            // Every element at depth 7 under the SignPosts, Options,
                            // InstallationMethod, Mounting, State and SignType chain is counted,
                            // and it must carry a block_name attribute.
                            if (reader.Depth == 7)
                            {
                                if (depth1Name == "SignPosts")
                                {
                                    if (depth2Name == "Options")
                                    {
                                        if (depth3Name == "InstallationMethod")
                                        {
                                            if (depth4Name == "Mounting")
                                            {
                                                if (depth5Name == "State")
                                                {
                                                    if (depth6Name == "SignType")
                                                    {
                                                        numberOfPanelsWithNameAttribute++;
                                                        if (string.IsNullOrEmpty(reader.GetAttribute("block_name")))
                                                        {
                                                            sb.AppendLine("Line " + lineinfo.LineNumber + ": Post missing \"block_name\" attribute.");
                                                            continue;

                                                        }
                                                        else
                                                        {
                                                            string blockName = reader.GetAttribute("block_name");
                                                            // All posts are looked up in one library: the
                                                            // organization root plus the userPostBlockLib
                                                            // relative path chosen with the post library button.
                                                            string fullyQPostLibName = orgName + Cadmanage.Properties.Settings.Default.userPostBlockLib;
                                                            if (File.Exists(fullyQPostLibName) == false)
                                                            {
                                                                sb.AppendLine( ":Library: " + fullyQPostLibName + ": is missing.");

                                                                continue;
                                                            }

                                                            SignsApp.microstation.AttachCellLibrary(fullyQPostLibName, MsdConversionMode.msdConversionModeDefault);
                                                            if (SignsApp.microstation.IsCellLibraryAttached == true)
                                                            {

                                                                CellLibraryInfo cellPost = new CellLibraryCollection(CellLibraryOptions.Include3d | CellLibraryOptions.IncludeParametric).FirstOrDefault(a => a.Name == blockName);

                                                                if (cellPost == null)
                                                                {
                                                                    sb.AppendLine("Line " + lineinfo.LineNumber + ": Post \"" + blockName + "\" not found in \"" + orgName + Cadmanage.Properties.Settings.Default.userPostBlockLib + "\".");
                                                                    continue;
                                                                }

                                                                // Each post that is found is also posted to the
                                                                // MicroStation message center.
                                                                SignsApp.microstation.MessageCenter.AddMessage("Post = " + blockName, "", MsdMessageCenterPriority.msdMessageCenterPriorityInfo, false);
                                                                numberOfvalidatedPanels++;
                                                            }
                                                        }
                                                    }

                                                }
                                            }
                                        }
                                    }
                                }
                            }


                        }
                    }
                    // Post summary, in the same found/checked form as the panel line.
                    sb.AppendLine("Post cells passed: " + numberOfvalidatedPanels + "/" + numberOfPanelsWithNameAttribute);
                }
                #endregion

                // The report replaces any earlier Cells.txt in the log folder, and the writer is
                // closed before the file is opened.
                StreamWriter debugstream = new StreamWriter(SignsAppLogFileSpec + @"\" + CellsLogFileName);
                debugstream.Write(sb.ToString());
                debugstream.Close();
                // Opens the report with the program associated with .txt files.
                System.Diagnostics.Process.Start(SignsAppLogFileSpec + @"\" + CellsLogFileName);

                return 1;
            }
            catch (System.Exception ex)
            {
                Common.LogUtility.LogEx(ex);
            }
            return 0;
        }

        private void btnValidateBlocks_Click(object sender, RoutedEventArgs e)
        {
            // The returned code is shown in the message center, whatever the outcome.
            int returnStatus = ValidateCellsAvailable();
            SignsApp.microstation.MessageCenter.AddMessage("FINISHED WITH CODE = " + returnStatus, "", MsdMessageCenterPriority.msdMessageCenterPriorityInfo, false);
        }
        private void cbTheme_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
        }



        private void cboAlignment_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            // Does nothing until the MainForm constructor has finished, because m_frm may still be
            // null.
            if (!isInitialized) return;

            object selectedAlignment = cboAlignment.SelectedItem;
            // Supports items given as ComboBoxItem or as plain values. Convert.ToString turns a
            // missing selection into an empty string, which falls to Top.
            string alignmentText = selectedAlignment is ComboBoxItem ? Convert.ToString(((ComboBoxItem)selectedAlignment).Content) : Convert.ToString(selectedAlignment);
            // Any text containing "Right" puts the host form's tabs on the right; all other text,
            // including an empty string, puts them on top.
            if (alignmentText.Contains("Right"))
                m_frm.tabMain.Alignment = System.Windows.Forms.TabAlignment.Right;
            else
                m_frm.tabMain.Alignment = System.Windows.Forms.TabAlignment.Top;
        }

    }
}
