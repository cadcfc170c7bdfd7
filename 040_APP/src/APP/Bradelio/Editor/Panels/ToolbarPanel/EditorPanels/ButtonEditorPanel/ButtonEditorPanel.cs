/*
 * Hosts the editor for a single toolbar button, shown as a one-node tree on the left and a field
 * panel on the right. The constructor finishes the layout built by InitializeComponent and puts an
 * ImageFields control where the placeholder panel was. Selecting a tree node copies its data into
 * the fields through SynchUserPanel. Editing a field writes back to the node through
 * SynchTreeView. Both paths share UserPanelTreeNode and the SUSPEND_EVENT_HANDLING flag, which
 * stops each path from triggering the other. The file buttons hand off to FileNew, FileOpen,
 * FileSave and FileSaveAs.
 */
using System.Windows.Forms;

namespace APP.Bradelio.Editor.Panels.ToolbarPanel.EditorPanels.ButtonEditorPanel
{
    using System;
    using System.Drawing;
    using System.IO;

    using BRIVABEX.Helpers;
    using DevComponents.DotNetBar;
    using DevComponents.Editors;
    using DevComponents.AdvTree;

    using APP.Bradelio.Editor.Controls;

    internal partial class ButtonEditorPanel : _EditorPanel
    {
        #region Class Variables ...

            private Application             App;
            /// <summary>
            /// The node whose data the field panel is showing. SynchUserPanel sets it and
            /// SynchTreeView_Button writes into it; while it is null, SynchTreeView does nothing.
            /// </summary>
            private ButtonItemTreeNode      UserPanelTreeNode;
            /// <summary>
            /// Set while one sync direction is copying values. Changing a control's Text or Checked
            /// raises its change event, which would otherwise start a sync back the other way
            /// partway through.
            /// </summary>
            private bool                    SUSPEND_EVENT_HANDLING;

        #endregion


        #region Instantiate Class ...

            internal ButtonEditorPanel(Application app)
            {
                App = app;

                InitializeComponent();

                // The ImageFields control takes the placeholder's location, size and tab index, so
                // it fills the same slot in the layout. The placeholder is then removed and its
                // field cleared, so later code cannot reach the stale panel.
                ucImageFields               = new ImageFields(App);
                ucImageFields.BackColor     = Color.LightSteelBlue;
                ucImageFields.Location      = panImageFields.Location;
                ucImageFields.Name          = "ucImageFields";
                ucImageFields.Size          = panImageFields.Size;
                ucImageFields.TabIndex      = panImageFields.TabIndex;

                tabPage2.Controls.Add(ucImageFields);
                tabPage2.Controls.Remove(panImageFields);
                panImageFields = null;

                // Works together with treeView1_MouseDown, which selects the node under the cursor
                // first, so the context menu opens for the node that was clicked.
                treeView1.ContextMenu = contextTreeNode;
            }

        #endregion


        #region General Public Functions ...

            /// <summary>
            /// Returns the image for the root node, or null when the tree is empty, the root is not
            /// a ButtonItemTreeNode, or no image name is set. It also returns null when the source
            /// is not one of the three known values or the lookup throws.
            /// </summary>
            internal override Image GetImage()
            {
                ButtonItemTreeNode      rootNode;
                Image                   image;

                rootNode = null;
                try
                {
                    rootNode = treeView1.Nodes[0] as ButtonItemTreeNode;
                }
                catch { return null; }
                if (rootNode == null) { return null; }

                image = null;
                if (rootNode.miImageName != "")
                {
                    try
                    {
                        // The source picks the image list: an empty source means the images folder
                        // loaded for the current document, and the two bracketed names mean the
                        // built-in image sets. Any other source leaves the image null.
                        if (rootNode.miImageSource == "")                  { image = App.Images.Images_Folder.Images[rootNode.miImageName]; }
                        if (rootNode.miImageSource == "[Bradelio_Images_01]")   { image = App.Images.Bradelio_Images_01.Images[rootNode.miImageName]; }
                        if (rootNode.miImageSource == "[Bradelio_Images_02]")   { image = App.Images.Bradelio_Images_02.Images[rootNode.miImageName]; }
                    }
                    catch { image = null; }
                }

                return image;
            }

            internal bool IsTreeViewNodeSelected()
            {
                if (treeView1.Nodes.Count > 0  &&  treeView1.SelectedNode != null) { return true; }
                return false;
            }

            /// <summary>
            /// Only "SubMenu" and "RootMenu" count as parents. A "Button" node, the only type this
            /// panel creates, returns false.
            /// </summary>
            internal bool IsSelectedTreeNodeAParent()
            {
                ButtonItemTreeNode      node;

                node = treeView1.SelectedNode as ButtonItemTreeNode;
                if (node == null) { return false; }

                if (node.miType == "SubMenu")  { return true; }
                if (node.miType == "RootMenu") { return true; }

                return false;
            }

            internal bool IsTreeViewRootNodeSelected()
            {
                ButtonItemTreeNode      rootNode;

                if (treeView1.SelectedNode == null) { return false; }
                if (treeView1.Nodes.Count <= 0) { return false; }

                // This is a hard cast, not an "as" cast, so a root node of any other type throws
                // instead of returning false.
                rootNode = (ButtonItemTreeNode)treeView1.Nodes[0];
                if (treeView1.SelectedNode == rootNode)    { return true; }

                return false;
            }

        #endregion


        #region User Panel Events ...

