/*
 * Copies values from a SettingsDefault.xml file into Settings.Default, and records with a flag
 * file under the user's roaming application-data folder that defaults have been applied. The
 * constructor resolves and loads the XML into settingsXE, asking for confirmation when
 * showMessageBox is true; LoadFolderSettings and LoadDefaultToolboxSettings then read from
 * settingsXE and change nothing if it stayed null. FolderSettingsWasLoaded and
 * AddDefaultsLoadedFlag build the same folder and file name, so the first reports what the second
 * writes.
 */
using APP.PeltelinSigns;
using Dralelin.Properties;
using SignsCommon;
using System.IO;
using System.Windows;
using System.Xml.Linq;

namespace BraviLia
{
    public class SettingsUtility
    {
        /// <summary>
        /// Path returned by ApplicationFolders.SetFilePath; a null or empty value stops the
        /// constructor before anything is loaded.
        /// </summary>
        private string path { get; set; }

        private XDocument xdocument { get; set; }

        /// <summary>
        /// Element whose children hold one setting each, each child named after the Settings
        /// property it sets; null when loading stopped early.
        /// </summary>
        private XElement settingsXE { get; set; }

        private string AppDataFolderPath
        {
            get
            {
                // Roaming per-user application data folder, the root under which the flag file is
                // kept.
                return System.Environment.GetFolderPath(System.Environment.SpecialFolder.ApplicationData);
            }
        }

        public bool FolderSettingsWasLoaded()
        {
            // The folder is AppData\companyname\productname\VersionName from ProjectInfo, so each
            // version keeps its own flag.
            string companyFolder = string.Format("{0}\\{1}\\{2}\\{3}", AppDataFolderPath, ProjectInfo.companyname, ProjectInfo.productname, ProjectInfo.VersionName);
            if (!Directory.Exists(companyFolder))
            {
                return false;
            }
            //defaults flag file
            if (!File.Exists(string.Format("{0}\\{1}.flag", companyFolder, ProjectInfo.productname)))
            {
                // A folder that exists but has no productname.flag file inside also counts as not
                // loaded.
                return false;
            }
            // True only when the flag file exists; its contents are never read.
            return true;
        }

        public void AddDefaultsLoadedFlag()
        {
            try
            {
                // This path must match the one in FolderSettingsWasLoaded, or the flag written
                // here would never be found.
                string companyFolder = string.Format("{0}\\{1}\\{2}\\{3}", AppDataFolderPath, ProjectInfo.companyname, ProjectInfo.productname, ProjectInfo.VersionName);
                // Create folder if not exists
                if (!Directory.Exists(companyFolder))
                {
                    Directory.CreateDirectory(companyFolder);
                }
                // The false argument overwrites any existing flag file instead of appending, so
                // repeated calls leave a single line.
                using (StreamWriter writer = new StreamWriter(string.Format("{0}\\{1}.flag", companyFolder, ProjectInfo.productname), false))
                {
                    writer.WriteLine("SettingsDefaults Reset");
                    writer.Close();
                }
            }
            catch (System.Exception ex)
            {
                // Any failure is logged and swallowed and leaves no flag, so
                // FolderSettingsWasLoaded keeps returning false.
                Common.LogUtility.LogEx(ex);
            }
        }

        /// <summary>
        /// Every early return leaves settingsXE null, whether from no file path, the user
        /// cancelling, or the document failing to load; LoadDefaultToolboxSettings checks for this,
        /// and so does LoadFolderSettings.
        /// </summary>
        public SettingsUtility(bool showMessageBox)
        {
            ApplicationFolders appfolders = new ApplicationFolders();
            // showMessageBox is passed on to the path lookup as well as to the document load
            // below.
            path = appfolders.SetFilePath("SettingsDefault.xml", showMessageBox);
            if (string.IsNullOrEmpty(path))
            {
                return;
            }
            // Without a message box the defaults load without asking; with one, any answer other
            // than OK stops here.
            if (showMessageBox)
            {
                if (System.Windows.MessageBox.Show("Load all default settings?", "Load Default", MessageBoxButton.OKCancel) != MessageBoxResult.OK)
                {
                    return;
                }
            }
            xdocument = XDocHelpers.LoadXDocument(path, showMessageBox);
            if (xdocument == null)
            {
                return;
            }
            settingsXE = XDocHelpers.SetSettingsXE(xdocument, false);
        }

