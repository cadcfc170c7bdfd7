/*
 * Edits a nested menu as a tree of MenuItemTreeNode nodes and converts that tree to and from an
 * XML menu file whose root element is Menu. Loading goes from the file through BuildTreeView,
 * BuildTreeChildNodes and BuildTreeNode into the tree. Saving, change detection and clipboard copy
 * go the other way, through BuildTreeViewXmlDocument, BuildXmlChildNodes and BuildXmlNode.
 * Selecting a node fills one of four tab pages chosen by its miType (SynchUserPanel), and every
 * edit on those pages is written back into the same node (SynchTreeView); the shared flag
 * SUSPEND_EVENT_HANDLING keeps the two directions from re-triggering each other. Toolbar buttons,
 * context menu items and drag-and-drop restructure the tree, and a DotNetBar popup button previews
 * the menu built from the current tree.
 */
using System;
using System.IO;
using System.Xml;
using System.Drawing;
using System.Windows.Forms;
using BRIVABEX.Helpers;

namespace APP.Bradelio.Editor.Panels.ToolbarPanel.EditorPanels.MenuEditorPanel
{
    //---------------------------------------------------------------------------------------
	//| The MenuEditorPanel controls shown in the expandable EditorPanel.
	//| The instance variables prefixed with 'uc' are references to the User Control Members
	//| that are defined within this file.
	//---------------------------------------------------------------------------------------
	internal class MenuEditorPanel : _EditorPanel
	{
        /// <summary>
        /// Application object this panel reads images, licensing, the editor's toolbar panel and
        /// root folder paths from; it is set once in the constructor and used without null checks
        /// everywhere else.
        /// </summary>
        private Application      App                     = null;
        /// <summary>
        /// Node whose values the tab pages currently show and edit. Only SynchUserPanel assigns it,
        /// and SynchTreeView writes the page fields into it; while it is still null, SynchTreeView
        /// returns at once, so typing before any node is selected changes nothing.
        /// </summary>
        private MenuItemTreeNode UserPanelTreeNode       = null;
        /// <summary>
        /// Carries the dragged node from treeView1_ItemDrag to treeView1_DragDrop. The drag payload
        /// itself is only a string, so the node reference travels through this field and is cleared
        /// when a drop is handled.
        /// </summary>
        private MenuItemTreeNode NodeBeingDragged        = null;
        /// <summary>
        /// Re-entry guard shared by SynchUserPanel and SynchTreeView. Filling a text box raises
        /// TextChanged, which calls SynchTreeView; while the flag is set that call returns, so a
        /// node is not overwritten with a page that is still half filled from another node.
        /// </summary>
        private bool             SUSPEND_EVENT_HANDLING  = false;
        
        /// <summary>
        /// Image picker shown on the menu item page (tabPage4); the constructor puts it in the slot
        /// of the panImageFields placeholder.
        /// </summary>
        private Controls.ImageFields ucImageFields          = null;
        /// <summary>
        /// Image picker shown on the submenu page (tabPage3), put in the slot of the
        /// panSubMenuImageFields placeholder.
        /// </summary>
        private Controls.ImageFields ucSubMenuImageFields   = null;


        //---------------------------------------------------------------------------------------
		// components
		//---------------------------------------------------------------------------------------
        private System.ComponentModel.IContainer components;
        private System.Windows.Forms.CheckBox chkUstnToolsettings;
        private System.Windows.Forms.TextBox txtAcadCommand;
        private System.Windows.Forms.Label lblAcadCommand;
        private System.Windows.Forms.Label lblUstnCommand;
        private System.Windows.Forms.Splitter splitter1;
        private System.Windows.Forms.SaveFileDialog saveFileDialog1;
        /// <summary>
        /// Right-click menu for the tree; contextTreeNode_Popup enables its entries according to
        /// the node that is selected when it opens.
        /// </summary>
        private System.Windows.Forms.ContextMenu contextTreeNode;
        private System.Windows.Forms.MenuItem CXM_SubMenu;
        private System.Windows.Forms.MenuItem CXM_SubMenu_InsertBefore;
        private System.Windows.Forms.MenuItem CXM_SubMenu_InsertAfter;
        private System.Windows.Forms.MenuItem menuItem5;
        private System.Windows.Forms.MenuItem CXM_SubMenu_AppendChild;
        private System.Windows.Forms.MenuItem CXM_SubMenu_PrependChild;
        private System.Windows.Forms.MenuItem CXM_Command;
        private System.Windows.Forms.MenuItem CXM_Command_InsertBefore;
        private System.Windows.Forms.MenuItem CXM_Command_InsertAfter;
        private System.Windows.Forms.MenuItem menuItem10;
        private System.Windows.Forms.MenuItem CXM_Command_AppendChild;
        private System.Windows.Forms.MenuItem CXM_Command_PrependChild;
        private System.Windows.Forms.MenuItem CXM_Separator;
        private System.Windows.Forms.MenuItem CXM_Separator_InsertBefore;
        private System.Windows.Forms.MenuItem CXM_Separator_InsertAfter;
        private System.Windows.Forms.MenuItem menuItem7;
        private System.Windows.Forms.MenuItem CXM_Separator_AppendChild;
        private System.Windows.Forms.MenuItem CXM_Separator_PrependChild;
        private System.Windows.Forms.MenuItem separator3;
        private System.Windows.Forms.MenuItem CXM_Copy;
        private System.Windows.Forms.MenuItem separator11;
        private System.Windows.Forms.MenuItem CXM_Delete;
        private System.Windows.Forms.OpenFileDialog openFileDialog1;
        private System.Windows.Forms.TextBox txtRootMenuTooltip;
        private System.Windows.Forms.TextBox txtUstnCommand;
        private System.Windows.Forms.Label lblAcadImageCommand;
        private System.Windows.Forms.TextBox txtUstnImageCommand;
        private System.Windows.Forms.TextBox txtTooltip;
        private System.Windows.Forms.TextBox txtShortcut;
        private System.Windows.Forms.Label label2;
        private System.Windows.Forms.Panel panel1;
        private System.Windows.Forms.TextBox txtAcadImageCommand;
        private System.Windows.Forms.Label lblUstnImageCommand;
        private System.Windows.Forms.Panel panMicroStation;
        private System.Windows.Forms.Label lblTooltip;
        private System.Windows.Forms.TextBox txtDisplay;
        private System.Windows.Forms.Label lblDisplay;
        private System.Windows.Forms.Label lblShortcut;
        private DevComponents.DotNetBar.ButtonItem btnMoveUp;
        private DevComponents.DotNetBar.ButtonItem btnMoveLeft;
        private DevComponents.DotNetBar.ButtonItem btnMoveDown;
        private DevComponents.DotNetBar.ButtonItem btnNewSeparator;
        private DevComponents.DotNetBar.ButtonItem btnMoveRight;
        private System.Windows.Forms.Panel panFill;
        private System.Windows.Forms.Panel panMain;
        private System.Windows.Forms.Panel panMainHeader;
        /// <summary>
        /// The tab index is the page-to-type key used by SynchTreeView and SynchUserPanel: 0 root
        /// menu, 1 separator, 2 submenu, 3 menu item. Reordering the tab pages changes what type an
        /// edit writes into a node.
        /// </summary>
        private System.Windows.Forms.TabControl tabControl1;
        private System.Windows.Forms.TabPage tabPage1;
        private System.Windows.Forms.TextBox txtRootMenuDisplay;
        private System.Windows.Forms.Label label3;
        private System.Windows.Forms.Label label4;
        private System.Windows.Forms.TabPage tabPage2;
        private System.Windows.Forms.TabPage tabPage3;
        private System.Windows.Forms.TextBox txtSubMenuDisplay;
        private System.Windows.Forms.Label label11;
        private System.Windows.Forms.TabPage tabPage4;
        /// <summary>
        /// Owner-drawn (OwnerDrawText) tree that accepts drops; its top-level node collection is
        /// expected to hold a single RootMenu node at index 0.
        /// </summary>
        private System.Windows.Forms.TreeView treeView1;
        /// <summary>
        /// Key names set in InitializeComponent: index 0 blank, 1 folder (used for the root node),
        /// 2 to 4 the new-submenu, new-command and new-separator toolbar icons.
        /// </summary>
        private System.Windows.Forms.ImageList imageList1;
        private DevComponents.DotNetBar.ButtonItem btnDeleteMenuItem;
        private System.Windows.Forms.Panel panTreeView;
        private DevComponents.DotNetBar.Bar bar1;
        private DevComponents.DotNetBar.ButtonItem btnMenuSave;
        private DevComponents.DotNetBar.ButtonItem btnNewCommand;
        private DevComponents.DotNetBar.ButtonItem btnNewSubMenu;
        private System.Windows.Forms.Panel panLeft;
        private System.Windows.Forms.Panel panImageFields;
        private System.Windows.Forms.Panel panSubMenuImageFields;
        private System.Windows.Forms.Label label5;
        private System.Windows.Forms.Label label7;
        private DevComponents.DotNetBar.Bar bar2;
        private System.Windows.Forms.Panel panel3;
        private System.Windows.Forms.Panel panel4;
        private System.Windows.Forms.Label label10;
        private System.Windows.Forms.Panel panel5;
        private System.Windows.Forms.Panel panel6;
        private System.Windows.Forms.Label label1;
        private System.Windows.Forms.TextBox txtSubMenuUstnImageCommand;
        private System.Windows.Forms.TextBox txtSubMenuAcadImageCommand;
        private System.Windows.Forms.Label label12;
        private System.Windows.Forms.Label label13;
        private DevComponents.DotNetBar.ButtonItem btnMenuOpen;
        /// <summary>
        /// Preview button in the header bar. BuildExampleMenu fills its sub-items from the tree,
        /// and its text and tooltip mirror the root node.
        /// </summary>
        internal DevComponents.DotNetBar.ButtonItem btnMenu;
        private System.Windows.Forms.MenuItem CXM_PasteBefore;
        private System.Windows.Forms.MenuItem CXM_PasteAfter;
        private System.Windows.Forms.MenuItem CXM_Cut;

        //---------------------------------------------------------------------------------------
		// Constructor
		//---------------------------------------------------------------------------------------
        internal MenuEditorPanel(Application app)
		{
            // App has to be stored before the ImageFields controls are built below, since they are
            // given it.
            App = app;
            
            // Required for Windows Forms designer support
			InitializeComponent();

            // Add Image Field User Controls to the Form
			ucImageFields = new Controls.ImageFields(App);
            // The image picker copies the placeholder panel's location, size and tab index so it
            // sits in the same slot of the page; the placeholder is then removed from the page and
            // the field set to null, and nothing after the constructor reads it.
            ucImageFields.BackColor    = Color.LightSteelBlue;
            ucImageFields.Location     = panImageFields.Location;
            ucImageFields.Name         = "ucImageFields";
            ucImageFields.Size         = panImageFields.Size;
            ucImageFields.TabIndex     = panImageFields.TabIndex;
            tabPage4.Controls.Add(ucImageFields);
            tabPage4.Controls.Remove(panImageFields);
            panImageFields = null;

			// Same swap for the submenu page: the picker takes the place, size and tab order of
			// panSubMenuImageFields.
			ucSubMenuImageFields = new Controls.ImageFields(App);
            ucSubMenuImageFields.BackColor  = Color.LightSteelBlue;
            ucSubMenuImageFields.Location   = panSubMenuImageFields.Location;
            ucSubMenuImageFields.Name       = "ucSubMenuImageFields";
            ucSubMenuImageFields.Size       = panSubMenuImageFields.Size;
            ucSubMenuImageFields.TabIndex   = panSubMenuImageFields.TabIndex;
            tabPage3.Controls.Add(ucSubMenuImageFields);
            tabPage3.Controls.Remove(panSubMenuImageFields);
            panSubMenuImageFields = null;

            // Right-clicks reach treeView1_MouseDown first, which selects the node under the
            // pointer, so the context menu acts on the clicked node.
            treeView1.ContextMenu = contextTreeNode;
        }
        
        
        
        //---------------------------------------------------------------------------------------
        // ShowExampleMenu
        //---------------------------------------------------------------------------------------
        internal void ShowExampleMenu()
        {
            // Rebuilds the preview from the current tree and then opens its popup as if the user
            // had clicked the button.
            BuildExampleMenu();
            
            // Show the Menu Button Popup
            btnMenu.ShowSubItems = true;
            // RaiseClick runs btnMenu_Click, which only builds again when the preview has no
            // items, for example when the root has no children.
            btnMenu.RaiseClick();
            btnMenu.Expanded = true;
            
            return;
        }


        
        //---------------------------------------------------------------------------------------
        //@IsTreeViewNodeSelected
        //---------------------------------------------------------------------------------------
        internal bool IsTreeViewNodeSelected()
        {
            // True only when the tree has nodes and one of them is selected; the context menu uses
            // this to decide whether any entry is enabled.
            if (treeView1.Nodes.Count   <= 0) return(false);
            if (treeView1.SelectedNode == null) return (false);
            
            return(true);
        }

        //---------------------------------------------------------------------------------------
        //@IsSelectedTreeNodeAParent
        //---------------------------------------------------------------------------------------
        internal bool IsSelectedTreeNodeAParent()
        {
            // Only SubMenu and RootMenu nodes can take children. MenuItem and Separator nodes, a
            // null selection and nodes that are not MenuItemTreeNode all give false.
            MenuItemTreeNode tnode = treeView1.SelectedNode as MenuItemTreeNode;
            if (tnode == null) return(false);
            
            if (tnode.miType == "SubMenu")  return (true);
            if (tnode.miType == "RootMenu") return (true);
            
            return(false);
        }

        //---------------------------------------------------------------------------------------
        //@IsTreeViewRootNodeSelected
        //---------------------------------------------------------------------------------------
        internal bool IsTreeViewRootNodeSelected()
        {
            if (treeView1.SelectedNode == null) return (false);
            if (treeView1.Nodes.Count   <= 0) return (false);
            
            // The root is taken to be Nodes[0]; FileNew and BuildTreeView each add exactly one
            // top-level node. The comparison is by reference.
            MenuItemTreeNode roottn = (MenuItemTreeNode)treeView1.Nodes[0];
            if (treeView1.SelectedNode == roottn)
            {
                return(true);
            }
            
            return(false);
        }



        //---------------------------------------------------------------------------------------
        // treeView1_DrawNode
        //---------------------------------------------------------------------------------------
        private void treeView1_DrawNode(object sender, DrawTreeNodeEventArgs e)
        {
            // Default drawing of the text stays on unless a branch below turns it off: the
            // selected branch draws its own text, and separators draw a line instead. Nodes that
            // are not MenuItemTreeNode are left wholly to default drawing.
            e.DrawDefault = true;
            MenuItemTreeNode tnode = e.Node as MenuItemTreeNode;
            if (tnode == null) return;

            // The fill rectangle is 1000 pixels wide, far wider than the text, so the selection
            // highlight reaches across the row to the right. The outline rectangle is one pixel
            // smaller in each direction so the dotted focus frame stays inside the row.
            Rectangle fill_rect         = new Rectangle(e.Bounds.Left, e.Bounds.Top, 1000, e.Bounds.Height);
            Rectangle full_fill_rect    = new Rectangle(fill_rect.X, e.Bounds.Top, fill_rect.Width -1, e.Bounds.Height -1);
            Rectangle text_rect         = new Rectangle(e.Bounds.Left+1, e.Bounds.Top, full_fill_rect.Width, e.Bounds.Height);
            
            Image image = null;
            // The icon is placed left of the text bounds, by 18 pixels at 16 by 16. For a node
            // whose text starts at x = 40, the image covers x = 22 to 38.
            int point_x = -18;
            int point_y = 0;
            int size_w  = 16;
            int size_h  = 16;
            try
            {
                // The image list is chosen by miImageSource: empty means the images folder loaded
                // with LoadImagesFolder, and the two bracketed names pick built-in lists. Any
                // other source, or a name missing from the list, leaves image null, and lookup
                // errors are caught so the default below can apply.
                if (tnode.miImageName != "")
                {
                    if (tnode.miImageSource == "")
                    {
                        image = App.Images.Images_Folder.Images[tnode.miImageName];
                    }
                    if (tnode.miImageSource == "[Bradelio_Images_01]")
                    {
                        image = App.Images.Bradelio_Images_01.Images[tnode.miImageName];
                    }
                    if (tnode.miImageSource == "[Bradelio_Images_02]")
                    {
                        image = App.Images.Bradelio_Images_02.Images[tnode.miImageName];
                    }
                }
            }
            catch{  image = null;  }
            
            
            //----------------------------------------------
            // Use Default Images if
            // a Specific Image has not been specified
            //----------------------------------------------
            try
            {
                // Fallback marker when no image was found: the first default image, drawn smaller
                // (11 by 13) and offset to 16 pixels left and 2 down. It is shown only if the node
                // has an image command for the current host, Ustn or Acad as picked by
                // App.IsMicroStation. An empty command leaves the row without an icon.
                if (image == null)
                {
                    point_x = -16;
                    point_y = 2;
                    size_w  = 11;
                    size_h  = 13;
                    if (App.IsMicroStation)
                    {
                        if (tnode.miUstnImageCommand.Length > 0)
                            image = App.Images.Default_Images.Images[0];
                    }
                    else
                    {
                        if (tnode.miAcadImageCommand.Length > 0)
                            image = App.Images.Default_Images.Images[0];
                    }
                }
            }
            catch{  image = null;  }
            
            
            
            
            //----------------------------------------------

            try
            {
                // A failure while drawing the image is swallowed so the highlight, focus frame and
                // separator line below are still painted.
                if (image != null)
                {
                    Rectangle imagerect = new Rectangle(full_fill_rect.X + point_x, full_fill_rect.Y + point_y, size_w, size_h);
                    e.Graphics.DrawImage(image, imagerect);
                }
            }
            catch{ }

            
            
            //---------------------------
            // fill selected node
            //---------------------------
            if ((e.State & TreeNodeStates.Selected) != 0)
            {
                // The highlight starts at the text's left edge, while the icon was drawn left of
                // it, so the icon stays visible. Because the fill covers the text area, the text
                // is drawn again in black and default drawing is turned off; separators get no
                // text, only the line drawn below.
                e.Graphics.FillRectangle(Brushes.LightSteelBlue, fill_rect);
                
                if (tnode.miType != "Separator")
                {
                    Font nodeFont = tnode.NodeFont;
                    // A node with no font of its own inherits the tree's font, set in
                    // InitializeComponent to Tahoma 9 pt.
                    if (nodeFont == null) nodeFont = ((TreeView)sender).Font;
                    e.Graphics.DrawString(tnode.Text, nodeFont, Brushes.Black, text_rect);
                }
                
                e.DrawDefault = false;
            }
            
            //---------------------------
            // fill focused node
            //---------------------------
            if ((e.State & TreeNodeStates.Focused) != 0)
            {
                // The dotted focus frame is drawn in addition to, not instead of, the selection
                // fill or the default drawing.
                using(Pen focusPen = new Pen(Color.SteelBlue))
                {
                    focusPen.DashStyle = System.Drawing.Drawing2D.DashStyle.Dot;
                    e.Graphics.DrawRectangle(focusPen, full_fill_rect);
                }
            }
            
            //---------------------------------
            // separator nodes
            //---------------------------------
            if (tnode.miType == "Separator")
            {
                // Separators show as a line across the middle of the row, from 2 pixels right of
                // the text start to 4 pixels short of the 1000-pixel fill. For bounds with top 20
                // and bottom 36 the line is at y = 28. Default drawing is turned off either way,
                // so a separator's text never appears.
                if (e.Bounds.Location.X > 0)
                {
                     Pen pen1 = new Pen(Brushes.SteelBlue);
                     pen1.Width = 1.0F;
                    
                    Point point1 = new Point(fill_rect.Left +2, e.Bounds.Top + ((e.Bounds.Bottom - e.Bounds.Top)/2));
                    Point point2 = new Point(fill_rect.Right-4, point1.Y);
                    e.Graphics.DrawLine(pen1, point1, point2);
                }
                
                e.DrawDefault = false;
            }
            
            
            //---------------------------
            // sub menu nodes
            //---------------------------
            if (tnode.miType == "SubMenu" && tnode.Nodes.Count == 0)
            {
                // A submenu with no children gets a red 8 by 8 square 33 pixels left of the row.
                // BuildExampleMenu does not recurse into such submenus, so in the preview they
                // appear as plain items.
                Pen pen1 = new Pen(Brushes.Red);
                     pen1.Width = 1.0F;
                Rectangle rect1 = new Rectangle(full_fill_rect.X - 33, full_fill_rect.Y + 4, 8, 8);
                e.Graphics.DrawRectangle(pen1, rect1);
            }
            
            
        }//Eof DrawNode


        
        //---------------------------------------------------------------------------------------
        // treeView1_MouseDown
        //---------------------------------------------------------------------------------------
        private void treeView1_MouseDown(object sender, MouseEventArgs e)
        {
            // Selects the node under the pointer for any mouse button, so a right-click acts on
            // the clicked node. A click on empty space sets the selection to null, and the context
            // menu then opens with every entry disabled.
            TreeNode node = treeView1.GetNodeAt(e.X, e.Y);
            
            treeView1.SelectedNode = node;
            
            
            return;
        }

