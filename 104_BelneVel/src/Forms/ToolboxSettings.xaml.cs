/*
 * Settings panel for the signs toolbox that applies the theme and hides the alignment, station,
 * zoom, ORD and tooltip controls when built, stores label captions in the user settings, then
 * marks itself ready. Picker handlers get a folder or a .dwg library from shared dialog helpers,
 * check the choice, and write the same path to a user setting and a local-machine setting. Other
 * handlers refresh panel definitions when the custom guide text changes, re-sort assemblies,
 * restore defaults, switch the theme, and open the signs XML, the defaults file or the log.
 */
using Autodesk.AutoCAD.Interop.Common;
using BelneVel.Properties;
using BelneVel.UI;
using BelneVel.UI.Commands;
using System;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using Application = Autodesk.AutoCAD.ApplicationServices.Application;
using Autodesk.AutoCAD.DatabaseServices;
using FDOConfiguration = BelneVel.Common.Configuration;
using BelneVel.Common;

namespace BelneVel.Forms
{
    /// <summary>
    /// Interaction logic for ToolboxSettings.xaml
    /// </summary>
    public partial class ToolboxSettings : UserControl
    {

        /// <summary>
        /// Store to determine if UI is in proper state
        /// </summary>
        private bool isInitialized = false;

        /// <summary>
        /// InitializeComponent must run first because InitializeUI sets properties on the named
        /// controls it creates.
        /// </summary>
        public ToolboxSettings()
        {

            InitializeComponent();
            InitializeUI();
        }
        /// <summary>
        /// Initialize our settings form
        /// </summary>
        private void InitializeUI()
        {
            // An exception part way leaves isInitialized false, so the handlers that test it do
            // nothing; the exception itself is discarded without logging.
            try
            {
                UserControlUtility.SetTheme(this);

                // These controls are set to Hidden rather than Collapsed, so they still take up
                // their layout space; C3DFileLocations is the only one here left visible.
                labelAlignment.Visibility = Visibility.Hidden;
                cboAlignment.Visibility = Visibility.Hidden;
                labelStationPrecision.Visibility = Visibility.Hidden;
                cboStationPrecision.Visibility = Visibility.Hidden;
                labelZoomView.Visibility = Visibility.Hidden;
                cboZoomView.Visibility = Visibility.Hidden;
                C3DFileLocations.Visibility = Visibility.Visible;
                ORDFileLocations.Visibility = Visibility.Hidden;

                borderShowToolTips.Visibility = Visibility.Hidden;

                // The caption strings go into the settings object, not onto controls, and are
                // overwritten each time the panel is constructed.
                Properties.Settings.Default.userBrowseLabel = "Browse Folder: ";
                Properties.Settings.Default.userCustomGuideLabel = "Custom Guide File: ";
                Properties.Settings.Default.userPostBlockLabel = "Post Block Library:";
                Properties.Settings.Default.userPanelBlockFolderLabel = "Panel Block Folder:";

                // Set last, so it becomes true only after every step above has succeeded.
                isInitialized = true;
            }
            catch
            {
                isInitialized = false;
            }

        }
        #region Properties ------------------------------------------------------------------------
        private string PeltelinSignsXmlDocPath
        {
            get
            {
                // The path is built by joining the executable folder and the file name with a
                // backslash; the notepad button and block validation both use it.
                return ApplicationFolders.AppExecutable + "\\Peltelin.Signs.xml";
            }
        }
        private string DocFolder
        {
            get
            {
                // Read from the shared application settings on each access rather than cached in
                // this control.
                return PeltelinSigns.appSettings.DocFolder;
            }
        }
        private string DefaultsPath
        {
            get
            {
                // Opened by the defaults XML button through the shell.
                return PeltelinSigns.appSettings.DefaultsPath;
            }
        }
        #endregion Properties
        #region Button Events ---------------------------------------------------------------------
        private void btnBrowseFolder_Click(object sender, RoutedEventArgs e)
        {
            // This guard reads the framework's IsInitialized property, not the isInitialized field
            // set by InitializeUI.
            if (!IsInitialized) return;

            string result = GUI.GUIUtility.BrowseLocalFolder();
            // A cancelled or empty selection leaves both settings unchanged.
            if (string.IsNullOrEmpty(result)) return;

            // The user-level and local-machine settings receive the same folder.
            BelneVel.Properties.Settings.Default.userBrowse = result;

            // update the local machine settings
            BelneVel.Properties.Settings.Default.LocalBrowse = result;

        }

