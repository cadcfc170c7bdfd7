/*
 * Wraps a NativeConicSlopeEnumeratorBase as an IEnumerator of conic slopes, with every member
 * forwarding to m_col. ConicSlopeEnumerable calls Reset right after building one over its stored
 * collection, so each enumeration starts from the beginning even if that collection was walked
 * before.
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
    /// Enumerator over the conic slopes of a collection.
    /// </summary>
    internal class ConicSlopeEnumerator : IEnumerator<GM.ConicSlope>
    {
        /// <summary>
        /// Holds the position; this class adds no state of its own.
        /// </summary>
        private NativeConicSlopeEnumeratorBase m_col;

        public ConicSlopeEnumerator(NativeConicSlopeEnumeratorBase col)
        {
            m_col = col;
        }

        GM.ConicSlope IEnumerator<GM.ConicSlope>.Current
        {
            get { return m_col.GetCurrent(); }
        }

        public virtual object Current
        {
            // Same item as the typed Current, read through m_col.GetCurrent().
            get { return ((IEnumerator<GM.ConicSlope>) this).Current; }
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
        /// Leaves m_col alone, because the Dispose(bool) overload does nothing.
        /// </summary>
        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }
    } // end of ConicSlopeEnumerator
} // end of Bentley.RalmeNo.SDK namespace
