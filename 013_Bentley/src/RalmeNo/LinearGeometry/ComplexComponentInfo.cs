/*--------------------------------------------------------------------------------------+
|
|    ComplexComponentInfo.cs
|
+--------------------------------------------------------------------------------------*/

using System;
using System.Runtime.ExceptionServices;
using System.Runtime.InteropServices;

namespace Bentley.RalmeNo.LinearGeometry
{
    /// <summary>
    /// A ComplexComponentInfo is an IDisposable object that holds a reference to a native IBcLinearEl.
    /// </summary>
    public partial class ComplexComponentInfo : IDisposable
    {
        /// <summary>
        /// Pairs a linear element with its parent complex, its index in that complex and a reversal
        /// flag, alongside raw pointers to a native linear element and a marshaller. Index and
        /// IsReversed expose the stored values read-only. Cleanup follows the dispose pattern: the
        /// public Dispose runs the managed path and suppresses finalization, while Dispose(false)
        /// only releases the native reference.
        /// </summary>
        LinearElement       m_element;
        LinearComplex       m_parent;
        Int32               m_index;
        bool                m_isReversed;

        /// <summary>
        /// Raw native pointer, so the field and any code touching it must be unsafe.
        /// </summary>
        unsafe Bentley.Cif.LinearGeometry.IBcLinearEl* m_native;

        unsafe Bentley.ReleaseMarshaller*   m_marshaller;
        
        public int Index
            {
            get
                {
                return m_index;
                }
            }

        public bool IsReversed
            {
            get
                {
                return m_isReversed;
                }
            }

        /// <summary>
        /// Releases unmanaged and - optionally - managed resources.
        /// </summary>
        /// <param name="disposing">True if called from Dispose().</param>
        [HandleProcessCorruptedStateExceptions]
        protected virtual void Dispose([MarshalAs (UnmanagedType.U1)] bool disposing)
            {
            // With true, only the managed cleanup runs here; with false, only the native reference
            // is released.
            if (disposing)
                {
                _disposeManagedResources ();
                }
            else
                {
                _releaseNativeRef ();
                }
            }

        public void Dispose()
            {
            Dispose(true);
            // Tells the runtime not to run a finalizer for this object once it has been disposed
            // explicitly.
            GC.SuppressFinalize(this);
            }
    }
}
