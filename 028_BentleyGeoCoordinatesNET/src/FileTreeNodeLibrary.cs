using System;
using System.IO;
using System.Windows.Forms;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Schema;
using Bentley.ECObjects.XML;

namespace Bentley.GeoCoordinatesNET
{
    // A root of the selection panel's tree: an organization file (the user's favorites, groups of coordinate systems
    // by key name) or a coordinate system library (its groups, and the members no group holds).
    internal partial class FileTreeNode
    {
        private bool m_isFavorites;
        private bool m_isLibraryFile;

        // An organization file's root group, read from the file.
        internal FileTreeNode(string orgFileName, IECClass organizationClass, ContextMenu contextMenu, GCSFilterDelegate gcsFilter,
            bool isFavorites, bool canModifyOrganization)
            : base(contextMenu, gcsFilter)
        {
            m_orgFileName = orgFileName;
            m_isFavorites = isFavorites;
            m_canModifyOrganization = canModifyOrganization;
            IECInstance instance;
            using (ECInstanceXmlStreamReader reader = new ECInstanceXmlStreamReader(new FileStream(orgFileName, FileMode.Open, FileAccess.Read)))
            {
                instance = reader.Deserialize(organizationClass);
            }
            m_internationalizable = isFavorites;
            InitializeStructValue(instance["Root"] as IECStructValue);
            ExtractSubGroups();
            if (0 == Nodes.Count)
                Nodes.Add(new TreeNode());
            InitializeImageKeys();
        }

        // A coordinate system library: a group node for each of its groups and the uncategorized members. The
        // library itself (library == IntPtr.Zero) cannot be changed; a user library can when allowed.
        internal FileTreeNode(string name, IntPtr library, ContextMenu contextMenu, GCSFilterDelegate gcsFilter, bool canModifyLibrary)
            : base(name, null, contextMenu, gcsFilter)
        {
            m_library = library;
            m_isLibraryFile = true;
            m_canModifyLibrary = IntPtr.Zero != library && canModifyLibrary;
            if (IntPtr.Zero == library)
            {
                foreach (string groupName in CoordinateSystemLibrary.Groups)
                    Nodes.Add(new GroupTreeNode(new GCSGroup(groupName), contextMenu, gcsFilter));
            }
            m_membersExpanded = true;
            InitializeUncategorizedNode();
            InitializeImageKeys();
        }

        internal bool IsFavorites
        {
            get { return m_isFavorites; }
        }

        internal bool IsLibraryFile
        {
            get { return m_isLibraryFile; }
        }

        internal override void InitializeImageKeys()
        {
            string key = m_isLibraryFile ? GCSSelectionPanel.LibraryImageKey : GCSSelectionPanel.FavoritesImageKey;
            this.ImageKey = key;
            this.SelectedImageKey = key;
        }

        // A library takes what is dragged only from itself; the favorites take from any root.
        internal bool CantDragFrom(FileTreeNode sourceNode)
        {
            return !m_isFavorites && sourceNode != this;
        }

        internal unsafe bool GCSInLibrary(string keyName)
        {
            if (!m_isLibraryFile || null == keyName)
                return false;
            if (IntPtr.Zero == m_library)
                return CoordinateSystemLibrary.IsSystem(keyName);
            for (int i = 0; ; i++)
            {
                string name = GCSNativeLibrary.MemberName((Bentley.GeoCoordinates.Library*)m_library.ToPointer(), i);
                if (null == name)
                    return false;
                if (name.Equals(keyName))
                    return true;
            }
        }

        // Removes the member's coordinate system from the (user) library; 0 on success.
        internal unsafe int DeleteGCS(MemberTreeNode memberNode)
        {
            if (!m_canModifyLibrary)
                return -1;
            fixed (char* keyName = memberNode.KeyName)
            {
                return Module1.GeoCoordLib_DeleteMember((Bentley.GeoCoordinates.Library*)m_library.ToPointer(), keyName);
            }
        }

        // Puts the edited coordinate system in the (user) library in place of the member's; 0 on success.
        internal unsafe int ReplaceInLibrary(MemberTreeNode memberNode, BaseGCS gcs)
        {
            if (!m_canModifyLibrary)
                return -1;
            fixed (char* keyName = memberNode.KeyName)
            {
                return Module1.GeoCoordLib_ReplaceMember((Bentley.GeoCoordinates.Library*)m_library.ToPointer(), keyName, gcs.Peer);
            }
        }

        // A copy in this (user) library of the coordinate system of that key name; null when it cannot be made.
        internal unsafe BaseGCS CreateNewGCS(string keyName)
        {
            if (!m_canModifyLibrary)
                return null;
            IntPtr peer;
            fixed (char* name = keyName)
            {
                peer = Module1.GeoCoordLib_CopyMember((Bentley.GeoCoordinates.Library*)m_library.ToPointer(), name);
            }
            return IntPtr.Zero == peer ? null : new BaseGCS(peer);
        }

        private unsafe void InitializeUncategorizedNode()
        {
            if (!m_isLibraryFile)
                return;
            m_uncategorizedNode = new UncategorizedTreeNode((Bentley.GeoCoordinates.Library*)m_library.ToPointer(), ContextMenu, m_gcsFilter);
            Nodes.Add(m_uncategorizedNode);
        }

        private void FinalRelease()
        {
            m_library = IntPtr.Zero;
        }
    }

    internal partial class UncategorizedTreeNode
    {
        internal unsafe UncategorizedTreeNode(Bentley.GeoCoordinates.Library* library, ContextMenu contextMenu, GCSFilterDelegate gcsFilter)
            : base(GeoCoordinateLocalization.GetLocalizedString("Uncategorized"), contextMenu)
        {
            m_library = library;
            m_gcsFilter = gcsFilter;
            this.ImageKey = GCSSelectionPanel.GroupImageKey;
            this.SelectedImageKey = GCSSelectionPanel.GroupImageKey;
            Nodes.Add(new TreeNode());      // for the expand button, replaced by Populate
        }

        ~UncategorizedTreeNode()
        {
            Dispose(false);
        }

        // The library is the engine's; the node only stops pointing at it.
        private unsafe void ReleaseLibrary()
        {
            m_library = null;
        }
    }

    // A coordinate system on the clipboard: its key name.
    [Serializable]
    internal class MemberNodeInfo
    {
        internal string m_gcsKeyName;

        internal MemberNodeInfo(string gcsKeyName)
        {
            m_gcsKeyName = gcsKeyName;
        }
    }
}
