using System;
using Bentley.GeometryNET;
using Bentley.GeometryNET.Structs;
using Bentley.RalmeNo.Geometry.ParametricCell;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Dgn;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.LinearGeometry.ComplexConstructions;

namespace Bentley.RalmeNo.GeometryModel
{
    /// <summary>Defines a Circle element created from an existing element tangent through.</summary>
    public class CircleByThroughPointRadiusElementRule : CircleRule, ISidedCircleRule
    {
        //
        //-------------------------Entries-----------------------
        //
        /// <summary>Defines Tags for EntryRules owned by this Class</summary>
        public enum EntryTag
        {
            /// <summary>Tag for 2D point at which to start the Circle.</summary>
            ThruPoint = 0,
            /// <summary>Tag for distance value specifying the radius of the Circle</summary>
            Radius = 1
        }
        //
        // Entries
        //
        #region Entries
        /// <summary>Gets the Thru point of the Circle.</summary>
        public PointEntry ThruPoint { get { return (PointEntry)GetEntry((uint)EntryTag.ThruPoint); } }
        /// <summary>Gets the Radius of the Circle.</summary>
        public RadiusEntry Radius { get { return (RadiusEntry)GetEntry((uint)EntryTag.Radius); } }
        #endregion
        //
        // Targets
        //
        /// <summary>Defines Tags for Target Rules owned by this Class</summary>
        private enum TargetTag
        {
            /// <summary>Tag for target arc to be constructed.</summary>
            ConstrainedPoint = 10
        }
        //
        // Targets
        //
        #region Targets
        /// <summary>Gets the referenced element that the circle starts tangent to.</summary>
        public LinearEntity2d ReferencedElement { get { return GetContrainedPoint((int)TargetTag.ConstrainedPoint).BaseElement; } }
        /// <summary>Gets the solution tangent point that the circle has at the start.</summary>
        public ConstrainedPointEntity2d TangentPoint { get { return GetContrainedPoint((int)TargetTag.ConstrainedPoint); } }
        //
        //-------------------------Fields-----------------------
        //
        private Boolean m_startPointConstaint = true;
        //
        //-------------------------Properties-------------------
        //
        /// <summary>Gets the flag that indicates the starting point for the circle is constrained as the tangency.</summary>
        public bool StartPointConstraint
        {
            get
            {
                return m_startPointConstaint;
            }
            internal set
            {
                m_startPointConstaint = value;
            }
        }
        #endregion

        #region ISidedCircleRule Members

        private OptionEntry<CircleSide> m_side = new OptionEntry<CircleSide>(CircleSide.Left);

        /// <summary>
        /// Gets/Sets side
        /// </summary>
        public OptionEntry<CircleSide> Side
        {
            get { return m_side; }
            set { m_side = value; }
        }

        #endregion

        /// <summary>
        /// Protected default constructor for persistence
        /// </summary>
        protected CircleByThroughPointRadiusElementRule() : base() { }

        /// <summary>
        /// Internal creation function for persistence
        /// </summary>
        internal static CircleByThroughPointRadiusElementRule Create()
        {
            return new CircleByThroughPointRadiusElementRule();
        }

