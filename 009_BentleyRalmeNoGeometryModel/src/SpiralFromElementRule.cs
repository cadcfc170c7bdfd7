/*
 * Builds a spiral transition that starts where a given start point projects onto a back element,
 * which may be offset, and ends at a target radius. The start point, the radius, one shared
 * end-definition slot and the back-transition entry are kept as tagged entries. Hand, direction
 * and transition method are held in plain fields. ConstructTarget reads all of these to derive the
 * start radius and heading from the projected point, asks the transition definition for the
 * element, and updates the back element's constrained point. The built geometry is then exposed
 * through GetBackTransitionGeometry and through the IGeometryTagProvider members under the single
 * BackTransition tag.
 */
using System;
using System.Collections.Generic;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.LinearGeometry.ComplexConstructions;

namespace Bentley.RalmeNo.GeometryModel
{
    /// <summary>
    /// Rule that creates a spiral transition starting from a point projected on a (possibly offset) back element.
    /// </summary>
    public class SpiralFromElementRule : BackElementRule, IGeometryTagProvider
    {
        /// <summary>
        /// Name passed to GeometryTag.InitializeTag when the BackTransition tag in Tags is first
        /// built.
        /// </summary>
        private const string TAG_BackTransition = "SFE_Transition";

        /// <summary>
        /// Stays null until the Log property is first read.
        /// </summary>
        private Bentley.Logging.ILogger m_logger;
        /// <summary>
        /// The default None makes GetBackTransitionGeometry return null until
        /// SetBackTransitionDefinition records another method. That setter writes into this
        /// object's Value rather than replacing the object.
        /// </summary>
        private OptionEntry<TransitionDefinitionMethod> m_backTransitionDefinition = new OptionEntry<TransitionDefinitionMethod>(TransitionDefinitionMethod.None);
        /// <summary>
        /// Defaults seen by ConstructTarget when an instance is never given a hand or direction: a
        /// left-hand spiral running backward.
        /// </summary>
        private OptionEntry<LinearGeometry.Hand> m_hand = new OptionEntry<LinearGeometry.Hand>(LinearGeometry.Hand.Left);
        /// <summary>
        /// False means the spiral runs against the back element's tangent, and ConstructTarget then
        /// adds pi to the projected direction.
        /// </summary>
        private BoolEntry m_isForward = new BoolEntry(false);

        /// <summary>
        /// Create an Empty instance.
        /// </summary>
        protected SpiralFromElementRule() { }

        /// <summary>
        /// Factory for the protected empty constructor. The returned rule holds no entries, so the
        /// setters must be called before GetRadius or ConstructTarget can use Radius or StartPoint.
        /// </summary>
        internal static SpiralFromElementRule Create()
        {
            return new SpiralFromElementRule();
        }

        /// <summary>
        /// Fully-defines this Rule with a linear-element as a "Back-Element".
        /// </summary>
        public SpiralFromElementRule(CivilModel civilModel, PointEntry startPoint, RadiusEntry radius, PointEntry endPoint, LinearEntity2d backElementReference, OffsetEntry backOffset, TransitionDefinition backTransitionDefinition, OptionEntry<LinearGeometry.Hand> arcHand, BoolEntry isForward, OptionEntry<ElementExtendOrTrimElementOption> truncateOption, ILinearEntity2dFactory factory, IConstrainedPointEntity2dFactory constrainedPointEntity2dFactory)
            : base(civilModel, backElementReference, backOffset, truncateOption, constrainedPointEntity2dFactory)
        {
            AddEntry((uint)EntryTag.StartPoint, startPoint.ShallowCopy());
            AddEntry((uint)EntryTag.Radius, radius.ShallowCopy());
            // The end slot receives the end point here. SetArcLength, SetArcSweepAngle and
            // SetEndDirection can later replace it with another kind of end definition.
            AddEntry((uint)EntryTag.EndPointOrLengthOrSweepAngleOrEndDirection, endPoint.ShallowCopy());
            SetBackTransitionDefinition(backTransitionDefinition);
            Hand = arcHand;
            // Hand and IsForward keep the passed objects themselves, whereas the entries above
            // store the result of ShallowCopy.
            IsForward = isForward;
            // Called only after the entries, back transition, hand and direction above are in
            // place.
            CreateGeometry(factory, false);
        }

