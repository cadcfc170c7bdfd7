/*
 * Exposes a DesignSpeedCollectionCursor as an enumerable of DesignSpeed, with both the generic and
 * non-generic GetEnumerator routed through GetEnumeratorExp.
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
    /// A ReadOnly collection of value DesignSpeed
    /// </summary>
    internal class DesignSpeedEnumerable : IEnumerable<Bentley.RalmeNo.GeometryModel.SDK.DesignSpeed>
        {
        DesignSpeedCollectionCursor m_col;
        public delegate DesignSpeedCollectionCursor Generator();
        Generator m_generator;
        /// <summary>
        /// The constructor leaves the generator null and keeps the given cursor.
        /// </summary>
        public DesignSpeedEnumerable(DesignSpeedCollectionCursor col) { m_generator = null; m_col = col;}
        /// <summary>
        /// A set generator yields a fresh cursor per call, which is wrapped without a Reset;
        /// otherwise each call wraps the same stored cursor object and calls Reset on the new
        /// enumerator before returning it.
        /// </summary>
        public virtual IEnumerator<Bentley.RalmeNo.GeometryModel.SDK.DesignSpeed> GetEnumeratorExp() 
            {
            if (null != m_generator)             {
                return new SDK.DesignSpeedEnumerator(m_generator());
            }
            var enumerator = new SDK.DesignSpeedEnumerator(m_col);
            enumerator.Reset();
            return enumerator;
            }
        IEnumerator<Bentley.RalmeNo.GeometryModel.SDK.DesignSpeed> IEnumerable<Bentley.RalmeNo.GeometryModel.SDK.DesignSpeed>.GetEnumerator() { return  GetEnumeratorExp (); }
        public virtual System.Collections.IEnumerator GetEnumerator() { return  GetEnumeratorExp (); }
        }
    }
