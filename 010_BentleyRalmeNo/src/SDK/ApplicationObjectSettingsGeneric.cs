/*
 * Lets managed code walk a native-backed collection of ApplicationObjectSettings with foreach. The
 * enumerable returns an enumerator that forwards Current, MoveNext and Reset to an adaptor
 * enumerator, and that adaptor holds the position, so enumerators built on the same adaptor share
 * one position. No Reset is made before an enumerator is handed out, so iteration starts wherever
 * the adaptor stands.
 */
using System.Runtime.InteropServices;
using System.Runtime.ExceptionServices;
using System;
using System.Collections;
using System.Collections.Generic;


namespace Bentley.RalmeNo.SDK
{
    #region ApplicationObjectSettings

    /// <summary>   Iterator Class for collection of ApplicationObjectSettings </summary>
    internal class ApplicationObjectSettingsEnumerator2: IEnumerator<Bentley.RalmeNo.GeometryModel.SDK.ApplicationObjectSettings>
    {
        /// <summary>
        /// Not owned: nothing here disposes the adaptor, so whoever created it must release it.
        /// </summary>
        private Bentley.RalmeNo.SDK.ApplicationObjectSettingsAdaptorEnumerator m_col;
        public ApplicationObjectSettingsEnumerator2(Bentley.RalmeNo.SDK.ApplicationObjectSettingsAdaptorEnumerator col)
        {
            m_col = col;
        }

        #region IEnumerator<ApplicationObjectSettings> Members

        /// <summary>
        /// Explicit implementation reading the adaptor's GetCurrent; its value before the first
        /// MoveNext or past the end is whatever the adaptor gives.
        /// </summary>
        Bentley.RalmeNo.GeometryModel.SDK.ApplicationObjectSettings IEnumerator<Bentley.RalmeNo.GeometryModel.SDK.ApplicationObjectSettings>.Current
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
                // Casts to the generic interface to reach the explicit Current above, so both
                // views return the same object.
                return ((IEnumerator<Bentley.RalmeNo.GeometryModel.SDK.ApplicationObjectSettings>)this).Current;
            }
        }

        public void Reset()
        {
         m_col.Reset();
        }

        [return: MarshalAs (UnmanagedType.U1)] 
        public bool MoveNext()
        {
        return m_col.MoveNext ();
        }

        [HandleProcessCorruptedStateExceptions]
        protected virtual void Dispose([MarshalAs (UnmanagedType.U1)]bool disposing) 
        {
        }
        /// <summary>
        /// Dispose(true) runs an empty body, so the adaptor stays alive after the enumerator is
        /// disposed.
        /// </summary>
        public void Dispose()
        {
            Dispose( true );
            System.GC.SuppressFinalize( this );
        }
        #endregion
    };
    /// <summary>   IEnumerable Class for collection of ApplicationObjectSettings </summary>
    /// Provides support for enumerating the collections by non native code.
    internal class ApplicationObjectSettingsEnumerable : System.Collections.Generic.IEnumerable<Bentley.RalmeNo.GeometryModel.SDK.ApplicationObjectSettings>
    {
        private Bentley.RalmeNo.SDK.ApplicationObjectSettingsAdaptorEnumerator m_col;
        /// <summary>
        /// Null after construction; when it holds a delegate, each enumerator gets its own adaptor
        /// from it instead of sharing m_col.
        /// </summary>
        private Generator m_generator;

        // Constructor
        public ApplicationObjectSettingsEnumerable(Bentley.RalmeNo.SDK.ApplicationObjectSettingsAdaptorEnumerator col)
        {
            m_generator=null;
            m_col = col;
        }

        public virtual System.Collections.Generic.IEnumerator<Bentley.RalmeNo.GeometryModel.SDK.ApplicationObjectSettings> GetEnumeratorExp()
        {
            if (null != m_generator)
            {
                return new  ApplicationObjectSettingsEnumerator2 (m_generator());
            }
            // This path wraps the same m_col in every enumerator and does not reset it first.
            return new  ApplicationObjectSettingsEnumerator2 (m_col);
        }

    #region IEnumerable<ApplicationObjectSettings> Members
        System.Collections.Generic.IEnumerator<Bentley.RalmeNo.GeometryModel.SDK.ApplicationObjectSettings> System.Collections.Generic.IEnumerable<Bentley.RalmeNo.GeometryModel.SDK.ApplicationObjectSettings>.GetEnumerator()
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
        public delegate Bentley.RalmeNo.SDK.ApplicationObjectSettingsAdaptorEnumerator Generator();
        #endregion
    };
    #endregion
}
