/*
 * Holds one toolbar or menu entry's settings as strings on a WinForms tree node, and lets the node
 * move itself around its tree. Every setter turns null into an empty string, so every getter
 * returns a non-null string. Setting the type to one of three recognized values runs a matching
 * formatting step. The move and insert methods read the node's TreeView, Parent and sibling links,
 * return quietly when a link is missing or is not this node type, and otherwise detach, reinsert
 * and reselect the node. Any exception inside them is swallowed, so a failed rearrangement gives
 * the caller no error.
 */
using System;
using System.Windows.Forms;

namespace APP.Bradelio.Editor.Panels.ToolbarPanel.EditorPanels.ButtonEditorPanel
{
    internal class ButtonItemTreeNode : TreeNode
    {
        //**********************************************************************
        // Private Member Variables
        //**********************************************************************

        private string mi_type = "";
        private string mi_ustn_command = "";
        private string mi_ustn_image_command = "";
        private string mi_ustn_toolsettings = "";
        private string mi_acad_command = "";
        private string mi_acad_image_command = "";
        private string mi_image_source = "";
        private string mi_image_name = "";
        private string mi_tooltip = "";
        private string mi_shortcut = "";


        //**********************************************************************
        // Properties
        //**********************************************************************

        internal string miType
        {
            get { return mi_type; }
            set
            {
                // Null becomes empty, so the comparisons below and the one in MoveRight never see
                // null. Any other string is stored without a formatting step.
                mi_type = (value == null) ? String.Empty : value;

                // The comparisons are ordinal and case-sensitive, so "submenu" matches no branch.
                if (mi_type == "SubMenu")
                {
                    FormatAsSubMenu();
                }
                else if (mi_type == "MenuItem")
                {
                    FormatAsMenuItem();
                }
                else if (mi_type == "Separator")
                {
                    FormatAsSeparator();
                }
            }
        }

        internal string miUstnCommand
        {
            get { return mi_ustn_command; }
            set { mi_ustn_command = (value == null) ? String.Empty : value; }
        }

        internal string miUstnImageCommand
        {
            get { return mi_ustn_image_command; }
            set { mi_ustn_image_command = (value == null) ? String.Empty : value; }
        }

        internal string miUstnToolsettings
        {
            get { return mi_ustn_toolsettings; }
            set { mi_ustn_toolsettings = (value == null) ? String.Empty : value; }
        }

        internal string miAcadCommand
        {
            get { return mi_acad_command; }
            set { mi_acad_command = (value == null) ? String.Empty : value; }
        }

        internal string miAcadImageCommand
        {
            get { return mi_acad_image_command; }
            set { mi_acad_image_command = (value == null) ? String.Empty : value; }
        }

        internal string miImageSource
        {
            get { return mi_image_source; }
            set { mi_image_source = (value == null) ? String.Empty : value; }
        }

        internal string miImageName
        {
            get { return mi_image_name; }
            set { mi_image_name = (value == null) ? String.Empty : value; }
        }

        internal string miTooltip
        {
            get { return mi_tooltip; }
            set { mi_tooltip = (value == null) ? String.Empty : value; }
        }

        internal string miShortcut
        {
            get { return mi_shortcut; }
            set { mi_shortcut = (value == null) ? String.Empty : value; }
        }


        //**********************************************************************
        // Public Methods
        //**********************************************************************

        internal ButtonItemTreeNode()
        {
            // The label is cleared and menu-item formatting runs, but mi_type stays empty until
            // miType is assigned.
            Text = "";
            FormatAsMenuItem();
        }

        internal void FormatAsSeparator()
        {
            // A separator shows no label, so any existing Text is cleared.
            Text = "";
        }

        internal void FormatAsMenuItem()
        {
        }

        internal void FormatAsSubMenu()
        {
        }

        internal void MoveUp()
        {
            try
            {
                // Each link must exist, so a root-level node without a Parent cannot move up.
                TreeView      tview = TreeView;      if (tview == null) { return; }
                TreeNode      tparn = Parent;        if (tparn == null) { return; }
                TreeNode      tprev = PrevNode;      if (tprev == null) { return; }

                ButtonItemTreeNode mtparn = tparn as ButtonItemTreeNode; if (mtparn == null) { return; }
                ButtonItemTreeNode mtprev = tprev as ButtonItemTreeNode; if (mtprev == null) { return; }

                // The index is read before Remove. The previous sibling sits before this node, so
                // removing this node does not shift it. For example, with this node at 2 and the
                // previous sibling at 1, reinserting at 1 puts this node ahead of that sibling.
                int new_index = mtprev.Index;

                tview.SelectedNode = this;
                Collapse();
                Remove();
                mtparn.Nodes.Insert(new_index, this);
                // The node is reselected after insertion so the moved node stays the view's
                // selection.
                tview.SelectedNode = this;
            }
            catch { }
        }

