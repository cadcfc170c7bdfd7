/*
 * Loads a menu or button XML file into an owner-drawn tree and turns clicks and keys on its nodes
 * into key-ins sent to the host application. LoadTreeView checks the document root, stores the
 * document and calls BuildTreeView. BuildTreeView sets the display name and tooltip and, for menus
 * only, fills the tree through the recursive BuildTreeNode. Painting records each node's
 * NodeTextX, and the mouse handlers read it to find a 20-pixel image zone left of the text.
 * App.IsMicroStation chooses between a node's Ustn and Acad fields, and the parent form receives
 * status text and navigation requests.
 */
#region Using directives

using System;
using System.Xml;
using System.IO;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using BRIVABEX.Helpers;

#endregion Using directives

namespace APP.Bradelio.TreeViews
{
    /// <summary>
    /// Wraps treeView1 in a padded panel; App and TreeViewParentForm are set once in the
    /// constructor and every handler below depends on them.
    /// </summary>
    internal class TreeViewControl : System.Windows.Forms.UserControl
    {
        /// <summary>
        /// Name of the loaded document: the root's display attribute after config expansion, or the
        /// file name without extension when that attribute is blank. It is also the key passed to
        /// UpdateClickCount.
        /// </summary>
        internal string TreeViewDisplay = "";
        /// <summary>
        /// Root tooltip after config expansion; stays empty when the attribute is blank.
        /// </summary>
        internal string TreeViewTooltip = "";
        /// <summary>
        /// Path of the last document that passed the root check; LoadTreeView clears it before each
        /// load.
        /// </summary>
        internal string DocPath = "";
        /// <summary>
        /// IsMenu and IsButton are both cleared at the start of a load, and at most one is set
        /// afterwards; only IsMenu causes nodes to be built.
        /// </summary>
        internal bool IsMenu;
        internal bool IsButton;
        /// <summary>
        /// Doc and DocRootNode are assigned together, only after the root element has been
        /// validated.
        /// </summary>
        internal XmlDocument Doc;
        internal XmlNode DocRootNode;

        private APP.Application App;
        private TreeViewForm TreeViewParentForm;

        internal TreeViewControl(APP.Application app, TreeViewForm parent_form)
        {
            // The fields are assigned before InitializeComponent, which wires the handlers that
            // use App and TreeViewParentForm.
            App = app;
            TreeViewParentForm = parent_form;
            InitializeComponent();
        }

