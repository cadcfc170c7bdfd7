using System;
using System.Runtime.InteropServices;
using Bentley.Cif.GeometryModel.SDK;

namespace Bentley.RalmeNo.GeometryModel.SDK
{
/// <summary>
/// Adapts a native  ImportedEntityAdaptor object for environments that do not support generic types
/// </summary>
    internal class ImportedEntityAdaptor :Bentley.RalmeNo.SDK.ImportedEntityAdaptorBase
    {
        /// <summary>
        ///  Internal use constructor for adapting native collection to non generic based systems.
        /// </summary>
        ///
        /// <param name="col">      Pointer to native collection to be adapted. </param>
        ///
        internal unsafe ImportedEntityAdaptor( Bentley.Cif.SDK.ImportedEntityCollection* col) : base (col)
        {
        }
    } // ImportedEntity
}
namespace Bentley.RalmeNo.SDK
{
    /// <summary>   Base class for generic iterators </summary>

    internal abstract partial class ImportedEntityAdaptorBase : System.IDisposable
    {
        /// <summary>
        /// A null m_col makes Reset do nothing and MoveNext return false, so the adaptor acts as an
        /// empty collection.
        /// </summary>
        unsafe Bentley.Cif.SDK.ImportedEntityCollection* m_col;
        /// <summary>   
        /// Reset resets the iterator back to before the first object. 
        /// </summary>
        /// 
        internal unsafe void Reset()
        {
            // A single read of the field keeps the null check and the native call on the same
            // pointer.
            Bentley.Cif.SDK.ImportedEntityCollection * p1 = m_col;
            if ( null != p1 )
            {
                Bentley.Cif.SDK.ObjectCollectionBase* p = (Bentley.Cif.SDK.ObjectCollectionBase*)p1;
                // The shared native reset expects the ObjectCollectionBase view of the collection.
                NativeMethods.ObjectCollectionBase_reset (p);
            }
            // Prevents this wrapper being finalized while the native reset is still using m_col.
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
            Bentley.Cif.SDK.ImportedEntityCollection * p1 = m_col;
            if ( null != p1 )
            {
                Bentley.Cif.SDK.ObjectCollectionBase * p = (Bentley.Cif.SDK.ObjectCollectionBase *) p1;
                // The result goes into a local so KeepAlive runs after the native call returns.
                bool retVal = NativeMethods.ObjectCollectionBase_moveNext ( p );
                System.GC.KeepAlive ( this );
                return retVal;
            }
            System.GC.KeepAlive ( this );
            // With no collection, enumeration ends at once.
            return false;
        }

        protected virtual void Dispose( [MarshalAs (UnmanagedType.U1)]bool disposing ) 
        {
            if ( disposing ) 
            {
                // ReleaseNative runs only on explicit disposal; a second Dispose reaches it again.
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
