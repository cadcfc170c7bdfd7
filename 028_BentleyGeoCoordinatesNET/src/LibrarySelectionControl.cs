/*
 * Shows coordinate system libraries in a tree whose nodes fill in on expansion, beside a property
 * pane, and lets the user pick a GCS, rearrange groups and members, and keep favorites. The
 * constructor builds the tree and pane in InitializeComponent, then walks the top-level file nodes
 * to select the initial GCS. Selection and double-click events pass the chosen GCS to the owning
 * selection panel. The context menu is refilled from the selected node's capability flags each
 * time it pops up, and each menu item acts on the tree's selected node. Drag and drop runs from
 * MouseDown and MouseMove through DragOver to DragDrop, and every change to the tree's structure
 * marks the owning file node as changed so WriteOrganizationFiles can save it.
 */
using Bentley.UI.Controls.WinForms;
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Runtime.InteropServices;
using System.Windows.Forms;

namespace Bentley.GeoCoordinatesNET
{
    public partial class LibrarySelectionControl : Panel
    {
        #region Data

        /// <summary>
        /// Tree whose top-level nodes are the file nodes; GetFavoritesNode and SetInitialSelection
        /// both read Nodes[0], so the tree is expected to have at least one top-level node.
        /// </summary>
        private TreeView m_treeView;
        /// <summary>
        /// Shows the properties of the selected GCS; NodeSelected sets its CoordSys, and
        /// EditPropertiesClickEvent gives it a fresh instance list after an edit.
        /// </summary>
        private GCSPropertyPane m_propertyPane;
        /// <summary>
        /// Built first in the constructor; it supplies the organization class for
        /// CreateFavoritesFile and WriteOrganizationFiles and the property instances for the pane.
        /// </summary>
        private GCSECObjectModel m_ecObjectModel;
        /// <summary>
        /// Copy of the constructor argument; the same string also goes to InitializeComponent.
        /// </summary>
        private string m_favoritesFileList;

        /// <summary>
        /// Handed to every group and member node this class creates, so new nodes carry the same
        /// context menu as existing ones.
        /// </summary>
        private ContextMenu m_contextMenu;
        /// <summary>
        /// Owning panel: it receives each selection through SetSelectedGCS and supplies the host
        /// forms shown modally by the group and property dialogs.
        /// </summary>
        private GCSSelectionPanel m_gcsSelectionPanel;
        /// <summary>
        /// Passed to every GroupTreeNode created here, including copies made by drag and drop.
        /// </summary>
        private GCSFilterDelegate m_gcsFilter;

        /// <summary>
        /// Menu items are created once in CreateMenuItems with their click handlers attached, and
        /// MenuPopupEvent re-adds the same objects each time, so handlers are never attached twice.
        /// </summary>
        private MenuItem m_createSubgroupMenuItem;
        private MenuItem m_deleteGroupMenuItem;
        private MenuItem m_cutMenuItem;
        private MenuItem m_copyMenuItem;
        private MenuItem m_pasteMenuItem;
        private MenuItem m_addToFavoritesMenuItem;
        private MenuItem m_deleteMemberMenuItem;
        private MenuItem m_deleteFromLibraryMenuItem;
        private MenuItem m_editMenuItem;
        private MenuItem m_editDatumsItem;
        private MenuItem m_editEllipsoidsItem;

        // For drag and drop

        private SelectionPanelTreeNode m_dragNode;
        /// <summary>
        /// Rectangle of the system drag size centered on the mouse-down point; Rectangle.Empty
        /// together with a null m_dragNode means no drag is pending.
        /// </summary>
        private Rectangle m_dragRectangle;

        /// <summary>
        /// Height in pixels of the bands at the tree's top and bottom that scroll it while
        /// dragging.
        /// </summary>
        private static int SCROLLREGION;
        /// <summary>
        /// These masks match the Shift (4), Ctrl (8) and Alt (32) bits that DragEventArgs.KeyState
        /// reports.
        /// </summary>
        private static int SHIFT_KEY;
        private static int CTRL_KEY;
        private static int ALT_KEY;

        /// <summary>
        /// Win32 vertical-scroll message; with SB_LINEUP or SB_LINEDOWN as wParam it scrolls the
        /// tree by one line.
        /// </summary>
        private const UInt32 WM_VSCROLL = 0x0115;
        private const Int32 SB_LINEUP = 0;
        private const Int32 SB_LINEDOWN = 1;

        /// <summary>
        /// Used only by DragOver, to scroll the tree while a node is dragged near its edges.
        /// </summary>
        [DllImport("user32.dll")]
        private static extern IntPtr SendMessage(IntPtr hWnd, UInt32 msg, IntPtr wParam, IntPtr lParam);

        #endregion

        #region Constructor

        /// <summary>
        /// Runs once before any instance exists, so the drag handlers always see these masks and
        /// the scroll band set.
        /// </summary>
        static LibrarySelectionControl()
        {
            ALT_KEY = 32;
            CTRL_KEY = 8;
            SHIFT_KEY = 4;
            SCROLLREGION = 20;
        }

        public LibrarySelectionControl
        (
        BaseGCS initialSelection,
        string favoritesFileList,
        ImageList imageList,
        Boolean createFavoritesIfNeeded,
        Boolean allowOrganizationModification,
        Boolean allowUserLibraryModification,
        GCSSelectionPanel selectionPanel,
        GCSFilterDelegate gcsFilter
        )
        {
            // Stays false unless construction finishes; if any step throws, the finally block
            // disposes the base panel and the exception still propagates. It calls base.Dispose
            // rather than the override, so DisposeNodes is not run on a tree that may not exist
            // yet.
            bool ownerShipTransfered = false;

            try
            {
                // Created before InitializeComponent, which hands it to the property pane.
                m_ecObjectModel = new GCSECObjectModel(false, false, false);
                m_favoritesFileList = favoritesFileList;
                m_gcsSelectionPanel = selectionPanel;
                m_gcsFilter = gcsFilter;

                // Must run before SetInitialSelection, which walks the nodes of the m_treeView
                // built here.
                InitializeComponent(favoritesFileList, imageList, createFavoritesIfNeeded, allowOrganizationModification, allowUserLibraryModification);
                SetInitialSelection(initialSelection);

                ownerShipTransfered = true;
            }
            finally
            {
                if (!ownerShipTransfered)
                {
                    base.Dispose(true);
                }
            }
        }

