/*
 * A WPF dialog for picking a pay-item block from a pay-item database shown as a tree of
 * categories. On initialization it restores its size and position from settings and builds the
 * tree. The database comes from the constructor, or else is deserialized from the XML file whose
 * path is in settings. Only pay items with a non-blank Block attribute appear, and the search text
 * filters them. OK or a double-click builds SelectedBlock from the chosen item and fills
 * BlockCollection with blocks for every pay item under that item's parent, then sets DialogResult
 * to true. Closing writes the window geometry back to settings.
 */
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.Colors;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.EditorInput;
using Autodesk.AutoCAD.Geometry;
using Common;
using System;
using System.ComponentModel;
using System.Windows;

namespace PlaceBlockGroupCore
{
    public partial class PlaceBlockGroupPayItemDatabaseWindow : Window
    {
        #region "Properties"
        /// <summary>
        /// Cleared and refilled on each selection. It includes the selected item's own block, built
        /// as a separate instance from SelectedBlock.
        /// </summary>
        public Blocks BlockCollection { get; } = new Blocks();
        /// <summary>
        /// Null leaves the tree empty; LoadTreeView returns early.
        /// </summary>
        PayitemDatabase pid { get; set; }
        public Block SelectedBlock { get; set; }

        /// <summary>
        /// Trimmed search text. Empty or whitespace shows every item; otherwise an item's label
        /// must contain it, ignoring case.
        /// </summary>
        string FilterString = string.Empty;

        #endregion
        #region "Constructor"
        public PlaceBlockGroupPayItemDatabaseWindow()
        {
            InitializeComponent();
        }
        public PlaceBlockGroupPayItemDatabaseWindow(PayitemDatabase _pid)
        {
            // Assigned before InitializeComponent so that PIDWindow_Initialized, if raised while
            // the XAML loads, finds the database set and skips reading the file.
            this.pid = _pid;

            InitializeComponent();
        }
        #endregion

        #region "Form Event"

        private void PIDWindow_Loaded(object sender, RoutedEventArgs e)
        {
            this.Activate();
        }

        /// <summary>
        /// Changes only the in-memory settings; they persist only when Settings.Save is called.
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

            if (pid == null)
            {
                // There is no try block here, so a missing file or bad XML throws out of this
                // handler.
                string pidPath = Properties.Settings.Default.userPayItemDatabaseLocation;
                using (System.IO.TextReader tr = new System.IO.StreamReader(pidPath))
                {
                    System.Xml.Serialization.XmlSerializer xs;
                    xs = new System.Xml.Serialization.XmlSerializer(typeof(PayitemDatabase));
                    pid = (PayitemDatabase)xs.Deserialize(tr);
                }
            }
            LoadTreeView();
        }
        #endregion


        /// <summary>
        /// Top-level categories are always added, even when the filter leaves them empty. Nested
        /// categories are dropped when empty, as in getCategories. After a rebuild, all earlier
        /// expansion state is lost.
        /// </summary>
        private void LoadTreeView()
        {
            TreeViewPayItem.Items.Clear();
            if (pid == null)
                return;
            foreach (var cat in pid.Categories)
            {
                System.Windows.Controls.TreeViewItem i0 = new System.Windows.Controls.TreeViewItem();
                i0.Header = cat.Title;
                TreeViewPayItem.Items.Add(i0);
                // Subcategories are added before the category's own pay items, so they appear
                // first under each node.
                getCategories(i0, cat.Categories);
                getPayItems(i0, cat);

            }
            // Expands only the first top-level category whose header contains this text,
            // case-sensitively.
            ExpandFirstLevel("Signalization");
        }

        private void SaveRegKey(Microsoft.Win32.RegistryKey registrykey, string filename)
        {
            if (pid == null)
                return;

            if (registrykey == null)
                registrykey = Microsoft.Win32.Registry.CurrentUser.CreateSubKey("Software\\VB and VBA Program Settings\\ZalroRa\\Database");
            else
            {
                registrykey.Close();
                registrykey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\\VB and VBA Program Settings\\ZalroRa\\Database", true);
            }
            registrykey.SetValue("Custom", filename);
        }