        //---------------------------------------------------------------------------------------
        // treeView1_AfterSelect
        //---------------------------------------------------------------------------------------
        private void treeView1_AfterSelect(object sender, TreeViewEventArgs e)
        {
            // Setting the selection and then calling SynchUserPanel loads the node's values into
            // the matching tab page.
            treeView1.SelectedNode = e.Node;
            
            SynchUserPanel();
            
            return;
        }


        //---------------------------------------------------------------------------------------
        // treeView1_DragEnter
        //---------------------------------------------------------------------------------------
        private void treeView1_DragEnter(object sender, System.Windows.Forms.DragEventArgs e) 
        {
            // Any text drag is accepted as a move, including text from outside the tree;
            // treeView1_DragDrop does nothing unless NodeBeingDragged was set by
            // treeView1_ItemDrag.
            if ( e.Data.GetDataPresent(DataFormats.Text) == true)
            {
                e.Effect = DragDropEffects.Move;
            }
            else
            {
                e.Effect = DragDropEffects.None;
            }
        }

        //---------------------------------------------------------------------------------------
        // treeView1_ItemDrag
        //---------------------------------------------------------------------------------------
        private void treeView1_ItemDrag(object sender, ItemDragEventArgs e)
        {
            // Only MenuItemTreeNode items start a drag; the node is kept in NodeBeingDragged
            // because the data passed to DoDragDrop is just the item's string.
            NodeBeingDragged = e.Item as MenuItemTreeNode;
            if (NodeBeingDragged == null) return;
            string DragItem = e.Item.ToString();
            // DoDragDrop does not return until the drop or cancel finishes, so treeView1_DragDrop
            // runs while this call is still active.
            this.DoDragDrop(DragItem, DragDropEffects.Move | DragDropEffects.Copy);
        }

        //---------------------------------------------------------------------------------------
        // treeView1_DragDrop
        //---------------------------------------------------------------------------------------
        private void treeView1_DragDrop(object sender, System.Windows.Forms.DragEventArgs e) 
        {
            // Drop coordinates arrive in screen space and are converted to tree coordinates before
            // the target lookup. Dropping on the dragged node itself, or on the root, ends the
            // drag with no change; the root cannot be a target because the node is inserted among
            // the target's siblings and the root has no parent.
            if (NodeBeingDragged == null) return;
            Point point   = new Point(e.X, e.Y);
            point         = treeView1.PointToClient(point);
            MenuItemTreeNode node = treeView1.GetNodeAt(point) as MenuItemTreeNode;
            if (node == null) return;
            if (node == NodeBeingDragged) { NodeBeingDragged = null; return; }
            if (node == treeView1.Nodes[0]) { NodeBeingDragged = null; return; }

            // Don't allow the drag and drop if trying to place the node in its own child node.
            bool unacceptable = false;
            // Walks up from the target through its parents; if the dragged node is among them, the
            // target lies inside the dragged subtree and the move is refused.
            try
            {
                MenuItemTreeNode parent = node.Parent as MenuItemTreeNode;
                for(; parent != null; parent = parent.Parent as MenuItemTreeNode)
                {
                    if (parent == NodeBeingDragged) unacceptable = true;
                }
            }
            catch{}
            if (unacceptable) return;

            //
            // Remove the node on the tree and re-insert it in its new location.
            //
            try
            {
                // The node is removed first and then inserted at the target's index, so it lands
                // just before the target among the target's siblings, never inside it. With
                // siblings A, B, C and A dropped on C: after removal C has index 1, so the result
                // is B, A, C.
                NodeBeingDragged.Remove();
                node.Parent.Nodes.Insert(node.Index, NodeBeingDragged);
            }
            catch{ }
            NodeBeingDragged = null;
            
            // Lets the editor's toolbar panel refresh its current tab after the tree changed, as
            // the other tree-changing paths do.
            App.Editor.ToolbarPanel.UpdateCurrentTab();
            
        }//EOF treeView1_DragDrop


        //---------------------------------------------------------------------------------------
        // btnMenuOpen_Click
        //---------------------------------------------------------------------------------------
        private void btnMenuOpen_Click(object sender, System.EventArgs e)
        {
            FileOpen();
        }

        //---------------------------------------------------------------------------------------
        // btnSave_Click
        //---------------------------------------------------------------------------------------
        private void btnMenuSave_Click(object sender, System.EventArgs e)
        {
            FileSave();
        }

        //---------------------------------------------------------------------------------------
        // btnMenuSaveAs_Click
        //---------------------------------------------------------------------------------------
        private void btnMenuSaveAs_Click(object sender, System.EventArgs e)
        {
            FileSaveAs();
        }

        //---------------------------------------------------------------------------------------
        // btnMoveUp_Click
        //---------------------------------------------------------------------------------------
        private void btnMoveUp_Click(object sender, System.EventArgs e)
        {
            // The direction string must match one of the four literals tested in MoveSelectedNode;
            // any other value moves nothing.
            MoveSelectedNode("Up");
        }
        
        //---------------------------------------------------------------------------------------
        // btnMoveDown_Click
        //---------------------------------------------------------------------------------------
        private void btnMoveDown_Click(object sender, System.EventArgs e)
        {
            MoveSelectedNode("Down");
        }
        
        //---------------------------------------------------------------------------------------
        // btnMoveLeft_Click
        //---------------------------------------------------------------------------------------
        private void btnMoveLeft_Click(object sender, System.EventArgs e)
        {
            MoveSelectedNode("Left");
        }
        
        //---------------------------------------------------------------------------------------
        // btnMoveRight_Click
        //---------------------------------------------------------------------------------------
        private void btnMoveRight_Click(object sender, System.EventArgs e)
        {
            MoveSelectedNode("Right");
        }


        
        //---------------------------------------------------------------------------------------
        // btnNewSubMenu_Click
        //---------------------------------------------------------------------------------------
        private void btnNewSubMenu_Click(object sender, System.EventArgs e)
        {
            // An empty location asks CreateNewSubMenu, CreateNewMenuItem and CreateNewSeparator to
            // choose the placement from the type of the selected node.
            CreateNewSubMenu("");
        }
        //---------------------------------------------------------------------------------------
        // btnNewCommand_Click
        //---------------------------------------------------------------------------------------
        private void btnNewCommand_Click(object sender, System.EventArgs e)
        {
            CreateNewMenuItem("");
        }
        //---------------------------------------------------------------------------------------
        // btnNewSeparator_Click
        //---------------------------------------------------------------------------------------
        private void btnNewSeparator_Click(object sender, System.EventArgs e)
        {
            CreateNewSeparator("");
        }
        //---------------------------------------------------------------------------------------
        // btnCopyMenuItem_Click
        //---------------------------------------------------------------------------------------
        private void btnCopyMenuItem_Click(object sender, System.EventArgs e)
        {
        }
        //---------------------------------------------------------------------------------------
        // btnDeleteMenuItem_Click
        //---------------------------------------------------------------------------------------
        private void btnDeleteMenuItem_Click(object sender, System.EventArgs e)
        {
            DeleteSelectedTreeNode();
        }


        
        //---------------------------------------------------------------------------------------
        // contextTreeNode_Popup
        //---------------------------------------------------------------------------------------
        private void contextTreeNode_Popup(object sender, System.EventArgs e)
        {
            // Every entry is disabled first and then re-enabled according to the selection, so
            // with nothing selected the whole menu opens greyed out.
            CXM_SubMenu_InsertBefore.Enabled    = false;
            CXM_SubMenu_InsertAfter.Enabled     = false;
            CXM_SubMenu_AppendChild.Enabled     = false;
            CXM_SubMenu_PrependChild.Enabled    = false;
            CXM_Command_InsertBefore.Enabled    = false;
            CXM_Command_InsertAfter.Enabled     = false;
            CXM_Command_AppendChild.Enabled     = false;
            CXM_Command_PrependChild.Enabled    = false;
            CXM_Separator_InsertBefore.Enabled  = false;
            CXM_Separator_InsertAfter.Enabled   = false;
            CXM_Separator_AppendChild.Enabled   = false;
            CXM_Separator_PrependChild.Enabled  = false;
            
            CXM_Cut.Enabled                     = false;
            CXM_Copy.Enabled                    = false;
            CXM_PasteBefore.Enabled             = false;
            CXM_PasteAfter.Enabled              = false;
            CXM_Delete.Enabled                  = false;
            
            
            if (this.IsTreeViewNodeSelected())
            {
                // Child-creating entries are offered only on nodes that can hold children, the
                // root and submenus.
                if (this.IsSelectedTreeNodeAParent())
                {
                    CXM_SubMenu_AppendChild.Enabled    = true;
                    CXM_SubMenu_PrependChild.Enabled   = true;
                    CXM_Command_AppendChild.Enabled    = true;
                    CXM_Command_PrependChild.Enabled   = true;
                    CXM_Separator_AppendChild.Enabled  = true;
                    CXM_Separator_PrependChild.Enabled = true;
                }
                
                // For the root, only the child entries stay enabled: sibling inserts, cut, copy,
                // delete and paste are left off so the tree keeps a single top-level node.
                if (this.IsTreeViewRootNodeSelected()) return;
                
                CXM_SubMenu_InsertBefore.Enabled   = true;
                CXM_SubMenu_InsertAfter.Enabled    = true;
                CXM_Command_InsertBefore.Enabled   = true;
                CXM_Command_InsertAfter.Enabled    = true;
                CXM_Separator_InsertBefore.Enabled = true;
                CXM_Separator_InsertAfter.Enabled  = true;
                CXM_Cut.Enabled                    = true;
                CXM_Copy.Enabled                   = true;
                CXM_Delete.Enabled                 = true;
                
                try
                {
                    // Paste is offered only when the clipboard text parses as XML with a
                    // Bradelio_Clipboard root. Non-XML text throws and is ignored.
                    XmlDocument docCopy = new XmlDocument();
                    // With no resolver, loading the clipboard text does not fetch external DTDs or
                    // entities.
                    docCopy.XmlResolver = null;
                    docCopy.LoadXml(Clipboard.GetText());
                    XmlNode xnCopy = docCopy.SelectSingleNode("/Bradelio_Clipboard");
                    if (xnCopy != null)
                    {
                        CXM_PasteBefore.Enabled = true;
                        CXM_PasteAfter.Enabled  = true;
                    }
                }
                catch{}
            }
            
            return;
        }


        //---------------------------------------------------------------------------------------
        // CXM_SubMenu_InsertBefore_Click
        //---------------------------------------------------------------------------------------
        private void CXM_SubMenu_InsertBefore_Click(object sender, System.EventArgs e)
        {
            // The location strings passed by these context menu handlers are the same literals
            // CreateNewSubMenu, CreateNewMenuItem and CreateNewSeparator test for.
            CreateNewSubMenu("InsertBefore");
        }
        //---------------------------------------------------------------------------------------
        // CXM_SubMenu_InsertAfter_Click
        //---------------------------------------------------------------------------------------
        private void CXM_SubMenu_InsertAfter_Click(object sender, System.EventArgs e)
        {
            CreateNewSubMenu("InsertAfter");
        }
        //---------------------------------------------------------------------------------------
        // CXM_SubMenu_AppendChild_Click
        //---------------------------------------------------------------------------------------
        private void CXM_SubMenu_AppendChild_Click(object sender, System.EventArgs e)
        {
            CreateNewSubMenu("AppendChild");
        }
        //---------------------------------------------------------------------------------------
        // CXM_SubMenu_PrependChild_Click
        //---------------------------------------------------------------------------------------
        private void CXM_SubMenu_PrependChild_Click(object sender, System.EventArgs e)
        {
            CreateNewSubMenu("PrependChild");
        }
        
        
        
        //---------------------------------------------------------------------------------------
        // CXM_Command_InsertBefore_Click
        //---------------------------------------------------------------------------------------
        private void CXM_Command_InsertBefore_Click(object sender, System.EventArgs e)
        {
            CreateNewMenuItem("InsertBefore");
        }
        //---------------------------------------------------------------------------------------
        // CXM_Command_InsertAfter_Click
        //---------------------------------------------------------------------------------------
        private void CXM_Command_InsertAfter_Click(object sender, System.EventArgs e)
        {
            CreateNewMenuItem("InsertAfter");
        }
        //---------------------------------------------------------------------------------------
        // CXM_Command_AppendChild_Click
        //---------------------------------------------------------------------------------------
        private void CXM_Command_AppendChild_Click(object sender, System.EventArgs e)
        {
            CreateNewMenuItem("AppendChild");
        }
        //---------------------------------------------------------------------------------------
        // CXM_Command_PrependChild_Click
        //---------------------------------------------------------------------------------------
        private void CXM_Command_PrependChild_Click(object sender, System.EventArgs e)
        {
            CreateNewMenuItem("PrependChild");
        }



        //---------------------------------------------------------------------------------------
        // CXM_Separator_InsertBefore_Click
        //---------------------------------------------------------------------------------------
        private void CXM_Separator_InsertBefore_Click(object sender, System.EventArgs e)
        {
            CreateNewSeparator("InsertBefore");
        }
        //---------------------------------------------------------------------------------------
        // CXM_Separator_InsertAfter_Click
        //---------------------------------------------------------------------------------------
        private void CXM_Separator_InsertAfter_Click(object sender, System.EventArgs e)
        {
            CreateNewSeparator("InsertAfter");
        }
        //---------------------------------------------------------------------------------------
        // CXM_Separator_AppendChild_Click
        //---------------------------------------------------------------------------------------
        private void CXM_Separator_AppendChild_Click(object sender, System.EventArgs e)
        {
            CreateNewSeparator("AppendChild");
        }
        //---------------------------------------------------------------------------------------
        // CXM_Separator_PrependChild_Click
        //---------------------------------------------------------------------------------------
        private void CXM_Separator_PrependChild_Click(object sender, System.EventArgs e)
        {
            CreateNewSeparator("PrependChild");
        }



        //---------------------------------------------------------------------------------------
        // CXM_Copy_Click
        //---------------------------------------------------------------------------------------
        private void CXM_Copy_Click(object sender, System.EventArgs e)
        {
            Copy();
        }
        