        /// <summary>
        /// Indicates whether the spiral runs in the direction of the back element.
        /// </summary>
        public BoolEntry IsForward
        {
            get { return m_isForward; }
            set { m_isForward = value; }
        }

        /// <summary>
        /// The hand of the spiral.
        /// </summary>
        public OptionEntry<LinearGeometry.Hand> Hand
        {
            get { return m_hand; }
            set { m_hand = value; }
        }

        /// <summary>
        /// The radius at the end of the spiral.
        /// </summary>
        public RadiusEntry Radius
        {
            // Null when no radius entry has been added; GetRadius and ConstructTarget both need it
            // set.
            get { return GetEntry((uint)EntryTag.Radius) as RadiusEntry; }
        }

        /// <summary>
        /// The sweep angle, if the end is defined by one.
        /// </summary>
        public AngleEntry ArcSweepAngle
        {
            // ArcSweepAngle, ArcLength, EndDirection and EndPoint read the same entry slot. Each
            // returns null unless the stored entry is of its own type, so at most one of the four
            // is non-null.
            get { return GetEntry((uint)EntryTag.EndPointOrLengthOrSweepAngleOrEndDirection) as AngleEntry; }
        }

        /// <summary>
        /// The length, if the end is defined by one.
        /// </summary>
        public DistanceEntry ArcLength
        {
            get { return GetEntry((uint)EntryTag.EndPointOrLengthOrSweepAngleOrEndDirection) as DistanceEntry; }
        }

        /// <summary>
        /// The end direction, if the end is defined by one.
        /// </summary>
        public virtual DirectionEntry EndDirection
        {
            get { return GetEntry((uint)EntryTag.EndPointOrLengthOrSweepAngleOrEndDirection) as DirectionEntry; }
        }

        /// <summary>
        /// The end point, if the end is defined by one.
        /// </summary>
        public virtual PointEntry EndPoint
        {
            get { return GetEntry((uint)EntryTag.EndPointOrLengthOrSweepAngleOrEndDirection) as PointEntry; }
        }

        /// <summary>
        /// The point that is projected on the back element to start the spiral.
        /// </summary>
        public virtual PointEntry StartPoint
        {
            get { return GetEntry((uint)EntryTag.StartPoint) as PointEntry; }
        }

        /// <summary>
        /// The entry defining the back transition.
        /// </summary>
        public Entry BackTransitionEntry
        {
            // Null until SetBackTransitionDefinition stores an entry for a method other than None.
            get { return GetEntry((uint)EntryTag.BackTransitionEntry); }
        }

        /// <summary>
        /// The method used to define the back transition.
        /// </summary>
        public OptionEntry<TransitionDefinitionMethod> BackTransitionDefinitionMethod
        {
            get { return m_backTransitionDefinition; }
            set { m_backTransitionDefinition = value; }
        }

        internal BaseTransitionLink GetBackTransition()
        {
            // Uses the definition that GetBackTransitionDefinition rebuilds on every call.
            return GetBackTransitionDefinition().TransitionLink;
        }

        private Bentley.Logging.ILogger Log
        {
            get
            {
                if (m_logger == null)
                {
                    // Created once, named from the runtime type, so a derived rule logs under its
                    // own type name.
                    m_logger = Bentley.ECSystem.Logging.LoggerManager.CreateLogger(GetType().ToString());
                }
                return m_logger;
            }
        }