        /// <summary>
        /// This is called when the user gives in a custom guide.
        /// The file is saved in the settings and the panel definitions are refreshed.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void btnCustom_Click(object sender, RoutedEventArgs e)
        {
           
                // The dialog starts at the post block library path, and a rejected name highlights
                // the post block library controls, because ValidateFileName always targets those.
                string filetext = "Block";
                string filetype = "dwg";

                string result = GUI.GUIUtility.OpenFile(
                    "Browse Guide Signs " + filetext + " Library",
                    BelneVel.Properties.Settings.Default.userPostBlockLib,
                    "Project Files (*." + filetype + ")|*." + filetype + "",
                    false);

            // No file has been indicated
            if (!ValidateFileName(result, "." + filetype)) return;

            // Both settings are set before the panel definitions are refreshed; this handler has
            // no isInitialized check and no try/catch, so a failure here reaches WPF.
            BelneVel.Properties.Settings.Default.LocalCustomGuide = result;
            BelneVel.Properties.Settings.Default.userCustomGuide = result;

            PeltelinSigns.appSettings.RefreshPanelDefs();
        }
        /// <summary>
        /// User Changed the Post Cell Library
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void btnPostBlockLib_Click(object sender, RoutedEventArgs e)
        {
            // Does nothing when InitializeUI did not finish.
            if (!isInitialized) return;

            string filetext = "Block";
            string filetype = "dwg";

            // Failures from the dialog or from writing settings are logged rather than shown.
            try
            {
                string result = GUI.GUIUtility.OpenFile(
                    "Browse Post " + filetext + " Library",
                    BelneVel.Properties.Settings.Default.userPostBlockLib,
                    "Project Files (*." + filetype + ")|*." + filetype + "",
                    false);

                // Check to validated that we have a file name with the expected extension
                if (!ValidateFileName(result, "." + filetype)) return;
                // Reached only when ValidateFileName accepted the name; user and local settings
                // get the same path.
                BelneVel.Properties.Settings.Default.userPostBlockLib = result;
                BelneVel.Properties.Settings.Default.LocalPostBlockLib = result;
            }
            catch (Exception ex)
            {
                LogUtility.LogEx(ex);
            }

        }
        /// <summary>
        /// Assigns the folder that holds the panel blocks
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void btnPanelBlockFolder_Click(object sender, RoutedEventArgs e)
        {
            if (!isInitialized) return;

            try
            {
                string result = GUI.GUIUtility.BrowseLocalFolder();
                // A cancelled or empty folder choice leaves both settings untouched.
                if (string.IsNullOrEmpty(result)) return;

                BelneVel.Properties.Settings.Default.userPanelBlockFolder = result;

                // update the local machine settings
                BelneVel.Properties.Settings.Default.LocalPanelBlockFolder = result;



            }
            catch (Exception ex)
            {
                LogUtility.LogEx(ex);
            }


        }

        /// <summary>
        /// Validates that the file name is given and has the expected extension
        /// </summary>
        /// <param name="filename"></param>
        private bool ValidateFileName(string filename, string filetype)
        {
            // Whitespace-only names count as empty. The extension test is a substring match on the
            // whole path: with ".dwg", "lib.dwg" passes, "lib.dxf" fails, and a path holding
            // ".dwg" anywhere also passes.
            if (string.IsNullOrWhiteSpace(filename))
            {
                ShowPanelPostCellPathError("File name is empty. Please try again.", labelPostBlockLib, tbPostBlockLib);
                return false;
            }
            else if (!filename.Contains(filetype))
            {
                ShowPanelPostCellPathError(filename + " does not appear to be a cel library.", labelPostBlockLib, tbPostBlockLib);
                return false;
            }

            return true;
        }

        /// <summary>
        /// Shows an error highlighting the library text box.
        /// </summary>
        /// <param name="errormessage">Message returned from function</param>
        private void ShowPanelPostCellPathError(string errormessage, FrameworkElement feLabel, FrameworkElement feTextBox)
        {
            // Shows the message, then recolours the label's foreground and the text box's border
            // through HighlightStep using those property paths.
            Active.InfoMessage(errormessage);
            ToolboxCommon.HighlightStep(feLabel, "Foreground.Color", false);
            ToolboxCommon.HighlightStep(feTextBox, "(Border.BorderBrush).(SolidColorBrush.Color)", false);
        }
        /// <summary>
        /// Called to sort the assemblies
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void cbSorting_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            // Runs on every selection change; the new selection is not passed to SortAssemblies.
            PeltelinSigns.SortAssemblies();
        }

        /// <summary>
        /// Restores the default folder and toolbox settings
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void btnDefaults_Click(object sender, RoutedEventArgs e)
        {
            // Folder settings are loaded before the toolbox defaults, using a SettingsUtility
            // constructed with true.
            SettingsUtility settingsUtility = new SettingsUtility(true);

            settingsUtility.LoadFolderSettings();
            settingsUtility.LoadDefaultToolboxSettings();
        }
        #endregion Button Events -------------------------------------------------------------------
        #region Text Changed Events ---------------------------------------------------------------
        /// <summary>
        /// Called when file is selected.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void tbCustom_TextChanged(object sender, TextChangedEventArgs e)
        {
            // Fires on every text change, refreshing the shared application settings' panel
            // definitions first and then the toolbox assembly's.
            PeltelinSigns.appSettings.RefreshPanelDefs();
            SignsApp.peltelinSigns.toolboxAssembly.RefreshPanelDefs();
        }
        #endregion Text Changed Events
        #region Additional Buttons ----------------------------------------------------------------- 
        private void btnPELTELINSignsXml_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                // Always opens in notepad.exe whatever the file association is; a start failure is
                // only logged.
                System.Diagnostics.Process.Start("notepad.exe", PeltelinSignsXmlDocPath);
            }
            catch (Exception ex)
            {
                LogUtility.LogEx(ex);
            }
        }
        private void btnSettingsDefaultXml_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                // UseShellExecute makes Windows open the defaults file with its associated program
                // rather than run it as an executable.
                System.Diagnostics.Process.Start(new System.Diagnostics.ProcessStartInfo(DefaultsPath) { UseShellExecute = true });
            }
            catch (Exception ex)
            {
                LogUtility.LogEx(ex);
            }
        }
        private void btnErrorLog_Click(object sender, RoutedEventArgs e)
        {
            // Opening the file is left entirely to LogUtility.
            LogUtility.OpenLogFile();
        }
        private void btnValidateBlocks_Click(object sender, RoutedEventArgs e)
        {
            // Checks blocks against the same XML file that the notepad button opens.
            CellValidation.ValidateCellsAvailable(PeltelinSignsXmlDocPath);
        }
        private void cbTheme_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            // The chosen item is not read here; SetTheme is called on the shared toolbox instance.
            SignsApp.peltelinSigns.SetTheme();
        }
        #endregion Additional Buttons
    }
}
