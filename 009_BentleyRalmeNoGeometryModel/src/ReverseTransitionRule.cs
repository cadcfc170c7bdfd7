/*
 * Builds a reverse transition between a back and an ahead linear element, each taken at its own
 * offset, and reports the pieces of the result. The rule's inputs are entries keyed by a private
 * tag enum. One shared slot holds just one of an end point, a length, an angle or a signed tangent
 * length, and the setters add or replace what sits there. ConstructTarget uses the transition type
 * to pick one of two builders. Each builder projects a start station onto the offset elements,
 * derives a start direction, an end point and a near point, and asks an SCSTSCS constructor for a
 * solution. Getters then split the resulting complex into back arc, linear transition and ahead
 * arc, and these pieces feed the geometry tags and the length, angle and radius queries.
 */
using System;
using System.Collections.Generic;
using Bentley.ECObjects;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Schema;
using Bentley.ECSystem;
using Bentley.ECPersistence;
using Bentley.ECPersistence.Query;
using Bentley.ECPersistence.Changes;
using Bentley.ECObjects.Classes;
using System.Collections.Generic;
using GS = Bentley.GeometryNET;

using Bentley.Logging;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;

namespace Bentley.RalmeNo.GeometryModel
{
    /// <summary>
    /// Inherits the back and ahead element references, their offsets, the constrained points and
    /// the truncate option from BackAndAheadElementsRule, and answers tag lookups for the pieces it
    /// builds through IGeometryTagProvider.
    /// </summary>
    public class ReverseTransitionRule : BackAndAheadElementsRule, IGeometryTagProvider
    {
        /// <summary>
        /// Lazily created tags, one for each piece a transition could have, each pairing a string
        /// name with a curve-set component; InitializeTag receives the backing field by ref so it
        /// can fill it on first read and return it afterwards.
        /// </summary>
        public static class Tags
        {
            private static GeometryTag s_backTaper;
            public static GeometryTag BackTaper { get { return GeometryTag.InitializeTag(ref s_backTaper, TAG_BackTaper, LinearGeometry.CurveSetComponent.BackTaper); } }
        
            private static GeometryTag s_backTransition;
            public static GeometryTag BackTransition { get { return GeometryTag.InitializeTag(ref s_backTransition, TAG_BackTransition, LinearGeometry.CurveSetComponent.LeadingTransition); } }

            private static GeometryTag s_backCurve;
            /// <summary>
            /// The back curve is paired with the SWarpCircular component, the ahead curve with
            /// EWarpCircular and the linear transition with MainTangent.
            /// </summary>
            public static GeometryTag BackCurve { get { return GeometryTag.InitializeTag(ref s_backCurve, TAG_BackCurve, LinearGeometry.CurveSetComponent.SWarpCircular); } }

            private static GeometryTag s_linearTransition;
            public static GeometryTag LinearTransition { get { return GeometryTag.InitializeTag(ref s_linearTransition, TAG_LinearTransition, LinearGeometry.CurveSetComponent.MainTangent); } }

            private static GeometryTag s_aheadCurve;
            public static GeometryTag AheadCurve { get { return GeometryTag.InitializeTag(ref s_aheadCurve, TAG_AheadCurve, LinearGeometry.CurveSetComponent.EWarpCircular); } }

            private static GeometryTag s_aheadTransition;
            public static GeometryTag AheadTransition { get { return GeometryTag.InitializeTag(ref s_aheadTransition, TAG_AheadTransition, LinearGeometry.CurveSetComponent.TrailingTransition); } }

            private static GeometryTag s_aheadTaper;
            public static GeometryTag AheadTaper { get { return GeometryTag.InitializeTag(ref s_aheadTaper, TAG_AheadTaper, LinearGeometry.CurveSetComponent.AheadTaper); } }
        
        }

        /// <summary>
        /// Names handed to InitializeTag; nothing outside the Tags class reads them.
        /// </summary>
        private const string TAG_BackTaper = "ReverseTBackTaper";
        private const string TAG_BackTransition = "ReverseTBackTransition";
        private const string TAG_BackCurve = "ReverseTBackCurve";
        private const string TAG_LinearTransition = "ReverseTLinearTransition";
        private const string TAG_AheadCurve = "ReverseTAheadCurve";
        private const string TAG_AheadTransition = "ReverseTAheadTransition";
        private const string TAG_AheadTaper = "ReverseTAheadTaper";

        /// <summary>
        /// Filled on first use by the Log property.
        /// </summary>
        private ILogger m_logger;
        /// <summary>
        /// Defaults for the parameterless path; the main constructor and the property setters swap
        /// in the caller's option objects, while SetDirection, SetLoopOption and SetTransitionType
        /// write only the value into whichever object is held at the time.
        /// </summary>
        private OptionEntry<ReverseTransitionDirection> m_direction = new OptionEntry<ReverseTransitionDirection>(ReverseTransitionDirection.TowardsStartElementBeginPoint);
        private OptionEntry<ReverseTransitionType> m_reverseTransitionType = new OptionEntry<ReverseTransitionType>(ReverseTransitionType.ArcTangentArc);
        /// <summary>
        /// Each builder overwrites this field on every construction, so a value given through
        /// NearPoint or SetNearPoint lasts only until the next build.
        /// </summary>
        private GS.DPoint3d m_nearPoint = new GS.DPoint3d(0, 0);
        private OptionEntry<LoopOption> m_loopOption = new OptionEntry<LoopOption>(LoopOption.None);

        /// <summary>
        /// Adds no entries, so every entry getter returns null until the matching setter fills its
        /// slot.
        /// </summary>
        protected ReverseTransitionRule() : base() { }

        internal static ReverseTransitionRule Create()
        {
            return new ReverseTransitionRule();
        }

        /// <summary>
        /// Decides which way along the back element the transition leaves the start station; the
        /// builders use it to turn the start direction by pi and to pick the sign of distances
        /// measured along the ahead element.
        /// </summary>
        public enum ReverseTransitionDirection
        {
            TowardsStartElementBeginPoint,
            TowardsStartElementEndPoint,
        }

        /// <summary>
        /// ConstructTarget switches on these values; the symmetrical and asymmetrical kinds share
        /// one builder and differ only in the radius ratio they pass on.
        /// </summary>
        public enum ReverseTransitionType
        {
            ArcTangentArc = 4,
            SymmetricalReverseCurve = 6,
            AsymmetricalReverseCurve = 7,
        }

