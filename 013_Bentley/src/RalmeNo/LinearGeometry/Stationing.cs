/*
 * Wraps a native region list and a marshaller pointer taken at construction, and exposes the
 * stations as an enumerable. The enumerator uses 1-based positions from 1 to Count and passes each
 * one straight to Item. StationRegion pairs a station value with a region index. Dispose(bool)
 * calls DisposeNative when disposing is true and FinalizeNative on the finalizer path.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using Bentley.Cif.LinearGeometry;
using Bentley.Cif.Base;

namespace Bentley.RalmeNo.LinearGeometry
    {
    public partial class Stationing : System.Collections.IEnumerable, System.IDisposable
        {
        /// <summary>
        /// Native region list, handed out as is by GetNativeElement.
        /// </summary>
        unsafe IBcRegionList* m_regionList;
        /// <summary>
        /// Set in the constructor from Module1.mw.
        /// </summary>
        unsafe  ReleaseMarshaller* m_marshaller;

        /// <summary>
        /// Read-only pair, fixed at construction.
        /// </summary>
        public class StationRegion
            {
            private double m_Station;
            private int m_Region;
            public StationRegion (double station, int regionIndex)
                {
                m_Station = station;
                m_Region = regionIndex;
                }

            public double Station { get { return m_Station; } }

            public int Region { get { return m_Region; } }
            }

        /// <summary>
        /// Protected, so objects are built through derived types or other partial parts.
        /// </summary>
        unsafe protected Stationing () { m_marshaller = Module1.mw (); System.GC.KeepAlive (this); }
       

        private class StationingEnumerator : System.Collections.IEnumerator
            {
            private Stationing theStationing;
            private int location;

            public StationingEnumerator (Stationing theRegion)
                {
                theStationing = theRegion;
                // 0 means before the first element, because positions here start at 1.
                location = 0;
                }

            [return: System.Runtime.InteropServices.MarshalAs (System.Runtime.InteropServices.UnmanagedType.U1)]
            public
            virtual System.Boolean MoveNext ()
                {
                location = location + 1;
                // With Count 3, calls return true at 1, 2 and 3 and false at 4.
                return location <= theStationing.Count;
                }

            public virtual object Current
                {
                get
                    {
                    if (location > 0)
                        {
                        if (location <= theStationing.Count)
                            {
                            // Item receives the 1-based position unchanged.
                            return theStationing.Item (location);
                            }
                        }
                    throw new System.InvalidOperationException ("The enumerator is either before the first element or after the last element");
                    }
                }

            public virtual void Reset ()
                {
                location = 0;
                }
            }

        unsafe public IBcRegionList* GetNativeElement ()
            {
            // Returns the stored pointer without any native call or KeepAlive.
            return m_regionList;
            }

        public
        virtual System.Collections.IEnumerator GetEnumerator ()
            {
            return new StationingEnumerator (this);
            }

        [System.Runtime.ExceptionServices.HandleProcessCorruptedStateExceptions]
        protected virtual void Dispose ([System.Runtime.InteropServices.MarshalAs (System.Runtime.InteropServices.UnmanagedType.U1)] System.Boolean disposing)
            {
            // True on the Dispose() path; false when called from the finalizer path.
            if (disposing) {
                DisposeNative ();
                } else {
                FinalizeNative ();
                }
            }

        public void Dispose ()
            {
            // Finalization is suppressed after native cleanup, so the finalizer path does not run
            // a second time.
            Dispose (true);
            System.GC.SuppressFinalize (this);
            }
        }
    }
