/*
 * Presents a CivilCellCollectionBase as a standard IEnumerator of civil cells. Current, Reset and
 * MoveNext all forward to m_col, so the cursor lives there and not in this object.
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
    /// Enumerator over the civil cells of a collection.
    /// </summary>
    internal class CivilCellEnumerator : IEnumerator<GM.CivilCell>
    {
        /// <summary>
        /// Shared cursor: any other code holding the same m_col moves this enumerator too.
        /// </summary>
        private CivilCellCollectionBase m_col;

        public CivilCellEnumerator(CivilCellCollectionBase col)
        {
            m_col = col;
        }

        GM.CivilCell IEnumerator<GM.CivilCell>.Current
        {
            get { return m_col.GetCurrent(); }
        }

        public virtual object Current
        {
            // Routes through the typed Current, so both return m_col.GetCurrent().
            get { return ((IEnumerator<GM.CivilCell>) this).Current; }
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
        /// Suppresses finalization only; m_col is not disposed here, since Dispose(bool) has an
        /// empty body.
        /// </summary>
        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }
    } // end of CivilCellEnumerator
} // end of Bentley.RalmeNo.SDK namespace
