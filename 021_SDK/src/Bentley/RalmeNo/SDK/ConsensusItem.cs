using System;

namespace Bentley.RalmeNo.SDK
{
    /// <summary>
    /// Base of every SDK wrapper over an item of the civil model: holds the native item it stands for.
    /// Two wrappers are equal when they stand for the same native item.
    /// </summary>
    public abstract class ConsensusItem
    {
        /// <summary>
        /// The native item; subclasses cast it back to their own native type.
        /// </summary>
        protected internal unsafe Bentley.Cif.SDK.ConsensusItem* m_native;

        /// <summary>
        /// Wraps the native item.
        /// </summary>
        protected unsafe ConsensusItem(Bentley.Cif.SDK.ConsensusItem* native)
        {
            m_native = native;
        }

        public static unsafe bool operator ==(ConsensusItem item1, ConsensusItem item2)
        {
            if (ReferenceEquals(item1, item2))
                return true;
            if (ReferenceEquals(item1, null) || ReferenceEquals(item2, null))
                return false;
            return item1.m_native == item2.m_native;
        }

        public static bool operator !=(ConsensusItem item1, ConsensusItem item2)
        {
            return !(item1 == item2);
        }

        public override bool Equals(Object obj)
        {
            return this == (obj as ConsensusItem);
        }

        public override unsafe int GetHashCode()
        {
            return ((IntPtr)m_native).GetHashCode();
        }
    }
}
