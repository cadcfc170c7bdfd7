#region

using System.Collections;
using System.Collections.Generic;
using GM = Bentley.RalmeNo.GeometryModel.SDK;

#endregion

namespace Bentley.RalmeNo.SDK
{
    /// <summary>
    /// Enumerable over the point entity 2d items of a collection, or of a collection produced by a generator.
    /// </summary>
    internal class PointEntity2dEnumerable : IEnumerable<GM.PointEntity2d>
    {
        private PointEntity2dAdaptorBase m_col;
        /// <summary>
        /// When this is set, it takes precedence over m_col, giving each enumerator its own freshly
        /// produced collection.
        /// </summary>
        private Generator m_generator;

        /// <summary>
        /// Stores the adaptor without a generator. Every enumerator created later then wraps this
        /// same adaptor instance.
        /// </summary>
        public PointEntity2dEnumerable(PointEntity2dAdaptorBase col)
        {
            m_generator = null;
            m_col = col;
        }

        public virtual IEnumerator<GM.PointEntity2d> GetEnumeratorExp()
        {
            if (null != m_generator)
            {
                // A generator call yields a new adaptor, so enumerators obtained this way do not
                // share a position.
                return new PointEntity2dEnumerator(m_generator());
            }
            // All enumerators created here share m_col, so moving or resetting one also moves the
            // others.
            var enumerator = new PointEntity2dEnumerator(m_col);
            enumerator.Reset();
            return enumerator;
        }

        IEnumerator<GM.PointEntity2d> IEnumerable<GM.PointEntity2d>.GetEnumerator()
        {
            return GetEnumeratorExp();
        }

        /// <summary>
        /// The non-generic enumerator is the same object as the generic one, so both follow the
        /// same cursor.
        /// </summary>
        public virtual IEnumerator GetEnumerator()
        {
            return GetEnumeratorExp();
        }

        /// <summary>
        /// Produces a new adaptor for each enumeration when a generator is used.
        /// </summary>
        public delegate PointEntity2dAdaptorBase Generator();
    } // end of PointEntity2dEnumerable
} // end of Bentley.RalmeNo.SDK namespace
