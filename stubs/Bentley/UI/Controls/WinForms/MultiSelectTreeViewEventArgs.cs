// Stand-in for the host's multi-select tree event data (Bentley.UI.Controls.WinForms.MultiSelectTreeViewEventArgs),
// for 019's navigator: the tree's selected nodes after the change.
using System;
using System.Collections.Generic;
using System.Windows.Forms;

namespace Bentley.UI.Controls.WinForms
{
    public delegate void MultiSelectTreeViewEventHandler(object sender, MultiSelectTreeViewEventArgs e);

    public class MultiSelectTreeViewEventArgs : EventArgs
    {
        public MultiSelectTreeViewEventArgs(IList<TreeNode> nodes)
        {
            Nodes = nodes;
        }

        public IList<TreeNode> Nodes { get; }
    }
}