        /// <summary>
        /// Keys into the base class's entry store, cast to UInt32 at every use; the constructor
        /// adds no DistanceAlong entry, and SetDistanceAlong is the only member here that does.
        /// </summary>
        private enum EntryTag
        {
            BackRadius = 3,
            AheadRadius = 4,
            RadiusRatio = 8,
            DistanceAlong = 9,
            StartPoint = 10,
            /// <summary>
            /// One slot serves four kinds of entry; which getter returns non-null depends on the
            /// runtime type of the entry stored there.
            /// </summary>
            EndPointOrLengthOrAngleOrTangentLength = 11,
            StartDistance = 12,
            EndDistance = 13,
        }

        /// <summary>
        /// Back mirrors the near point across the back offset element, Ahead asks the constructor
        /// for its second solution, Both does both and None does neither; only the arc-tangent-arc
        /// builder reads this option.
        /// </summary>
        public enum LoopOption
        {
            None = 1,
            Back = 2,
            Ahead = 3,
            Both = 4,
        }

        /// <summary>
        /// Entries are stored as ShallowCopy results, while the option entries are kept as the
        /// objects passed in; CreateGeometry is called last, after all entries and options are set.
        /// </summary>
        public ReverseTransitionRule(Model.CivilModel civilModel, LinearEntity2d backElementReference, LinearEntity2d aheadElementReference, OffsetEntry backOffset, OffsetEntry aheadOffset,
                                     RadiusEntry backRadius, RadiusEntry aheadRadius, PointEntry startPoint, DistanceAlongEntry startDistance, PointEntry endPoint, DistanceAlongEntry endDistance,
                                     OptionEntry<ReverseTransitionDirection> direction, OptionEntry<ReverseTransitionType> transitionType, NaturalRatioEntry radiusRatio, OptionEntry<LoopOption> loopOption, OptionEntry<TransitionExtendOrTrimElementOption> truncateOption,
                                     ILinearEntity2dFactory factory, IConstrainedPointEntity2dFactory constrainedPointEntity2dFactory)
            : base(civilModel, backElementReference, backOffset, aheadElementReference, aheadOffset, truncateOption, constrainedPointEntity2dFactory)
        {
            AddEntry((UInt32)EntryTag.BackRadius, backRadius.ShallowCopy());
            AddEntry((UInt32)EntryTag.AheadRadius, aheadRadius.ShallowCopy());

            AddEntry((UInt32)EntryTag.StartPoint, startPoint.ShallowCopy());
            AddEntry((UInt32)EntryTag.StartDistance, startDistance.ShallowCopy());

            // The end point goes into the shared slot, so right after construction Length,
            // LinearTransitionAngle and LinearTransitionLength return null until a setter replaces
            // it.
            AddEntry((UInt32)EntryTag.EndPointOrLengthOrAngleOrTangentLength, endPoint.ShallowCopy());
            AddEntry((UInt32)EntryTag.EndDistance, endDistance.ShallowCopy());

            AddEntry((UInt32)EntryTag.RadiusRatio, radiusRatio.ShallowCopy());

            Direction = direction;
            TransitionType = transitionType;

            LoopOpton= loopOption;
            CreateGeometry(factory, false);
        }

        public RadiusEntry BackRadius
        {
            get { return GetEntry((UInt32)EntryTag.BackRadius) as RadiusEntry; }
        }

        public RadiusEntry AheadRadius
        {
            get { return GetEntry((UInt32)EntryTag.AheadRadius) as RadiusEntry; }
        }

        /// <summary>
        /// Non-null only while the shared slot holds an AngleEntry.
        /// </summary>
        public AngleEntry LinearTransitionAngle
        {
            get { return GetEntry((UInt32)EntryTag.EndPointOrLengthOrAngleOrTangentLength) as AngleEntry; }
        }

        public DistanceEntry Length
        {
            get
            {
                // A SignedDistanceEntry is turned away first, so Length answers only for a plain
                // distance and is never non-null together with LinearTransitionLength.
                Entry e = GetEntry((UInt32)EntryTag.EndPointOrLengthOrAngleOrTangentLength);
                if (e as SignedDistanceEntry != null)
                {
                    return null;
                }
                return e as DistanceEntry;
            }
        }

        public SignedDistanceEntry LinearTransitionLength
        {
            get { return GetEntry((UInt32)EntryTag.EndPointOrLengthOrAngleOrTangentLength) as SignedDistanceEntry; }
        }

        public virtual PointEntry StartPoint
        {
            get { return GetEntry((UInt32)EntryTag.StartPoint) as PointEntry; }
        }

        public virtual DistanceAlongEntry StartDistance
        {
            get { return GetEntry((UInt32)EntryTag.StartDistance) as DistanceAlongEntry; }
        }

        public virtual DistanceAlongEntry EndDistance
        {
            get { return GetEntry((UInt32)EntryTag.EndDistance) as DistanceAlongEntry; }
        }

        /// <summary>
        /// Reads the same shared slot as the length and angle getters and is non-null only while a
        /// PointEntry sits there.
        /// </summary>
        public virtual PointEntry EndPoint
        {
            get { return GetEntry((UInt32)EntryTag.EndPointOrLengthOrAngleOrTangentLength) as PointEntry; }
        }

        /// <summary>
        /// The setter replaces the option object; SetDirection instead copies only the value into
        /// the object already held.
        /// </summary>
        public OptionEntry<ReverseTransitionDirection> Direction
        {
            get { return m_direction; }
            set { m_direction = value; }
        }

        public OptionEntry<LoopOption> LoopOpton
        {
            get { return m_loopOption; }
            set { m_loopOption = value; }
        }

        public OptionEntry<ReverseTransitionType> TransitionType
        {
            get { return m_reverseTransitionType; }
            set { m_reverseTransitionType = value; }
        }

        /// <summary>
        /// Hard casts: a missing entry comes back as null, but an entry of another type under this
        /// key throws InvalidCastException.
        /// </summary>
        public StationEntry DistanceAlong
        {
            get { return (StationEntry)GetEntry((UInt32)EntryTag.DistanceAlong); }
        }

        public NaturalRatioEntry RadiusRatio
        {
            get { return (NaturalRatioEntry)GetEntry((UInt32)EntryTag.RadiusRatio); }
        }

        /// <summary>
        /// The arc-tangent-arc builder reads this property back after it has already overwritten
        /// the field with the midpoint, when it mirrors the point for a back loop.
        /// </summary>
        public GS.DPoint3d NearPoint
        {
            set { m_nearPoint = value; }
            get { return m_nearPoint; }
        }

        /// <summary>
        /// Recomputed on every read from the back element's base geometry at BackOffset.Value, and
        /// null if either the offset or the element is missing; the builders call it several times
        /// in one build.
        /// </summary>
        public LinearGeometry.LinearElement BackOffsetElement
        {
            get
            {
                LinearGeometry.LinearElement ret = null;

                if (BackOffset != null && BackElement != null)
                {
                    ret = BackElement.BaseGeometry.GetOffsetElement(BackOffset.Value);
                }

                return ret;
            }
        }

