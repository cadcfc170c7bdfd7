// Stand-in for the host's multi-select tree (Bentley.UI.Controls.WinForms.MultiSelectTreeView), for 019's navigator:
// a WinForms tree keeping its own selection (SelectedNodes); a click selects the node (with Ctrl, adds or removes it
// when AllowMultiSelect), selected nodes are shown highlighted, and every change raises MultiSelectChanged.
using System.Drawing;
using System.Windows.Forms;

namespace Bentley.UI.Controls.WinForms
{
    public class MultiSelectTreeView : TreeView
    {
        public MultiSelectTreeView()
        {
            SelectedNodes = new SelectedTreeNodeCollection(this);
        }

        public bool AllowMultiSelect { get; set; } = true;

        public SelectedTreeNodeCollection SelectedNodes { get; }

        public event MultiSelectTreeViewEventHandler MultiSelectChanged;

        protected override void OnAfterSelect(TreeViewEventArgs e)
        {
            base.OnAfterSelect(e);
            if (e.Node == null)
                return;
            if (AllowMultiSelect && (ModifierKeys & Keys.Control) != 0)
            {
                if (SelectedNodes.Contains(e.Node))
                    SelectedNodes.Remove(e.Node);
                else
                    SelectedNodes.Add(e.Node);
            }
            else if (SelectedNodes.Count != 1 || SelectedNodes[0] != e.Node)
            {
                SelectedNodes.Clear();
                SelectedNodes.Add(e.Node);
            }
        }

        internal void Unmark(TreeNode node)
        {
            node.BackColor = Color.Empty;
            node.ForeColor = Color.Empty;
        }

        internal void OnSelectionChanged(TreeNode node, bool selected)
        {
            if (node != null)
            {
                if (selected)
                {
                    node.BackColor = SystemColors.Highlight;
                    node.ForeColor = SystemColors.HighlightText;
                }
                else
                {
                    Unmark(node);
                }
            }
            MultiSelectChanged?.Invoke(this, new MultiSelectTreeViewEventArgs(SelectedNodes));
        }
    }
}