        private void treeView1_DrawNode(object sender, DrawTreeNodeEventArgs e)
        {
            try
            {
                // Default text drawing stays on for ordinary rows; only the selected and separator
                // branches below switch it off because they paint the row themselves.
                e.DrawDefault = true;

                TreeViewNode tnode = e.Node as TreeViewNode;
                // Nodes that are not TreeViewNode get only the default drawing.
                if (tnode == null)
                {
                    return;
                }

                Rectangle rc_node1 = new Rectangle();
                rc_node1.X = e.Bounds.Left;
                rc_node1.Y = e.Bounds.Top;
                // A fixed 1000-pixel width lets the selection fill and the separator line run past
                // the text, whatever its length.
                rc_node1.Width = 1000;
                rc_node1.Height = e.Bounds.Height;

                // Saved for MouseDown and MouseMove, which treat the 20 pixels left of this x as
                // the image hotspot.
                tnode.NodeTextX = e.Bounds.Left;

                Rectangle rc_node2 = new Rectangle();
                rc_node2.X = rc_node1.X;
                rc_node2.Y = e.Bounds.Top;
                // rc_node2 is one pixel narrower and shorter than rc_node1, so the rectangle
                // outlines drawn on it stay inside the filled row.
                rc_node2.Width = rc_node1.Width - 1;
                rc_node2.Height = e.Bounds.Height - 1;

                Rectangle rc_node3 = new Rectangle();
                // The selected text is drawn one pixel right of the node bounds.
                rc_node3.X = e.Bounds.Left + 1;
                rc_node3.Y = e.Bounds.Top;
                rc_node3.Width = rc_node2.Width;
                rc_node3.Height = e.Bounds.Height;

                Image img = null;

                // Placement used for a named image: 16x16, drawn 18 pixels left of the text.
                // Example: text at x=40 gives an image spanning x=22 to 37.
                int offsetx = -18;
                int offsety = 0;
                int sizex = 16;
                int sizey = 16;

                try
                {
                    // miImageSource picks the image list: empty means Images_Folder, the two
                    // bracketed names pick the matching list, and any other source leaves img
                    // null. A failed lookup is caught and also gives null.
                    if (tnode.miImageName != "")
                    {
                        if (tnode.miImageSource == "")
                        {
                            img = App.Images.Images_Folder.Images[tnode.miImageName];
                        }
                        if (tnode.miImageSource == "[Bradelio_Images_01]")
                        {
                            img = App.Images.Bradelio_Images_01.Images[tnode.miImageName];
                        }
                        if (tnode.miImageSource == "[Bradelio_Images_02]")
                        {
                            img = App.Images.Bradelio_Images_02.Images[tnode.miImageName];
                        }
                    }
                }
                catch
                {
                    img = null;
                }

                try
                {
                    // Without a named image, the first default image is drawn smaller (11x13, at
                    // x-16 and y+2), and only when the node has an image command for the current
                    // host. Example: text at x=40 gives x=24 to 34.
                    if (img == null)
                    {
                        offsetx = -16;
                        offsety = 2;
                        sizex = 11;
                        sizey = 13;

                        if (App.IsMicroStation)
                        {
                            if (tnode.miUstnImageCommand.Length > 0)
                            {
                                img = App.Images.Default_Images.Images[0];
                            }
                        }
                        else
                        {
                            if (tnode.miAcadImageCommand.Length > 0)
                            {
                                img = App.Images.Default_Images.Images[0];
                            }
                        }
                    }
                }
                catch
                {
                    img = null;
                }

                // Image drawing errors are ignored so the background, text and markers are still
                // painted.
                try
                {
                    if (img != null)
                    {
                        Rectangle rc_image = new Rectangle(rc_node2.X + offsetx, rc_node2.Y + offsety, sizex, sizey);
                        e.Graphics.DrawImage(img, rc_image);
                    }
                }
                catch
                {

                    // Nothing is good!

                }


                //----------------------------
                // Draw Background
                //----------------------------
                if ((e.State & TreeNodeStates.Selected) != 0)
                {
                    // A selected row is filled across its full width and its text is redrawn in
                    // black; DrawDefault is then turned off so the system does not paint over it.
                    // Separators get only the fill.
                    e.Graphics.FillRectangle(System.Drawing.Brushes.LightSteelBlue, rc_node1);

                    if (tnode.miType != "Separator")
                    {
                        Font font = tnode.NodeFont;
                        if (font == null)
                        {
                            // Falls back to the tree's font when the node has none of its own.
                            font = ((TreeView)sender).Font;
                        }
                        e.Graphics.DrawString(tnode.Text, font, System.Drawing.Brushes.Black, rc_node3);
                    }

                    e.DrawDefault = false;
                }

                // Draw the focus rectangle.
                if ((e.State & TreeNodeStates.Focused) != 0)
                {
                    // The dotted focus outline is drawn on any focused node, selected or not.
                    using (Pen focusPen = new Pen(Color.SteelBlue))
                    {
                        focusPen.DashStyle = System.Drawing.Drawing2D.DashStyle.Dot;
                        e.Graphics.DrawRectangle(focusPen, rc_node2);
                    }
                }

                // Draw the Separator
                if (tnode.miType == "Separator")
                {
                    // The separator line is vertical-centred in the row. Example: Top=20,
                    // Bottom=36 gives y=28, running from left+2 to left+996.
                    if (e.Bounds.Location.X > 0)
                    {
                        System.Drawing.Pen pen1 = new Pen(System.Drawing.Brushes.SteelBlue);
                        pen1.Width = 1;
                        Point pt1 = new Point(rc_node1.Left + 2, e.Bounds.Top + (e.Bounds.Bottom - e.Bounds.Top) / 2);
                        Point pt2 = new Point(rc_node1.Right - 4, pt1.Y);
                        e.Graphics.DrawLine(pen1, pt1, pt2);
                    }
                    // DrawDefault is turned off even when no line is drawn, so a separator never
                    // shows text.
                    e.DrawDefault = false;
                }

                // Draw The Red Square
                if (tnode.miType == "SubMenu" && tnode.Nodes.Count == 0)
                {
                    System.Drawing.Pen pen = new Pen(System.Drawing.Brushes.Red);
                    pen.Width = 1;
                    Rectangle rc = new Rectangle();
                    rc.X = rc_node2.X - 33;
                    rc.Y = rc_node2.Y + 4;
                    rc.Width = 8;
                    rc.Height = 8;
                    e.Graphics.DrawRectangle(pen, rc);
                }


                // Same host rule as the default-image fallback above; this local is separate from
                // the node's own UseImageCommand property.
                bool UseImageCommand = false;
                if (App.IsMicroStation)
                {
                    if (tnode.miUstnImageCommand.Length > 0)
                    {
                        UseImageCommand = true;
                    }
                }
                else
                {
                    if (tnode.miAcadImageCommand.Length > 0)
                    {
                        UseImageCommand = true;
                    }
                }

                // Draw the selection rectangle.
                if (UseImageCommand && treeView1.SelectedNode == tnode)
                {
                    using (Pen focusPen = new Pen(Color.SteelBlue))
                    {
                        focusPen.DashStyle = System.Drawing.Drawing2D.DashStyle.Dot;
                        focusPen.Width = 2;
                        Rectangle rc = new Rectangle();
                        rc.X = rc_node2.X - 17;
                        rc.Y = rc_node2.Y + 1;
                        rc.Width = 14;
                        rc.Height = 14;
                        e.Graphics.DrawRectangle(focusPen, rc);
                    }
                }
            }
            catch
            {
                // Any exception ends painting for this node without a message.
                return;
            }
        }