        /// <summary>
        /// Same as BackOffsetElement but for the ahead side, and also used by GetLength for its
        /// projections.
        /// </summary>
        public LinearGeometry.LinearElement AheadOffsetElement
        {
            get
            {
                LinearGeometry.LinearElement ret = null;

                if (AheadOffset != null && AheadElement != null)
                {
                    ret = AheadElement.BaseGeometry.GetOffsetElement(AheadOffset.Value);
                }

                return ret;
            }
        }

        /// <summary>
        /// Same effect as the NearPoint setter, and likewise overwritten by the next build.
        /// </summary>
        public void SetNearPoint(GS.DPoint3d nearPoint)
        {
            m_nearPoint = nearPoint;
        }


        /// <summary>
        /// Builds an arc, tangent, arc transition. The start station is taken on the back
        /// centreline and moved onto the back offset. A default end point, or one derived from the
        /// shared slot or from EndDistance, seeds the near point. The slot's content also sets how
        /// the connecting tangent is constrained, and the loop option can mirror the near point or
        /// ask for the second solution.
        /// </summary>
        private LinearGeometry.LinearElement GetGeometryReverseTransitionArcTangentArc()
        {
            GS.DPoint3d endPoint = GS.DPoint3d.Zero;

            // The constructor receives the unextended offset elements and the base rule's spiral
            // type, while the extended copies made below serve only for the projections and
            // station lookups.
            LinearGeometry.ComplexConstructions.SCSTSCSFromAnyToAnyConstructor constructor
                = new LinearGeometry.ComplexConstructions.SCSTSCSFromAnyToAnyConstructor(BackOffsetElement, AheadOffsetElement, BackTransitionSpiralType.Value);

            constructor.ArcRadius1 = BackRadius.Value;
            constructor.ArcRadius2 = AheadRadius.Value;

            LinearGeometry.ComplexConstructions.TangentParameter tangentParameter;
            tangentParameter = new LinearGeometry.ComplexConstructions.TangentParameter();

            LinearGeometry.LinearElement BackOffsetElementExt = LinearGeometry.ComplexConstructions.Helpers.ExtendElement(BackOffsetElement);
            LinearGeometry.LinearElement AheadOffsetElementExt = LinearGeometry.ComplexConstructions.Helpers.ExtendElement(AheadOffsetElement);

            // StartDistance is measured on the back element's own geometry at zero offset, and the
            // resulting point is then projected onto the extended back offset element to get the
            // real start p1.
            LinearGeometry.LinearPoint startPos = BackElement.BaseGeometry.GetPointAtDistanceOffset(StartDistance.Value, 0);
            LinearGeometry.LinearPoint p1 = BackOffsetElementExt.ProjectPointOnPerpendicular(startPos.Coordinates);

            // noX is the start point's projection on the ahead centreline; its tangent direction
            // is compared with the back one below, and its station is where the Length branch
            // starts counting.
            LinearGeometry.LinearPoint noX = AheadElement.BaseGeometry.ProjectPointOnPerpendicular(startPos.Coordinates);
            LinearGeometry.LinearPoint p2 = AheadOffsetElementExt.ProjectPointOnPerpendicular(startPos.Coordinates);

            bool isAheadAndBackDirectionsOpposite = false;
            // Both angles are normalized before subtracting; a gap strictly between pi/2 and 3pi/2
            // marks the elements as running opposite ways, so 0.1 and 3.3 (gap 3.2) count as
            // opposite, while 0.1 and 6.2 (gap 6.1) count as the same way.
            double backPlusAheadDirAvgPi = LinearGeometry.BCMath.NormalizeAngle(startPos.TangentDirection);
            double aheadPlusBackDirAvgPi = LinearGeometry.BCMath.NormalizeAngle(noX.TangentDirection);
            double directionDiff = Math.Abs(backPlusAheadDirAvgPi - aheadPlusBackDirAvgPi);

            if (directionDiff > Math.PI / 2 && directionDiff < 3 * Math.PI / 2)
                isAheadAndBackDirectionsOpposite = true;

            constructor.StartPoint = p1.Coordinates;
            double dir = 0.0;

            // The start direction is p1's tangent turned by pi when heading towards the back begin
            // point with same-way elements, or towards the end point with opposite-way elements;
            // in the other two cases the tangent is kept as is.
            if (((!isAheadAndBackDirectionsOpposite && (Direction.Value == ReverseTransitionDirection.TowardsStartElementBeginPoint))
                || (isAheadAndBackDirectionsOpposite && m_direction.Value == ReverseTransitionDirection.TowardsStartElementEndPoint)))
            {
                dir = p1.TangentDirection + Math.PI;
            }
            else
            {
                dir = p1.TangentDirection;
            }

            constructor.ApproximateStartDirection = dir;

            GS.DPoint3d location = p1.Coordinates;

            double distToEnd;
            // Default end: the XY distance from p1 to p2, applied along the extended ahead offset
            // from p2's station, forward or backward by Direction; with a gap of 40 and p2 at
            // station 100 this gives station 140, or 60 when heading towards the begin point.
            double x = p2.Coordinates.DistanceXY(location);
            distToEnd = x;

            if (Direction.Value == ReverseTransitionDirection.TowardsStartElementBeginPoint)
            {
                distToEnd = -distToEnd;
            }

            // On the tangent-length and angle paths this point only seeds the near point;
            // constructor.EndPoint is set only in the Length and EndDistance branches.
            endPoint =
                AheadOffsetElementExt.GetPointAtDistanceOffset(p2.DistanceAlong + distToEnd, 0).Coordinates;

            // Checked in this order: signed tangent length, angle, plain length, then EndDistance.
            // The first three are exclusive because they share one slot. EndDistance has its own
            // slot and is reached only when the shared slot holds a point or nothing.
            if (LinearTransitionLength != null)
            {
                // A tangent length whose magnitude is below 1e-6 counts as zero and lets the
                // tangent match its parent; any other value, sign included, is passed on as a
                // fixed length.
                if (Math.Abs(LinearTransitionLength.Value) < 0.000001)
                {
                    tangentParameter.Type = LinearGeometry.ComplexConstructions.TangentParameterType.MatchParent;
                }
                else
                {
                    tangentParameter.Type = LinearGeometry.ComplexConstructions.TangentParameterType.Length;
                    tangentParameter.ParameterValue = LinearTransitionLength.Value;
                }
            }

            else if (LinearTransitionAngle != null)
            {
                tangentParameter.Type = LinearGeometry.ComplexConstructions.TangentParameterType.Direction;

                // The absolute tangent direction starts from p1's tangent, and the side of the
                // ahead offset (sign of p2.Offset) together with Direction picks the turn. With
                // tangent 0.5 and angle 0.2, a positive offset towards the end point gives 0.7 and
                // towards the begin point gives 0.5 + pi - 0.2, about 3.742. An offset of exactly
                // zero matches no branch and leaves the tangent unchanged.
                double angle = p1.TangentDirection;
                double offset = p2.Offset;


                double angleChange = LinearTransitionAngle.Value;

                if (offset < 0 && Direction.Value == ReverseTransitionDirection.TowardsStartElementEndPoint)
                {
                    angle -= angleChange;
                }
                else if (offset < 0 && Direction.Value == ReverseTransitionDirection.TowardsStartElementBeginPoint)
                {
                    angle += Math.PI + angleChange;
                }
                else if (offset > 0 && Direction.Value == ReverseTransitionDirection.TowardsStartElementEndPoint)
                {
                    angle += angleChange;
                }
                else if (offset > 0 && Direction.Value == ReverseTransitionDirection.TowardsStartElementBeginPoint)
                {
                    angle += Math.PI - angleChange;
                }

                tangentParameter.ParameterValue = angle;
            }

            else if (Length != null)
            {
                tangentParameter.Type = LinearGeometry.ComplexConstructions.TangentParameterType.Length;
                // Station on the ahead centreline, including any distance beyond its ends, shifted
                // back or forward by Length; with noX at 250, no extension and a length of 30,
                // heading towards the begin point gives 220.
                double distAlongStart = noX.DistanceOnExtension;
                distAlongStart += noX.DistanceAlong;

                if (Direction.Value == ReverseTransitionDirection.TowardsStartElementBeginPoint)
                {
                    distAlongStart -= Length.Value;
                }
                else
                {
                    distAlongStart += Length.Value;
                }

                LinearGeometry.LinearPoint lp = AheadElement.BaseGeometry.GetPointAtDistanceOffset(distAlongStart, 0);

                // The centreline point at that station, taken on its extension, is projected onto
                // the extended ahead offset; the result is both the constructor's end and the seed
                // of the near point.
                LinearGeometry.LinearPoint newEndPos = AheadOffsetElementExt.ProjectPointOnPerpendicular(lp.PointOnExtension);

                constructor.EndPoint = newEndPos.Coordinates;
                endPoint = newEndPos.Coordinates;
            }

            else if (EndDistance != null)
            {
                tangentParameter.Type = LinearGeometry.ComplexConstructions.TangentParameterType.Length;

                // The constructor's end is the ahead centreline point at EndDistance itself, while
                // the local endPoint used for the near point is that point projected onto the
                // extended ahead offset.
                GS.DPoint3d edPoint = AheadElement.BaseGeometry.GetPointAtDistanceOffset(EndDistance.Value, 0).PointOnExtension;
                constructor.EndPoint = edPoint;
                endPoint = AheadOffsetElementExt.ProjectPointOnPerpendicular(edPoint).Coordinates;
            }

            // Near point is the XY midpoint of the start and end; p1 at (0,0) and an end at
            // (100,40) give (50,20).
            m_nearPoint = new GS.DPoint3d((p1.Coordinates.X + endPoint.X) / 2.0, (p1.Coordinates.Y + endPoint.Y) / 2.0);

            if (LoopOpton.Value == LoopOption.Back || LoopOpton.Value == LoopOption.Both)
            {
                // Mirrors the near point across the extended back offset element by keeping its
                // station and negating its offset, so an offset of 12 becomes -12.
                double distancealong = BackOffsetElementExt.ProjectPointOnPerpendicular(NearPoint).DistanceAlong;
                double offset = BackOffsetElementExt.ProjectPointOnPerpendicular(NearPoint).Offset;
                m_nearPoint = BackOffsetElementExt.GetPointAtDistanceOffset(distancealong, -offset).Coordinates;
            }

            constructor.NearPoint = m_nearPoint;
            constructor.ConnectingTangentParameter = tangentParameter;


            bool isFirstSolution = true;

            // Ahead and Both ask for the second solution by passing false as the first argument.
            if (LoopOpton.Value == LoopOption.Ahead || LoopOpton.Value == LoopOption.Both)
            {
                isFirstSolution = false;
            }

            return constructor.GetSolution(isFirstSolution, false, false);
        }

