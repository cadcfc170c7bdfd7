/*
 * Holds a pointer to a native design speed collection and steps through it: Reset and MoveNext
 * pass the pointer to native calls only when it is non-null, and explicit disposal releases it
 * through ReleaseCollection.
 */
using System;
using System.Runtime.InteropServices;

namespace Bentley.RalmeNo.SDK
{
    /// <summary>
    /// Cursor over a native collection of design speeds.
    /// </summary>
    internal abstract partial class DesignSpeedCollectionCursor : IDisposable
    {
        private unsafe Bentley.Cif.SDK.DesignSpeedCollection* m_col;

        internal unsafe void Reset()
        {
            Bentley.Cif.SDK.DesignSpeedCollection* col = m_col;
            if (col != null)
                global::Module1.aur((Bentley.Cif.SDK.ObjectCollectionBase*)col);
            // Keeps the cursor reachable until the native call returns, while its pointer is still
            // in use.
            GC.KeepAlive(this);
        }

        [return: MarshalAs(UnmanagedType.U1)]
        internal unsafe bool MoveNext()
        {
            // With a null collection this stays false, so the cursor reports no items.
            bool moved = false;
            Bentley.Cif.SDK.DesignSpeedCollection* col = m_col;
            if (col != null)
                moved = global::Module1.aus((Bentley.Cif.SDK.ObjectCollectionBase*)col);
            GC.KeepAlive(this);
            return moved;
        }

        protected virtual void Dispose([MarshalAs(UnmanagedType.U1)] bool disposing)
        {
            if (disposing)
                ReleaseCollection();
        }

        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }
    }
}