        /// <summary>
        /// A press in the image zone runs the node's image command and returns without selecting;
        /// any other press selects the node. The zone is strictly between NodeTextX-20 and
        /// NodeTextX. Example: with NodeTextX=40, x=21 to 39 counts.
        /// </summary>
        private void treeView1_MouseDown(object sender, MouseEventArgs e)
        {
            try
            {
                TreeViewNode tnode = treeView1.GetNodeAt(e.X, e.Y) as TreeViewNode;
                if (tnode == null)
                {
                    return;
                }

                // Separators cannot be selected or run by mouse.
                if (tnode.miType == "Separator")
                {
                    return;
                }


                if (App.IsMicroStation)
                {
                    if (tnode.miUstnImageCommand.Length > 0 && e.X > tnode.NodeTextX - 20 && e.X < tnode.NodeTextX)
                    {
                        App.SendAppKeyin(tnode.miUstnImageCommand);
                        return;
                    }
                }
                else
                {
                    if (tnode.miAcadImageCommand.Length > 0 && e.X > tnode.NodeTextX - 20 && e.X < tnode.NodeTextX)
                    {
                        App.SendAppKeyin(tnode.miAcadImageCommand);
                        return;
                    }
                }

                // Setting SelectedNode fires AfterSelect, which updates the parent form's status.
                treeView1.SelectedNode = tnode;
            }
            catch
            {

                // Nothing is good

            }
        }

        private void treeView1_MouseMove(object sender, MouseEventArgs e)
        {
            try
            {
                // The cursor is reset on every move, so it only stays a hand while the pointer is
                // inside an image zone.
                this.Cursor = Cursors.Default;
                TreeViewNode tnode = treeView1.GetNodeAt(e.X, e.Y) as TreeViewNode;
                if (tnode == null)
                {
                    return;
                }

                if (tnode.miType == "Separator")
                {
                    return;
                }

                if (App.IsMicroStation)
                {
                    // Uses the same zone and host rule as MouseDown, so the hand cursor appears
                    // exactly where a press would run the image command.
                    if (tnode.miUstnImageCommand.Length > 0 && e.X > tnode.NodeTextX - 20 && e.X < tnode.NodeTextX)
                    {
                        this.Cursor = Cursors.Hand;
                        return;
                    }
                }
                else
                {
                    if (tnode.miAcadImageCommand.Length > 0 && e.X > tnode.NodeTextX - 20 && e.X < tnode.NodeTextX)
                    {
                        this.Cursor = Cursors.Hand;
                        return;
                    }
                }
            }
            catch
            {

                // Nothing is good

            }
        }