        /// <summary>
        /// Builds the symmetrical and the asymmetrical reverse curve. Unlike the arc-tangent-arc
        /// builder, it sets no arc radii, does not test whether the elements run opposite ways and
        /// ignores the loop option. The connecting tangent starts as MatchParent, and the Length
        /// and EndDistance branches change its type to Length.
        /// </summary>
        private LinearGeometry.LinearElement GetGeometryReverseTransitionSymmetricalCurve()
        {
            GS.DPoint3d endPoint = GS.DPoint3d.Zero;

            LinearGeometry.ComplexConstructions.SCSTSCSFromAnyToAnyConstructor constructor
                = new LinearGeometry.ComplexConstructions.SCSTSCSFromAnyToAnyConstructor(BackOffsetElement, AheadOffsetElement, BackTransitionSpiralType.Value);

            LinearGeometry.LinearElement BackOffsetElementExt = LinearGeometry.ComplexConstructions.Helpers.ExtendElement(BackOffsetElement);
            LinearGeometry.LinearElement AheadOffsetElementExt = LinearGeometry.ComplexConstructions.Helpers.ExtendElement(AheadOffsetElement);

            LinearGeometry.LinearPoint startPos = BackElement.BaseGeometry.GetPointAtDistanceOffset(StartDistance.Value, 0);
            LinearGeometry.LinearPoint p1 = BackOffsetElementExt.ProjectPointOnPerpendicular(startPos.Coordinates);

            LinearGeometry.LinearPoint noX = AheadElement.BaseGeometry.ProjectPointOnPerpendicular(startPos.Coordinates);
            LinearGeometry.LinearPoint p2 = AheadOffsetElementExt.ProjectPointOnPerpendicular(startPos.Coordinates);

            LinearGeometry.ComplexConstructions.TangentParameter tangentParameter;
            tangentParameter = new LinearGeometry.ComplexConstructions.TangentParameter();
            tangentParameter.Type = LinearGeometry.ComplexConstructions.TangentParameterType.MatchParent;
            constructor.ConnectingTangentParameter = tangentParameter;

            double dir = 0.0;
            // The start direction depends only on Direction: p1's tangent turned by pi towards the
            // begin point, unchanged towards the end point.
            if (Direction.Value == ReverseTransitionDirection.TowardsStartElementBeginPoint)
            {
                dir = p1.TangentDirection + Math.PI;
            }
            else
            {
                dir = p1.TangentDirection;
            }

            constructor.ApproximateStartDirection = dir;
            constructor.StartPoint = p1.Coordinates;

            if (Length != null)
            {
                tangentParameter.Type = LinearGeometry.ComplexConstructions.TangentParameterType.Length;
                // Same station arithmetic as in the arc-tangent-arc builder: noX's station on the
                // ahead centreline plus its distance on extension, minus Length towards the begin
                // point or plus it towards the end point.
                double distAlongStart = noX.DistanceOnExtension;
                distAlongStart += noX.DistanceAlong;

                if (Direction.Value == ReverseTransitionDirection.TowardsStartElementBeginPoint)
                {
                    distAlongStart -= Length.Value;
                }
                else
                {
                    distAlongStart += Length.Value;
                }

                LinearGeometry.LinearPoint lp = AheadElement.BaseGeometry.GetPointAtDistanceOffset(distAlongStart, 0);

                LinearGeometry.LinearPoint newEndPos = AheadOffsetElementExt.ProjectPointOnPerpendicular(lp.PointOnExtension);

                constructor.EndPoint = newEndPos.Coordinates;
                endPoint = newEndPos.Coordinates;
            }

            else if (EndDistance != null)
            {
                tangentParameter.Type = LinearGeometry.ComplexConstructions.TangentParameterType.Length;

                GS.DPoint3d edPoint = AheadElement.BaseGeometry.GetPointAtDistanceOffset(EndDistance.Value, 0).PointOnExtension;
                constructor.EndPoint = edPoint;
                endPoint = AheadOffsetElementExt.ProjectPointOnPerpendicular(edPoint).Coordinates;
            }

            // Only the asymmetrical type reads RadiusRatio, so that entry must be present for it;
            // every other type passes a ratio of 1.0, so both arcs share one radius.
            if (m_reverseTransitionType.Value == ReverseTransitionType.AsymmetricalReverseCurve)
            {
                constructor.RadiusRatio = RadiusRatio.Value.DecimalRatio;
            }
            else
            {
                constructor.RadiusRatio = 1.0;
            }

            // If neither Length nor EndDistance is set, endPoint stays at zero and the midpoint
            // becomes half of p1, so p1 at (200,80) gives (100,40).
            m_nearPoint = new GS.DPoint3d((p1.Coordinates.X + endPoint.X) / 2.0, (p1.Coordinates.Y + endPoint.Y) / 2.0);
            constructor.NearPoint = m_nearPoint;

            // This builder always asks for the first solution.
            return constructor.GetSolution(true, false, false);
        }