        /// <summary>
        /// Returns the back transition part of the supplied target geometry.
        /// </summary>
        public LinearElement GetBackTransitionGeometry(LinearElement tgtElement)
        {
            // With no transition method there is no back transition part, whatever the geometry.
            if (BackTransitionDefinitionMethod.Value == TransitionDefinitionMethod.None)
                return null;

            LinearComplex complex = tgtElement as LinearComplex;
            // A non-complex element is returned whole, as the transition itself.
            if (complex == null)
                return tgtElement;

            LinearElement[] subElements = complex.GetSubLinearElements();
            // An upper bound of -1 means an empty array, and an empty complex gives no transition.
            if (subElements.GetUpperBound(0) < 0)
                return null;

            TransitionDefinition definition = GetBackTransitionDefinition();
            // For a spiral the length depends on a radius, taken from the first CircularArc in the
            // complex, or 0.0 when there is none. A zero spiral length or curve length means no
            // transition was produced.
            if (definition.IsSpiral)
            {
                double radius = 0.0;
                foreach (LinearElement subElement in subElements)
                {
                    if (subElement is CircularArc)
                    {
                        radius = (subElement as CircularArc).Radius;
                        break;
                    }
                }
                if (definition.GetSpiralLength(radius) == 0.0)
                    return null;
            }
            else if (definition.GetCurveLength() == 0.0)
            {
                return null;
            }

            // A leading Line is skipped. For example, [Line, spiral, arc] yields the spiral, while
            // [Line] alone yields null; any other first element is the transition.
            if (subElements[0] is Line)
                return subElements.Length > 1 ? subElements[1] : null;
            return subElements[0];
        }

        /// <summary>
        /// Returns the back transition part of the target geometry.
        /// </summary>
        public override LinearElement GetBackTransitionGeometry()
        {
            // Only a Valid target is examined, so a target left Invalid or UnDefined never yields
            // a transition.
            if (BackTransitionDefinitionMethod.Value != TransitionDefinitionMethod.None && TargetLinearEntity.State == State.Valid)
                return GetBackTransitionGeometry(TargetLinearEntity.BaseGeometry);
            return null;
        }

        /// <summary>
        /// Returns the radius value.
        /// </summary>
        public double GetRadius()
        {
            return Radius.Value;
        }

        /// <summary>
        /// Sets or replaces the end point.
        /// </summary>
        public void SetEndPoint(PointEntry endPoint)
        {
            // An empty slot gets the copy added. Otherwise the stored entry is replaced only when
            // it differs from the argument under !=.
            if (GetEntry((uint)EntryTag.EndPointOrLengthOrSweepAngleOrEndDirection) == null)
            {
                AddEntry((uint)EntryTag.EndPointOrLengthOrSweepAngleOrEndDirection, endPoint.ShallowCopy());
                return;
            }
            if (EndPoint != endPoint)
                ReplaceEntry((uint)EntryTag.EndPointOrLengthOrSweepAngleOrEndDirection, EndPoint, endPoint.ShallowCopy());
        }

        /// <summary>
        /// Sets or replaces the start point.
        /// </summary>
        public void SetStartPoint(PointEntry startPoint)
        {
            // Same add-or-replace pattern as SetEndPoint, applied to the start point entry.
            if (GetEntry((uint)EntryTag.StartPoint) == null)
            {
                AddEntry((uint)EntryTag.StartPoint, startPoint.ShallowCopy());
                return;
            }
            if (StartPoint != startPoint)
                ReplaceEntry((uint)EntryTag.StartPoint, StartPoint, startPoint.ShallowCopy());
        }

        /// <summary>
        /// Sets or replaces the radius.
        /// </summary>
        public void SetRadius(RadiusEntry radius)
        {
            // Same add-or-replace pattern, applied to the radius entry.
            if (GetEntry((uint)EntryTag.Radius) == null)
            {
                AddEntry((uint)EntryTag.Radius, radius.ShallowCopy());
                return;
            }
            if (Radius != radius)
                ReplaceEntry((uint)EntryTag.Radius, Radius, radius.ShallowCopy());
        }