        private void treeView1_DoubleClick(object sender, EventArgs e)
        {
            try
            {
                TreeViewNode tnode = treeView1.SelectedNode as TreeViewNode;
                if (tnode == null)
                {
                    return;
                }

                // The command runs only if the pointer is still over the selected node, so a
                // double-click on empty space or on another row does nothing.
                Point pt = treeView1.PointToClient(Control.MousePosition);
                if (treeView1.GetNodeAt(pt) != tnode)
                {
                    return;
                }

                // Only MenuItem nodes send a command; SubMenu and separator nodes do nothing here.
                if (tnode.miType == "MenuItem")
                {
                    string cmd = "";
                    if (App.IsMicroStation)
                    {
                        cmd = tnode.miUstnCommand;
                        // The flag must be exactly the string "True"; the command is then wrapped
                        // with a close-dialog key-in before it and a tool settings key-in after
                        // it, joined by semicolons.
                        if (tnode.miUstnToolsettings == "True")
                        {
                            cmd = "DMSG CLOSEDIALOG -79;" + cmd + ";DIALOG TOOLSETTINGS";
                        }
                    }
                    else
                    {
                        cmd = tnode.miAcadCommand;
                    }
                    App.SendAppKeyin(cmd);
                    // The use is counted under "MNU" with this document's display name.
                    App.UpdateClickCount("MNU", TreeViewDisplay);
                }
            }
            catch
            {
                // On any failure the host is asked to post "StartDefaultCommand".
                App.PostMessage("StartDefaultCommand");
            }
        }

        private void treeView1_AfterSelect(object sender, TreeViewEventArgs e)
        {
            try
            {
                // Status becomes the node's tooltip, or for a MenuItem without a tooltip its
                // command for the current host; otherwise it stays empty and clears the form's
                // status.
                string status = "";

                // A direct cast, so a node of another type throws and the catch below leaves the
                // status unchanged.
                TreeViewNode tnode = (TreeViewNode)e.Node;
                tnode.UseImageCommand = false;

                if (tnode.miTooltip.Length > 0)
                {
                    status = tnode.miTooltip;
                }
                else
                {
                    if (tnode.miType == "MenuItem")
                    {
                        if (App.IsMicroStation)
                        {
                            status = tnode.miUstnCommand;
                        }
                        else
                        {
                            status = tnode.miAcadCommand;
                        }
                    }
                }

                TreeViewParentForm.SetStatus(status);
            }
            catch
            {

                // Nothing is good

            }
        }


        /// <summary>
        /// Returns false on any failure: an unreadable file, malformed XML or an unexpected root.
        /// Because all document state is reset first, a failed load leaves no document stored.
        /// </summary>
        internal bool LoadTreeView(string filepath)
        {
            Doc = null;
            DocRootNode = null;
            DocPath = "";
            IsMenu = false;
            IsButton = false;

            try
            {
                XmlDocument doc = new XmlDocument();
                doc.Load(filepath);

                // The root must be a Menu or a Button element, and Menu is checked first.
                XmlNode doc_root = doc.SelectSingleNode("/Menu");
                if (doc_root != null)
                {
                    IsMenu = true;
                }
                else
                {
                    doc_root = doc.SelectSingleNode("/Button");
                    if (doc_root != null)
                    {
                        IsButton = true;
                    }
                    else
                    {
                        // Caught just below and turned into a false return.
                        throw new Exception("Invalid Document");
                    }
                }

                Doc = doc;
                DocPath = filepath;
                DocRootNode = doc_root;

                // BuildTreeView catches its own errors and shows them, so a failure there still
                // returns true.
                this.BuildTreeView();
            }
            catch
            {
                return false;
            }

            return true;
        }

