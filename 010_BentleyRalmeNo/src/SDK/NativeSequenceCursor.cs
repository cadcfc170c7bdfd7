/*
 * Holds a pointer to a native sequence collection and steps through it: Reset and MoveNext pass
 * the pointer to native calls only when it is non-null, and explicit disposal releases it through
 * ReleaseCollection.
 */
using System;
using System.Runtime.InteropServices;

namespace Bentley.RalmeNo.SDK
{
    /// <summary>
    /// Cursor over a native sequence collection.
    /// </summary>
    internal abstract partial class NativeSequenceCursor : IDisposable
    {
        private unsafe Bentley.Cif.SDK.NativeSequenceCollection* m_col;

        internal unsafe void Reset()
        {
            Bentley.Cif.SDK.NativeSequenceCollection* col = m_col;
            if (col != null)
                global::Module1.aur((Bentley.Cif.SDK.ObjectCollectionBase*)col);
            GC.KeepAlive(this);
        }

        [return: MarshalAs(UnmanagedType.U1)]
        internal unsafe bool MoveNext()
        {
            // Stays false when no collection is held, so MoveNext then reports the end at once.
            bool moved = false;
            Bentley.Cif.SDK.NativeSequenceCollection* col = m_col;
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

        /// <summary>
        /// Runs the disposing path first, then tells the runtime not to finalize this object
        /// because disposal has already run.
        /// </summary>
        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }
    }
}