            private void treeView1_DrawNode(object sender, DrawTreeNodeEventArgs e)
            {
                ButtonItemTreeNode      node;

                // Default drawing stays on unless the node is selected. Focus marks and icons are
                // always drawn on top.
                e.DrawDefault = true;

                node = e.Node as ButtonItemTreeNode;
                if (node == null) { return; }

                // Example: with e.Bounds.Left = 40, the highlight band starts at x 40 and is 1000
                // wide, so it reaches past the text to the tree's edge. The focus rectangle starts
                // at 40 and is 999 wide. The text is drawn from x 41.
                Rectangle bounds = new Rectangle();
                bounds.X         = e.Bounds.Left;
                bounds.Y         = e.Bounds.Top;
                bounds.Width     = 1000;
                bounds.Height    = e.Bounds.Height;

                Rectangle rect = new Rectangle();
                rect.X           = bounds.X;
                rect.Y           = e.Bounds.Top;
                rect.Width       = bounds.Width - 1;
                rect.Height      = e.Bounds.Height - 1;

                Rectangle rect2 = new Rectangle();
                rect2.X         = e.Bounds.Left + 1;
                rect2.Y         = e.Bounds.Top;
                rect2.Width     = rect.Width;
                rect2.Height    = e.Bounds.Height;

                if ((e.State & TreeNodeStates.Selected) != 0)
                {
                    e.Graphics.FillRectangle(Brushes.LightSteelBlue, bounds);

                    // A node with no font of its own falls back to the tree's font (Tahoma 9).
                    Font font = node.NodeFont; 
                    if (font == null) { font = ((TreeView)sender).Font; } 
                    e.Graphics.DrawString(node.Text, font, Brushes.Black, rect2);

                    e.DrawDefault = false;
                }

                if ((e.State & TreeNodeStates.Focused) != 0) 
                {
                    using (Pen focusPen = new Pen(Color.SteelBlue)) 
                    {
                        focusPen.DashStyle = System.Drawing.Drawing2D.DashStyle.Dot;
                        e.Graphics.DrawRectangle(focusPen, rect);
                    } 
                }
			
                // The image lookup uses the same source rules as GetImage.
                Image image     = null;

                if (node.miImageName != "")
                {
                    try
                    {
                        if (node.miImageSource == "")                       { image = App.Images.Images_Folder.Images[node.miImageName]; }
                        if (node.miImageSource == "[Bradelio_Images_01]")        { image = App.Images.Bradelio_Images_01.Images[node.miImageName]; }
                        if (node.miImageSource == "[Bradelio_Images_02]")        { image = App.Images.Bradelio_Images_02.Images[node.miImageName]; }
                    }
                    catch { image = null; }
                }

                try
                {
                    if (image == null)
                    {
                        // When no image is found, a red 12x12 square is drawn at rect.X - 16 (24
                        // in the example above) to mark the missing icon. A found image is drawn
                        // at 16x16 starting two pixels further left, at x 22.
                        Pen pen      = new Pen(Brushes.Red);
                        pen.Width    = 2.0f;

                        Rectangle rect3 = new Rectangle();
                        rect3.X         = rect.X - 16;
                        rect3.Y         = rect.Y + 2;
                        rect3.Width     = 12;
                        rect3.Height    = 12;

                        e.Graphics.DrawRectangle(pen, rect3);
                    }
                    else
                    {
                        Rectangle rect3 = new Rectangle(rect.X - 18, rect.Y, 16, 16);
                        e.Graphics.DrawImage(image, rect3);
                    }
                }
                catch
                {
                }
            }

            private void treeView1_MouseDown(object sender, System.Windows.Forms.MouseEventArgs e)
            {
                TreeNode              node;

                node = treeView1.GetNodeAt(e.X, e.Y);
                // Clicking empty space returns null, which clears the selection.
                treeView1.SelectedNode = node;
            }

            private void treeView1_AfterSelect(object sender, TreeViewEventArgs e)
            {
                treeView1.SelectedNode = e.Node;
                // This fills the field panel from the newly selected node.
                SynchUserPanel();
            }

            private void btnMenuOpen_Click(object sender, EventArgs e)
            {
            }

            private void btnMenuSave_Click(object sender, EventArgs e)
            {
            }

            private void btnMenuSaveAs_Click(object sender, EventArgs e)
            {
            }

            private void btnDeleteMenuItem_Click(object sender, System.EventArgs e)
            {
            }

            private void UserPanelTextBox_TextChanged(object sender, System.EventArgs e)
            {
                // While SynchUserPanel is filling these controls, the flag makes this call return
                // without writing anything back.
                SynchTreeView();
            }
        
            private void UserPanelCheckBox_CheckedChanged(object sender, System.EventArgs e)
            {
                SynchTreeView();
            }

        #endregion


        #region Button File Events ...

            private void btnFileOpen_Click(object sender, EventArgs e)
            {
                FileOpen();
            }

            private void btnFileNew_Click(object sender, EventArgs e)
            {
                FileNew();
            }

            private void btnFileSave_Click(object sender, EventArgs e)
            {
                FileSave();
            }

            private void btnFileSaveAs_Click(object sender, EventArgs e)
            {
                FileSaveAs();
            }

        #endregion


        #region Class Cleanup ...

            protected override void Dispose(bool disposing)
            {
                // components holds imageList1, so disposing it releases the tree and toolbar
                // icons.
                if (disposing && (components != null))  { components.Dispose(); }
                base.Dispose(disposing);
            }
    
        #endregion
    }
}