        /// <summary>
        /// Created on first read and named after the runtime type, so a subclass logs under its own
        /// name.
        /// </summary>
        private ILogger Log
        {
            get
            {
                if (m_logger == null)
                {
                    m_logger = Bentley.ECSystem.Logging.LoggerManager.CreateLogger(this.GetType().ToString());
                }

                return m_logger;
            }
        }

    #region IReverseTransitionRule Interface

        /// <summary>
        /// Projects the target's start and end onto the ahead offset element and takes the absolute
        /// gap between their stations, each including distance on extension; projections at 120 and
        /// 95 give 25. Returns 0 when there is no target entity or no geometry.
        /// </summary>
        public double GetLength()
        {
            if (TargetLinearEntity != null)
            {
                LinearGeometry.LinearElement target = TargetLinearEntity.BaseGeometry;

                if (target != null)
                {
                    LinearGeometry.LinearPoint startPoint = target.StartPoint;
                    LinearGeometry.LinearPoint endPoint = target.EndPoint;
                    LinearGeometry.LinearPoint lpStart = AheadOffsetElement.ProjectPointOnPerpendicular(startPoint.Coordinates);
                    LinearGeometry.LinearPoint lpEnd = AheadOffsetElement.ProjectPointOnPerpendicular(endPoint.Coordinates);
                    double end = lpEnd.DistanceAlong + lpEnd.DistanceOnExtension;
                    double start = lpStart.DistanceAlong + lpStart.DistanceOnExtension;
                    return Math.Abs(end - start);
                }

                return 0;
            }

            return 0;
        }

        /// <summary>
        /// Angle between the linear transition and the back offset tangent at StartPoint, folded
        /// into 0..pi; directions 5.9 and 0.2 give 5.7, which folds to 2pi - 5.7, about 0.583.
        /// Returns 0 when there is no line.
        /// </summary>
        public double GetLinearTransitionAngle()
        {
            LinearGeometry.Line linearTransition = GetLinearTransition();

            if (linearTransition != null)
            {
                double intersectAngle = Math.Abs(linearTransition.Direction -
                LinearGeometry.ComplexConstructions.Helpers.ExtendElement(BackOffsetElement).ProjectPointOnPerpendicular(StartPoint.Value).TangentDirection);
                if (intersectAngle > Math.PI)
                    intersectAngle = 2 * Math.PI - intersectAngle;

                return intersectAngle;
            }

            return 0;
        }

        /// <summary>
        /// Length of the line found by GetLinearTransition, or 0 when there is none.
        /// </summary>
        public double GetLinearTransitionLength()
        {
            LinearGeometry.Line linearTransition = GetLinearTransition();

            if (linearTransition != null)
            {
                return linearTransition.Length;
            }

            return 0;
        }

        /// <summary>
        /// Radius of the first sub-element when it is an arc, or of the target itself when the
        /// target is a single arc; any other shape gives 0.
        /// </summary>
        public double GetStartRadius()
        {
            if (TargetLinearEntity != null)
            {
                LinearGeometry.LinearElement target = TargetLinearEntity.BaseGeometry;

                if (target != null)
                {
                    LinearGeometry.LinearComplex complex = target as LinearGeometry.LinearComplex;

                    if (complex != null)
                    {
                        LinearGeometry.LinearElement[] les = complex.GetSubLinearElements();

                        if (les.Length < 1)
                        {
                            return 0;
                        }

                        if (!(les[0] is LinearGeometry.CircularArc))
                        {
                            return 0;
                        }

                        return (les[0] as LinearGeometry.CircularArc).Radius;
                    }
                    else if (target is LinearGeometry.CircularArc)
                    {
                        return (target as LinearGeometry.CircularArc).Radius;
                    }

                    return 0;
                }

                return 0;
            }

            return 0;
        }

        /// <summary>
        /// A signed tangent length or an angle in the shared slot leaves EndDistance active; every
        /// other entry is judged by the base class.
        /// </summary>
        protected override bool IsEntryActive(Entry entry)
        {
            // when the Length is set, the EndDistance should be dim.
            if ((entry as DistanceAlongEntry) != null &&
                EndDistance == (entry as DistanceAlongEntry))
            {
                return (Length == null);
            }

            return base.IsEntryActive(entry);
        }

