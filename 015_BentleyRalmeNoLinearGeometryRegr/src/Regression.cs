/*
 * Managed wrappers each hold a raw pointer to a native regression algorithm or to a horizontal
 * first, middle or end element, and hand that pointer to other code through Native or
 * InternalNative properties. Each public Dispose calls Dispose(true) and then suppresses
 * finalization, and in every class both branches of Dispose(bool) end in DisposeInternal, so
 * release works the same whichever way it is reached. Only the algorithm's release is shown here:
 * it frees the native object once and nulls the field, so a repeated call does nothing. The count
 * properties read from the native side or from the interface implementations.
 */
using System;
using System.Runtime.InteropServices;
using System.Runtime.ExceptionServices;

namespace Bentley.RalmeNo.LinearGeometry.Regression
    {
    public sealed class Algorithm : System.IDisposable
        {
        /// <summary>
        /// Owned native object; null after disposal, which DisposeInternal treats as the
        /// already-released marker.
        /// </summary>
        unsafe private Bentley.Cif.LinearGeometry.Regression.Algorithm * m_native;

        void Destroy() { DisposeInternal(); }
        unsafe void DisposeInternal()
            {
            // The field is copied first so the null check and the delete both act on one snapshot
            // of the pointer.
            Bentley.Cif.LinearGeometry.Regression.Algorithm * ptrToDispose = m_native;
            if (null != ptrToDispose)
                {
                Bentley.Cif.LinearGeometry.Regression.Algorithm * tmpPtr = ptrToDispose;
                // The native object is freed with a size passed alongside the pointer, and the
                // field is cleared right after so a second Dispose finds null and skips the
                // delete.
                global::Module1.delete(tmpPtr, 72ul);
                m_native = null;
                }
            // Keeps this wrapper reachable until the native delete has returned, so the collector
            // cannot treat it as dead while the release is still running.
            global::System.GC.KeepAlive(this);
            }

        internal unsafe Bentley.Cif.LinearGeometry.Regression.Algorithm* Native
            {
            get
                {
                return m_native;
                }
            }
        public unsafe ulong NumberJacobianRows
            {
            get
                {
                // The first int of the native object holds the row count; the getter widens it to
                // ulong and the setter narrows the ulong back to int, so only values inside int
                // range are stored as given.
                return (ulong)*((int *)m_native);
                }
            set
                {
                (*((int *)m_native)) = (int)value;
                }
            }
        [global::System.Runtime.ExceptionServices.HandleProcessCorruptedStateExceptions]
        protected void Dispose([global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.U1)]  bool disposing)
            {
            // Both branches perform the same release, so disposal from user code and from
            // finalization behave alike.
            if (disposing)
                {
                DisposeInternal();
                }
            else
                {
                DisposeInternal();
                }
            }
        public void Dispose()
            {
            Dispose(true);
            // The native object is already released at this point, so finalization is not needed
            // for this wrapper.
            System.GC.SuppressFinalize(this);
            }
        }

    public partial class EndElement : Bentley.RalmeNo.LinearGeometry.Regression.MECElement, System.IDisposable
        {
        unsafe private Bentley.Cif.LinearGeometry.Regression.Horizontal.IEndElement * m_native;
        void Destroy() { DisposeInternal(); }
        protected unsafe Bentley.Cif.LinearGeometry.Regression.Horizontal.IEndElement* Native
            {
            get
                {
                return m_native;
                }
            }
        /// <summary>
        /// Exposes the same pointer as the protected Native property, for callers inside the
        /// assembly.
        /// </summary>
        internal unsafe Bentley.Cif.LinearGeometry.Regression.Horizontal.IEndElement* InternalNative
            {
            get
                {
                return m_native;
                }
            }
        [global::System.Runtime.ExceptionServices.HandleProcessCorruptedStateExceptions]
        protected virtual void Dispose([global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.U1)]  bool disposing)
            {
            if (disposing)
                {
                DisposeInternal();
                }
            else
                {
                DisposeInternal();
                }
            }
        public void Dispose()
            {
            Dispose(true);
            System.GC.SuppressFinalize(this);
            }
        }
            
    public partial class FirstElement : Bentley.RalmeNo.LinearGeometry.Regression.MECElementEnhanced, Bentley.RalmeNo.LinearGeometry.Regression.IPerturbQuery, System.IDisposable
        {
        unsafe private Bentley.Cif.LinearGeometry.Regression.Horizontal.IFirstElement * m_native;
        void Destroy() { DisposeInternal(); }
        internal unsafe Bentley.Cif.LinearGeometry.Regression.Horizontal.IFirstElement* InternalNative
            {
            get
                {
                return m_native;
                }
            }
        protected unsafe Bentley.Cif.LinearGeometry.Regression.Horizontal.IFirstElement * Native
            {
            get
                {
                return m_native;
                }
            }
        public sealed override ulong PerturbsCount
            {
            get
                {
                // The count comes from _GetNumPerturbs, and the sealed override stops subclasses
                // from replacing it.
                return _GetNumPerturbs ();
                }
            }
        [global::System.Runtime.ExceptionServices.HandleProcessCorruptedStateExceptions]
        protected virtual void Dispose([global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.U1)]  bool disposing)
            {
            if (disposing)
                {
                DisposeInternal();
                }
            else
                {
                DisposeInternal();
                }
            }
        public void Dispose()
            {
            Dispose(true);
            System.GC.SuppressFinalize(this);
            }
        }

    public sealed partial class MidElement : Bentley.RalmeNo.LinearGeometry.Regression.MECElementEnhanced, IPerturbQuery, IFixesQuery, System.IDisposable
        {

        unsafe private Bentley.Cif.LinearGeometry.Regression.Horizontal.IMidElement * m_native;
        void Destroy() { DisposeInternal(); }
        internal unsafe Bentley.Cif.LinearGeometry.Regression.Horizontal.IMidElement * Native
            {
            get
                {
                return m_native;
                }
            }
        public sealed override ulong PerturbsCount
            {
            get
                {
                // The cast selects IPerturbQuery's Count, since the class also implements
                // IFixesQuery, which has a Count of its own.
                return ((IPerturbQuery)this).Count;
                }
            }

        public ulong FixesCount
            {
            get
                {
                // The cast selects IFixesQuery's Count rather than the perturbation one.
                return ((IFixesQuery)this).Count;
                }
            }

        [global::System.Runtime.ExceptionServices.HandleProcessCorruptedStateExceptions]
        protected void Dispose([global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.U1)]  bool disposing)
            {
            if (disposing)
                {
                // Destroy only forwards to DisposeInternal, so this branch ends in the same
                // release as the other one.
                Destroy();
                }
            else
                {
                DisposeInternal();
                }
            }
        public void Dispose()
            {
            Dispose(true);
            System.GC.SuppressFinalize(this);
            }

        }
    }
