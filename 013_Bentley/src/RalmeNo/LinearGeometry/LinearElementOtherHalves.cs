// The other halves of the linear element classes: the members their interfaces and bases require and that the given
// halves lack (clone, reverse, closed-element area and orientation, tags in a complex, complex components, cant points).
// Each hands the work to the native engine through NativeLinearGeometry, as the given halves do.
using System;
using System.Collections.Generic;
using System.Runtime.InteropServices;
using Bentley.Cif.LinearGeometry;

namespace Bentley.RalmeNo.LinearGeometry
{
    public partial class BSpline
    {
        /// <summary>
        /// Has the engine clone the native element and wraps the result through
        /// CreateManagedGeometry. The KeepAlive after the call keeps this wrapper reachable, so its
        /// native element cannot be released by a finalizer while Clone is reading it.
        /// </summary>
        protected override LinearElement CloneInternal()
        {
            unsafe
            {
                var clone = CreateManagedGeometry(NativeLinearGeometry.Clone(getBcLinearEl()));
                GC.KeepAlive(this);
                return clone;
            }
        }

        /// <summary>
        /// Reverses this element's own native object in place and returns nothing. The KeepAlive
        /// holds the wrapper until Reverse has finished.
        /// </summary>
        public virtual void Reverse()
        {
            unsafe
            {
                NativeLinearGeometry.Reverse(getBcLinearEl());
                GC.KeepAlive(this);
            }
        }
    }

    public partial class CircularArc
    {
        /// <summary>
        /// Uses the same clone-and-wrap steps as the BSpline override, keeping this arc alive
        /// across the native call.
        /// </summary>
        protected override LinearElement CloneInternal()
        {
            unsafe
            {
                var clone = CreateManagedGeometry(NativeLinearGeometry.Clone(getBcLinearEl()));
                GC.KeepAlive(this);
                return clone;
            }
        }

        /// <summary>
        /// Reverses the arc in place, with the same KeepAlive ordering as the BSpline override.
        /// </summary>
        public virtual void Reverse()
        {
            unsafe
            {
                NativeLinearGeometry.Reverse(getBcLinearEl());
                GC.KeepAlive(this);
            }
        }
    }

    public unsafe sealed partial class CompoundElement
    {
        /// <summary>
        /// Clones the whole compound through one native call, then wraps the result through
        /// CreateManagedGeometry.
        /// </summary>
        protected override LinearElement CloneInternal()
        {
            unsafe
            {
                var clone = CreateManagedGeometry(NativeLinearGeometry.Clone(getBcLinearEl()));
                GC.KeepAlive(this);
                return clone;
            }
        }

        /// <summary>
        /// Not virtual, unlike the other Reverse members, since the class is sealed. The work is
        /// the same single native in-place reverse.
        /// </summary>
        public void Reverse()
        {
            unsafe
            {
                NativeLinearGeometry.Reverse(getBcLinearEl());
                GC.KeepAlive(this);
            }
        }
    }

    public partial class Line
    {
        /// <summary>
        /// Clones the line natively and wraps it, keeping this wrapper alive until the copy exists.
        /// </summary>
        protected override LinearElement CloneInternal()
        {
            unsafe
            {
                var clone = CreateManagedGeometry(NativeLinearGeometry.Clone(getBcLinearEl()));
                GC.KeepAlive(this);
                return clone;
            }
        }

        /// <summary>
        /// Reverses the line in place, holding the wrapper alive through the native call.
        /// </summary>
        public virtual void Reverse()
        {
            unsafe
            {
                NativeLinearGeometry.Reverse(getBcLinearEl());
                GC.KeepAlive(this);
            }
        }
    }

    public partial class Line3d
    {
        /// <summary>
        /// Follows the same clone-and-wrap pattern for the 3D line.
        /// </summary>
        protected override LinearElement CloneInternal()
        {
            unsafe
            {
                var clone = CreateManagedGeometry(NativeLinearGeometry.Clone(getBcLinearEl()));
                GC.KeepAlive(this);
                return clone;
            }
        }

        /// <summary>
        /// Performs the same in-place native reverse for the 3D line.
        /// </summary>
        public virtual void Reverse()
        {
            unsafe
            {
                NativeLinearGeometry.Reverse(getBcLinearEl());
                GC.KeepAlive(this);
            }
        }
    }

    public partial class LineString
    {
        /// <summary>
        /// Clones the line string natively and wraps it, with the same KeepAlive ordering.
        /// </summary>
        protected override LinearElement CloneInternal()
        {
            unsafe
            {
                var clone = CreateManagedGeometry(NativeLinearGeometry.Clone(getBcLinearEl()));
                GC.KeepAlive(this);
                return clone;
            }
        }

        /// <summary>
        /// Reverses the line string in place. There is no managed point list here to update.
        /// </summary>
        public virtual void Reverse()
        {
            unsafe
            {
                NativeLinearGeometry.Reverse(getBcLinearEl());
                GC.KeepAlive(this);
            }
        }
    }

