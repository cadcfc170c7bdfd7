/*
 * Modal picker that loads a pay-item database from XML and lets the user choose one
 * pavement-marking pay item from a tree. When the window initializes, it resolves and stores the
 * database path and restores its size from Program.settings. It asks for a file if the path does
 * not exist, then deserializes the file into pid and builds the tree. Search text, from the button
 * or the Enter key, becomes FilterString and rebuilds the whole tree, pruning branches that have
 * no matching item. OK or a double-click on an item node sets both selection properties and closes
 * with DialogResult true, and closing always saves the current size.
 */
using Common;
using Microsoft.Win32;
using System;
using System.Collections.Generic;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using forms = System.Windows.Forms;

namespace PavementMarkingToolsCore
{
    /// <summary>
    /// Interaction logic for PayItemDatabaseWindow.xaml
    /// </summary>
    public partial class PayItemDatabaseWindow : Window
    {
        /// <summary>
        /// Empty or whitespace means no filtering; otherwise it is matched case-insensitively
        /// against each item's display text.
        /// </summary>
        private string FilterString = string.Empty;
        /// <summary>
        /// Stays null until initialization deserializes the file; while it is null, LoadTreeView
        /// leaves the tree empty.
        /// </summary>
        private PayitemDatabase pid = null;

        private bool DontShow { get; }
        /// <summary>
        /// Header text of the chosen node, in the form Id - Description - Layer.
        /// </summary>
        public string SelectedPayItem { get; set; }

        /// <summary>
        /// The PayItem object taken from the chosen node's Tag.
        /// </summary>
        public Common.PayItem SelectedPayItem2 { get; set; }

        public PayItemDatabaseWindow()
        {
            InitializeComponent();
        }

        private void PIDWindow_Loaded(object sender, RoutedEventArgs e)
        {
            this.Activate();
        }

        /// <summary>
        /// Size is saved whether the dialog was confirmed or cancelled; a failure is only logged,
        /// so the window still closes.
        /// </summary>
        private void PIDWindow_Closing(object sender, System.ComponentModel.CancelEventArgs e)
        {
            try
            {
                Program.settings.PayItemDialogWidth = this.Width;
                Program.settings.PayItemDialogHeight = this.Height;
                PavementMarkingToolsCore.Program.settings.SaveSettings();
            }
            catch (System.Exception ex) { LogUtility.LogEx(ex); }
        }

        /// <summary>
        /// Returns the path stored in the registry value Custom if that file exists; otherwise it
        /// shows a file dialog and, on OK, writes the chosen path back to the registry. On cancel
        /// it returns the stored value unchanged, which may be null or empty, so callers must check
        /// it.
        /// </summary>
        private string GetPayItemDatabaseLocation()
        {
            RegistryKey key = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(@"Software\VB and VBA Program Settings\ZalroRa\Database");
            string val = string.Empty;
            if (key != null)
                val = (string)key.GetValue("Custom");

            if (System.IO.File.Exists(val))
                return val;
            else
            {
                forms.OpenFileDialog openFileDialog = new forms.OpenFileDialog();
                openFileDialog.Filter = "Xml file (*.xml)|*.xml|All files (*.*)|*.*";
                if (openFileDialog.ShowDialog() == forms.DialogResult.OK)
                {
                    val = openFileDialog.FileName;
                    // update key
                    if (key != null)
                    {
                        // OpenSubKey without a second argument opens the key read-only, so it is
                        // closed and reopened writable before SetValue; a missing key is created
                        // instead.
                        key.Close();
                        key = Registry.CurrentUser.OpenSubKey(@"Software\VB and VBA Program Settings\ZalroRa\Database", true);
                    }
                    else
                        key = Registry.CurrentUser.CreateSubKey(@"Software\VB and VBA Program Settings\ZalroRa\Database");
                    key.SetValue("Custom", openFileDialog.FileName);
                }
                return val;
            }
        }

