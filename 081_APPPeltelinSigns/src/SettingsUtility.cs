/*
 * Loads default settings from SettingsDefault.xml into Dralelin.Properties.Settings.Default and
 * tracks whether that has happened with a flag file. The constructor resolves the file through
 * ApplicationFolders, can ask the user to confirm, and keeps the XML root in settingsXE.
 * LoadFolderSettings and LoadDefaultToolboxSettings then copy that root's child elements into the
 * settings, so they must run after construction. AddDefaultsLoadedFlag writes a flag file under
 * the roaming application data folder, and FolderSettingsWasLoaded checks for it. Values are only
 * assigned in memory, and this class never calls Save on the settings object.
 */
using Common;
using SignsCommon;
using System;
using System.IO;
using System.Xml.Linq;

namespace APP.PeltelinSigns
{
    public class SettingsUtility
    {
        private string path { get; set; }
        private XDocument xdocument { get; set; }
        private XElement settingsXE { get; set; }
        /// <summary>
        /// Returns true only when both the versioned folder and the flag file exist. The flag's
        /// contents are never read.
        /// </summary>
        public bool FolderSettingsWasLoaded()
        {
            // This path must match the one built in AddDefaultsLoadedFlag. It includes the file
            // version, so a build with a different FileVersion looks for its own folder and
            // reports false until its own flag is written.
            string primaryDir = $"{AppDataFolderPath}\\{ProjectInfo.companyname}\\{ProjectInfo.productname}\\{ProjectInfo.VersionName}";

            if (!Directory.Exists(primaryDir))
            {
                return false;
            }

            // This local path hides the path property, which holds the settings XML location.
            string path = $"{primaryDir}\\{ProjectInfo.productname}.flag";

            if (!File.Exists(path))
            {
                return false;
            }

            return true;
        }
        /// <summary>
        /// Any failure or cancel leaves settingsXE null, and then neither Load method changes a
        /// setting.
        /// </summary>
        public SettingsUtility(bool showMessageBox)
        {
            ApplicationFolders appFolder = new ApplicationFolders();
            // A null or empty result ends construction here, leaving xdocument and settingsXE
            // null.
            path = appFolder.SetFilePath("SettingsDefault.xml", showMessageBox);

            if (string.IsNullOrEmpty(path))
            {
                return;
            }

            // The confirmation appears only in interactive mode, and a silent construction loads
            // straight away. Cancel, or closing the box, counts as anything other than OK and
            // stops the load.
            if (showMessageBox)
            {
                var checkResult = System.Windows.MessageBox.Show("Load all default settings?",
                "Load Default",
                System.Windows.MessageBoxButton.OKCancel);

                if (checkResult != System.Windows.MessageBoxResult.OK)
                {
                    return;
                }
            }
            // showMessageBox is passed on so that a file that fails to parse is reported only in
            // interactive mode.
            xdocument = XDocHelpers.LoadXDocument(path, showMessageBox);
            if (xdocument == null)
            {
                return;
            }

            // SetSettingsXE is called without showMessageBox, so a document with no root fails
            // silently even in interactive mode. Every setting is read as a direct child of this
            // root.
            settingsXE = XDocHelpers.SetSettingsXE(xdocument);

            if (settingsXE == null)
            {
                return;
            }
        }

        /// <summary>
        /// This is the current user's roaming application data folder, for example
        /// C:\Users\name\AppData\Roaming, and it is the base of the flag folder.
        /// </summary>
        private string AppDataFolderPath => Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData);
        /// <summary>
        /// Any I/O failure is logged and swallowed, so callers cannot tell whether the flag was
        /// written and FolderSettingsWasLoaded may still return false afterwards.
        /// </summary>
        public void AddDefaultsLoadedFlag()
        {
            try
            {
                string primaryDir = $"{AppDataFolderPath}\\{ProjectInfo.companyname}\\{ProjectInfo.productname}\\{ProjectInfo.VersionName}";

                if (!Directory.Exists(primaryDir))
                {
                    // CreateDirectory also creates any missing company or product parent folders.
                    Directory.CreateDirectory(primaryDir);
                }

                string path = $"{primaryDir}\\{ProjectInfo.productname}.flag";
                // append false overwrites an existing flag instead of adding another line to it.
                using (StreamWriter sw = new StreamWriter(path, false))
                {
                    sw.WriteLine("SettingsDefaults Reset");
                    sw.Close();
                }
            }
            catch (Exception ex)
            {
                Common.LogUtility.LogEx(ex);
            }
        }

