// Stand-in for the third-party RikTheVeggie.TriStateTreeView control (not served by any registry).
// Written from its callers in 219_StructuresPayItemStandardBuilder: a TreeView whose nodes carry a
// three-way check state in StateImageIndex (0 unchecked, 1 checked, 2 mixed). Checking a node
// (by a click on its state image, the space key, or by setting TreeNode.Checked) passes the state
// down to all of its children and up to its parents, which become mixed when their children differ.
// Under Mono, setting TreeNode.Checked to the value it already has raises no AfterCheck, so such a
// set changes no state image here (Select None leaves a mixed bridge as it is).
using System.Drawing;
using System.Windows.Forms;
using System.Windows.Forms.VisualStyles;

namespace RikTheVeggie
{
    public class TriStateTreeView : TreeView
    {
        public enum CheckedState { UnChecked = 0, Checked = 1, Mixed = 2 }

        private bool ignoreClickAction;

        public TriStateTreeView()
        {
            StateImageList = new ImageList();
            StateImageList.ImageSize = new Size(16, 16);
            DrawState(CheckBoxState.UncheckedNormal);
            DrawState(CheckBoxState.CheckedNormal);
            DrawState(CheckBoxState.MixedNormal);
            CheckBoxes = false;
        }

        private void DrawState(CheckBoxState state)
        {
            Bitmap bmp = new Bitmap(16, 16);
            using (Graphics g = Graphics.FromImage(bmp))
            {
                ButtonState buttonState = state == CheckBoxState.UncheckedNormal ? ButtonState.Normal
                    : state == CheckBoxState.CheckedNormal ? ButtonState.Checked : ButtonState.Checked | ButtonState.Inactive;
                ControlPaint.DrawCheckBox(g, 1, 1, 14, 14, buttonState | ButtonState.Flat);
            }
            StateImageList.Images.Add(bmp);
        }

        /// <summary>Sets the node's state image from its Checked value, passes it to the children and updates the parents.</summary>
        protected override void OnAfterCheck(TreeViewEventArgs e)
        {
            base.OnAfterCheck(e);
            if (ignoreClickAction)
                return;
            ignoreClickAction = true;
            try
            {
                CheckedState state = e.Node.Checked ? CheckedState.Checked : CheckedState.UnChecked;
                e.Node.StateImageIndex = (int)state;
                UpdateChildState(e.Node.Nodes, state);
                UpdateParentState(e.Node.Parent);
            }
            finally
            {
                ignoreClickAction = false;
            }
        }

        /// <summary>
        /// Nodes shown for the first time (as their parent opens) get the state image of their Checked value, and the
        /// parent then takes its state from them.
        /// </summary>
        protected override void OnBeforeExpand(TreeViewCancelEventArgs e)
        {
            base.OnBeforeExpand(e);
            if (e.Cancel || e.Node.Nodes.Count == 0)
                return;
            bool anyNew = false;
            foreach (TreeNode child in e.Node.Nodes)
            {
                if (child.StateImageIndex < 0)
                {
                    child.StateImageIndex = child.Checked ? (int)CheckedState.Checked : (int)CheckedState.UnChecked;
                    anyNew = true;
                }
            }
            if (anyNew)
                UpdateParentState(e.Node);
        }

        /// <summary>A left click on a node's state image toggles it (a mixed node becomes checked).</summary>
        protected override void OnNodeMouseClick(TreeNodeMouseClickEventArgs e)
        {
            base.OnNodeMouseClick(e);
            if (e.Button != MouseButtons.Left || e.Node == null)
                return;
            int imageLeft = e.Node.Bounds.Left - (ImageList != null ? ImageList.ImageSize.Width : 0) - StateImageList.ImageSize.Width;
            if (e.X < imageLeft - 2 || e.X > imageLeft + StateImageList.ImageSize.Width + 2)
                return;
            e.Node.Checked = e.Node.StateImageIndex != (int)CheckedState.Checked;
        }

        protected override void OnKeyDown(KeyEventArgs e)
        {
            base.OnKeyDown(e);
            if (e.KeyCode == Keys.Space && SelectedNode != null)
                SelectedNode.Checked = SelectedNode.StateImageIndex != (int)CheckedState.Checked;
        }

        private void UpdateChildState(TreeNodeCollection nodes, CheckedState state)
        {
            foreach (TreeNode child in nodes)
            {
                child.Checked = state == CheckedState.Checked;
                child.StateImageIndex = (int)state;
                UpdateChildState(child.Nodes, state);
            }
        }

        /// <summary>Sets the given node (and each node above it) from its children: all checked, all unchecked, or mixed.</summary>
        public void UpdateParentState(TreeNode node)
        {
            bool ignore = ignoreClickAction;
            ignoreClickAction = true;
            try
            {
                for (; node != null; node = node.Parent)
                {
                    if (node.Nodes.Count == 0)
                    {
                        node.StateImageIndex = node.Checked ? (int)CheckedState.Checked : (int)CheckedState.UnChecked;
                        continue;
                    }
                    bool allChecked = true, allUnchecked = true;
                    foreach (TreeNode child in node.Nodes)
                    {
                        if (child.StateImageIndex != (int)CheckedState.Checked) allChecked = false;
                        if (child.StateImageIndex != (int)CheckedState.UnChecked) allUnchecked = false;
                    }
                    CheckedState state = allChecked ? CheckedState.Checked : allUnchecked ? CheckedState.UnChecked : CheckedState.Mixed;
                    node.Checked = state == CheckedState.Checked;
                    node.StateImageIndex = (int)state;
                }
            }
            finally
            {
                ignoreClickAction = ignore;
            }
        }
    }
}