        /// <summary>
        /// Serialises the selected node, with all of its descendants when it is a submenu, into a
        /// clipboard document built from an embedded template and puts its XML text on the
        /// clipboard.
        /// </summary>
        internal void Copy()
        {
            MenuItemTreeNode tnode = (MenuItemTreeNode)treeView1.SelectedNode;
            if (tnode == null) return;
            
            //-------------------------------
            // Create ClipboardDocument
            //-------------------------------
            string xmlText = AssemblyHelper.GetEmbeddedResource("bradelio.ui.APP.Bradelio.Editor.Resources.ClipboardDocument.xml");
            XmlDocument ClipboardDocument = new XmlDocument();
            ClipboardDocument.LoadXml(xmlText);
            
            XmlNode clipboardRoot = ClipboardDocument.SelectSingleNode("/Bradelio_Clipboard");
            // BuildXmlNode writes the same element format as a saved menu file, so Paste can read
            // it back with BuildTreeNode. For the root node BuildXmlNode writes nothing, leaving
            // an empty Bradelio_Clipboard element that Paste then ignores.
            BuildXmlNode(clipboardRoot, tnode);
            
            //----------------------
            // Copy to Clipboard
            //----------------------
            System.Windows.Forms.Clipboard.SetText(ClipboardDocument.OuterXml);
        }

        //---------------------------------------------------------------------------------------
        // CXM_Delete_Click
        //---------------------------------------------------------------------------------------
        private void CXM_Delete_Click(object sender, System.EventArgs e)
        {
            // The same delete path as the toolbar button; DeleteSelectedTreeNode itself refuses
            // the root.
            DeleteSelectedTreeNode();
        }
        //---------------------------------------------------------------------------------------
        // UserPanelTextBox_TextChanged
        //---------------------------------------------------------------------------------------
        private void UserPanelTextBox_TextChanged(object sender, System.EventArgs e)
        {
            // Every keystroke in any page text box writes the whole visible page back into
            // UserPanelTreeNode; the calls raised while SynchUserPanel fills the page are skipped
            // by the guard flag.
            SynchTreeView();
        }

        //---------------------------------------------------------------------------------------
        // UserPanelCheckBox_CheckedChanged
        //---------------------------------------------------------------------------------------
        private void UserPanelCheckBox_CheckedChanged(object sender, System.EventArgs e)
        {
            // The tool settings check box goes through the same write-back as the text boxes.
            SynchTreeView();
        }

        //---------------------------------------------------------------------------------------
        // btnMenu_Click
        //---------------------------------------------------------------------------------------
        private void btnMenu_Click(object sender, System.EventArgs e)
        {
            // Builds the preview on a click only when it has no items, so an open preview is not
            // rebuilt under the user.
            if (btnMenu.SubItems.Count <= 0)
            {
                BuildExampleMenu();
                if (btnMenu.SubItems.Count > 0) btnMenu.Expanded = true;
            }
        }
        
        //---------------------------------------------------------------------------------------
        // btnMenu_PopupOpen
        //---------------------------------------------------------------------------------------
        private void btnMenu_PopupOpen(object sender, DevComponents.DotNetBar.PopupOpenEventArgs e)
        {
            // Rebuilds the preview each time the popup opens, so it always reflects the tree as it
            // is at that moment.
            BuildExampleMenu();
        }

        //---------------------------------------------------------------------------------------
        // CXM_PasteAfter_Click
        //---------------------------------------------------------------------------------------
        private void CXM_PasteAfter_Click(object sender, System.EventArgs e)
        {
            Paste("InsertAfter");
        }

        //---------------------------------------------------------------------------------------
        // CXM_PasteBefore_Click
        //---------------------------------------------------------------------------------------
        private void CXM_PasteBefore_Click(object sender, System.EventArgs e)
        {
            Paste("InsertBefore");
        }

        /// <summary>
        /// Reads clipboard XML, takes the first node under the Bradelio_Clipboard root, rebuilds it
        /// (with children, for a submenu) through BuildTreeNode and inserts it as a sibling of the
        /// selected node. Only InsertBefore and InsertAfter place the node; any other location
        /// builds it and discards it.
        /// </summary>
        internal void Paste(string location)
        {
            MenuItemTreeNode tnode = (MenuItemTreeNode)treeView1.SelectedNode;
            if (tnode == null) return;
            
            //------------------------------
            // Read the Cliboard Document
            //------------------------------
            XmlDocument docCopy = new XmlDocument();
            docCopy.XmlResolver = null;
            docCopy.LoadXml(Clipboard.GetText());
            XmlNode xnCopy = docCopy.SelectSingleNode("/Bradelio_Clipboard");
            if (xnCopy == null) return;
            
            // Only the first child is used; Copy writes exactly one. With no child at all, the
            // lookup gives null and nothing is pasted.
            XmlNode xnNodeCopy = xnCopy.ChildNodes[0];
            if (xnNodeCopy == null) return;
            
            //------------------------------
            // Paste the XmlNode
            //------------------------------
            MenuItemTreeNode NewTreeNode = new MenuItemTreeNode();
            BuildTreeNode(NewTreeNode, xnNodeCopy);
            // An empty miType means the clipboard element was not a MenuItem, SubMenu or
            // Separator, so nothing is inserted.
            if (NewTreeNode.miType != "")
            {
                if (location == "InsertBefore") tnode.InsertBefore(NewTreeNode);
                if (location == "InsertAfter")  tnode.InsertAfter(NewTreeNode);
                // The selection is unchanged, so SynchTreeView writes the visible page back into
                // the same selected node and refreshes the editor tab.
                SynchTreeView();
            }
        }
        
        //---------------------------------------------------------------------------------------
        // CXM_Cut_Click
        //---------------------------------------------------------------------------------------
        private void CXM_Cut_Click(object sender, System.EventArgs e)
        {
            // Copy runs before the delete so the clipboard holds the node before it leaves the
            // tree; DeleteSelectedTreeNode refuses the root, and the popup never enables Cut on
            // it.
            Copy();
            DeleteSelectedTreeNode();
        }
        