        /// <summary>
        /// Both back taper and back transition always return null, so GetValidGeometryTags never
        /// emits those two tags and its numbering starts at the back curve.
        /// </summary>
        public LinearGeometry.LinearElement GetBackTaperGeometry()
        {
            return null;
        }

        public LinearGeometry.LinearElement GetBackTransitionGeometry()
        {
            return null;
        }

        /// <summary>
        /// The first sub-element if it is an arc; a target that is a single arc counts as its own
        /// back arc.
        /// </summary>
        public LinearGeometry.CircularArc GetBackArc()
        {
            if (TargetLinearEntity != null)
            {
                LinearGeometry.LinearElement target = TargetLinearEntity.BaseGeometry;

                if (target != null)
                {
                    LinearGeometry.LinearComplex complex = target as LinearGeometry.LinearComplex;

                    if (complex != null)
                    {
                        LinearGeometry.LinearElement[] les = complex.GetSubLinearElements();

                        if (les.Length < 1)
                        {
                            return null;
                        }

                        if (!(les[0] is LinearGeometry.CircularArc))
                        {
                            return null;
                        }

                        return (les[0] as LinearGeometry.CircularArc);
                    }
                    else if (target is LinearGeometry.CircularArc)
                    {
                        return (target as LinearGeometry.CircularArc);
                    }

                    return null;
                }

                return null;
            }

            return null;
        }

        /// <summary>
        /// Returns the first sub-element if it is a line, otherwise the second; for arc, line, arc
        /// this is index 1, and with no back arc the line at index 0 wins.
        /// </summary>
        public LinearGeometry.Line GetLinearTransition()
        {
            if (TargetLinearEntity != null)
            {
                LinearGeometry.LinearElement target = TargetLinearEntity.BaseGeometry;

                if (target != null)
                {
                    LinearGeometry.LinearComplex complex = target as LinearGeometry.LinearComplex;

                    if (complex != null)
                    {
                        LinearGeometry.LinearElement[] les = complex.GetSubLinearElements();

                        if (les.Length < 1)
                        {
                            return null;
                        }

                        if (les[0] is LinearGeometry.Line)
                        {
                            return (les[0] as LinearGeometry.Line);
                        }

                        if (les.Length > 1 && les[1] is LinearGeometry.Line)
                        {
                            return (les[1] as LinearGeometry.Line);
                        }

                        return null;
                    }
                    else if (target is LinearGeometry.Line)
                    {
                        return (target as LinearGeometry.Line);
                    }

                    return null;
                }

                return null;
            }

            return null;
        }

        /// <summary>
        /// The last sub-element if it is an arc; with a single-arc complex or a single-arc target,
        /// GetBackArc and GetAheadArc return the same arc.
        /// </summary>
        public LinearGeometry.CircularArc GetAheadArc()
        {
            if (TargetLinearEntity != null)
            {
                LinearGeometry.LinearElement target = TargetLinearEntity.BaseGeometry;

                if (target != null)
                {
                    LinearGeometry.LinearComplex complex = target as LinearGeometry.LinearComplex;

                    if (complex != null)
                    {
                        LinearGeometry.LinearElement[] les = complex.GetSubLinearElements();

                        if (les.Length < 1)
                        {
                            return null;
                        }

                        if (!(les[les.Length - 1] is LinearGeometry.CircularArc))
                        {
                            return null;
                        }

                        return (les[les.Length - 1] as LinearGeometry.CircularArc);
                    }
                    else if (target is LinearGeometry.CircularArc)
                    {
                        return (target as LinearGeometry.CircularArc);
                    }

                    return null;
                }

                return null;
            }

            return null;
        }

        /// <summary>
        /// Both ahead transition and ahead taper always return null, so their tags are never
        /// emitted either.
        /// </summary>
        public LinearGeometry.LinearElement GetAheadTransitionGeometry()
        {
            return null;
        }

        public LinearGeometry.LinearElement GetAheadTaperGeometry()
        {
            return null;
        }

        /// <summary>
        /// Adds the entry if the slot is empty and replaces it if the given entry differs from the
        /// stored one by !=; passing back the entry already held, such as one read from StartPoint,
        /// does nothing.
        /// </summary>
        public void SetStartPoint(PointEntry startPoint)
        {
            Entry entry = GetEntry((UInt32)EntryTag.StartPoint);
            if (entry == null)
            {
                AddEntry((UInt32)EntryTag.StartPoint, startPoint.ShallowCopy());
            }
            else if (entry != startPoint)
            {
                ReplaceEntry((UInt32)EntryTag.StartPoint, entry, startPoint.ShallowCopy());
            }
        }

        /// <summary>
        /// Replaces whatever kind of entry occupies the shared slot, since the old entry is the one
        /// GetEntry returns rather than the one a typed getter would return.
        /// </summary>
        public void SetEndPoint(PointEntry endPoint)
        {
            Entry entry = GetEntry((UInt32)EntryTag.EndPointOrLengthOrAngleOrTangentLength);
            if (entry == null)
            {
                AddEntry((UInt32)EntryTag.EndPointOrLengthOrAngleOrTangentLength, endPoint.ShallowCopy());
            }
            else if (entry != endPoint)
            {
                ReplaceEntry((UInt32)EntryTag.EndPointOrLengthOrAngleOrTangentLength, entry, endPoint.ShallowCopy());
            }
        }

        /// <summary>
        /// Same add-or-replace pattern as SetStartPoint, with BackRadius supplying the entry to
        /// replace.
        /// </summary>
        public void SetBackRadius(RadiusEntry radius)
        {
            if (GetEntry((UInt32)EntryTag.BackRadius) == null) {
                AddEntry((UInt32)EntryTag.BackRadius, radius.ShallowCopy());
            }
            else if (BackRadius != radius) {
                ReplaceEntry((UInt32)EntryTag.BackRadius, BackRadius, radius.ShallowCopy());
            }
        }

        public void SetAheadRadius(RadiusEntry radius)
        {
            if (GetEntry((UInt32)EntryTag.AheadRadius) == null) {
                AddEntry((UInt32)EntryTag.AheadRadius, radius.ShallowCopy());
            }
            else if (AheadRadius != radius) {
                ReplaceEntry((UInt32)EntryTag.AheadRadius, AheadRadius, radius.ShallowCopy());
            }
        }

