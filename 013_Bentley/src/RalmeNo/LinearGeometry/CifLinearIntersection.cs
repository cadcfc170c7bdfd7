/*
 * Managed wrappers over a native 2D intersection set between two linear elements.
 * LinearIntersectionCollection keeps a pointer to that native set and the two LinearElement
 * objects it relates. Count and the sort methods forward to native calls on that pointer. Item
 * builds a LinearIntersection from the same pointer, both elements and an index. The nested
 * enumerator walks indexes from -1 up to Count, which it reads again on every step, and GetNearest
 * uses it to compare each intersection's point on the first element with a given point. Both
 * classes release native state through ReleaseNative when disposed.
 */
using System;
using System.Collections;
using System.Collections.Generic;

using Bentley.Cif.LinearGeometry;
using Bentley.GeometryNET;

using CompilerServices = System.Runtime.CompilerServices;
using ExceptionServices = System.Runtime.ExceptionServices;
using InteropServices = System.Runtime.InteropServices;

namespace Bentley.RalmeNo.LinearGeometry
    {
    public unsafe partial class LinearIntersection : IDisposable
        {
        private LinearElement m_Element1;
        private LinearElement m_Element2;
        private int m_index;

        private IBcLinearElInters2d* m_Intersection;

        private void NativeDispose ()
            {
            ReleaseNative ();
            GC.SuppressFinalize (this);
            }

        /// <summary>
        /// Both branches call ReleaseNative; only an explicit Dispose (disposing true) also
        /// suppresses finalization.
        /// </summary>
        [ExceptionServices.HandleProcessCorruptedStateExceptions]
        protected virtual void Dispose ([InteropServices.MarshalAs (InteropServices.UnmanagedType.U1)] bool disposing)
            {
            if (disposing)
                {
                ReleaseNative ();
                GC.SuppressFinalize (this);
                }
            else
                {
                ReleaseNative ();
                }

            }

        /// <summary>Release the native resources associated with this object.</summary>
        public void Dispose ()
            {
            Dispose (true);
            GC.SuppressFinalize (this);
            }

        }

    public unsafe partial class LinearIntersectionCollection : IEnumerable, IDisposable
        {
        private LinearElement m_Element1;
        private LinearElement m_Element2;

        private IBcLinearElInters2d* m_linearElInters2d;

        public int Count
            {
            get
                {
                int returnValue = Module1.aab (m_linearElInters2d);

                // Keeps this wrapper reachable until the native call that uses the raw pointer has
                // returned, so a finalizer cannot release it mid-call.
                GC.KeepAlive (this);

                return returnValue;
                }

            }

        public LinearIntersection Item (int index)
            {
            // The index should lie in 0..Count-1, the range the enumerator keeps to. A new wrapper
            // is created on every call.
            return new LinearIntersection (m_linearElInters2d, m_Element1, m_Element2, index);
            }

        private void NativeDispose ()
            {
            ReleaseNative ();
            GC.SuppressFinalize (this);
            }

        public void SetElement1 (LinearElement element)
            {
            // Item reads this field at call time, so the new element reaches only intersections
            // created after this call.
            m_Element1 = element;
            }

        public void SetElement2 (LinearElement element)
            {
            m_Element2 = element;
            }

        public void SortAlongElement1 ()
            {
            Module1.aaa (m_linearElInters2d);

            GC.KeepAlive (this);
            }

        public void SortAlongElement2 ()
            {
            Module1.zz (m_linearElInters2d);

            GC.KeepAlive (this);
            }

        /// <summary>
        /// Return the nearest point to the specified point from the LinearIntersections
        /// </summary>
        public LinearIntersection GetNearest (DPoint3d pt)
            {
            // Returns null when the collection is empty.
            if (Count == 0)
                return null;
            // GetIndexOfNearest returns 0 for an empty set, so the Count check above is what makes
            // an empty collection return null here.
            int i = GetIndexOfNearest (pt);
            return Item (i);
            }

        /// <summary>
        /// Return the index of the nearest point to the specified point
        /// </summary>
        public int GetIndexOfNearest (DPoint3d pt)
            {
            int i;
            IEnumerator myEnum = GetEnumerator ();
            myEnum.Reset ();
            double dis;
            int minIndex = 0;
            double minDis;
            DPoint3d inters2dPt = new DPoint3d ();

            // The -1 is never compared: the i == 0 test below always takes the first distance as
            // the starting minimum.
            minDis = -1;
            i = 0;
            minIndex = 0;

            // With no elements the loop body never runs and index 0 is returned.
            if (myEnum.MoveNext ())
                {
                do
                    {
                    // Distance is measured only from the intersection's point on the first
                    // element, not the point on the second.
                    inters2dPt = (myEnum.Current as LinearIntersection).PointOn1.Coordinates;
                    dis = inters2dPt.Distance (pt);

                    // The strict < keeps the earliest of equal distances. For distances 5, 2, 2
                    // the result is index 1.
                    if (i == 0 || (dis < minDis))
                        {
                        minDis = dis;
                        minIndex = i;
                        }

                    i++;
                    } while (myEnum.MoveNext ());
                }

            return minIndex;
            }

        public virtual IEnumerator GetEnumerator ()
            {
            LinearIntersectionCollection.LinearIntersectionEnumerator returnValue;

            returnValue = new LinearIntersectionCollection.LinearIntersectionEnumerator (this);

            return returnValue;
            }

        [ExceptionServices.HandleProcessCorruptedStateExceptions]
        protected virtual void Dispose ([InteropServices.MarshalAs (InteropServices.UnmanagedType.U1)] bool disposing)
            {
            if (disposing)
                {
                ReleaseNative ();
                GC.SuppressFinalize (this);
                }
            else
                {
                ReleaseNative ();
                }

            }

        /// <summary>Release the native resources associated with this object.</summary>
        public void Dispose ()
            {
            Dispose (true);
            GC.SuppressFinalize (this);
            }

        private class LinearIntersectionEnumerator : IEnumerator
            {
            private LinearIntersectionCollection theLinearIntersections;
            private int location;

            public LinearIntersectionEnumerator (LinearIntersectionCollection theLinearIntersections)
                {
                this.theLinearIntersections = theLinearIntersections;
                // Starting at -1 makes the first MoveNext land on index 0, as IEnumerator
                // requires.
                this.location = -1;
                }

            [return: InteropServices.MarshalAs (InteropServices.UnmanagedType.U1)]
            public virtual bool MoveNext ()
                {
                // Count is re-read from the native set on each step, and location keeps growing
                // past the end; Current rejects any out-of-range position.
                this.location++;
                return this.location < this.theLinearIntersections.Count;
                }

            public virtual object Current
                {
                get
                    {
                    if (this.location >= 0 && this.location < this.theLinearIntersections.Count)
                        {
                        // Each read of Current builds a new LinearIntersection, so two reads give
                        // different objects.
                        return this.theLinearIntersections.Item (this.location);
                        }

                    throw new System.InvalidOperationException ("The enumerator is either before the first element or after the last element");
                    }

                }

            public virtual void Reset ()
                {
                this.location = -1;
                }

            }

        }
    }
