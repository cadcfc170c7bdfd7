/*
 * Resets user settings to shipped defaults and records in the roaming application data folder that
 * this has happened. AddDefaultsLoadedFlag writes a flag file and FolderSettingsWasLoaded checks
 * for it, both under the same company, product and version folder, so each version keeps its own
 * flag. The two Load methods copy values from ApplicationStartup.defaultsettings into
 * Properties.Settings.Default: one copies the folder settings, the other the toolbox and label
 * settings. They change settings in memory only; nothing here calls Save. The constructor
 * optionally asks for confirmation, then loads SettingsDefault.xml from the executable folder into
 * the private document fields.
 */
using System;
using System.Configuration;
using System.Windows;
using System.IO;
using System.Resources;

using System.Xml.Linq;
using Common.Windows;

namespace BelneVel
{
    public class SettingsUtility
    {
        private string path { get; set; }

        /// <summary>
        /// Set only by the constructor. It stays null when the user cancels or the file does not
        /// load, and settingsXE is derived from it only after a successful load.
        /// </summary>
        private XDocument xdocument { get; set; }
        private XElement settingsXE { get; set; }


        /// <summary>
        /// Only the file's existence counts, not its contents. The file is at
        /// ApplicationData\company\product\version\product.flag, using the names from ProjectInfo,
        /// so this returns false until AddDefaultsLoadedFlag has created it for this version.
        /// </summary>
        public bool FolderSettingsWasLoaded()
        {
            string searchfolder = string.Format("{0}\\{1}\\{2}\\{3}", AppDataFolderPath, ProjectInfo.companyname, ProjectInfo.productname, ProjectInfo.VersionName);
            if (!Directory.Exists(searchfolder))            
                return false;

            string filename = string.Format("{0}\\{1}.flag", searchfolder, ProjectInfo.productname);
            if (!File.Exists(filename))            
                return false;            

            return true;
        }

        /// <summary>
        /// With showMessageBox false, no confirmation is asked and the same flag is passed on to
        /// LoadXDocument. Cancelling leaves the object with no document.
        /// </summary>
        public SettingsUtility (bool showMessageBox)
        {
            string path = System.IO.Path.Combine(ApplicationFolders.AppExecutable, "SettingsDefault.xml");
            if (string.IsNullOrEmpty(path))
                return;

            if (showMessageBox)
            {
                MessageBoxResult loadresult = System.Windows.MessageBox.Show("Load all default settings?", "Load Default", MessageBoxButton.OKCancel);
                if (loadresult != MessageBoxResult.OK)
                    return;
            }

            xdocument = XmlUtility.LoadXDocument(path, showMessageBox);
            if (xdocument == null)
                return;

            settingsXE = XmlUtility.SetSettingsXE(xdocument, false);
        }

        private string AppDataFolderPath
        {
            get
            {
                // ApplicationData is the roaming per-user folder.
                return Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData);
            }
        }

        /// <summary>
        /// This places a file in the user space folder that indicates that the defaults were loaded
        /// </summary>
        public void AddDefaultsLoadedFlag()
        {
            try
            {
                // This must build the same folder and file name as FolderSettingsWasLoaded, or the
                // check will not find the flag.
                string searchfolder = string.Format("{0}\\{1}\\{2}\\{3}", AppDataFolderPath, ProjectInfo.companyname, ProjectInfo.productname, ProjectInfo.VersionName);
                if (!Directory.Exists(searchfolder))
                    Directory.CreateDirectory(searchfolder);

                string filename = string.Format("{0}\\{1}.flag", searchfolder, ProjectInfo.productname);
                // The false argument overwrites any existing file, so repeated calls leave a
                // single one-line file. FolderSettingsWasLoaded checks only that the file exists,
                // not this text.
                using (StreamWriter writer = new StreamWriter(filename, false))
                {                
                    writer.WriteLine("SettingsDefaults Reset");
                    writer.Close();
                }

            }
            catch (Exception ex)
            {
                // A failure here, such as a folder that cannot be created, is logged instead of
                // thrown.
                Common.LogUtility.LogEx(ex);
            }
        }

        /// <summary>
        /// Only load settings related to the Folder Setting
        /// </summary>
        public void LoadFolderSettings()
        {
            // Copies only the four folder and library settings, leaving the toolbox settings
            // untouched.
            Properties.Settings.Default.userCustomGuide = ApplicationStartup.defaultsettings.userCustomGuide;
            Properties.Settings.Default.userBrowse = ApplicationStartup.defaultsettings.userBrowse;
            Properties.Settings.Default.userPanelBlockFolder = ApplicationStartup.defaultsettings.userPanelBlockFolder;
            Properties.Settings.Default.userPostBlockLib = ApplicationStartup.defaultsettings.userPostBlockLib;
        }