        /// <summary>
        /// Defines the end by a sweep angle, replacing any other end definition.
        /// </summary>
        public void SetArcSweepAngle(AngleEntry sweepangle)
        {
            // The end slot may hold any of four entry types. The old entry is fetched through the
            // getter matching its stored type so ReplaceEntry receives it; for example, a stored
            // DistanceEntry is passed via ArcLength.
            Entry current = GetEntry((uint)EntryTag.EndPointOrLengthOrSweepAngleOrEndDirection);
            if (current == null)
            {
                AddEntry((uint)EntryTag.EndPointOrLengthOrSweepAngleOrEndDirection, sweepangle.ShallowCopy());
                return;
            }
            if (current is PointEntry)
            {
                ReplaceEntry((uint)EntryTag.EndPointOrLengthOrSweepAngleOrEndDirection, EndPoint, sweepangle.ShallowCopy());
                return;
            }
            if (current is DistanceEntry)
            {
                ReplaceEntry((uint)EntryTag.EndPointOrLengthOrSweepAngleOrEndDirection, ArcLength, sweepangle.ShallowCopy());
                return;
            }
            if (current is DirectionEntry)
            {
                ReplaceEntry((uint)EntryTag.EndPointOrLengthOrSweepAngleOrEndDirection, EndDirection, sweepangle.ShallowCopy());
                return;
            }
            // Reached when the slot holds none of the other three types. The replace is skipped
            // when the stored angle equals the argument under !=.
            if (ArcSweepAngle != sweepangle)
                ReplaceEntry((uint)EntryTag.EndPointOrLengthOrSweepAngleOrEndDirection, ArcSweepAngle, sweepangle.ShallowCopy());
        }

        /// <summary>
        /// Defines the end by a length, replacing any other end definition.
        /// </summary>
        public void SetArcLength(DistanceEntry length)
        {
            // Same type dispatch as SetArcSweepAngle, with the length as the new entry.
            Entry current = GetEntry((uint)EntryTag.EndPointOrLengthOrSweepAngleOrEndDirection);
            if (current == null)
            {
                AddEntry((uint)EntryTag.EndPointOrLengthOrSweepAngleOrEndDirection, length.ShallowCopy());
                return;
            }
            if (current is PointEntry)
            {
                ReplaceEntry((uint)EntryTag.EndPointOrLengthOrSweepAngleOrEndDirection, EndPoint, length.ShallowCopy());
                return;
            }
            if (current is AngleEntry)
            {
                ReplaceEntry((uint)EntryTag.EndPointOrLengthOrSweepAngleOrEndDirection, ArcSweepAngle, length.ShallowCopy());
                return;
            }
            if (current is DirectionEntry)
            {
                ReplaceEntry((uint)EntryTag.EndPointOrLengthOrSweepAngleOrEndDirection, EndDirection, length.ShallowCopy());
                return;
            }
            if (ArcLength != length)
                ReplaceEntry((uint)EntryTag.EndPointOrLengthOrSweepAngleOrEndDirection, ArcLength, length.ShallowCopy());
        }

        /// <summary>
        /// Defines the end by a direction, replacing any other end definition.
        /// </summary>
        public void SetEndDirection(DirectionEntry endDirection)
        {
            // Same type dispatch as SetArcSweepAngle, with the direction as the new entry.
            Entry current = GetEntry((uint)EntryTag.EndPointOrLengthOrSweepAngleOrEndDirection);
            if (current == null)
            {
                AddEntry((uint)EntryTag.EndPointOrLengthOrSweepAngleOrEndDirection, endDirection.ShallowCopy());
                return;
            }
            if (current is PointEntry)
            {
                ReplaceEntry((uint)EntryTag.EndPointOrLengthOrSweepAngleOrEndDirection, EndPoint, endDirection.ShallowCopy());
                return;
            }
            if (current is AngleEntry)
            {
                ReplaceEntry((uint)EntryTag.EndPointOrLengthOrSweepAngleOrEndDirection, ArcSweepAngle, endDirection.ShallowCopy());
                return;
            }
            if (current is DistanceEntry)
            {
                ReplaceEntry((uint)EntryTag.EndPointOrLengthOrSweepAngleOrEndDirection, ArcLength, endDirection.ShallowCopy());
                return;
            }
            if (EndDirection != endDirection)
                ReplaceEntry((uint)EntryTag.EndPointOrLengthOrSweepAngleOrEndDirection, EndDirection, endDirection.ShallowCopy());
        }

