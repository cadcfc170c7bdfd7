using System.Runtime.InteropServices;
using Bentley.GeometryNET;
using Bentley.Cif.LinearGeometry;

namespace Bentley.RalmeNo.LinearGeometry
    {
    /// <summary>
    /// LineString (and ClosedLineString).
    /// </summary>
    public unsafe partial class LineString : LinearElement, IReversible
        {
        /// <summary>
        /// Returns unmanaged object pointer
        /// </summary>
        /// <returns></returns>
        protected IBcLinearLineString* GetUnmanaged()
            {
            // The cast assumes the wrapped native element is a line string; ClosedLineString also
            // passes its pointer through here.
            return (IBcLinearLineString*)getBcLinearEl();
            }
        internal LineString()
            {
            }

        /// <summary>
        /// Create a LineString object
        /// </summary>
        /// <param name="points">vertices of the LineString</param>
        /// <returns>a LineString element</returns>
        public static LineString Create1 (DPoint3d[] points)
        {
            return CreateByPoints (points);
        }

        /// <summary>
        /// Visitor Pattern Accept
        /// </summary>
        /// <param name="visitor"><see cref="LinearElementVisitor"/></param>
        public override void Accept(LinearElementVisitor visitor)
            {
            visitor.Visit(this);
            }
        }

    /// <summary>
    /// Closed LineString primitive.
    /// </summary>
    public unsafe partial class ClosedLineString : LineString, ILinearClosedPrimitive
        {
        /// <summary>
        /// The closed native line string is passed to the base as an open one, so the base
        /// accessors work on it unchanged.
        /// </summary>
        internal ClosedLineString(IBcLinearClosedLineString* bcClosedLineString) : base( (IBcLinearLineString*)bcClosedLineString)
            {
            }

        /// <summary>
        /// Return Area of closed polygon represented by the linestring.
        /// </summary>
        /// <param name="strokingTolerance">In the case that the linestring has curve implications (via a blend chord factor > 0) this factor is used for accurate curve stroking to determine the area.</param>
        /// <returns>Area of the closed polygon represented by the linestring</returns>
        public virtual double GetBestApproximatedArea (double strokingTolerance)
            {
            // This overload uses the default point-to-point tolerance, Base.__TOL__, for the
            // closure check.
            return GetBestApproximatedArea (strokingTolerance, Base.__TOL__);
            }

        /// <summary>
        /// Visitor Pattern Accept
        /// </summary>
        /// <param name="visitor"><see cref="LinearElementVisitor"/></param>
        public override void Accept(LinearElementVisitor visitor)
            {
            visitor.Visit(this);
            }

        /// <summary>
        /// Does LineString represent a closed shape?
        /// </summary>
        /// <returns>true, if the element is a closed shape</returns>
        [return: MarshalAs (UnmanagedType.U1)]
        protected override bool _IsClosed()
            {
            // Closure is fixed by the type rather than tested from the vertices.
            return true; //this class is a closed object
            }
        }
    }