        /// <summary>
        /// Rebuilds the tree from the stored document, so it can be called again to refresh. A
        /// button document gets its display name and tooltip but no nodes.
        /// </summary>
        internal void BuildTreeView()
        {
            try
            {
                // The tree is cleared first so a rebuild never duplicates nodes; with no document
                // it stays empty.
                treeView1.Nodes.Clear();
                if (Doc == null)
                {
                    return;
                }

                string fname = Path.GetFileNameWithoutExtension(DocPath);

                TreeViewDisplay = XmlHelper.GetAttributeValue(DocRootNode, "display").Trim();
                if (TreeViewDisplay.Length > 0)
                {
                    TreeViewDisplay = App.ExpandConfigExpression(TreeViewDisplay);
                }
                else
                {
                    // Example: a blank display attribute on "Tools.xml" gives "Tools".
                    TreeViewDisplay = fname;
                }

                TreeViewTooltip = XmlHelper.GetAttributeValue(DocRootNode, "tooltip").Trim();
                if (TreeViewTooltip.Length > 0)
                {
                    TreeViewTooltip = App.ExpandConfigExpression(TreeViewTooltip);
                }

                if (IsMenu)
                {
                    this.BuildTreeNode(null, DocRootNode);
                }

                // Focusing and then selecting the first node highlights it and, through
                // AfterSelect, posts its status.
                treeView1.Focus();

                if (treeView1.Nodes.Count > 0)
                {
                    treeView1.SelectedNode = treeView1.Nodes[0];
                }
            }
            catch (Exception ex)
            {
                // Errors are shown with their stack trace instead of being passed on.
                MessageBox.Show(ex.Message + "\n\n" + ex.StackTrace);
            }
        }

        /// <summary>
        /// Adds one node for each child of the MenuItems element under menu_xnode. menu_tnode set
        /// to null means the nodes go at the top level. Children named Separator, MenuItem or
        /// SubMenu are added; children with any other name are read but never added. Recursion
        /// depth follows the nesting of SubMenu elements.
        /// </summary>
        internal void BuildTreeNode(TreeViewNode menu_tnode, XmlNode menu_xnode)
        {
            if (menu_xnode == null)
            {
                return;
            }

            string XmlPath = "";

            // Create List of Menu Items
            XmlNode ndMenuItems = menu_xnode.SelectSingleNode("./MenuItems");
            if (ndMenuItems == null)
            {
                return;
            }

            foreach (XmlNode ndMenuItem in ndMenuItems.ChildNodes)
            {

                TreeViewNode tnode = new TreeViewNode();


                // A separator keeps no text or commands; only its type is set.
                if (ndMenuItem.Name == "Separator")

                {
                    tnode.miType = "Separator";
                    if (menu_tnode == null)
                    {
                        treeView1.Nodes.Add(tnode);
                    }
                    else
                    {
                        menu_tnode.Nodes.Add(tnode);
                    }
                }
                else
                {
                    tnode.Text = XmlHelper.GetAttributeValue(ndMenuItem, "display");
                    tnode.miImageSource = XmlHelper.GetAttributeValue(ndMenuItem, "image_source");
                    tnode.miImageName = XmlHelper.GetAttributeValue(ndMenuItem, "image");
                    tnode.miShortcut = XmlHelper.GetAttributeValue(ndMenuItem, "shortcut");
                    tnode.miTooltip = XmlHelper.GetAttributeValue(ndMenuItem, "tooltip");

                    // Both the Ustn and Acad commands are read whatever the host is; the choice is
                    // made when a node is used.
                    XmlPath = "./Commands/UstnCommand";
                    tnode.miUstnCommand = XmlHelper.GetAttributeValue(ndMenuItem, XmlPath, "command");
                    tnode.miUstnImageCommand = XmlHelper.GetAttributeValue(ndMenuItem, XmlPath, "image_command");
                    tnode.miUstnToolsettings = XmlHelper.GetAttributeValue(ndMenuItem, XmlPath, "toolsettings");

                    XmlPath = "./Commands/AcadCommand";
                    tnode.miAcadCommand = XmlHelper.GetAttributeValue(ndMenuItem, XmlPath, "command");
                    tnode.miAcadImageCommand = XmlHelper.GetAttributeValue(ndMenuItem, XmlPath, "image_command");

                    // Config expressions are expanded only for a non-empty display and tooltip.
                    if (tnode.Text.Length > 0)
                    {
                        tnode.Text = App.ExpandConfigExpression(tnode.Text);
                    }

                    if (tnode.miTooltip.Length > 0)
                    {
                        tnode.miTooltip = App.ExpandConfigExpression(tnode.miTooltip);
                    }

                    if (ndMenuItem.Name == "MenuItem")
                    {
                        tnode.miType = "MenuItem";
                        if (menu_tnode == null)
                        {
                            treeView1.Nodes.Add(tnode);
                        }
                        else
                        {
                            menu_tnode.Nodes.Add(tnode);
                        }
                    }
                    else if (ndMenuItem.Name == "SubMenu")
                    {
                        tnode.miType = "SubMenu";
                        if (menu_tnode == null)
                        {
                            treeView1.Nodes.Add(tnode);
                        }
                        else
                        {
                            menu_tnode.Nodes.Add(tnode);
                        }

                        // The recursion runs after the SubMenu node is added, so its children
                        // attach to a node that is already in the tree.
                        this.BuildTreeNode(tnode, ndMenuItem);
                    }
                }
            }
        }

