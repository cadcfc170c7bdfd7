/*
 * Builds a circle from one reference element, a through point and an end point, taking the first
 * arc of a TLCLToElementConstructor solution. The two points are held as entries tagged 0 and 1.
 * The reference element is reached through one constrained point target tagged 10. ConstructCircle
 * picks the left or right hand from the Side option. Every construction, including GetLeftSolution
 * and GetRightSolution, moves the constrained point to the start of the resulting arc.
 */
using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.LinearGeometry.ComplexConstructions;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Objects.Data;
using Bentley.GeometryNET;

namespace Bentley.RalmeNo.GeometryModel
{
    public class CircleBy2ThroughPointsElementRule : CircleRule, ISidedCircleRule
    {
        public enum EntryTag
        {
            ThruPoint,
            EndPoint
        }
        private enum TargetTag
        {
            ConstrainedPoint = 10
        }

        #region Properties
        /// <summary>
        /// Set from the constructor's startPointIsConstraint argument; only StartPointConstraint
        /// reads it here.
        /// </summary>
        private bool m_startPointConstaint = true;
        private OptionEntry<CircleSide> m_circleSide = new OptionEntry<CircleSide>(CircleSide.Left);
        #endregion

        #region Constructors
        protected CircleBy2ThroughPointsElementRule() : base()
        {
        }
        internal static CircleBy2ThroughPointsElementRule Create()
        {
            return new CircleBy2ThroughPointsElementRule();
        }
        public CircleBy2ThroughPointsElementRule(CivilModel civilModel, LinearEntity2d refElement, PointEntry thruPnt2d, PointEntry endPnt2d, OptionEntry<CircleSide> circleSide, bool startPointIsConstraint, IPointEntity2dFactory factory, IConstrainedPointEntity2dFactory constrainedPointEntity2dFactory)
        : base (civilModel)
        {
            m_startPointConstaint = startPointIsConstraint;
            m_circleSide = circleSide;
            // Both point entries are stored via ShallowCopy, and ConstructTargets runs only after
            // they and the constrained point are registered.
            AddEntry(((uint)EntryTag.ThruPoint), thruPnt2d.ShallowCopy());
            AddEntry(((uint)EntryTag.EndPoint), endPnt2d.ShallowCopy());
            constrainedPointEntity2dFactory.CreateConstrainedPointEntity2d(((int)TargetTag.ConstrainedPoint), this, refElement, new DPoint3d(), true);
            ConstructTargets(factory);
        }
        #endregion
        #region Public properties
        public LinearEntity2d ReferencedElement
        {
            get { return ReferencePoint.BaseElement; }
        }
        public ConstrainedPointEntity2d ReferencePoint
        {
            get { return GetContrainedPoint(((int)TargetTag.ConstrainedPoint)); }
        }
        public PointEntry ThruPoint
        {
            get { return ((PointEntry)(GetEntry(((uint)EntryTag.ThruPoint)))); }
        }
        public PointEntry EndPoint
        {
            get { return ((PointEntry)(GetEntry(((uint)EntryTag.EndPoint)))); }
        }
        public OptionEntry<CircleSide> Side
        {
            get { return m_circleSide; }
            set { m_circleSide = value; }
        }
        public bool StartPointConstraint
        {
            get { return m_startPointConstaint; }
            internal set { m_startPointConstaint = value; }
        }
        #endregion
        #region Public methods
        public CircularArc GetLeftSolution()
        {
            return ConstructCircle(Hand.Left);
        }
        public CircularArc GetRightSolution()
        {
            return ConstructCircle(Hand.Right);
        }
        #endregion
        #region Protected methods
        private CircularArc ConstructCircle(Hand hand)
        {
            LinearElement linear;
            // Built from the element's base geometry and the end point's value; the through point
            // is set before GetSolution is asked for one hand.
            TLCLToElementConstructor constructor = new TLCLToElementConstructor(ReferencedElement.BaseGeometry, EndPoint.Value, ArcConstructionType.ThroughDeltaAngleLengthOut);
            constructor.ThruPoint = ThruPoint.Value;
            linear = constructor.GetSolution(hand);
            if (linear == null)
                return null;
            Bentley.RalmeNo.LinearGeometry.CircularArc arc = null;
            // A complex solution contributes only its first sub-element; an element that is not a
            // CircularArc makes the as-cast give a null arc.
            if (linear is LinearComplex)
            {
                arc = (linear as LinearComplex).GetSubLinearElements()[0] as CircularArc;
            }
            else
            {
                arc = linear as CircularArc;
            }

            // Moves the constrained point onto the arc start, so a call to GetLeftSolution or
            // GetRightSolution also updates the reference point as a side effect.
            ReferencePoint.SetCoordinates(arc.StartPoint.Coordinates);
            return arc;
        }

        protected override GeometricEntityReferencingRule.Linear2dReferenceInterest GetLinear2dReferenceInterest(LinearEntity2d entity)
        {
            // Every referenced entity is declared as interesting for its base geometry only.
            return GeometricEntityReferencingRule.Linear2dReferenceInterest.BaseGeometryOnly;
        }

        protected override CircularArc ConstructCircle()
        {
            // Right maps to Hand.Right; any other side value maps to Hand.Left.
            Hand hand = m_circleSide.Value == CircleSide.Right ? Hand.Right : Hand.Left;
            return ConstructCircle(hand);
        }

        protected override void CheckIntegrity(ModelIntegrityReport report)
        {
            base.CheckIntegrity(report);
            // A null ReferencePoint logs both this message and the Missing ReferencedPoint one;
            // the short-circuit keeps ReferencedElement from being read in that case.
            if (ReferencePoint == null || ReferencedElement == null)
                report.AddLog(true, this, " : Missing ReferencedElement.");
            if (ReferencePoint == null)
                report.AddLog(true, this, " : Missing ReferencedPoint.");
            if (ThruPoint == null)
                report.AddLog(true, this, " : Missing ThruPoint.");
            if (EndPoint == null)
                report.AddLog(true, this, " : Missing EndPoint.");
        }
        #endregion
    }
}
