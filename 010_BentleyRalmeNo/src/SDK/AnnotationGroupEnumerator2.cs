/*
 * Adapts an AnnotationGroupEnumerator to the standard IEnumerator of annotation groups. Every
 * member forwards to the wrapped m_col, which holds the cursor. AnnotationGroupEnumerable builds
 * one per GetEnumerator call without calling Reset, so the starting position is whatever m_col's
 * cursor holds.
 */
#region

using System;
using System.Collections.Generic;
using System.Runtime.ExceptionServices;
using System.Runtime.InteropServices;
using GM = Bentley.RalmeNo.GeometryModel.SDK;

#endregion

namespace Bentley.RalmeNo.SDK
{
    /// <summary>
    /// Enumerator over the annotation groups of a collection.
    /// </summary>
    internal class AnnotationGroupEnumerator2 : IEnumerator<GM.AnnotationGroup>
    {
        /// <summary>
        /// This is the only state the class has; it keeps no position of its own.
        /// </summary>
        private AnnotationGroupEnumerator m_col;

        public AnnotationGroupEnumerator2(AnnotationGroupEnumerator col)
        {
            m_col = col;
        }

        GM.AnnotationGroup IEnumerator<GM.AnnotationGroup>.Current
        {
            get { return m_col.GetCurrent(); }
        }

        public virtual object Current
        {
            // Goes through the typed Current, so both views return the same item from
            // m_col.GetCurrent().
            get { return ((IEnumerator<GM.AnnotationGroup>) this).Current; }
        }

        public virtual void Reset()
        {
            m_col.Reset();
        }

        [return: MarshalAs(UnmanagedType.U1)]
        public virtual bool MoveNext()
        {
            return m_col.MoveNext();
        }

        [HandleProcessCorruptedStateExceptions]
        protected virtual void Dispose([MarshalAs(UnmanagedType.U1)] bool disposing)
        {
        }

        /// <summary>
        /// Only suppresses finalization; m_col is left undisposed because the Dispose(bool)
        /// overload is empty.
        /// </summary>
        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }
    } // end of AnnotationGroupEnumerator2
} // end of Bentley.RalmeNo.SDK namespace
