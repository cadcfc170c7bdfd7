using System;
using System.Runtime.InteropServices;
using Bentley.Cif.GeometryModel.SDK;

namespace Bentley.RalmeNo.GeometryModel.SDK
{
/// <summary>
/// Adapts a native  FlowModelComponentAdaptor object for environments that do not support generic types
/// </summary>
    internal class FlowModelComponentAdaptor :Bentley.RalmeNo.SDK.FlowModelComponentAdaptorBase
    {
        /// <summary>
        ///  Internal use constructor for adapting native collection to non generic based systems.
        /// </summary>
        ///
        /// <param name="col">      Pointer to native collection to be adapted. </param>
        ///
        internal unsafe FlowModelComponentAdaptor( Bentley.Cif.SDK.FlowModelComponentCollection* col) : base (col)
        {
        }
    } // FlowModelComponent
}
namespace Bentley.RalmeNo.SDK
{
    /// <summary>   Base class for generic iterators </summary>

    internal abstract partial class FlowModelComponentAdaptorBase : System.IDisposable
    {
        /// <summary>
        /// A null m_col makes Reset do nothing and MoveNext return false, so an adaptor over no
        /// collection behaves as an empty sequence.
        /// </summary>
        unsafe Bentley.Cif.SDK.FlowModelComponentCollection* m_col;
        /// <summary>   
        /// Reset resets the iterator back to before the first object. 
        /// </summary>
        /// 
        internal unsafe void Reset()
        {
            // Reading the field once into a local keeps the null check and the native call on the
            // same pointer value.
            Bentley.Cif.SDK.FlowModelComponentCollection * p1 = m_col;
            if ( null != p1 )
            {
                // The native reset and moveNext entry points take the common ObjectCollectionBase,
                // so the typed collection is cast to its base first.
                Bentley.Cif.SDK.ObjectCollectionBase* p = (Bentley.Cif.SDK.ObjectCollectionBase*)p1;
                NativeMethods.ObjectCollectionBase_reset (p);
            }
            // Keeps this wrapper reachable until the native call has returned, so a finalizer
            // cannot release the collection while it is in use.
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
            Bentley.Cif.SDK.FlowModelComponentCollection * p1 = m_col;
            if ( null != p1 )
            {
                Bentley.Cif.SDK.ObjectCollectionBase * p = (Bentley.Cif.SDK.ObjectCollectionBase *) p1;
                // The result is kept in a local so KeepAlive can run after the native call and
                // before returning.
                bool retVal = NativeMethods.ObjectCollectionBase_moveNext ( p );
                System.GC.KeepAlive ( this );
                return retVal;
            }
            System.GC.KeepAlive ( this );
            // With no native collection the sequence is empty: the first MoveNext already reports
            // the end.
            return false;
        }

        /// <summary>
        /// ReleaseNative runs only on an explicit Dispose; the finalizer path, with disposing
        /// false, does not touch the native collection.
        /// </summary>
        protected virtual void Dispose( [MarshalAs (UnmanagedType.U1)]bool disposing ) 
        {
            if ( disposing ) 
            {
                ReleaseNative();
            }
        }
        public void Dispose()
        {
            Dispose( true );
            // Native release already happened, so finalization is suppressed to avoid a second
            // release.
            System.GC.SuppressFinalize( this );
        }
    }
}
