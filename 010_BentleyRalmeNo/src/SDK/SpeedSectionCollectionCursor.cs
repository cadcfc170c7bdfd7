/*
 * Holds a pointer to a native speed section collection and steps through it: Reset and MoveNext
 * pass the pointer to native calls only when it is non-null, and explicit disposal releases it
 * through ReleaseCollection.
 */
using System;
using System.Runtime.InteropServices;

namespace Bentley.RalmeNo.SDK
{
    /// <summary>
    /// Cursor over a native collection of speed sections.
    /// </summary>
    internal abstract partial class SpeedSectionCollectionCursor : IDisposable
    {
        private unsafe Bentley.Cif.SDK.SpeedSectionCollection* m_col;

        internal unsafe void Reset()
        {
            Bentley.Cif.SDK.SpeedSectionCollection* col = m_col;
            if (col != null)
                global::Module1.aur((Bentley.Cif.SDK.ObjectCollectionBase*)col);
            // Keeps the cursor reachable until the native reset returns, while its pointer is in
            // use.
            GC.KeepAlive(this);
        }

        [return: MarshalAs(UnmanagedType.U1)]
        internal unsafe bool MoveNext()
        {
            bool moved = false;
            Bentley.Cif.SDK.SpeedSectionCollection* col = m_col;
            if (col != null)
                moved = global::Module1.aus((Bentley.Cif.SDK.ObjectCollectionBase*)col);
            GC.KeepAlive(this);
            return moved;
        }

        protected virtual void Dispose([MarshalAs(UnmanagedType.U1)] bool disposing)
        {
            // With disposing false nothing is released here.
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
