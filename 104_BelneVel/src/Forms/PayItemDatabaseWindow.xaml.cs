/*
 * Shows a pay item database as a tree so that a single pay item can be picked in a modal dialog.
 * On initialization it finds the database file, asking the user when it is missing, deserializes
 * it into pid and calls LoadTreeView. LoadTreeView keeps only top-level categories whose
 * description contains the selection type and fills them recursively through getCategories and
 * getPayItems, filtering items by FilterString. Searching rebuilds the whole tree from pid with
 * the new filter. Choosing a pay item node sets SelectedPayItem and SelectedPayItem2 and ends with
 * DialogResult true, while Cancel ends with false. The window size is restored from settings on
 * start and saved on closing.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using System.Xml.Serialization;
using Properties = Dralelin.Properties;

namespace BelneVel.Forms
{
    public partial class PayItemDatabaseWindow : Window
    {
        /// <summary>
        /// Header text of the chosen node, in the form Id - Description - Layer.
        /// </summary>
        public string SelectedPayItem { get; set; }
        /// <summary>
        /// The PayItem object stored in the chosen node's Tag.
        /// </summary>
        public Common.PayItem SelectedPayItem2 { get; set; }
        /// <summary>
        /// Lowercased text that a top-level category's description must contain for the category to
        /// be shown.
        /// </summary>
        private string SelectionType { get; set; }
        private bool DontShow { get; }
        /// <summary>
        /// Trimmed search text; a blank value shows every pay item.
        /// </summary>
        private string FilterString = string.Empty;
        /// <summary>
        /// Deserialized database; stays null when no file could be found or read, which leaves the
        /// tree empty.
        /// </summary>
        private Common.PayitemDatabase pid = null;

        public PayItemDatabaseWindow(string selectionType)
        {
            // Lowercased and stored before InitializeComponent, so it is already set for any
            // handler raised during initialization; a null argument throws here.
            SelectionType = selectionType.ToLower();
            InitializeComponent();
            Loaded += Form_Loaded;
        }

        private void Form_Loaded(object sender, RoutedEventArgs e)
        {
        }

        private void PIDWindow_Loaded(object sender, RoutedEventArgs e)
        {
            // Brings the dialog to the front once it has loaded.
            this.Activate();
        }

        private void PIDWindow_Closing(object sender, System.ComponentModel.CancelEventArgs e)
        {
            try
            {
                // Size is saved on every close so the next dialog opens at the same size.
                Properties.Settings.Default.PayItemDialogWidth = Width;
                Properties.Settings.Default.PayItemDialogHeight = Height;
                Properties.Settings.Default.Save();
            }
            catch (Exception ex)
            {
                Common.LogUtility.LogEx(ex);
            }
        }

        private void PIDWindow_Initialized(object sender, EventArgs e)
        {
            try
            {
                // The resolved location is stored in settings before its existence is checked.
                string itemDatabaseLocation = Common.PayItemDBUtility.GetDatabaseLocation("payitemdb.xml");
                Properties.Settings.Default.userPayItemDatabaseLocation = itemDatabaseLocation;
                Properties.Settings.Default.Save();

                if (Properties.Settings.Default != null)
                {
                    // sets the window size
                    Width = Properties.Settings.Default.PayItemDialogWidth;
                    Height = Properties.Settings.Default.PayItemDialogHeight;
                }

                if (!File.Exists(itemDatabaseLocation))
                {
                    // Lets the user pick the file; cancelling or picking a missing file leaves pid
                    // null and the tree empty.
                    itemDatabaseLocation = GUIUtility.OpenFile("Select PayItem Database", "", "Xml file (*.xml)|*.xml|All files (*.*)|*.*", false);

                    if (!File.Exists(itemDatabaseLocation) || string.IsNullOrEmpty(itemDatabaseLocation))
                        return;
                }

                using (TextReader reader = new StreamReader(itemDatabaseLocation))
                {
                    XmlSerializer serializer = new XmlSerializer(typeof(Common.PayitemDatabase));
                    // The whole file is read into PayitemDatabase with XmlSerializer; malformed
                    // XML throws and is logged by the catch.
                    pid = (Common.PayitemDatabase)serializer.Deserialize(reader);
                }

                LoadTreeView();

                // Saving again records a file the user picked in the prompt.
                Properties.Settings.Default.userPayItemDatabaseLocation = itemDatabaseLocation;
                Properties.Settings.Default.Save();
            }
            catch (Exception ex)
            {
                Common.LogUtility.LogEx(ex);
            }
        }

        private void LoadTreeView()
        {
            // The tree is rebuilt from pid every time, so expansion state is lost and only root
            // nodes are expanded afterwards.
            TreeViewPayItem.Items.Clear();

            if (pid == null) return;

            foreach (Common.Category cat in pid.Categories)
            {
                // Root categories are matched by description, not title, and are added even when
                // the filter leaves them with no children.
                if (cat.Description.ToLower().Contains(SelectionType))
                {
                    TreeViewItem node = new TreeViewItem();
                    node.Header = cat.Title;
                    TreeViewPayItem.Items.Add(node);
                    getCategories(node, cat.Categories);
                    getPayItems(node, cat);
                }
            }

            ExpandFirstLevel();
        }

        /// <summary>
        /// Each subcategory's subtree is built first and attached only if it ended up with pay
        /// items or non-empty subcategories, so branches the filter empties are pruned.
        /// </summary>
        private void getCategories(TreeViewItem n, List<Common.Category> cats)
        {
            foreach (Common.Category cat in cats)
            {
                TreeViewItem node = new TreeViewItem();
                node.Header = cat.Title;
                getCategories(node, cat.Categories);
                getPayItems(node, cat);

                if (node.Items.Count > 0)
                    n.Items.Add(node);
            }
        }

        private void getPayItems(TreeViewItem n, Common.Category cat)
        {
            if (cat.PayItems == null) return;

            foreach (Common.PayItem si in cat.PayItems)
            {
                // The label doubles as the search text, e.g. Id 101, description Stop and layer S
                // give 101 - Stop - S, which the filter stop matches case-insensitively.
                string payItemName = si.attributes.Id + " - " + si.attributes.Description + " - " + si.attributes.Layer;

                bool isMatch = false;

                if (string.IsNullOrWhiteSpace(FilterString))
                {
                    isMatch = true;
                }
                else
                {
                    if (payItemName.ToLower().Contains(FilterString.ToLower()))
                        isMatch = true;
                }

                if (isMatch)
                {
                    TreeViewItem node = new TreeViewItem();
                    node.Header = payItemName;
                    // The Tag marks the node as a selectable pay item; category nodes never get
                    // one.
                    node.Tag = si;
                    n.Items.Add(node);
                }
            }
        }

        private void ButtonSearch_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                FilterString = TextBoxSearch.Text.Trim();
                LoadTreeView();
            }
            catch (Exception ex)
            {
                Common.LogUtility.LogEx(ex);
            }
        }

        private void ButtonCancel_Click(object sender, RoutedEventArgs e)
        {
            DialogResult = false;
            Close();
        }

        private void SelectPayItem()
        {
            try
            {
                TreeViewItem item = new TreeViewItem();
                // SelectedItem can be a category node, which has no Tag; the dialog then stays
                // open.
                item = (TreeViewItem)TreeViewPayItem.SelectedItem;

                // A null or category selection returns without closing.
                if (item == null || item.Tag == null) return;

                SelectedPayItem = item.Header.ToString();
                SelectedPayItem2 = (Common.PayItem)item.Tag;

                // DialogResult true reports success to the ShowDialog caller.
                DialogResult = true;
                Close();
            }
            catch (Exception ex)
            {
                Common.LogUtility.LogEx(ex);
            }
        }

        private void ButtonOk_Click(object sender, RoutedEventArgs e)
        {
            SelectPayItem();
        }

        private void ExpandAllNodes(TreeViewItem rootitem)
        {
            foreach (var item in rootitem.Items)
            {
                TreeViewItem tmpitem = item as TreeViewItem;
                if (tmpitem == null)
                    continue;
                // Children are expanded before the node itself, reaching every depth.
                ExpandAllNodes(tmpitem);

                tmpitem.IsExpanded = true;
            }
        }

        private void CollapseAllNodes(TreeViewItem rootitem)
        {
            foreach (var item in rootitem.Items)
            {
                TreeViewItem tmpitem = item as TreeViewItem;
                if (tmpitem == null)
                    continue;
                CollapseAllNodes(tmpitem);
                tmpitem.IsExpanded = false;
            }
        }

        private void ExpandFirstLevel()
        {
            // Expands only root nodes; deeper nodes keep their current state.
            foreach (Object tvi in TreeViewPayItem.Items)
            {
                TreeViewItem tmpitem = tvi as TreeViewItem;

                if (tmpitem == null)
                    continue;

                tmpitem.IsExpanded = true;
            }
        }

        /// <summary>
        /// Expands every node, roots included.
        /// </summary>
        private void InitializeExpander()
        {
            foreach (Object tvi in TreeViewPayItem.Items)
            {
                TreeViewItem tmpitem = tvi as TreeViewItem;
                if (tmpitem == null)
                    continue;

                ExpandAllNodes(tmpitem);
                tmpitem.IsExpanded = true;
            }
        }

        private void ButtonExpand_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                InitializeExpander();
            }
            catch (Exception ex)
            {
                Common.LogUtility.LogEx(ex);
            }
        }

        private void ButtonCollapse_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                // Collapses each root and all its descendants.
                foreach (Object tvi in TreeViewPayItem.Items)
                {
                    TreeViewItem tmpitem = tvi as TreeViewItem;
                    if (tmpitem == null)
                        continue;

                    CollapseAllNodes(tmpitem);
                    tmpitem.IsExpanded = false;
                }
            }
            catch (Exception ex)
            {
                Common.LogUtility.LogEx(ex);
            }
        }

        private void TextBoxSearch_KeyDown(object sender, KeyEventArgs e)
        {
            // Enter applies the filter as the search button does, but without its exception
            // logging.
            if (e.Key == Key.Enter)
            {
                FilterString = TextBoxSearch.Text.Trim();
                LoadTreeView();
            }
        }

        private void TreeViewPayItem_MouseDoubleClick(object sender, MouseButtonEventArgs e)
        {
            // Double-click selects as OK does; on a category node the dialog stays open.
            SelectPayItem();
        }
    }
}
