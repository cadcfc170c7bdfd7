/*
 * A Windows Forms tree node that holds the settings of one menu entry as strings and can move
 * itself, or place a new node, within the TreeView that shows the menu. Every property setter
 * stores null as an empty string, so the getters never return null. Setting miType to one of three
 * recognised values runs the matching format routine. The move and insert methods first check that
 * the node sits in a view and has suitable MenuItemTreeNode neighbours, then remove and reinsert
 * it and select it again. Any exception inside them or Select is caught and ignored, so a failed
 * step leaves the tree as it was at that point.
 */
using System;


namespace APP.Bradelio.Editor.Panels.ToolbarPanel.EditorPanels.MenuEditorPanel
{
    /// <summary>
    /// MenuItemTreeNode
    /// </summary>
    internal class MenuItemTreeNode : System.Windows.Forms.TreeNode
    {
        #region  Private Storage

        /// <summary>
        /// Private Storage:  miType
        /// </summary>
        private string mi_type = "";

        /// <summary>
        /// Private Storage:  miUstnCommand
        /// </summary>
        private string mi_ustn_command = "";

        /// <summary>
        /// Private Storage:  miUstnImageCommand
        /// </summary>
        private string mi_ustn_image_command = "";

        /// <summary>
        /// Private Storage:  miUstnToolsettings
        /// </summary>
        private string mi_ustn_toolsettings = "";

        /// <summary>
        /// Private Storage:  miAcadCommand
        /// </summary>
        private string mi_acad_command = "";

        /// <summary>
        /// Private Storage:  miAcadImageCommand
        /// </summary>
        private string mi_acad_image_command = "";

        /// <summary>
        /// Private Storage:  miImageSource
        /// </summary>
        private string mi_image_source = "";

        /// <summary>
        /// Private Storage:  miImageName
        /// </summary>
        private string mi_image_name = "";

        /// <summary>
        /// Private Storage:  miTooltip
        /// </summary>
        private string mi_tooltip = "";

        /// <summary>
        /// Private Storage:  miShortcut
        /// </summary>
        private string mi_shortcut = "";

        #endregion

        /// <summary>
        /// Constructor
        /// </summary>
        internal MenuItemTreeNode()
        {
            // The node starts with no label and with menu-item formatting, but mi_type is still
            // empty, so miType reports "" rather than "MenuItem" until a caller sets it.
            Text = "";
            FormatAsMenuItem();
        }

        #region Properties

        /// <summary>
        /// Property:  miType
        /// </summary>
        internal string miType
        {
            set
            {
                mi_type = value == null ? string.Empty : value;

                // The comparisons are exact and case-sensitive. Any other value, including "", is
                // stored but runs no format routine, so the node keeps whatever formatting it had.
                if (mi_type ==  "SubMenu")
                {
                    FormatAsSubMenu();
                }

                if (mi_type == "MenuItem")
                {
                    FormatAsMenuItem();
                }

                if (mi_type == "Separator")
                {
                    FormatAsSeparator();
                }
            }
            get
            {
                // This returns the stored string as set, or "" if nothing has been set, even
                // though the constructor has already applied menu-item formatting.
                return mi_type;
            }
        }

        /// <summary>
        /// Property:  miUstnCommand
        /// </summary>
        internal string miUstnCommand
        {
            set
            {
                mi_ustn_command = value == null ? string.Empty : value;
            }
            get
            {
                return mi_ustn_command;
            }
        }

        /// <summary>
        /// Property:  miUstnImageCommand
        /// </summary>
        internal string miUstnImageCommand
        {
            set
            {
                mi_ustn_image_command = value == null ? string.Empty : value;
            }
            get
            {
                return mi_ustn_image_command;
            }
        }

        /// <summary>
        /// Property:  miUstnToolsettings
        /// </summary>
        internal string miUstnToolsettings
        {
            set
            {
                mi_ustn_toolsettings = value == null ? string.Empty : value;
            }
            get
            {
                return mi_ustn_toolsettings;
            }
        }

        /// <summary>
        /// Property:  miAcadCommand
        /// </summary>
        internal string miAcadCommand
        {
            set
            {
                mi_acad_command = value == null ? string.Empty : value;
            }
            get
            {
                return mi_acad_command;
            }
        }

        /// <summary>
        /// Property:  miAcadImageCommand
        /// </summary>
        internal string miAcadImageCommand
        {
            set
            {
                mi_acad_image_command = value == null ? string.Empty : value;
            }
            get
            {
                return mi_acad_image_command;
            }
        }

