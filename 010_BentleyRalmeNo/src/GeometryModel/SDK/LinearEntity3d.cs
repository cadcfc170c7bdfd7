using System;

namespace Bentley.RalmeNo.GeometryModel.SDK
{
    using unsafe NativeLinearEntity3d = Bentley.Cif.GeometryModel.SDK.LinearEntity3d;
    using unsafe NativeLinearElement = Bentley.Cif.LinearGeometry.SDK.LinearElement;
    using Bentley.RalmeNo.SDK;
    using Bentley.RalmeNo.LinearGeometry;

    /// <summary>
    /// Strongly typed base class for all LinearEntity3ds.
    /// </summary>
    public abstract class LinearEntity3d : Linear3dItem
    {
        /// <summary>
        /// Constructor for internal use only.
        /// </summary>
        /// <param name="native"></param>
        protected internal unsafe LinearEntity3d(NativeLinearEntity3d* native)
        : base((Cif.SDK.ConsensusItem*)native) 
        {
        }

        /// <summary>
        /// Assigns geometry to this LinearEntity3d using the given linear element.
        /// </summary>
        /// <param name="linearGeometry">The linear element indicating the geometry</param>
        protected virtual void _AssignGeometry(LinearElement linearGeometry)
        {
        }

        /// <summary>
        /// Assigns geometry to this LinearEntity3d using the given linear element.
        /// </summary>
        /// <param name="linearGeometry">The linear element indicating the geometry</param>
        public void AssignGeometry(LinearElement linearGeometry)
        {
            // Forwards to the virtual hook; the base hook is empty, so without an override the
            // geometry is ignored.
            _AssignGeometry(linearGeometry);
        }
    }
}

namespace Bentley.RalmeNo.SDK
{
    using unsafe NativeCollectionBase = Bentley.Cif.SDK.ObjectCollectionBase;
    using System;
    using Bentley;

    internal abstract partial class LinearEntity3dCollectionBase : IDisposable
    {
        private unsafe Bentley.Cif.SDK.NativeLinear3dCollection* m_col;
        /// <summary>
        /// Rewinds the native 3D linear cursor; a null pointer is skipped rather than dereferenced.
        /// </summary>
        internal unsafe void Reset()
        {
            Bentley.Cif.SDK.NativeLinear3dCollection* thisPtr = m_col;
            if (thisPtr != null)
            {
                Module1.aur((NativeCollectionBase*)thisPtr);
            }
            GC.KeepAlive(this);
        }
        /// <summary>
        /// Returns false both at the end of the list and when no native collection is attached.
        /// </summary>
        internal unsafe bool MoveNext()
        {
            Bentley.Cif.SDK.NativeLinear3dCollection* thisPtr = m_col;
            if (thisPtr != null)
            {
                bool resultTmp = Module1.aus((NativeCollectionBase*)thisPtr);
                GC.KeepAlive(this);
                return resultTmp;
            }
            GC.KeepAlive(this);
            return false;
        }

        /// <summary>
        /// Only the explicit dispose path releases the native list.
        /// </summary>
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
namespace Bentley.RalmeNo.GeometryModel.SDK
{
    using unsafe NativeLinearEntity3dAdaptor = Bentley.Cif.SDK.NativeLinear3dCollection;
    using System;
    using Bentley.RalmeNo.SDK;

    // Adaptor class that will wrap a native collection
    internal class LinearEntity3dAdaptor : LinearEntity3dCollectionBase
    {
        public unsafe LinearEntity3dAdaptor(NativeLinearEntity3dAdaptor* col) : base(col)
        {
        }
    }
}
