/*
 * Exposes a SpeedLimitCollectionCursor as an enumerable of SpeedLimit, sending both GetEnumerator
 * forms through the one GetEnumeratorExp method.
 */
#pragma warning disable 1591, 1573, 0114

using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;
using System.Diagnostics.Contracts;
using Bentley.ECObjects.Instance;

//-----------------------------------------------------------------------------------------

namespace Bentley.RalmeNo.SDK
{
    /// <summary>
    /// A ReadOnly collection of value SpeedLimit
    /// </summary>
    internal class SpeedLimitEnumerable : IEnumerable<Bentley.RalmeNo.GeometryModel.SDK.SpeedLimit>
        {
        SpeedLimitCollectionCursor m_col;
        public delegate SpeedLimitCollectionCursor Generator();
        Generator m_generator;
        /// <summary>
        /// The constructor clears the generator and keeps the supplied cursor.
        /// </summary>
        public SpeedLimitEnumerable(SpeedLimitCollectionCursor col) { m_generator = null; m_col = col;}
        /// <summary>
        /// If a generator is set, each call wraps the cursor it produces, with no reset; otherwise
        /// the same stored cursor object is wrapped on every call and Reset is invoked on the new
        /// enumerator first.
        /// </summary>
        public virtual IEnumerator<Bentley.RalmeNo.GeometryModel.SDK.SpeedLimit> GetEnumeratorExp() 
            {
            if (null != m_generator)             {
                return new SDK.SpeedLimitEnumerator(m_generator());
            }
            var enumerator = new SDK.SpeedLimitEnumerator(m_col);
            enumerator.Reset();
            return enumerator;
            }
        IEnumerator<Bentley.RalmeNo.GeometryModel.SDK.SpeedLimit> IEnumerable<Bentley.RalmeNo.GeometryModel.SDK.SpeedLimit>.GetEnumerator() { return  GetEnumeratorExp (); }
        public virtual System.Collections.IEnumerator GetEnumerator() { return  GetEnumeratorExp (); }
        }
    }
