/*
 * Declares the managed long section space, which passes its native pointer up to GeometricSpace as
 * a native geometric space, and the native-cursor base for item collections. The cursor keeps a
 * native item collection pointer. Reset and MoveNext cast it to the shared native collection base
 * before calling the native rewind and advance routines. Dispose(true) runs Release and then
 * suppresses finalization.
 */
using System;

namespace Bentley.RalmeNo.GeometryModel.SDK
{
    using unsafe NativeLongSectionSpace = Bentley.Cif.GeometryModel.SDK.LongSectionSpace;
    using unsafe NativeGeometricSpace = Bentley.Cif.GeometryModel.SDK.GeometricSpace;

    /// <summary>
    /// Strongly typed base class for long section spaces.
    /// </summary>
    public abstract class LongSectionSpace : GeometricSpace
    {
        /// <summary>
        /// Constructor for internal use only.
        /// </summary>
        /// <param name="native"></param>
        internal unsafe LongSectionSpace(NativeLongSectionSpace* native)
        : base((NativeGeometricSpace*)native)
        {
        }
    }
}

namespace Bentley.RalmeNo.SDK
{
    using unsafe NativeCollectionBase = Bentley.Cif.SDK.ObjectCollectionBase;
    using System;
    using Bentley;

    internal abstract partial class ItemCollectionBase : IDisposable
    {
        private unsafe Bentley.Cif.SDK.NativeItemCollection* m_col;
        internal unsafe void Reset()
        {
            Bentley.Cif.SDK.NativeItemCollection* thisPtr = m_col;
            if (thisPtr != null)
            {
                Module1.aur((NativeCollectionBase*)thisPtr);
            }
            // Keeps this wrapper reachable until the native call has returned, so the GC cannot
            // collect it while m_col is still in use.
            GC.KeepAlive(this);
        }
        internal unsafe bool MoveNext()
        {
            Bentley.Cif.SDK.NativeItemCollection* thisPtr = m_col;
            if (thisPtr != null)
            {
                bool resultTmp = Module1.aus((NativeCollectionBase*)thisPtr);
                GC.KeepAlive(this);
                return resultTmp;
            }
            GC.KeepAlive(this);
            // A null collection reads as an empty one.
            return false;
        }

        protected virtual void Dispose(bool disposing)
        {
            if (disposing)
            {
                Release();
            }
        }

        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }
    }
}