        /// <summary>
        /// The current occupant's type picks the typed getter that supplies the entry to replace.
        /// The plain-distance test excludes signed distances, matching Length. The last branch
        /// handles a signed length already stored, which is replaced only when it is a different
        /// object.
        /// </summary>
        public void SetLinearTransitionLength(SignedDistanceEntry length)
        {
            Entry entry = GetEntry((UInt32)EntryTag.EndPointOrLengthOrAngleOrTangentLength);
            if (entry == null)
            {
                AddEntry((UInt32)EntryTag.EndPointOrLengthOrAngleOrTangentLength, length.ShallowCopy());
            }
            else if (entry as PointEntry != null)
            {
                ReplaceEntry((UInt32)EntryTag.EndPointOrLengthOrAngleOrTangentLength, EndPoint, length.ShallowCopy());
            }
            else if (entry as AngleEntry != null)
            {
                ReplaceEntry((UInt32)EntryTag.EndPointOrLengthOrAngleOrTangentLength, LinearTransitionAngle, length.ShallowCopy());
            }
            else if (entry as DistanceEntry != null && entry as SignedDistanceEntry == null)
            {
                ReplaceEntry((UInt32)EntryTag.EndPointOrLengthOrAngleOrTangentLength, Length, length.ShallowCopy());
            }
            else if (LinearTransitionLength != length)
            {
                ReplaceEntry((UInt32)EntryTag.EndPointOrLengthOrAngleOrTangentLength, LinearTransitionLength, length.ShallowCopy());
            }
        }

        /// <summary>
        /// Tests for a signed distance before falling through to the plain-distance case, so a
        /// stored tangent length is replaced through LinearTransitionLength and a stored plain
        /// length only when a different object is given.
        /// </summary>
        public void SetLength(DistanceEntry length)
        {
            Entry entry = GetEntry((UInt32)EntryTag.EndPointOrLengthOrAngleOrTangentLength);
            if (entry == null)
            {
                AddEntry((UInt32)EntryTag.EndPointOrLengthOrAngleOrTangentLength, length.ShallowCopy());
            }
            else if (entry as PointEntry != null)
            {
                ReplaceEntry((UInt32)EntryTag.EndPointOrLengthOrAngleOrTangentLength, EndPoint, length.ShallowCopy());
            }
            else if (entry as AngleEntry != null)
            {
                ReplaceEntry((UInt32)EntryTag.EndPointOrLengthOrAngleOrTangentLength, LinearTransitionAngle, length.ShallowCopy());
            }
            else if (entry as SignedDistanceEntry != null)
            {
                ReplaceEntry((UInt32)EntryTag.EndPointOrLengthOrAngleOrTangentLength, LinearTransitionLength, length.ShallowCopy());
            }
            else if (Length != length)
            {
                ReplaceEntry((UInt32)EntryTag.EndPointOrLengthOrAngleOrTangentLength, Length, length.ShallowCopy());
            }
        }

        /// <summary>
        /// Same add-or-replace pattern, reading the held entry through StartDistance.
        /// </summary>
        public void SetStartDistance(DistanceAlongEntry position)
        {
            if (GetEntry((UInt32)EntryTag.StartDistance) == null) {
                AddEntry((UInt32)EntryTag.StartDistance, position.ShallowCopy());
            }
            else if (StartDistance != position) {
                ReplaceEntry((UInt32)EntryTag.StartDistance, StartDistance, position.ShallowCopy());
            }
        }

        /// <summary>
        /// EndDistance has its own slot, so setting it never disturbs the shared end point, length
        /// or angle slot.
        /// </summary>
        public void SetEndDistance(DistanceAlongEntry position)
        {
            if (GetEntry((UInt32)EntryTag.EndDistance) == null) {
                AddEntry((UInt32)EntryTag.EndDistance, position.ShallowCopy());
            }
            else if (EndDistance != position) {
                ReplaceEntry((UInt32)EntryTag.EndDistance, EndDistance, position.ShallowCopy());
            }
        }

        /// <summary>
        /// The only member here that puts a StationEntry under the DistanceAlong key.
        /// </summary>
        public void SetDistanceAlong(StationEntry distance)
        {
            if (GetEntry((UInt32)EntryTag.DistanceAlong) == null) {
                AddEntry((UInt32)EntryTag.DistanceAlong, distance.ShallowCopy());
            }
            else if (DistanceAlong != distance) {
                ReplaceEntry((UInt32)EntryTag.DistanceAlong, DistanceAlong, distance.ShallowCopy());
            }
        }

        /// <summary>
        /// Same add-or-replace pattern; the stored ratio is read only by the asymmetrical build.
        /// </summary>
        public void SetRadiusRatio(NaturalRatioEntry ratio)
        {
            if (GetEntry((UInt32)EntryTag.RadiusRatio) == null) {
                AddEntry((UInt32)EntryTag.RadiusRatio, ratio.ShallowCopy());
            }
            else if (RadiusRatio != ratio) {
                ReplaceEntry((UInt32)EntryTag.RadiusRatio, RadiusRatio, ratio.ShallowCopy());
            }
        }

        /// <summary>
        /// Setting an angle discards any end point, length or tangent length held in the shared
        /// slot. A plain DistanceEntry is told apart from a SignedDistanceEntry.
        /// </summary>
        public void SetLinearTransitionAngle(AngleEntry angle)
        {
            Entry entry = GetEntry((UInt32)EntryTag.EndPointOrLengthOrAngleOrTangentLength);
            if (entry == null)
            {
                AddEntry((UInt32)EntryTag.EndPointOrLengthOrAngleOrTangentLength, angle.ShallowCopy());
            }
            else if (entry as PointEntry != null)
            {
                ReplaceEntry((UInt32)EntryTag.EndPointOrLengthOrAngleOrTangentLength, EndPoint, angle.ShallowCopy());
            }
            else if (entry as DistanceEntry != null && entry as SignedDistanceEntry == null)
            {
                ReplaceEntry((UInt32)EntryTag.EndPointOrLengthOrAngleOrTangentLength, Length, angle.ShallowCopy());
            }
            else if (entry as SignedDistanceEntry != null)
            {
                ReplaceEntry((UInt32)EntryTag.EndPointOrLengthOrAngleOrTangentLength, LinearTransitionLength, angle.ShallowCopy());
            }
            else if (LinearTransitionAngle != angle)
            {
                ReplaceEntry((UInt32)EntryTag.EndPointOrLengthOrAngleOrTangentLength, LinearTransitionAngle, angle.ShallowCopy());
            }
        }

        /// <summary>
        /// Copies only the value into the option object already held, so the object given to the
        /// constructor or the Direction setter is the one that changes.
        /// </summary>
        public void SetDirection(OptionEntry<ReverseTransitionDirection> direction)
        {
            m_direction.Value = direction.Value;
        }

        /// <summary>
        /// Like SetDirection: the held object's value is overwritten rather than the object being
        /// replaced.
        /// </summary>
        public void SetLoopOption(OptionEntry<LoopOption> loopOption)
        {
            m_loopOption.Value = loopOption.Value;
        }

        public void SetTransitionType(OptionEntry<ReverseTransitionType> transitionType)
        {
            m_reverseTransitionType.Value = transitionType.Value;
        }