        /// <summary>
        /// Recursive. A nested category is attached only after its subtree is built and only if it
        /// ended up with children, so branches with no matching items disappear when filtering.
        /// </summary>
        private void getCategories(System.Windows.Controls.TreeViewItem n, System.Collections.Generic.List<Category> cats)
        {
            foreach (var cat in cats)
            {
                System.Windows.Controls.TreeViewItem i0 = new System.Windows.Controls.TreeViewItem();
                i0.Header = cat.Title;
                getCategories(i0, cat.Categories);
                getPayItems(i0, cat);

                if (i0.Items.Count > 0)
                    n.Items.Add(i0);
            }
        }
        private void getPayItems(System.Windows.Controls.TreeViewItem n, Category cat)
        {
            if (cat.PayItems == null)
                return;
            foreach (var payitem in cat.PayItems)
            {
                if (!string.IsNullOrWhiteSpace(payitem.attributes.Block) && !string.IsNullOrEmpty(payitem.attributes.Block))
                {
                    // The filter matches this label, so a search can hit the id or the
                    // description. For example, the filter "post" matches "BLOCK - 12 - Sign
                    // Post".
                    string itemName = "BLOCK - " + payitem.attributes.Id + " - " + payitem.attributes.Description;

                    bool addItem = false;
                    if (string.IsNullOrWhiteSpace(FilterString))
                    {
                        addItem = true;
                    }
                    else
                    {
                        if (itemName.ToLower().Contains(FilterString.ToLower()))
                            addItem = true;
                    }
                    if (addItem == true)
                    {
                        System.Windows.Controls.TreeViewItem i1 = new System.Windows.Controls.TreeViewItem();
                        i1.Header = itemName;
                        // A non-null Tag marks a pay-item leaf; SelectPayItem and
                        // BuildBlockCollection both rely on this.
                        i1.Tag = payitem;
                        n.Items.Add(i1);
                    }
                }
            }
        }

        /// <summary>
        /// With a null level, every top-level node is expanded. Otherwise only the first header
        /// containing the text is expanded, and the loop stops there.
        /// </summary>
        private void ExpandFirstLevel(string level = null)
        {
            if (level == null)
            {
                foreach (System.Windows.Controls.TreeViewItem d in TreeViewPayItem.Items)
                {
                    if (d == null)
                        continue;
                    d.IsExpanded = true;
                }
            }
            else
            {
                foreach (System.Windows.Controls.TreeViewItem d in TreeViewPayItem.Items)
                {
                    if (d == null)
                        continue;
                    if (d.Header.ToString().Contains(level))
                    {
                        d.IsExpanded = true;
                        break;
                    }
                }
            }
        }

        private void InitializeExpander()
        {
            foreach (System.Windows.Controls.TreeViewItem i0 in TreeViewPayItem.Items)
            {
                if (i0 == null)
                    continue;
                ExpandAllNodes(i0);

                i0.IsExpanded = true;
            }
        }

        /// <summary>
        /// Depth-first walk. Category nodes (no Tag) with children are recursed into, and each
        /// pay-item leaf becomes a block built with the currently selected alignment setting.
        /// </summary>
        private void BuildBlockCollection(System.Windows.Controls.TreeViewItem ti)
        {
            foreach (System.Windows.Controls.TreeViewItem item in ti.Items)
            {
                if (item.Tag == null)
                {
                    if (item.Items.Count > 0)
                        BuildBlockCollection(item);
                }
                else
                {
                    PayItem payItem = (PayItem)item.Tag;
                    Block block = Block.BuildPIBlock(payItem, Properties.Settings.Default.userSelectedAlignment);
                    BlockCollection.Add(block);
                }
            }
        }

