/*
 * Adapts a native template drop enumerator to IEnumerator of TemplateDrop so foreach can walk
 * template drops; the wrapped object keeps the position and every call is forwarded to it.
 */
using System.Runtime.InteropServices;
using System.Runtime.ExceptionServices;
using System;
using System.Collections;
using System.Collections.Generic;


namespace Bentley.RalmeNo.SDK
{
    #region TemplateDrop

    /// <summary>   Iterator Class for collection of TemplateDrop </summary>
    internal class TemplateDropEnumerator: IEnumerator<Bentley.RalmeNo.GeometryModel.SDK.TemplateDrop>
    {
        /// <summary>
        /// Not owned: disposing this enumerator leaves it alive.
        /// </summary>
        private Bentley.RalmeNo.SDK.NativeTemplateDropEnumeratorBase m_col;
        public TemplateDropEnumerator(Bentley.RalmeNo.SDK.NativeTemplateDropEnumeratorBase col)
        {
            m_col = col;
        }

        #region IEnumerator<TemplateDrop> Members

        Bentley.RalmeNo.GeometryModel.SDK.TemplateDrop IEnumerator<Bentley.RalmeNo.GeometryModel.SDK.TemplateDrop>.Current
        {
            get
            {
                // Read directly from GetCurrent, so its value before the first MoveNext depends on
                // the wrapped object.
                return m_col.GetCurrent ();
            }
        }

        #endregion

        #region IEnumerator Members

        public object Current
        {
            get
            {
                // Goes through the generic interface so both Current views agree.
                return ((IEnumerator<Bentley.RalmeNo.GeometryModel.SDK.TemplateDrop>)this).Current;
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
        /// Dispose(true) does nothing here; the call to SuppressFinalize follows the usual dispose
        /// pattern.
        /// </summary>
        public void Dispose()
        {
            Dispose( true );
            System.GC.SuppressFinalize( this );
        }
        #endregion
    };
    #endregion
}
