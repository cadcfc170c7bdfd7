#region

using System.Collections;
using System.Collections.Generic;
using GM = Bentley.RalmeNo.GeometryModel.SDK;

#endregion

namespace Bentley.RalmeNo.SDK
{
    /// <summary>
    /// Enumerable over the annotation groups of a collection, or of a collection produced by a generator.
    /// </summary>
    internal class AnnotationGroupEnumerable : IEnumerable<GM.AnnotationGroup>
    {
        private AnnotationGroupEnumerator m_col;
        /// <summary>
        /// If set, the generator is used in place of m_col, so each enumerator gets its own
        /// collection.
        /// </summary>
        private Generator m_generator;

        /// <summary>
        /// No generator is stored here, so every enumerator wraps this one collection.
        /// </summary>
        public AnnotationGroupEnumerable(AnnotationGroupEnumerator col)
        {
            m_generator = null;
            m_col = col;
        }

        public virtual IEnumerator<GM.AnnotationGroup> GetEnumeratorExp()
        {
            if (null != m_generator)
            {
                // Each generator call gives a separate collection, so enumerators created this way
                // do not interfere with each other.
                return new AnnotationGroupEnumerator2(m_generator());
            }
            // Enumerators share m_col on this path, so resetting one rewinds all of them.
            return new AnnotationGroupEnumerator2(m_col);
        }

        IEnumerator<GM.AnnotationGroup> IEnumerable<GM.AnnotationGroup>.GetEnumerator()
        {
            return GetEnumeratorExp();
        }

        /// <summary>
        /// The non-generic path returns the same enumerator type, so both iteration styles see the
        /// same sequence.
        /// </summary>
        public virtual IEnumerator GetEnumerator()
        {
            return GetEnumeratorExp();
        }

        /// <summary>
        /// Produces a new collection for each enumeration when it is set.
        /// </summary>
        public delegate AnnotationGroupEnumerator Generator();
    } // end of AnnotationGroupEnumerable
} // end of Bentley.RalmeNo.SDK namespace
