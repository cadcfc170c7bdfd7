using System.Runtime.InteropServices;
using Bentley.GeometryNET;
using Bentley.Cif.LinearGeometry;

namespace Bentley.RalmeNo.LinearGeometry
    {
    /// <summary>
    /// LineString3ds (3-D equivalent of LineStrings).
    /// </summary>
    public unsafe partial class LineString3d : ProfiledElement, IReversible
        {
        /// <summary>
        /// Returns unmanaged object pointer
        /// </summary>
        /// <returns></returns>
        protected IBcLinearLineString3d* GetUnmanaged()
            {
            // The cast assumes the native element is a 3D line string, and closed subclasses share
            // it.
            return (IBcLinearLineString3d*)getBcLinearEl();
            }
        internal LineString3d()
            {
            }

        /// <summary>
        /// Create a LineString3d using a point array.
        /// </summary>
        /// <param name="points">vertices of the LineString3d</param>
        /// <param name="tol">Tolerance used for detecting zero-length lines (lines where each point is within tolerance distance of the next) and removing them from the output.</param>
        /// <returns>a LineString element</returns>
        public static LineString3d Create1 (DPoint3d[] points, double tol)
            {
            // Points that lie within tol of the next point are dropped as zero-length segments.
            return CreateByPoints (points, tol);
            }

        /// <summary>
        /// Create a LineString3d using a point array.
        /// </summary>
        /// <param name="points">vertices of the LineString3d</param>
        /// <param name="checkXYLength">Check plan lengths of line segments, ignorning Z component and throw an exception if any are zero-length.</param>
        /// <returns>a LineString element</returns>
        public static LineString3d Create1 (DPoint3d[] points, [MarshalAs (UnmanagedType.U1)] bool checkXYLength)
            {
            // Setting checkXYLength to true throws when any segment has zero plan length even if
            // its Z values differ.
            return CreateByPoints (points, checkXYLength);
            }

        /// <summary>
        /// Create a LineString3d using a point array and point to point tolerance.
        /// </summary>
        /// <param name="points">vertices of the LineString3d</param>
        /// <returns>a LineString element</returns>
        public static LineString3d Create1(DPoint3d[] points)
            {
            return CreateByPoints (points);
            }
        /// <summary>
        /// Returns vertices for this LineString3d.  Note that this list will contain the starting station of the LineString3d but no other station information, and no curve information.
        /// </summary>
        public DPoint3d[] Vertices
            {
            get
                {
                // The array holds only vertices: the start station is present, but no other
                // station or curve data.
                return GetVertices();
                }
            }

        /// <summary>
        /// Visitor Pattern Accept
        /// </summary>
        /// <param name="visitor"><see cref="LinearElementVisitor"/></param>
        public override void Accept (LinearElementVisitor visitor)
            {
                visitor.Visit(this);
            }
        }

    /// <summary>
    /// A 3D closed LineString.
    /// </summary>
    public unsafe partial class ClosedLineString3d : LineString3d, ILinearClosedPrimitive
        {
            /// <summary>
            /// Is the ClosedLineString3d ClockWise?
            /// </summary>
            public virtual bool IsClockWise
                {
                [return: MarshalAs (UnmanagedType.U1)]
                get
                    {
                    // The native element is cast to the closed interface, which is valid because
                    // this type is always closed.
                    return IBcLinearElClosedLineString_IsClockWise ((IBcLinearElClosed*)getBcLinearEl());
                    }
                }

            /// <summary>
            /// Calculate the area of the closed LineString3d. The LineString3d will be regarded as a closed 
            /// polygon with curve/s projected onto a plane characterized by its X and Y direction.
            /// </summary>
            public virtual double Area
                {
                get
                    {
                    // The area is computed in the XY plane, so Z is ignored.
                    return IBcLinearElClosedLineString_CalculateArea ((IBcLinearElClosedPrimitive*)getBcLinearEl());
                    }
                }

            /// <summary>
            /// Return Area of closed polygon represented by the linestring.
            /// </summary>
            /// <param name="strokingTolerance">In the case that the linestring has curve implications (via a blend chord factor > 0) this factor is used for accurate curve stroking to determine the area.</param>
            /// <returns>Area of the closed polygon represented by the linestring</returns>
            public virtual double GetBestApproximatedArea (double strokingTolerance)
            {
            return GetBestApproximatedArea (strokingTolerance, Base.__TOL__);
            }
            /// <summary>
            /// Retruns area by using the tolerance.
            /// </summary>
            /// <param name="strokingTolerance">Tolerance</param>
            /// <param name="tol">The point to point tolerance used while checking for closed balf.</param>
            /// <returns></returns>
            public virtual double GetBestApproximatedArea (double strokingTolerance, double tol)
            {
            // The stroking tolerance only matters when the blend chord factor gives the line
            // string curved parts; tol is used for the closure check.
            return IBcLinearElClosedLineString_GetBestApproximatedArea ((IBcLinearElClosed*)getBcLinearEl(), strokingTolerance, tol);
            }

            /// <summary>
            /// Visitor Pattern Accept
            /// </summary>
            /// <param name="visitor"><see cref="LinearElementVisitor"/></param>
            public override void Accept (LinearElementVisitor visitor)
            {
            // Closed 3D line strings are visited as plain LineString3d, since there is no separate
            // visit for them.
            base.Accept(visitor);
            }

        /// <summary>
        /// Does LineString3d represent a closed shape?
        /// </summary>
        /// <returns>true, if the element is a closed shape</returns>
        [return: MarshalAs (UnmanagedType.U1)]
        protected override bool _IsClosed()
            {
            return true; //this class is a closed object
            }
        }
    }
