/*
 * Presents a PointEntity2dAdaptorBase as an IEnumerator of point entity 2d items, with every
 * member forwarding to m_col. PointEntity2dEnumerable resets the cursor right after creating one
 * over its stored collection, so each new enumeration begins at the start.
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
    /// Enumerator over the point entity 2d items of a collection.
    /// </summary>
    internal class PointEntity2dEnumerator : IEnumerator<GM.PointEntity2d>
    {
        /// <summary>
        /// Holds the cursor; the wrapper itself keeps no state.
        /// </summary>
        private PointEntity2dAdaptorBase m_col;

        public PointEntity2dEnumerator(PointEntity2dAdaptorBase col)
        {
            m_col = col;
        }

        GM.PointEntity2d IEnumerator<GM.PointEntity2d>.Current
        {
            get { return m_col.GetCurrent(); }
        }

        public virtual object Current
        {
            // Routes through the typed Current, so both return m_col.GetCurrent().
            get { return ((IEnumerator<GM.PointEntity2d>) this).Current; }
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
        /// Suppresses finalization only; m_col is not disposed, because Dispose(bool) has no body.
        /// </summary>
        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }
    } // end of PointEntity2dEnumerator
} // end of Bentley.RalmeNo.SDK namespace
