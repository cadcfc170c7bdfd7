/*
 * Identifies objects by a wrapped Guid, with equality and hash codes following the Guid value
 * rather than the reference. Instances come from a Guid, from a byte array, or from NewSyncId for
 * a freshly generated one, and ToByteArray and ToString expose the value. The static helpers treat
 * an id built on Guid.Empty as empty and throw when such an id, or null, is about to be assigned.
 */
using System;

namespace Bentley.RalmeNo.Objects
    {
    public class SyncId
        {
        private Guid m_id;

        /// <summary>
        /// Initializes a new instance of the <see cref="SyncId"/> class.
        /// </summary>
        public SyncId()
            {
            // new Guid() is Guid.Empty, so an id built this way counts as empty for IsEmpty and
            // IsNullOrEmpty.
            m_id = new Guid();
            }

        /// <summary>
        /// Initializes a new instance of the <see cref="SyncId"/> class.
        /// </summary>
        public SyncId (Guid guid)
            {
            m_id = guid;
            }

        /// <summary>
        /// Initializes a new instance of the <see cref="SyncId"/> class.
        /// </summary>
        public SyncId (Byte[] byteArray)
            {
            // Guid needs exactly 16 bytes here; output of ToByteArray round-trips through this
            // constructor.
            m_id = new Guid (byteArray);
            }

        public static SyncId NewSyncId()
            {
            // Each call wraps a freshly generated Guid.
            return new SyncId (System.Guid.NewGuid() );
            }

        public override string ToString()
            {
            return m_id.ToString();
            }

        public byte[] ToByteArray()
            {
            return m_id.ToByteArray();
            }

        public override bool Equals (object obj)
            {
            SyncId syncId;
            // The as cast yields null for any object that is not a SyncId, so such objects compare
            // unequal.
            if ((null != obj) && (null != (syncId = obj as SyncId)))
                {
                if (m_id.Equals (syncId.m_id) == true)
                    {
                    return true;
                    }
                }

            return false;
            }

        public override int GetHashCode()
            {
            return m_id.GetHashCode();
            }

        /// <exception cref="System.Exception">Cannot set sync id to Empty</exception>
        public static void VerifySyncIdToBeAssigned (SyncId syncId)
            {
            // Null is checked first because IsEmpty calls Equals on the argument.
            VerifySyncIdIsNotNull (syncId);
            if (IsEmpty (syncId))
                {
                throw new Exception ("Cannot set sync id to Empty");
                }
            }

        /// <exception cref="System.Exception">Cannot set sync id to null</exception>
        public static void VerifySyncIdIsNotNull (SyncId syncId)
            {
            if (syncId == null)
                {
                throw new Exception ("Cannot set sync id to null");
                }
            }

        public static bool IsNullOrEmpty (SyncId syncId)
            {
            // Short-circuit order keeps IsEmpty from being called on null.
            if (null == syncId || IsEmpty (syncId))
                {
                return true;
                }

            return false;
            }

        public static bool IsEmpty (SyncId syncId)
            {
            // Empty builds a new instance each time, so this test relies on value Equals rather
            // than reference identity.
            if (syncId.Equals (Empty))
                {
                return true;
                }

            return false;
            }

        public static SyncId Empty
            {
            get
                {
                // A fresh instance on every access; compare with Equals or IsEmpty, since == on
                // SyncId compares references.
                return new SyncId (Guid.Empty);
                }
            }
        }
    }
