#region

using System.Collections;
using System.Collections.Generic;
using GM = Bentley.RalmeNo.GeometryModel.SDK;

#endregion

namespace Bentley.RalmeNo.SDK
{
    /// <summary>
    /// Enumerable over the flow model components of a collection, or of a collection produced by a generator.
    /// </summary>
    internal class FlowModelComponentEnumerable : IEnumerable<GM.FlowModelComponent>
    {
        private FlowModelComponentAdaptorBase m_col;
        /// <summary>
        /// A non-null generator wins over m_col, giving every enumeration its own adaptor.
        /// </summary>
        private Generator m_generator;

        /// <summary>
        /// Clears the generator, so all enumerators created later share this one adaptor and its
        /// position.
        /// </summary>
        public FlowModelComponentEnumerable(FlowModelComponentAdaptorBase col)
        {
            m_generator = null;
            m_col = col;
        }

        public virtual IEnumerator<GM.FlowModelComponent> GetEnumeratorExp()
        {
            if (null != m_generator)
            {
                // Calls the generator once per enumerator, so the walks stay independent.
                return new FlowModelComponentEnumerator(m_generator());
            }
            // Every enumerator here wraps the same m_col, so their MoveNext calls advance one
            // shared cursor.
            var enumerator = new FlowModelComponentEnumerator(m_col);
            enumerator.Reset();
            return enumerator;
        }

        IEnumerator<GM.FlowModelComponent> IEnumerable<GM.FlowModelComponent>.GetEnumerator()
        {
            return GetEnumeratorExp();
        }

        /// <summary>
        /// The non-generic call returns the same enumerator as the generic call, so both see the
        /// same items.
        /// </summary>
        public virtual IEnumerator GetEnumerator()
        {
            return GetEnumeratorExp();
        }

        /// <summary>
        /// Creates a new adaptor each time an enumeration starts, when a generator is set.
        /// </summary>
        public delegate FlowModelComponentAdaptorBase Generator();
    } // end of FlowModelComponentEnumerable
} // end of Bentley.RalmeNo.SDK namespace
