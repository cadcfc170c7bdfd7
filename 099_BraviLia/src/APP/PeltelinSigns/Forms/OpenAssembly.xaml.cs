/*
 * Shows a dialog that lists the sign assemblies found as files in a folder, and leaves the chosen
 * file's full path in the public path field. The constructor picks the folder from saved settings,
 * with userBrowse taking priority over userOpenPath, and fills the combo box through
 * GetAssemblies. The browse button and leaving the path text box both reload the list through
 * LoadAssemblyCombo. Choosing an entry draws its preview. Open builds path and closes the window,
 * while the close button empties path and only hides it.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Windows;
using System.Windows.Input;
using Dralelin.Properties;
using Common;
using BraviLia;
using SignsCommon;
using FolderBrowserDialog = System.Windows.Forms.FolderBrowserDialog;

namespace APP.PeltelinSigns.Forms
{
    /// <summary>
    /// Interaction logic for OpenAssembly.xaml
    /// </summary>
    public partial class OpenAssembly
    {
        /// <summary>
        /// Replaced by a new list on each reload and used as the combo box's ItemsSource.
        /// </summary>
        public List<SignAssembly> assemblies = new List<SignAssembly>();

        /// <summary>
        /// Holds the full path of the chosen assembly file, or empty when the dialog was dismissed
        /// or no name was entered.
        /// </summary>
        public string path = string.Empty;

        /// <summary>
        ///     Constructor to initialize the GUI.
        /// </summary>
        public OpenAssembly()
        {
            try
            {
                // The inner try lets the rest of the setup still run if building the UI or
                // applying the theme throws; only the message is logged.
                try
                {
                    InitializeComponent();
                    UserControlUtility.SetTheme(this);
                }
                catch (Exception ex)
                {
                    LogUtility.Log("OpenAssembly.ctor(): " + ex.Message);
                }

                DataContext = this;

                //Set the TextBox field to browse location
                if (Directory.Exists(Settings.Default.userBrowse))
                {
                    // A valid browse folder overrides the open path in memory only; the setting is
                    // not saved here.
                    Settings.Default.userOpenPath = Settings.Default.userBrowse;
                }

                //Load the list of assemblies using global function
                if (Directory.Exists(Settings.Default.userOpenPath))
                {
                    // Runs only when the folder exists, so a missing folder leaves the list empty
                    // without calling GetAssemblies and shows no error text.
                    assemblies = GetAssemblies(Settings.Default.userOpenPath);
                    cbAssembly.ItemsSource = assemblies;
                    chkSettings.IsChecked = false;
                }
            }
            catch (Exception ex)
            {
                LogUtility.Log("OpenAssembly - OpenAssembly: " + ex.Message);
            }

            // Subscribed outside the try, so the dark theme check still runs after a failed setup.
            Loaded += Form_Loaded;
        }

        private void Form_Loaded(object sender, RoutedEventArgs e)
        {
            try
            {
                if (ThemeUtility.IsWindowsInDarkMode())
                {
                    // Load Dark Theme Resource Dictionary
                    Resources.MergedDictionaries.Add(new ResourceDictionary
                    {
                        Source = new Uri("pack://application:,,,/BraviLia;component/Forms/ThemeDark.xaml",
                            UriKind.Absolute)
                    });

                    // Set Dark Theme
                    ThemeUtility.SetDarkTheme(this);
                }
            }
            catch (Exception ex)
            {
                LogUtility.LogEx(ex);
            }
        }

        private void btnOpen_Click(object sender, RoutedEventArgs e)
        {
            // Uses the combo box text rather than SelectedItem, so a typed name also works; for
            // example "C:\Signs\" and "Exit" give "C:\Signs\Exit.xml".
            path = string.IsNullOrEmpty(cbAssembly.Text)
                ? string.Empty
                : Path.Combine(tbPath.Text, cbAssembly.Text + ".xml");
            Close();
        }

        private void cbAssembly_SelectionChanged(object sender, System.Windows.Controls.SelectionChangedEventArgs e)
        {
            try
            {
                // SelectedItem can be null when the list is reset; any exception from building the
                // preview is logged and the old image stays.
                var assembly = (SignAssembly) cbAssembly.SelectedItem;
                var image = BuildPreviews.BuildPreview(assembly);
                imgAssembly.Source = image;
            }
            catch (Exception ex)
            {
                LogUtility.Log("OpenAssembly - cbAssembly_SelectionChanged: " + ex.Message);
            }
        }

        private void LoadAssemblyCombo(string folderPath)
        {
            assemblies.Clear();
            assemblies = GetAssemblies(folderPath);
            // Setting ItemsSource to null first makes the combo box drop its old items before it
            // binds the new list.
            cbAssembly.ItemsSource = null;
            cbAssembly.ItemsSource = assemblies;
        }

        private void btnSearch_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                var folderBrowser1 = new FolderBrowserDialog
                {
                    RootFolder = Environment.SpecialFolder.MyComputer,
                    SelectedPath = Settings.Default.userBrowse
                };

                // On cancel the text box, the settings and the list all stay as they were.
                if (folderBrowser1.ShowDialog() != System.Windows.Forms.DialogResult.OK)
                {
                    return;
                }

                //Create new path
                var newPath = folderBrowser1.SelectedPath;
                // Adds a trailing backslash, so "C:\Signs" becomes "C:\Signs\"; an empty path
                // stays empty.
                if (newPath.Length > 0)
                    if (newPath[newPath.Length - 1] != '\\')
                        newPath += @"\";

                //Set text field
                tbPath.Text = newPath;

                //Set userBrowse setting
                Settings.Default.userBrowse = newPath;
                // Persists the folder so the next dialog starts there.
                Settings.Default.Save();

                //Build assemblies list
                LoadAssemblyCombo(newPath);
            }
            catch (Exception ex)
            {
                LogUtility.Log("OpenAssembly - btnSearch_Click: " + ex.Message);
            }
        }

        /// <summary>
        /// Tries every file in the folder with SignAssembly.XMLOpen, not only .xml files, and keeps
        /// the non-null results; it also sets or clears the error text shown to the user.
        /// </summary>
        private List<SignAssembly> GetAssemblies(string folderPath)
        {
            var result = new List<SignAssembly>();

            if (string.IsNullOrWhiteSpace(folderPath))
            {
                var message = "Set the browse location in Tool Settings and try again.";
                SetErrorMessage(message);
                return result;
            }

            if (!Directory.Exists(folderPath))
            {
                var message = "Unable to find browse folder. Check Tool Settings and try again.";
                SetErrorMessage(message);
                return result;
            }

            // Lists the top folder only; subfolders are not searched.
            var files = Directory.GetFiles(folderPath);
            foreach (var filePath in files)
            {
                var assembly = SignAssembly.XMLOpen(filePath, false);

                if (assembly != null)
                {
                    result.Add(assembly);
                }

            }

            // An empty result shows a hint; a non-empty result clears any earlier error.
            if (result.Count == 0)
            {
                var message = "No assemblies found in folder.  Select a folder that contains assemblies.";
                SetErrorMessage(message);
            }
            else
            {
                ClearErrorMessage();
            }

            return result;
        }

        private void Window_MouseDown(object sender, MouseButtonEventArgs e)
        {
            if (e.LeftButton == MouseButtonState.Pressed)
            {
                // Pressing the left button starts dragging the window with the mouse.
                DragMove();
            }
        }

        private void SetErrorMessage(string message)
        {
            errorMessage.Text = message;
        }

        private void ClearErrorMessage()
        {
            errorMessage.Text = string.Empty;
        }

        private void buttonClose_Click(object sender, RoutedEventArgs e)
        {
            // Hide keeps the window instance alive so it can be shown again; the empty path means
            // nothing was chosen.
            path = string.Empty;
            Hide();
        }

        private void TbPath_LostFocus(object sender, RoutedEventArgs e)
        {
            try
            {
                // Reloads on every loss of focus, even when the text is unchanged; exceptions such
                // as a malformed path are logged.
                LoadAssemblyCombo(tbPath.Text);
            }
            catch (Exception ex)
            {
                LogUtility.Log("OpenAssembly - TbPath_LostFocus: " + ex.Message);
            }
        }
    }
}
