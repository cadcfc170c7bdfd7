/*
 * Makes a CivilCell collection base usable with foreach. Both GetEnumerator forms go through
 * GetEnumeratorExp, which wraps either a collection made by the generator or the stored one in a
 * CivilCellEnumerator.
 */
using Bentley.Cif.SDK;
using System.Runtime.CompilerServices;
using System.Collections;
using System.Collections.Generic;


namespace Bentley.RalmeNo.SDK
{
    #region CivilCell

    /// <summary>   IEnumerable Class for collection of CivilCell </summary>
    /// Provides support for enumerating the collections by non native code.
    internal class CivilCellEnumerable : System.Collections.Generic.IEnumerable<Bentley.RalmeNo.GeometryModel.SDK.CivilCell>
    {
        private Bentley.RalmeNo.SDK.CivilCellCollectionBase m_col;
        /// <summary>
        /// Null after construction; a set delegate gives each enumerator its own collection.
        /// </summary>
        private Generator m_generator;

        // Constructor
        public CivilCellEnumerable(Bentley.RalmeNo.SDK.CivilCellCollectionBase col)
        {
            m_generator=null;
            m_col = col;
        }

        public virtual System.Collections.Generic.IEnumerator<Bentley.RalmeNo.GeometryModel.SDK.CivilCell> GetEnumeratorExp()
        {
            if (null != m_generator)
            {
                // A generated collection is wrapped as is, with no Reset.
                return new  CivilCellEnumerator (m_generator());
            }
            var enumerator = new  CivilCellEnumerator (m_col);
            // Reset before returning, because m_col is the same object for every enumerator this
            // class hands out and may already have been walked.
            enumerator.Reset();
            return enumerator;
        }

    #region IEnumerable<CivilCell> Members
        System.Collections.Generic.IEnumerator<Bentley.RalmeNo.GeometryModel.SDK.CivilCell> System.Collections.Generic.IEnumerable<Bentley.RalmeNo.GeometryModel.SDK.CivilCell>.GetEnumerator()
        {
            return GetEnumeratorExp();
        }
    #endregion

    #region IEnumerable Members
        public virtual System.Collections.IEnumerator GetEnumerator()
        {
            return GetEnumeratorExp();
        }
    #endregion
        
        #region Generator
        public delegate Bentley.RalmeNo.SDK.CivilCellCollectionBase Generator();
        #endregion
    };
    #endregion
}
