using System;

namespace Bentley.RalmeNo.LinearGeometry
{
    /// <summary>
    /// A member of the collection of elements. This struct holds the index of the element
    /// in the original <see cref="LinearElementCollection"/>, reverse/non-reverse flag, gap/non-gap flag.
    /// </summary>
    public struct LinearElementCollectionMember
    {
        LinearElement m_linearElP;
        int m_originalIndex;
        bool m_isReversed;
        bool m_isGap;
        /// <summary>
        /// OriginalIndex refers back to the source collection, so the position in any reordered
        /// sequence can differ from it. The flags are stored as given and never checked against
        /// each other.
        /// </summary>
        internal LinearElementCollectionMember(LinearElement elP, int OriginalIndex, bool IsReversed, bool IsGap)
        {
            m_linearElP = elP;
            m_originalIndex = OriginalIndex;
            m_isReversed = IsReversed;
            m_isGap = IsGap;
        }
        /// <summary>
        /// Element
        /// </summary>
        public LinearElement LinearElement { get { return m_linearElP; } }

        /// <summary>
        /// Index of the element in <see cref="LinearElementCollection"/>.
        /// </summary>
        public int OriginalIndex { get { return m_originalIndex; } }

        /// <summary>
        /// Reversed element flag.
        /// </summary>
        public bool IsReversed { get { return m_isReversed; } }

        /// <summary>
        /// Gap flag.
        /// </summary>
        public bool IsGap { get { return m_isGap; } }
    };
}
