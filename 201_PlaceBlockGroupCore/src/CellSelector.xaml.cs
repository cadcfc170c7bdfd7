/*
 * Modal WPF window that lists the named block definitions in the DWG library held in the
 * userCustomLibrary setting and previews the one picked. BuildListBoxCollection reads the library
 * into a side database, collects the block names into CellNames and binds them to the list box.
 * Picking a name, or clicking the button with a typed name, sends that name to PreviewCustomCell,
 * which renders it through BuildPreviews. AttachLibrary replaces and saves the library path and
 * rebuilds the list. Window size and position are read from settings in the constructor and saved
 * in UI_Closing; the caller reads OK or Cancel from DialogResult.
 */
using System;
using System.ComponentModel;
using System.Linq;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Runtime;
using acadTransaction = Autodesk.AutoCAD.DatabaseServices.Transaction;
using System.Windows;
using System.Windows.Controls;
using System.Collections.ObjectModel;

namespace PlaceBlockGroupCore
{
    /// <summary>
    /// Interaction logic for CellSelector.xaml
    /// </summary>
    public partial class CellSelector : Window, INotifyPropertyChanged
    {
        /// <summary>
        /// Window geometry values loaded from and saved to user settings. Because DataContext is
        /// this window, XAML bindings can reach them.
        /// </summary>
        public double cellWindowHeight { get; set; }
        public double cellWindowWidth { get; set; }
        public double cellWindowTop { get; set; }
        public double cellWindowLeft { get; set; }
        public ObservableCollection<string> CellNames 
        {
            get { return cellnames; }
            set
            {
                cellnames = value;
                NotifyPropertyChanged("CellName");
            }
        }
      
        private ObservableCollection<string> cellnames; 
        public CellSelector()
        {
            InitializeComponent();         
            DataContext = this;
            cellWindowHeight = Properties.Settings.Default.cellWindowHeight;
            cellWindowWidth = Properties.Settings.Default.cellWindowWidth;
            cellWindowTop = Properties.Settings.Default.cellWindowTop;
            cellWindowLeft = Properties.Settings.Default.cellWindowLeft;

            // The list is built during construction, so a missing or empty library is reported in
            // LabelStatus before the window is first shown.
            BuildListBoxCollection();
            this.Title = "Block Selector";
            AttachLibrary.Content = "Select Block Library";
            
            AttachLibrary.ToolTip = new ToolTip { Content = "Select a block library" };

            
            
            Loaded += Form_Loaded;

            
        }

        private void Form_Loaded(object sender, RoutedEventArgs e)
        {

        }


        public void SetLabelStatus(string status)
        {
            
            LabelStatus.Content = string.Empty;
            LabelStatus.Content = status;
        }

        private void BuildListBoxCollection()
        {
            // A new collection is made on every call, so rebuilding after a library change drops
            // the old names instead of appending to them.
            CellNames = new ObservableCollection<string>();

            Common.LogUtility.LogError("PBG [BuildListBoxCollection]: Init");
            // When no library is set, the list stays empty and unbound and no status message is
            // written.
            if (string.IsNullOrEmpty(Properties.Settings.Default.userCustomLibrary))
            {            
                return;
            }

            // Database(false, true) creates an empty database with no document attached, so the
            // library is read without being opened in the editor. Disposing it at the end of the
            // using block releases the file.
            using (Database db = new Database(false, true))
            {
                try
                {
                    // Opens the library with shared read access. A read failure is logged, shown
                    // in the status label, and ends the rebuild before anything is bound.
                    db.ReadDwgFile(Properties.Settings.Default.userCustomLibrary, System.IO.FileShare.Read, true, "");
                }
                catch (Autodesk.AutoCAD.Runtime.Exception ex)
                {
                    Common.LogUtility.LogError("PBG [BuildListBoxCollection]: Unable to read library: " + ex.Message);
                    SetLabelStatus("Unable to read library: " + Properties.Settings.Default.userCustomLibrary);
                    return;
                }
                // An open/close transaction is enough here because nothing is committed; each
                // record is opened and disposed in turn.
                using (acadTransaction myT = db.TransactionManager.StartOpenCloseTransaction())
                {
                    foreach (ObjectId blkDef in(BlockTable)myT.GetObject(db.BlockTableId, OpenMode.ForWrite))
                    {
                        using (BlockTableRecord btr = (BlockTableRecord)myT.GetObject(blkDef, OpenMode.ForRead))
                        {
                            // Names beginning with an asterisk are anonymous or layout blocks such
                            // as *Model_Space, so they are left out of the list.
                            if (btr.Name.StartsWith("*")) continue;
                            
                            CellNames.Add(btr.Name);
                        }
                    }
                }
            }

            // When no names are found the list box is not rebound, so ItemsSource keeps whatever
            // collection it held before this call.
            if (CellNames.Count == 0)
            {
                Common.LogUtility.LogError("PBG [BuildListBoxCollection]: No Cells in Library Unable to populate listbox");
                SetLabelStatus("No Cells in Library: " + Properties.Settings.Default.userCustomLibrary);
                return;

            }

            CellSelectorListBox.ItemsSource = CellNames;
            Common.LogUtility.LogError("PBG [BuildListBoxCollection]:Reset Label");
            // The escaped quotes appear in the label text; e.g. a library Lib.dwg shows as
            // "Status: "Lib.dwg.
            SetLabelStatus("\"Status: \"" + Properties.Settings.Default.userCustomLibrary);

        }
        
