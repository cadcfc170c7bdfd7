/*
 * Lets the user pick a pay item that has a block from a pay-item database shown as a category
 * tree, and returns that block plus blocks for its sibling pay items. The database comes from the
 * constructor or, if none was given, from the XML file named in settings when the window
 * initializes. LoadTreeView rebuilds the tree from pid and FilterString each time a search runs.
 * OK or double-click runs SelectPayItem, which fills SelectedBlock and BlockCollection and closes
 * with DialogResult true; window size and position are restored from settings on initialize and
 * written back on closing.
 */
using Common;
using System;
using System.ComponentModel;
using System.IO;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using System.Xml.Serialization;
using Microsoft.Win32;


namespace PlaceBlockGroup
{
    /// <summary>
    /// Interaction logic for PlaceBlockGroupPayItemDatabaseWindow.xaml
    /// </summary>
    public partial class PlaceBlockGroupPayItemDatabaseWindow : Window
    {
        /// <summary>
        /// Source of the tree; stays null until it is supplied or loaded from the settings file.
        /// </summary>
        private PayitemDatabase pid { get; set; }

        public Block SelectedBlock { get; set; }

        /// <summary>
        /// Filled by SelectPayItem with a block for every pay item under the selected item's parent
        /// node, nested ones included.
        /// </summary>
        public Blocks BlockCollection { get; } = new Blocks();

        /// <summary>
        /// Case-insensitive text that pay item titles must contain; when empty, all items are
        /// shown.
        /// </summary>
        string FilterString = string.Empty;

        public PlaceBlockGroupPayItemDatabaseWindow()
        {
            InitializeComponent();

            this.Loaded += Form_Loaded;
        }

        void Form_Loaded(object sender, RoutedEventArgs e)
        {

        }

        /// <summary>
        /// Sets pid before InitializeComponent; PIDWindow_Initialized reads the settings file only
        /// when pid is still null.
        /// </summary>
        public PlaceBlockGroupPayItemDatabaseWindow(PayitemDatabase _pid)
        {
            pid = _pid;

            InitializeComponent();

            this.Loaded += Form_Loaded;
        }

        private void PIDWindow_Loaded(object sender, RoutedEventArgs e)
        {
            this.Activate();

        }

        /// <summary>
        /// Writes the window geometry to the same settings that PIDWindow_Initialized reads back
        /// next time.
        /// </summary>
        private void PIDWindow_Closing(object sender, CancelEventArgs e)
        {
            Properties.Settings.Default.piddialogheight = this.Height;
            Properties.Settings.Default.piddialogwidth = this.Width;
            Properties.Settings.Default.piddialogtop = this.Top;
            Properties.Settings.Default.piddialogleft = this.Left;
        }

        private void PIDWindow_Initialized(object sender, EventArgs e)
        {
            this.Width = Properties.Settings.Default.piddialogwidth;
            this.Height = Properties.Settings.Default.piddialogheight;
            this.Top = Properties.Settings.Default.piddialogtop;
            this.Left = Properties.Settings.Default.piddialogleft;

            // A missing file or XML that does not fit PayitemDatabase throws out of this handler,
            // since nothing here catches it.
            if (pid == null)
            {
                using (TextReader tr = new StreamReader(Properties.Settings.Default.userPayItemDatabaseLocation))
                {
                    XmlSerializer s = new XmlSerializer(typeof(PayitemDatabase));
                    pid = (PayitemDatabase)s.Deserialize(tr);
                }
            }

            LoadTreeView();
        }

        /// <summary>
        /// Clears and rebuilds the whole tree, so expansion state is lost and only the first
        /// top-level node whose header contains "Signalization" is reopened. Top-level categories
        /// are always added even when empty, unlike nested ones.
        /// </summary>
        private void LoadTreeView()
        {
            TreeViewPayItem.Items.Clear();

            if (pid == null)
                return;

            foreach (Category cat in pid.Categories)
            {
                TreeViewItem ti = new TreeViewItem();
                ti.Header = cat.Title;
                TreeViewPayItem.Items.Add(ti);

                getCategories(ti, cat.Categories);
                getPayItems(ti, cat);
            }

            ExpandFirstLevel("Signalization");
        }