        #endregion

        #region Disposal

        /// <summary>
        /// Disposes only the top-level nodes that are GroupTreeNodes, through IDisposable; nodes of
        /// other types, and nodes deeper in the tree, are not touched here.
        /// </summary>
        private void DisposeNodes()
        //=====================
        {
            foreach (TreeNode m_treeNode in m_treeView.Nodes)
            {
                GroupTreeNode groupNode = m_treeNode as GroupTreeNode;
                if (null != groupNode)
                {
                    ((IDisposable)groupNode).Dispose();
                }
            }
        }

        /// <summary>
        /// When disposing, the nodes are released first and the finally block makes sure the base
        /// panel is disposed even if a node throws. From a finalizer (disposing false) the managed
        /// nodes are skipped and only the base is disposed.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                try
                {
                    DisposeNodes();
                }
                finally
                {
                    base.Dispose(true);
                }
            }
            else
            {
                base.Dispose(false);
            }
        }

        #endregion

        #region Event Handling

        /// <summary>
        /// Fills a node's children just before it expands, so group and uncategorized nodes only
        /// load their contents when first opened; other node types expand as they are.
        /// </summary>
        private void HandleBeforeExpandEvent(Object sender, TreeViewCancelEventArgs eventArgs)
        //====================================
        {
            TreeNode node = eventArgs.Node;

            GroupTreeNode groupNode = node as GroupTreeNode;
            if (null != groupNode)
            {
                groupNode.Populate();
            }
            else
            {
                UncategorizedTreeNode unNode = node as UncategorizedTreeNode;
                if (null != unNode)
                {
                    unNode.Populate();
                }
            }
        }

        /// <summary>
        /// For a member node the pane shows its GCS and the panel is told of it; for any other node
        /// the panel gets null, while the pane keeps whatever it showed last.
        /// </summary>
        private void NodeSelected(Object sender, TreeViewEventArgs eventArgs)
        //===================================
        {
            TreeNode node = eventArgs.Node;
            MemberTreeNode mem = node as MemberTreeNode;

            if (null != mem)
            {
                m_propertyPane.CoordSys = mem.GCS;
                m_gcsSelectionPanel.SetSelectedGCS(mem.GCS, this);
            }
            else
            {
                m_gcsSelectionPanel.SetSelectedGCS(null, this);
            }
        }

        /// <summary>
        /// Double-clicking a member selects its GCS and sets DialogResult.OK on the containing
        /// form, which closes that form when it is shown modally; other nodes clear the selection.
        /// </summary>
        private void NodeDoubleClicked(Object sender, TreeNodeMouseClickEventArgs eventArgs)
        //==========================================
        {
            TreeNode node = eventArgs.Node;
            MemberTreeNode mem = node as MemberTreeNode;

            if (null != mem)
            {
                m_gcsSelectionPanel.SetSelectedGCS(mem.GCS, this);
                Form owner = this.FindForm();
                if (null != owner)
                {
                    owner.DialogResult = DialogResult.OK;
                }
            }
            else
            {
                m_gcsSelectionPanel.SetSelectedGCS(null, this);
            }
        }

        /// <summary>
        /// A right click moves the selection to the clicked node, since the context menu and every
        /// menu handler act on SelectedNode rather than on the clicked node.
        /// </summary>
        private void NodeClicked(Object sender, TreeNodeMouseClickEventArgs eventArgs)
        //==========================
        {
            if (MouseButtons.Right == eventArgs.Button)
            {
                m_treeView.SelectedNode = eventArgs.Node;
            }
        }
        //=======================

        private Boolean InitialSelectionCallback(String keyName, MemberTreeNode memberNode, GroupTreeNode groupNode, Object userArg)
        //=======================
        {
            // TraverseMembers callback; returning true stops the walk. A member whose key matches
            // the initial GCS's name is scrolled into view and selected, and its GCS first takes
            // the vertical datum of the initial selection, so the GCS that NodeSelected reports
            // carries that datum. A matching group is populated and searched recursively with this
            // same callback.
            BaseGCS intialSelection = (BaseGCS)userArg;
            if (null != keyName && keyName.Equals(intialSelection.Name))
            {
                if (null == memberNode)
                {
                    if (null == groupNode)
                    {
                        return false;
                    }
                    else
                    {
                        // A group that contains matching member
                        groupNode.Populate();
                        return groupNode.TraverseMembers(InitialSelectionCallback, intialSelection, true);
                    }
                }
                else
                {
                    // GCS Member of a library
                    memberNode.EnsureVisible();
                    memberNode.GCS.VerticalDatum = intialSelection.VerticalDatum;
                    m_treeView.SelectedNode = memberNode;
                    return true;
                }
            }
            return false;
        }

        /// <summary>
        /// Nothing is searched when there is no initial selection or its Group string has no
        /// characters. The checks on Nodes[0] and its child enumerator only decide whether to
        /// search; the loop itself walks the top-level nodes. It traverses each FileTreeNode in
        /// turn and stops at the first file where the callback reports a match.
        /// </summary>
        private void SetInitialSelection(BaseGCS initialSelection)
        //============================
        {
            if (null != initialSelection)
            {
                String group = initialSelection.Group;
                if (0 != group.Length)
                {
                    TreeView treeView = m_treeView;
                    if (null != treeView)
                    {
                        TreeNode categorizedNode = treeView.Nodes[0];
                        if (null != categorizedNode)
                        {
                            if (null != categorizedNode.Nodes)
                            {
                                System.Collections.IEnumerator en = categorizedNode.Nodes.GetEnumerator();
                                if (null != en)
                                {
                                    foreach (TreeNode treeNode in m_treeView.Nodes)
                                    {
                                        FileTreeNode fileNode = treeNode as FileTreeNode;

                                        if (null == fileNode)
                                        {
                                            continue;
                                        }

                                        if (fileNode.TraverseMembers(InitialSelectionCallback, initialSelection, true))
                                        {
                                            break;
                                        }
                                    }
                                }
                            }
                        }
                    }
                }
            }
        }

        #endregion

        #region Favorites

        private Boolean CreateFavoritesFile(String favoriteFileName)
        //============================
        {
            // Builds an organization instance whose root struct is named with the localized
            // "Favorites" text; this is the only content written to the new file.
            Bentley.ECObjects.Instance.IECInstance organizationInstance = m_ecObjectModel.OrganizationClass.CreateInstance();
            (organizationInstance["Root"] as Bentley.ECObjects.Instance.IECStructValue)["Name"].StringValue = GeoCoordinateLocalization.GetLocalizedString("Favorites");

            // FileMode.Create replaces any existing file of that name. The writer is indented by
            // two and disposed by the using block. Any exception during opening or serializing is
            // swallowed and reported as a false return.
            try
            {
                using (Bentley.ECObjects.XML.ECInstanceXmlStreamWriter writer = new Bentley.ECObjects.XML.ECInstanceXmlStreamWriter(new System.IO.FileStream(favoriteFileName, System.IO.FileMode.Create), System.Text.Encoding.UTF8, true))
                {
                    writer.Unformatted = false;
                    writer.Indent = 2;
                    writer.Serialize(organizationInstance);
                }
            }
            catch (Exception)
            {
                return false;
            }

            return true;
        }

        #endregion

        #region ContextMenu

        /// <summary>
        /// Rebuilds the menu from the selected node's flags in a fixed order: Cut (only when the
        /// node can both be copied and deleted from its group), Copy, Paste, the delete-from-group
        /// item matching the node kind, delete from library, add to favorites, new subgroup, edit,
        /// then the datum and ellipsoid editors, which always appear together.
        /// </summary>
        private void MenuPopupEvent(Object sender, EventArgs eventArgs)
        //=======================
        {
            ContextMenu menu = sender as ContextMenu;
            if (null != menu)
            {
                TreeView treeView = m_treeView;
                if (null != treeView)
                {
                    SelectionPanelTreeNode node = treeView.SelectedNode as SelectionPanelTreeNode;
                    if (null != node)
                    {
                        Menu.MenuItemCollection items = menu.MenuItems;

                        // Cleared first so items from the previously selected node do not linger.
                        items.Clear();

                        if (node.CanCopyToClipboard)
                        {
                            if (node.CanDeleteFromGroup)
                            {
                                items.Add(m_cutMenuItem);
                            }

                            items.Add(m_copyMenuItem);
                        }

                        if (node.CanPasteFromClipboard)
                        {
                            items.Add(m_pasteMenuItem);
                        }

                        if (node.CanDeleteFromGroup)
                        {
                            if (node.IsGroupNode)
                            {
                                items.Add(m_deleteGroupMenuItem);
                            }
                            else
                            {
                                items.Add(m_deleteMemberMenuItem);
                            }
                        }

                        if (node.CanDeleteFromLibrary)
                        {
                            items.Add(m_deleteFromLibraryMenuItem);
                        }

                        if (node.CanAddToFavorites)
                        {
                            items.Add(m_addToFavoritesMenuItem);
                        }

                        if (node.CanCreateSubgroupOf)
                        {
                            items.Add(m_createSubgroupMenuItem);
                        }

                        if (node.CanEdit)
                        {
                            items.Add(m_editMenuItem);
                        }

                        if (node.CanEditDatums)
                        {
                            items.Add(m_editDatumsItem);
                            items.Add(m_editEllipsoidsItem);
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Removes the selected group from its parent. A group whose parent is not a
        /// SelectionPanelTreeNode is left in place. BeginUpdate and EndUpdate hold back redrawing
        /// during the change. Afterwards the file node's uncategorized node is reset and the file
        /// is marked as changed.
        /// </summary>
        private void DeleteGroupClickEvent(Object sender, EventArgs eventArgs)
        //=============================
        {
            TreeView treeView = m_treeView;

            if (null != treeView)
            {
                GroupTreeNode groupNode = treeView.SelectedNode as GroupTreeNode;
                if (null != groupNode)
                {
                    SelectionPanelTreeNode parentNode = groupNode.Parent as SelectionPanelTreeNode;

                    // remove the node
                    if (null != parentNode)
                    {
                        m_treeView.BeginUpdate();

                        groupNode.Remove();

                        // The file node is looked up through the parent, which is still attached
                        // after the group itself has been removed.
                        FileTreeNode fileNode = parentNode.FileNode;
                        if (null != fileNode)
                        {
                            fileNode.ResetUncategorizedNode();
                            fileNode.SetOrganizationChanged();
                        }

                        m_treeView.EndUpdate();
                    }
                }
            }
        }

        /// <summary>
        /// Only a group can receive a subgroup. The host supplies the group properties form, which
        /// is disposed by the using block; the contents object wraps it before it is shown. Only an
        /// OK result inserts a new group with the entered name and description and marks the file
        /// as changed.
        /// </summary>
        private void NewGroupClickEvent(Object sender, EventArgs eventArgs)
        //==========================
        {
            TreeView treeView = m_treeView;

            if (null != treeView)
            {
                GroupTreeNode parentNode = treeView.SelectedNode as GroupTreeNode;
                if (null != parentNode)
                {
                    using (Form groupPropertiesForm = m_gcsSelectionPanel.HostFormProvider.GetGroupPropertiesForm())
                    {
                        GroupPropertiesFormContents contents = new GroupPropertiesFormContents(groupPropertiesForm);

                        if (DialogResult.OK == m_gcsSelectionPanel.HostFormProvider.ShowModal(groupPropertiesForm))
                        {
                            parentNode.InsertGroupNode(new GroupTreeNode(contents.Name, contents.Description, m_contextMenu, m_gcsFilter));
                            this.SetOrganizationChanged(parentNode);
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Pasting works only onto a group node, which reads the current clipboard contents through
        /// DoPaste.
        /// </summary>
        private void PasteClickEvent(Object sender, EventArgs eventArgs)
        //========================
        {
            TreeView treeView = m_treeView;
            if (null != treeView)
            {
                GroupTreeNode node = treeView.SelectedNode as GroupTreeNode;
                if (null != node)
                {
                    node.DoPaste(Clipboard.GetDataObject());
                }
            }
        }

        /// <summary>
        /// The clipboard holds a MemberNodeInfo with the member's key name, not the tree node
        /// itself.
        /// </summary>
        private void CopyMemberClickEvent(Object sender, EventArgs eventArgs)
        //=============================
        {
            TreeView treeView = m_treeView;
            if (null != treeView)
            {
                MemberTreeNode node = treeView.SelectedNode as MemberTreeNode;
                if (null != node)
                {
                    Clipboard.SetDataObject(new DataObject(new MemberNodeInfo(node.KeyName)));
                }
            }
        }

        /// <summary>
        /// Puts the same MemberNodeInfo on the clipboard as Copy does, then removes the member from
        /// its group and marks the file changed; a member whose parent is not a group stays in the
        /// tree.
        /// </summary>
        private void CutMemberClickEvent(Object sender, EventArgs eventArgs)
        //============================
        {
            TreeView treeView = m_treeView;
            if (null != treeView)
            {
                MemberTreeNode node = treeView.SelectedNode as MemberTreeNode;
                if (null != node)
                {
                    Clipboard.SetDataObject(new DataObject(new MemberNodeInfo(node.KeyName)));

                    GroupTreeNode grpNode = node.Parent as GroupTreeNode;
                    if (null != grpNode)
                    {
                        node.Remove();
                        this.SetOrganizationChanged(grpNode);
                    }
                }
            }
        }

        /// <summary>
        /// Removes the member only from its group in the tree; the library entry is not touched
        /// here, unlike DeleteFromLibraryClickEvent.
        /// </summary>
        private void DeleteMemberClickEvent(Object sender, EventArgs eventArgs)
        //===============================
        {
            TreeView treeView = m_treeView;
            if (null != treeView)
            {
                MemberTreeNode node = treeView.SelectedNode as MemberTreeNode;
                if (null != node)
                {
                    GroupTreeNode grpNode = node.Parent as GroupTreeNode;
                    if (null != grpNode)
                    {
                        node.Remove();
                        this.SetOrganizationChanged(grpNode);
                    }
                }
            }
        }

        /// <summary>
        /// The tree node is removed only when the file node's DeleteGCS returns 0; any other result
        /// leaves the tree as it was.
        /// </summary>
        private void DeleteFromLibraryClickEvent(Object sender, EventArgs eventArgs)
        //====================================
        {
            TreeView treeView = m_treeView;
            if (null != treeView)
            {
                MemberTreeNode memberNode = treeView.SelectedNode as MemberTreeNode;
                if (null != memberNode)
                {
                    FileTreeNode fileNode = memberNode.FileNode;
                    if (null != fileNode)
                    {
                        if (0 == fileNode.DeleteGCS(memberNode))
                        {
                            GroupTreeNode grpNode = memberNode.Parent as GroupTreeNode;
                            if (null != grpNode)
                            {
                                memberNode.Remove();
                                this.SetOrganizationChanged(grpNode);
                            }
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Edits a new BaseGCS built from the member's name, so cancelling the dialog or failing
        /// validation leaves the member's GCS untouched. The member is updated only after an OK
        /// result, a passing Validate and a ReplaceInLibrary that returns 0.
        /// </summary>
        private void EditPropertiesClickEvent(Object sender, EventArgs eventArgs)
        //==============================
        {
            string[] messages = null;

            TreeView treeView = m_treeView;
            if (null != treeView)
            {
                MemberTreeNode memberNode = treeView.SelectedNode as MemberTreeNode;
                if (null != memberNode)
                {
                    FileTreeNode fileNode = memberNode.FileNode;
                    if (null != fileNode)
                    {
                        BaseGCS gcs = new BaseGCS(memberNode.GCS.Name);

                        // CanEdit is on only while the modal dialog is open and is turned off
                        // again whatever the dialog returns.
                        gcs.CanEdit = true;

                        using (Form editPropertiesForm = m_gcsSelectionPanel.HostFormProvider.GetEditPropertiesForm())
                        {
                            PropertiesFormContents contents = new PropertiesFormContents(editPropertiesForm, gcs, true, false, false);
                            DialogResult rtValue = m_gcsSelectionPanel.HostFormProvider.ShowModal(editPropertiesForm);
                            gcs.CanEdit = false;

                            if (DialogResult.OK == rtValue)
                            {
                                messages = null;

                                // The validation messages are received here but not shown; a
                                // failed validation simply discards the edit.
                                if (gcs.Validate(out messages))
                                {
                                    // The definition is completed before the GCS is written to the
                                    // library.
                                    gcs.DefinitionComplete();
                                    if (0 == fileNode.ReplaceInLibrary(memberNode, gcs))
                                    {
                                        // After a successful replace, the node takes the new GCS,
                                        // the pane is refilled with its properties, the panel is
                                        // told of it, and the node's label is refreshed with
                                        // SetName.
                                        memberNode.GCS = gcs;

                                        Bentley.ECObjects.Instance.ECInstanceListSet instances = new Bentley.ECObjects.Instance.ECInstanceListSet();
                                        instances.Add(m_ecObjectModel.GetCoordinateSystemProperties(memberNode.GCS));

                                        m_propertyPane.SetInstanceListSet(instances);
                                        m_gcsSelectionPanel.SetSelectedGCS(memberNode.GCS, this);
                                        memberNode.SetName();
                                    }
                                }
                            }
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Adds the selected member's GCS to favorites; other node types do nothing.
        /// </summary>
        private void AddToFavoritesClickEvent(Object sender, EventArgs eventArgs)
        //==============================
        {
            TreeView treeView = m_treeView;
            if (null != treeView)
            {
                MemberTreeNode memberNode = treeView.SelectedNode as MemberTreeNode;
                if (null != memberNode)
                {
                    this.AddGCSToFavorites(memberNode.GCS);
                }
            }
        }

        /// <summary>
        /// Does nothing when there is no favorites node. The favorites node is populated first so
        /// the duplicate check sees its stored members. Only its direct member children are
        /// compared by key name against the GCS name, and a match returns without change. Otherwise
        /// a new member built from the name is appended and the favorites file is marked as
        /// changed.
        /// </summary>
        internal void AddGCSToFavorites(BaseGCS gcsToAdd)
        //===============================
        {
            FileTreeNode node = this.GetFavoritesNode();
            if (null != node)
            {
                node.Populate();

                foreach (TreeNode treeNode in node.Nodes)
                {
                    MemberTreeNode memberNode = null;

                    memberNode = treeNode as MemberTreeNode;
                    if (null != memberNode
                        && null != memberNode.KeyName
                        && memberNode.KeyName.Equals(gcsToAdd.Name)
                       )
                    {
                        return;
                    }
                }

                MemberTreeNode addNode = new MemberTreeNode(new BaseGCS(gcsToAdd.Name), m_contextMenu);
                node.Nodes.Add(addNode);
                this.SetOrganizationChanged(node);
            }
        }

        //===================
        private void CreateMenuItems()
        {
            // Each item gets a localized label and the click handler that acts on the tree's
            // selected node.
            m_cutMenuItem = new MenuItem(GeoCoordinateLocalization.GetLocalizedString("Cut"));
            m_cutMenuItem.Click += new EventHandler(CutMemberClickEvent);

            m_copyMenuItem = new MenuItem(GeoCoordinateLocalization.GetLocalizedString("Copy"));
            m_copyMenuItem.Click += new EventHandler(CopyMemberClickEvent);

            m_pasteMenuItem = new MenuItem(GeoCoordinateLocalization.GetLocalizedString("Paste"));
            m_pasteMenuItem.Click += new EventHandler(PasteClickEvent);

            m_createSubgroupMenuItem = new MenuItem(GeoCoordinateLocalization.GetLocalizedString("NewGroup"));
            m_createSubgroupMenuItem.Click += new EventHandler(NewGroupClickEvent);

            m_deleteGroupMenuItem = new MenuItem(GeoCoordinateLocalization.GetLocalizedString("DeleteGroup"));
            m_deleteGroupMenuItem.Click += new EventHandler(DeleteGroupClickEvent);

            m_deleteMemberMenuItem = new MenuItem(GeoCoordinateLocalization.GetLocalizedString("DeleteMember"));
            m_deleteMemberMenuItem.Click += new EventHandler(DeleteMemberClickEvent);

            m_addToFavoritesMenuItem = new MenuItem(GeoCoordinateLocalization.GetLocalizedString("AddToFavorites"));
            m_addToFavoritesMenuItem.Click += new EventHandler(AddToFavoritesClickEvent);

            m_deleteFromLibraryMenuItem = new MenuItem(GeoCoordinateLocalization.GetLocalizedString("DeleteFromLibrary"));
            m_deleteFromLibraryMenuItem.Click += new EventHandler(DeleteFromLibraryClickEvent);

            m_editMenuItem = new MenuItem(GeoCoordinateLocalization.GetLocalizedString("EditProperties"));
            m_editMenuItem.Click += new EventHandler(EditPropertiesClickEvent);

            m_editDatumsItem = new MenuItem(GeoCoordinateLocalization.GetLocalizedString("EditDatums"));
            m_editDatumsItem.Click += new EventHandler(EditDatumsClickEvent);

            m_editEllipsoidsItem = new MenuItem(GeoCoordinateLocalization.GetLocalizedString("EditEllipsoids"));
            m_editEllipsoidsItem.Click += new EventHandler(EditEllipsoidsClickEvent);
        }

        #endregion

        #region Drag and drop

        /// <summary>
        /// The favorites node is Nodes[0], but only if it is a FileTreeNode that is not a library
        /// file; otherwise there is none and null is returned.
        /// </summary>
        private FileTreeNode GetFavoritesNode()
        //==========================
        {
            FileTreeNode favNode = m_treeView.Nodes[0] as FileTreeNode;

            if ((null != favNode) && (!favNode.IsLibraryFile))
            {
                return favNode;
            }

            return null;
        }

        /// <summary>
        /// Marks the file that owns the node as changed; a node with no file node is ignored.
        /// </summary>
        private void SetOrganizationChanged(SelectionPanelTreeNode node)
        //===========================
        {
            FileTreeNode fileNode = node.FileNode;
            if (null != fileNode)
            {
                fileNode.SetOrganizationChanged();
            }
        }

        /// <summary>
        /// Decides the drop effect while dragging and scrolls the tree near its edges.
        /// </summary>
        private void DragOver(Object sender, DragEventArgs eventArgs)
        //=================
        {
            Point pt;
            Int32 scrollOrient;

            // Starting from None means every rule below that sets no effect refuses the drop.
            eventArgs.Effect = DragDropEffects.None;

            pt = new Point(eventArgs.X, eventArgs.Y);
            // DragEventArgs reports screen coordinates, so they are converted to tree client
            // coordinates for the scroll test and GetNodeAt.
            pt = m_treeView.PointToClient(pt);

            // Scroll the Treeview
            scrollOrient = m_treeView.Top + SCROLLREGION;

            // Scrolls one line per DragOver event. With a tree Height of 400, a pointer at client
            // y 385 is past 400 - 20 = 380 and scrolls down.
            if (pt.Y < scrollOrient)
            {
                SendMessage(m_treeView.Handle, WM_VSCROLL, (IntPtr)SB_LINEUP, IntPtr.Zero);
            }
            else
            {
                scrollOrient = m_treeView.Height - SCROLLREGION;

                if (pt.Y > scrollOrient)
                {
                    SendMessage(m_treeView.Handle, WM_VSCROLL, (IntPtr)SB_LINEDOWN, IntPtr.Zero);
                }
            }

            Object data;
            SelectionPanelTreeNode dataNode = null;
            GroupTreeNode groupNode = null;
            MemberTreeNode memberNode = null;
            IDataObject iData;

            iData = eventArgs.Data;

            // Group data is checked before member data, and drags carrying neither kind of node
            // are refused.
            if (iData.GetDataPresent(typeof(GroupTreeNode)))
            {
                data = iData.GetData(typeof(GroupTreeNode));

                groupNode = data as GroupTreeNode;
                dataNode = groupNode;
            }
            else if (iData.GetDataPresent(typeof(MemberTreeNode)))
            {
                data = iData.GetData(typeof(MemberTreeNode));

                memberNode = data as MemberTreeNode;
                dataNode = memberNode;
            }

            if (null == dataNode)
            {
            }
            else
            {
                // The node under the pointer is the target; a member is replaced by its parent so
                // the drop goes into that member's group.
                SelectionPanelTreeNode targetNode = m_treeView.GetNodeAt(pt) as SelectionPanelTreeNode;

                if (null != targetNode)
                {
                    // If the target node is a member, move to its parent or we could get confused with MemberLinks
                    if (null != (targetNode as MemberTreeNode))
                    {
                        targetNode = targetNode.Parent as SelectionPanelTreeNode;
                    }

                    if (null != targetNode)
                    {
                        GroupTreeNode targetGroupNode = targetNode as GroupTreeNode;
                        if (null != targetGroupNode)
                        {
                            FileTreeNode targetFileNode = targetGroupNode.FileNode;
                            if (null == targetFileNode)
                            {
                            }
                            else
                            {
                                FileTreeNode dataFileNode = dataNode.FileNode;
                                if (null == dataFileNode)
                                {
                                }
                                else
                                {
                                    // A group drop is refused when the target file forbids
                                    // dragging from the source file, when a different parent
                                    // already contains the group, when the group is dropped on
                                    // itself, or when the target file cannot change its
                                    // organization. Under the same parent the source file must
                                    // allow changes; elsewhere both files must be the same. Then
                                    // Shift with Move allowed gives Move, Ctrl with Copy allowed
                                    // gives Copy (not under the same parent), otherwise Move if
                                    // allowed, else None.
                                    if (null != groupNode)
                                    {
                                        bool sameParent;

                                        sameParent = (groupNode.Parent == targetNode) ? true : false;

                                        if (targetFileNode.CantDragFrom(dataFileNode))
                                        {
                                        }
                                        else if (!sameParent && targetGroupNode.ContainsGroup(groupNode))
                                        {
                                        }
                                        else if (groupNode != targetGroupNode)
                                        {
                                            if (!targetFileNode.CanModifyOrganization)
                                            {
                                            }
                                            else if (sameParent ? dataFileNode.CanModifyOrganization : dataFileNode == targetFileNode)
                                            {
                                                if ((0 != (eventArgs.KeyState & SHIFT_KEY)) && (0 != ((Int32)eventArgs.AllowedEffect & (Int32)DragDropEffects.Move)))
                                                {
                                                    eventArgs.Effect = DragDropEffects.Move;
                                                }
                                                else if (!sameParent && (0 != (eventArgs.KeyState & CTRL_KEY)) && (0 != ((Int32)eventArgs.AllowedEffect & (Int32)DragDropEffects.Copy)))
                                                {
                                                    eventArgs.Effect = DragDropEffects.Copy;
                                                }
                                                else if (0 != ((Int32)eventArgs.AllowedEffect & (Int32)DragDropEffects.Move))
                                                {
                                                    eventArgs.Effect = DragDropEffects.Move;
                                                }
                                                else
                                                {
                                                    eventArgs.Effect = DragDropEffects.None;
                                                }
                                            }
                                            else if (!sameParent)
                                            {
                                                eventArgs.Effect = DragDropEffects.Copy;
                                            }
                                        }
                                    }
                                    else if (null != memberNode)
                                    {
                                        // Members follow the same rules as groups, except that a
                                        // different-parent drop is refused when the target group
                                        // already contains this GCS, and there is no separate
                                        // self-drop check.
                                        bool sameParent;

                                        sameParent = (memberNode.Parent == targetNode) ? true : false;

                                        if (targetFileNode.CantDragFrom(dataFileNode))
                                        {
                                        }
                                        else if (!sameParent && targetGroupNode.ContainsGCS(memberNode.GCS, false))
                                        {
                                        }
                                        else
                                        {
                                            if (!targetFileNode.CanModifyOrganization)
                                            {
                                            }
                                            else if (sameParent ? dataFileNode.CanModifyOrganization : dataFileNode == targetFileNode)
                                            {
                                                if ((0 != (eventArgs.KeyState & SHIFT_KEY)) && (0 != ((Int32)eventArgs.AllowedEffect & (Int32)DragDropEffects.Move)))
                                                {
                                                    eventArgs.Effect = DragDropEffects.Move;
                                                }
                                                else if (!sameParent && (0 != (eventArgs.KeyState & CTRL_KEY)) && (0 != ((Int32)eventArgs.AllowedEffect & (Int32)DragDropEffects.Copy)))
                                                {
                                                    eventArgs.Effect = DragDropEffects.Copy;
                                                }
                                                else if (0 != ((Int32)eventArgs.AllowedEffect & (Int32)DragDropEffects.Move))
                                                {
                                                    eventArgs.Effect = DragDropEffects.Move;
                                                }
                                                else
                                                {
                                                    eventArgs.Effect = DragDropEffects.None;
                                                }
                                            }
                                            else if (!sameParent)
                                            {
                                                eventArgs.Effect = DragDropEffects.Copy;
                                            }
                                        }
                                    }
                                }
                            }
                        }
                    }
                }
            }
        }
        //==================

        private void DragDrop(Object sender, DragEventArgs eventArgs)
        //================
        {
            // Applies the drop that DragOver chose: it reads that effect, resets the event's
            // Effect to None, and inserts a copy or the moved node into the target group.
            Point pt;
            TreeNode dataTreeNode = null;
            SelectionPanelTreeNode targetNode = null;
            SelectionPanelTreeNode lastTargetNode;
            GroupTreeNode groupNode;
            MemberTreeNode memberNode;
            Object data;
            DragDropEffects dropEffect;
            IDataObject iData;

            dropEffect = eventArgs.Effect;
            eventArgs.Effect = DragDropEffects.None;

            groupNode = null;
            memberNode = null;

            iData = eventArgs.Data;

            if (iData.GetDataPresent(typeof(GroupTreeNode)))
            {
                data = iData.GetData(typeof(GroupTreeNode));

                groupNode = data as GroupTreeNode;
                dataTreeNode = groupNode;
            }
            else if (iData.GetDataPresent(typeof(MemberTreeNode)))
            {
                data = iData.GetData(typeof(MemberTreeNode));

                memberNode = data as MemberTreeNode;
                dataTreeNode = memberNode;
            }

            if (null != dataTreeNode)
            {
                pt = new Point(eventArgs.X, eventArgs.Y);
                pt = m_treeView.PointToClient(pt);

                targetNode = m_treeView.GetNodeAt(pt) as SelectionPanelTreeNode;

                if (null != targetNode)
                {
                    // The node under the pointer is remembered as the insertion point: the new
                    // node goes before it in the target's children.
                    lastTargetNode = targetNode;

                    // If the target node is a member, use its parent as the target or we could get confused with MemberLinks.

                    if (null != (targetNode as MemberTreeNode))
                    {
                        targetNode = targetNode.Parent as SelectionPanelTreeNode;
                    }

                    // A group dropped on a sibling group is reordered in their parent, before that sibling; over a member, the member's group stays the target.

                    if (null != groupNode && lastTargetNode == targetNode && groupNode.Parent == lastTargetNode.Parent)
                    {
                        targetNode = targetNode.Parent as SelectionPanelTreeNode;
                    }

                    // Dropping a node onto itself does nothing, and so does a drop whose target
                    // ends up as something other than a group.
                    if (dataTreeNode != lastTargetNode && null != targetNode)
                    {
                        GroupTreeNode targetGroupNode = targetNode as GroupTreeNode;
                        if (null != targetGroupNode)
                        {
                            if (null != groupNode)
                            {
                                // A group that was not dropped onto a sibling group is inserted
                                // before the target's first member, so groups stay ahead of
                                // members; if there is no first member it is appended.
                                if (null == lastTargetNode as GroupTreeNode || dataTreeNode.Parent != lastTargetNode.Parent)
                                {
                                    lastTargetNode = targetGroupNode.FirstMemberNode;
                                }
                            }

                            TreeNode visibleNode = null;

                            m_treeView.BeginUpdate();

                            TreeNode newNode = null;

                            // Copy makes a new node: a group through the GroupTreeNode copy
                            // constructor, a member from a new BaseGCS built from its key name.
                            // With Alt held, the source stays selected.
                            if (DragDropEffects.Copy == dropEffect)
                            {
                                if (0 != (eventArgs.KeyState & ALT_KEY))
                                {
                                    visibleNode = dataTreeNode;
                                }

                                if (null != groupNode)
                                {
                                    newNode = new GroupTreeNode(groupNode, m_gcsFilter);
                                }
                                else if (null != memberNode)
                                {
                                    newNode = new MemberTreeNode(new BaseGCS(memberNode.KeyName), m_contextMenu);
                                }
                            }
                            else if (DragDropEffects.Move == dropEffect)
                            {
                                // Move takes the source out of its old parent, marks that file as
                                // changed and inserts the same node object. With Alt held, the
                                // node that followed the source gets the selection.
                                if (0 != (eventArgs.KeyState & ALT_KEY))
                                {
                                    visibleNode = dataTreeNode.NextVisibleNode;
                                }

                                // have to unselect or you don't get a visible change
                                m_treeView.SelectedNode = null;
                                SelectionPanelTreeNode parentNode = dataTreeNode.Parent as SelectionPanelTreeNode;

                                if (null != parentNode)
                                {
                                    parentNode.Nodes.Remove(dataTreeNode);
                                    this.SetOrganizationChanged(parentNode);
                                }

                                newNode = dataTreeNode;
                            }

                            if (null != newNode)
                            {
                                // The target is populated and expanded before the insertion index
                                // is looked up, so the index is computed against its loaded
                                // children.
                                targetGroupNode.Populate();

                                if (!targetNode.IsExpanded)
                                {
                                    targetNode.Expand();
                                }

                                TreeNodeCollection targetCollection = targetNode.Nodes;

                                if (null != lastTargetNode)
                                {
                                    Int32 index = targetCollection.IndexOf(lastTargetNode);

                                    // If the insertion point is not among the target's children
                                    // (IndexOf returns -1), the node is appended instead.
                                    if (-1 != index)
                                    {
                                        targetCollection.Insert(index, newNode);
                                    }
                                    else
                                    {
                                        targetCollection.Add(newNode);
                                    }
                                }
                                else
                                {
                                    targetCollection.Add(newNode);
                                }

                                // The target's file is marked as changed; for a move within one
                                // file this and the earlier call mark the same file.
                                this.SetOrganizationChanged(targetNode);

                                if (null != visibleNode)
                                {
                                    visibleNode.EnsureVisible();
                                    m_treeView.SelectedNode = visibleNode;
                                }
                                else
                                {
                                    // Expanded again in case population or insertion left it
                                    // collapsed, so the new node can be shown and selected.
                                    if (!targetNode.IsExpanded)
                                    {
                                        targetNode.Expand();
                                    }
                                    
                                    newNode.EnsureVisible();
                                    m_treeView.SelectedNode = newNode;
                                }
                            }

                            m_treeView.EndUpdate();
                        }
                    }
                }
            }
        }

        //==================
        private void MouseDown(Object sender, MouseEventArgs eventArgs)
        {
            // Records the node under the pointer and a rectangle of the system drag size centered
            // on it; with a DragSize of 4 x 4, a press at (100, 50) gives the rectangle at (98,
            // 48) sized 4 x 4. A press on empty space clears any pending drag.
            if (sender == m_treeView)
            {
                SelectionPanelTreeNode node = m_treeView.GetNodeAt(eventArgs.X, eventArgs.Y) as SelectionPanelTreeNode;

                if (null != node)
                {
                    Size dragSize;
                    Point point;
                    Int32 halfHeight, halfWidth;

                    m_dragNode = node;

                    dragSize = SystemInformation.DragSize;
                    halfHeight = dragSize.Height / 2;
                    halfWidth = dragSize.Width / 2;
                    point = new Point(eventArgs.X - halfWidth, eventArgs.Y - halfHeight);

                    Rectangle dragRectangle = new Rectangle(point, dragSize);

                    m_dragRectangle = dragRectangle;
                }
                else
                {
                    m_dragNode = null;
                    m_dragRectangle = Rectangle.Empty;
                }
            }
        }

        //==============
        private void MouseUp(Object sender, MouseEventArgs eventArgs)
        {
            // Releasing the button clears the pending drag, so a click without enough movement
            // never starts one.
            if (sender == m_treeView)
            {
                m_dragRectangle = Rectangle.Empty;
                m_dragNode = null;
            }
        }

        //==================
        private void MouseMove(Object sender, MouseEventArgs eventArgs)
        {
            // The drag begins only once the pointer leaves the drag rectangle. The node is
            // selected first, and is itself the drag data, which is why DragOver and DragDrop look
            // for GroupTreeNode and MemberTreeNode types. DoDragDrop offers every effect and
            // returns when the drag ends; DragOver narrows the effect.
            if (sender == m_treeView
                && null != m_dragNode
                && m_dragRectangle != Rectangle.Empty
                && !m_dragRectangle.Contains(eventArgs.X, eventArgs.Y)
               )
            {
                m_treeView.SelectedNode = m_dragNode;
                m_treeView.DoDragDrop(m_dragNode, DragDropEffects.All);
                m_dragNode = null;
                m_dragRectangle = Rectangle.Empty;
            }
        }

        #endregion

        #region InitializeComponent
        //==========================
        private void InitializeComponent
        (
        String favoritesFileList,
        ImageList imageList,
        Boolean createFavoritesIfNeeded,
        Boolean allowOrganizationModification,
        Boolean allowUserLibraryModification
        )
        {
            // HideSelection is off so the selected node stays highlighted while the property pane
            // has focus.
            m_treeView = new TreeView();
            m_treeView.HideSelection = false;
            m_treeView.ImageList = imageList;
            m_treeView.Dock = DockStyle.Fill;
            // The handlers are wired before the tree is filled and before Nodes[0] is selected
            // below, so that selection already runs NodeSelected.
            m_treeView.BeforeExpand += new TreeViewCancelEventHandler(this.HandleBeforeExpandEvent);
            m_treeView.AfterSelect += new TreeViewEventHandler(this.NodeSelected);
            m_treeView.NodeMouseDoubleClick += new TreeNodeMouseClickEventHandler(this.NodeDoubleClicked);
            m_treeView.NodeMouseClick += new TreeNodeMouseClickEventHandler(this.NodeClicked);
            m_treeView.AllowDrop = true;
            m_treeView.DragDrop += new DragEventHandler(this.DragDrop);
            m_treeView.DragOver += new DragEventHandler(this.DragOver);
            m_treeView.MouseDown += new MouseEventHandler(this.MouseDown);
            m_treeView.MouseUp += new MouseEventHandler(this.MouseUp);
            m_treeView.MouseMove += new MouseEventHandler(this.MouseMove);

            // Nodes[0] is read right after this, so the tree needs at least one top-level node
            // once it returns.
            this.ReadOrganizationFiles(favoritesFileList, createFavoritesIfNeeded, allowOrganizationModification, allowUserLibraryModification);

            m_treeView.SelectedNode = m_treeView.Nodes[0];
            m_treeView.Nodes[0].Expand();

            // The pane starts with no GCS and shares the same EC object model as the rest of this
            // control.
            m_propertyPane = new GCSPropertyPane(null, m_ecObjectModel, "GCSLibrary");
            m_propertyPane.LayoutPreset = Bentley.UI.Controls.WinForms.GroupPanel.GroupLayoutPreset.ThreeColumnShowEmptyStringListEditor;
            m_propertyPane.Dock = DockStyle.Fill;

            // The tree goes on the left and the pane on the right; neither side can shrink below
            // 150 pixels.
            SplitContainer splitContainer = new SplitContainer();
            splitContainer.Panel1.Controls.Add(m_treeView);
            splitContainer.Panel2.Controls.Add(m_propertyPane);
            splitContainer.Dock = DockStyle.Fill;
            splitContainer.Size = new Size(750, 500);
            splitContainer.Panel1MinSize = 150;
            splitContainer.Panel2MinSize = 150;

            // Layout is suspended while the split container is added and resumed once afterwards.
            this.SuspendLayout();

            this.Controls.Add(splitContainer);

            this.ResumeLayout();
        }

        //=====================
        public void WriteOrganizationFiles()
        {
            // Public entry point for saving: asks each top-level FileTreeNode to write its
            // organization file with the model's organization class, and skips nodes of any other
            // type.
            foreach (TreeNode genericFileNode in m_treeView.Nodes)
            {
                FileTreeNode fileNode = genericFileNode as FileTreeNode;
                if (null != fileNode)
                {
                    fileNode.WriteOrganizationFile(m_ecObjectModel.OrganizationClass);
                }
            }
        }
        #endregion
    }

}
