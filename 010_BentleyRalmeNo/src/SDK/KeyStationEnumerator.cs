/*
 * Adapts a native key station enumerator to IEnumerator of KeyStation, so foreach can walk key
 * stations; Current, MoveNext and Reset are passed straight to the wrapped object, which holds the
 * position.
 */
using System.Runtime.InteropServices;
using System.Runtime.ExceptionServices;
using System;
using System.Collections;
using System.Collections.Generic;


namespace Bentley.RalmeNo.SDK
{
    #region KeyStation

    /// <summary>   Iterator Class for collection of KeyStation </summary>
    internal class KeyStationEnumerator: IEnumerator<Bentley.RalmeNo.GeometryModel.SDK.KeyStation>
    {
        /// <summary>
        /// Not owned: Dispose leaves it alive, so its creator must release it.
        /// </summary>
        private Bentley.RalmeNo.SDK.NativeKeyStationEnumeratorBase m_col;
        public KeyStationEnumerator(Bentley.RalmeNo.SDK.NativeKeyStationEnumeratorBase col)
        {
            m_col = col;
        }

        #region IEnumerator<KeyStation> Members

        Bentley.RalmeNo.GeometryModel.SDK.KeyStation IEnumerator<Bentley.RalmeNo.GeometryModel.SDK.KeyStation>.Current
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
                // Goes through the generic interface so both Current views return the same object
                // from GetCurrent.
                return ((IEnumerator<Bentley.RalmeNo.GeometryModel.SDK.KeyStation>)this).Current;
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

        /// <summary>
        /// Dispose(true) does no work in this class; a subclass can override it to add release
        /// steps.
        /// </summary>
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
    #endregion
}
