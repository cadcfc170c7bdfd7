/*
 * Steps through a native space collection from managed code. Both cursor methods copy m_col into a
 * local, skip the native call when it is null, and otherwise call the Module1 functions written
 * for ObjectCollectionBase.
 */
#region

using System;
using System.Runtime.InteropServices;

#endregion

namespace Bentley.RalmeNo.SDK
{
    internal abstract unsafe partial class NativeSpaceEnumeratorBase : IDisposable
    {

        private unsafe Bentley.Cif.SDK.NativeSpaceCollection* m_col;
        
        internal void Reset()
        {
            // If the pointer is null, Reset does nothing. Otherwise the cast reuses the common
            // reset function.
            Bentley.Cif.SDK.NativeSpaceCollection* pCol = m_col; if (null != pCol) { global::Module1.ObjectCollectionBase_Reset((Bentley.Cif.SDK.ObjectCollectionBase*) pCol);}
            // Prevents the garbage collector from collecting this object before the native reset
            // has finished.
            GC.KeepAlive(this);
        }

        
        [return: MarshalAsAttribute (UnmanagedType.U1)]
        internal bool MoveNext()
        {
            Bentley.Cif.SDK.NativeSpaceCollection* pCol = m_col;
            if (null != pCol)
            {
                bool t = global::Module1.ObjectCollectionBase_MoveNext((Bentley.Cif.SDK.ObjectCollectionBase*) pCol);
                GC.KeepAlive(this);
                return t;
            }
            
            GC.KeepAlive(this);
            // A null pointer reads as an empty sequence.
            return false;
        }

    
        protected virtual void Dispose([System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)] bool disposing)
        {
            if (disposing)
            {
                // Cleanup runs only on an explicit dispose; Dispose(false) does nothing.
                _DisposeInternal();
            }
        }

        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }
                    
    } // end of NativeSpaceEnumeratorBase
} // end of Bentley.RalmeNo.SDK namespace
