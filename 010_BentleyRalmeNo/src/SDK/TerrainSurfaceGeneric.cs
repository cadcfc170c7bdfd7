/*
 * Lets managed code walk a native TerrainSurface collection with foreach. The enumerable wraps a
 * TerrainSurfaceAdaptorBase in an enumerator, resetting it first when it is the stored one, and
 * the enumerator forwards Reset and MoveNext to the adaptor, which calls the native collection.
 * With a null native collection pointer MoveNext returns false on the first call, so foreach runs
 * zero times.
 */
using Bentley.Cif.GeometryModel.SDK;
using Bentley.Cif.SDK;
using System.Runtime.InteropServices;
using System.Runtime.CompilerServices;
using System.Runtime.ExceptionServices;
using System;
using System.Collections;
using System.Collections.Generic;


namespace Bentley.RalmeNo.SDK
{
    #region TerrainSurface

    /// <summary>   Iterator Class for collection of TerrainSurface </summary>
    internal class TerrainSurfaceEnumerator: IEnumerator<Bentley.RalmeNo.GeometryModel.SDK.TerrainSurface>
    {
        /// <summary>
        /// Shared, not owned: disposing the enumerator does not dispose the adaptor, whose own
        /// Dispose calls ReleaseNative.
        /// </summary>
        private Bentley.RalmeNo.SDK.TerrainSurfaceAdaptorBase m_col;
        public TerrainSurfaceEnumerator(Bentley.RalmeNo.SDK.TerrainSurfaceAdaptorBase col)
        {
            m_col = col;
        }

        #region IEnumerator<TerrainSurface> Members

        Bentley.RalmeNo.GeometryModel.SDK.TerrainSurface IEnumerator<Bentley.RalmeNo.GeometryModel.SDK.TerrainSurface>.Current
        {
            get
            {
                return m_col.GetCurrent ();
            }
        }

        #endregion

        #region IEnumerator Members

        public object Current
        {
            get
            {
                return ((IEnumerator<Bentley.RalmeNo.GeometryModel.SDK.TerrainSurface>)this).Current;
            }
        }

        public void Reset()
        {
         // Leads to the native reset, which is skipped when the adaptor's collection pointer is
         // null.
         m_col.Reset();
        }

        [return: MarshalAs (UnmanagedType.U1)] 
        public bool MoveNext()
        {
        // True while the native collection has another object; false past the end or when the
        // adaptor holds no collection.
        return m_col.MoveNext ();
        }

        [HandleProcessCorruptedStateExceptions]
        protected virtual void Dispose([MarshalAs (UnmanagedType.U1)]bool disposing) 
        {
        }
        public void Dispose()
        {
            Dispose( true );
            System.GC.SuppressFinalize( this );
        }
        #endregion
    };
    /// <summary>   IEnumerable Class for collection of TerrainSurface </summary>
    /// Provides support for enumerating the collections by non native code.
    internal class TerrainSurfaceEnumerable : System.Collections.Generic.IEnumerable<Bentley.RalmeNo.GeometryModel.SDK.TerrainSurface>
    {
        private Bentley.RalmeNo.SDK.TerrainSurfaceAdaptorBase m_col;
        /// <summary>
        /// Null after construction; a set delegate gives each enumerator a separate adaptor.
        /// </summary>
        private Generator m_generator;

        // Constructor
        public TerrainSurfaceEnumerable(Bentley.RalmeNo.SDK.TerrainSurfaceAdaptorBase col)
        {
            m_generator=null;
            m_col = col;
        }

        public virtual System.Collections.Generic.IEnumerator<Bentley.RalmeNo.GeometryModel.SDK.TerrainSurface> GetEnumeratorExp()
        {
            if (null != m_generator)
            {
                // A generated adaptor is wrapped without a Reset.
                return new  TerrainSurfaceEnumerator (m_generator());
            }
            var enumerator = new  TerrainSurfaceEnumerator (m_col);
            // m_col is the same adaptor for every enumerator here, so it is rewound to before the
            // first object each time one is handed out.
            enumerator.Reset();
            return enumerator;
        }

    #region IEnumerable<TerrainSurface> Members
        System.Collections.Generic.IEnumerator<Bentley.RalmeNo.GeometryModel.SDK.TerrainSurface> System.Collections.Generic.IEnumerable<Bentley.RalmeNo.GeometryModel.SDK.TerrainSurface>.GetEnumerator()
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
        public delegate Bentley.RalmeNo.SDK.TerrainSurfaceAdaptorBase Generator();
        #endregion
    };
    #endregion
}
