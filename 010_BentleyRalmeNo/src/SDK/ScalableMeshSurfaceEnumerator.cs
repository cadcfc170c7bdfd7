/*
 * Exposes a ScalableMeshSurfaceAdaptorBase as a standard IEnumerator of scalable mesh surfaces.
 * Current, Reset and MoveNext all forward to m_col, so the position lives in the wrapped object,
 * not here.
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
    /// Enumerator over the scalable mesh surfaces of a collection.
    /// </summary>
    internal class ScalableMeshSurfaceEnumerator : IEnumerator<GM.ScalableMeshSurface>
    {
        /// <summary>
        /// Shared cursor: advancing the same m_col elsewhere also moves this enumerator.
        /// </summary>
        private ScalableMeshSurfaceAdaptorBase m_col;

        public ScalableMeshSurfaceEnumerator(ScalableMeshSurfaceAdaptorBase col)
        {
            m_col = col;
        }

        GM.ScalableMeshSurface IEnumerator<GM.ScalableMeshSurface>.Current
        {
            get { return m_col.GetCurrent(); }
        }

        public virtual object Current
        {
            // Reaches the typed Current, so both views return m_col.GetCurrent().
            get { return ((IEnumerator<GM.ScalableMeshSurface>) this).Current; }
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
        /// Suppresses finalization only; the Dispose(bool) overload is empty, so m_col stays
        /// undisposed.
        /// </summary>
        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }
    } // end of ScalableMeshSurfaceEnumerator
} // end of Bentley.RalmeNo.SDK namespace
