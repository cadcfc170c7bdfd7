using System;

namespace Bentley.RalmeNo.SDK
{
    /// <summary>
    /// Untyped (internal) enumerator for Collection
    /// </summary>
    internal abstract partial class NativeCollection : IDisposable
    {
        /// <summary>
        /// A null pointer means an empty collection. Reset then does nothing and MoveNext returns
        /// false, with no native call made.
        /// </summary>
        private unsafe Bentley.Cif.SDK.ko* m_col;

        /// <summary>
        /// Reset the enumerator
        /// </summary>
        internal unsafe void Reset()
        {
            unsafe
            {
                // The null check keeps the native call from ever receiving a null collection.
                if (m_col != null)
                    global::Module1.aur((Bentley.Cif.SDK.ObjectCollectionBase*)m_col);
                // Keeps this wrapper reachable until the native reset has returned, so it cannot
                // be collected while m_col is in use.
                GC.KeepAlive(this);
            }
        }
        /// <summary>
        /// Advance the enumerator
        /// </summary>
        /// <returns>False if no more objects are in this collection</returns>
        internal unsafe Boolean MoveNext()
        {
            unsafe
            {
                if (m_col != null)
                {
                    // The native result is stored first so that the keep-alive runs before the
                    // method returns.
                    Boolean moved = global::Module1.aus((Bentley.Cif.SDK.ObjectCollectionBase*)m_col);
                    GC.KeepAlive(this);
                    return moved;
                }
                else
                {
                    // The null branch also calls KeepAlive so both paths behave alike, even though
                    // no native call is made here.
                    GC.KeepAlive(this);
                    return false;
                }
            }
        }

        #region IDisposable implementation
        protected virtual void Dispose(Boolean disposing)
        {
            // Cleanup happens only on an explicit Dispose. A call with disposing false, which is
            // the finalizer convention, does nothing here.
            if (disposing)
            {
                cxj();
            }
        }
        /// <summary>
        /// Dispose the resources held by this object.
        /// </summary>
        public void Dispose()
        {
            Dispose(true);
            // Suppressing finalization after Dispose(true) stops any finalizer from running
            // cleanup a second time.
            GC.SuppressFinalize(this);
        }
        #endregion
    }
}