        /// <summary>
        /// Copies the four folder and library settings as raw strings. Each element is optional,
        /// and a missing element leaves the current value unchanged.
        /// </summary>
        public void LoadFolderSettings()
        {
            // When construction failed or was cancelled, nothing is changed here.
            if (settingsXE == null) return;
            if (settingsXE.Element("userCustomGuide") != null)
            {
                // The element's text is stored as it is, so an empty element sets an empty string
                // rather than being skipped.
                Dralelin.Properties.Settings.Default.userCustomGuide = settingsXE.Element("userCustomGuide").Value;
            }

            if (settingsXE.Element("userBrowse") != null)
            {
                Dralelin.Properties.Settings.Default.userBrowse = settingsXE.Element("userBrowse").Value;
            }

            if (settingsXE.Element("userPanelBlockFolder") != null)
            {
                Dralelin.Properties.Settings.Default.userPanelBlockFolder = settingsXE.Element("userPanelBlockFolder").Value;
            }

            if (settingsXE.Element("userPostBlockLib") != null)
            {
                Dralelin.Properties.Settings.Default.userPostBlockLib = settingsXE.Element("userPostBlockLib").Value;
            }
        }

        /// <summary>
        /// Copies the toolbox settings inside a single try block, in the order written. If one
        /// value fails to parse, for example userAngle "abc" throwing FormatException, the settings
        /// already assigned keep their new values and every later element is skipped. If settingsXE
        /// is null, the first Element call throws and nothing is assigned.
        /// </summary>
        public void LoadDefaultToolboxSettings()
        {
            try
            {
                if (settingsXE.Element("userAngle") != null)
                {
                    // double.Parse uses the current culture, so the text "1.5" reads as 1.5 only
                    // where the decimal separator is a point.
                    Dralelin.Properties.Settings.Default.userAngle = double.Parse(settingsXE.Element("userAngle").Value);
                }

                if (settingsXE.Element("userRotation") != null)
                {
                    // String settings such as rotation, justification and place type are copied
                    // unvalidated, and any later checks happen where they are read.
                    Dralelin.Properties.Settings.Default.userRotation = settingsXE.Element("userRotation").Value;
                }

                if (settingsXE.Element("userAddLabelShapes") != null)
                {
                    // Only "true", in any letter case, gives true. "1", "yes", " true" with a
                    // space, or an empty element all give false without raising an error.
                    Dralelin.Properties.Settings.Default.userAddLabelShapes = settingsXE.Element("userAddLabelShapes").Value.ToLower() == "true" ? true : false;
                }

                if (settingsXE.Element("userGroupPanels") != null)
                {
                    Dralelin.Properties.Settings.Default.userGroupPanels = settingsXE.Element("userGroupPanels").Value.ToLower() == "true" ? true : false;
                }

                if (settingsXE.Element("userJustification") != null)
                {
                    Dralelin.Properties.Settings.Default.userJustification = settingsXE.Element("userJustification").Value;
                }

                if (settingsXE.Element("userPlaceType") != null)
                {
                    Dralelin.Properties.Settings.Default.userPlaceType = settingsXE.Element("userPlaceType").Value;
                }

                if (settingsXE.Element("userLabelPanelName") != null)
                {
                    Dralelin.Properties.Settings.Default.userLabelPanelName = settingsXE.Element("userLabelPanelName").Value.ToLower() == "true" ? true : false;
                }

                if (settingsXE.Element("userLabelDrag") != null)
                {
                    Dralelin.Properties.Settings.Default.userLabelDrag = settingsXE.Element("userLabelDrag").Value;
                }

                if (settingsXE.Element("userLabelPanelSize") != null)
                {
                    Dralelin.Properties.Settings.Default.userLabelPanelSize = settingsXE.Element("userLabelPanelSize").Value.ToLower() == "true" ? true : false;
                }

                if (settingsXE.Element("userLabelPanelLayer") != null)
                {
                    Dralelin.Properties.Settings.Default.userLabelPanelLayer = settingsXE.Element("userLabelPanelLayer").Value;
                }

                if (settingsXE.Element("userLabelPanelSpacing") != null)
                {
                    // Spacing is parsed like userAngle, so a bad number here also stops all of the
                    // settings that follow.
                    Dralelin.Properties.Settings.Default.userLabelPanelSpacing = double.Parse(settingsXE.Element("userLabelPanelSpacing").Value);
                }

                if (settingsXE.Element("userLabelPanelState") != null)
                {
                    Dralelin.Properties.Settings.Default.userLabelPanelState = settingsXE.Element("userLabelPanelState").Value.ToLower() == "true" ? true : false;
                }

                if (settingsXE.Element("userLabelPostPayItem") != null)
                {
                    Dralelin.Properties.Settings.Default.userLabelPostPayItem = settingsXE.Element("userLabelPostPayItem").Value.ToLower() == "true" ? true : false;
                }

                if (settingsXE.Element("userLabelPostStation") != null)
                {
                    Dralelin.Properties.Settings.Default.userLabelPostStation = settingsXE.Element("userLabelPostStation").Value.ToLower() == "true" ? true : false;
                }

                if (settingsXE.Element("userLabelPostState") != null)
                {
                    Dralelin.Properties.Settings.Default.userLabelPostState = settingsXE.Element("userLabelPostState").Value.ToLower() == "true" ? true : false;
                }

                if (settingsXE.Element("userLabelPostLayer") != null)
                {
                    Dralelin.Properties.Settings.Default.userLabelPostLayer = settingsXE.Element("userLabelPostLayer").Value;
                }

                if (settingsXE.Element("userLabelPostSpacing") != null)
                {
                    Dralelin.Properties.Settings.Default.userLabelPostSpacing = double.Parse(settingsXE.Element("userLabelPostSpacing").Value);
                }

                if (settingsXE.Element("userLabelWarning") != null)
                {
                    Dralelin.Properties.Settings.Default.userLabelWarning = settingsXE.Element("userLabelWarning").Value.ToLower() == "true" ? true : false;
                }

                if (settingsXE.Element("userLabelTextStyle") != null)
                {
                    Dralelin.Properties.Settings.Default.userLabelTextStyle = settingsXE.Element("userLabelTextStyle").Value;
                }

                if (settingsXE.Element("userHighlight") != null)
                {
                    Dralelin.Properties.Settings.Default.userHighlight = settingsXE.Element("userHighlight").Value.ToLower() == "true" ? true : false;
                }

                if (settingsXE.Element("userTwist") != null)
                {
                    Dralelin.Properties.Settings.Default.userTwist = settingsXE.Element("userTwist").Value.ToLower() == "true" ? true : false;
                }

                if (settingsXE.Element("userZoomUsed") != null)
                {
                    Dralelin.Properties.Settings.Default.userZoomUsed = settingsXE.Element("userZoomUsed").Value.ToLower() == "true" ? true : false;
                }

                if (settingsXE.Element("userZoom") != null)
                {
                    // The zoom factor is parsed as a double, while userZoomUsed above decides
                    // whether it applies.
                    Dralelin.Properties.Settings.Default.userZoom = double.Parse(settingsXE.Element("userZoom").Value);
                }

                if (settingsXE.Element("userDecimalPlaces") != null)
                {
                    // Decimal places are stored as text and are not parsed, so a non-numeric value
                    // is accepted here.
                    Dralelin.Properties.Settings.Default.userDecimalPlaces = settingsXE.Element("userDecimalPlaces").Value;
                }

                if (settingsXE.Element("userSorting") != null)
                {
                    Dralelin.Properties.Settings.Default.userSorting = settingsXE.Element("userSorting").Value;
                }

                if (settingsXE.Element("userConnectorLayerUsed") != null)
                {
                    Dralelin.Properties.Settings.Default.userConnectorLayerUsed = settingsXE.Element("userConnectorLayerUsed").Value.ToLower() == "true" ? true : false;
                }

                if (settingsXE.Element("userConnectorLayer") != null)
                {
                    Dralelin.Properties.Settings.Default.userConnectorLayer = settingsXE.Element("userConnectorLayer").Value;
                }

                if (settingsXE.Element("userAssemblyNamePrefix") != null)
                {
                    // The assembly name prefix is copied verbatim, including any leading or
                    // trailing spaces.
                    Dralelin.Properties.Settings.Default.userAssemblyNamePrefix = settingsXE.Element("userAssemblyNamePrefix").Value;
                }

                if (settingsXE.Element("userConnectOnPlace") != null)
                {
                    Dralelin.Properties.Settings.Default.userConnectOnPlace = settingsXE.Element("userConnectOnPlace").Value.ToLower() == "true" ? true : false;
                }

                if (settingsXE.Element("userUpdateAlignmentAngle") != null)
                {
                    Dralelin.Properties.Settings.Default.userUpdateAlignmentAngle = settingsXE.Element("userUpdateAlignmentAngle").Value.ToLower() == "true" ? true : false;
                }

                if (settingsXE.Element("userAlignmentMove") != null)
                {
                    Dralelin.Properties.Settings.Default.userAlignmentMove = settingsXE.Element("userAlignmentMove").Value.ToLower() == "true" ? true : false;
                }

                if (settingsXE.Element("userAlignmentRemove") != null)
                {
                    Dralelin.Properties.Settings.Default.userAlignmentRemove = settingsXE.Element("userAlignmentRemove").Value.ToLower() == "true" ? true : false;
                }

                // This is the last setting read, so a parse failure anywhere above leaves it
                // unchanged.
                if (settingsXE.Element("userAlignmentWarning") != null)
                {
                    Dralelin.Properties.Settings.Default.userAlignmentWarning = settingsXE.Element("userAlignmentWarning").Value.ToLower() == "true" ? true : false;
                }
            }
            catch (Exception ex)
            {
                // Only the exception message is logged, without the stack trace that LogEx records
                // in AddDefaultsLoadedFlag.
                Common.LogUtility.Log("ToolboxSettings.cs - btnDefaults_Click" + ex.Message);
            }
        }
    }
}
