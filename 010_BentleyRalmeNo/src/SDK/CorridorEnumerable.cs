/*
 * Makes a NativeCollection of corridors usable with foreach: GetEnumeratorExp wraps a collection
 * in a CorridorEnumerator, and both GetEnumerator forms return that. The collection comes from the
 * generator when one is set, otherwise from the one given to the constructor.
 */
using Bentley.Cif.SDK;
using System.Runtime.CompilerServices;
using System.Collections;
using System.Collections.Generic;


namespace Bentley.RalmeNo.SDK
{
    #region Corridor

    /// <summary>   IEnumerable Class for collection of Corridor </summary>
    /// Provides support for enumerating the collections by non native code.
    internal class CorridorEnumerable : System.Collections.Generic.IEnumerable<Bentley.RalmeNo.GeometryModel.SDK.Corridor>
    {
        private Bentley.RalmeNo.SDK.NativeCollection m_col;
        /// <summary>
        /// Starts null; only a set delegate makes enumerators use a fresh collection.
        /// </summary>
        private Generator m_generator;

        // Constructor
        public CorridorEnumerable(Bentley.RalmeNo.SDK.NativeCollection col)
        {
            m_generator=null;
            m_col = col;
        }

        public virtual System.Collections.Generic.IEnumerator<Bentley.RalmeNo.GeometryModel.SDK.Corridor> GetEnumeratorExp()
        {
            if (null != m_generator)
            {
                return new  CorridorEnumerator (m_generator());
            }
            var enumerator = new  CorridorEnumerator (m_col);
            // The stored collection is shared by all enumerators from this object, so it is reset
            // each time one is handed out; the generator path skips this.
            enumerator.Reset();
            return enumerator;
        }

    #region IEnumerable<Corridor> Members
        System.Collections.Generic.IEnumerator<Bentley.RalmeNo.GeometryModel.SDK.Corridor> System.Collections.Generic.IEnumerable<Bentley.RalmeNo.GeometryModel.SDK.Corridor>.GetEnumerator()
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
        public delegate Bentley.RalmeNo.SDK.NativeCollection Generator();
        #endregion
    };
    #endregion
}