        private void SelectPayItem()
        {
            try
            {
                SelectedBlock = null;
                BlockCollection.Clear();
                System.Windows.Controls.TreeViewItem item = new System.Windows.Controls.TreeViewItem();
                item = (System.Windows.Controls.TreeViewItem)TreeViewPayItem.SelectedItem;
                // A category node has no Tag, so choosing one only shows this warning and leaves
                // the dialog open.
                if (item == null || item.Tag == null)
                {
                    System.Windows.Forms.MessageBox.Show("Nothing selected. Please select a block.", "No Block Selected", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Warning);
                    return;
                }
                SelectedBlock = Block.BuildPIBlock((PayItem)item.Tag, PlaceBlockGroupCore.Properties.Settings.Default.userSelectedAlignment);

                // Pay items are never root items of the tree, since the root holds only
                // categories. The parent container is therefore always a TreeViewItem, and the
                // cast holds. Sibling pay items and everything in sibling subcategories are
                // collected.
                var collection = System.Windows.Controls.ItemsControl.ItemsControlFromItemContainer(item);
                var parent = (System.Windows.Controls.TreeViewItem)collection;
                BuildBlockCollection(parent);
                // Setting DialogResult throws InvalidOperationException when the window was not
                // opened with ShowDialog; the catch below then reports an error.
                this.DialogResult = true;
                this.Close();
            }
            catch (Exception ex)
            {
                System.Windows.Forms.MessageBox.Show("Error occured selecting the block.", "Error", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Warning);
                LogUtility.LogEx(ex);
            }
        }

        #region "Button Event"
        private void ButtonOk_Click(object sender, RoutedEventArgs e)
        {
            SelectPayItem();
        }

        private void ButtonCancel_Click(object sender, RoutedEventArgs e)
        {
            DialogResult = false;
            Close();
        }

        /// <summary>
        /// Collapses children before their parent, recursing through the whole subtree.
        /// </summary>
        private void CollapseAllNodes(System.Windows.Controls.TreeViewItem rootitem)
        {
            foreach (System.Windows.Controls.TreeViewItem i in rootitem.Items)
            {
                if (i == null)
                    continue;
                CollapseAllNodes(i);

                i.IsExpanded = false;
            }
        }

        private void ExpandAllNodes(System.Windows.Controls.TreeViewItem rootitem)
        {
            foreach (System.Windows.Controls.TreeViewItem i in rootitem.Items)
            {
                if (i == null)
                    continue;
                ExpandAllNodes(i);

                i.IsExpanded = true;
            }
        }

        private void ButtonCollapse_Click(object sender, RoutedEventArgs e)
        {
            foreach (System.Windows.Controls.TreeViewItem i0 in TreeViewPayItem.Items)
            {
                if (i0 == null)
                    continue;
                CollapseAllNodes(i0);

                i0.IsExpanded = false;
            }
        }

        private void ButtonExpand_Click(object sender, RoutedEventArgs e)
        {
            InitializeExpander();
        }

        /// <summary>
        /// Rebuilds the whole tree from the database with the new filter, rather than hiding nodes
        /// in place.
        /// </summary>
        private void ButtonSearch_Click(object sender, RoutedEventArgs e)
        {
            FilterString = TextBoxSearch.Text.Trim();
            LoadTreeView();
        }

        private void TextBoxSearch_KeyDown(object sender, System.Windows.Input.KeyEventArgs e)
        {
            // Only Enter applies the search; other keys just edit the text box.
            if (e.Key == System.Windows.Input.Key.Return)
            {
                FilterString = TextBoxSearch.Text.Trim();
                LoadTreeView();
            }
        }
        #endregion

        #region "TreeView Event"
        /// <summary>
        /// A double-click on a category node also goes through SelectPayItem and shows the
        /// nothing-selected warning.
        /// </summary>
        private void TreeViewPayItem_MouseDoubleClick(object sender, System.Windows.Input.MouseButtonEventArgs e)
        {
            SelectPayItem();
        }
        #endregion
    }
}