    public partial class LineString3d
    {
        /// <summary>
        /// Follows the same clone-and-wrap pattern for the 3D line string.
        /// </summary>
        protected override LinearElement CloneInternal()
        {
            unsafe
            {
                var clone = CreateManagedGeometry(NativeLinearGeometry.Clone(getBcLinearEl()));
                GC.KeepAlive(this);
                return clone;
            }
        }

        /// <summary>
        /// Performs the same in-place native reverse for the 3D line string.
        /// </summary>
        public virtual void Reverse()
        {
            unsafe
            {
                NativeLinearGeometry.Reverse(getBcLinearEl());
                GC.KeepAlive(this);
            }
        }
    }

    public partial class LinearComplex
    {
        /// <summary>
        /// Clones the complex as a whole with one native call. CreateManagedGeometry then wraps the
        /// result.
        /// </summary>
        protected override LinearElement CloneInternal()
        {
            unsafe
            {
                var clone = CreateManagedGeometry(NativeLinearGeometry.Clone(getBcLinearEl()));
                GC.KeepAlive(this);
                return clone;
            }
        }

        /// <summary>
        /// Reverses the whole complex natively in place.
        /// </summary>
        public virtual void Reverse()
        {
            unsafe
            {
                NativeLinearGeometry.Reverse(getBcLinearEl());
                GC.KeepAlive(this);
            }
        }
    }

    public partial class ProfileCircularArc
    {
        /// <summary>
        /// Clones the profile arc natively and wraps it, keeping this wrapper alive across the
        /// call.
        /// </summary>
        protected override LinearElement CloneInternal()
        {
            unsafe
            {
                var clone = CreateManagedGeometry(NativeLinearGeometry.Clone(getBcLinearEl()));
                GC.KeepAlive(this);
                return clone;
            }
        }

        /// <summary>
        /// Reverses the profile arc natively in place.
        /// </summary>
        public virtual void Reverse()
        {
            unsafe
            {
                NativeLinearGeometry.Reverse(getBcLinearEl());
                GC.KeepAlive(this);
            }
        }
    }

    public partial class ProfileComplex
    {
        /// <summary>
        /// Clones the profile complex as a whole, then wraps the result.
        /// </summary>
        protected override LinearElement CloneInternal()
        {
            unsafe
            {
                var clone = CreateManagedGeometry(NativeLinearGeometry.Clone(getBcLinearEl()));
                GC.KeepAlive(this);
                return clone;
            }
        }

        /// <summary>
        /// Reverses the profile complex natively in place.
        /// </summary>
        public virtual void Reverse()
        {
            unsafe
            {
                NativeLinearGeometry.Reverse(getBcLinearEl());
                GC.KeepAlive(this);
            }
        }
    }

    public partial class ProfileLine
    {
        /// <summary>
        /// Has only a clone override, which follows the same native clone-and-wrap steps.
        /// </summary>
        protected override LinearElement CloneInternal()
        {
            unsafe
            {
                var clone = CreateManagedGeometry(NativeLinearGeometry.Clone(getBcLinearEl()));
                GC.KeepAlive(this);
                return clone;
            }
        }
    }

    public partial class ProfileLineString
    {
        /// <summary>
        /// Has only a clone override, which follows the same clone-and-wrap steps for the profile
        /// line string.
        /// </summary>
        protected override LinearElement CloneInternal()
        {
            unsafe
            {
                var clone = CreateManagedGeometry(NativeLinearGeometry.Clone(getBcLinearEl()));
                GC.KeepAlive(this);
                return clone;
            }
        }
    }

    public partial class ProfileParabola
    {
        /// <summary>
        /// Clones the parabola natively and wraps the result.
        /// </summary>
        protected override LinearElement CloneInternal()
        {
            unsafe
            {
                var clone = CreateManagedGeometry(NativeLinearGeometry.Clone(getBcLinearEl()));
                GC.KeepAlive(this);
                return clone;
            }
        }

        /// <summary>
        /// Reverses the parabola natively in place.
        /// </summary>
        public virtual void Reverse()
        {
            unsafe
            {
                NativeLinearGeometry.Reverse(getBcLinearEl());
                GC.KeepAlive(this);
            }
        }
    }

    internal unsafe partial class ProfiledElementInternal
    {
        /// <summary>
        /// Has only a clone override. The result is wrapped by CreateManagedGeometry like every
        /// other clone.
        /// </summary>
        protected override LinearElement CloneInternal()
        {
            unsafe
            {
                var clone = CreateManagedGeometry(NativeLinearGeometry.Clone(getBcLinearEl()));
                GC.KeepAlive(this);
                return clone;
            }
        }
    }

    public partial class Circle
    {
        public virtual bool IsClockWise
        {
            // MarshalAs(U1) marshals the bool return as a single byte.
            [return: MarshalAs(UnmanagedType.U1)]
            get
            {
                unsafe
                {
                    // The element pointer is passed through Module1.sf and cast to
                    // IBcLinearElClosed* before the pe call. Its result is returned as is, and the
                    // KeepAlive holds the circle until the call returns.
                    var isClockWise = Module1.pe((IBcLinearElClosed*)Module1.sf(getBcLinearEl()));
                    GC.KeepAlive(this);
                    return isClockWise;
                }
            }
        }