        /// <summary>
        /// Sets the hand of the spiral.
        /// </summary>
        public void SetHand(OptionEntry<LinearGeometry.Hand> hand)
        {
            // Same effect as the Hand setter; ConstructTarget reads the new value the next time it
            // builds the geometry.
            m_hand = hand;
        }

        /// <summary>
        /// Returns the definition of the back transition.
        /// </summary>
        public override TransitionDefinition GetBackTransitionDefinition()
        {
            // Rebuilt on each call from the stored method, the back transition entry and a null
            // third argument, so changes to either take effect at once.
            return GetBackTransitionDefinition(m_backTransitionDefinition.Value, BackTransitionEntry, null);
        }

        /// <summary>
        /// Sets the definition of the back transition.
        /// </summary>
        public override void SetBackTransitionDefinition(TransitionDefinition transitionDefinition)
        {
            // For None no entry is stored, and any entry already stored is left in place. The
            // method and spiral type are updated in every case.
            if (transitionDefinition.DefinitionMethod != TransitionDefinitionMethod.None)
            {
                if (BackTransitionEntry == null)
                    AddEntry((uint)EntryTag.BackTransitionEntry, transitionDefinition.Entry.ShallowCopy());
                else if (BackTransitionEntry != transitionDefinition.Entry)
                    ReplaceEntry((uint)EntryTag.BackTransitionEntry, BackTransitionEntry, transitionDefinition.Entry.ShallowCopy());
            }
            // Writes into the OptionEntry currently held, so any other holder of that same object
            // sees the change.
            m_backTransitionDefinition.Value = transitionDefinition.DefinitionMethod;
            BackTransitionSpiralType.Value = transitionDefinition.SpiralType;
        }

        internal override void UpdateOnReversedReference()
        {
            // Reversing the reference flips the direction relative to the back element, so
            // IsForward is toggled before the base update runs.
            IsForward.Value = !IsForward.Value;
            base.UpdateOnReversedReference();
        }

        /// <summary>
        /// Checks the model for integrity.
        /// </summary>
        /// <param name="report">Integrity Report</param>
        protected override void CheckIntegrity(ModelIntegrityReport report)
        {
            // Base checks run first. Each missing input adds its own log line, and the end check
            // fails only when none of the four end kinds is stored.
            base.CheckIntegrity(report);
            if (Radius == null)
                report.AddLog(true, this, " : Missing Radius.");
            if (StartPoint == null)
                report.AddLog(true, this, " : Missing StartPoint.");
            if (BackOffset == null)
                report.AddLog(true, this, " : Missing BackOffset.");
            if (EndPoint == null && ArcLength == null && ArcSweepAngle == null && EndDirection == null)
                report.AddLog(true, this, " : Missing EndPoint Or Length Or SweepAngle Or EndDirection.");
        }

