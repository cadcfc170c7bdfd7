/*
 * Moves the cursor of a native object collection from managed code. Reset and MoveNext forward to
 * the Module1 collection functions, and a null m_col acts as an empty collection.
 */
#region

using System;
using System.Runtime.InteropServices;

#endregion

namespace Bentley.RalmeNo.SDK
{
    internal abstract unsafe partial class NativeObjectEnumeratorBase : IDisposable
    {

        private unsafe Bentley.Cif.SDK.NativeObjectCollection* m_col;
        
        internal void Reset()
        {
            // The cast lets the shared ObjectCollectionBase reset serve this collection type.
            Bentley.Cif.SDK.NativeObjectCollection* pCol = m_col; if (null != pCol) { global::Module1.ObjectCollectionBase_Reset((Bentley.Cif.SDK.ObjectCollectionBase*) pCol);}
            // Keeps this object reachable until the native call returns, so it can't be collected
            // while its pointer is in use.
            GC.KeepAlive(this);
        }

        
        [return: MarshalAsAttribute (UnmanagedType.U1)]
        internal bool MoveNext()
        {
            Bentley.Cif.SDK.NativeObjectCollection* pCol = m_col;
            if (null != pCol)
            {
                bool t = global::Module1.ObjectCollectionBase_MoveNext((Bentley.Cif.SDK.ObjectCollectionBase*) pCol);
                GC.KeepAlive(this);
                return t;
            }
            
            GC.KeepAlive(this);
            // With a null collection, the first MoveNext already returns false.
            return false;
        }

    
        protected virtual void Dispose([System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)] bool disposing)
        {
            if (disposing)
            {
                // A call with false skips _DisposeInternal.
                _DisposeInternal();
            }
        }

        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }
                    
    } // end of NativeObjectEnumeratorBase
} // end of Bentley.RalmeNo.SDK namespace
