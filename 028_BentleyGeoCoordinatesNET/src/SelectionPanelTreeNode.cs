using System.Windows.Forms;

namespace Bentley.GeoCoordinatesNET
{
    // Base class for tree nodes in the CCNamedGroup selection panel.
    // Defines a string name for the node and a context menu to be used for
    // user interaction.
    internal class SelectionPanelTreeNode : TreeNode
    {
        // constructor
        internal SelectionPanelTreeNode(string name, ContextMenu contextMenu)
        : base(name)
        {
            ContextMenu = contextMenu;
        }

        /// <summary>
        /// Leaves Text empty; the caller must set it if the node is to be named.
        /// </summary>
        internal SelectionPanelTreeNode(ContextMenu contextMenu)
        {
            ContextMenu = contextMenu;
        }

        // properties
        internal FileTreeNode FileNode
        {
            get
            {
                // Walks up from this node itself, so a FileTreeNode returns itself; a node with no
                // FileTreeNode ancestor (or not yet added to a tree) yields null.
                TreeNode thisNode = this;
                while (null != thisNode)
                {
                    if (thisNode is FileTreeNode fileNode)
                    {
                        return fileNode;
                    }
                    thisNode = thisNode.Parent;
                }

                return null;
            }
        }

        /// <summary>
        /// All capability flags default to false so a node permits no action unless its subclass
        /// overrides the flag it supports.
        /// </summary>
        internal virtual bool IsGroupNode { get => false; }
        internal virtual bool CanRename { get => false; }
        internal virtual bool CanDeleteFromGroup { get => false; }
        internal virtual bool CanDeleteFromLibrary { get => false; }
        internal virtual bool CanCreateSubgroupOf { get => false; }
        internal virtual bool CanPasteFromClipboard { get => false; }
        internal virtual bool CanCopyToClipboard { get => false; }
        internal virtual bool CanAddToFavorites { get => false; }
        internal virtual bool CanEdit { get => false; }
        internal virtual bool CanEditDatums { get => false; }
    }
}
