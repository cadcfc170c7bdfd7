using System;
using System.Runtime.InteropServices;
using Bentley.Cif.GeometryModel.SDK;

namespace Bentley.RalmeNo.GeometryModel.SDK
{
/// <summary>
/// Adapts a native  TerrainSurfaceAdaptor object for environments that do not support generic types
/// </summary>
    internal class TerrainSurfaceAdaptor :Bentley.RalmeNo.SDK.TerrainSurfaceAdaptorBase
    {
        /// <summary>
        ///  Internal use constructor for adapting native collection to non generic based systems.
        /// </summary>
        ///
        /// <param name="col">      Pointer to native collection to be adapted. </param>
        ///
        public unsafe TerrainSurfaceAdaptor( Bentley.Cif.SDK.TerrainSurfaceCollection* col) : base (col)
        {
        }
    } // TerrainSurface
}
namespace Bentley.RalmeNo.SDK
{
    /// <summary>   Base class for generic iterators </summary>

    internal abstract partial class TerrainSurfaceAdaptorBase : System.IDisposable
    {
        /// <summary>
        /// A null m_col makes this adaptor an empty sequence: Reset does nothing and MoveNext
        /// returns false.
        /// </summary>
        unsafe Bentley.Cif.SDK.TerrainSurfaceCollection* m_col;
        /// <summary>   
        /// Reset resets the iterator back to before the first object. 
        /// </summary>
        /// 
        internal unsafe void Reset()
        {
            // The field is read once, so the null check and the native call use the same pointer.
            Bentley.Cif.SDK.TerrainSurfaceCollection * p1 = m_col;
            if ( null != p1 )
            {
                Bentley.Cif.SDK.ObjectCollectionBase* p = (Bentley.Cif.SDK.ObjectCollectionBase*)p1;
                // Native iteration is shared through ObjectCollectionBase, so the typed pointer is
                // cast to that base before the call.
                NativeMethods.ObjectCollectionBase_reset (p);
            }
            // Keeps this wrapper alive until the native reset returns, so its finalizer cannot
            // free m_col mid-call.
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
            Bentley.Cif.SDK.TerrainSurfaceCollection * p1 = m_col;
            if ( null != p1 )
            {
                Bentley.Cif.SDK.ObjectCollectionBase * p = (Bentley.Cif.SDK.ObjectCollectionBase *) p1;
                // The result is captured first so KeepAlive runs after the native call returns.
                bool retVal = NativeMethods.ObjectCollectionBase_moveNext ( p );
                System.GC.KeepAlive ( this );
                return retVal;
            }
            System.GC.KeepAlive ( this );
            // With no collection, iteration ends right away.
            return false;
        }

        protected virtual void Dispose( [MarshalAs (UnmanagedType.U1)]bool disposing ) 
        {
            if ( disposing ) 
            {
                // Frees the native collection only when Dispose is called directly, never from the
                // finalizer path.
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
