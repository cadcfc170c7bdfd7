using Bentley.ECObjects;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.IO;
using Bentley.ECObjects.Property;
using Bentley.ECObjects.Schema;
using Bentley.ECObjects.XML;
using Bentley.GeoCoordinates;
using System.IO;
using System.Runtime.CompilerServices;
using System.Runtime.ConstrainedExecution;
using System.Runtime.ExceptionServices;
using System.Runtime.Versioning;
using System.Text;
using System.Windows.Forms;
using System;

namespace Bentley.GeoCoordinatesNET
{
    /// <summary>
    /// A GroupTreeNode associated with a Library
    /// </summary> 
    internal partial class FileTreeNode : GroupTreeNode
    {
        /// <summary>
        /// name of the file that contains the org data
        /// </summary>
        private string m_orgFileName;

        /// <summary>
        /// true if the organization changed 
        /// </summary>
        bool m_organizationChanged;

        /// <summary>
        /// The uncategorized node
        /// </summary>
        UncategorizedTreeNode m_uncategorizedNode;

        /// <summary>
        /// Keep track of the library if there is one
        /// </summary>
        IntPtr m_library;

        bool m_canModifyOrganization;
        bool m_canModifyLibrary;

        #region internal methods
        /// <summary>
        /// Reset the uncategorized node.  
        /// </summary>
        internal void ResetUncategorizedNode()
        {
            // The field is read once into a local so the null check and the expanded state refer
            // to the same node; InitializeUncategorizedNode replaces m_uncategorizedNode, so its
            // state must be captured before the old node is removed.
            UncategorizedTreeNode uncategorized = m_uncategorizedNode;
            if (null != uncategorized)
            {
                bool expanded = uncategorized.IsExpanded;
                // The old node is detached before a new one is built, so the tree never holds two
                // uncategorized nodes.
                m_uncategorizedNode.Remove();
                InitializeUncategorizedNode();
                // A rebuilt node starts collapsed; re-expanding keeps what the user saw. Nothing
                // happens when there was no uncategorized node.
                if (expanded)
                {
                    m_uncategorizedNode.Expand();
                }
            }
        }


        /// <summary>
        /// Handles the event that the GCS organization has changed.
        /// </summary>
        internal void SetOrganizationChanged()
        {
            // This only marks the organization dirty; nothing is written until
            // WriteOrganizationFile runs.
            m_organizationChanged = true;
        }

        internal bool CanModifyOrganization
        {
            get { return m_canModifyOrganization; }
        }

        internal bool CanModifyLibrary
        {
            get { return m_canModifyLibrary; }
        }
        #endregion

        #region public methods
        /// <summary>
        /// True if the datums of the 'Library' associated with this node can be edited.
        /// </summary>
        override internal bool CanEditDatums
        {
            get
            {
                // Datum editing follows the library-modification permission, not the organization
                // permission.
                return m_canModifyLibrary;
            }
        }

        /// <summary>
        /// Called to write out the updated organization file (if it has been changed).
        /// </summary>
        /// <param name="organizationClass"></param>
        internal void WriteOrganizationFile(IECClass organizationClass)
        {
            // The write happens only when something changed and a file name is known; a node with
            // a null file name never writes.
            if (m_organizationChanged && (null != m_orgFileName))
            {
                // Create an ECInstance to hold the organization
                try
                {
                    // Any failure from here on, including creating the instance or opening the
                    // file, is passed on to the caller; a failed save may leave the old file or a
                    // partial one.
                    IECInstance instance = organizationClass.CreateInstance();

                    // Get the root struct of the ECInstance, and add the organization to the instance
                    IECStructValue root = instance["Root"] as IECStructValue;
                    CreateGroupStruct(root);
                    // FileMode.Create truncates an existing file, so the previous organization is
                    // lost once the stream opens, even if serialization then fails.
                    using (ECInstanceXmlStreamWriter writer = new ECInstanceXmlStreamWriter(new FileStream(m_orgFileName, FileMode.Create), Encoding.UTF8, true))
                    {
                        // Formatted output with an indent of 2 keeps the organization file
                        // readable and diffable by hand.
                        writer.Unformatted = false;
                        writer.Indent = 2;
                        writer.Serialize(instance);
                    }
                }
                catch (Exception)
                {
                    throw;
                }
            }
        }
        #endregion

        #region protected overrides
        #region Dispose/finalize methods
        /// <summary>
        /// Finalize this FileTreeNode
        /// </summary>
        ~FileTreeNode()
        {
            Dispose(false);
        }

        /// <summary>
        /// FinalRelease runs from the finalizer as well as from Dispose, and this attribute lets
        /// its catch handlers see corrupted-state exceptions from native code.
        /// </summary>
        [HandleProcessCorruptedStateExceptions]
        override protected void Dispose(bool disposing)
        {
            try
            {
                // It runs for both disposing and finalizing paths; base.Dispose runs in the
                // finally so the base cleanup happens even if the release throws.
                FinalRelease();
            }
            finally
            {
                base.Dispose(disposing);
            }
        }
        #endregion
        #endregion
    }
}
