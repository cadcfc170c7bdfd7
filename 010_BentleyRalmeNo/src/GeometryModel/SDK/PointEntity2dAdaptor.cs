using System;
using System.Runtime.InteropServices;
using Bentley.Cif.GeometryModel.SDK;

namespace Bentley.RalmeNo.GeometryModel.SDK
{
/// <summary>
/// Adapts a native  PointEntity2dAdaptor object for environments that do not support generic types
/// </summary>
    internal class PointEntity2dAdaptor :Bentley.RalmeNo.SDK.PointEntity2dAdaptorBase
    {
        /// <summary>
        ///  Internal use constructor for adapting native collection to non generic based systems.
        /// </summary>
        ///
        /// <param name="col">      Pointer to native collection to be adapted. </param>
        ///
        public unsafe PointEntity2dAdaptor( Bentley.Cif.SDK.PointEntity2dCollection* col) : base (col)
        {
        }
    } // PointEntity2d
}
namespace Bentley.RalmeNo.SDK
{
    /// <summary>   Base class for generic iterators </summary>

    internal abstract partial class PointEntity2dAdaptorBase : System.IDisposable
    {
        /// <summary>
        /// A null m_col makes Reset do nothing and MoveNext return false, so the adaptor acts as an
        /// empty collection.
        /// </summary>
        unsafe Bentley.Cif.SDK.PointEntity2dCollection* m_col;
        /// <summary>   
        /// Reset resets the iterator back to before the first object. 
        /// </summary>
        /// 
        internal unsafe void Reset()
        {
            // The field is read once so the null check and the native call use the same pointer.
            Bentley.Cif.SDK.PointEntity2dCollection * p1 = m_col;
            if ( null != p1 )
            {
                Bentley.Cif.SDK.ObjectCollectionBase* p = (Bentley.Cif.SDK.ObjectCollectionBase*)p1;
                // The native iteration calls take the shared ObjectCollectionBase type.
                NativeMethods.ObjectCollectionBase_reset (p);
            }
            // Keeps this wrapper reachable until the native reset returns, so m_col cannot be
            // freed during the call.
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
            Bentley.Cif.SDK.PointEntity2dCollection * p1 = m_col;
            if ( null != p1 )
            {
                Bentley.Cif.SDK.ObjectCollectionBase * p = (Bentley.Cif.SDK.ObjectCollectionBase *) p1;
                // The result is stored so KeepAlive runs after the native call and before the
                // return.
                bool retVal = NativeMethods.ObjectCollectionBase_moveNext ( p );
                System.GC.KeepAlive ( this );
                return retVal;
            }
            System.GC.KeepAlive ( this );
            return false;
        }

        protected virtual void Dispose( [MarshalAs (UnmanagedType.U1)]bool disposing ) 
        {
            if ( disposing ) 
            {
                // The native collection is released only through Dispose, not during finalization.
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