        /// <summary>
        /// Constructs the spiral geometry.
        /// </summary>
        protected override LinearElement ConstructTarget()
        {
            LinearElement backGeometry = BackElement.BaseGeometry;
            // A nonzero offset replaces the back geometry with its offset element, passed through
            // Helpers.ExtendElement before the start point is projected onto it.
            if (Math.Abs(BackOffset.Value) > 0.0)
                backGeometry = Helpers.ExtendElement(BackElement.BaseGeometry.GetOffsetElement(BackOffset.Value));

            // Heading and curvature are read at the foot of the perpendicular from StartPoint. A
            // curvature of 0.002 gives a start radius of 500, while zero curvature leaves 0.0, a
            // tangent start.
            LinearPoint projectedPoint = backGeometry.ProjectPointOnPerpendicular(StartPoint.Value);
            double direction = projectedPoint.TangentDirection;
            double startRadius = 0.0;
            if ((double)projectedPoint.Curvature != 0.0)
                startRadius = Math.Abs(1.0 / (double)projectedPoint.Curvature);

            // A backward spiral runs against the tangent; a tangent direction of 0.5 rad becomes
            // about 3.6416.
            if (!IsForward.Value)
                direction += Math.PI;

            // When the back element curves against the spiral's hand in the direction of travel,
            // the start radius drops to 0.0. For example, forward and Left with curvature -0.002
            // starts at 0.0 instead of 500. Backward travel swaps which curvature sign counts as
            // opposing.
            if (IsForward.Value && Hand.Value == LinearGeometry.Hand.Left)
            {
                if ((double)projectedPoint.Curvature < 0.0)
                    startRadius = 0.0;
            }
            else if (IsForward.Value && Hand.Value == LinearGeometry.Hand.Right)
            {
                if ((double)projectedPoint.Curvature > 0.0)
                    startRadius = 0.0;
            }
            else if (!IsForward.Value && Hand.Value == LinearGeometry.Hand.Left)
            {
                if ((double)projectedPoint.Curvature > 0.0)
                    startRadius = 0.0;
            }
            else if (!IsForward.Value && Hand.Value == LinearGeometry.Hand.Right && (double)projectedPoint.Curvature < 0.0)
            {
                startRadius = 0.0;
            }

            // No transition results when both radii are zero, or when they differ by less than
            // 0.001, as with 500 and 500.0005.
            double endRadius = Radius.Value;
            if (startRadius == 0.0 && endRadius == 0.0)
                return null;
            if (Math.Abs(startRadius - endRadius) < 0.001)
                return null;

            // The back element's constrained point follows the transition's start point, or is
            // flagged with SetError when no transition is built.
            LinearElement transition = GetBackTransitionDefinition().SimpleTransitionLink.GetTransitionElement(projectedPoint.Coordinates, startRadius, endRadius, direction, Hand.Value);
            if (transition != null)
                BackElementConstrainedPoint.SetCoordinates(transition.StartPoint.Coordinates);
            else
                BackElementConstrainedPoint.SetError();

            LinearElement result = transition;
            // With ReverseStatus set, the element is wrapped in a one-member LinearComplex and
            // reversed, so the result is then a complex rather than the bare transition.
            if (result != null && ReverseStatus)
            {
                result = new LinearComplex(new LinearElement[] { result });
                (result as LinearComplex).Reverse();
            }
            return result;
        }

        private List<GeometryTagBucket> GetValidGeometryTags()
        {
            // Holds at most one bucket, with id 1 and the BackTransition tag, and only when the
            // back transition geometry is non-null.
            List<GeometryTagBucket> buckets = new List<GeometryTagBucket>(1);

            int nextBucketId = 0;
            if (GetBackTransitionGeometry() != null)
                buckets.Add(new GeometryTagBucket(++nextBucketId, Tags.BackTransition));

            return buckets;
        }

        List<GeometryTagBucket> IGeometryTagProvider.GetValidGeometryTags() { return GetValidGeometryTags(); }

        /// <summary>
        /// Only the BackTransition tag resolves to geometry; any other tag yields null.
        /// </summary>
        LinearElement IGeometryTagProvider.GetGeometryFromTag(GeometryTag tag)
        {
            if (tag == Tags.BackTransition)
                return GetBackTransitionGeometry();
            return null;
        }

        /// <summary>
        /// Container class to hold the various geometry tags.
        /// </summary>
        public static class Tags
        {
            /// <summary>
            /// Filled on first access through InitializeTag, which receives it by ref.
            /// </summary>
            private static GeometryTag s_BackTransition;

            public static GeometryTag BackTransition => GeometryTag.InitializeTag(ref s_BackTransition, TAG_BackTransition, CurveSetComponent.BackTransition);
        }

        /// <summary>
        /// Numeric keys for this rule's entries in the base entry store. One key is shared by the
        /// four ways of defining the spiral's end, so only one of them can be held at a time.
        /// </summary>
        private enum EntryTag
        {
            BackTransitionEntry = 3,
            Radius = 10,
            EndPointOrLengthOrSweepAngleOrEndDirection = 13,
            StartPoint = 14
        }
    }
}
