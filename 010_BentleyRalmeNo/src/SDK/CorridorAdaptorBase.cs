using System;
using System.Runtime.InteropServices;
using Bentley.Cif.SDK;

namespace Bentley.RalmeNo.SDK
{
    /// <summary>   Base class for generic iterators </summary>
    internal abstract partial class CorridorAdaptorBase : System.IDisposable
    {
        /// <summary>
        /// A null m_col makes this adaptor an empty collection: Reset does nothing and MoveNext
        /// returns false.
        /// </summary>
        unsafe Bentley.Cif.SDK.CorridorCollection* m_col;
        /// <summary>   
        /// Reset resets the iterator back to before the first object. 
        /// </summary>
        /// 
        internal unsafe void Reset()
        {
            Bentley.Cif.SDK.CorridorCollection * p1 = m_col;
            if ( null != p1 )
            {
                Bentley.Cif.SDK.ObjectCollectionBase* p = (Bentley.Cif.SDK.ObjectCollectionBase*)p1;
                // The typed pointer is cast to ObjectCollectionBase because the native iteration
                // functions take that type.
                NativeMethods.ObjectCollectionBase_reset (p);
            }
            // Keeps this wrapper alive until the native reset has finished with m_col.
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
            Bentley.Cif.SDK.CorridorCollection * p1 = m_col;
            if ( null != p1 )
            {
                Bentley.Cif.SDK.ObjectCollectionBase * p = (Bentley.Cif.SDK.ObjectCollectionBase *) p1;
                // KeepAlive must follow this call, so the result is stored first.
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
                // The native collection is released only through an explicit Dispose.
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