        /// <summary>
        /// components owns imageList1, which InitializeComponent created with it; everything else
        /// is disposed through the control tree by the base class.
        /// </summary>
        protected override void Dispose( bool disposing )
        {
            if( disposing )
            {
                if (components != null) 
                {
                    components.Dispose();
                }
            }
            base.Dispose( disposing );
        }
        
        
        /// <summary>
        /// Builds and lays out every control, nests them in their panels and tab pages, and wires
        /// the events: every page text box goes to UserPanelTextBox_TextChanged, the check box to
        /// UserPanelCheckBox_CheckedChanged, and the tree's draw, mouse, select and drag events to
        /// their handlers. The order in which tab pages are added fixes the 0 to 3 tab index
        /// mapping.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(MenuEditorPanel));
            this.chkUstnToolsettings = new System.Windows.Forms.CheckBox();
            this.txtAcadCommand = new System.Windows.Forms.TextBox();
            this.lblAcadCommand = new System.Windows.Forms.Label();
            this.lblUstnCommand = new System.Windows.Forms.Label();
            this.splitter1 = new System.Windows.Forms.Splitter();
            this.saveFileDialog1 = new System.Windows.Forms.SaveFileDialog();
            this.contextTreeNode = new System.Windows.Forms.ContextMenu();
            this.CXM_SubMenu = new System.Windows.Forms.MenuItem();
            this.CXM_SubMenu_InsertBefore = new System.Windows.Forms.MenuItem();
            this.CXM_SubMenu_InsertAfter = new System.Windows.Forms.MenuItem();
            this.menuItem5 = new System.Windows.Forms.MenuItem();
            this.CXM_SubMenu_AppendChild = new System.Windows.Forms.MenuItem();
            this.CXM_SubMenu_PrependChild = new System.Windows.Forms.MenuItem();
            this.CXM_Command = new System.Windows.Forms.MenuItem();
            this.CXM_Command_InsertBefore = new System.Windows.Forms.MenuItem();
            this.CXM_Command_InsertAfter = new System.Windows.Forms.MenuItem();
            this.menuItem10 = new System.Windows.Forms.MenuItem();
            this.CXM_Command_AppendChild = new System.Windows.Forms.MenuItem();
            this.CXM_Command_PrependChild = new System.Windows.Forms.MenuItem();
            this.CXM_Separator = new System.Windows.Forms.MenuItem();
            this.CXM_Separator_InsertBefore = new System.Windows.Forms.MenuItem();
            this.CXM_Separator_InsertAfter = new System.Windows.Forms.MenuItem();
            this.menuItem7 = new System.Windows.Forms.MenuItem();
            this.CXM_Separator_AppendChild = new System.Windows.Forms.MenuItem();
            this.CXM_Separator_PrependChild = new System.Windows.Forms.MenuItem();
            this.separator3 = new System.Windows.Forms.MenuItem();
            this.CXM_Cut = new System.Windows.Forms.MenuItem();
            this.CXM_Copy = new System.Windows.Forms.MenuItem();
            this.CXM_PasteBefore = new System.Windows.Forms.MenuItem();
            this.CXM_PasteAfter = new System.Windows.Forms.MenuItem();
            this.separator11 = new System.Windows.Forms.MenuItem();
            this.CXM_Delete = new System.Windows.Forms.MenuItem();
            this.openFileDialog1 = new System.Windows.Forms.OpenFileDialog();
            this.txtRootMenuTooltip = new System.Windows.Forms.TextBox();
            this.txtUstnCommand = new System.Windows.Forms.TextBox();
            this.lblAcadImageCommand = new System.Windows.Forms.Label();
            this.txtUstnImageCommand = new System.Windows.Forms.TextBox();
            this.txtTooltip = new System.Windows.Forms.TextBox();
            this.txtShortcut = new System.Windows.Forms.TextBox();
            this.label2 = new System.Windows.Forms.Label();
            this.panel1 = new System.Windows.Forms.Panel();
            this.panel3 = new System.Windows.Forms.Panel();
            this.txtAcadImageCommand = new System.Windows.Forms.TextBox();
            this.lblUstnImageCommand = new System.Windows.Forms.Label();
            this.panMicroStation = new System.Windows.Forms.Panel();
            this.panel4 = new System.Windows.Forms.Panel();
            this.label10 = new System.Windows.Forms.Label();
            this.lblTooltip = new System.Windows.Forms.Label();
            this.txtDisplay = new System.Windows.Forms.TextBox();
            this.lblDisplay = new System.Windows.Forms.Label();
            this.lblShortcut = new System.Windows.Forms.Label();
            this.btnMoveUp = new DevComponents.DotNetBar.ButtonItem();
            this.btnMoveLeft = new DevComponents.DotNetBar.ButtonItem();
            this.btnMoveDown = new DevComponents.DotNetBar.ButtonItem();
            this.btnNewSeparator = new DevComponents.DotNetBar.ButtonItem();
            this.btnMoveRight = new DevComponents.DotNetBar.ButtonItem();
            this.panFill = new System.Windows.Forms.Panel();
            this.panMain = new System.Windows.Forms.Panel();
            this.panMainHeader = new System.Windows.Forms.Panel();
            this.bar2 = new DevComponents.DotNetBar.Bar();
            this.btnMenu = new DevComponents.DotNetBar.ButtonItem();
            this.tabControl1 = new System.Windows.Forms.TabControl();
            this.tabPage1 = new System.Windows.Forms.TabPage();
            this.txtRootMenuDisplay = new System.Windows.Forms.TextBox();
            this.label3 = new System.Windows.Forms.Label();
            this.label4 = new System.Windows.Forms.Label();
            this.tabPage2 = new System.Windows.Forms.TabPage();
            this.tabPage3 = new System.Windows.Forms.TabPage();
            this.panel5 = new System.Windows.Forms.Panel();
            this.panel6 = new System.Windows.Forms.Panel();
            this.label1 = new System.Windows.Forms.Label();
            this.txtSubMenuUstnImageCommand = new System.Windows.Forms.TextBox();
            this.txtSubMenuAcadImageCommand = new System.Windows.Forms.TextBox();
            this.label12 = new System.Windows.Forms.Label();
            this.label13 = new System.Windows.Forms.Label();
            this.panSubMenuImageFields = new System.Windows.Forms.Panel();
            this.label5 = new System.Windows.Forms.Label();
            this.txtSubMenuDisplay = new System.Windows.Forms.TextBox();
            this.label11 = new System.Windows.Forms.Label();
            this.tabPage4 = new System.Windows.Forms.TabPage();
            this.panImageFields = new System.Windows.Forms.Panel();
            this.label7 = new System.Windows.Forms.Label();
            this.treeView1 = new System.Windows.Forms.TreeView();
            this.imageList1 = new System.Windows.Forms.ImageList(this.components);
            this.btnDeleteMenuItem = new DevComponents.DotNetBar.ButtonItem();
            this.panTreeView = new System.Windows.Forms.Panel();
            this.bar1 = new DevComponents.DotNetBar.Bar();
            this.btnMenuSave = new DevComponents.DotNetBar.ButtonItem();
            this.btnNewSubMenu = new DevComponents.DotNetBar.ButtonItem();
            this.btnNewCommand = new DevComponents.DotNetBar.ButtonItem();
            this.panLeft = new System.Windows.Forms.Panel();
            this.btnMenuOpen = new DevComponents.DotNetBar.ButtonItem();
            this.panel1.SuspendLayout();
            this.panel3.SuspendLayout();
            this.panMicroStation.SuspendLayout();
            this.panel4.SuspendLayout();
            this.panFill.SuspendLayout();
            this.panMain.SuspendLayout();
            this.panMainHeader.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.bar2)).BeginInit();
            this.tabControl1.SuspendLayout();
            this.tabPage1.SuspendLayout();
            this.tabPage3.SuspendLayout();
            this.panel5.SuspendLayout();
            this.panel6.SuspendLayout();
            this.panSubMenuImageFields.SuspendLayout();
            this.tabPage4.SuspendLayout();
            this.panImageFields.SuspendLayout();
            this.panTreeView.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.bar1)).BeginInit();
            this.panLeft.SuspendLayout();
            this.SuspendLayout();
            // 
            // chkUstnToolsettings
            // 
            this.chkUstnToolsettings.Location = new System.Drawing.Point(129, 31);
            this.chkUstnToolsettings.Name = "chkUstnToolsettings";
            this.chkUstnToolsettings.Size = new System.Drawing.Size(286, 24);
            this.chkUstnToolsettings.TabIndex = 1;
            this.chkUstnToolsettings.Text = "Refresh MicroStation Tool Settings Window";
            this.chkUstnToolsettings.CheckedChanged += new System.EventHandler(this.UserPanelCheckBox_CheckedChanged);
            // 
            // txtAcadCommand
            // 
            this.txtAcadCommand.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.txtAcadCommand.Location = new System.Drawing.Point(10, 95);
            this.txtAcadCommand.Name = "txtAcadCommand";
            this.txtAcadCommand.Size = new System.Drawing.Size(484, 20);
            this.txtAcadCommand.TabIndex = 2;
            this.txtAcadCommand.TextChanged += new System.EventHandler(this.UserPanelTextBox_TextChanged);
            // 
            // lblAcadCommand
            // 
            this.lblAcadCommand.Location = new System.Drawing.Point(10, 81);
            this.lblAcadCommand.Name = "lblAcadCommand";
            this.lblAcadCommand.Size = new System.Drawing.Size(152, 16);
            this.lblAcadCommand.TabIndex = 45;
            this.lblAcadCommand.Text = "AutoCAD";
            // 
            // lblUstnCommand
            // 
            this.lblUstnCommand.Location = new System.Drawing.Point(10, 38);
            this.lblUstnCommand.Name = "lblUstnCommand";
            this.lblUstnCommand.Size = new System.Drawing.Size(122, 15);
            this.lblUstnCommand.TabIndex = 41;
            this.lblUstnCommand.Text = "MicroStation";
            // 
            // splitter1
            // 
            this.splitter1.BackColor = System.Drawing.Color.Gray;
            this.splitter1.Location = new System.Drawing.Point(326, 0);
            this.splitter1.Name = "splitter1";
            this.splitter1.Size = new System.Drawing.Size(2, 499);
            this.splitter1.TabIndex = 5;
            this.splitter1.TabStop = false;
            // 
            // contextTreeNode
            // 
            this.contextTreeNode.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
                                                                                             this.CXM_SubMenu,
                                                                                             this.CXM_Command,
                                                                                             this.CXM_Separator,
                                                                                             this.separator3,
                                                                                             this.CXM_Cut,
                                                                                             this.CXM_Copy,
                                                                                             this.CXM_PasteBefore,
                                                                                             this.CXM_PasteAfter,
                                                                                             this.separator11,
                                                                                             this.CXM_Delete});
            this.contextTreeNode.Popup += new System.EventHandler(this.contextTreeNode_Popup);
            // 
            // CXM_SubMenu
            // 
            this.CXM_SubMenu.Index = 0;
            this.CXM_SubMenu.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
                                                                                         this.CXM_SubMenu_InsertBefore,
                                                                                         this.CXM_SubMenu_InsertAfter,
                                                                                         this.menuItem5,
                                                                                         this.CXM_SubMenu_AppendChild,
                                                                                         this.CXM_SubMenu_PrependChild});
            this.CXM_SubMenu.Text = "New Sub&Menu";
            // 
            // CXM_SubMenu_InsertBefore
            // 
            this.CXM_SubMenu_InsertBefore.Index = 0;
            this.CXM_SubMenu_InsertBefore.Text = "Insert &Before";
            this.CXM_SubMenu_InsertBefore.Click += new System.EventHandler(this.CXM_SubMenu_InsertBefore_Click);
            // 
            // CXM_SubMenu_InsertAfter
            // 
            this.CXM_SubMenu_InsertAfter.Index = 1;
            this.CXM_SubMenu_InsertAfter.Text = "Insert &After";
            this.CXM_SubMenu_InsertAfter.Click += new System.EventHandler(this.CXM_SubMenu_InsertAfter_Click);
            // 
            // menuItem5
            // 
            this.menuItem5.Index = 2;
            this.menuItem5.Text = "-";
            // 
            // CXM_SubMenu_AppendChild
            // 
            this.CXM_SubMenu_AppendChild.Index = 3;
            this.CXM_SubMenu_AppendChild.Text = "Append &Child";
            this.CXM_SubMenu_AppendChild.Click += new System.EventHandler(this.CXM_SubMenu_AppendChild_Click);
            // 
            // CXM_SubMenu_PrependChild
            // 
            this.CXM_SubMenu_PrependChild.Index = 4;
            this.CXM_SubMenu_PrependChild.Text = "&Prepend Child";
            this.CXM_SubMenu_PrependChild.Click += new System.EventHandler(this.CXM_SubMenu_PrependChild_Click);
            // 
            // CXM_Command
            // 
            this.CXM_Command.Index = 1;
            this.CXM_Command.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
                                                                                         this.CXM_Command_InsertBefore,
                                                                                         this.CXM_Command_InsertAfter,
                                                                                         this.menuItem10,
                                                                                         this.CXM_Command_AppendChild,
                                                                                         this.CXM_Command_PrependChild});
            this.CXM_Command.Text = "&New Command";
            // 
            // CXM_Command_InsertBefore
            // 
            this.CXM_Command_InsertBefore.Index = 0;
            this.CXM_Command_InsertBefore.Text = "Insert &Before";
            this.CXM_Command_InsertBefore.Click += new System.EventHandler(this.CXM_Command_InsertBefore_Click);
            // 
            // CXM_Command_InsertAfter
            // 
            this.CXM_Command_InsertAfter.Index = 1;
            this.CXM_Command_InsertAfter.Text = "Insert &After";
            this.CXM_Command_InsertAfter.Click += new System.EventHandler(this.CXM_Command_InsertAfter_Click);
            // 
            // menuItem10
            // 
            this.menuItem10.Index = 2;
            this.menuItem10.Text = "-";
            // 
            // CXM_Command_AppendChild
            // 
            this.CXM_Command_AppendChild.Index = 3;
            this.CXM_Command_AppendChild.Text = "Append &Child";
            this.CXM_Command_AppendChild.Click += new System.EventHandler(this.CXM_Command_AppendChild_Click);
            // 
            // CXM_Command_PrependChild
            // 
            this.CXM_Command_PrependChild.Index = 4;
            this.CXM_Command_PrependChild.Text = "&Prepend Child";
            this.CXM_Command_PrependChild.Click += new System.EventHandler(this.CXM_Command_PrependChild_Click);
            // 
            // CXM_Separator
            // 
            this.CXM_Separator.Index = 2;
            this.CXM_Separator.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
                                                                                          this.CXM_Separator_InsertBefore,
                                                                                          this.CXM_Separator_InsertAfter,
                                                                                          this.menuItem7,
                                                                                          this.CXM_Separator_AppendChild,
                                                                                          this.CXM_Separator_PrependChild});
            this.CXM_Separator.Text = "New &Separator ";
            // 
            // CXM_Separator_InsertBefore
            // 
            this.CXM_Separator_InsertBefore.Index = 0;
            this.CXM_Separator_InsertBefore.Text = "Insert &Before";
            this.CXM_Separator_InsertBefore.Click += new System.EventHandler(this.CXM_Separator_InsertBefore_Click);
            // 
            // CXM_Separator_InsertAfter
            // 
            this.CXM_Separator_InsertAfter.Index = 1;
            this.CXM_Separator_InsertAfter.Text = "Insert &After";
            this.CXM_Separator_InsertAfter.Click += new System.EventHandler(this.CXM_Separator_InsertAfter_Click);
            // 
            // menuItem7
            // 
            this.menuItem7.Index = 2;
            this.menuItem7.Text = "-";
            // 
            // CXM_Separator_AppendChild
            // 
            this.CXM_Separator_AppendChild.Index = 3;
            this.CXM_Separator_AppendChild.Text = "Append &Child";
            this.CXM_Separator_AppendChild.Click += new System.EventHandler(this.CXM_Separator_AppendChild_Click);
            // 
            // CXM_Separator_PrependChild
            // 
            this.CXM_Separator_PrependChild.Index = 4;
            this.CXM_Separator_PrependChild.Text = "&Prepend Child";
            this.CXM_Separator_PrependChild.Click += new System.EventHandler(this.CXM_Separator_PrependChild_Click);
            // 
            // separator3
            // 
            this.separator3.Index = 3;
            this.separator3.Text = "-";
            // 
            // CXM_Cut
            // 
            this.CXM_Cut.Index = 4;
            this.CXM_Cut.Text = "Cu&t";
            this.CXM_Cut.Click += new System.EventHandler(this.CXM_Cut_Click);
            // 
            // CXM_Copy
            // 
            this.CXM_Copy.Index = 5;
            this.CXM_Copy.Text = "&Copy";
            this.CXM_Copy.Click += new System.EventHandler(this.CXM_Copy_Click);
            // 
            // CXM_PasteBefore
            // 
            this.CXM_PasteBefore.Index = 6;
            this.CXM_PasteBefore.Text = "Paste &Before";
            this.CXM_PasteBefore.Click += new System.EventHandler(this.CXM_PasteBefore_Click);
            // 
            // CXM_PasteAfter
            // 
            this.CXM_PasteAfter.Index = 7;
            this.CXM_PasteAfter.Text = "&Paste After";
            this.CXM_PasteAfter.Click += new System.EventHandler(this.CXM_PasteAfter_Click);
            // 
            // separator11
            // 
            this.separator11.Index = 8;
            this.separator11.Text = "-";
            // 
            // CXM_Delete
            // 
            this.CXM_Delete.Index = 9;
            this.CXM_Delete.Text = "&Delete";
            this.CXM_Delete.Click += new System.EventHandler(this.CXM_Delete_Click);
            // 
            // txtRootMenuTooltip
            // 
            this.txtRootMenuTooltip.Location = new System.Drawing.Point(14, 77);
            this.txtRootMenuTooltip.Name = "txtRootMenuTooltip";
            this.txtRootMenuTooltip.Size = new System.Drawing.Size(429, 20);
            this.txtRootMenuTooltip.TabIndex = 1;
            this.txtRootMenuTooltip.TextChanged += new System.EventHandler(this.UserPanelTextBox_TextChanged);
            // 
            // txtUstnCommand
            // 
            this.txtUstnCommand.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.txtUstnCommand.Location = new System.Drawing.Point(10, 52);
            this.txtUstnCommand.Name = "txtUstnCommand";
            this.txtUstnCommand.Size = new System.Drawing.Size(484, 20);
            this.txtUstnCommand.TabIndex = 0;
            this.txtUstnCommand.TextChanged += new System.EventHandler(this.UserPanelTextBox_TextChanged);
            // 
            // lblAcadImageCommand
            // 
            this.lblAcadImageCommand.Location = new System.Drawing.Point(10, 81);
            this.lblAcadImageCommand.Name = "lblAcadImageCommand";
            this.lblAcadImageCommand.Size = new System.Drawing.Size(160, 16);
            this.lblAcadImageCommand.TabIndex = 46;
            this.lblAcadImageCommand.Text = "AutoCAD";
            // 
            // txtUstnImageCommand
            // 
            this.txtUstnImageCommand.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.txtUstnImageCommand.Location = new System.Drawing.Point(10, 52);
            this.txtUstnImageCommand.Name = "txtUstnImageCommand";
            this.txtUstnImageCommand.Size = new System.Drawing.Size(484, 20);
            this.txtUstnImageCommand.TabIndex = 0;
            this.txtUstnImageCommand.TextChanged += new System.EventHandler(this.UserPanelTextBox_TextChanged);
            // 
            // txtTooltip
            // 
            this.txtTooltip.Location = new System.Drawing.Point(14, 77);
            this.txtTooltip.Name = "txtTooltip";
            this.txtTooltip.Size = new System.Drawing.Size(429, 20);
            this.txtTooltip.TabIndex = 2;
            this.txtTooltip.TextChanged += new System.EventHandler(this.UserPanelTextBox_TextChanged);
            // 
            // txtShortcut
            // 
            this.txtShortcut.Location = new System.Drawing.Point(363, 32);
            this.txtShortcut.Name = "txtShortcut";
            this.txtShortcut.Size = new System.Drawing.Size(80, 20);
            this.txtShortcut.TabIndex = 1;
            this.txtShortcut.TextChanged += new System.EventHandler(this.UserPanelTextBox_TextChanged);
            // 
            // label2
            // 
            this.label2.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
            this.label2.ForeColor = System.Drawing.Color.White;
            this.label2.Location = new System.Drawing.Point(2, 3);
            this.label2.Name = "label2";
            this.label2.Size = new System.Drawing.Size(413, 16);
            this.label2.TabIndex = 75;
            this.label2.Text = "Image Command  (Issued when clicking on the image specified above)";
            // 
            // panel1
            // 
            this.panel1.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.panel1.BackColor = System.Drawing.Color.FromArgb(((System.Byte)(220)), ((System.Byte)(220)), ((System.Byte)(250)));
            this.panel1.Controls.Add(this.panel3);
            this.panel1.Controls.Add(this.txtUstnImageCommand);
            this.panel1.Controls.Add(this.txtAcadImageCommand);
            this.panel1.Controls.Add(this.lblAcadImageCommand);
            this.panel1.Controls.Add(this.lblUstnImageCommand);
            this.panel1.Location = new System.Drawing.Point(14, 168);
            this.panel1.MinimumSize = new System.Drawing.Size(429, 2);
            this.panel1.Name = "panel1";
            this.panel1.Size = new System.Drawing.Size(504, 128);
            this.panel1.TabIndex = 4;
            // 
            // panel3
            // 
            this.panel3.BackColor = System.Drawing.Color.FromArgb(((System.Byte)(0)), ((System.Byte)(64)), ((System.Byte)(128)));
            this.panel3.Controls.Add(this.label2);
            this.panel3.Dock = System.Windows.Forms.DockStyle.Top;
            this.panel3.Location = new System.Drawing.Point(0, 0);
            this.panel3.Name = "panel3";
            this.panel3.Size = new System.Drawing.Size(504, 19);
            this.panel3.TabIndex = 77;
            // 
            // txtAcadImageCommand
            // 
            this.txtAcadImageCommand.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.txtAcadImageCommand.Location = new System.Drawing.Point(10, 95);
            this.txtAcadImageCommand.Name = "txtAcadImageCommand";
            this.txtAcadImageCommand.Size = new System.Drawing.Size(484, 20);
            this.txtAcadImageCommand.TabIndex = 1;
            this.txtAcadImageCommand.TextChanged += new System.EventHandler(this.UserPanelTextBox_TextChanged);
            // 
            // lblUstnImageCommand
            // 
            this.lblUstnImageCommand.Location = new System.Drawing.Point(10, 38);
            this.lblUstnImageCommand.Name = "lblUstnImageCommand";
            this.lblUstnImageCommand.Size = new System.Drawing.Size(136, 16);
            this.lblUstnImageCommand.TabIndex = 42;
            this.lblUstnImageCommand.Text = "MicroStation";
            // 
            // panMicroStation
            // 
            this.panMicroStation.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.panMicroStation.BackColor = System.Drawing.Color.FromArgb(((System.Byte)(220)), ((System.Byte)(220)), ((System.Byte)(250)));
            this.panMicroStation.Controls.Add(this.panel4);
            this.panMicroStation.Controls.Add(this.txtUstnCommand);
            this.panMicroStation.Controls.Add(this.chkUstnToolsettings);
            this.panMicroStation.Controls.Add(this.txtAcadCommand);
            this.panMicroStation.Controls.Add(this.lblAcadCommand);
            this.panMicroStation.Controls.Add(this.lblUstnCommand);
            this.panMicroStation.Location = new System.Drawing.Point(14, 312);
            this.panMicroStation.MinimumSize = new System.Drawing.Size(429, 2);
            this.panMicroStation.Name = "panMicroStation";
            this.panMicroStation.Size = new System.Drawing.Size(504, 128);
            this.panMicroStation.TabIndex = 5;
            // 
            // panel4
            // 
            this.panel4.BackColor = System.Drawing.Color.FromArgb(((System.Byte)(0)), ((System.Byte)(64)), ((System.Byte)(128)));
            this.panel4.Controls.Add(this.label10);
            this.panel4.Dock = System.Windows.Forms.DockStyle.Top;
            this.panel4.Location = new System.Drawing.Point(0, 0);
            this.panel4.Name = "panel4";
            this.panel4.Size = new System.Drawing.Size(504, 19);
            this.panel4.TabIndex = 78;
            // 
            // label10
            // 
            this.label10.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
            this.label10.ForeColor = System.Drawing.Color.White;
            this.label10.Location = new System.Drawing.Point(2, 3);
            this.label10.Name = "label10";
            this.label10.Size = new System.Drawing.Size(413, 16);
            this.label10.TabIndex = 75;
            this.label10.Text = "Menu Command  (Issued when clicking on the menu item)";
            // 
            // lblTooltip
            // 
            this.lblTooltip.Location = new System.Drawing.Point(14, 62);
            this.lblTooltip.Name = "lblTooltip";
            this.lblTooltip.Size = new System.Drawing.Size(100, 16);
            this.lblTooltip.TabIndex = 71;
            this.lblTooltip.Text = "Tooltip";
            // 
            // txtDisplay
            // 
            this.txtDisplay.Location = new System.Drawing.Point(14, 32);
            this.txtDisplay.Name = "txtDisplay";
            this.txtDisplay.Size = new System.Drawing.Size(343, 20);
            this.txtDisplay.TabIndex = 0;
            this.txtDisplay.TextChanged += new System.EventHandler(this.UserPanelTextBox_TextChanged);
            // 
            // lblDisplay
            // 
            this.lblDisplay.Location = new System.Drawing.Point(14, 17);
            this.lblDisplay.Name = "lblDisplay";
            this.lblDisplay.Size = new System.Drawing.Size(200, 16);
            this.lblDisplay.TabIndex = 68;
            this.lblDisplay.Text = "Display Text";
            // 
            // lblShortcut
            // 
            this.lblShortcut.Location = new System.Drawing.Point(363, 17);
            this.lblShortcut.Name = "lblShortcut";
            this.lblShortcut.Size = new System.Drawing.Size(56, 16);
            this.lblShortcut.TabIndex = 70;
            this.lblShortcut.Text = "Shortcut";
            // 
            // btnMoveUp
            // 
            this.btnMoveUp.Image = ((System.Drawing.Image)(resources.GetObject("btnMoveUp.Image")));
            this.btnMoveUp.ImageListSizeSelection = DevComponents.DotNetBar.eButtonImageListSelection.NotSet;
            this.btnMoveUp.ImagePaddingHorizontal = 8;
            this.btnMoveUp.Name = "btnMoveUp";
            this.btnMoveUp.ShowSubItems = false;
            this.btnMoveUp.Text = "buttonItem4";
            this.btnMoveUp.Tooltip = "Move selected item up";
            this.btnMoveUp.Click += new System.EventHandler(this.btnMoveUp_Click);
            // 
            // btnMoveLeft
            // 
            this.btnMoveLeft.Image = ((System.Drawing.Image)(resources.GetObject("btnMoveLeft.Image")));
            this.btnMoveLeft.ImageListSizeSelection = DevComponents.DotNetBar.eButtonImageListSelection.NotSet;
            this.btnMoveLeft.ImagePaddingHorizontal = 8;
            this.btnMoveLeft.Name = "btnMoveLeft";
            this.btnMoveLeft.Text = "buttonItem1";
            this.btnMoveLeft.Tooltip = "Move selected item left (decrease tree level)";
            this.btnMoveLeft.Click += new System.EventHandler(this.btnMoveLeft_Click);
            // 
            // btnMoveDown
            // 
            this.btnMoveDown.BeginGroup = true;
            this.btnMoveDown.Image = ((System.Drawing.Image)(resources.GetObject("btnMoveDown.Image")));
            this.btnMoveDown.ImageListSizeSelection = DevComponents.DotNetBar.eButtonImageListSelection.NotSet;
            this.btnMoveDown.ImagePaddingHorizontal = 8;
            this.btnMoveDown.Name = "btnMoveDown";
            this.btnMoveDown.ShowSubItems = false;
            this.btnMoveDown.Text = "buttonItem5";
            this.btnMoveDown.Tooltip = "Move selected item down";
            this.btnMoveDown.Click += new System.EventHandler(this.btnMoveDown_Click);
            // 
            // btnNewSeparator
            // 
            this.btnNewSeparator.ImageIndex = 4;
            this.btnNewSeparator.ImageListSizeSelection = DevComponents.DotNetBar.eButtonImageListSelection.NotSet;
            this.btnNewSeparator.ImagePaddingHorizontal = 8;
            this.btnNewSeparator.Name = "btnNewSeparator";
            this.btnNewSeparator.Tooltip = "Create new separator";
            this.btnNewSeparator.Click += new System.EventHandler(this.btnNewSeparator_Click);
            // 
            // btnMoveRight
            // 
            this.btnMoveRight.Image = ((System.Drawing.Image)(resources.GetObject("btnMoveRight.Image")));
            this.btnMoveRight.ImageListSizeSelection = DevComponents.DotNetBar.eButtonImageListSelection.NotSet;
            this.btnMoveRight.ImagePaddingHorizontal = 8;
            this.btnMoveRight.Name = "btnMoveRight";
            this.btnMoveRight.Text = "buttonItem2";
            this.btnMoveRight.Tooltip = "Move selected item right (increase tree level)";
            this.btnMoveRight.Click += new System.EventHandler(this.btnMoveRight_Click);
            // 
            // panFill
            // 
            this.panFill.BackColor = System.Drawing.Color.Gainsboro;
            this.panFill.Controls.Add(this.panMain);
            this.panFill.Dock = System.Windows.Forms.DockStyle.Fill;
            this.panFill.Location = new System.Drawing.Point(326, 0);
            this.panFill.Name = "panFill";
            this.panFill.Size = new System.Drawing.Size(540, 499);
            this.panFill.TabIndex = 4;
            // 
            // panMain
            // 
            this.panMain.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.panMain.BackColor = System.Drawing.Color.LightSteelBlue;
            this.panMain.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
            this.panMain.Controls.Add(this.panMainHeader);
            this.panMain.Controls.Add(this.tabControl1);
            this.panMain.Location = new System.Drawing.Point(3, 0);
            this.panMain.Name = "panMain";
            this.panMain.Size = new System.Drawing.Size(537, 480);
            this.panMain.TabIndex = 19;
            // 
            // panMainHeader
            // 
            this.panMainHeader.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.panMainHeader.BackColor = System.Drawing.Color.SteelBlue;
            this.panMainHeader.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
            this.panMainHeader.Controls.Add(this.bar2);
            this.panMainHeader.Location = new System.Drawing.Point(0, -2);
            this.panMainHeader.Name = "panMainHeader";
            this.panMainHeader.Size = new System.Drawing.Size(535, 30);
            this.panMainHeader.TabIndex = 56;
            // 
            // bar2
            // 
            this.bar2.AccessibleDescription = "DotNetBar Bar (bar2)";
            this.bar2.AccessibleName = "DotNetBar Bar";
            this.bar2.AccessibleRole = System.Windows.Forms.AccessibleRole.MenuBar;
            this.bar2.BarType = DevComponents.DotNetBar.eBarType.MenuBar;
            this.bar2.CanAutoHide = false;
            this.bar2.CanCustomize = false;
            this.bar2.CanDockBottom = false;
            this.bar2.CanDockLeft = false;
            this.bar2.CanDockRight = false;
            this.bar2.CanDockTab = false;
            this.bar2.CanDockTop = false;
            this.bar2.CanReorderTabs = false;
            this.bar2.CanUndock = false;
            this.bar2.Dock = System.Windows.Forms.DockStyle.Fill;
            this.bar2.Items.AddRange(new DevComponents.DotNetBar.BaseItem[] {
                                                                                this.btnMenu});
            this.bar2.Location = new System.Drawing.Point(0, 0);
            this.bar2.MenuBar = true;
            this.bar2.Name = "bar2";
            this.bar2.PaddingLeft = 6;
            this.bar2.PaddingTop = 2;
            this.bar2.RoundCorners = false;
            this.bar2.Size = new System.Drawing.Size(531, 25);
            this.bar2.Stretch = true;
            this.bar2.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2003;
            this.bar2.TabIndex = 0;
            this.bar2.TabStop = false;
            this.bar2.Text = "bar2";
            // 
            // btnMenu
            // 
            this.btnMenu.ImageListSizeSelection = DevComponents.DotNetBar.eButtonImageListSelection.NotSet;
            this.btnMenu.ImagePaddingHorizontal = 8;
            this.btnMenu.Name = "btnMenu";
            this.btnMenu.Text = "MyMenu";
            this.btnMenu.PopupOpen += new DevComponents.DotNetBar.DotNetBarManager.PopupOpenEventHandler(this.btnMenu_PopupOpen);
            this.btnMenu.Click += new System.EventHandler(this.btnMenu_Click);
            // 
            // tabControl1
            // 
            this.tabControl1.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.tabControl1.Appearance = System.Windows.Forms.TabAppearance.FlatButtons;
            this.tabControl1.Controls.Add(this.tabPage1);
            this.tabControl1.Controls.Add(this.tabPage2);
            this.tabControl1.Controls.Add(this.tabPage3);
            this.tabControl1.Controls.Add(this.tabPage4);
            this.tabControl1.Location = new System.Drawing.Point(-2, 3);
            this.tabControl1.Name = "tabControl1";
            this.tabControl1.SelectedIndex = 0;
            this.tabControl1.Size = new System.Drawing.Size(539, 476);
            this.tabControl1.TabIndex = 63;
            this.tabControl1.TabStop = false;
            // 
            // tabPage1
            // 
            this.tabPage1.AutoScroll = true;
            this.tabPage1.BackColor = System.Drawing.Color.LightSteelBlue;
            this.tabPage1.Controls.Add(this.txtRootMenuTooltip);
            this.tabPage1.Controls.Add(this.txtRootMenuDisplay);
            this.tabPage1.Controls.Add(this.label3);
            this.tabPage1.Controls.Add(this.label4);
            this.tabPage1.Location = new System.Drawing.Point(4, 25);
            this.tabPage1.Name = "tabPage1";
            this.tabPage1.Padding = new System.Windows.Forms.Padding(3);
            this.tabPage1.Size = new System.Drawing.Size(531, 447);
            this.tabPage1.TabIndex = 0;
            this.tabPage1.Text = "tabPage1";
            // 
            // txtRootMenuDisplay
            // 
            this.txtRootMenuDisplay.Location = new System.Drawing.Point(14, 32);
            this.txtRootMenuDisplay.Name = "txtRootMenuDisplay";
            this.txtRootMenuDisplay.Size = new System.Drawing.Size(429, 20);
            this.txtRootMenuDisplay.TabIndex = 0;
            this.txtRootMenuDisplay.TextChanged += new System.EventHandler(this.UserPanelTextBox_TextChanged);
            // 
            // label3
            // 
            this.label3.Location = new System.Drawing.Point(14, 17);
            this.label3.Name = "label3";
            this.label3.Size = new System.Drawing.Size(200, 16);
            this.label3.TabIndex = 74;
            this.label3.Text = "Display Text";
            // 
            // label4
            // 
            this.label4.Location = new System.Drawing.Point(14, 62);
            this.label4.Name = "label4";
            this.label4.Size = new System.Drawing.Size(200, 16);
            this.label4.TabIndex = 75;
            this.label4.Text = "Tooltip";
            // 
            // tabPage2
            // 
            this.tabPage2.AutoScroll = true;
            this.tabPage2.BackColor = System.Drawing.Color.LightSteelBlue;
            this.tabPage2.Location = new System.Drawing.Point(4, 25);
            this.tabPage2.Name = "tabPage2";
            this.tabPage2.Padding = new System.Windows.Forms.Padding(3);
            this.tabPage2.Size = new System.Drawing.Size(531, 447);
            this.tabPage2.TabIndex = 1;
            this.tabPage2.Text = "tabPage2";
            // 
            // tabPage3
            // 
            this.tabPage3.AutoScroll = true;
            this.tabPage3.BackColor = System.Drawing.Color.LightSteelBlue;
            this.tabPage3.Controls.Add(this.panel5);
            this.tabPage3.Controls.Add(this.panSubMenuImageFields);
            this.tabPage3.Controls.Add(this.txtSubMenuDisplay);
            this.tabPage3.Controls.Add(this.label11);
            this.tabPage3.Location = new System.Drawing.Point(4, 25);
            this.tabPage3.Name = "tabPage3";
            this.tabPage3.Padding = new System.Windows.Forms.Padding(3);
            this.tabPage3.Size = new System.Drawing.Size(531, 447);
            this.tabPage3.TabIndex = 2;
            this.tabPage3.Text = "tabPage3";
            // 
            // panel5
            // 
            this.panel5.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.panel5.BackColor = System.Drawing.Color.FromArgb(((System.Byte)(220)), ((System.Byte)(220)), ((System.Byte)(250)));
            this.panel5.Controls.Add(this.panel6);
            this.panel5.Controls.Add(this.txtSubMenuUstnImageCommand);
            this.panel5.Controls.Add(this.txtSubMenuAcadImageCommand);
            this.panel5.Controls.Add(this.label12);
            this.panel5.Controls.Add(this.label13);
            this.panel5.Location = new System.Drawing.Point(13, 123);
            this.panel5.MinimumSize = new System.Drawing.Size(429, 2);
            this.panel5.Name = "panel5";
            this.panel5.Size = new System.Drawing.Size(504, 128);
            this.panel5.TabIndex = 2;
            // 
            // panel6
            // 
            this.panel6.BackColor = System.Drawing.Color.FromArgb(((System.Byte)(0)), ((System.Byte)(64)), ((System.Byte)(128)));
            this.panel6.Controls.Add(this.label1);
            this.panel6.Dock = System.Windows.Forms.DockStyle.Top;
            this.panel6.Location = new System.Drawing.Point(0, 0);
            this.panel6.Name = "panel6";
            this.panel6.Size = new System.Drawing.Size(504, 19);
            this.panel6.TabIndex = 77;
            // 
            // label1
            // 
            this.label1.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
            this.label1.ForeColor = System.Drawing.Color.White;
            this.label1.Location = new System.Drawing.Point(2, 3);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(413, 16);
            this.label1.TabIndex = 75;
            this.label1.Text = "Image Command  (Issued when clicking on the image specified above)";
            // 
            // txtSubMenuUstnImageCommand
            // 
            this.txtSubMenuUstnImageCommand.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.txtSubMenuUstnImageCommand.Location = new System.Drawing.Point(10, 52);
            this.txtSubMenuUstnImageCommand.Name = "txtSubMenuUstnImageCommand";
            this.txtSubMenuUstnImageCommand.Size = new System.Drawing.Size(484, 20);
            this.txtSubMenuUstnImageCommand.TabIndex = 0;
            this.txtSubMenuUstnImageCommand.TextChanged += new System.EventHandler(this.UserPanelTextBox_TextChanged);
            // 
            // txtSubMenuAcadImageCommand
            // 
            this.txtSubMenuAcadImageCommand.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.txtSubMenuAcadImageCommand.Location = new System.Drawing.Point(10, 95);
            this.txtSubMenuAcadImageCommand.Name = "txtSubMenuAcadImageCommand";
            this.txtSubMenuAcadImageCommand.Size = new System.Drawing.Size(484, 20);
            this.txtSubMenuAcadImageCommand.TabIndex = 1;
            this.txtSubMenuAcadImageCommand.TextChanged += new System.EventHandler(this.UserPanelTextBox_TextChanged);
            // 
            // label12
            // 
            this.label12.Location = new System.Drawing.Point(10, 81);
            this.label12.Name = "label12";
            this.label12.Size = new System.Drawing.Size(160, 16);
            this.label12.TabIndex = 46;
            this.label12.Text = "AutoCAD";
            // 
            // label13
            // 
            this.label13.Location = new System.Drawing.Point(10, 38);
            this.label13.Name = "label13";
            this.label13.Size = new System.Drawing.Size(136, 16);
            this.label13.TabIndex = 42;
            this.label13.Text = "MicroStation";
            // 
            // panSubMenuImageFields
            // 
            this.panSubMenuImageFields.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.panSubMenuImageFields.Controls.Add(this.label5);
            this.panSubMenuImageFields.Location = new System.Drawing.Point(14, 62);
            this.panSubMenuImageFields.Name = "panSubMenuImageFields";
            this.panSubMenuImageFields.Size = new System.Drawing.Size(429, 42);
            this.panSubMenuImageFields.TabIndex = 1;
            // 
            // label5
            // 
            this.label5.AutoSize = true;
            this.label5.Location = new System.Drawing.Point(11, 11);
            this.label5.Name = "label5";
            this.label5.Size = new System.Drawing.Size(221, 13);
            this.label5.TabIndex = 0;
            this.label5.Text = "Controls.ImageFields ucSubMenuImageFields";
            // 
            // txtSubMenuDisplay
            // 
            this.txtSubMenuDisplay.Location = new System.Drawing.Point(14, 32);
            this.txtSubMenuDisplay.Name = "txtSubMenuDisplay";
            this.txtSubMenuDisplay.Size = new System.Drawing.Size(429, 20);
            this.txtSubMenuDisplay.TabIndex = 0;
            this.txtSubMenuDisplay.TextChanged += new System.EventHandler(this.UserPanelTextBox_TextChanged);
            // 
            // label11
            // 
            this.label11.Location = new System.Drawing.Point(14, 17);
            this.label11.Name = "label11";
            this.label11.Size = new System.Drawing.Size(100, 16);
            this.label11.TabIndex = 81;
            this.label11.Text = "Display Text";
            // 
            // tabPage4
            // 
            this.tabPage4.AutoScroll = true;
            this.tabPage4.BackColor = System.Drawing.Color.LightSteelBlue;
            this.tabPage4.Controls.Add(this.panImageFields);
            this.tabPage4.Controls.Add(this.txtTooltip);
            this.tabPage4.Controls.Add(this.txtShortcut);
            this.tabPage4.Controls.Add(this.panel1);
            this.tabPage4.Controls.Add(this.panMicroStation);
            this.tabPage4.Controls.Add(this.txtDisplay);
            this.tabPage4.Controls.Add(this.lblDisplay);
            this.tabPage4.Controls.Add(this.lblShortcut);
            this.tabPage4.Controls.Add(this.lblTooltip);
            this.tabPage4.Location = new System.Drawing.Point(4, 25);
            this.tabPage4.Name = "tabPage4";
            this.tabPage4.Padding = new System.Windows.Forms.Padding(3);
            this.tabPage4.Size = new System.Drawing.Size(531, 447);
            this.tabPage4.TabIndex = 3;
            this.tabPage4.Text = "tabPage4";
            // 
            // panImageFields
            // 
            this.panImageFields.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.panImageFields.Controls.Add(this.label7);
            this.panImageFields.Location = new System.Drawing.Point(14, 107);
            this.panImageFields.Name = "panImageFields";
            this.panImageFields.Size = new System.Drawing.Size(429, 42);
            this.panImageFields.TabIndex = 3;
            // 
            // label7
            // 
            this.label7.AutoSize = true;
            this.label7.Location = new System.Drawing.Point(11, 11);
            this.label7.Name = "label7";
            this.label7.Size = new System.Drawing.Size(175, 13);
            this.label7.TabIndex = 1;
            this.label7.Text = "Controls.ImageFields ucImageFields";
            // 
            // treeView1
            // 
            this.treeView1.AllowDrop = true;
            this.treeView1.BorderStyle = System.Windows.Forms.BorderStyle.None;
            this.treeView1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.treeView1.DrawMode = System.Windows.Forms.TreeViewDrawMode.OwnerDrawText;
            this.treeView1.Font = new System.Drawing.Font("Tahoma", 9F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
            this.treeView1.FullRowSelect = true;
            this.treeView1.HideSelection = false;
            this.treeView1.ImageIndex = 0;
            this.treeView1.ImageList = this.imageList1;
            this.treeView1.Location = new System.Drawing.Point(10, 10);
            this.treeView1.Name = "treeView1";
            this.treeView1.SelectedImageIndex = 0;
            this.treeView1.ShowRootLines = false;
            this.treeView1.Size = new System.Drawing.Size(296, 427);
            this.treeView1.TabIndex = 2;
            this.treeView1.DrawNode += new System.Windows.Forms.DrawTreeNodeEventHandler(this.treeView1_DrawNode);
            this.treeView1.DragDrop += new System.Windows.Forms.DragEventHandler(this.treeView1_DragDrop);
            this.treeView1.AfterSelect += new System.Windows.Forms.TreeViewEventHandler(this.treeView1_AfterSelect);
            this.treeView1.MouseDown += new System.Windows.Forms.MouseEventHandler(this.treeView1_MouseDown);
            this.treeView1.DragEnter += new System.Windows.Forms.DragEventHandler(this.treeView1_DragEnter);
            this.treeView1.ItemDrag += new System.Windows.Forms.ItemDragEventHandler(this.treeView1_ItemDrag);
            // 
            // imageList1
            // 
            this.imageList1.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("imageList1.ImageStream")));
            this.imageList1.TransparentColor = System.Drawing.Color.Transparent;
            this.imageList1.Images.SetKeyName(0, "blank.bmp");
            this.imageList1.Images.SetKeyName(1, "folder.png");
            this.imageList1.Images.SetKeyName(2, "New_SubMenu.png");
            this.imageList1.Images.SetKeyName(3, "New_MenuItem.png");
            this.imageList1.Images.SetKeyName(4, "New_Separator.png");
            // 
            // btnDeleteMenuItem
            // 
            this.btnDeleteMenuItem.BeginGroup = true;
            this.btnDeleteMenuItem.Image = ((System.Drawing.Image)(resources.GetObject("btnDeleteMenuItem.Image")));
            this.btnDeleteMenuItem.ImageListSizeSelection = DevComponents.DotNetBar.eButtonImageListSelection.NotSet;
            this.btnDeleteMenuItem.ImagePaddingHorizontal = 12;
            this.btnDeleteMenuItem.Name = "btnDeleteMenuItem";
            this.btnDeleteMenuItem.ShowSubItems = false;
            this.btnDeleteMenuItem.Text = "buttonItem3";
            this.btnDeleteMenuItem.Tooltip = "Delete the selected item";
            this.btnDeleteMenuItem.Click += new System.EventHandler(this.btnDeleteMenuItem_Click);
            // 
            // panTreeView
            // 
            this.panTreeView.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.panTreeView.BackColor = System.Drawing.Color.White;
            this.panTreeView.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
            this.panTreeView.Controls.Add(this.treeView1);
            this.panTreeView.Location = new System.Drawing.Point(3, 27);
            this.panTreeView.Name = "panTreeView";
            this.panTreeView.Padding = new System.Windows.Forms.Padding(10);
            this.panTreeView.Size = new System.Drawing.Size(320, 451);
            this.panTreeView.TabIndex = 0;
            // 
            // bar1
            // 
            this.bar1.AccessibleDescription = "bar1 (bar1)";
            this.bar1.AccessibleName = "bar1";
            this.bar1.AccessibleRole = System.Windows.Forms.AccessibleRole.ToolBar;
            this.bar1.Dock = System.Windows.Forms.DockStyle.Top;
            this.bar1.DockSide = DevComponents.DotNetBar.eDockSide.Left;
            this.bar1.Images = this.imageList1;
            this.bar1.Items.AddRange(new DevComponents.DotNetBar.BaseItem[] {
                                                                                this.btnMenuSave,
                                                                                this.btnNewSubMenu,
                                                                                this.btnNewCommand,
                                                                                this.btnNewSeparator,
                                                                                this.btnMoveDown,
                                                                                this.btnMoveUp,
                                                                                this.btnMoveLeft,
                                                                                this.btnMoveRight,
                                                                                this.btnDeleteMenuItem});
            this.bar1.Location = new System.Drawing.Point(3, 1);
            this.bar1.Name = "bar1";
            this.bar1.Size = new System.Drawing.Size(320, 25);
            this.bar1.Stretch = true;
            this.bar1.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2003;
            this.bar1.TabIndex = 1;
            this.bar1.TabStop = false;
            this.bar1.Text = "bar1";
            // 
            // btnMenuSave
            // 
            this.btnMenuSave.Image = ((System.Drawing.Image)(resources.GetObject("btnMenuSave.Image")));
            this.btnMenuSave.ImageListSizeSelection = DevComponents.DotNetBar.eButtonImageListSelection.NotSet;
            this.btnMenuSave.ImagePaddingHorizontal = 8;
            this.btnMenuSave.Name = "btnMenuSave";
            this.btnMenuSave.ShowSubItems = false;
            this.btnMenuSave.Tooltip = "Save current menu file";
            this.btnMenuSave.Click += new System.EventHandler(this.btnMenuSave_Click);
            // 
            // btnNewSubMenu
            // 
            this.btnNewSubMenu.BeginGroup = true;
            this.btnNewSubMenu.ImageIndex = 2;
            this.btnNewSubMenu.ImageListSizeSelection = DevComponents.DotNetBar.eButtonImageListSelection.NotSet;
            this.btnNewSubMenu.ImagePaddingHorizontal = 8;
            this.btnNewSubMenu.Name = "btnNewSubMenu";
            this.btnNewSubMenu.ShowSubItems = false;
            this.btnNewSubMenu.Text = "buttonItem1";
            this.btnNewSubMenu.Tooltip = "Create new submenu";
            this.btnNewSubMenu.Click += new System.EventHandler(this.btnNewSubMenu_Click);
            // 
            // btnNewCommand
            // 
            this.btnNewCommand.ImageIndex = 3;
            this.btnNewCommand.ImageListSizeSelection = DevComponents.DotNetBar.eButtonImageListSelection.NotSet;
            this.btnNewCommand.ImagePaddingHorizontal = 8;
            this.btnNewCommand.Name = "btnNewCommand";
            this.btnNewCommand.ShowSubItems = false;
            this.btnNewCommand.Text = "buttonItem8";
            this.btnNewCommand.Tooltip = "Create new menu command";
            this.btnNewCommand.Click += new System.EventHandler(this.btnNewCommand_Click);
            // 
            // panLeft
            // 
            this.panLeft.BackColor = System.Drawing.Color.FromArgb(((System.Byte)(142)), ((System.Byte)(179)), ((System.Byte)(231)));
            this.panLeft.Controls.Add(this.bar1);
            this.panLeft.Controls.Add(this.panTreeView);
            this.panLeft.Dock = System.Windows.Forms.DockStyle.Left;
            this.panLeft.Location = new System.Drawing.Point(0, 0);
            this.panLeft.Name = "panLeft";
            this.panLeft.Padding = new System.Windows.Forms.Padding(3, 1, 3, 21);
            this.panLeft.Size = new System.Drawing.Size(326, 499);
            this.panLeft.TabIndex = 3;
            // 
            // btnMenuOpen
            // 
            this.btnMenuOpen.BeginGroup = true;
            this.btnMenuOpen.Image = ((System.Drawing.Image)(resources.GetObject("btnMenuOpen.Image")));
            this.btnMenuOpen.ImageListSizeSelection = DevComponents.DotNetBar.eButtonImageListSelection.NotSet;
            this.btnMenuOpen.ImagePaddingHorizontal = 8;
            this.btnMenuOpen.Name = "btnMenuOpen";
            this.btnMenuOpen.ShowSubItems = false;
            this.btnMenuOpen.Tooltip = "Open existing menu file";
            this.btnMenuOpen.Click += new System.EventHandler(this.btnMenuOpen_Click);
            // 
            // MenuEditorPanel
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.splitter1);
            this.Controls.Add(this.panFill);
            this.Controls.Add(this.panLeft);
            this.Name = "MenuEditorPanel";
            this.Size = new System.Drawing.Size(866, 499);
            this.panel1.ResumeLayout(false);
            this.panel1.PerformLayout();
            this.panel3.ResumeLayout(false);
            this.panMicroStation.ResumeLayout(false);
            this.panMicroStation.PerformLayout();
            this.panel4.ResumeLayout(false);
            this.panFill.ResumeLayout(false);
            this.panMain.ResumeLayout(false);
            this.panMainHeader.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.bar2)).EndInit();
            this.tabControl1.ResumeLayout(false);
            this.tabPage1.ResumeLayout(false);
            this.tabPage1.PerformLayout();
            this.tabPage3.ResumeLayout(false);
            this.tabPage3.PerformLayout();
            this.panel5.ResumeLayout(false);
            this.panel5.PerformLayout();
            this.panel6.ResumeLayout(false);
            this.panSubMenuImageFields.ResumeLayout(false);
            this.panSubMenuImageFields.PerformLayout();
            this.tabPage4.ResumeLayout(false);
            this.tabPage4.PerformLayout();
            this.panImageFields.ResumeLayout(false);
            this.panImageFields.PerformLayout();
            this.panTreeView.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.bar1)).EndInit();
            this.panLeft.ResumeLayout(false);
            this.ResumeLayout(false);
        }
        
        //---------------------------------------------------------------------------------------
        // BuildExampleMenu
        //---------------------------------------------------------------------------------------
		private void BuildExampleMenu()
        {
            // Clears the preview items first so a rebuild never doubles them; an empty tree leaves
            // the preview titled "Untitled" with no items. Errors are shown in a message box and
            // end the build.
            try
            {
                this.btnMenu.SubItems.Clear();
                if (this.treeView1.Nodes.Count <= 0)
                {
                    btnMenu.Text = "Untitled";
                    return;
                }
            }
            catch(Exception ex) { MessageBox.Show(ex.Message); return; }
            try
            {
                // The root node's text and tooltip label the preview button itself, and its
                // children become the popup's items.
                MenuItemTreeNode tnode = (MenuItemTreeNode)this.treeView1.Nodes[0];
                btnMenu.Text    = tnode.Text;
                btnMenu.Tooltip = tnode.miTooltip;
                BuildExampleMenu(btnMenu, tnode);
            }
            catch(Exception ex) { MessageBox.Show(ex.Message); }
            return;
            
        }

        //---------------------------------------------------------------------------------------
        // BuildExampleMenu
        //---------------------------------------------------------------------------------------
		private void BuildExampleMenu(DevComponents.DotNetBar.ButtonItem menu_button , MenuItemTreeNode menu_tnode)
        {
            // first_add carries a pending separator: a Separator node adds no button but sets
            // BeginGroup on the next item, which makes DotNetBar draw a divider above it.
            // Consecutive separators collapse into one, a leading one marks the first item, and a
            // trailing one adds nothing. Example: A, separator, separator, B gives A then B with
            // BeginGroup.
            bool first_add = false;
            foreach(MenuItemTreeNode child_tnode in menu_tnode.Nodes)
            {
                try
                {
                    if (child_tnode.miType == "Separator")
                    {
                        first_add = true;
                        continue;
                    }
                    
                    DevComponents.DotNetBar.ButtonItem iitem_button = new DevComponents.DotNetBar.ButtonItem();
                    iitem_button.Text = child_tnode.Text;
                    iitem_button.BeginGroup = first_add;
                    iitem_button.Tooltip = child_tnode.miTooltip;
                    iitem_button.AlternateShortCutText = child_tnode.miShortcut;
                    // The tree node is stored in Tag so a click on the preview item can select
                    // that node in the tree.
                    iitem_button.Tag = child_tnode;
                    iitem_button.Click += new EventHandler(item_button_Click);
                    first_add = false;
                    
                    // Same image lookup as treeView1_DrawNode, but without the default marker: a
                    // node whose image is not found simply has no icon in the preview.
                    if (child_tnode.miImageName != "")
                    {
                        try
                        {
                            System.Drawing.Image image = null;
                            
                            if (child_tnode.miImageSource == "")
                            {
                                image = App.Images.Images_Folder.Images[child_tnode.miImageName];
                            }
                            if (child_tnode.miImageSource == "[Bradelio_Images_01]")
                            {
                                image = App.Images.Bradelio_Images_01.Images[child_tnode.miImageName];
                            }
                            if (child_tnode.miImageSource == "[Bradelio_Images_02]")
                            {
                                image = App.Images.Bradelio_Images_02.Images[child_tnode.miImageName];
                            }
                            if (image != null) iitem_button.Image = image;
                        }
                        catch{}
                    }
                    
                    menu_button.SubItems.Add(iitem_button);
                    // Only submenus that have children get a nested popup; an empty submenu is
                    // added as a plain clickable item.
                    if (child_tnode.miType == "SubMenu" && child_tnode.Nodes.Count > 0)
                    {
                        BuildExampleMenu(iitem_button, child_tnode);
                    }
                    
                }//End Try
                catch{}
            }
        }
        
        //---------------------------------------------------------------------------------------
        // item_button_Click
        //---------------------------------------------------------------------------------------
		private void item_button_Click(object sender, System.EventArgs e)
        {
            // Closes the preview, clears its items and selects the matching tree node, which
            // raises AfterSelect and loads that node into the tab pages. The items are rebuilt the
            // next time the popup opens.
            try
            {
                DevComponents.DotNetBar.ButtonItem iitem_button = (DevComponents.DotNetBar.ButtonItem)sender;
                MenuItemTreeNode menu_tnode = (MenuItemTreeNode)iitem_button.Tag;
                
                this.btnMenu.ClosePopup();
                this.btnMenu.SubItems.Clear();
                
                treeView1.Focus();
                treeView1.SelectedNode = menu_tnode;
                
            }
            catch{}
            
            return;
        }
        
        
        //=======================================================================================
        //=======================================================================================
        #region TreeViewXML

        //---------------------------------------------------------------------------------------
        // IsModified
        //---------------------------------------------------------------------------------------
        internal override bool IsModified()
        {
            // Regenerates the XML from the current tree and compares its text with
            // SavedTreeViewXml, the baseline taken after the last load or save. Any difference in
            // the generated text counts as modified.
            XmlDocument tvdoc = new XmlDocument();
            this.BuildTreeViewXmlDocument(tvdoc);
            if (tvdoc.OuterXml == this.SavedTreeViewXml)
            {
                return(false);
            }
            return(true);
        }
        
        //---------------------------------------------------------------------------------------
        // SynchTreeView
        //---------------------------------------------------------------------------------------
        internal override void SynchTreeView()
        {
            // Writes the visible page into UserPanelTreeNode. The target is chosen by the tab that
            // is showing, not by the node's current miType, and each branch assigns miType, so the
            // page shown sets the node's type. A tab index outside 0 to 3 writes nothing.
            if (UserPanelTreeNode == null) return;
            if (SUSPEND_EVENT_HANDLING) return;
            
            // The guard is held during the write so control changes it causes do not feed back
            // into SynchUserPanel or another SynchTreeView.
            SUSPEND_EVENT_HANDLING = true;
            switch (this.tabControl1.SelectedIndex)
            {
                case 0: SynchTreeView_RootMenu();  break;
                case 1: SynchTreeView_Separator(); break;
                case 2: SynchTreeView_SubMenu();   break;
                case 3: SynchTreeView_MenuItem();  break;
            }
            
            SUSPEND_EVENT_HANDLING = false;
            
            // Runs after every write-back, so every keystroke in the pages refreshes the editor
            // tab.
            App.Editor.ToolbarPanel.UpdateCurrentTab();            
            return;
        }

        //---------------------------------------------------------------------------------------
        // SynchTreeView_RootMenu
        //---------------------------------------------------------------------------------------
        private void SynchTreeView_RootMenu()
        {
            // The root's display text and tooltip are mirrored on the preview button as they are
            // typed.
            this.UserPanelTreeNode.miType    = "RootMenu";
            this.UserPanelTreeNode.Text      = this.txtRootMenuDisplay.Text;
            this.UserPanelTreeNode.miTooltip = this.txtRootMenuTooltip.Text;
            this.btnMenu.Text                = this.txtRootMenuDisplay.Text;
            this.btnMenu.Tooltip             = this.txtRootMenuTooltip.Text;
            
            return;
        }

        //---------------------------------------------------------------------------------------
        // SynchTreeView_Separator
        //---------------------------------------------------------------------------------------
        private void SynchTreeView_Separator()
        {
            // Only the type is written; the node's text and other fields stay as they were.
            this.UserPanelTreeNode.miType    = "Separator";
            
            return;
        }

        //---------------------------------------------------------------------------------------
        // SynchTreeView_SubMenu
        //---------------------------------------------------------------------------------------
        private void SynchTreeView_SubMenu()
        {
            // The tooltip is cleared because the submenu page has no tooltip field. Shortcut, Ustn
            // and Acad commands and tool settings are left untouched, and BuildXmlNode still
            // writes the command elements for submenus, so those values are still saved.
            this.UserPanelTreeNode.miType               = "SubMenu";
            this.UserPanelTreeNode.Text                 = this.txtSubMenuDisplay.Text;
            this.UserPanelTreeNode.miTooltip            = "";
            this.UserPanelTreeNode.miUstnImageCommand   = this.txtSubMenuUstnImageCommand.Text;
            this.UserPanelTreeNode.miAcadImageCommand   = this.txtSubMenuAcadImageCommand.Text;
            this.UserPanelTreeNode.miImageSource        = this.ucSubMenuImageFields.GetImageSource();
            this.UserPanelTreeNode.miImageName          = this.ucSubMenuImageFields.GetImageName();
            
            return;
        }

        //---------------------------------------------------------------------------------------
        // SynchTreeView_MenuItem
        //---------------------------------------------------------------------------------------
        private void SynchTreeView_MenuItem()
        {
            this.UserPanelTreeNode.miType               = "MenuItem";
            this.UserPanelTreeNode.Text                 = this.txtDisplay.Text;
            this.UserPanelTreeNode.miShortcut           = this.txtShortcut.Text;
            this.UserPanelTreeNode.miTooltip            = this.txtTooltip.Text;
            this.UserPanelTreeNode.miUstnCommand        = this.txtUstnCommand.Text;
            // The check box is stored as the text of a bool, "True" or "False";
            // SynchUserPanel_MenuItem ticks it only for the exact string "True".
            this.UserPanelTreeNode.miUstnToolsettings   = this.chkUstnToolsettings.Checked.ToString();
            this.UserPanelTreeNode.miUstnImageCommand   = this.txtUstnImageCommand.Text;
            this.UserPanelTreeNode.miAcadCommand        = this.txtAcadCommand.Text;
            this.UserPanelTreeNode.miAcadImageCommand   = this.txtAcadImageCommand.Text;
            // The image source and name come from the picker control rather than from text boxes,
            // so the picker must already hold this node's values, as SynchUserPanel_MenuItem sets
            // them.
            this.UserPanelTreeNode.miImageSource        = ucImageFields.GetImageSource();
            this.UserPanelTreeNode.miImageName          = ucImageFields.GetImageName();
            
            return;
        }

        //---------------------------------------------------------------------------------------
        // SynchUserPanel
        //---------------------------------------------------------------------------------------
        private void SynchUserPanel()
        {
            // Loads the selected node into the page for its type and makes it the target of later
            // edits. A node whose miType matches none of the four cases still becomes
            // UserPanelTreeNode but leaves the current tab showing, so the next edit writes that
            // tab's type into it.
            MenuItemTreeNode tnode = this.treeView1.SelectedNode as MenuItemTreeNode;
            if (tnode == null) return;
            if (SUSPEND_EVENT_HANDLING) return;
            
            SUSPEND_EVENT_HANDLING = true;
            UserPanelTreeNode = tnode;
            switch (this.UserPanelTreeNode.miType)
            {
                case "RootMenu":  SynchUserPanel_RootMenu();  break;
                case "Separator": SynchUserPanel_Separator(); break;
                case "SubMenu":   SynchUserPanel_SubMenu();   break;
                case "MenuItem":  SynchUserPanel_MenuItem();  break;
            }
            
            // Focus goes back to the tree after the tab switch, so the keyboard keeps moving
            // through nodes.
            this.treeView1.Focus();
            SUSPEND_EVENT_HANDLING = false;
            return;
        }

        //---------------------------------------------------------------------------------------
        // SynchUserPanel_RootMenu
        //---------------------------------------------------------------------------------------
        private void SynchUserPanel_RootMenu()
        {
            // The tab is switched before the fields are filled; all of it runs under the guard, so
            // the TextChanged events raised here do not write back into the node.
            this.tabControl1.SelectedIndex = 0;
            
            this.txtRootMenuDisplay.Text      = this.UserPanelTreeNode.Text;
            this.txtRootMenuTooltip.Text      = this.UserPanelTreeNode.miTooltip;
            this.btnMenu.Text                 = this.UserPanelTreeNode.Text;
            this.btnMenu.Tooltip              = this.UserPanelTreeNode.miTooltip;
            
            return;
        }

        //---------------------------------------------------------------------------------------
        // SynchUserPanel_Separator
        //---------------------------------------------------------------------------------------
        private void SynchUserPanel_Separator()
        {
            this.tabControl1.SelectedIndex = 1;
            
            return;
        }

        //---------------------------------------------------------------------------------------
        // SynchUserPanel_SubMenu
        //---------------------------------------------------------------------------------------
        private void SynchUserPanel_SubMenu()
        {
            this.tabControl1.SelectedIndex          = 2;
            
            this.txtSubMenuDisplay.Text             = this.UserPanelTreeNode.Text;
            this.txtSubMenuUstnImageCommand.Text    = this.UserPanelTreeNode.miUstnImageCommand;
            this.txtSubMenuAcadImageCommand.Text    = this.UserPanelTreeNode.miAcadImageCommand;
            
            // The picker is loaded from the node first; when it then reports
            // IMAGE_SOURCE_CONVERSION, the node takes the picker's source and name directly,
            // because SynchTreeView is suppressed during this fill and would not copy them.
            this.ucSubMenuImageFields.SetImageFields(this.UserPanelTreeNode.miImageSource, this.UserPanelTreeNode.miImageName);
            if (ucSubMenuImageFields.IMAGE_SOURCE_CONVERSION == true)
            {
                this.UserPanelTreeNode.miImageSource = ucSubMenuImageFields.GetImageSource();
                this.UserPanelTreeNode.miImageName   = ucSubMenuImageFields.GetImageName();
            }
            
            return;
        }

        //---------------------------------------------------------------------------------------
        // SynchUserPanel_MenuItem
        //---------------------------------------------------------------------------------------
        private void SynchUserPanel_MenuItem()
        {
            this.tabControl1.SelectedIndex = 3;

            this.txtDisplay.Text        = this.UserPanelTreeNode.Text;
            this.txtShortcut.Text       = this.UserPanelTreeNode.miShortcut;
            this.txtTooltip.Text        = this.UserPanelTreeNode.miTooltip;
            this.txtUstnCommand.Text    = this.UserPanelTreeNode.miUstnCommand;
            this.txtUstnImageCommand.Text = this.UserPanelTreeNode.miUstnImageCommand;
            this.txtAcadCommand.Text    = this.UserPanelTreeNode.miAcadCommand;
            this.txtAcadImageCommand.Text = this.UserPanelTreeNode.miAcadImageCommand;
            // The box is cleared first and ticked only for the exact string "True", so an empty,
            // missing or differently cased value shows unchecked.
            this.chkUstnToolsettings.Checked = false;
            if (this.UserPanelTreeNode.miUstnToolsettings == "True") this.chkUstnToolsettings.Checked = true;
            
            // Same picker load and source conversion as the submenu page, applied to the menu
            // item's picker.
            this.ucImageFields.SetImageFields(this.UserPanelTreeNode.miImageSource, this.UserPanelTreeNode.miImageName);
            if (ucImageFields.IMAGE_SOURCE_CONVERSION == true)
            {
                this.UserPanelTreeNode.miImageSource = ucImageFields.GetImageSource();
                this.UserPanelTreeNode.miImageName   = ucImageFields.GetImageName();
            }

            return;
        }
        #endregion
        
        
        //=======================================================================================
        //| FileNew
        //=======================================================================================
        #region FileNew
        //---------------------------------------------------------------------------------------
        // FileNew
        //---------------------------------------------------------------------------------------
        internal override void FileNew()
        {
            
            try
            {
                // Drops the loaded document and its path, and reloads the images folder with an
                // empty root before building a one-node tree.
                Doc                 = null;
                DocPath             = "";
                this.DocRootPath    = "";
                this.App.Images.LoadImagesFolder("");

                treeView1.Nodes.Clear();

                // A new menu is a single RootMenu node titled "Untitled" with the folder icon
                // (image index 1), the same shape BuildTreeView gives a loaded file.
                MenuItemTreeNode tnode = new MenuItemTreeNode();
                tnode.miType = "RootMenu";
                tnode.Text = "Untitled";
                tnode.ImageIndex = 1;
                tnode.SelectedImageIndex = 1;
                treeView1.Nodes.Add(tnode);

                tnode.Select();
                treeView1.Focus();
                
                // Loads the root into the page, so tab 0 shows the new menu's title.
                this.SynchUserPanel();
            }
            catch(Exception ex)
            {
                MessageBox.Show(ex.Message);
            }
            
            return;

        }//EOF FileNew

        #endregion
        
        //=======================================================================================
        //| FileOpen
        //=======================================================================================
        #region FileOpen
        //---------------------------------------------------------------------------------------
        // FileOpen
        //---------------------------------------------------------------------------------------
		internal override void FileOpen()
		{
            try
            {
                string initialpath = "";
                string initialfile = "";
                // With no open document the dialog starts in the application's root folder;
                // otherwise it starts from the current document path and proposes its file name.
                // Forward slashes are changed to backslashes for the dialog.
                if (DocPath == "")
                {
                    initialpath = this.App.RootFolderPath;
                    initialfile = "";
                }
                else 
                {
                    initialpath = DocPath.Trim();
                    initialfile = System.IO.Path.GetFileName(DocPath);
                }
                initialpath = initialpath.Replace("/", "\\");
                
                this.openFileDialog1.Title                  = "Select Menu XML File";
                this.openFileDialog1.InitialDirectory       = initialpath;
                this.openFileDialog1.FileName               = initialfile;
                this.openFileDialog1.Filter                 = "Menu Files (*.xml)|*.xml|All Files (*.*)|*.*";
                this.openFileDialog1.FilterIndex            = 0;
                this.openFileDialog1.CheckFileExists        = true;
                this.openFileDialog1.CheckPathExists        = true;
                this.openFileDialog1.Multiselect            = false;
                this.openFileDialog1.ValidateNames          = true;
                this.openFileDialog1.ShowHelp               = false;
                this.openFileDialog1.ShowReadOnly           = false;

                // Cancel leaves the current menu untouched; the actual load, baseline and refresh
                // all happen in LoadMenuFile.
                if (this.openFileDialog1.ShowDialog() == DialogResult.Cancel) return;

                LoadMenuFile(openFileDialog1.FileName);
            }
            catch(Exception ex)
            {
                MessageBox.Show(ex.Message);
            }
            
            return;
        }
        #endregion
        
        //=======================================================================================
        //| FileSave
        //=======================================================================================
        #region FileSave
        //---------------------------------------------------------------------------------------
		// FileSave
		//---------------------------------------------------------------------------------------
		internal override void FileSave()
		{
            try
            {
                // An unsaved menu has no path yet, so Save turns into Save As. The path is added
                // to the recent list before SaveMenuFile runs, and SaveMenuFile handles its own
                // errors, so the entry is added even if writing fails.
                if (DocPath == "") { FileSaveAs(); return; }
                this.App.Editor.ToolbarPanel.AddToRecentlyOpened(DocPath);
                SaveMenuFile(DocPath);
            }
            catch(Exception ex)
            {
                MessageBox.Show(ex.Message);
            }
            
            return;
        }

        //---------------------------------------------------------------------------------------
		// FileSaveAs
		//---------------------------------------------------------------------------------------
		internal override void FileSaveAs()
		{
            try
            {
                string initialpath = "";
                string initialfile = "";
                // The dialog is seeded the same way as in FileOpen: the root folder for a new
                // menu, the current file otherwise.
                if (DocPath == "")
                {
                    initialpath = App.RootFolderPath;
                    initialfile = "";
                }
                else 
                {
                    initialpath = DocPath.Trim();
                    initialfile = System.IO.Path.GetFileName(DocPath);
                }
                initialpath = initialpath.Replace("/", "\\");
                
                this.saveFileDialog1.Title                  = "Save Menu Xml File As...";
                this.saveFileDialog1.Filter                 = "Menu Files (*.xml)|*.xml|All Files (*.*)|*.*";
                this.saveFileDialog1.FilterIndex            = 0;
                this.saveFileDialog1.InitialDirectory       = initialpath;
                this.saveFileDialog1.FileName               = initialfile;
                if (this.saveFileDialog1.ShowDialog() == DialogResult.Cancel) return;

                // As in FileSave, the file goes on the recent list before the write is attempted;
                // SaveMenuFile then records the new path as the document path.
                this.App.Editor.ToolbarPanel.AddToRecentlyOpened(saveFileDialog1.FileName);
                SaveMenuFile(saveFileDialog1.FileName);
            }
            catch(Exception ex)
            {
                MessageBox.Show(ex.Message);
            }
            
            return;
        }
        #endregion
        
        //=======================================================================================
        // MoveSelectedNode Method
        //=======================================================================================
        #region MoveSelectedNode
        //---------------------------------------------------------------------------------------
        // MoveSelectedNode
        //---------------------------------------------------------------------------------------
        internal void MoveSelectedNode(string direction)
        {
            try
            {
                // The move itself is done by MenuItemTreeNode; an unrecognised direction moves
                // nothing. Afterwards SynchUserPanel reloads the page for the moved node.
                MenuItemTreeNode tnode = this.treeView1.SelectedNode as MenuItemTreeNode;
                if (tnode == null) return;
                
                if (direction == "Up")    tnode.MoveUp();
                if (direction == "Down")  tnode.MoveDown();
                if (direction == "Right") tnode.MoveRight();
                if (direction == "Left")  tnode.MoveLeft();
                
                this.SynchUserPanel();
                
            }
            catch
            {
                
            }
            
            // Errors from the move are swallowed, and the editor tab is refreshed in every case.
            App.Editor.ToolbarPanel.UpdateCurrentTab();
        }
        
        //---------------------------------------------------------------------------------------
        // DeleteSelectedTreeNode
        //---------------------------------------------------------------------------------------
        internal void DeleteSelectedTreeNode()
        {
            try
            {
                MenuItemTreeNode sel_tnode = (MenuItemTreeNode)treeView1.SelectedNode;
                if (sel_tnode == null) return;
                // The root can never be deleted, whichever path calls this.
                if (sel_tnode.miType == "RootMenu") return;
                
                // The next sibling is captured before the removal and then selected, so the
                // selection moves down one place; when the removed node was the last sibling no
                // node is selected here.
                MenuItemTreeNode next_tnode = sel_tnode.NextNode as MenuItemTreeNode;
                sel_tnode.Remove();
                if (next_tnode != null) next_tnode.Select();
            }
            catch{}
            
            // After the delete the visible page is written back and the editor tab refreshed, even
            // when nothing was removed.
            this.SynchTreeView();
            App.Editor.ToolbarPanel.UpdateCurrentTab();
        }
        #endregion
        
        //=======================================================================================
        // Create New TreeNode Items
        //=======================================================================================
        #region CreateNew
        //---------------------------------------------------------------------------------------
        // CreateNewSeparator
        //---------------------------------------------------------------------------------------
        internal void CreateNewSeparator(string location)
        {
            try
            {
                MenuItemTreeNode sel_tnode = (MenuItemTreeNode)treeView1.SelectedNode;
                MenuItemTreeNode new_tnode = new MenuItemTreeNode();
                new_tnode.miType = "Separator";

                // Default placement when no location is given: inside a container (SubMenu or
                // RootMenu) the new node is appended as the last child; after a leaf (MenuItem or
                // Separator) it is inserted as the next sibling. With nothing selected, the first
                // member access on sel_tnode throws and the message is shown.
                if (location == "")
                {
                    if (sel_tnode.miType == "Separator") location = "InsertAfter";
                    if (sel_tnode.miType == "SubMenu")   location = "AppendChild";
                    if (sel_tnode.miType == "RootMenu")  location = "AppendChild";
                    if (sel_tnode.miType == "MenuItem")  location = "InsertAfter";
                }
                
                // Child placements expand the parent so the new node is visible; sibling
                // placements go through the node's InsertBefore and InsertAfter. The new node is
                // not selected, so the page keeps showing the old selection.
                if (location == "PrependChild")
                {
                    sel_tnode.Nodes.Insert(0, new_tnode);
                    sel_tnode.Expand();
                }
                if (location == "AppendChild")
                {
                    sel_tnode.Nodes.Add(new_tnode);
                    sel_tnode.Expand();
                }
                if (location == "InsertBefore") sel_tnode.InsertBefore(new_tnode);
                if (location == "InsertAfter")  sel_tnode.InsertAfter(new_tnode);
                
                
                // Writes the visible page back into the still-selected node before the editor tab
                // is refreshed.
                SynchTreeView();
            }
            catch(Exception ex)
            {
                MessageBox.Show(ex.Message);
            }
            
            App.Editor.ToolbarPanel.UpdateCurrentTab();
        }

        //---------------------------------------------------------------------------------------
        // CreateNewSubMenu
        //---------------------------------------------------------------------------------------
        internal void CreateNewSubMenu(string location)
        {
            try
            {
                // Same placement rules as CreateNewSeparator; the new submenu starts titled
                // "Untitled SubMenu" with no children.
                MenuItemTreeNode sel_tnode = (MenuItemTreeNode)treeView1.SelectedNode;
                MenuItemTreeNode new_tnode = new MenuItemTreeNode();
                
                new_tnode.miType = "SubMenu";
                new_tnode.Text = "Untitled SubMenu";
                
                if (location == "")
                {
                    if (sel_tnode.miType == "Separator") location = "InsertAfter";
                    if (sel_tnode.miType == "SubMenu")   location = "AppendChild";
                    if (sel_tnode.miType == "RootMenu")  location = "AppendChild";
                    if (sel_tnode.miType == "MenuItem")  location = "InsertAfter";
                }
                
                if (location == "PrependChild")
                {
                    sel_tnode.Nodes.Insert(0, new_tnode);
                    sel_tnode.Expand();
                }
                if (location == "AppendChild")
                {
                    sel_tnode.Nodes.Add(new_tnode);
                    sel_tnode.Expand();
                }
                if (location == "InsertBefore") sel_tnode.InsertBefore(new_tnode);
                if (location == "InsertAfter")  sel_tnode.InsertAfter(new_tnode);
                
                
                SynchTreeView();
            }
            catch(Exception ex)
            {
                MessageBox.Show(ex.Message);
            }
            
            App.Editor.ToolbarPanel.UpdateCurrentTab();
        }

        //---------------------------------------------------------------------------------------
        // CreateNewMenuItem
        //---------------------------------------------------------------------------------------
        internal void CreateNewMenuItem(string location)
        {
            try
            {
                bool FROM_COPY = false;
                
                // Location strings beginning with "Copy" mean duplicate the selection: "Copy"
                // alone gives default placement, and "CopyInsertAfter" has its first four
                // characters dropped to give "InsertAfter".
                if (location == "Copy")
                {
                    FROM_COPY = true;
                    location = "";
                }
                if (location.StartsWith("Copy"))
                {
                    FROM_COPY = true;
                    location = location.Substring(4);
                }

                MenuItemTreeNode sel_tnode = (MenuItemTreeNode)treeView1.SelectedNode;
                if (sel_tnode == null) return; 
                // The root can be the parent of a new item, but it cannot be duplicated.
                if (FROM_COPY && sel_tnode.miType == "RootMenu") return;
                
                
                MenuItemTreeNode new_tnode = new MenuItemTreeNode();
                if (FROM_COPY)
                {
                    // A duplicate copies every field of the selected node, including its type, so
                    // duplicating a submenu gives a submenu.
                    new_tnode.ImageIndex                = sel_tnode.ImageIndex;
                    new_tnode.SelectedImageIndex        = sel_tnode.SelectedImageIndex;
                    new_tnode.miType                    = sel_tnode.miType;
                    new_tnode.miUstnCommand             = sel_tnode.miUstnCommand;
                    new_tnode.miUstnImageCommand        = sel_tnode.miUstnImageCommand;
                    new_tnode.miUstnToolsettings        = sel_tnode.miUstnToolsettings;
                    new_tnode.miAcadCommand             = sel_tnode.miAcadCommand;
                    new_tnode.miAcadImageCommand        = sel_tnode.miAcadImageCommand;
                    new_tnode.miImageSource             = sel_tnode.miImageSource;
                    new_tnode.miImageName               = sel_tnode.miImageName;
                    new_tnode.miShortcut                = sel_tnode.miShortcut;
                    new_tnode.miTooltip                 = sel_tnode.miTooltip;
                    
                    // " (copy)" is added only once: "Open" becomes "Open (copy)", and "Open
                    // (copy)" stays as it is. A source with empty text gives the copy no text.
                    if (sel_tnode.Text.Length > 0) 
                    {
                        new_tnode.Text = sel_tnode.Text;
                        if (!new_tnode.Text.EndsWith(" (copy)")) new_tnode.Text += " (copy)";
                    }
                    
                    //--------------------------------
                    // Add Any Child Nodes
                    //--------------------------------
                    string xmlText = AssemblyHelper.GetEmbeddedResource("bradelio.ui.APP.Bradelio.Editor.Resources.MenuDocument.xml");
                    // Children are duplicated by a round trip through XML: BuildXmlChildNodes
                    // writes the source node's children under the template's Menu element, and
                    // BuildTreeChildNodes reads them into the new node as separate node objects.
                    XmlDocument tempXmlDoc = new XmlDocument();
                    tempXmlDoc.LoadXml(xmlText);

                    XmlNode tempRootXmlNode = tempXmlDoc.SelectSingleNode("/Menu");
                    this.BuildXmlChildNodes(tempRootXmlNode, sel_tnode);
                    
                    this.BuildTreeChildNodes(new_tnode, tempRootXmlNode);
                }
                else
                {
                    new_tnode.miType    = "MenuItem";
                    new_tnode.Text      = "Untitled";
                }
                
                
                
                // Default placement follows the selected node's type, so a duplicated MenuItem
                // lands right after the original, while a duplicated SubMenu is appended inside
                // the original submenu.
                if (location == "")
                {
                    if (sel_tnode.miType == "Separator") location = "InsertAfter";
                    if (sel_tnode.miType == "SubMenu")   location = "AppendChild";
                    if (sel_tnode.miType == "RootMenu")  location = "AppendChild";
                    if (sel_tnode.miType == "MenuItem")  location = "InsertAfter";
                }
                
                if (location == "PrependChild")
                {
                    sel_tnode.Nodes.Insert(0, new_tnode);
                    sel_tnode.Expand();
                }
                if (location == "AppendChild")
                {
                    sel_tnode.Nodes.Add(new_tnode);
                    sel_tnode.Expand();
                }
                if (location == "InsertBefore") sel_tnode.InsertBefore(new_tnode);
                if (location == "InsertAfter")  sel_tnode.InsertAfter(new_tnode);
                
                
                SynchTreeView();
            }
            catch(Exception ex)
            {
                MessageBox.Show(ex.Message);
            }
            
            App.Editor.ToolbarPanel.UpdateCurrentTab();
            return;
        }
        
        #endregion
        
        //=======================================================================================
        //| SaveMenuFile
        //=======================================================================================
        #region SaveMenuFile
        //---------------------------------------------------------------------------------------
        // SaveMenuFile
        //---------------------------------------------------------------------------------------
		internal void SaveMenuFile(string menufile_path)
        {
            try
            {
                // The file content is regenerated from the tree; nothing from the previously
                // loaded document is kept.
                XmlDocument moutdoc = new XmlDocument();
                this.BuildTreeViewXmlDocument(moutdoc);
                    
                // The baseline is taken from the same document once it is saved, so IsModified
                // reports false after a save and true after a failed one.
                moutdoc.Save(menufile_path);
                this.SavedTreeViewXml = moutdoc.OuterXml;
                this.Doc        = moutdoc;
                DocPath         = menufile_path;
                // The document root is derived from the new path and the images folder reloaded
                // from it, and DrawNode and the preview look up images with an empty source in
                // that folder.
                this.DocRootPath= this.App.GetUIRootPath(this.DocPath);
                this.App.Images.LoadImagesFolder(this.DocRootPath);
            }
            catch (Exception ex)
            {
                MessageBox.Show("Unable to save.\n\n" + ex.Message);
            }
            
            // The editor tab is refreshed whether or not the save succeeded.
            App.Editor.ToolbarPanel.UpdateCurrentTab();
            return;
        }//EOF SaveMenuFile

        //---------------------------------------------------------------------------------------
        // BuildTreeViewXmlDocument
        //---------------------------------------------------------------------------------------
        internal void BuildTreeViewXmlDocument(XmlDocument xmldoc)
        {
            // Loading the template replaces whatever xmldoc held, so callers can pass a fresh
            // document each time. An empty tree returns the bare template, with no root attributes
            // and no call to SignAndLockXmlDocument.
            if (xmldoc == null) return;

            //--------------------------------
            // Load Template Document
            //--------------------------------
            string xmlText = AssemblyHelper.GetEmbeddedResource("bradelio.ui.APP.Bradelio.Editor.Resources.MenuDocument.xml");
            xmldoc.LoadXml(xmlText);
            if (treeView1.Nodes.Count <= 0) return;

            //--------------------------------
            // Populate Template Document
            //--------------------------------
            MenuItemTreeNode roottn = (MenuItemTreeNode)treeView1.Nodes[0];
            // The root node's text and tooltip become the display and tooltip attributes of the
            // Menu element, which BuildTreeView reads back on load.
            XmlHelper.SetAttributeValue(xmldoc, "/Menu", "display", roottn.Text);
            XmlHelper.SetAttributeValue(xmldoc, "/Menu", "tooltip", roottn.miTooltip);
            
            XmlNode submenu_node = xmldoc.SelectSingleNode("/Menu");
            this.BuildXmlChildNodes(submenu_node, roottn);
            
            // Called last, after the whole menu has been written into the document. IsModified
            // compares the output of this same method, so this step is part of every comparison.
            App.Licensing.SignAndLockXmlDocument(xmldoc, "/Menu");
            
            return;
        }//EOF BuildTreeViewXmlDocument
        
        //---------------------------------------------------------------------------------------
        // BuildXmlChildNodes
        //---------------------------------------------------------------------------------------
        internal void BuildXmlChildNodes(XmlNode menu_xnode, MenuItemTreeNode menu_tnode)
        {
            // A node with no children adds nothing at all, not even an empty MenuItems element.
            if (menu_xnode == null) return;
            if (menu_tnode == null) return;
            if (menu_tnode.Nodes.Count <= 0) return;
            
            #region Create MenuItems Node
            //--------------------------------
            // Create MenuItems Node
            //--------------------------------
            XmlNode   menuitems_xnode = menu_xnode.SelectSingleNode("./MenuItems");
            // An existing MenuItems child is reused, so several calls on the same element append
            // to one list; if it cannot be created, the exception ends the whole build.
            if (menuitems_xnode == null)
            {
                menuitems_xnode = XmlHelper.CreateChildNode(menu_xnode, "MenuItems");
                if (menuitems_xnode == null)
                {
                    throw new Exception("Unable to create MenuItems child node.");
                }
            }
            #endregion
            
            // Children are written in tree order, so the file keeps the on-screen order.
            foreach (MenuItemTreeNode child_tnode in menu_tnode.Nodes)
            {
                this.BuildXmlNode(menuitems_xnode, child_tnode);
            }
            
            return;
        }//EOF BuildXmlChildNodes

        //---------------------------------------------------------------------------------------
        // BuildXmlNode
        //---------------------------------------------------------------------------------------
        internal void BuildXmlNode(XmlNode menu_xnode, MenuItemTreeNode menu_tnode)
        {
            if (menu_xnode == null) return;
            if (menu_tnode == null) return;

            // A separator is written as an empty Separator element and takes none of the node's
            // other fields.
            if (menu_tnode.miType == "Separator")
            {
                XmlHelper.CreateChildNode(menu_xnode, "Separator");
                return;
            }
            // RootMenu and unknown types are skipped without output; this is why copying the root
            // puts an empty clipboard document on the clipboard.
            if (menu_tnode.miType != "MenuItem" && menu_tnode.miType != "SubMenu") return;
            
            #region Create Node
            //--------------------------------
            // Create Node
            //--------------------------------
            XmlNode mynode = null;
            // MenuItem elements carry display, image source, image, shortcut and tooltip; SubMenu
            // elements carry only display and the two image attributes.
            if (menu_tnode.miType == "MenuItem")
            {
                mynode = XmlHelper.CreateChildNode(menu_xnode, "MenuItem");
                XmlHelper.AppendAttribute(mynode, "display",        menu_tnode.Text);
                XmlHelper.AppendAttribute(mynode, "image_source",   menu_tnode.miImageSource);
                XmlHelper.AppendAttribute(mynode, "image",          menu_tnode.miImageName);
                XmlHelper.AppendAttribute(mynode, "shortcut",       menu_tnode.miShortcut);
                XmlHelper.AppendAttribute(mynode, "tooltip",        menu_tnode.miTooltip);
            }
            if (menu_tnode.miType == "SubMenu")
            {
                mynode = XmlHelper.CreateChildNode(menu_xnode, "SubMenu");
                XmlHelper.AppendAttribute(mynode, "display",        menu_tnode.Text);
                XmlHelper.AppendAttribute(mynode, "image_source",   menu_tnode.miImageSource);
                XmlHelper.AppendAttribute(mynode, "image",          menu_tnode.miImageName);
            }
            #endregion
            
            //--------------------------------
            // Create Commands Node
            //--------------------------------
            XmlNode command_xnode = XmlHelper.CreateChildNode(mynode, "Commands");
            
            // Both node kinds get a Commands element holding an AcadCommand and a UstnCommand
            // child, with tool settings only on the Ustn one; BuildTreeNode reads the same paths
            // back.
            XmlNode acadcmd_xnode = XmlHelper.CreateChildNode(command_xnode, "AcadCommand");
                    XmlHelper.AppendAttribute(acadcmd_xnode, "command",         menu_tnode.miAcadCommand);
                    XmlHelper.AppendAttribute(acadcmd_xnode, "image_command",   menu_tnode.miAcadImageCommand);
                    
            XmlNode ustncmd_xnode = XmlHelper.CreateChildNode(command_xnode, "UstnCommand");
                    XmlHelper.AppendAttribute(ustncmd_xnode, "command",         menu_tnode.miUstnCommand);
                    XmlHelper.AppendAttribute(ustncmd_xnode, "image_command",   menu_tnode.miUstnImageCommand);
                    XmlHelper.AppendAttribute(ustncmd_xnode, "toolsettings",    menu_tnode.miUstnToolsettings);

            //--------------------------------
            // Build Child Nodes
            //--------------------------------
            if (menu_tnode.miType != "SubMenu") return;
            // Only submenus recurse, so children held under a MenuItem node are not written to the
            // file.
            BuildXmlChildNodes(mynode, menu_tnode);

            return;
        }//EOF BuildXmlNode
        
        #endregion
        
        //=======================================================================================
        //| LoadMenu/LoadMenuFile Related
        //=======================================================================================
        #region LoadMenu/LoadMenuFile Related
        //---------------------------------------------------------------------------------------
        // LoadMenu
        //---------------------------------------------------------------------------------------
		internal void LoadMenu(string menufile_path)
		{
            // An empty path starts a new, untitled menu instead of trying to read a file.
            if (menufile_path == "")
            {
                FileNew();
                return;
            }
            
            LoadMenuFile(menufile_path);
            
        }//EOF LoadMenu

        //---------------------------------------------------------------------------------------
        // LoadMenuFile
        //---------------------------------------------------------------------------------------
        internal void LoadMenuFile(string menufile_path)
        {
            try
            {
                // The missing-file and not-a-menu returns leave the method early, so the baseline
                // below is not retaken and the editor tab is not refreshed on those paths.
                if (!File.Exists(menufile_path))
                {
                    MessageBox.Show("File doesn't exist: " + menufile_path);
                    return;
                }
                
                this.Doc = new XmlDocument();
                // Loading with no resolver means the menu file's DTDs and external entities are
                // not fetched.
                this.Doc.XmlResolver = null;
                this.Doc.Load(menufile_path);
                
                if (this.Doc.SelectSingleNode("/Menu") == null) 
                {
                    MessageBox.Show("Not a Menu file: \n\n" + menufile_path, "Bradelio UI");
                    return;
                }
                
                this.DocPath = menufile_path;
                this.DocRootPath = this.App.GetUIRootPath(this.DocPath);
                this.App.Images.LoadImagesFolder(this.DocRootPath);
                // Path, root folder and images are set before the tree is built, so image lookups
                // during the first draw use the new document's folder.
                this.BuildTreeView();
            }
            catch (Exception ex)
            {
                // On a read error the document and path are cleared, but the tree keeps whatever
                // it showed, and the baseline below is taken from that tree.
                this.Doc = null;
                this.DocPath = "";
                MessageBox.Show("Error trying to load menu document:\n\n" + menufile_path + "\n\n" + ex.Message);
            }

            // The baseline is regenerated from the tree, not taken from the file's text, so
            // formatting in the file does not make IsModified report true right after a load.
            XmlDocument tvdoc = new XmlDocument();
            this.BuildTreeViewXmlDocument(tvdoc);
            this.SavedTreeViewXml = tvdoc.OuterXml;
            
            App.Editor.ToolbarPanel.UpdateCurrentTab();
            return;
        }//EOF LoadMenuFile

        //---------------------------------------------------------------------------------------
        // BuildTreeView
        //---------------------------------------------------------------------------------------
        internal void BuildTreeView()
        {
            try
            {
                if (this.Doc == null) return;
                
                // A blank display attribute on Menu falls back to the file name without extension;
                // a file named Tools.xml with display="" gives a root titled "Tools".
                string tempPath = System.IO.Path.GetFileNameWithoutExtension(this.DocPath);
                string tempRoot = XmlHelper.GetAttributeValue(this.Doc, "/Menu", "display");
                if (tempRoot.Trim().Length <= 0) tempRoot = tempPath;
                
                treeView1.Nodes.Clear();
                
                MenuItemTreeNode roottn = new MenuItemTreeNode();
                roottn.Text                 = tempRoot;
                roottn.miType               = "RootMenu";
                roottn.ImageIndex           = 1;
                roottn.SelectedImageIndex   = 1;
                roottn.miTooltip            = XmlHelper.GetAttributeValue(this.Doc, "/Menu", "tooltip");
                treeView1.Nodes.Add(roottn);
                
                XmlNode submenu_node = this.Doc.SelectSingleNode("/Menu");
                // The root's children come from the MenuItems element under Menu; expanding the
                // root shows the first level straight away.
                this.BuildTreeChildNodes(roottn, submenu_node);
                roottn.Expand();
                
                treeView1.Focus();
                // Selecting the root raises AfterSelect, which loads the root page into tab 0.
                treeView1.SelectedNode = roottn;
            }
            catch(Exception ex)
            {
                MessageBox.Show(ex.Message + "\n\n" + ex.StackTrace);
            }
            
            return;
        }//EOF BuildTreeView

        //---------------------------------------------------------------------------------------
        // BuildTreeChildNodes
        //---------------------------------------------------------------------------------------
        internal void BuildTreeChildNodes(MenuItemTreeNode menu_tnode, XmlNode menu_xnode)
        {
            if (menu_xnode == null) return;
            if (menu_tnode == null) return;
            
            // Only the MenuItems child is read; a node without one gets no children.
            XmlNode menuitems_xnode = menu_xnode.SelectSingleNode("./MenuItems");
            if (menuitems_xnode == null) return;

            foreach (XmlNode child_xnode in menuitems_xnode.ChildNodes)
            {
                MenuItemTreeNode child_tnode = new MenuItemTreeNode();
                this.BuildTreeNode(child_tnode, child_xnode);
                // Elements BuildTreeNode does not recognise, along with comments and text nodes,
                // come back with an empty miType and are left out.
                if (child_tnode.miType != "") menu_tnode.Nodes.Add(child_tnode);
            }
            
            return;
        }//EOF BuildTreeChildNodes

        //---------------------------------------------------------------------------------------
        // BuildTreeNode
        //---------------------------------------------------------------------------------------
        internal void BuildTreeNode(MenuItemTreeNode menu_tnode, XmlNode menu_xnode)
        {
            if (menu_xnode == null) return;
            if (menu_tnode == null) return; 
            
            // The type is cleared first so that anything other than Separator, MenuItem or SubMenu
            // comes back empty, the signal callers use to skip it.
            menu_tnode.miType = "";
            if (menu_xnode.Name == "Separator")
            {
                menu_tnode.miType = "Separator";
                return;
            }
            
            string xpath = "";
            // Attributes and commands are read before the element kind is checked, so a SubMenu
            // also picks up any shortcut or tooltip present in the file.
            menu_tnode.Text = XmlHelper.GetAttributeValue(menu_xnode, "display");
            menu_tnode.miImageSource = XmlHelper.GetAttributeValue(menu_xnode, "image_source");
            menu_tnode.miImageName = XmlHelper.GetAttributeValue(menu_xnode, "image");
            menu_tnode.miShortcut   = XmlHelper.GetAttributeValue(menu_xnode, "shortcut");
            menu_tnode.miTooltip = XmlHelper.GetAttributeValue(menu_xnode, "tooltip");
            
            xpath = "./Commands/UstnCommand";
            menu_tnode.miUstnCommand        = XmlHelper.GetAttributeValue(menu_xnode, xpath, "command");
            menu_tnode.miUstnImageCommand   = XmlHelper.GetAttributeValue(menu_xnode, xpath, "image_command");
            menu_tnode.miUstnToolsettings   = XmlHelper.GetAttributeValue(menu_xnode, xpath, "toolsettings");
            
            xpath = "./Commands/AcadCommand";
            menu_tnode.miAcadCommand        = XmlHelper.GetAttributeValue(menu_xnode, xpath, "command");
            menu_tnode.miAcadImageCommand   = XmlHelper.GetAttributeValue(menu_xnode, xpath, "image_command");
            

            if (menu_xnode.Name == "MenuItem")
            {
                menu_tnode.miType = "MenuItem";
                return;
            }
             
            if (menu_xnode.Name == "SubMenu")
            {
                menu_tnode.miType = "SubMenu";
                // Submenus recurse through BuildTreeChildNodes; the two methods call each other
                // down the whole menu.
                BuildTreeChildNodes(menu_tnode, menu_xnode);
                return;
            }
            
            return;
        }//EOF BuildTreeNode
        #endregion

        //=======================================================================================
        //| RefreshTreeView
        //=======================================================================================
        #region RefreshTreeView
        //---------------------------------------------------------------------------------------
        // RefreshTreeView
        //---------------------------------------------------------------------------------------
        internal void RefreshTreeView()
        {
            try
            {
                // Re-derives node types from the tree's shape, starting below the root; the root's
                // own type is not changed.
                if (this.treeView1.Nodes.Count > 0)
                {
                    MenuItemTreeNode tn = (MenuItemTreeNode)this.treeView1.Nodes[0];
                    if (tn != null)
                    {
                        RefreshTreeNode(tn);
                    }
                }
            }
            catch(Exception ex)
            {
                MessageBox.Show(ex.Message);
            }
            
            return;
        }//EOF RefreshTreeView
        
        //---------------------------------------------------------------------------------------
        // RefreshTreeNode
        //---------------------------------------------------------------------------------------
        internal void RefreshTreeNode(MenuItemTreeNode menu_tnode)
        {
            // A node with children becomes a SubMenu and is walked recursively; a childless node
            // with empty text becomes a Separator, and any other becomes a MenuItem. An empty
            // submenu titled "Tools" therefore becomes a MenuItem.
            foreach(MenuItemTreeNode tn in menu_tnode.Nodes)
            {
                if (tn.Nodes.Count > 0) 
                {
                    tn.miType = "SubMenu";
                    RefreshTreeNode(tn);
                    
                }
                else if (tn.Text == "")
                {
                    tn.miType = "Separator";
                }
                else
                {
                    tn.miType = "MenuItem";
                }
            }
            
            return;
        }//EOF RefreshTreeNode
        #endregion
        

		protected override bool ProcessCmdKey(ref Message m, Keys keyData)
        {
            bool handled = false;
            
            // Tab pressed while the toolbar has focus is taken here and moves focus to the menu
            // item's display text box; every other key goes to the base handling.
            if (keyData == Keys.Tab && this.bar1.Focused)
            {
                txtDisplay.Focus();
                return(true);
            }

            if (handled == true) return(true);
            
            return(base.ProcessCmdKey(ref m, keyData));
        }
        
        
    }//EOF MenuEditorPanel
    
    
}
