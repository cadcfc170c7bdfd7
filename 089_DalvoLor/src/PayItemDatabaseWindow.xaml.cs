/*
 * WPF dialog for choosing a conduit pay item from an XML pay item database. When initialized, it
 * restores its size from Program.settings and locates the database: first the saved user setting,
 * then a registry-derived standard location, then a file browser. It then deserializes the file
 * into pid and builds the tree, which holds only top-level categories whose title contains
 * "Signalization", their non-empty subcategories, and pay items whose description contains
 * "conduit" and that match the search text. OK hands the chosen node's text and PayItem to the
 * caller through the two SelectedPayItem properties, and closing saves the window size.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Documents;
using System.Windows.Media.Animation;
using System.IO;
using System.Xml.Serialization;
using System.Windows.Forms;

namespace DalvoLor
{
    /// <summary>
    /// Interaction logic for PayItemDatabaseWindow.xaml
    /// </summary>
    public partial class PayItemDatabaseWindow : Window
    {
        public PayItemDatabaseWindow()
        {
            InitializeComponent();
        }

        private bool DontShow
        {
            get;
        }

        public String SelectedPayItem { get; set; }
        public PayItem SelectedPayItem2 { get; set; }
        /// <summary>
        /// Empty or whitespace means no filtering; ButtonSearch_Click sets it trimmed.
        /// </summary>
        private String FilterString = String.Empty;
        /// <summary>
        /// Stays null until a database file has been read; until then LoadTreeView shows an empty
        /// tree.
        /// </summary>
        PayitemDatabase pid = null;

        private void PIDWindow_Loaded(object sender, RoutedEventArgs e)
        {
            this.Activate();
        }

        private void PIDWindow_Closing(object sender, System.ComponentModel.CancelEventArgs e)
        {
            try
            {
                // Only width and height are stored, and SaveSettings writes the file right away on
                // each close.
                Program.settings.PayItemDialogWidth = this.Width;
                Program.settings.PayItemDialogHeight = this.Height;
                Program.settings.SaveSettings();
            }
            catch (Exception ex)
            {
                 Program.LogEx(ex);
            }
        }

        private String BrowseForDbPath()
        {
            using OpenFileDialog dlg = new OpenFileDialog();
            dlg.Filter = "Xml file (*.xml)|*.xml|All files (*.*)|*.*";
            dlg.Multiselect = false;
            dlg.Title = "Payitem Database";

            System.Windows.Forms.DialogResult result = dlg.ShowDialog();
            if (result == System.Windows.Forms.DialogResult.OK)
                return dlg.FileName;
            // Cancel yields an empty string, which the caller's File.Exists check rejects.
            return String.Empty;
        }

        private String GetPayItemDatabaseLocation()
        {
            // A stored path that still exists wins; otherwise the stale setting is cleared and
            // saved before the registry lookup.
            var payitemdatafile = Properties.Settings.Default.userPayItemDatabaseLocation;
            if (File.Exists(payitemdatafile))
                return payitemdatafile;
            else
            {
                Properties.Settings.Default.userPayItemDatabaseLocation = String.Empty;
                Properties.Settings.Default.Save();

                payitemdatafile = String.Empty;
                // The machine-wide registry value names an organization folder, and the database
                // is expected at a fixed relative path under it. A missing key, value or file
                // returns an empty string.
                using var key = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(@"Software\PELTELIN\PELTELIN_CONNECT");
                if (key == null) return payitemdatafile;
                var peltelinOrgValue = key.GetValue("PELTELIN_ORGANIZATION") as string;
                if (String.IsNullOrEmpty(peltelinOrgValue)) return payitemdatafile;
                var peltelinPayItemDb = Path.Combine(peltelinOrgValue, @"PELTELIN\StandardsData\payitemdb.xml");
                if (File.Exists(peltelinPayItemDb))
                {
                    payitemdatafile = peltelinPayItemDb;
                    // Remembered so later openings skip the registry lookup.
                    Properties.Settings.Default.userPayItemDatabaseLocation = payitemdatafile;
                    Properties.Settings.Default.Save();
                }

                return payitemdatafile;
            }
        }

        private void PIDWindow_Initialized(object sender, EventArgs e)
        {
            try
            {
                var dbPath = GetPayItemDatabaseLocation();

                if (Program.settings != null)
                {
                    this.Width = Program.settings.PayItemDialogWidth;
                    this.Height = Program.settings.PayItemDialogHeight;
                }
               
                // Covers both an empty result from GetPayItemDatabaseLocation and a path to a
                // missing file.
                if (!File.Exists(dbPath))
                {
                    //File not Found, Show File Open Browser
                    dbPath = BrowseForDbPath();

                    // If the browser is cancelled, the method returns before loading, leaving pid
                    // null and the tree empty.
                    if (!File.Exists(dbPath))
                        return;
                }

                using (System.IO.TextReader reader = new StreamReader(dbPath))
                {
                    XmlSerializer deserializer = new XmlSerializer(typeof(PayitemDatabase));
                    pid = (PayitemDatabase)deserializer.Deserialize(reader);
                }

                LoadTreeView();

                // Saved only after a successful read and tree build, so a file that fails to
                // deserialize is not remembered.
                Properties.Settings.Default.userPayItemDatabaseLocation = dbPath;
                Properties.Settings.Default.Save();
            }
            catch (Exception ex)
            {
                Program.LogEx(ex);
            }
        }

        private void LoadTreeView()
        {
            // Rebuilt from scratch on every call, so a new search text replaces the previous
            // results.
            TreeViewPayItem.Items.Clear();
            if (pid == null) return;
            foreach (Category c in pid.Categories)
            {
                // This title match is case-sensitive, unlike the description and filter matches,
                // and a matching category is added even when nothing under it passes the filters.
                if (c.Title.Contains("Signalization") == true)
                {
                    TreeViewItem newitem = new TreeViewItem();
                    newitem.Header = c.Title;
                    TreeViewPayItem.Items.Add(newitem);
                    getCategories(newitem, c.Categories);
                    getPayItems(newitem, c);
                }
            }
            // Every rebuild re-expands the whole tree so filtered matches are visible.
            InitializeExpander();
        }

        private void getCategories(TreeViewItem n, List<Category> cats)
        {
            foreach (Category c in cats)
            {
                TreeViewItem newitem = new TreeViewItem();
                newitem.Header = c.Title;
                getCategories(newitem, c.Categories);
                getPayItems(newitem, c);
                // A subcategory is attached only when it ended up with children, so branches
                // without matching pay items are pruned. Recursion runs first, so this count
                // includes nested results.
                if (newitem.Items.Count > 0)
                    n.Items.Add(newitem);
            }
            
        }

        private void getPayItems(TreeViewItem n, Category cat)
        {
            if (cat.PayItems == null) return;
            foreach (PayItem p in cat.PayItems)
            {
                // Case-insensitive: a description such as "PVC Conduit 2in" passes because it is
                // lowercased before the check.
                if (p.attributes.Description.ToLower().Contains("conduit") == true)
                {
                    String itemString = p.attributes.Id + " - " + p.attributes.Description + " - " + p.attributes.Layer;
                    bool addFilterItem = false;
                    if (String.IsNullOrWhiteSpace(FilterString) == true)
                    {
                        addFilterItem = true;
                    }
                    else
                    {
                        // The filter is checked case-insensitively against the full "Id -
                        // Description - Layer" text, so a search can match any of the three
                        // fields.
                        if (itemString.ToLower().Contains(FilterString.ToLower()) == true) addFilterItem = true; 
                    }

                    if (addFilterItem == true)
                    {
                        TreeViewItem newitem = new TreeViewItem();
                        newitem.Header = itemString;
                        // The PayItem rides on the node so OK can return it directly.
                        newitem.Tag = p;
                        n.Items.Add(newitem);
                    }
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
                Program.LogEx(ex);
            }
        }

        private void ButtonCancel_Click(object sender, RoutedEventArgs e)
        {
            this.DialogResult = false;
            Close();
        }

        private void ButtonOk_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                TreeViewItem treeSelection = new TreeViewItem();
                treeSelection = (TreeViewItem)TreeViewPayItem.SelectedItem;
                // With nothing selected, or a category node (no Tag), the dialog stays open.
                if (treeSelection == null || treeSelection.Tag == null) return;
                // Header is the same "Id - Description - Layer" string built in getPayItems.
                SelectedPayItem = treeSelection.Header.ToString();
                SelectedPayItem2 = (PayItem)treeSelection.Tag;
                this.DialogResult = true;
                Close();
            }
            catch (Exception ex)
            {
                 Program.LogEx(ex);
            }
        }

        private void ExpandAllNodes(TreeViewItem rootitem)
        {
            foreach (var item in rootitem.Items)
            {
                TreeViewItem treeItem = item as TreeViewItem;
                if (treeItem == null)
                    continue;

                // Descendants are expanded before their parent, depth first.
                ExpandAllNodes(treeItem);
                treeItem.IsExpanded = true;
            }
        }

        private void CollapseAllNodes(TreeViewItem rootitem)
        {
            foreach (var item in rootitem.Items)
            {
                TreeViewItem treeItem = item as TreeViewItem;
                if (treeItem == null)
                    continue;

                CollapseAllNodes(treeItem);
                treeItem.IsExpanded = false;
            }
        }

        private void InitializeExpander()
        {
            // Expands each top-level node together with all of its descendants.
            foreach (var item in TreeViewPayItem.Items)
            {
                TreeViewItem treeItem = item as TreeViewItem;
                if (treeItem == null)
                    continue;

                ExpandAllNodes(treeItem);
                treeItem.IsExpanded = true;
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
                 Program.LogEx(ex);
            }
        }

        private void ButtonCollapse_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                // Mirror of InitializeExpander: every top-level node and all its descendants are
                // collapsed.
                foreach (var item in TreeViewPayItem.Items)
                {
                    TreeViewItem treeItem = item as TreeViewItem;
                    if (treeItem == null)
                        continue;

                    CollapseAllNodes(treeItem);
                    treeItem.IsExpanded = false;
                }
            }
            catch (Exception ex)
            {
                 Program.LogEx(ex);
            }
        }
    }
}