        private void SaveRegKey(Microsoft.Win32.RegistryKey registrykey, string filename)
        {
            if (pid == null)
                return;

            if (registrykey == null)
                registrykey = Registry.CurrentUser.CreateSubKey(@"Software\VB and VBA Program Settings\ZalroRa\Database");
            else
            {
                registrykey.Close();
                registrykey = Registry.CurrentUser.OpenSubKey(@"Software\VB and VBA Program Settings\ZalroRa\Database", true);
            }
            registrykey.SetValue("Custom", filename);
        }

        /// <summary>
        /// Works depth-first: each node's children and pay items are filled before deciding whether
        /// to keep it, so a category with no visible pay item anywhere below it is dropped, e.g.
        /// when a filter removes all of its items.
        /// </summary>
        private void getCategories(TreeViewItem parent, System.Collections.Generic.List<Category> cats)
        {
            foreach (Category cat in cats)
            {
                TreeViewItem ti = new TreeViewItem();
                ti.Header = cat.Title;
                getCategories(ti, cat.Categories);
                getPayItems(ti, cat);
                if (ti.Items.Count > 0)
                    parent.Items.Add(ti);
            }
        }

        /// <summary>
        /// Only items with a non-blank Block are listed. The filter is tested against the full
        /// title including its "BLOCK - " prefix, so a filter of "block" matches every listed item.
        /// Tag holds the PayItem, which is how later code tells pay-item nodes from category nodes.
        /// </summary>
        private void getPayItems(TreeViewItem parent, Category cat)
        {
            if (cat.PayItems == null)
                return;

            foreach (PayItem pi in cat.PayItems)
            {
                //  Decide which payitems to show
                // Show only payitems that have blocks defined (conditional)

                if (!string.IsNullOrWhiteSpace(pi.attributes.Block) && !string.IsNullOrEmpty(pi.attributes.Block))
                {
                    string FormattedTitle = "BLOCK - " + pi.attributes.Id + " - " + pi.attributes.Description;

                    bool addTree = false;

                    if (string.IsNullOrWhiteSpace(FilterString))
                    {
                        addTree = true;
                    }
                    else
                    {
                        if (FormattedTitle.ToLower().Contains(FilterString.ToLower()))
                            addTree = true;
                    }

                    if (addTree)
                    {
                        TreeViewItem ti = new TreeViewItem();
                        ti.Header = FormattedTitle;
                        ti.Tag = pi;
                        parent.Items.Add(ti);
                    }
                }
            }
        }

        /// <summary>
        /// With no argument, expands every top-level node; otherwise expands only the first one
        /// whose header contains level, compared case-sensitively.
        /// </summary>
        private void ExpandFirstLevel(string level = null)
        {
            if (level == null)
            {
                foreach (TreeViewItem item in TreeViewPayItem.Items)
                {
                    if (item != null)
                        item.IsExpanded = true;
                }
            }
            else
            {
                foreach (TreeViewItem item in TreeViewPayItem.Items)
                {
                    if (item != null && item.Header.ToString().Contains(level))
                    {
                        item.IsExpanded = true;
                        break;
                    }
                }
            }
        }

        /// <summary>
        /// Expands every node at every depth; the Expand button uses it.
        /// </summary>
        private void InitializeExpander()
        {
            foreach (TreeViewItem item in TreeViewPayItem.Items)
            {
                if (item != null)
                {
                    ExpandAllNodes(item);
                    item.IsExpanded = true;
                }
            }
        }