        public void LoadFolderSettings()
        {
            // Settings whose element is absent keep their current value; a null settingsXE returns
            // quietly, with no error box, unlike LoadDefaultToolboxSettings.
            if (settingsXE == null) return;
            // Only these four folder and library settings are read here; the toolbox settings are
            // left to LoadDefaultToolboxSettings.
            if (settingsXE.Element("userCustomGuide") != null) Settings.Default.userCustomGuide = settingsXE.Element("userCustomGuide").Value;
            if (settingsXE.Element("userBrowse") != null) Settings.Default.userBrowse = settingsXE.Element("userBrowse").Value;
            if (settingsXE.Element("userPanelBlockFolder") != null) Settings.Default.userPanelBlockFolder = settingsXE.Element("userPanelBlockFolder").Value;
            if (settingsXE.Element("userPostBlockLib") != null) Settings.Default.userPostBlockLib = settingsXE.Element("userPostBlockLib").Value;
        }

        public void LoadDefaultToolboxSettings(bool showMessageBox = true)
        {
            try
            {
                // A null settingsXE means the constructor stopped early; the error box appears
                // only when showMessageBox is true.
                if (settingsXE == null)
                {
                    if (showMessageBox)
                    {
                        System.Windows.MessageBox.Show("Failed to load \"SettingsDefault.xml\".", "Error",
                    MessageBoxButton.OK, MessageBoxImage.Hand);
                    }
                    return;
                }
                // Numbers go through double.Parse, so <userAngle>45</userAngle> gives 45.0, while
                // text that does not parse throws into the catch below: settings assigned before
                // that element keep their new values and every one after it is skipped.
                if (settingsXE.Element("userAngle") != null) Settings.Default.userAngle = double.Parse(settingsXE.Element("userAngle").Value);
                // Text settings are copied exactly as written, so an empty element sets an empty
                // string.
                if (settingsXE.Element("userRotation") != null) Settings.Default.userRotation = settingsXE.Element("userRotation").Value;
                // Booleans compare the lowercased text with "true", so "True" or "TRUE" give true,
                // and any other text such as "yes" or "1" gives false without raising an error.
                if (settingsXE.Element("userAddLabelShapes") != null) Settings.Default.userAddLabelShapes = settingsXE.Element("userAddLabelShapes").Value.ToLower() == "true" ? true : false;
                if (settingsXE.Element("userGroupPanels") != null) Settings.Default.userGroupPanels = settingsXE.Element("userGroupPanels").Value.ToLower() == "true" ? true : false;
                if (settingsXE.Element("userJustification") != null) Settings.Default.userJustification = settingsXE.Element("userJustification").Value;
                if (settingsXE.Element("userPlaceType") != null) Settings.Default.userPlaceType = settingsXE.Element("userPlaceType").Value;
                if (settingsXE.Element("userLabelPanelName") != null) Settings.Default.userLabelPanelName = settingsXE.Element("userLabelPanelName").Value.ToLower() == "true" ? true : false;
                if (settingsXE.Element("userLabelDrag") != null) Settings.Default.userLabelDrag = settingsXE.Element("userLabelDrag").Value;
                if (settingsXE.Element("userLabelPanelSize") != null) Settings.Default.userLabelPanelSize = settingsXE.Element("userLabelPanelSize").Value.ToLower() == "true" ? true : false;
                if (settingsXE.Element("userLabelPanelLayer") != null) Settings.Default.userLabelPanelLayer = settingsXE.Element("userLabelPanelLayer").Value;
                if (settingsXE.Element("userLabelPanelSpacing") != null) Settings.Default.userLabelPanelSpacing = double.Parse(settingsXE.Element("userLabelPanelSpacing").Value);
                if (settingsXE.Element("userLabelPanelState") != null) Settings.Default.userLabelPanelState = settingsXE.Element("userLabelPanelState").Value.ToLower() == "true" ? true : false;
                if (settingsXE.Element("userLabelPostPayItem") != null) Settings.Default.userLabelPostPayItem = settingsXE.Element("userLabelPostPayItem").Value.ToLower() == "true" ? true : false;
                if (settingsXE.Element("userLabelPostStation") != null) Settings.Default.userLabelPostStation = settingsXE.Element("userLabelPostStation").Value.ToLower() == "true" ? true : false;
                if (settingsXE.Element("userLabelPostState") != null) Settings.Default.userLabelPostState = settingsXE.Element("userLabelPostState").Value.ToLower() == "true" ? true : false;
                if (settingsXE.Element("userLabelPostLayer") != null) Settings.Default.userLabelPostLayer = settingsXE.Element("userLabelPostLayer").Value;
                if (settingsXE.Element("userLabelPostSpacing") != null) Settings.Default.userLabelPostSpacing = double.Parse(settingsXE.Element("userLabelPostSpacing").Value);
                if (settingsXE.Element("userLabelJigLayer") != null) Settings.Default.userLabelJigLayer = settingsXE.Element("userLabelJigLayer").Value;
                if (settingsXE.Element("userAssemblyLayoutSpacingFrontBack") != null) Settings.Default.userAssemblyLayoutSpacingFrontBack = double.Parse(settingsXE.Element("userAssemblyLayoutSpacingFrontBack").Value);
                if (settingsXE.Element("userAssemblyLayoutSpacingHorizontal") != null) Settings.Default.userAssemblyLayoutSpacingHorizontal = double.Parse(settingsXE.Element("userAssemblyLayoutSpacingHorizontal").Value);
                if (settingsXE.Element("userAssemblyLayoutSpacingVertical") != null) Settings.Default.userAssemblyLayoutSpacingVertical = double.Parse(settingsXE.Element("userAssemblyLayoutSpacingVertical").Value);
                if (settingsXE.Element("userLabelWarning") != null) Settings.Default.userLabelWarning = settingsXE.Element("userLabelWarning").Value.ToLower() == "true" ? true : false;
                if (settingsXE.Element("userLabelTextStyle") != null) Settings.Default.userLabelTextStyle = settingsXE.Element("userLabelTextStyle").Value;
                if (settingsXE.Element("userHighlight") != null) Settings.Default.userHighlight = settingsXE.Element("userHighlight").Value.ToLower() == "true" ? true : false;
                if (settingsXE.Element("userZoomUsed") != null) Settings.Default.userZoomUsed = settingsXE.Element("userZoomUsed").Value.ToLower() == "true" ? true : false;
                if (settingsXE.Element("userZoom") != null) Settings.Default.userZoom = double.Parse(settingsXE.Element("userZoom").Value);
                if (settingsXE.Element("userConnectorLayerUsed") != null) Settings.Default.userConnectorLayerUsed = settingsXE.Element("userConnectorLayerUsed").Value.ToLower() == "true" ? true : false;
                if (settingsXE.Element("userConnectorLayer") != null) Settings.Default.userConnectorLayer = settingsXE.Element("userConnectorLayer").Value;
                if (settingsXE.Element("userAssemblyNamePrefix") != null) Settings.Default.userAssemblyNamePrefix = settingsXE.Element("userAssemblyNamePrefix").Value;
                if (settingsXE.Element("userConnectOnPlace") != null) Settings.Default.userConnectOnPlace = settingsXE.Element("userConnectOnPlace").Value.ToLower() == "true" ? true : false;
                if (settingsXE.Element("userUpdateAlignmentAngle") != null) Settings.Default.userUpdateAlignmentAngle = settingsXE.Element("userUpdateAlignmentAngle").Value.ToLower() == "true" ? true : false;
                if (settingsXE.Element("userAlignmentMove") != null) Settings.Default.userAlignmentMove = settingsXE.Element("userAlignmentMove").Value.ToLower() == "true" ? true : false;
                if (settingsXE.Element("userAlignmentRemove") != null) Settings.Default.userAlignmentRemove = settingsXE.Element("userAlignmentRemove").Value.ToLower() == "true" ? true : false;
                if (settingsXE.Element("userAlignmentWarning") != null) Settings.Default.userAlignmentWarning = settingsXE.Element("userAlignmentWarning").Value.ToLower() == "true" ? true : false;
            }
            catch (System.Exception ex)
            {
                // The exception is logged and swallowed, so the caller carries on with whatever
                // settings were assigned before it.
                Common.LogUtility.LogEx(ex);
            }
        }
    }
}