        private void PIDWindow_Initialized(object sender, EventArgs e)
        {
            try
            {
                string dbPath = PayItemDBUtility.GetDatabaseLocation("payitemdb.xml");
                // The path is stored before it is checked for existence, and stored again after
                // loading so that a browsed path replaces it.
                PavementMarkingToolsCore.Properties.Settings.Default.userPayItemDatabaseLocation = dbPath;
                PavementMarkingToolsCore.Properties.Settings.Default.Save();

                Active.InfoMessage("PayItemDB Location = " + dbPath);

                if (Program.settings != null)
                {
                    // adjust the height and width variables.
                    this.Width = Program.settings.PayItemDialogWidth;
                    this.Height = Program.settings.PayItemDialogHeight;
                }

                // If browsing also yields no existing file, the method returns with pid null and
                // no tree built.
                if (!System.IO.File.Exists(dbPath))
                {
                    dbPath = PayItemDBUtility.BrowseForDbPath("PayItem Database");
                    if (!System.IO.File.Exists(dbPath)) return;
                }

                // A malformed file makes Deserialize throw; the catch below logs it and the tree
                // is not built.
                using (System.IO.TextReader tr = new System.IO.StreamReader(dbPath))
                {
                    System.Xml.Serialization.XmlSerializer deserializer = new System.Xml.Serialization.XmlSerializer(typeof(Common.PayitemDatabase));
                    this.pid = (Common.PayitemDatabase)deserializer.Deserialize(tr);
                }

                LoadTreeView();

                PavementMarkingToolsCore.Properties.Settings.Default.userPayItemDatabaseLocation = dbPath;
                PavementMarkingToolsCore.Properties.Settings.Default.Save();
            }
            catch (System.Exception ex)
            {
                LogUtility.LogEx(ex);
            }
        }

        private void LoadTreeView()
        {
            TreeViewPayItem.Items.Clear();
            if (pid == null) return;
            // Only top-level categories whose title contains "Pavement Markings" (case-sensitive)
            // are shown, and these are added even when filtering leaves them empty.
            foreach (var category in pid.Categories)
            {
                if (category.Title.Contains("Pavement Markings"))
                {
                    TreeViewItem tvItem = new TreeViewItem();
                    tvItem.Header = category.Title;
                    TreeViewPayItem.Items.Add(tvItem);
                    getCategories(tvItem, category.Categories);
                    getPayItems(tvItem, category);
                }
            }
            ExpandFirstLevel();
        }
        /// <summary>
        /// Builds nodes depth-first; a subcategory is attached only if it ends up with children, so
        /// a filter prunes branches with no match. Unlike PayItems, Categories is not null-checked,
        /// so each category needs a list, even an empty one.
        /// </summary>
        private void getCategories(TreeViewItem n, List<Category> cats)
        {
            foreach (var cat in cats)
            {
                TreeViewItem node = new TreeViewItem();
                node.Header = cat.Title;
                getCategories(node, cat.Categories);
                getPayItems(node, cat);
                if (node.Items.Count > 0) n.Items.Add(node);
            }
        }
        /// <summary>
        /// For example, Id 123, Description SKIP LINE and Layer PM give 123 - SKIP LINE - PM, which
        /// the filter "skip" matches after both sides are lowercased. The Tag holds the PayItem so
        /// SelectPayItem can tell item nodes from category nodes.
        /// </summary>
        private void getPayItems(TreeViewItem n, Category cat)
        {
            if (cat.PayItems == null) return;
            foreach (var payitem in cat.PayItems)
            {
                string itemdisplay = payitem.attributes.Id + " - " + payitem.attributes.Description + " - " + payitem.attributes.Layer;
                bool AddNode = true;
                if (!string.IsNullOrWhiteSpace(FilterString))
                {
                    if (!itemdisplay.ToLower().Contains(FilterString.ToLower())) AddNode = false;
                }
                if (AddNode)
                {
                    TreeViewItem node = new TreeViewItem();
                    node.Header = itemdisplay;
                    node.Tag = payitem;
                    n.Items.Add(node);
                }
            }
        }

