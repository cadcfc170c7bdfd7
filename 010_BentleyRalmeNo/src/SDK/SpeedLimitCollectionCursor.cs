/*
 * Holds a pointer to a native speed limit collection and steps through it: Reset and MoveNext pass
 * the pointer to native calls only when it is non-null, and explicit disposal releases it through
 * ReleaseCollection.
 */
using System;
using System.Runtime.InteropServices;

namespace Bentley.RalmeNo.SDK
{
    /// <summary>
    /// Cursor over a native collection of speed limits.
    /// </summary>
    internal abstract partial class SpeedLimitCollectionCursor : IDisposable
    {
        private unsafe Bentley.Cif.SDK.SpeedLimitCollection* m_col;

        internal unsafe void Reset()
        {
            Bentley.Cif.SDK.SpeedLimitCollection* col = m_col;
            if (col != null)
                global::Module1.aur((Bentley.Cif.SDK.ObjectCollectionBase*)col);
            GC.KeepAlive(this);
        }

        [return: MarshalAs(UnmanagedType.U1)]
        internal unsafe bool MoveNext()
        {
            // With a null collection this stays false, so iteration ends without any native call.
            bool moved = false;
            Bentley.Cif.SDK.SpeedLimitCollection* col = m_col;
            if (col != null)
                moved = global::Module1.aus((Bentley.Cif.SDK.ObjectCollectionBase*)col);
            GC.KeepAlive(this);
            return moved;
        }

        /// <summary>
        /// Only the explicit Dispose path (disposing true) calls ReleaseCollection.
        /// </summary>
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