        /// <summary>
        /// Property:  miImageSource
        /// </summary>
        internal string miImageSource
        {
            set
            {
                mi_image_source = value == null ? string.Empty : value;

            }
            get
            {
                return mi_image_source;
            }
        }

        /// <summary>
        /// Property:  miImageName
        /// </summary>
        internal string miImageName
        {
            set
            {
                mi_image_name = value == null ? string.Empty : value;
            }
            get
            {
                return mi_image_name;
            }
        }

        /// <summary>
        /// Property:  miTooltip
        /// </summary>
        internal string miTooltip
        {
            set
            {
                mi_tooltip = value == null ? string.Empty : value;
            }
            get
            {
                return mi_tooltip;
            }
        }

        /// <summary>
        /// Property:  miShortcut
        /// </summary>
        internal string miShortcut
        {
            set
            {
                mi_shortcut = value == null ? string.Empty : value;
            }
            get
            {
                return mi_shortcut;
            }
        }

        #endregion

        /// <summary>
        /// FormatAsSeparator
        /// </summary>
        internal void FormatAsSeparator()
        {
            // A separator has no label. Neither of the other format routines sets Text, so a label
            // cleared here stays empty if the type is changed later.
            Text = "";
        }

        /// <summary>
        /// FormatAsMenuItem
        /// </summary>
        internal void FormatAsMenuItem()
        {
        }

        /// <summary>
        /// FormatAsSubMenu
        /// </summary>
        internal void FormatAsSubMenu()
        {
        }

        /// <summary>
        /// MoveUp
        /// </summary>
        internal void MoveUp()
        {
            try
            {
                System.Windows.Forms.TreeView ptrView = TreeView;

                if (ptrView == null)
                {
                    return;
                }

                // The parent must be a MenuItemTreeNode, so nodes held directly in the view's
                // Nodes collection cannot be moved up.
                MenuItemTreeNode parent_tnode = Parent as MenuItemTreeNode;

                if (parent_tnode == null)
                {
                    return;
                }

                // PrevNode is the previous sibling. It is null for the first child, so that node
                // stays where it is.
                MenuItemTreeNode previous_tnode = PrevNode as MenuItemTreeNode;

                if (previous_tnode == null)
                {
                    return;
                }

                // The previous sibling comes before this node, so removing this node does not
                // change its index. With this node at 3 and the previous one at 2, reinserting at
                // 2 swaps them.
                int insert_pos = previous_tnode.Index;

                ptrView.SelectedNode = this;
                Collapse();

                // Collapse folds the subtree before the node is detached, and the whole subtree
                // moves along with it.
                Remove();

                parent_tnode.Nodes.Insert(insert_pos, this);

                // Removal takes the node out of the view, so it is selected again after it is
                // reinserted.
                ptrView.SelectedNode = this;
            }
            catch
            {
            }
        }

        /// <summary>
        /// MoveDown
        /// </summary>
        internal void MoveDown()
        {
            try
            {
                System.Windows.Forms.TreeView ptrView = TreeView;

                if (ptrView == null)
                {
                    return;
                }

                MenuItemTreeNode parent_tnode = Parent as MenuItemTreeNode;

                if (parent_tnode == null)
                {
                    return;
                }

                // NextNode is null for the last child, so that node cannot move down.
                MenuItemTreeNode next_tnode = NextNode as MenuItemTreeNode;

                if (next_tnode == null)
                {
                    return;
                }

                // Removing this node shifts the next sibling down by one. With this node at 2 and
                // the next one at 3, the next one moves to 2 and this node is reinserted at 3, so
                // they swap.
                int insert_pos = next_tnode.Index;

                ptrView.SelectedNode = this;
                Collapse();

                Remove();

                parent_tnode.Nodes.Insert(insert_pos, this);

                ptrView.SelectedNode = this;
            }
            catch
            {
            }
        }

