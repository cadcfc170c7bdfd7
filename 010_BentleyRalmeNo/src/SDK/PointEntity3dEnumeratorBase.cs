/*
 * Drives the cursor of a native 3D point entity collection. Reset and MoveNext pass m_col, cast to
 * ObjectCollectionBase, to the Module1 functions, and a null pointer makes the collection look
 * empty. PointEntity3dAdaptor passes the collection pointer to its constructor.
 */
#region

using System;
using System.Runtime.InteropServices;

#endregion

namespace Bentley.RalmeNo.SDK
{
    internal abstract unsafe partial class PointEntity3dEnumeratorBase : IDisposable
    {

        private unsafe Bentley.Cif.SDK.NativePointEntity3dCollection* m_col;
        
        internal void Reset()
        {
            // Copying the field once means the null check and the call use the same pointer.
            Bentley.Cif.SDK.NativePointEntity3dCollection* pCol = m_col; if (null != pCol) { global::Module1.ObjectCollectionBase_Reset((Bentley.Cif.SDK.ObjectCollectionBase*) pCol);}
            // Keeps this object alive until the native call has returned.
            GC.KeepAlive(this);
        }

        
        [return: MarshalAsAttribute (UnmanagedType.U1)]
        internal bool MoveNext()
        {
            Bentley.Cif.SDK.NativePointEntity3dCollection* pCol = m_col;
            if (null != pCol)
            {
                bool t = global::Module1.ObjectCollectionBase_MoveNext((Bentley.Cif.SDK.ObjectCollectionBase*) pCol);
                GC.KeepAlive(this);
                return t;
            }
            
            GC.KeepAlive(this);
            // With no collection there is nothing to visit, so this returns false.
            return false;
        }

    
        protected virtual void Dispose([System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)] bool disposing)
        {
            if (disposing)
            {
                // Only the disposing path calls _DisposeInternal.
                _DisposeInternal();
            }
        }

        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }
                    
    } // end of PointEntity3dEnumeratorBase
} // end of Bentley.RalmeNo.SDK namespace
