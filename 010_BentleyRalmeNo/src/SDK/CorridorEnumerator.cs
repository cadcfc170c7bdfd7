/*
 * Exposes a NativeCollection as an IEnumerator of corridors. The wrapper keeps no position of its
 * own: MoveNext, Reset and Current move and read the cursor held by m_col.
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
    /// Enumerator over the corridors of a collection.
    /// </summary>
    internal class CorridorEnumerator : IEnumerator<GM.Corridor>
    {
        /// <summary>
        /// The collection's own cursor, shared with any other holder of the same object.
        /// </summary>
        private NativeCollection m_col;

        public CorridorEnumerator(NativeCollection col)
        {
            m_col = col;
        }

        GM.Corridor IEnumerator<GM.Corridor>.Current
        {
            // Value comes from m_col.GetCurrent() at the cursor's present position.
            get { return m_col.GetCurrent(); }
        }

        public virtual object Current
        {
            get { return ((IEnumerator<GM.Corridor>) this).Current; }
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
        /// Suppresses finalization only; Dispose(bool) is empty, so m_col stays undisposed.
        /// </summary>
        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }
    } // end of CorridorEnumerator
} // end of Bentley.RalmeNo.SDK namespace
