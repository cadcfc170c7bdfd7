/*
 * Wraps a native cross section drawing space as a managed entity and defines the native-cursor
 * side of a cross section collection. The entity stores nothing itself: the base class holds the
 * native pointer, and GetNativeP casts it back. The collection base keeps a pointer to a native
 * collection and casts it to the shared native collection base. It forwards Reset and MoveNext to
 * native routines, so the same rewind and advance code serves every collection kind.
 */
using System;

namespace Bentley.RalmeNo.GeometryModel.SDK
{
    using unsafe NativeCrossSectionDrawingSpace = Bentley.Cif.GeometryModel.SDK.CrossSectionDrawingSpace;

    /// <summary>
    /// Strongly typed base class for cross section drawing spaces.
    /// </summary>
    public abstract class CrossSectionDrawingSpace : FeaturizedModelEntity
    {
        /// <summary>
        /// Constructor for internal use only.
        /// </summary>
        /// <param name="native"></param>
        protected internal unsafe CrossSectionDrawingSpace(NativeCrossSectionDrawingSpace* native)
        : base((Cif.SDK.ConsensusItem*)native)
        {
        }

        /// <summary>
        /// The cast is valid only because the constructor received a pointer of this type.
        /// </summary>
        internal unsafe NativeCrossSectionDrawingSpace* GetNativeP()
        {
            return (NativeCrossSectionDrawingSpace*)this.m_native;
        }
    }
}

namespace Bentley.RalmeNo.SDK
{
    using unsafe NativeCollectionBase = Bentley.Cif.SDK.ObjectCollectionBase;
    using System;
    using Bentley;

    internal abstract partial class CrossSectionCollectionBase : IDisposable
    {
        private unsafe Bentley.Cif.SDK.NativeCrossSectionCollection* m_col;
        internal unsafe void Reset()
        {
            Bentley.Cif.SDK.NativeCrossSectionCollection* thisPtr = m_col;
            if (thisPtr != null)
            {
                Module1.aur((NativeCollectionBase*)thisPtr);
            }
            GC.KeepAlive(this);
        }
        internal unsafe bool MoveNext()
        {
            Bentley.Cif.SDK.NativeCrossSectionCollection* thisPtr = m_col;
            if (thisPtr != null)
            {
                bool resultTmp = Module1.aus((NativeCollectionBase*)thisPtr);
                GC.KeepAlive(this);
                return resultTmp;
            }
            GC.KeepAlive(this);
            // Without a native collection there is nothing to step through, so enumeration ends at
            // once.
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