        /// <summary>
        /// Tab and Shift+Tab always ask the parent form to move forward or back, and so do
        /// Shift+Right and Shift+Left. Right moves forward only from a selected leaf, and Left
        /// moves back only from a collapsed top-level node. Other arrow uses fall through to base
        /// so normal expand and collapse still work.
        /// </summary>
        protected override bool ProcessCmdKey(ref Message m, Keys key)
        {
            if (key == Keys.Tab)
            {
                TreeViewParentForm.TabNavigate(1);
                return true;
            }

            if (key == (Keys.Tab | Keys.Shift))
            {
                TreeViewParentForm.TabNavigate(-1);
                return true;
            }

            if (key == Keys.Right && treeView1.SelectedNode != null && treeView1.SelectedNode.Nodes.Count <= 0)
            {
                TreeViewParentForm.TabNavigate(1);
                return true;
            }

            if (key == (Keys.Right | Keys.Shift))
            {
                TreeViewParentForm.TabNavigate(1);
                return true;
            }

            if (key == Keys.Left && treeView1.SelectedNode != null && treeView1.SelectedNode.Parent == null && !treeView1.SelectedNode.IsExpanded)
            {
                TreeViewParentForm.TabNavigate(-1);
                return true;
            }

            if (key == (Keys.Left | Keys.Shift))
            {
                TreeViewParentForm.TabNavigate(-1);
                return true;
            }

            TreeViewNode tnode = treeView1.SelectedNode as TreeViewNode;

            // The pipe key runs the selected node's image command for the current host; without
            // one it falls through to the Return check and then to base.
            if (key == Keys.OemPipe)
            {
                try
                {
                    if (tnode != null)
                    {
                        if (App.IsMicroStation)
                        {
                            if (tnode.miUstnImageCommand.Length > 0)
                            {
                                App.SendAppKeyin(tnode.miUstnImageCommand);
                                return true;
                            }
                        }
                        else
                        {
                            if (tnode.miAcadImageCommand.Length > 0)
                            {
                                App.SendAppKeyin(tnode.miAcadImageCommand);
                                return true;
                            }
                        }
                    }
                }
                catch
                {

                    // Nothing is good

                }
            }


            if (key == Keys.Return)
            {
                try
                {
                    if (tnode != null)
                    {
                        // Return toggles a node that has children; a MenuItem leaf runs the same
                        // command and click count as a double-click, and other leaves fall through
                        // to base.
                        if (tnode.Nodes.Count > 0)
                        {
                            if (tnode.IsExpanded)
                            {
                                tnode.Collapse();
                            }
                            else
                            {
                                tnode.Expand();
                            }
                            return true;
                        }

                        if (tnode.miType == "MenuItem")
                        {
                            string cmd = "";
                            if (App.IsMicroStation)
                            {
                                cmd = tnode.miUstnCommand;
                                if (tnode.miUstnToolsettings == "True")
                                {
                                    cmd = "DMSG CLOSEDIALOG -79;" + cmd + ";DIALOG TOOLSETTINGS";
                                }
                            }
                            else
                            {
                                cmd = tnode.miAcadCommand;
                            }
                            App.SendAppKeyin(cmd);
                            App.UpdateClickCount("MNU", TreeViewDisplay);
                            return true;
                        }
                    }
                }
                catch
                {

                    // Nothing is good

                }
            }

            // Base Control
            return base.ProcessCmdKey(ref m, key);
        }