        #region Event!
        public event PropertyChangedEventHandler PropertyChanged;
        #endregion
        #region INotifyPropertyChanged Members
        /// <summary>
        /// When no argument is passed, CallerMemberName fills propertyName with the name of the
        /// calling member.
        /// </summary>
        private void NotifyPropertyChanged([System.Runtime.CompilerServices.CallerMemberName] string propertyName = "")
        {
            if (PropertyChanged != null)
            {
                PropertyChanged(this, new PropertyChangedEventArgs(propertyName));
            }
        }
        #endregion
        private void CellSelectorButton_Click(object sender, RoutedEventArgs e)
        {
            // Empty text is ignored; any other typed name is previewed even if it is not in the
            // list.
            if (string.IsNullOrEmpty(CellSelectorTextBox.Text)) return;
            PreviewCustomCell(CellSelectorTextBox.Text);
        }

        private void CellSelectorListBox_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            // SelectedItem is null when the selection is cleared, for example after the list
            // contents change.
            if (CellSelectorListBox.SelectedItem == null) return;
            PreviewCustomCell(CellSelectorListBox.SelectedItem.ToString());
        }
        
        private void OK_Click(object sender, RoutedEventArgs e)
        {
            // Setting DialogResult returns that value to the caller from ShowDialog, and it is
            // only valid on a window shown modally.
            DialogResult = true;
            Close();
        }

        private void Cancel_Click(object sender, RoutedEventArgs e)
        {
            DialogResult = false;
            Close();
        }

        private void CellSelectorTextBox_LostFocus(object sender, RoutedEventArgs e)
        {

        }

        /// <summary>
        /// Plots the cell.
        /// </summary>
        /// <param name="cellName">Name of the cell.</param>
        private void PreviewCustomCell(string cellName)
        {
            // The image is cleared first, so when BuildPreview returns null the previous cell's
            // preview does not stay on screen.
            ImageCellSelector.Source = null;
            System.Windows.Media.Imaging.BitmapImage image = null;
            // The library path is read from settings on each call, so previews follow a library
            // changed through AttachLibrary.
            BuildPreviews Preview = new BuildPreviews(Properties.Settings.Default.userCustomLibrary, cellName, string.Empty);
            image = Preview.BuildPreview();
            if (image != null)
            {
                ImageCellSelector.Source = image;
            }
            
        }

        /// <summary>
        /// Selects the library from file system.
        /// </summary>
        /// <returns></returns>
        private bool SelectLibraryFromFileSystem()
        {
            {
                System.Windows.Forms.OpenFileDialog fd = new System.Windows.Forms.OpenFileDialog();
                fd.Title = "Select Cell Library";
                fd.Multiselect = false;
                System.Windows.Forms.DialogResult result = fd.ShowDialog();
                if (result == System.Windows.Forms.DialogResult.OK)
                {
                    // This stores the path but neither saves the settings nor rebuilds the list;
                    // AttachLibrary_Click does both.
                    Properties.Settings.Default.userCustomLibrary = fd.FileName;
                    Common.LogUtility.LogError("PBG [SelectLibraryFromFileSystem]: Library Selected = " + Properties.Settings.Default.userCustomLibrary);
                    return true;
                }
            }
            return false;
        }

        /// <summary>
        /// Handles the Click event of the AttachLibrary control.
        /// </summary>
        /// <param name="sender">The source of the event.</param>
        /// <param name="e">The <see cref="RoutedEventArgs"/> instance containing the event data.</param>
        private void AttachLibrary_Click(object sender, RoutedEventArgs e)
        {
            {
                System.Windows.Forms.OpenFileDialog fd = new System.Windows.Forms.OpenFileDialog();
                fd.Title = "Select Block Library";
                fd.Multiselect = false;
                // DefaultExt only adds .dwg when the typed name has no extension, and with no
                // Filter set any file can be chosen.
                fd.DefaultExt = ".dwg";
                System.Windows.Forms.DialogResult result = fd.ShowDialog();
                if (result == System.Windows.Forms.DialogResult.OK)
                {
                    Properties.Settings.Default.userCustomLibrary = fd.FileName;
                    // The new path is saved at once, so it persists even if the dialog is then
                    // cancelled.
                    Properties.Settings.Default.Save();

                    BuildListBoxCollection();
                }
            }
        }

        private void UI_Closing(object sender, System.ComponentModel.CancelEventArgs e)
        {

            // Whatever the four geometry properties hold is written back and saved, and the
            // constructor reads these values the next time a window is built.
            Properties.Settings.Default.cellWindowHeight = cellWindowHeight;
            Properties.Settings.Default.cellWindowWidth = cellWindowWidth;
            Properties.Settings.Default.cellWindowTop = cellWindowTop;
            Properties.Settings.Default.cellWindowLeft = cellWindowLeft;
            Properties.Settings.Default.Save();
        }

        private void CellSelectorListBox_SelectionChanged_1(object sender, SelectionChangedEventArgs e)
        {

        }
    }
}