        /// <summary>
        /// Refuses anything the base class refuses. Relationship changes on this rule itself under
        /// the two named relationship classes are ignored, and every other change counts as impact.
        /// </summary>
        protected override bool HasImpact(ObjectChangeInfo changeInfo)
        {
            if (base.HasImpact(changeInfo) == false)
                return false;

            if (changeInfo.CLRObject == this && changeInfo.IsOnRelationship)
            {
                if (changeInfo.RelationshipChangeInfo.RelationClass.Name == "ReverseTransitionRule__IntervalMarkerDefinitionRuleInterest_Back" ||
                    changeInfo.RelationshipChangeInfo.RelationClass.Name == "ReverseTransitionRule__IntervalMarkerDefinitionRuleInterest_Ahead")
                    return false;
            }

            return true;
        }

    #endregion IReverseTransitionRule Interface

    #region Protected Method
        /// <summary>
        /// Builds with the builder chosen by the transition type and keeps the result only if it is
        /// a LinearComplex; any other shape, or a type outside the switch, leaves null and marks
        /// both constrained points in error. On success, the back constrained point takes the start
        /// coordinates and the ahead one takes the end.
        /// </summary>
        protected override LinearGeometry.LinearElement ConstructTarget()
        {
            LinearGeometry.LinearComplex result = null;

            switch (m_reverseTransitionType.Value)
            {
                case ReverseTransitionType.ArcTangentArc:
                    result = this.GetGeometryReverseTransitionArcTangentArc() as LinearGeometry.LinearComplex;
                    break;
                case ReverseTransitionType.SymmetricalReverseCurve:
                    result = this.GetGeometryReverseTransitionSymmetricalCurve() as LinearGeometry.LinearComplex;
                    break;
                case ReverseTransitionType.AsymmetricalReverseCurve:
                    result = this.GetGeometryReverseTransitionSymmetricalCurve() as LinearGeometry.LinearComplex;
                    break;
            }

            if (result != null)
            {
                AheadElementConstrainedPoint.SetCoordinates(result.EndPoint.Coordinates);
                BackElementConstrainedPoint.SetCoordinates(result.StartPoint.Coordinates);
            }
            else
            {
                AheadElementConstrainedPoint.SetError();
                BackElementConstrainedPoint.SetError();
            }

            return result;
        }

        /// <summary>
        /// Adds a tag only for each piece that is present, and the number increases only when a tag
        /// is added, so arc, line, arc gives BackCurve 1, LinearTransition 2 and AheadCurve 3,
        /// while a complex that starts with a line gives LinearTransition 1 and AheadCurve 2. The
        /// capacity of 7 matches the seven possible tags.
        /// </summary>
        private List<GeometryTagBucket> GetValidGeometryTags()
        {
            List<GeometryTagBucket> tags = new List<GeometryTagBucket>(7);

            // The index used to determine the tagName is only incremented for non-null supportElements
            int supportElementIndex = 0;            
            if (GetBackTaperGeometry() != null)     { tags.Add(new GeometryTagBucket(++supportElementIndex, Tags.BackTaper));        }
            if (GetBackTransitionGeometry() != null){ tags.Add(new GeometryTagBucket(++supportElementIndex, Tags.BackTransition));  }            
            if (GetBackArc() != null)               { tags.Add(new GeometryTagBucket(++supportElementIndex, Tags.BackCurve));        }
            if (GetLinearTransition() != null)      { tags.Add(new GeometryTagBucket(++supportElementIndex, Tags.LinearTransition)); }
            if (GetAheadArc() != null)              { tags.Add(new GeometryTagBucket(++supportElementIndex, Tags.AheadCurve));       }
            if (GetAheadTransitionGeometry() != null){ tags.Add(new GeometryTagBucket(++supportElementIndex, Tags.AheadTransition)); }            
            if (GetAheadTaperGeometry() != null)    { tags.Add(new GeometryTagBucket(++supportElementIndex, Tags.AheadTaper));       }     

            return tags;
        }

        /// <summary>
        /// Interface entry that only forwards to the private method.
        /// </summary>
        List<GeometryTagBucket> IGeometryTagProvider.GetValidGeometryTags()
        {
            return GetValidGeometryTags();
        }

        LinearGeometry.LinearElement IGeometryTagProvider.GetGeometryFromTag(GeometryTag tag)
        {
            // Rebuilds the tag list on every call and resolves the tag against the target cast to
            // LinearComplex; a target of any other shape passes null.
            return GeometryTag.GetGeometryFromTag(tag, GetValidGeometryTags(), this.TargetLinearEntity.BaseGeometry as LinearGeometry.LinearComplex);
        }

    #endregion Protected methods

    #region ModelIntegrity

        /// <summary>
        /// Logs each missing input with the first argument set to true. Each element is checked
        /// only when its constrained point exists, since that point's DebugID prefixes the message.
        /// The shared slot counts as present if it holds any of its four kinds, while EndDistance
        /// and RadiusRatio are required no matter which inputs or transition type are in use.
        /// </summary>
        protected override void CheckIntegrity(Objects.ModelIntegrityReport report)
        {
            // Check the offset entity reference and offset
            if (AheadElementConstrainedPoint == null)
            {
                report.AddLog(true, this, " : Missing AheadElementConstrainedPoint.");
            }
            else if (AheadElement == null)
            {
                 report.AddLog(true, this, AheadElementConstrainedPoint.DebugID + (" : Missing AheadLinearElement."));
            }

            if (BackElementConstrainedPoint == null)
            {
                report.AddLog(true, this, " : Missing BackElementConstrainedPoint.");
            }
            else if (BackElement == null)
            {
                 report.AddLog(true, this, BackElementConstrainedPoint.DebugID + (" : Missing BackLinearElement."));
            }

            if (BackOffset == null)
            {
                report.AddLog(true, this, " : Missing BackOffset.");
            }

            if (AheadOffset == null)
            {
                report.AddLog(true, this, " : Missing aheadOffset.");
            }

            if (StartPoint == null)
            {
                report.AddLog(true, this, " : Missing StartPoint.");
            }

            if (StartDistance == null)
            {
                report.AddLog(true, this, " : Missing StartDistance.");
            }

            if (EndPoint == null && Length == null && LinearTransitionAngle == null && LinearTransitionLength == null)
            {
                report.AddLog(true, this, " : Missing EndPoint Or Length Or Angle Or TangentLength.");
            }
            
            if (EndDistance == null)
            {
                report.AddLog(true, this, " : Missing EndDistance.");
            }

            if (RadiusRatio == null)
            {
                report.AddLog(true, this, " : Missing RadiusRatio.");
            }
        }
    #endregion ModelIntegrity
    }
}