        private void ButtonSearch_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                // Trimming makes a whitespace-only search clear the filter; the tree is rebuilt
                // from pid, so expansion resets to the first level.
                this.FilterString = TextBoxSearch.Text.Trim();
                LoadTreeView();
            }
            catch (System.Exception ex) { LogUtility.LogEx(ex); }
        }

        private void ButtonCancel_Click(object sender, RoutedEventArgs e)
        {
            this.DialogResult = false;
            this.Close();
        }

        /// <summary>
        /// Only nodes created for pay items carry a Tag, so choosing a category node leaves
        /// the dialog open.
        /// </summary>
        private void SelectPayItem()
        {
            try
            {
                TreeViewItem item = new TreeViewItem();
                // Tree items are TreeViewItem objects added directly, so SelectedItem is the node
                // itself; null means nothing is selected.
                item = (TreeViewItem)this.TreeViewPayItem.SelectedItem;
                if (item == null || !(item.Tag is Common.PayItem)) { return; }

                this.SelectedPayItem = item.Header.ToString();
                this.SelectedPayItem2 = (Common.PayItem)item.Tag;
                this.DialogResult = true;
                this.Close();
            }
            catch (Exception ex) { LogUtility.LogEx(ex); }
        }

        private void ButtonOk_Click(object sender, RoutedEventArgs e)
        {
            SelectPayItem();
        }

        /// <summary>
        /// Expands the descendants before the node itself; CollapseAllNodes mirrors this for
        /// collapsing.
        /// </summary>
        private void ExpandAllNodes(TreeViewItem rootitem)
        {
            foreach (TreeViewItem node in rootitem.Items)
            {
                if (node == null) { continue; }
                ExpandAllNodes(node);
                node.IsExpanded = true;
            }
        }
        private void CollapseAllNodes(TreeViewItem rootitem)
        {
            foreach (TreeViewItem node in rootitem.Items)
            {
                if (node == null) { continue; }
                CollapseAllNodes(node);
                node.IsExpanded = false;
            }
        }
        /// <summary>
        /// Runs after every rebuild so top-level categories open while deeper levels stay
        /// collapsed.
        /// </summary>
        private void ExpandFirstLevel()
        {
            foreach (TreeViewItem node in TreeViewPayItem.Items)
            {
                if (node == null) { continue; }
                node.IsExpanded = true;
            }
        }

        /// <summary>
        /// Expands every level beneath each top-level node as well as the node itself.
        /// </summary>
        private void InitializeExpander()
        {
            foreach (TreeViewItem node in TreeViewPayItem.Items)
            {
                if (node == null) { continue; }
                ExpandAllNodes(node);
                node.IsExpanded = true;
            }
        }
        private void ButtonExpand_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                InitializeExpander();
            }
            catch (Exception ex) { LogUtility.LogEx(ex); }
        }

        private void ButtonCollapse_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                foreach (TreeViewItem node in TreeViewPayItem.Items)
                {
                    if (node == null) { continue; }
                    CollapseAllNodes(node);
                    node.IsExpanded = false;
                }
            }
            catch (System.Exception ex) { LogUtility.LogEx(ex); }
        }

        /// <summary>
        /// Fires for any double-click in the tree; on a category node, SelectPayItem returns
        /// without closing.
        /// </summary>
        private void TreeViewPayItem_MouseDoubleClick(object sender, MouseButtonEventArgs e)
        {
            SelectPayItem();
        }

        private void TextBoxSearch_KeyDown(object sender, KeyEventArgs e)
        {
            if (e.Key == Key.Enter)
            {
                // Enter behaves like the Search button.
                this.FilterString = TextBoxSearch.Text.Trim();
                LoadTreeView();
            }
        }
    }
}
