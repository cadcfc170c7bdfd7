/*
 * Builds the group nodes of a coordinate-system selection tree, and the node that lists library
 * systems not placed in any group. A GroupTreeNode takes its content from a GCSGroup, a
 * GCSMemberEnumerator or an ECObjects struct with Name, Description, Members and Groups
 * properties. Nodes get an empty placeholder child so the tree shows an expand button, and
 * Populate swaps it for member nodes the first time they are needed; m_membersExpanded makes that
 * loading happen once. TraverseMembers walks either the loaded child nodes or, before loading, the
 * source data itself, and the containment checks, paste rules, struct export in CreateGroupStruct
 * and UncategorizedTreeNode's exclusion list are all built on it. UncategorizedTreeNode fills
 * itself from a library, skipping every name already found under its parent group.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;

using ECO = Bentley.ECObjects;

namespace Bentley.GeoCoordinatesNET
{
    /// <summary>
    /// Tree node for one group of coordinate systems. Its members are loaded lazily from whichever
    /// source field is set, and Dispose recursively disposes nested group and member nodes.
    /// </summary>
    internal class GroupTreeNode : SelectionPanelTreeNode, IDisposable
    {
        // GroupTreeNode object can be created either from a GCSGroup (favorites or libraries) object 
        // or GCS structure (ISessionTechparameters).
        // In the former case (m_gcsGroup != null) we have a UTF8 name and description respectively from 
        // GCSGroup.Name and GCSGroup.Description while in the later (m_structValue != null) from 
        // the structure which may need to be internationalized. We keep the original name 
        // (m_name) for categorizing. Name (internationalized) and Description are used for display in node text
        public string m_name;
        /// <summary>
        /// When true, the name is looked up for a localized display string. Initialize clears this
        /// flag, so only a constructor that sets it after calling Initialize enables the lookup.
        /// </summary>
        public bool m_internationalizable;
        public string m_description;
        /// <summary>
        /// Set the first time a Populate variant runs. After that, TraverseMembers walks child
        /// nodes instead of the source data, and no Populate variant loads again.
        /// </summary>
        public bool m_membersExpanded;
        /// <summary>
        /// Struct source whose Members array holds KeyName entries and whose Groups array holds
        /// nested group structs.
        /// </summary>
        public ECO.Instance.IECStructValue m_structValue;
        public GCSGroup m_gcsGroup;
        /// <summary>
        /// Alternative member source. It is reset before each pass, since
        /// PopulateMemberEnumeratorNode and TraverseMembers iterate the same instance.
        /// </summary>
        public GCSMemberEnumerator m_memberEnumerator;
        /// <summary>
        /// Predicate applied to each candidate system while populating. Null accepts all, and a
        /// rejected system is disposed instead of becoming a node.
        /// </summary>
        public GCSFilterDelegate m_gcsFilter;

        /********************************************************************************************************************/
        /// <summary>
        /// Normal constructor
        /// </summary>
        internal GroupTreeNode(string name, string description, ContextMenu contextMenu, GCSFilterDelegate gcsFilter)
            : base(contextMenu)
            {
            // Initialize runs first because it resets every field to null or false; any assignment
            // made before it would be lost.
            Initialize(gcsFilter);
            m_name = name;
            m_description = description;
            string newText;

            // This is used by currnet MstnCells and build time generated "Bad node"
            // may want to skip the internationalization for build time generated groups
            if (m_internationalizable && (null != name))
                {
                // A localization that is found replaces m_name itself here, so Name, ContainsGroup
                // and CreateGroupStruct see the localized text. InitializeStructValue instead
                // keeps the original in m_name.
                string loName = GeoCoordinateLocalization.GetLocalizedStringNoSubst (m_name);
                if (null != loName)
                    m_name = loName;
                }

            // Text is "name - description" when both exist and the description is non-empty; for
            // example, Europe and Western give "Europe - Western". With a null name the
            // description alone is used. With both null the text becomes BADNODE, while a null
            // name with an empty description leaves the text empty.
            if ((null != m_name) && (null != m_description) && (description.Length > 0))
                newText = string.Format ("{0} - {1}", m_name, m_description);
            else if (null == m_name)
                newText = m_description;
            else
                newText = m_name;

            if (null == newText)
                newText = "BADNODE";

            this.Text = newText;
            }

        /********************************************************************************************************************/
        /// <summary>
        /// Constructor for "empty" subgroup node created from an existing group node.
        /// </summary>
        internal GroupTreeNode(GroupTreeNode sourceNode, GCSFilterDelegate gcsFilter)
            : base(sourceNode.ContextMenu)
            {
            // Copies the source's localization flag before InitializeStructValue runs, so the
            // struct's name is localized the same way. A struct source takes precedence over a
            // GCSGroup, only one of the two is copied, and the member enumerator is not copied.
            Initialize(gcsFilter);
            m_internationalizable = sourceNode.m_internationalizable;
            ECO.Instance.IECStructValue structValue = sourceNode.m_structValue;
            if (null != structValue)
                {
                InitializeStructValue(structValue);
                }
            else
                {
                GCSGroup gcsGroup = sourceNode.m_gcsGroup;
                if (null != gcsGroup)
                    m_gcsGroup = gcsGroup;
                }

            // Empty placeholder child that gives the node an expand button; Populate removes it
            // when the members are loaded.
            Nodes.Add(new TreeNode());
            }

        /********************************************************************************************************************/
        /// <summary>
        /// Constructor for groups computed from a member enumerator.
        /// </summary>
        internal GroupTreeNode(GCSMemberEnumerator memberEnumerator, string name, ContextMenu contextMenu, GCSFilterDelegate gcsFilter)
            : base(contextMenu)
            {
            Initialize(gcsFilter);
            m_name = name;
            // With no GCSGroup set, Populate dispatches to PopulateMemberEnumeratorNode for this
            // node.
            m_memberEnumerator = memberEnumerator;
            // No description or localization applies here; the given name is shown as is.
            this.Text = name;
            Nodes.Add(new TreeNode());      // "Add dummy node for the expand button (+/-)"
            }

        /********************************************************************************************************************/
        /// <summary>
        /// Constructor for groups created from a GCSGroup
        /// </summary>
        internal GroupTreeNode(GCSGroup gcsGroup, ContextMenu contextMenu, GCSFilterDelegate gcsFilter)
            : base(contextMenu)
            {
            Initialize(gcsFilter);
            m_gcsGroup = gcsGroup;
            m_name = gcsGroup.Name;
            m_description = gcsGroup.Description;
            // Same display rule as the other constructors, but without the BADNODE fallback.
            if (gcsGroup.Description.Length > 0)
                this.Text = string.Format ("{0} - {1}", gcsGroup.Name, gcsGroup.Description);
            else
                this.Text = gcsGroup.Name;
            Nodes.Add(new TreeNode());      // "Add dummy node for the expand button (+/-)"
            }
        
        /********************************************************************************************************************/
        /// <summary>
        /// Constructor for groups created from structures
        /// </summary>
        internal GroupTreeNode(ECO.Instance.IECStructValue structValue, ContextMenu contextMenu, GCSFilterDelegate gcsFilter, bool internationalizable)
            : base(contextMenu)
            {
            Initialize(gcsFilter);
            m_internationalizable = internationalizable;
            // No placeholder is added here. ExtractSubGroups adds one only when the struct has a
            // Groups array and the node ends up with no subgroup children.
            InitializeStructValue(structValue);
            }

        /// <summary>
        /// Bare node with only the filter set; name, source and children stay empty until a caller
        /// supplies them.
        /// </summary>
        internal GroupTreeNode(ContextMenu contextMenu, GCSFilterDelegate gcsFilter)
            : base(contextMenu)
            {
            Initialize(gcsFilter);
            }

        internal void Initialize(GCSFilterDelegate gcsFilter)
            {
            m_name = null;
            m_internationalizable = false;
            m_description = null;
            m_membersExpanded = false;
            m_structValue = null;
            m_gcsGroup = null;
            m_gcsFilter = gcsFilter;
            m_memberEnumerator = null;
            // InitializeImageKeys is virtual, so when it is called from a constructor a derived
            // override runs before the derived constructor body.
            InitializeImageKeys();
            }

        internal virtual void InitializeImageKeys()
            {
            // Group nodes use the same group image whether selected or not.
            this.ImageKey = GCSSelectionPanel.GroupImageKey;
            this.SelectedImageKey = GCSSelectionPanel.GroupImageKey;
            }

        /*-------------------------------------------------------------------------------+
        |  InitializeStructValue
        +-------------------------------------------------------------------------------*/
        internal void InitializeStructValue(ECO.Instance.IECStructValue structValue)
            {
            // Each ECObjects property is tested with IsNull before StringValue is read, so a null
            // Description or Name stays null here.
            string description = structValue["Description"].IsNull ? null : structValue["Description"].StringValue;
            string structName, newText;
            string originalName = structValue["Name"].IsNull ? null : structValue["Name"].StringValue;

            // The group name may be a localization key which is used for display in the GUI.
            structName = originalName;
            // This is used by currnet MstnCells and build time generated "Bad node", may want to skip the internationalization for those 
            if (m_internationalizable && (null != originalName))
                {
                // When a localized string is found, it is used for display only; m_name keeps
                // the original name, which CreateGroupStruct writes back as the group's Name.
                string loName = GeoCoordinateLocalization.GetLocalizedStringNoSubst (originalName);
                if (null != loName)
                    structName = loName;
                }

            // Same text rule as the normal constructor, applied to the possibly localized display
            // name while the description comes from the struct.
            if ((null != structName) && (null != description) && (description.Length > 0))
                newText = string.Format ("{0} - {1}", structName, description);
            else if (null == structName)
                newText = description;
            else
                newText = structName;

            if (null == newText)
                newText = "BADNODE";

            // Fields are stored only after the text is computed. m_name receives the original
            // unlocalized name, so a later CreateGroupStruct writes back the key rather than its
            // translation.
            this.m_structValue = structValue;
            this.m_name = originalName;
            this.m_description = description;
            this.Text = newText;
            }

        /********************************************************************************************************************/
        /// <summary>
        /// Dispose subordinate group and member nodes, setting gcsGroup to null.
        /// </summary>
        void DisposeMe()
            {
            // The group reference is only dropped; the group itself is not disposed here.
            if (null != m_gcsGroup)
                m_gcsGroup = null;

            // Dispose member and other subordinate group nodes
            foreach (TreeNode node in Nodes)
                {
                GroupTreeNode groupNode = null;
                MemberTreeNode memberNode = null;

                // Only GroupTreeNode and MemberTreeNode children are disposed, and placeholder
                // nodes are left alone. Nested groups recurse through their own DisposeMe.
                groupNode = node as GroupTreeNode;
                if (null != groupNode)
                    groupNode.Dispose();
                else
                    {
                    memberNode = node as MemberTreeNode;
                    if (null != memberNode)
                        memberNode.Dispose();
                    }
                }
            }

        /********************************************************************************************************************/
        #region Customization
        internal bool CanModifyFileNodeOrganization
            {
            get
                {
                // FileNode yields the owning file node; when there is none, nothing may be
                // modified and this returns false.
                FileTreeNode fileNode = FileNode;
                if (null == fileNode)
                    return false;

                return fileNode.CanModifyOrganization;
                }
            }

        internal bool CanModifyFileNodeLibrary
            {
            get
                {
                FileTreeNode fileNode = FileNode;
                if (null == fileNode)
                    return false;

                return fileNode.CanModifyLibrary;
                }
            }

        internal bool FileNodeIsFavorites
            {
            get
                {
                FileTreeNode fileNode = FileNode;
                if (null == fileNode)
                    return false;

                return fileNode.IsFavorites;
                }
            }

        /// <summary>
        /// Always true, which distinguishes group nodes from other SelectionPanelTreeNode kinds.
        /// </summary>
        internal override
        bool IsGroupNode
            {
            get
                {
                return true;
                }
            }
    
        internal override   
        bool CanDeleteFromGroup
            {
            get
                {
                FileTreeNode fileNode = FileNode;
                if (null == fileNode)
                    return false;

                // The file node itself can never be deleted; any other group follows the file's
                // organization permission.
                if (fileNode == this)
                    return false;

                return fileNode.CanModifyOrganization;
                }
            }

        internal override   
        bool CanCreateSubgroupOf
            {
            get
                {
                // Subgroups may be created wherever the owning file's organization may be
                // modified.
                return CanModifyFileNodeOrganization;
                }
            }

        internal override   
        bool CanPasteFromClipboard
            {
            get
                {
                // With neither the organization nor the library modifiable, the clipboard is not
                // read at all.
                if (!CanModifyFileNodeOrganization && !CanModifyFileNodeLibrary)
                    return false;

                MemberNodeInfo  aMemberNodeInfo = null;

                // See if there's any old member node dynamically type MemberNodeInfo in the clipboard
                IDataObject dataObject = Clipboard.GetDataObject();
                // Only data stored under the MemberNodeInfo type counts; any other clipboard
                // content gives false.
                if (null != dataObject && dataObject.GetDataPresent(typeof(MemberNodeInfo)))
                    aMemberNodeInfo = dataObject.GetData(typeof(MemberNodeInfo)) as MemberNodeInfo;

                if (null == aMemberNodeInfo)
                    return false;

                // We can paste into favorites and organization. Any member node can (and should) be pasted into an 
                // organization.  Members from libraries that are part of the current library can (and should) be pasted
                // into favorites.  Any GCS can be pasted into a library.  GCS not in a library can't be pasted into 
                // a favorites.  GCS can't be added to organization or favorites if they're already there.
                if (CanModifyFileNodeOrganization)
                    {
                    // Don't allow if already there in ANY group
                    if (ContainsGCS(aMemberNodeInfo.m_gcsKeyName, false))
                        return false;

                    // ContainsGCS is called with checkSubGroups false, so only this group's own
                    // members are compared. In a modifiable favorites file, a system not yet among
                    // them returns true; in another organization it must also be in the file's
                    // library. A system already in the group returns false at once, even if the
                    // library is modifiable.
                    if (FileNodeIsFavorites || FromSameLibrary(aMemberNodeInfo.m_gcsKeyName))
                        return true;
                    }

                // Reached when the organization is not modifiable, or when the system is neither
                // pasted into favorites nor in the same library. In either case a modifiable
                // library allows creating a new system.
                return CanModifyFileNodeLibrary; // not already there in library, create new GCS for GCS clipboard
                }
            }

        /*-------------------------------------------------------------------------------+
        |  DoPaste
        +-------------------------------------------------------------------------------*/
        internal bool DoPaste(IDataObject dataObject)
            {
            // Applies the same rules as CanPasteFromClipboard to the given data object, with one
            // difference: a system already in this group skips the organization branch and can
            // still be added as a new library system.
            MemberNodeInfo aMemberNodeInfo = null;

            // look for member node in clipboard
            if (null != dataObject && dataObject.GetDataPresent(typeof(MemberNodeInfo)))
                aMemberNodeInfo = dataObject.GetData(typeof(MemberNodeInfo)) as MemberNodeInfo;

            // Without a MemberNodeInfo there is nothing to paste, so the tree is left unchanged.
            if (null == aMemberNodeInfo)
                return false;

            // must exist, else we can't get here
            FileTreeNode fileNode = FileNode;
            if (null == fileNode)
                return false;
            
            BaseGCS gcs = null;
            if (CanModifyFileNodeOrganization && !ContainsGCS(aMemberNodeInfo.m_gcsKeyName, false)) // don't allow if already there in ANY group
                {
                if (FileNodeIsFavorites || FromSameLibrary(aMemberNodeInfo.m_gcsKeyName))
                    {
                    // Populate runs before a member node is added, so the placeholder is removed
                    // and the existing members are loaded first. The new node then lands after
                    // them, and the flag that is now set keeps a later Populate from reloading.
                    Populate();
                    // The organization entry refers to the existing system by its key name.
                    gcs = new BaseGCS(aMemberNodeInfo.m_gcsKeyName);
                    }
                }

            // This branch runs only when the organization branch made no system; then, when the
            // library can be modified, the system made by CreateNewGCS is the one added.
            if (null == gcs && CanModifyFileNodeLibrary)
                {
                Populate();
                // The file node creates a new system in its library from the copied key name.
                gcs = fileNode.CreateNewGCS(aMemberNodeInfo.m_gcsKeyName);
                }

            if (null != gcs)
                {
                // finish setting up new node and selecting it in tree view
                MemberTreeNode memberNode = new MemberTreeNode(gcs, ContextMenu);
                // The new node is appended at the end, after any subgroups and loaded members. The
                // file node is then flagged as changed, and the tree selects the node and scrolls
                // to it.
                Nodes.Add(memberNode);
                fileNode.SetOrganizationChanged();
                TreeView.SelectedNode = memberNode;
                memberNode.EnsureVisible();
                return true;
                }

            return false;
            }

        internal bool FromSameLibrary(string gcs)
            {
            FileTreeNode fileNode = FileNode;

            // must exist, else we can't get here
            if (null == fileNode)
                return false;

            // The membership test is delegated to the owning file node.
            return fileNode.GCSInLibrary(gcs);
            }
        #endregion

        internal string Name
            {
            get
                {
                // Prefers m_name and falls back to the GCSGroup's name. The fallback covers
                // subgroup copies made from a GCSGroup, whose m_name stays null.
                if (null != this.m_name)
                    return m_name;

                GCSGroup gcsGroup = this.m_gcsGroup;
                if (null != gcsGroup)
                    return gcsGroup.Name;
                return null;
                }
            }

        internal string Description
            {
            get
                {
                // Same fallback as Name: the stored description first, then the GCSGroup's,
                // otherwise null.
                if (null != this.m_description)
                    return m_description;

                GCSGroup gcsGroup = this.m_gcsGroup;
                if (null != gcsGroup)
                    return gcsGroup.Description;
                return null;
                }
            }

        /*-------------------------------------------------------------------------------+
        |  FirstMemberNode
        +-------------------------------------------------------------------------------*/
        internal MemberTreeNode FirstMemberNode
            {
            get {
                // Populate forces lazy loading so the search sees real member nodes. The first
                // MemberTreeNode in child order is returned, skipping any leading subgroup nodes,
                // or null when there is none.
                Populate();
                foreach (TreeNode node in Nodes)
                    {
                    MemberTreeNode memberNode = null;

                    memberNode = node as MemberTreeNode;
                    if (null != memberNode)
                        {
                        return memberNode;
                        }
                    }
                return null;
                }
            }

        /*-------------------------------------------------------------------------------+
        |  InsertGroupNode
        +-------------------------------------------------------------------------------*/
        internal void  InsertGroupNode(GroupTreeNode groupNode)
            {
            // Inserts the group before the first member node so subgroups stay above members. For
            // example, with children G1, G2, M1 the new group goes to index 2, and with no member
            // node it is appended. Returning right after Insert avoids continuing the foreach over
            // the changed collection.
            int i = 0;
            foreach (TreeNode node in Nodes)
                {
                MemberTreeNode memberNode = node as MemberTreeNode;
                if (null != memberNode)
                    {
                    Nodes.Insert(i, groupNode);
                    return;
                    }
                ++i;
                }
            Nodes.Add(groupNode);
            }   

        /*-------------------------------------------------------------------------------+
        |  PopulateGCSGroupNode
        +-------------------------------------------------------------------------------*/
        internal void PopulateGCSGroupNode()
            {
            // Runs once. The flag is set before any loading, so it stays set even when the first
            // child is already a member node and nothing is loaded.
            if (m_membersExpanded)
                return;
            m_membersExpanded = true;

            TreeNode node = FirstNode;
            if (null != node)
                {
                // Only a non-member first child, taken as the placeholder, triggers loading; a
                // node with no children loads nothing.
                if (null == node as MemberTreeNode)
                    {
                    Nodes.Remove(node);
                    // Iterates the GCSGroup, which yields BaseGCS objects. Each one either becomes
                    // a member node that holds it or is disposed if the filter rejects it.
                    foreach (BaseGCS aGCS in m_gcsGroup)
                        {
                        if (null != m_gcsFilter && !m_gcsFilter (aGCS))
                            aGCS.Dispose();
                        else
                            {
                            MemberTreeNode memberNode = new MemberTreeNode(aGCS, ContextMenu);
                            Nodes.Add(memberNode);
                            }
                        }
                    }
                }
            }

        /*-------------------------------------------------------------------------------+
        |  PopulateMemberEnumeratorNode
        +-------------------------------------------------------------------------------*/
        internal void PopulateMemberEnumeratorNode()
            {
            if (m_membersExpanded)
                return;
            m_membersExpanded = true;

            TreeNode node = FirstNode;
            if (null != node)
                {
                if (null == node as MemberTreeNode)
                    {
                    Nodes.Remove(node);
                    // Reset is needed because TraverseMembers may already have advanced this
                    // shared enumerator.
                    m_memberEnumerator.Reset();
                    // The MoveNext guard followed by a do-while loop visits each element once, the
                    // same as a plain while loop.
                    if (m_memberEnumerator.MoveNext())
                        {
                        do
                            {
                            BaseGCS aGCS = m_memberEnumerator.Current;
                            if (null != m_gcsFilter && !m_gcsFilter(aGCS))
                                aGCS.Dispose();
                            else
                                {
                                MemberTreeNode memberNode = new MemberTreeNode(aGCS, ContextMenu);
                                Nodes.Add(memberNode);
                                }
                            }
                        while (m_memberEnumerator.MoveNext());
                        }
                    }
                }
            }

        /*-------------------------------------------------------------------------------+
        |  PopulateStructGroupNode
        +-------------------------------------------------------------------------------*/
        internal void PopulateStructGroupNode()
            {
            if (m_membersExpanded)
                return;
            m_membersExpanded = true;

            TreeNode node = FirstNode;
            if (null != node)
                {
                // The placeholder is recognized here by its empty text rather than by its type,
                // because ExtractSubGroups may already have placed subgroup nodes first. Members
                // are then appended after those subgroups.
                if (0 == node.Text.Length)
                    Nodes.Remove(node);

                ECO.Instance.IECStructValue structValue = m_structValue;
                if (null != structValue)
                    {
                    ECO.Instance.IECArrayValue members = structValue["Members"] as ECO.Instance.IECArrayValue;
                    // A missing or null Members array leaves only the subgroups under the node.
                    if (null != members && !members.IsNull)
                        {
                        for (int i = 0; i < members.Count; ++i)
                            {
                            ECO.Instance.IECStructValue aMember = members[i] as ECO.Instance.IECStructValue;
                            if (null != aMember)
                                {
                                // Entries with a null KeyName are skipped without any node being
                                // created.
                                string keyName = aMember["KeyName"].StringValue;
                                if (null != keyName)
                                    {
                                    try
                                        {
                                        TreeNode newNode = null;
                                        // A key name that BaseGCS cannot construct throws
                                        // ConstructorFailure. The exception is caught below, so
                                        // that entry is left out and the loop continues.
                                        BaseGCS gcs = new BaseGCS(keyName);
                                        if (null != m_gcsFilter && !m_gcsFilter(gcs))
                                            gcs.Dispose();
                                        else
                                            {
                                            newNode = new MemberTreeNode(gcs, ContextMenu);
                                            Nodes.Add(newNode);
                                            }
                                        }
                                    catch (GeoCoordinateException.ConstructorFailure)
                                        {
                                        // do nothing
                                        }
                                    }
                                }
                            }
                        }
                    }
                }
            }

        /*-------------------------------------------------------------------------------+
        |  Populate
        +-------------------------------------------------------------------------------*/
        internal
        void
        Populate()
            {
            // Source precedence is GCSGroup, then member enumerator, then struct. A node with none
            // of these reaches PopulateStructGroupNode, which still removes an empty-text
            // placeholder and sets the flag.
            if (null != m_gcsGroup)
                {
                PopulateGCSGroupNode();
                return;
                }
            if (null != m_memberEnumerator)
                {
                PopulateMemberEnumeratorNode();
                return;
                }

            PopulateStructGroupNode();
            }

        /*-------------------------------------------------------------------------------+
        |  Contains
        +-------------------------------------------------------------------------------*/
        internal class ContainsArg
            {
            /// <summary>
            /// Carries the search key into the traversal callback and the result back out, since
            /// the callback signature returns only a stop flag.
            /// </summary>
            internal string m_searchName;
            internal bool   m_contains;

            internal ContainsArg (string searchName)
                {
                m_searchName = searchName;
                m_contains = false;
                }
            }

        internal bool ContainsMemberDelegate(string keyName, MemberTreeNode memberNode, GroupTreeNode groupNode, object userArg)
            {
            ContainsArg arg = userArg as ContainsArg;
            // string.Equals is ordinal and case-sensitive, so "ABC" and "abc" do not match.
            if (arg.m_searchName.Equals (keyName))
                arg.m_contains = true;
            return arg.m_contains;  // stop traverse when found
            }
            
        /*-------------------------------------------------------------------------------+
        |  ContainsGCS
        +-------------------------------------------------------------------------------*/
        internal bool ContainsGCS(BaseGCS searchGCS, bool checkSubGroups)
            {
            // A system with a null name is treated as not contained.
            string name = searchGCS.Name;
            if (null == name)
                return false;
            return ContainsGCS (name, checkSubGroups);
            }

        /*-------------------------------------------------------------------------------+
        |  ContainsGCS
        +-------------------------------------------------------------------------------*/
        internal bool ContainsGCS(string searchName, bool checkSubGroups)
            {
            // The result is read from the shared ContainsArg after the traversal ends, whether it
            // stopped early or not.
            ContainsArg arg = new ContainsArg (searchName);
            this.TraverseMembers (ContainsMemberDelegate, arg, checkSubGroups);
            return arg.m_contains;
            }

        /*-------------------------------------------------------------------------------+
        |  ContainsGroup
        +-------------------------------------------------------------------------------*/
        internal bool ContainsGroup(GroupTreeNode searchGroup)
            {
            // Compares m_name against direct GroupTreeNode children only, not deeper levels, and a
            // null search name returns false. For struct-built nodes, m_name is the original
            // unlocalized name.
            string name = searchGroup.m_name;
            if (null == name)
                return false;

            foreach (TreeNode node in Nodes)
                {
                GroupTreeNode childNode = null;

                childNode = node as GroupTreeNode;
                if (null != childNode && name.Equals (childNode.m_name))
                    return true;
                }

            return false;
            }

        /*-------------------------------------------------------------------------------+
        |  ExtractSubGroups
        +-------------------------------------------------------------------------------*/
        internal void ExtractSubGroups()
            {
            ECO.Instance.IECStructValue structValue = this.m_structValue;
            if (null != structValue)
                {
                // Builds the entire subgroup hierarchy eagerly by recursion, while the members of
                // each group are loaded only on expand.
                ECO.Instance.IECArrayValue arrayValue = structValue ["Groups"] as ECO.Instance.IECArrayValue;
                if (null != arrayValue)
                    {
                    for (int i = 0; i < arrayValue.Count; i++)
                        {
                        // add subgroup
                        ECO.Instance.IECStructValue newStructValue = arrayValue[i] as ECO.Instance.IECStructValue;
                        if (null != newStructValue)
                            {
                            GroupTreeNode newNode = new GroupTreeNode (newStructValue, ContextMenu, m_gcsFilter, m_internationalizable);
                            // Recursion happens before the node is added, so each subtree is
                            // complete when attached.
                            newNode.ExtractSubGroups();
                            Nodes.Add (newNode);
                            }
                        }

                    // Add dummy node to contain GCS's - needed for expanding node to show GCS's
                    if (0 == this.Nodes.Count)
                        Nodes.Add (new TreeNode());
                    }
                }
            }

        /*-------------------------------------------------------------------------------+
        |  TraverseMembers
        +-------------------------------------------------------------------------------*/
        internal bool TraverseMembers(MemberTraverseDelegate callback, object userArg, bool doSubGroups)
            {
            // Before loading, the source data is walked directly, so no member nodes are created.
            // In this mode the callback always receives a null memberNode.
            if (!m_membersExpanded)
                {
                // no expanding if not already expanded
                // first check all our group nodes if we want
                foreach (TreeNode childNode in Nodes)
                    {
                    GroupTreeNode aGroupNode = null;
                    // In this mode subgroups are visited before this node's own members. A true
                    // return from any callback, at any depth, stops the whole walk.
                    if (doSubGroups)
                        {
                        aGroupNode = childNode as GroupTreeNode;
                        if (null != aGroupNode)
                            {
                            if (aGroupNode.TraverseMembers (callback, userArg, true))
                                return true;
                            }
                        }
                    }

                // then see if we're a GCSGroup node
                GCSGroup gcsGroup = this.m_gcsGroup;
                if (null != gcsGroup)
                    {
                    // GCSNameEnumerator yields key names only, so no BaseGCS is constructed for
                    // this walk.
                    GCSNameEnumerator  enumerator = new GCSNameEnumerator (gcsGroup);
                    if (enumerator.MoveNext())
                        {
                        do
                            {
                            if (callback (enumerator.Current, null, this, userArg))
                                return true;
                            }
                        while (enumerator.MoveNext());
                        }
                    }

                GCSMemberEnumerator memberEnumerator = this.m_memberEnumerator;
                // The enumerator is used only when there is no GCSGroup, which matches Populate's
                // precedence.
                if (null == gcsGroup && null != memberEnumerator)
                    {
                    memberEnumerator.Reset();
                    if (m_memberEnumerator.MoveNext ())
                        {
                        do 
                            {
                            BaseGCS aGCS = m_memberEnumerator.Current;
                            if (callback(aGCS.Name, null, this, userArg))
                                return true;
                            }
                        while (m_memberEnumerator.MoveNext ());
                        }
                    }

                // else see if we're a struct node
                ECO.Instance.IECStructValue structValue = this.m_structValue;
                if (null != structValue)
                    {
                    // Struct members are reported by KeyName, and entries with a null key are
                    // skipped.
                    ECO.Instance.IECArrayValue members = structValue["Members"] as ECO.Instance.IECArrayValue;
                    if (null != members && !members.IsNull)
                        {
                        for (int i = 0; i < members.Count; ++i)
                            {
                            ECO.Instance.IECStructValue tmpStructValue = members[i] as ECO.Instance.IECStructValue;
                            if (null != tmpStructValue)
                                {
                                string keyName = tmpStructValue["KeyName"].StringValue;
                                if (null != keyName && callback(keyName, null, this, userArg))
                                    return true;
                                }
                            }
                        }
                    }
                return false;
                }

            // handle the nodes for nonempty fileNodes
            foreach (TreeNode childNode in Nodes)
                {
                MemberTreeNode memberNode = childNode as MemberTreeNode;
                string keyName = null;
                GroupTreeNode aGroupNode = null;
                if (null != memberNode)
                    {
                    keyName = memberNode.KeyName;
                    if (null != keyName)
                        {
                        if (callback(keyName, memberNode, this, userArg))
                            return true;
                        // continue skips the subgroup test for a member node, which cannot also be
                        // a group.
                        continue;
                        }
                    }
                if (doSubGroups)
                    {
                    aGroupNode = childNode as GroupTreeNode;
                    if (null != aGroupNode)
                        {
                        if (aGroupNode.TraverseMembers (callback, userArg, true))
                            return true;
                        }
                    }
                }
            return false;
            }

        /*-------------------------------------------------------------------------------+
        |  AddMembersToGroupStructDelegate
        +-------------------------------------------------------------------------------*/
        internal static
        bool
        AddMembersToGroupStructDelegate (string memberKeyName, MemberTreeNode memberNode, GroupTreeNode groupNode, object userObj)
            {
            // userObj must be the group struct whose Members array receives one new element per
            // visited key name. If the struct has no Members array, nothing is added.
            ECO.Instance.IECArrayValue members = (userObj as ECO.Instance.IECStructValue) ["Members"] as ECO.Instance.IECArrayValue;
            if (null != members)
                {
                ECO.Instance.IECStructValue newStructValue = members.Add() as ECO.Instance.IECStructValue;

                // Should only have buried null values as members
                newStructValue ["KeyName"].StringValue = memberKeyName;
                }
            
            return false;   // process all nodes
            }

        /*-------------------------------------------------------------------------------+
        |  CreateGroupStruct
        +-------------------------------------------------------------------------------*/
        internal
        void
        CreateGroupStruct(ECO.Instance.IECStructValue groupStruct)
            {
            ECO.Instance.IECArrayValue groups = null;

            // m_name is written even when null. For struct-built nodes it holds the unlocalized
            // original.
            groupStruct["Name"].StringValue = m_name;
            if (null != m_description)
                groupStruct["Description"].StringValue = m_description;
            // doSubGroups is false, so only this node's own members go into Members, and each
            // subgroup gets its own struct below. For example, group A with members X and Y and
            // subgroup B with member Z yields A.Members = [X, Y] and A.Groups = [{Name B, Members
            // [Z]}].
            this.TraverseMembers (AddMembersToGroupStructDelegate, groupStruct, false);

            foreach (TreeNode node in Nodes)
                {
                GroupTreeNode groupNode = null;

                groupNode = node as GroupTreeNode;
                if (null != groupNode)
                    {
                    if (null == groups)
                        {
                        // The Groups array is fetched when the first subgroup is met. If it is
                        // missing, groups stays null and every subgroup is skipped.
                        groups = groupStruct["Groups"] as ECO.Instance.IECArrayValue;
                        if (null == groups)
                            continue;
                        }

                    ECO.Instance.IECStructValue newGroupStruct = groups.Add() as ECO.Instance.IECStructValue;
                    groupNode.CreateGroupStruct(newGroupStruct);
                    }
                }
            }

        /*-------------------------------------------------------------------------------+
        |  RefreshAllGCS
        +-------------------------------------------------------------------------------*/
        internal
        void
        RefreshAllGCS()
            {
            // Recurses through nested groups and asks each member node to refresh its system;
            // placeholder nodes are ignored.
            foreach (TreeNode node in Nodes)
                {
                GroupTreeNode groupNode = null;
                MemberTreeNode memberNode = null;

                groupNode = node as GroupTreeNode;
                if (null != groupNode)
                    {
                    groupNode.RefreshAllGCS();
                    }
                else
                    {
                    memberNode = node as MemberTreeNode;
                    if (null != memberNode)
                        {
                        memberNode.RefreshGCS();
                        }
                    }
                }
            }
        #region Dispose stuff
        #region IDisposable
        protected virtual void Dispose (bool disposing)
            {
            // Child nodes are disposed only on the disposing path.
            if (disposing)
                {
                DisposeMe();
                }
            }

        public void Dispose()
            {
            Dispose (true);
            System.GC.SuppressFinalize (this);
            }
        #endregion
        #endregion
        };

    internal partial class UncategorizedTreeNode : SelectionPanelTreeNode, IDisposable
    {
        // Subset of known GCS (GCSLibrary.GetAllLibraryGCS) not in any groups
        private unsafe Bentley.GeoCoordinates.Library* m_library;
        /// <summary>
        /// Same role as the filter in GroupTreeNode: null accepts every library system, and a
        /// rejected system is disposed.
        /// </summary>
        private GCSFilterDelegate m_gcsFilter;

        /*-------------------------------------------------------------------------------+
        |  AddMemberToDictionaryDelegate
        +-------------------------------------------------------------------------------*/
        internal
        bool
        AddMemberToDictionaryDelegate (string keyName, MemberTreeNode memberNode, GroupTreeNode groupNode, object userArg)
            {
            // The dictionary is used as a set of key names. Duplicates coming from several groups
            // are ignored, and returning false keeps the traversal going.
            Dictionary<string,string> aDictionary = userArg as Dictionary<string,string>;
            if (!aDictionary.ContainsKey (keyName))
                aDictionary.Add (keyName, keyName);
            return false;
            }

        /*-------------------------------------------------------------------------------+
        |  Populate
        +-------------------------------------------------------------------------------*/
        internal
        unsafe
        void
        Populate()
            {
            TreeNode node = FirstNode;
            if (null != node)
                {
                // A non-member first child is the placeholder. Once members are loaded, later
                // calls do nothing, and a node left empty also does nothing because FirstNode is
                // null.
                if (null == node as MemberTreeNode)
                    {
                    Nodes.Remove(node);

                    // Get the names of all GCS already in nodes of parent file node, saving and separating later,
                    // so we can make an exclude GCS list, so they don't get duplicated.
                    GroupTreeNode parent = Parent as GroupTreeNode;
                    // If the parent is not a GroupTreeNode, the placeholder is still removed but
                    // nothing is added. This node is not a GroupTreeNode, so the parent's
                    // traversal does not enter it.
                    if (null != parent)
                        {
                        Dictionary<string,string> previousNamesDictionary = new Dictionary<string, string>();
                        // Walks the parent and all its subgroups. On an unexpanded parent,
                        // TraverseMembers reads the source data, so names are gathered without
                        // loading any group.
                        parent.TraverseMembers (AddMemberToDictionaryDelegate, previousNamesDictionary, true);

                        GCSNameEnumerator enumerator = new GCSNameEnumerator (m_library);
                        while (enumerator.MoveNext())
                            {
                            // For example, a library holding A, B and C under a parent whose
                            // groups list B yields member nodes A and C, subject to the filter.
                            if (!previousNamesDictionary.ContainsKey (enumerator.Current))
                                {
                                try
                                    {
                                    // A name BaseGCS cannot construct throws ConstructorFailure,
                                    // which is caught so that name is left out.
                                    BaseGCS newGCS = new BaseGCS (enumerator.Current);
                                    if (null != m_gcsFilter && !m_gcsFilter(newGCS))
                                        newGCS.Dispose();
                                    else
                                        {
                                        TreeNode newNode = new MemberTreeNode (newGCS, ContextMenu);
                                        Nodes.Add (newNode);
                                        }
                                    }
                                catch (GeoCoordinateException.ConstructorFailure)
                                    {
                                    // do nothing    
                                    }
                                }
                            }
                        }
                    }
                }
            }

        /*-------------------------------------------------------------------------------+
        |  Dispose
        +-------------------------------------------------------------------------------*/
        void DisposeMe()
            {
            ReleaseLibrary();
            }

        #region IDisposable
        [System.Runtime.ExceptionServices.HandleProcessCorruptedStateExceptions]
        protected
        virtual
        void
        Dispose(bool disposing)
            {
            // The library is released on both paths, since it is held through an unmanaged pointer
            // that the garbage collector does not track.
            if (disposing)
                DisposeMe();
            else 
                ReleaseLibrary();
            }
        public
        void
        Dispose()
            {
            Dispose (true);
            System.GC.SuppressFinalize (this);
            }
        #endregion
    };
}