        /// <summary>Creates instance of the CircleByThroughPointRadiusElementRule rule</summary>
        /// <param name="civilModel">The owning Civil model.</param>
        /// <param name="refElement">Reference linear element</param>
        /// <param name="thruPoint">Thru point entry</param>
        /// <param name="radius">Radius distance entry</param>
        /// <param name="factory">Factory to create new target entities</param>
        /// <param name="constrainedPointEntity2dFactory">Facory for targets</param>
        public CircleByThroughPointRadiusElementRule(CivilModel civilModel,
            LinearEntity2d refElement,
            PointEntry thruPoint,
            RadiusEntry radius,
            OptionEntry<CircleSide> circleSide,
            Boolean startPointIsConstraint,
            IPointEntity2dFactory factory,
            IConstrainedPointEntity2dFactory constrainedPointEntity2dFactory)
            : base(civilModel, radius.Parameter)
        {
            // The constrained point is created first with a zero placeholder location;
            // ConstructTargets at the end evaluates the circle, and a single-element solution
            // overwrites this point with the arc start.
            constrainedPointEntity2dFactory.CreateConstrainedPointEntity2d((int)TargetTag.ConstrainedPoint, this, refElement, new DPoint3d(), true);
            AddEntry((uint)EntryTag.ThruPoint, thruPoint.ShallowCopy());
            AddEntry((uint)EntryTag.Radius, radius.ShallowCopy());
            m_startPointConstaint = startPointIsConstraint;
            m_side = circleSide;
            // Must run last: evaluation reads ThruPoint, Radius, m_side and the constrained point,
            // so all of them have to be in place first.
            ConstructTargets(factory);
        }

        /// <summary>Checks the integrity of this CircleByThroughPointRadiusElementRule</summary>
        /// <param name="report">integrity problem report</param>
        protected override void CheckIntegrity(ModelIntegrityReport report)
        {
            base.CheckIntegrity(report);
            if (ThruPoint == null) { report.AddLog(true, this, " : Missing ThruPoint."); }
            if (Radius == null) { report.AddLog(true, this, " : Missing Radius."); }
            if (TangentPoint == null || ReferencedElement == null) { report.AddLog(true, this, " : Missing ReferencedElement."); }
            if (TangentPoint == null) { report.AddLog(true, this, " : Missing TangentPoint."); }
        }

        /// <summary>
        /// Find intersection on left side
        /// </summary>
        /// <returns>geom</returns>
        public CircularArc GetLeftSolution()
        {
            // The left solution asks the constructor for Hand.Right; the side and hand are swapped
            // on purpose, matching ConstructCircle().
            return ConstructCircle(Hand.Right);
        }

        /// <summary>
        /// Find intersection on right side
        /// </summary>
        /// <returns>geom</returns>
        public CircularArc GetRightSolution()
        {
            // The right solution asks for Hand.Left, the mirror of GetLeftSolution.
            return ConstructCircle(Hand.Left);
        }

        /// <summary>
        /// Returns null when the constructor finds no solution, or when the result is not a
        /// CircularArc.
        /// </summary>
        private CircularArc ConstructCircle(Hand hand)
        {
            LinearGeometry.LinearElement element =
                new TLCLToElementConstructor(
                (ReferencedElement).BaseGeometry, ThruPoint.PointElement.Coordinates, ArcConstructionType.ArcRadius) { ArcRadius = Radius.Value }.GetSolution(hand, false, false);
            if (element == null)
                return null;
            // A complex result yields its first sub-element; the tangent point is set from the
            // complex start point.
            if (element is LinearComplex)
            {
                LinearElement[] elements = (element as LinearComplex).GetSubLinearElements();
                // An empty complex falls through, and the element as CircularArc below then gives
                // null.
                if (elements.Length > 0)
                {
                    TangentPoint.SetCoordinates(element.StartPoint.Coordinates);
                    return elements[0] as CircularArc;                      // part [0] should be the arc from the constructed spiral
                }
            }
            // This is a hack because the TLCLToElementConstructor is not returning an updated StartPoint
            TangentPoint.SetCoordinates(element.StartPoint.Coordinates);
            return element as CircularArc;
        }

        /// <summary>
        /// Create circley by through point, radius
        /// </summary>
        /// <returns>geom</returns>
        protected override CircularArc ConstructCircle()
        {
            // Side maps to the opposite hand: Right gives Hand.Left and Left gives Hand.Right, the
            // same as GetRightSolution and GetLeftSolution.
            Hand hand = (m_side.Value == CircleSide.Right) ? Hand.Left : Hand.Right;
            return ConstructCircle(hand);
        }
    }
}
