/*
 * Wraps a native linear-element collection pointer as a managed object that can be enumerated and
 * disposed. Count and AddLinearElement pass the held pointer to native functions, then call
 * GC.KeepAlive so the wrapper stays reachable until each call returns. The private enumerator
 * walks positions 0 to Count-1, reads Count again on every step, and yields the LinearElement of
 * the member that Item returns. Both Dispose paths go through Dispose(bool), and both release
 * native state.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using Bentley.Cif.LinearGeometry;

namespace Bentley.RalmeNo.LinearGeometry
    {
    public partial class LinearElementCollection : System.Collections.IEnumerable, System.IDisposable
        {
        /// <summary>
        /// Native collection handle, set only by the constructor and passed to every native call in
        /// this class.
        /// </summary>
        unsafe private global::BCLINEARELCOLLECTION* m_unmanaged;
        /// <summary>
        /// Private, so instances can only be created inside this class, including its other partial
        /// parts.
        /// </summary>
        unsafe private LinearElementCollection (global::BCLINEARELCOLLECTION* linearElColectionP)
            {
            m_unmanaged = linearElColectionP;
            }

        private class LinearElementCollectionEnumerator : System.Collections.IEnumerator
            {
            private LinearElementCollection m_LinearElements;
            private int location;

            public LinearElementCollectionEnumerator (LinearElementCollection theLinearElements)
                {
                m_LinearElements = theLinearElements;
                // -1 means the enumerator is before the first element, so the first MoveNext lands
                // on index 0.
                location = -1;
                }

            [return: System.Runtime.InteropServices.MarshalAs (System.Runtime.InteropServices.UnmanagedType.U1)]
            public
            virtual System.Boolean MoveNext ()
                {
                location = location + 1;
                // Count is queried on every call, so the end follows the native size at that
                // moment. With Count 2, calls return true at 0 and 1 and false at 2.
                return location < m_LinearElements.Count;
                }

            public virtual object Current
                {
                get
                    {
                    // Both bounds are checked, so reading Current before the first MoveNext or
                    // after the last one throws.
                    if (location >= 0)
                        {
                        if (location < m_LinearElements.Count)
                            {
                            LinearElementCollectionMember member = m_LinearElements.Item (location);
                            // The enumerator yields the member's LinearElement, not the member
                            // wrapper.
                            return member.LinearElement;
                            }
                        }
                    throw new System.InvalidOperationException ("The enumerator is either before the first element or after the last element");
                    }
                }

            public virtual void Reset ()
                {
                location = -1;
                }
            }

        private void Destroy ()
            {
            ReleaseNative ();
            System.GC.SuppressFinalize (this);
            }

        [System.Runtime.ExceptionServices.HandleProcessCorruptedStateExceptions]
        protected virtual void Dispose ([System.Runtime.InteropServices.MarshalAs (System.Runtime.InteropServices.UnmanagedType.U1)] System.Boolean disposing)
            {
            // On the Dispose() path finalization is also suppressed; on the finalizer path only
            // native release runs.
            if (disposing)
                {
                ReleaseNative ();
                System.GC.SuppressFinalize (this);
                }
            else
                {
                ReleaseNative ();
                }
            }

        unsafe public void AddLinearElement (LinearElement elP)
            {
            IBcLinearEl* iP = elP.GetNativeElement ();
            // The native call reports failure with a nonzero result, which becomes an exception.
            if (Module1.bcLinearElCollection_addLinearEl (m_unmanaged, iP) != 0)
                throw new System.Exception ("failed when adding linear element");
            // Placed after the native call so this wrapper is not finalized while the call still
            // uses m_unmanaged.
            System.GC.KeepAlive(this);
            return;
            }

        unsafe public int Count
            {
            get
                {
                int count = Module1.bcLinearElCollection_getSize (m_unmanaged);
                System.GC.KeepAlive (this);
                return count;
                }
            }

        public
        virtual System.Collections.IEnumerator GetEnumerator ()
            {
            return new LinearElementCollectionEnumerator (this);
            }

        public void Dispose ()
            {
            Dispose (true);
            System.GC.SuppressFinalize (this);
            }

        }
    }
