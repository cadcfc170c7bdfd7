#region

using System.Collections;
using System.Collections.Generic;
using GM = Bentley.RalmeNo.GeometryModel.SDK;

#endregion

namespace Bentley.RalmeNo.SDK
{
    /// <summary>
    /// Enumerable over the conic slopes of a collection, or of a collection produced by a generator.
    /// </summary>
    internal class ConicSlopeEnumerable : IEnumerable<GM.ConicSlope>
    {
        private NativeConicSlopeEnumeratorBase m_col;
        /// <summary>
        /// When set, this replaces m_col as the source, giving each enumerator a separate
        /// collection.
        /// </summary>
        private Generator m_generator;

        /// <summary>
        /// No generator is stored, so all enumerators share this collection and its cursor.
        /// </summary>
        public ConicSlopeEnumerable(NativeConicSlopeEnumeratorBase col)
        {
            m_generator = null;
            m_col = col;
        }

        public virtual IEnumerator<GM.ConicSlope> GetEnumeratorExp()
        {
            if (null != m_generator)
            {
                // The generator is called per enumeration, so cursors are not shared.
                return new ConicSlopeEnumerator(m_generator());
            }
            // Shares m_col across enumerators, so one enumerator's progress is visible to the
            // others.
            var enumerator = new ConicSlopeEnumerator(m_col);
            enumerator.Reset();
            return enumerator;
        }

        IEnumerator<GM.ConicSlope> IEnumerable<GM.ConicSlope>.GetEnumerator()
        {
            return GetEnumeratorExp();
        }

        /// <summary>
        /// Returns the typed enumerator for non-generic callers too, so both use one cursor.
        /// </summary>
        public virtual IEnumerator GetEnumerator()
        {
            return GetEnumeratorExp();
        }

        /// <summary>
        /// Supplies a new collection for each enumeration when set.
        /// </summary>
        public delegate NativeConicSlopeEnumeratorBase Generator();
    } // end of ConicSlopeEnumerable
} // end of Bentley.RalmeNo.SDK namespace