        private string GetCellLibraryPath(PayItem pi)
        {
            var ApplicationFolders = new ApplicationFolders { AssemblyLocation = this.GetType().Assembly.Location };
            string full_path_with_file_name = System.IO.Path.Combine(System.IO.Directory.GetParent(System.IO.Directory.GetParent(ApplicationFolders.AppExecutable).FullName).FullName, @"Data\Blocks\" + pi.attributes.BlockLibrary);

            if (!File.Exists(full_path_with_file_name))
            {
                // Hardcoded last ditch effort to search the C drive for the Data folder!
                full_path_with_file_name = Path.Combine(@"C:\PELTELIN2024.C3D", @"Data\Blocks\" + pi.attributes.BlockLibrary);
            }
            if (!File.Exists(full_path_with_file_name))
                System.Windows.Forms.MessageBox.Show($"GetCellLibraryPath() directory does not exist: ${full_path_with_file_name}");
            return full_path_with_file_name;
        }

        /// <summary>
        /// Recurses through untagged category nodes and appends a block for each tagged pay-item
        /// node in tree order, built with the alignment currently in settings.
        /// </summary>
        private void BuildBlockCollection(TreeViewItem ti)
        {
            foreach (TreeViewItem item in ti.Items)
            {
                if (item.Tag == null)
                {
                    if (item.Items.Count > 0)
                        BuildBlockCollection(item);
                }
                else
                {
                    Block cell = Block.BuildPIBlock((PayItem)item.Tag, Properties.Settings.Default.userSelectedAlignment);
                    BlockCollection.Add(cell);
                }
            }
        }

        /// <summary>
        /// Previous results are cleared first. A category node has no Tag, so it gets the warning
        /// and the window stays open.
        /// </summary>
        private void SelectPayItem()
        {
            try
            {
                SelectedBlock = null;
                BlockCollection.Clear();
                TreeViewItem ti = new TreeViewItem();
                ti = (TreeViewItem)TreeViewPayItem.SelectedItem;
                if (ti == null || ti.Tag == null)
                {
                    System.Windows.Forms.MessageBox.Show("Nothing selected. Please select a block.", "No Block Selected", 
                        System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Exclamation);
                    return;
                }
                SelectedBlock = Block.BuildPIBlock((PayItem)ti.Tag, Properties.Settings.Default.userSelectedAlignment);
                // Pay items never sit at the root, because every top-level node is a category, so
                // the parent container is always a TreeViewItem and this cast holds.
                // BuildBlockCollection then gathers the selected item and its siblings.
                ti = (TreeViewItem)TreeViewItem.ItemsControlFromItemContainer(ti);
                BuildBlockCollection(ti);
                DialogResult = true;
                this.Close();
            }
            catch (Exception ex)
            {
                // On failure the window stays open with DialogResult unset, and SelectedBlock may
                // already be set while BlockCollection is only partly built.
                System.Windows.Forms.MessageBox.Show("Error occured selecting the block.", "Error", 
                    System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Exclamation);
                LogUtility.LogEx(ex);
            }
            
        }

        private void ButtonOk_Click(object sender, RoutedEventArgs e)
        {
            SelectPayItem();
        }

        private void ButtonCancel_Click(object sender, RoutedEventArgs e)
        {
            // Setting DialogResult to false makes ShowDialog return false.
            DialogResult = false;
            this.Close();
        }

        private void CollapseAllNodes(TreeViewItem rootitem)
        {
            foreach (TreeViewItem item in rootitem.Items)
            {
                if (item != null)
                {
                    CollapseAllNodes(item);
                    item.IsExpanded = false;
                }
            }
        }

        private void ExpandAllNodes(TreeViewItem rootitem)
        {
            foreach (TreeViewItem item in rootitem.Items)
            {
                if (item != null)
                {
                    ExpandAllNodes(item);
                    item.IsExpanded = true;
                }
            }
        }

        /// <summary>
        /// Collapses every node at every depth, top level included.
        /// </summary>
        private void ButtonCollapse_Click(object sender, RoutedEventArgs e)
        {
            foreach (TreeViewItem item in TreeViewPayItem.Items)
            {
                if (item != null)
                {
                    CollapseAllNodes(item);
                    item.IsExpanded= false;
                }
            }
        }

        private void ButtonExpand_Click(object sender, RoutedEventArgs e)
        {
            InitializeExpander();
        }

        /// <summary>
        /// Trims the text; an empty box restores the unfiltered tree.
        /// </summary>
        private void ButtonSearch_Click(object sender, RoutedEventArgs e)
        {
            FilterString = TextBoxSearch.Text.Trim();
            LoadTreeView();
        }

        /// <summary>
        /// Pressing Return in the search box does the same as the Search button.
        /// </summary>
        private void TextBoxSearch_KeyDown(object sender, KeyEventArgs e)
        {
            if (e.Key == Key.Return)
            {
                FilterString = TextBoxSearch.Text.Trim();
                LoadTreeView();
            }
        }

        /// <summary>
        /// Double-clicking a category node leads to the same "Nothing selected" warning as pressing
        /// OK does.
        /// </summary>
        private void TreeViewPayItem_MouseDoubleClick(object sender, MouseButtonEventArgs e)
        {
            this.SelectPayItem();
        }
    }
}