        /// <summary>
        /// MoveLeft
        /// </summary>
        internal void MoveLeft()
        {
            try
            {
                System.Windows.Forms.TreeView ptrView = TreeView;

                if (ptrView == null)
                {
                    return;
                }

                MenuItemTreeNode parent_tnode = Parent as MenuItemTreeNode;

                if (parent_tnode == null)
                {
                    return;
                }

                // The first top-level node of the view acts as a fixed container. Its direct
                // children are never moved out to its level.
                if (parent_tnode == ptrView.Nodes[0])
                {
                    return;
                }

                // Moving left needs a grandparent that is a MenuItemTreeNode to receive the node.
                MenuItemTreeNode grandparent_tnode = parent_tnode.Parent as MenuItemTreeNode;

                if (grandparent_tnode == null)
                {
                    return;
                }

                // The parent is not a sibling of this node, so its index stays the same after
                // removal. If the parent is at 1, this node is inserted at 1 and the parent shifts
                // to 2, just before its former child.
                int insert_pos = parent_tnode.Index;

                ptrView.SelectedNode = this;
                Collapse();

                Remove();

                grandparent_tnode.Nodes.Insert(insert_pos, this);

                ptrView.SelectedNode = this;
            }
            catch
            {
            }
        }

        /// <summary>
        /// MoveRight
        /// </summary>
        internal void MoveRight()
        {
            try
            {
                System.Windows.Forms.TreeView ptrView = TreeView;

                if (ptrView == null)
                {
                    return;
                }

                // MoveRight does not check for a parent, so it also works on top-level nodes.
                MenuItemTreeNode previous_tnode = PrevNode as MenuItemTreeNode;
                MenuItemTreeNode next_tnode = NextNode as MenuItemTreeNode;

                // nothing to do if neither adjacent node is valid
                if (previous_tnode == null && next_tnode == null)
                {
                    return;
                }

                MenuItemTreeNode target_tnode = null;

                // The type is read from the sibling's field. A neighbour that is not a "SubMenu",
                // such as a "MenuItem" or "Separator", can never receive the node.
                if (previous_tnode != null && previous_tnode.mi_type == "SubMenu")
                {
                    target_tnode = previous_tnode;
                }

                // The next sibling is checked after the previous one. If both are submenus, the
                // node moves into the next one.
                if (next_tnode != null && next_tnode.mi_type == "SubMenu")
                {
                    target_tnode = next_tnode;
                }

                if (target_tnode == null)
                {
                    return;
                }

                ptrView.SelectedNode = this;
                Collapse();

                Remove();

                // The node becomes the first child of the chosen submenu.
                target_tnode.Nodes.Insert(0, this);

                ptrView.SelectedNode = this;
            }
            catch
            {
            }
        }

        /// <summary>
        /// InsertBefore
        /// </summary>
        internal void InsertBefore(MenuItemTreeNode new_tnode)
        {
            try
            {

                if (TreeView == null)
                {
                    return;
                }

                // A new node can be placed only beside a node whose parent is a MenuItemTreeNode,
                // so nothing can be inserted beside a top-level node.
                MenuItemTreeNode parent_tnode = Parent as MenuItemTreeNode;

                if (parent_tnode == null)
                {
                    return;
                }

                // Inserting at this node's own index puts the new node in front of it and shifts
                // this node up by one. With this node at 2, the new node takes 2 and this node
                // moves to 3.
                int insert_pos = Index;

                parent_tnode.Nodes.Insert(insert_pos, new_tnode);

                // This is the class's own Select. It works because the new node has just been
                // added to the same view.
                new_tnode.Select();

                // Both nodes are made visible, and the new node last, so the final scroll settles
                // on the inserted node.
                EnsureVisible();
                new_tnode.EnsureVisible();
            }
            catch
            {
            }
        }

        /// <summary>
        /// InsertAfter
        /// </summary>
        internal void InsertAfter(MenuItemTreeNode new_tnode)
        {
            try
            {

                if (TreeView == null)
                {
                    return;
                }

                MenuItemTreeNode parent_tnode = Parent as MenuItemTreeNode;

                if (parent_tnode == null)
                {
                    return;
                }

                // The new node goes directly after this one. With this node at 2, the new node is
                // inserted at 3.
                int insert_pos = Index+1;

                parent_tnode.Nodes.Insert(insert_pos, new_tnode);

                // The new node is selected and then scrolled into view, as in InsertBefore.
                new_tnode.Select();

                EnsureVisible();
                new_tnode.EnsureVisible();
            }
            catch
            {
            }
        }

        /// <summary>
        /// Select
        /// </summary>
        internal void Select()
        {
            try
            {
                // A node that is not in any view cannot be selected, so the call is then skipped.
                System.Windows.Forms.TreeView ptrView = TreeView;

                if (ptrView == null)
                {
                    return;
                }

                ptrView.SelectedNode = this;
            }
            catch
            {
            }
        }
    }
}
