using Bentley.Cif.LinearGeometry;
using Bentley.GeometryNET;
using Bentley.ECObjects.Schema;
using System.Runtime.InteropServices;
using BCCircle = Bentley.Cif.LinearGeometry.IBcLinearCircle;
using BCClosedCircle = Bentley.Cif.LinearGeometry.IBcLinearClosedCircle;
using Bentley.RalmeNo.Common;
using System.Diagnostics.Contracts;

namespace Bentley.RalmeNo.LinearGeometry
{
    /// <summary>
    /// Circle element. A circle is defined by its center point and radius.
    /// </summary>
    public partial class Circle : CircularArc, ILinearClosedPrimitive
    {
        private unsafe BCCircle* GetUnmanaged()
        {
            // Unlike the other wrappers there is no GC.KeepAlive here, so callers rely on their
            // own reference to this object staying alive.
            return Module1.pg(getBcLinearEl());
        }

        /// <summary>
        /// A constructor that takes a Circle Handle.
        /// </summary>
        /// <param name="bcCircle">The native closed circle.</param>
        internal unsafe Circle(BCClosedCircle* bcCircle) : base((BCCircle*)(bcCircle))
        {
        }

        #region Factory functions

        /// <summary>
        /// Create circle given center and radius.
        /// </summary>
        /// <param name="center">The center point of the circle.</param>
        /// <param name="radius">The radius of the circle.</param>
        /// <returns>A circle that has been created.</returns>
        public static Circle Create1(DPoint3d center, double radius)
        {
            // Same as CreateByCenterRadius.
            return new Circle(center, radius);
        }

        /// <summary>
        /// Create circle given center and radius.
        /// </summary>
        /// <param name="center">The center point of the circle.</param>
        /// <param name="radius">The radius of the circle.</param>
        /// <returns>A circle that has been created.</returns>
        public static Circle CreateByCenterRadius(DPoint3d center, double radius)
        {
            return new Circle(center, radius);
        }

        #endregion

        #region ILinearElementAcceptor

        /// <summary>
        /// Accepts a <c>LinearElementVisitor</c> and handles linear element specific functionality. In
        /// this case the method calls the Visit method for circular arcs.
        /// </summary>
        /// <param name="visitor">Instance of a <c>LinearElementVisitor</c> that handles the visitor
        /// pattern over <c>LinearElement</c>.</param>
        public override void Accept(LinearElementVisitor visitor)
        {
            // Circles are sent to the CircularArc overload of Visit, so visitors have no separate
            // circle case.
            visitor.Visit(this);
        }

        #endregion

        /// <summary>
        /// Return area of circle, 
        /// </summary>
        /// <param name="strokingTolerance"> The stroking tolerance</param>
        /// <returns>The area of the circle</returns>
        public virtual double GetBestApproximatedArea(double strokingTolerance)
        {
            // Uses Base.__TOL__ as the tolerance.
            return GetBestApproximatedArea(strokingTolerance, Base.__TOL__);
        }

        /// <summary>
        /// Checks if the element is closed.
        /// </summary>
        /// <returns>Always true.</returns>
        [Pure]
        [return: MarshalAs(UnmanagedType.U1)]
        protected override bool _IsClosed()
        {
            // A circle is closed by definition, whatever its native state.
            return true;
        }

    }
}
