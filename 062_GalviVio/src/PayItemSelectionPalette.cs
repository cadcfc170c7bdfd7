using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;

using GalviVio.Data_Classes;
using GalviVio.Data_Loaders;

namespace GalviVio
{
    /// <summary>
    /// The Pay Item Selection palette the Quantity Reports palette opens (Select Pay Items): the pay items of the
    /// pay-item file, grouped under the pay-item categories, each with a check box. Checking a category checks its
    /// pay items; the takeoff then keeps only the checked pay items (none checked: every pay item).
    /// </summary>
    public class PayItemSelectionPalette : UserControl
    {
        private readonly TreeView treeViewPayItems = new TreeView { Dock = DockStyle.Fill, CheckBoxes = true, HideSelection = false };
        private readonly Button btnClearSelection = new Button { Dock = DockStyle.Bottom, Text = "Clear Selection" };

        public PayItemSelectionPalette(string aecMergeFilePath)
        {
            Controls.Add(treeViewPayItems);
            Controls.Add(btnClearSelection);
            treeViewPayItems.AfterCheck += treeViewPayItems_AfterCheck;
            btnClearSelection.Click += btnClearSelection_Click;
            LoadPayItems(aecMergeFilePath);
        }

        /// <summary>
        /// One node a category (its title and description), holding a node a pay item ("id - description", the id as its
        /// tag).
        /// </summary>
        private void LoadPayItems(string aecMergeFilePath)
        {
            treeViewPayItems.BeginUpdate();
            treeViewPayItems.Nodes.Clear();
            foreach (CategoryDisplayData category in PayItemXmlDataLoader.GetCategorizedPayItems(aecMergeFilePath))
            {
                TreeNode categoryNode = treeViewPayItems.Nodes.Add(category.PayItemId + " - " + category.Description);
                foreach (PayItemDisplayData payItem in category.PayItemsList)
                {
                    TreeNode payItemNode = categoryNode.Nodes.Add(payItem.PayItemId + " - " + payItem.Description + " (" + payItem.UnitOfMeasure + ")");
                    payItemNode.Tag = payItem.PayItemId;
                }
            }
            treeViewPayItems.EndUpdate();
        }

        /// <summary>The ids of the checked pay items, in tree order.</summary>
        public List<string> GetSelectedPayItems()
        {
            return treeViewPayItems.Nodes.Cast<TreeNode>().SelectMany(c => c.Nodes.Cast<TreeNode>())
                .Where(n => n.Checked).Select(n => (string)n.Tag).ToList();
        }

        private void treeViewPayItems_AfterCheck(object sender, TreeViewEventArgs e)
        {
            // A category's check goes to its pay items (set by code: their own AfterCheck does nothing more).
            if (e.Action != TreeViewAction.Unknown && e.Node.Tag == null)
            {
                foreach (TreeNode payItemNode in e.Node.Nodes)
                {
                    payItemNode.Checked = e.Node.Checked;
                }
            }
        }

        private void btnClearSelection_Click(object sender, EventArgs e)
        {
            foreach (TreeNode categoryNode in treeViewPayItems.Nodes)
            {
                categoryNode.Checked = false;
                foreach (TreeNode payItemNode in categoryNode.Nodes)
                {
                    payItemNode.Checked = false;
                }
            }
        }
    }
}