        internal void MoveDown()
        {
            try
            {
                TreeView      tview = TreeView;      if (tview == null) { return; }
                TreeNode      tparn = Parent;        if (tparn == null) { return; }
                TreeNode      tnext = NextNode;      if (tnext == null) { return; }

                ButtonItemTreeNode mtparn = tparn as ButtonItemTreeNode; if (mtparn == null) { return; }
                ButtonItemTreeNode mtnext = tnext as ButtonItemTreeNode; if (mtnext == null) { return; }

                // With this node at 2 and the next sibling at 3, Remove shifts that sibling to 2.
                // Inserting at 3 then places this node just after it.
                int new_index = mtnext.Index;

                tview.SelectedNode = this;
                Collapse();
                Remove();
                mtparn.Nodes.Insert(new_index, this);
                tview.SelectedNode = this;
            }
            catch { }
        }

        internal void MoveLeft()
        {
            try
            {
                TreeView      tview = TreeView;      if (tview == null) { return; }
                TreeNode      tparn = Parent;        if (tparn == null) { return; }

                ButtonItemTreeNode mtparn = tparn as ButtonItemTreeNode; if (mtparn == null) { return; }
                // Children of the view's first root node stay where they are.
                if (mtparn == tview.Nodes[0]) { return; }

                // Moving left needs a grandparent, so children of any root-level node return here.
                TreeNode      tgpne = tparn.Parent;  if (tgpne == null) { return; }
                ButtonItemTreeNode mtgpne = tgpne as ButtonItemTreeNode; if (mtgpne == null) { return; }

                // Removing this node from its parent does not change the parent's own index. If
                // the parent sits at 1 in the grandparent, this node lands at 2, right after its
                // former parent.
                int new_index = mtparn.Index + 1;

                tview.SelectedNode = this;
                Collapse();
                Remove();
                mtgpne.Nodes.Insert(new_index, this);
                tview.SelectedNode = this;
            }
            catch { }
        }

        internal void MoveRight()
        {
            try
            {
                TreeView      tview = TreeView;      if (tview == null) { return; }
                // Unlike the other moves, this one needs no Parent, so a root-level node can also
                // move into a neighboring submenu.
                TreeNode      tprev = PrevNode;
                TreeNode      tnext = NextNode;

                ButtonItemTreeNode mtprev = tprev as ButtonItemTreeNode;
                ButtonItemTreeNode mtnext = tnext as ButtonItemTreeNode;

                // Both neighbors missing, or neither of this node type, means there is no target.
                if (mtprev == null && mtnext == null) { return; }

                ButtonItemTreeNode next_sibling = null;

                if (mtprev != null && mtprev.mi_type == "SubMenu")
                {
                    next_sibling = mtprev;
                }

                // The next sibling is checked last, so when both neighbors are submenus the node
                // goes into the next one.
                if (mtnext != null && mtnext.mi_type == "SubMenu")
                {
                    next_sibling = mtnext;
                }

                // If neither neighbor has type "SubMenu", the node stays where it is.
                if (next_sibling == null) { return; }

                tview.SelectedNode = this;
                Collapse();
                Remove();
                // The node becomes the first child of the chosen submenu.
                next_sibling.Nodes.Insert(0, this);
                tview.SelectedNode = this;
            }
            catch { }
        }

        internal void InsertBefore(ButtonItemTreeNode new_tnode)
        {
            try
            {
                TreeView      tview = TreeView;      if (tview == null) { return; }
                TreeNode      tparn = Parent;        if (tparn == null) { return; }

                ButtonItemTreeNode mtparn = tparn as ButtonItemTreeNode; if (mtparn == null) { return; }

                // Inserting at this node's own index pushes this node down one place, so the new
                // node lands directly ahead of it.
                int insert_index = Index;

                mtparn.Nodes.Insert(insert_index, new_tnode);
                // The new node is selected, and both nodes are scrolled or expanded into view.
                new_tnode.Select();
                EnsureVisible();
                new_tnode.EnsureVisible();
            }
            catch { }
        }

        internal void InsertAfter(ButtonItemTreeNode new_tnode)
        {
            try
            {
                TreeView      tview = TreeView;      if (tview == null) { return; }
                TreeNode      tparn = Parent;        if (tparn == null) { return; }

                ButtonItemTreeNode mtparn = tparn as ButtonItemTreeNode; if (mtparn == null) { return; }

                // Index + 1 places the new node directly after this one. For the last child this
                // equals the child count, so the new node is appended.
                int insert_index = Index + 1;

                mtparn.Nodes.Insert(insert_index, new_tnode);
                new_tnode.Select();
                EnsureVisible();
                new_tnode.EnsureVisible();
            }
            catch { }
        }

        internal void Select()
        {
            try
            {
                TreeView tview = TreeView;

                // A node that is not in a view has nothing to select in.
                if (tview == null)
                {
                    return;
                }

                tview.SelectedNode = this;
            }
            catch { }
        }
    }
}
