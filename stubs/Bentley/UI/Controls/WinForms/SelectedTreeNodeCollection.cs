// Stand-in for the host's selection of a multi-select tree (Bentley.UI.Controls.WinForms.SelectedTreeNodeCollection),
// for 019's navigator: the selected nodes in the order selected; adding or clearing tells the owning tree, which marks
// the nodes and raises MultiSelectChanged.
using System.Collections.ObjectModel;
using System.Windows.Forms;

namespace Bentley.UI.Controls.WinForms
{
    public class SelectedTreeNodeCollection : Collection<TreeNode>
    {
        private readonly MultiSelectTreeView owner;

        public SelectedTreeNodeCollection(MultiSelectTreeView owner)
        {
            this.owner = owner;
        }

        protected override void InsertItem(int index, TreeNode item)
        {
            if (item == null || Contains(item))
                return;
            if (owner != null && !owner.AllowMultiSelect)
                ClearSilently();
            base.InsertItem(Count > index ? index : Count, item);
            owner?.OnSelectionChanged(item, true);
        }

        protected override void RemoveItem(int index)
        {
            TreeNode node = this[index];
            base.RemoveItem(index);
            owner?.OnSelectionChanged(node, false);
        }

        protected override void ClearItems()
        {
            ClearSilently();
            owner?.OnSelectionChanged(null, false);
        }

        private void ClearSilently()
        {
            foreach (TreeNode node in this)
                owner?.Unmark(node);
            base.ClearItems();
        }
    }
}