        public virtual double GetBestApproximatedArea(double strokingTolerance, double tol)
        {
            unsafe
            {
                // Both tolerances go to pc unchanged, on the same closed-element pointer that
                // IsClockWise uses.
                var area = Module1.pc((IBcLinearElClosed*)Module1.sf(getBcLinearEl()), strokingTolerance, tol);
                GC.KeepAlive(this);
                return area;
            }
        }

        public virtual double Area
        {
            get
            {
                unsafe
                {
                    // CalculateArea takes the same cast closed-element pointer and needs no
                    // tolerance.
                    var area = NativeLinearGeometry.CalculateArea((IBcLinearElClosed*)Module1.sf(getBcLinearEl()));
                    GC.KeepAlive(this);
                    return area;
                }
            }
        }
    }

    public unsafe partial class ClosedLineString
    {
        public virtual bool IsClockWise
        {
            [return: MarshalAs(UnmanagedType.U1)]
            get
            {
                // Uses the same sf-then-cast path as Circle. This class is declared unsafe, so no
                // unsafe block is needed.
                var isClockWise = Module1.pe((IBcLinearElClosed*)Module1.sf(getBcLinearEl()));
                GC.KeepAlive(this);
                return isClockWise;
            }
        }

        public virtual double GetBestApproximatedArea(double strokingTolerance, double tol)
        {
            // Passes both tolerances through unchanged, as Circle does.
            var area = Module1.pc((IBcLinearElClosed*)Module1.sf(getBcLinearEl()), strokingTolerance, tol);
            GC.KeepAlive(this);
            return area;
        }

        public virtual double Area
        {
            get
            {
                // Computes the area the same way as Circle.Area, on the line string's
                // closed-element pointer.
                var area = NativeLinearGeometry.CalculateArea((IBcLinearElClosed*)Module1.sf(getBcLinearEl()));
                GC.KeepAlive(this);
                return area;
            }
        }
    }

    public abstract partial class LinearElement
    {
        /// <summary>Name of this element within the complex it belongs to (the primitives' IPrimitive tag).</summary>
        public virtual string TagInComplex { get; set; }
    }

    public abstract unsafe partial class ProfileElement
    {
        /// <summary>True if the profile element is defined at the given x-value.</summary>
        [return: MarshalAs(UnmanagedType.U1)]
        public virtual bool IsDefinedAtX(double x, double ptToPtTolerance)
        {
            // Casts the element pointer to the vertical-element interface IBcVLinearEl* that
            // IsDefinedAtX takes, and passes the tolerance through unchanged.
            var isDefined = NativeLinearGeometry.IsDefinedAtX((IBcVLinearEl*)getBcLinearEl(), x, ptToPtTolerance);
            GC.KeepAlive(this);
            return isDefined;
        }
    }

    public unsafe partial class Spiral
    {
        /// <summary>The kind of transition curve.</summary>
        public virtual SpiralType SpiralType
        {
            get
            {
                // The native int is cast directly to SpiralType, so the two numberings must match.
                var spiralType = (SpiralType)NativeLinearGeometry.GetSpiralType(GetUnmanagedSpiral());
                GC.KeepAlive(this);
                return spiralType;
            }
        }
    }

    public partial class CantCalculator
    {
        private partial class PointEnumerator
        {
            ICantPoint IEnumerator<ICantPoint>.Current
            {
                // Forwards to _getCurrent for the explicit generic Current.
                get { return _getCurrent(); }
            }

            public unsafe bool MoveNext()
            {
                // Hands the current native point back so the engine returns the one after it.
                // m_curr is overwritten each time, so once the engine returns null it stays null
                // and MoveNext returns false.
                m_curr = NativeLinearGeometry.GetNextCantPoint(m_native, m_curr);
                GC.KeepAlive(this);
                return m_curr != null;
            }
        }

        private partial class PointEnumerable
        {
            public IEnumerator<ICantPoint> GetEnumerator()
            {
                // Forwards to _getEnumerator.
                return _getEnumerator();
            }
        }

        private partial class CantPoint
        {
            public unsafe double Cant
            {
                // Reads the cant from the native point m_point on each access, without caching it.
                get { return NativeLinearGeometry.GetCant(m_point); }
            }

            public unsafe ICantPoint.TransitionType Transition
            {
                // The native int is cast to TransitionType, so the two numberings must match.
                get { return (ICantPoint.TransitionType)NativeLinearGeometry.GetTransition(m_point); }
            }

            public unsafe CurvatureBend Curvature
            {
                // The native int is cast to CurvatureBend in the same way.
                get { return (CurvatureBend)NativeLinearGeometry.GetCurvatureBend(m_point); }
            }

            public unsafe bool Adverse
            {
                [return: MarshalAs(UnmanagedType.U1)]
                get { return NativeLinearGeometry.IsAdverse(m_point); }
            }

            public unsafe bool Scissors
            {
                [return: MarshalAs(UnmanagedType.U1)]
                get { return NativeLinearGeometry.IsScissors(m_point); }
            }
        }
    }
}
