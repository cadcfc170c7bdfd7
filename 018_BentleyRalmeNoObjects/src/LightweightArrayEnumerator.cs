using System;
using System.Collections;
using System.Collections.Generic;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Schema;
using Bentley.ECObjects.Lightweight;

namespace Bentley.RalmeNo.Objects
    {
    #region LightweightArrayEnumerator
    /// <summary>
    /// A class implementing IEnumerator&lt;IECPropertyValue&gt; to return properties from LightweightArrayValues
    /// </summary>
    internal sealed class LightweightArrayEnumerator : IEnumerator<IECPropertyValue>
        {
        /// <summary>
        /// Enumerates elements of one LightweightArrayValue; primitive elements share a single
        /// value object, so Current must be read before the next MoveNext.
        /// </summary>
        private LightweightArrayValue m_array = null;
        /// <summary>
        /// Created on the first primitive element and kept across Reset, so one instance serves the
        /// whole life of the enumerator.
        /// </summary>
        private LightweightValue m_lightweightValue = null;
        private IECPropertyValue m_currentPropertyValue = null;
        /// <summary>
        /// Starts one before the first element so the first MoveNext lands on index 0.
        /// </summary>
        private Int32 m_currentIndex = -1;

        internal LightweightArrayEnumerator (LightweightArrayValue array)
            {
            m_array = array;
            m_lightweightValue = null;
            m_currentPropertyValue = null;
            m_currentIndex = -1;
            }

        #region IEnumerator<IECPropertyValue> Members

        public IECPropertyValue Current
            {
            get
                {
                // Null before the first MoveNext and after Reset, so Current throws in those
                // states.
                if (null == m_currentPropertyValue)
                    throw new InvalidOperationException ();
                return m_currentPropertyValue;
                }
            }

        #endregion

        #region IEnumerator Members

        object IEnumerator.Current
            {
            get
                {
                if (null == m_currentPropertyValue)
                    throw new InvalidOperationException ();

                return m_currentPropertyValue;
                }
            }

        /// <summary>
        /// Advances the enumerator to the next element of the array
        /// </summary>
        /// <returns>true if successful, false otherwise</returns>
        public Boolean MoveNext ()
            {
            // Pre-increment moves the index even when it returns false, so repeated calls past the
            // end keep growing it.
            if (++m_currentIndex >= m_array.Count)
                return false;

            // For primitive arrays, it is very memory expensive when iterating thru elements to get IECPropertyValue of each element.
            // Therefore to cut memory usage, we pass back a single IECPropertyValue instance that we constantly update to the current element.
            // Using a LightweightValue is little tricky but this is assuming that clients of this enumerator gets the IECPropertyValue by using the IECPropertyValue.Value property, 
            // and not the LightweightValue.PrimitiveValue because the latter gets mangled in this approach to reduce memory usage.

            if (((IECArrayType)m_array.Type).ElementType is IECPrimitiveType)
                {
                // Only grab this once.
                if (null == m_lightweightValue)
                    m_lightweightValue = new LightweightValue (m_array, (LightweightProperty)this.m_array.Property, m_currentIndex);
                else
                    m_lightweightValue.SetArrayIndex (m_currentIndex);

                // For primitive arrays every step returns this same object, so a reference kept
                // from an earlier step now points at the current index.
                m_currentPropertyValue = m_lightweightValue;
                }
            else
                {
                // Non-primitive elements are fetched individually, so each step yields a separate
                // value.
                m_currentPropertyValue = m_array[m_currentIndex];
                }

            // A null element ends the enumeration early, even if later indexes exist.
            return !(null == m_currentPropertyValue);
            }

        /// <summary>
        /// Resets the enumerator
        /// </summary>
        public void Reset ()
            {
            // The shared lightweight value is kept, so iteration after Reset reuses it via
            // SetArrayIndex.
            m_currentPropertyValue = null;
            m_currentIndex = -1;
            }

        #endregion

        #region IDisposable Members

        /// <summary>
        /// Releases resources that are not managed by the .NET framework. In this case,
        /// there are no unmanaged resources.
        /// </summary>
        public void Dispose ()
            {
            // no unmanaged resources.
            }

        #endregion
        }
    #endregion
    }