        public void LoadDefaultToolboxSettings()
        {
            // Exceptions are caught, but assignments made before the failing one stay applied, so
            // a failure can leave a mix of defaults and previous values.
            try
            {
                Properties.Settings.Default.userAngle = ApplicationStartup.defaultsettings.userAngle;
                Properties.Settings.Default.userRotation = ApplicationStartup.defaultsettings.userRotation;
                Properties.Settings.Default.userAddLabelShapes = ApplicationStartup.defaultsettings.userAddLabelShapes;
                Properties.Settings.Default.userGroupPanels = ApplicationStartup.defaultsettings.userGroupPanels;
                Properties.Settings.Default.userJustification = ApplicationStartup.defaultsettings.userJustification;
                Properties.Settings.Default.userPlaceType = ApplicationStartup.defaultsettings.userPlaceType;
                
                Properties.Settings.Default.userLabelPanelName = ApplicationStartup.defaultsettings.userLabelPanelName;
                Properties.Settings.Default.userLabelDrag = ApplicationStartup.defaultsettings.userLabelDrag;
                Properties.Settings.Default.userLabelPanelSize = ApplicationStartup.defaultsettings.userLabelPanelSize;
                Properties.Settings.Default.userLabelPanelLayer = ApplicationStartup.defaultsettings.userLabelPanelLayer;
                Properties.Settings.Default.userLabelPanelSpacing = ApplicationStartup.defaultsettings.userLabelPanelSpacing;
                Properties.Settings.Default.userLabelPanelState = ApplicationStartup.defaultsettings.userLabelPanelState;

                Properties.Settings.Default.userLabelPostPayItem = ApplicationStartup.defaultsettings.userLabelPostPayItem;
                Properties.Settings.Default.userLabelPostStation = ApplicationStartup.defaultsettings.userLabelPostStation;
                Properties.Settings.Default.userLabelPostState = ApplicationStartup.defaultsettings.userLabelPostState;
                Properties.Settings.Default.userLabelPostLayer = ApplicationStartup.defaultsettings.userLabelPostLayer;
                Properties.Settings.Default.userLabelPostSpacing = ApplicationStartup.defaultsettings.userLabelPostSpacing;

                Properties.Settings.Default.userLabelWarning = ApplicationStartup.defaultsettings.userLabelWarning;
                Properties.Settings.Default.userLabelTextStyle = ApplicationStartup.defaultsettings.userLabelTextStyle;

                Properties.Settings.Default.userHighlight = ApplicationStartup.defaultsettings.userHighlight;

                Properties.Settings.Default.userTwist = ApplicationStartup.defaultsettings.userTwist;
                Properties.Settings.Default.userZoomUsed = ApplicationStartup.defaultsettings.userZoomUsed;
                Properties.Settings.Default.userZoom = ApplicationStartup.defaultsettings.userZoom;

                Properties.Settings.Default.userDecimalPlaces = ApplicationStartup.defaultsettings.userDecimalPlaces;
                Properties.Settings.Default.userSorting = ApplicationStartup.defaultsettings.userSorting;

                Properties.Settings.Default.userConnectorLayerUsed = ApplicationStartup.defaultsettings.userConnectorLayerUsed;
                Properties.Settings.Default.userConnectorLayer = ApplicationStartup.defaultsettings.userConnectorLayer;

                Properties.Settings.Default.userAssemblyNamePrefix = ApplicationStartup.defaultsettings.userAssemblyNamePrefix;
                Properties.Settings.Default.updateCellPaths = ApplicationStartup.defaultsettings.updateCellPaths;

                Properties.Settings.Default.userConnectOnPlace = ApplicationStartup.defaultsettings.userConnectOnPlace;

                Properties.Settings.Default.userUpdateAlignmentAngle = ApplicationStartup.defaultsettings.userUpdateAlignmentAngle;
                Properties.Settings.Default.userAlignmentMove = ApplicationStartup.defaultsettings.userAlignmentMove;
                Properties.Settings.Default.userAlignmentRemove = ApplicationStartup.defaultsettings.userAlignmentRemove;
                Properties.Settings.Default.userAlignmentWarning = ApplicationStartup.defaultsettings.userAlignmentWarning;

                Properties.Settings.Default.userLabelPostCountLayer = ApplicationStartup.defaultsettings.userLabelPostLayer;

            }
            catch (System.Exception ex)
            {
                Common.LogUtility.Log("ToolboxSettings.cs - btnDefaults_Click" + ex.Message);
            }
        }
    }
}
