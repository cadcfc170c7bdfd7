using System;
using System.Windows.Forms;

namespace Bentley.GeoCoordinatesNET
{
    // Called for each member of a group while its members are traversed: the member's key name, its node (null
    // when the group has not been expanded) and the group's node. A true return stops the traversal.
    internal delegate bool MemberTraverseDelegate(string keyName, MemberTreeNode memberNode, GroupTreeNode groupNode, Object userArg);

    // A coordinate system in the selection panel's tree: shown as "key name - description", owning its BaseGCS.
    internal class MemberTreeNode : SelectionPanelTreeNode, IDisposable
    {
        private BaseGCS m_gcs;

        internal MemberTreeNode(BaseGCS gcs, ContextMenu contextMenu)
        : base(contextMenu)
        {
            m_gcs = gcs;
            SetName();
        }

        internal BaseGCS GCS
        {
            get { return m_gcs; }
            set { m_gcs = value; }
        }

        internal string KeyName
        {
            get { return m_gcs.Name; }
        }

        // Shows the coordinate system's current key name and description.
        internal void SetName()
        {
            Name = m_gcs.Name;
            string description = m_gcs.Description;
            Text = string.IsNullOrEmpty(description) ? m_gcs.Name : string.Format("{0} - {1}", m_gcs.Name, description);
        }

        // Reads the coordinate system again from its library (after it was edited there).
        internal void RefreshGCS()
        {
            try
            {
                BaseGCS gcs = new BaseGCS(m_gcs.Name);
                m_gcs.Dispose();
                m_gcs = gcs;
                SetName();
            }
            catch (GeoCoordinateException.ConstructorFailure)
            {
            }
        }

        internal override bool CanDeleteFromGroup
        {
            get
            {
                FileTreeNode fileNode = FileNode;
                return null != fileNode && fileNode.CanModifyOrganization;
            }
        }

        internal override bool CanDeleteFromLibrary
        {
            get
            {
                FileTreeNode fileNode = FileNode;
                return null != fileNode && fileNode.CanModifyLibrary && fileNode.GCSInLibrary(KeyName);
            }
        }

        internal override bool CanCopyToClipboard
        {
            get { return true; }
        }

        internal override bool CanAddToFavorites
        {
            get { return true; }
        }

        internal override bool CanEdit
        {
            get { return CanDeleteFromLibrary; }
        }

        public void Dispose()
        {
            if (null != m_gcs)
            {
                m_gcs.Dispose();
            }
            GC.SuppressFinalize(this);
        }
    }
}
