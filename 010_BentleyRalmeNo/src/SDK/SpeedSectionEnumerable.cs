/*
 * Presents a SpeedSectionCollectionCursor as an enumerable of SpeedSection, where the generic and
 * non-generic GetEnumerator both return the result of GetEnumeratorExp.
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
    /// A ReadOnly collection of value SpeedSection
    /// </summary>
    internal class SpeedSectionEnumerable : IEnumerable<Bentley.RalmeNo.GeometryModel.SDK.SpeedSection>
        {
        SpeedSectionCollectionCursor m_col;
        public delegate SpeedSectionCollectionCursor Generator();
        Generator m_generator;
        /// <summary>
        /// The constructor sets the generator to null and stores the cursor it is given.
        /// </summary>
        public SpeedSectionEnumerable(SpeedSectionCollectionCursor col) { m_generator = null; m_col = col;}
        /// <summary>
        /// A set generator provides a fresh cursor for each call, which is wrapped without a reset;
        /// without it, every call wraps the single stored cursor and calls Reset on the new
        /// enumerator before handing it out.
        /// </summary>
        public virtual IEnumerator<Bentley.RalmeNo.GeometryModel.SDK.SpeedSection> GetEnumeratorExp() 
            {
            if (null != m_generator)             {
                return new SDK.SpeedSectionEnumerator(m_generator());
            }
            var enumerator = new SDK.SpeedSectionEnumerator(m_col);
            enumerator.Reset();
            return enumerator;
            }
        IEnumerator<Bentley.RalmeNo.GeometryModel.SDK.SpeedSection> IEnumerable<Bentley.RalmeNo.GeometryModel.SDK.SpeedSection>.GetEnumerator() { return  GetEnumeratorExp (); }
        public virtual System.Collections.IEnumerator GetEnumerator() { return  GetEnumeratorExp (); }
        }
    }
