/*
 * Wraps a FlowModelComponentAdaptorBase as an IEnumerator of flow model components, forwarding
 * every member to m_col. FlowModelComponentEnumerable calls Reset immediately after creating one
 * over its stored collection, so each enumeration restarts from the first item.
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
    /// Enumerator over the flow model components of a collection.
    /// </summary>
    internal class FlowModelComponentEnumerator : IEnumerator<GM.FlowModelComponent>
    {
        /// <summary>
        /// Owns the cursor; two enumerators over the same m_col share one position.
        /// </summary>
        private FlowModelComponentAdaptorBase m_col;

        public FlowModelComponentEnumerator(FlowModelComponentAdaptorBase col)
        {
            m_col = col;
        }

        GM.FlowModelComponent IEnumerator<GM.FlowModelComponent>.Current
        {
            get { return m_col.GetCurrent(); }
        }

        public virtual object Current
        {
            // Same element as the typed Current, via m_col.GetCurrent().
            get { return ((IEnumerator<GM.FlowModelComponent>) this).Current; }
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
        /// Only suppresses finalization; Dispose(bool) is empty, so m_col is not released here.
        /// </summary>
        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }
    } // end of FlowModelComponentEnumerator
} // end of Bentley.RalmeNo.SDK namespace