        protected override void Dispose(bool disposing)
        {
            // Disposes the designer container only during explicit disposal.
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Component Designer generated code
        /// <summary> 
        /// Required method for Designer support - do not modify 
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.panTreeView = new System.Windows.Forms.Panel();
            this.treeView1 = new System.Windows.Forms.TreeView();
            this.panTreeView.SuspendLayout();
            this.SuspendLayout();
            // 
            // panTreeView
            // 
            this.panTreeView.BackColor = System.Drawing.Color.White;
            this.panTreeView.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
            this.panTreeView.Controls.Add(this.treeView1);
            this.panTreeView.Dock = System.Windows.Forms.DockStyle.Fill;
            this.panTreeView.Location = new System.Drawing.Point(1, 1);
            this.panTreeView.Name = "panTreeView";
            this.panTreeView.Padding = new System.Windows.Forms.Padding(10);
            this.panTreeView.Size = new System.Drawing.Size(434, 379);
            this.panTreeView.TabIndex = 1;
            // 
            // treeView1
            // 
            this.treeView1.AllowDrop = true;
            this.treeView1.BorderStyle = System.Windows.Forms.BorderStyle.None;
            this.treeView1.Cursor = System.Windows.Forms.Cursors.Arrow;
            this.treeView1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.treeView1.DrawMode = System.Windows.Forms.TreeViewDrawMode.OwnerDrawText;
            this.treeView1.Font = new System.Drawing.Font("Tahoma", 9F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.treeView1.FullRowSelect = true;
            this.treeView1.HideSelection = false;
            this.treeView1.Location = new System.Drawing.Point(10, 10);
            this.treeView1.Name = "treeView1";
            this.treeView1.ShowNodeToolTips = true;
            this.treeView1.Size = new System.Drawing.Size(410, 355);
            this.treeView1.TabIndex = 2;
            this.treeView1.DrawNode += new System.Windows.Forms.DrawTreeNodeEventHandler(this.treeView1_DrawNode);
            this.treeView1.DoubleClick += new System.EventHandler(this.treeView1_DoubleClick);
            this.treeView1.AfterSelect += new System.Windows.Forms.TreeViewEventHandler(this.treeView1_AfterSelect);
            this.treeView1.MouseMove += new System.Windows.Forms.MouseEventHandler(this.treeView1_MouseMove);
            this.treeView1.MouseDown += new System.Windows.Forms.MouseEventHandler(this.treeView1_MouseDown);
            // 
            // TreeViewControl
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.BackColor = System.Drawing.Color.LightSteelBlue;
            this.Controls.Add(this.panTreeView);
            this.Name = "TreeViewControl";
            this.Padding = new System.Windows.Forms.Padding(1);
            this.Size = new System.Drawing.Size(436, 381);
            this.panTreeView.ResumeLayout(false);
            this.ResumeLayout(false);

        }
        #endregion Component Designer generated code


        /// <summary>
        /// Designer container for non-visual components, checked by Dispose.
        /// </summary>
        private System.ComponentModel.IContainer components = null;
        private System.Windows.Forms.Panel panTreeView;
        /// <summary>
        /// Owner-draws node text with full-row selection, and HideSelection is off so the selection
        /// stays visible when focus leaves.
        /// </summary>
        private System.Windows.Forms.TreeView treeView1;

    }
}
