/*
 * Moves through a native point group collection from managed code. A null m_col turns Reset into a
 * no-op and makes MoveNext return false. A non-null one is cast to ObjectCollectionBase for the
 * shared Module1 cursor functions.
 */
#region

using System;
using System.Runtime.InteropServices;

#endregion

namespace Bentley.RalmeNo.SDK
{
    internal abstract unsafe partial class PointGroupEnumeratorBase : IDisposable
    {

        private unsafe Bentley.Cif.SDK.NativePointGroupCollection* m_col;
        
        internal void Reset()
        {
            // The field is read once into pCol, so the check and the native reset see the same
            // value.
            Bentley.Cif.SDK.NativePointGroupCollection* pCol = m_col; if (null != pCol) { global::Module1.ObjectCollectionBase_Reset((Bentley.Cif.SDK.ObjectCollectionBase*) pCol);}
            // Keeps this object reachable until the native reset has returned.
            GC.KeepAlive(this);
        }

        
        [return: MarshalAsAttribute (UnmanagedType.U1)]
        internal bool MoveNext()
        {
            Bentley.Cif.SDK.NativePointGroupCollection* pCol = m_col;
            if (null != pCol)
            {
                bool t = global::Module1.ObjectCollectionBase_MoveNext((Bentley.Cif.SDK.ObjectCollectionBase*) pCol);
                GC.KeepAlive(this);
                return t;
            }
            
            GC.KeepAlive(this);
            // A null collection is treated as empty.
            return false;
        }

    
        protected virtual void Dispose([System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)] bool disposing)
        {
            if (disposing)
            {
                // With disposing false, _DisposeInternal is not called.
                _DisposeInternal();
            }
        }

        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }
                    
    } // end of PointGroupEnumeratorBase
} // end of Bentley.RalmeNo.SDK namespace
