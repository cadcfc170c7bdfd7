using System;
using System.Runtime.InteropServices;
using Bentley.Cif.GeometryModel.SDK;

namespace Bentley.RalmeNo.SDK
{
    /// <summary>   Base class for generic iterators </summary>

    internal abstract partial class ImportedEntitiesAdaptorBase : System.IDisposable
    {
        /// <summary>
        /// A null m_col makes Reset do nothing and MoveNext return false, so the adaptor acts as an
        /// empty collection.
        /// </summary>
        unsafe Bentley.Cif.SDK.ImportedEntitiesCollection* m_col;
        /// <summary>   
        /// Reset resets the iterator back to before the first object. 
        /// </summary>
        /// 
        internal unsafe void Reset()
        {
            Bentley.Cif.SDK.ImportedEntitiesCollection * p1 = m_col;
            if ( null != p1 )
            {
                Bentley.Cif.SDK.ObjectCollectionBase* p = (Bentley.Cif.SDK.ObjectCollectionBase*)p1;
                // Iteration uses the shared ObjectCollectionBase entry points, so the typed
                // pointer is cast first.
                NativeMethods.ObjectCollectionBase_reset (p);
            }
            // Keeps the wrapper alive until the native call returns, so its collection cannot be
            // freed mid-call.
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
            Bentley.Cif.SDK.ImportedEntitiesCollection * p1 = m_col;
            if ( null != p1 )
            {
                Bentley.Cif.SDK.ObjectCollectionBase * p = (Bentley.Cif.SDK.ObjectCollectionBase *) p1;
                // The value is captured so KeepAlive can run after the native call.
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
                // The native collection is freed only on an explicit Dispose, never on the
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
