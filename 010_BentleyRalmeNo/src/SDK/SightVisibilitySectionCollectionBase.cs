/*
 * Native-backed cursor over sight visibility sections. It holds a native collection pointer and
 * forwards rewind and advance to native routines shared by all collection kinds, through a cast to
 * their common base.
 */
using System;

namespace Bentley.RalmeNo.SDK
{
    using unsafe NativeCollectionBase = Bentley.Cif.SDK.ObjectCollectionBase;
    using System;
    using Bentley;

    internal abstract partial class SightVisibilitySectionCollectionBase : IDisposable
    {
        /// <summary>
        /// May be null; Reset then does nothing and MoveNext reports false.
        /// </summary>
        private unsafe Bentley.Cif.SDK.NativeSightVisibilitySectionCollection* m_col;
        internal unsafe void Reset()
        {
            Bentley.Cif.SDK.NativeSightVisibilitySectionCollection* thisPtr = m_col;
            if (thisPtr != null)
            {
                Module1.aur((NativeCollectionBase*)thisPtr);
            }
            GC.KeepAlive(this);
        }
        internal unsafe bool MoveNext()
        {
            Bentley.Cif.SDK.NativeSightVisibilitySectionCollection* thisPtr = m_col;
            if (thisPtr != null)
            {
                bool resultTmp = Module1.aus((NativeCollectionBase*)thisPtr);
                GC.KeepAlive(this);
                return resultTmp;
            }
            GC.KeepAlive(this);
            return false;
        }

        protected virtual void Dispose(bool disposing)
        {
            if (disposing)
            {
                // Release runs only when disposing is true, which is what the public Dispose
                // passes.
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
