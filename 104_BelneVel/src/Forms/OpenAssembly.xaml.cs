/*
 * Lets the user choose a sign assembly from a folder of XML files and hands its file path back
 * through the public path field. The constructor picks a start folder from settings. GetAssemblies
 * then tries every file in that folder with SignAssembly.XMLOpen, keeping those that load, and the
 * results fill cbAssembly. Selecting an entry renders a preview. Browsing or editing tbPath
 * rebuilds the list through LoadAssemblyCombo. Open stores the built path and closes the window,
 * while the close button empties path and only hides the window, so the caller reads path
 * afterwards and treats an empty value as nothing chosen.
 */
using Dralelin.Properties;
using Properties = Dralelin.Properties;
using System;
using System.Collections.Generic;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;

namespace BelneVel.Forms
{
    /// <summary>
    /// Interaction logic for OpenAssembly.xaml
    /// </summary>
    public partial class OpenAssembly : Window
    {
        /// <summary>
        /// Items bound to cbAssembly; each reload replaces this with a new list rather than
        /// refilling it.
        /// </summary>
        public List<SignAssembly> assemblies = new List<SignAssembly>();
        /// <summary>
        /// Result read by the caller: the chosen assembly's XML file, or empty when nothing was
        /// chosen or the close button was used.
        /// </summary>
        public string path = string.Empty;

        public OpenAssembly()
        {
            try
            {
                // Theme or XAML load failures are logged and construction goes on; later control
                // access may then throw into the outer handler.
                try
                {
                    InitializeComponent();
                    UserControlUtility.SetTheme(this);
                }
                catch (Exception ex)
                {
                    Common.LogUtility.Log("OpenAssembly.ctor(): " + ex.Message);
                }

                DataContext = this;

                btnLoad.Visibility = System.Windows.Visibility.Hidden;
                PWSelect.Visibility = System.Windows.Visibility.Hidden;
                LocalControls.Visibility = System.Windows.Visibility.Visible;

                // A saved browse folder that still exists overrides the open path in memory only;
                // it is not saved here.
                if (System.IO.Directory.Exists(Settings.Default.userBrowse))
                    Settings.Default.userOpenPath = Settings.Default.userBrowse;

                // With no usable folder the combo stays unbound and the list stays empty.
                if (!System.IO.Directory.Exists(Settings.Default.userOpenPath))
                    return;

                assemblies = GetAssemblies(Settings.Default.userOpenPath);
                cbAssembly.ItemsSource = assemblies;
                chkSettings.IsChecked = false;
            }
            catch (Exception ex)
            {
                Common.LogUtility.Log("OpenAssembly - OpenAssembly: " + ex.Message);
            }
        }

        private void LoadIntoMainForm(string sourcePath)
        {
            path = sourcePath;
            Close();
        }

        private void btnOpen_Click(object sender, RoutedEventArgs e)
        {
            // Builds the file from the typed folder and the combo text plus .xml, e.g. folder
            // Signs and text Stop give Signs\Stop.xml; empty combo text yields an empty path.
            LoadIntoMainForm(string.IsNullOrEmpty(cbAssembly.Text)
                ? string.Empty
                : System.IO.Path.Combine(tbPath.Text, cbAssembly.Text + ".xml"));
        }

        private void cbAssembly_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            try
            {
                SignAssembly sa = (SignAssembly)cbAssembly.SelectedItem;
                // Preview is rendered at 785 by 525; any failure is logged and the previous image
                // is kept.
                imgAssembly.Source = PeltelinSigns.BuildPreview(sa, 785, 525);
            }
            catch (Exception ex)
            {
                Common.LogUtility.Log("OpenAssembly - cbAssembly_SelectionChanged: " + ex.Message);
            }
        }

        private void LoadAssemblyCombo(string folderPath)
        {
            assemblies.Clear();
            assemblies = GetAssemblies(folderPath);
            // Clearing ItemsSource first detaches the old list before the new one is bound.
            cbAssembly.ItemsSource = null;
            cbAssembly.ItemsSource = assemblies;
        }

        private void btnSearch_Click(object sender, RoutedEventArgs e)
        {
            string folderPath = GUIUtility.BrowseLocalFolder();

            // A cancelled or blank browse leaves the folder, settings and list unchanged.
            if (string.IsNullOrWhiteSpace(folderPath))
                return;

            tbPath.Text = folderPath;
            // The chosen folder is saved so the next window opens on it through the constructor.
            Properties.Settings.Default.userBrowse = folderPath;
            Properties.Settings.Default.Save();

            LoadAssemblyCombo(folderPath);
        }

        private List<SignAssembly> GetAssemblies(string folderPath)
        {
            List<SignAssembly> list = new List<SignAssembly>();

            if (string.IsNullOrWhiteSpace(folderPath))
            {
                string msg = "Set the browse location in Tool Settings and try again.";
                SetErrorMessage(msg);
                return list;
            }
            else if (!System.IO.Directory.Exists(folderPath))
            {
                string msg = "Unable to find browse folder. Check Tool Settings and try again.";
                SetErrorMessage(msg);
                return list;
            }

            // Only files directly in the folder are read; each is tried as an assembly and any for
            // which XMLOpen returns null is skipped.
            string[] files = System.IO.Directory.GetFiles(folderPath);

            foreach (string f in files)
            {
                SignAssembly newItem = SignAssembly.XMLOpen(f, false);

                if (newItem == null)
                {
                    continue;
                }

                list.Add(newItem);
            }

            // The error text reflects the latest load: shown when nothing loaded, cleared
            // otherwise.
            if (list.Count == 0)
            {
                string msg = "No assemblies found in folder.  Select a folder that contains assemblies.";
                SetErrorMessage(msg);
            }
            else
                ClearErrorMessage();

            return list;
        }

        private void Window_MouseDown(object sender, MouseButtonEventArgs e)
        {
            if (e.LeftButton == MouseButtonState.Pressed)
                this.DragMove();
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
            // Emptying path and hiding, rather than closing, tells the caller that nothing was
            // chosen.
            path = string.Empty;
            this.Hide();
        }

        private void TbPath_LostFocus(object sender, RoutedEventArgs e)
        {
            try
            {
                // A blank or missing typed folder gives an empty list plus an error message from
                // GetAssemblies.
                LoadAssemblyCombo(tbPath.Text);
            }
            catch (Exception ex)
            {
                Common.LogUtility.Log("OpenAssembly - TbPath_LostFocus: " + ex.Message);
            }
        }

        private void PWSelect_Click(object sender, RoutedEventArgs e)
        {

        }

        private void btnLoad_Click(object sender, RoutedEventArgs e)
        {
            // Reuses whatever path already holds, so this closes with an empty path unless one was
            // set earlier.
            LoadIntoMainForm(this.path);
        }
    }
}
