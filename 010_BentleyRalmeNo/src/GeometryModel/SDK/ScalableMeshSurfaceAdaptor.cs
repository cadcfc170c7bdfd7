using System;
using System.Runtime.InteropServices;
using Bentley.Cif.GeometryModel.SDK;

namespace Bentley.RalmeNo.GeometryModel.SDK
{
/// <summary>
/// Adapts a native  ScalableMeshSurfaceAdaptor object for environments that do not support generic types
/// </summary>
    internal class ScalableMeshSurfaceAdaptor :Bentley.RalmeNo.SDK.ScalableMeshSurfaceAdaptorBase
    {
        /// <summary>
        ///  Internal use constructor for adapting native collection to non generic based systems.
        /// </summary>
        ///
        /// <param name="col">      Pointer to native collection to be adapted. </param>
        ///
        public unsafe ScalableMeshSurfaceAdaptor( Bentley.Cif.SDK.ScalableMeshSurfaceCollection* col) : base (col)
        {
        }
    } // ScalableMeshSurface
}
namespace Bentley.RalmeNo.SDK
{
    /// <summary>   Base class for generic iterators </summary>

    internal abstract partial class ScalableMeshSurfaceAdaptorBase : System.IDisposable
    {
        /// <summary>
        /// A null m_col makes Reset do nothing and MoveNext return false, so the adaptor acts as an
        /// empty collection.
        /// </summary>
        unsafe Bentley.Cif.SDK.ScalableMeshSurfaceCollection* m_col;
        /// <summary>   
        /// Reset resets the iterator back to before the first object. 
        /// </summary>
        /// 
        internal unsafe void Reset()
        {
            // The field is read once into a local so the check and the call use the same pointer.
            Bentley.Cif.SDK.ScalableMeshSurfaceCollection * p1 = m_col;
            if ( null != p1 )
            {
                Bentley.Cif.SDK.ObjectCollectionBase* p = (Bentley.Cif.SDK.ObjectCollectionBase*)p1;
                // The shared native reset expects the ObjectCollectionBase view of the collection.
                NativeMethods.ObjectCollectionBase_reset (p);
            }
            // Prevents finalization of this wrapper before the native call has finished with
            // m_col.
            System.GC.KeepAlive (this);
        }
        /// <summary>
        /// Advances to the next object.
        /// </summary>
        /// 
        /// <returns>
        /// true if the iterator was successfully advanced to the next object, 
        /// false if the end of the collection was passed.
        /// </returns>
        /// 
        [return:MarshalAs(UnmanagedType.U1)] 
        internal unsafe bool MoveNext()
        {
            Bentley.Cif.SDK.ScalableMeshSurfaceCollection * p1 = m_col;
            if ( null != p1 )
            {
                Bentley.Cif.SDK.ObjectCollectionBase * p = (Bentley.Cif.SDK.ObjectCollectionBase *) p1;
                // KeepAlive must follow the native call, so the result is held in a local first.
                bool retVal = NativeMethods.ObjectCollectionBase_moveNext ( p );
                System.GC.KeepAlive ( this );
                return retVal;
            }
            System.GC.KeepAlive ( this );
            // No collection means no items.
            return false;
        }

        protected virtual void Dispose( [MarshalAs (UnmanagedType.U1)]bool disposing ) 
        {
            if ( disposing ) 
            {
                // The native collection is freed only on an explicit Dispose, never from a
                // finalizer.
                ReleaseNative();
            }
        }
        public void Dispose()
        {
            Dispose( true );
            System.GC.SuppressFinalize( this );
        }
    }
}
