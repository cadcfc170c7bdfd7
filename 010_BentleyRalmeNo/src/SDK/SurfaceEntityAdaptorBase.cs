using System;
using System.Runtime.InteropServices;
using Bentley.Cif.GeometryModel.SDK;

namespace Bentley.RalmeNo.SDK
{
    /// <summary>   Base class for generic iterators </summary>

    internal abstract partial class SurfaceEntityAdaptorBase : System.IDisposable
    {
        /// <summary>
        /// A null m_col makes this adaptor an empty sequence: Reset does nothing and MoveNext
        /// returns false.
        /// </summary>
        unsafe Bentley.Cif.SDK.SurfaceEntityCollection* m_col;
        /// <summary>   
        /// Reset resets the iterator back to before the first object. 
        /// </summary>
        /// 
        internal unsafe void Reset()
        {
            Bentley.Cif.SDK.SurfaceEntityCollection * p1 = m_col;
            if ( null != p1 )
            {
                Bentley.Cif.SDK.ObjectCollectionBase* p = (Bentley.Cif.SDK.ObjectCollectionBase*)p1;
                // The shared native reset works on the ObjectCollectionBase view of the
                // collection.
                NativeMethods.ObjectCollectionBase_reset (p);
            }
            // Stops the collector from finalizing this wrapper while the native call is still
            // running on its pointer.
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
            Bentley.Cif.SDK.SurfaceEntityCollection * p1 = m_col;
            if ( null != p1 )
            {
                Bentley.Cif.SDK.ObjectCollectionBase * p = (Bentley.Cif.SDK.ObjectCollectionBase *) p1;
                // KeepAlive must come after this call returns, which is why the result goes into a
                // local before returning.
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
                // Only explicit disposal frees the native collection; a later Dispose call reaches
                // ReleaseNative again.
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
