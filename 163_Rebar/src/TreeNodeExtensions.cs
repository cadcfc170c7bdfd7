using System.Windows.Forms;

namespace Rebar
{
    /// <summary>
    /// Moves a tree node one place up or down among its siblings (the unit menu's Move Unit Up/Down), keeping
    /// it selected. A node already first (or last) stays where it is.
    /// </summary>
    public static class TreeNodeExtensions
    {
        public static void MoveUp(this TreeNode node)
        {
            Move(node, -1);
        }

        public static void MoveDown(this TreeNode node)
        {
            Move(node, 1);
        }

        private static void Move(TreeNode node, int step)
        {
            TreeView view = node.TreeView;
            TreeNodeCollection siblings = node.Parent != null ? node.Parent.Nodes : view?.Nodes;
            if (siblings == null) return;
            int index = node.Index + step;
            if (index < 0 || index >= siblings.Count) return;
            siblings.Remove(node);
            siblings.Insert(index, node);
            if (view != null) view.SelectedNode = node;
        }
    }
}
