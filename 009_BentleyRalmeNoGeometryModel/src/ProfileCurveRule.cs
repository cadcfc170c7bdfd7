/*
 * Builds a profile vertical curve, a parabola or a circular arc, around an embedded
 * ProfileCurveBaseRule whose origin point, radius and curve geometry option it reads, and
 * registers that origin and radius as mandatory references. How each end of the curve is fixed is
 * stored separately: SetArcDefinition keeps a point or signed distance entry, or a reference to an
 * element the curve must be tangent to, and records the method used at each end. GetArcDefinition
 * turns these back into a definition. The constructors set the base rule and the arc definition
 * before geometry is created or updated, because ConstructTarget and ConstructCircularArc dispatch
 * on the start and end methods and read those entries. GetSignedDistance recomputes the start and
 * end X offsets from the origin to measure the span between them.
 */
using Bentley.RalmeNo.Geometry;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using Bentley.ECSystem.Logging;
using Bentley.Logging;
using Bentley.Exceptions;
using Bentley.GeometryNET;
using System;

namespace Bentley.RalmeNo.GeometryModel
    {
    public class ProfileCurveRule : BaseProfileEntityRule
        {
        /// <summary>
        /// Tags for the reference entities: the base rule's origin point and radius, and the
        /// elements the curve is tangent to at its start or end.
        /// </summary>
        private enum ReferenceTag
            {
            Radius = 1,
            OriginPoint = 2,
            StartElement = 3,
            EndElement = 4
            }

        /// <summary>
        /// Tags for the position entries that hold a start or end given by point or signed
        /// distance; SetArcDefinition removes them while that end is defined by tangency.
        /// </summary>
        private enum EntryTag
            {
            StartPosition = 1,
            EndPosition = 2
            }

        /// <summary>
        /// Holds the embedded base curve rule; CurveBaseRule reads it back with an as cast, so a
        /// held object of another type reads as null.
        /// </summary>
        private IObjectHolder m_curveBaseRuleHolder = new ObjectHolder();
        /// <summary>
        /// Both ends default to the Point method until SetArcDefinition records the methods
        /// actually given.
        /// </summary>
        private OptionEntry<ProfileCurveArcDefinitionMethod> m_startArcDefinition = new OptionEntry<ProfileCurveArcDefinitionMethod>(ProfileCurveArcDefinitionMethod.Point);
        private OptionEntry<ProfileCurveArcDefinitionMethod> m_endArcDefinition = new OptionEntry<ProfileCurveArcDefinitionMethod>(ProfileCurveArcDefinitionMethod.Point);

        protected ProfileCurveRule()
            {
            }

        /// <summary> Creates a new isntance of a ProfileCurveRule. </summary>
        internal static ProfileCurveRule Create()
            {
            return new ProfileCurveRule();
            }

        /// <summary> Creates a ProfileCurveRule by deriving a rule from <paramref name="curveRule"/> </summary>
        /// <param name="civilModel"> Civil Model. </param>
        /// <param name="curveRule"> Curve base rule. </param>
        /// <param name="arcDefinition"> Arc definition. </param>
        /// <param name="isReplaceTemplateElement"> Specify if ruleset is going to be used to replace template element or not. If set to true, <paramref name="template"/> is not used since targetEntity will not be created within the ctor. </param>
        public ProfileCurveRule(CivilModel civilModel, ProfileCurveBaseRule curveRule, ProfileCurveArcDefinition arcDefinition, ProfileEntity template, bool isReplaceTemplateElement) : base(civilModel)
            {
            // The base rule, its origin and radius references, and then the arc definition entries
            // are all put in place before any geometry is built, since ConstructTarget reads every
            // one of them.
            CurveBaseRuleHolder.ObjectReference = curveRule;
            AddMandatoryReferenceEntity((uint)ReferenceTag.OriginPoint, curveRule.TargetOriginPoint);
            AddMandatoryReferenceEntity((uint)ReferenceTag.Radius, curveRule.TargetRadius);

            SetArcDefinition(arcDefinition);

            // When replacing a template element, the given template becomes the target entity as
            // it is and its geometry is recomputed; otherwise new geometry is created from the
            // template.
            if (isReplaceTemplateElement)
                {
                SetTargetEntity(template, false);
                UpdateGeometry();
                }
            else
                CreateGeometry(template, false);
            }

        /// <summary> Creates a ProfileCurveRule by deriving a rule from <paramref name="curveRule"/> </summary>
        /// <param name="civilModel"> Civil Model. </param>
        /// <param name="curveRule"> Curve base rule. </param>
        /// <param name="arcDefinition"> Arc definition. </param>
        public ProfileCurveRule(CivilModel civilModel, ProfileCurveBaseRule curveRule, ProfileCurveArcDefinition arcDefinition, BaseProfileEntityFactory factory) : base(civilModel)
            {
            CurveBaseRuleHolder.ObjectReference = curveRule;

            AddMandatoryReferenceEntity((uint)ReferenceTag.OriginPoint, curveRule.TargetOriginPoint);
            AddMandatoryReferenceEntity((uint)ReferenceTag.Radius, curveRule.TargetRadius);

            SetArcDefinition(arcDefinition);
            // Same setup as the template constructor, but the target geometry is always created
            // through the factory.
            CreateGeometry(factory, false);
            }

        /// <summary>Creates a ProfileCurveRule in model <paramref name="civilModel"/></summary>
        public ProfileCurveRule(CivilModel civilModel, OptionEntry<ProfileCurveGeometry> curveGeometry) : base(civilModel)
            {
            }

        /// <summary> The curve base rule. </summary>
        public ProfileCurveBaseRule CurveBaseRule
            {
            get { return m_curveBaseRuleHolder.ObjectReference as ProfileCurveBaseRule; }
            }

        /// <summary> The curve base rule. </summary>
        public override BaseGeometricRule EmbeddedRule
            {
            get {return CurveBaseRule;}
            }

        /// <summary> Sets the profile curve base rule. </summary>
        ///
        /// <param name="newCurveRule"> The new curve rule. </param>
        public void SetProfileCurveBaseRule(ProfileCurveBaseRule newCurveRule)
            {
            // The old rule is read before the holder is overwritten so its origin and radius
            // references can be swapped for the new rule's; a base rule must already be held, or
            // reading its targets throws a NullReferenceException.
            var oldCurveRule = CurveBaseRule;
            CurveBaseRuleHolder.ObjectReference = newCurveRule;

            ReplaceReferenceEntity((uint) ReferenceTag.OriginPoint, oldCurveRule.TargetOriginPoint, newCurveRule.TargetOriginPoint);
            ReplaceReferenceEntity((uint) ReferenceTag.Radius, oldCurveRule.TargetRadius, newCurveRule.TargetRadius);
            }

        /// <summary>
        /// Sets the method used to define the arc. Replaces the entries for the method.
        /// </summary>
        public void SetArcDefinition(ProfileCurveArcDefinition arcDefinition)
            {
            // For each end, the TangencyPoint method drops any position entry for that end and
            // references the given element instead; every other method needs a position entry.
            if (arcDefinition.StartMethod == ProfileCurveArcDefinitionMethod.TangencyPoint)
            {
                if (StartEntry != null)
                {
                    RemoveEntry((uint)EntryTag.StartPosition, StartEntry);
                }
                // The element reference is added as not mandatory, because only tangency ends have
                // one.
                AddNotMandatoryReferenceEntity ((uint)ReferenceTag.StartElement, arcDefinition.StartElement, false);
            }
            else
            {
                // A missing entry is added as a shallow copy of the definition's entry. An
                // existing one is replaced only when it is not the definition's own entry, so a
                // definition built by GetArcDefinition, which hands back the stored entries,
                // leaves them untouched.
                if (StartEntry == null)
                {
                    AddEntry((uint)EntryTag.StartPosition, arcDefinition.StartEntry.ShallowCopy());
                }
                else if (StartEntry != arcDefinition.StartEntry)
                {
                    ReplaceEntry((uint)EntryTag.StartPosition, StartEntry, arcDefinition.StartEntry.ShallowCopy());
                }
            }

            if (arcDefinition.EndMethod == ProfileCurveArcDefinitionMethod.TangencyPoint)
            {
                if (EndEntry != null)
                {
                    RemoveEntry((uint)EntryTag.EndPosition, EndEntry);
                }
                AddNotMandatoryReferenceEntity ((uint)ReferenceTag.EndElement, arcDefinition.EndElement, false);
            }
            else
            {
                if (EndEntry == null)
                {
                    AddEntry((uint)EntryTag.EndPosition, arcDefinition.EndEntry.ShallowCopy());
                }
                else if (EndEntry != arcDefinition.EndEntry)
                {
                    ReplaceEntry((uint)EntryTag.EndPosition, EndEntry, arcDefinition.EndEntry.ShallowCopy());
                }
            }

            // The method options are recorded last; ConstructTarget, ConstructCircularArc,
            // GetArcDefinition and the delta X helpers all switch on them.
            StartArcDefinitionMethod.Value = arcDefinition.StartMethod;
            EndArcDefinitionMethod.Value = arcDefinition.EndMethod;
            }

        public ProfileCurveArcDefinition GetArcDefinition()
            {
            var arcDefinition = new ProfileCurveArcDefinition();
            // Rebuilds a definition from the stored entries and references; the as casts yield
            // null when an entry's type does not match its method.
            switch (StartArcDefinitionMethod.Value)
                {
                case ProfileCurveArcDefinitionMethod.Point:
                    arcDefinition.SetStartByPoint(StartEntry as PointEntry);
                    break;
                case ProfileCurveArcDefinitionMethod.DeltaX:
                    arcDefinition.SetStartByDeltaX(StartEntry as SignedDistanceEntry);
                    break;
                case ProfileCurveArcDefinitionMethod.TangencyPoint:
                    arcDefinition.SetStartByElementTangency(StartReferencedElement);
                    break;
                }
            // The end side also handles Length, which the start side has no case for, so a start
            // method of Length leaves the start unset.
            switch (EndArcDefinitionMethod.Value)
                {
                case ProfileCurveArcDefinitionMethod.Point:
                    arcDefinition.SetEndByPoint(EndEntry as PointEntry);
                    break;
                case ProfileCurveArcDefinitionMethod.DeltaX:
                    arcDefinition.SetEndByDeltaX(EndEntry as SignedDistanceEntry);
                    break;
                case ProfileCurveArcDefinitionMethod.Length:
                    arcDefinition.SetEndByLength(EndEntry as SignedDistanceEntry);
                    break;
                case ProfileCurveArcDefinitionMethod.TangencyPoint:
                    arcDefinition.SetEndByElementTangency(EndReferencedElement);
                    break;
                }
            return arcDefinition;
            }

        ///<summary> Holds the curve base rule. </summary>
        internal IObjectHolder CurveBaseRuleHolder
            {
            get { return m_curveBaseRuleHolder; }
            set { m_curveBaseRuleHolder = value; }
            }

        /// <summary> The method used to define the start of the curve. </summary>
        public OptionEntry<ProfileCurveArcDefinitionMethod> StartArcDefinitionMethod
            {
            get { return m_startArcDefinition; }
            set { m_startArcDefinition = value; }
            }

        /// <summary> The method used to define the end of the curve. </summary>
        public OptionEntry<ProfileCurveArcDefinitionMethod> EndArcDefinitionMethod
            {
            get { return m_endArcDefinition; }
            set { m_endArcDefinition = value; }
            }

        /// <summary> The start entry. </summary>
        public Entry StartEntry
            {
            // Null while the start is defined by tangency, because SetArcDefinition removes the
            // entry in that case.
            get { return GetEntry((uint)EntryTag.StartPosition); }
            }

        /// <summary> The end entry. </summary>
        public Entry EndEntry
            {
            get { return GetEntry((uint)EntryTag.EndPosition); }
            }

        /// <summary> The start referenced element. </summary>
        public ProfileEntity StartReferencedElement
            {
            get { return GetReferenceEntity<ProfileEntity>((uint)ReferenceTag.StartElement); }
            }

        /// <summary> The end referenced element. </summary>
        public ProfileEntity EndReferencedElement
            {
            get { return GetReferenceEntity<ProfileEntity>((uint)ReferenceTag.EndElement); }
            }

        /// <summary>
        /// Copies the start point of a two-through-points base rule into this rule's start point
        /// entry; does nothing when the base rule is another kind or the start entry is not a point
        /// entry.
        /// </summary>
        private void UpdateStartPoint()
            {
            //Update the position of the point in the start entry if the curve rule is p2TPRule.
            PointEntry startPoint = StartEntry as PointEntry;

            ProfileCurve2ThroughPointsRule p2TPRule = CurveBaseRule as ProfileCurve2ThroughPointsRule;
            if (p2TPRule != null && startPoint != null)
                startPoint.PointElement.Coordinates = p2TPRule.StartPoint.PointElement.Coordinates;
            }

        protected override ProfileElement ConstructTarget(bool closedPlanGeometry, double profileSpaceRange)
            {
            // Nothing is built while the base rule is invalid; ConstructCircularArc repeats this
            // check for arcs.
            if (!CurveBaseRule.IsValid)
                {
                return null;
                }

            // Arc geometry goes to ConstructCircularArc, so everything below applies only to
            // parabolas.
            if (CurveBaseRule.CurveGeometry.Value == ProfileCurveGeometry.ArcOfCircle)
                return ConstructCircularArc();

            // Construct a profile parabola using method: start point, radius, position (start, end)
            double radius = CurveBaseRule.TargetRadius.Distance;
            // Curvature term taken from the base radius: radius 1000 gives k 0.0005, and a zero
            // radius makes k infinite.
            double k = 1.0 / (2 * radius);
            DPoint3d originPt = CurveBaseRule.TargetOriginPoint.Coordinates;
            // Positions are X offsets from the base rule's origin point. Dispatch is by start
            // method and then by end method, and a pair without a return falls through to the
            // final null.
            switch (StartArcDefinitionMethod.Value)
                {
                case ProfileCurveArcDefinitionMethod.Point:
                    {
                    DPoint3d startPoint = (StartEntry as PointEntry).Value;

                    // A start point becomes an offset from the origin: start X 1050 with origin X
                    // 1000 gives startX 50.
                    double startX = startPoint.X - originPt.X;
                    double endX = 0.0;
                    switch (EndArcDefinitionMethod.Value)
                        {
                        case ProfileCurveArcDefinitionMethod.Point:
                            {
                            DPoint3d endPoint = (EndEntry as PointEntry).Value;
                            endX = endPoint.X - originPt.X;

                            break;
                            }
                        case ProfileCurveArcDefinitionMethod.Length:
                            {
                            // Length and DeltaX ends are both measured from the start: startX 50
                            // with a value of -80 gives endX -30.
                            endX = (EndEntry as SignedDistanceEntry).Value + startX;
                            break;
                            }
                        case ProfileCurveArcDefinitionMethod.DeltaX:
                            {
                            endX = (EndEntry as SignedDistanceEntry).Value + startX;
                            break;
                            }
                        case ProfileCurveArcDefinitionMethod.TangencyPoint:
                            {
                            // A tangent end builds the parabola from the end element, the origin
                            // and the start point, skipping the offset path below.
                            return ProfileParabolaConstructor.CreateTangentParabola(EndReferencedElement.BaseGeometry as ProfileElement, originPt, (StartEntry as PointEntry).Value);
                            }
                        }
                    // Offsets with a positive start and a negative end are swapped so the parabola
                    // runs from its left end: startX 50 and endX -30 become -30 and 50; any other
                    // order is kept as it is.
                    if (startX > 0.0 && endX < 0.0)
                        {
                        var tmp = startX;
                        startX = endX;
                        endX = tmp;
                        }

                    return new ProfileParabola(originPt, k, startX, endX);
                    }
                case ProfileCurveArcDefinitionMethod.DeltaX:
                    {
                    double startX = (StartEntry as SignedDistanceEntry).Value;
                    switch (EndArcDefinitionMethod.Value)
                        {
                        case ProfileCurveArcDefinitionMethod.Point:
                            {
                            DPoint3d endPoint = (EndEntry as PointEntry).Value;
                            // With a DeltaX start and a point end, the length argument is minus
                            // the sum of the end point's offset and the start value: end X 1060,
                            // origin X 1000 and start value -40 give -(60 - 40) = -20.
                            return ProfileParabolaConstructor.CreateParabolaByTwoPtsAndLength(endPoint, originPt, -(endPoint.X - originPt.X + startX));
                            }
                        case ProfileCurveArcDefinitionMethod.Length:
                            {
                            // Length and tangency ends after a DeltaX start build nothing and
                            // reach the final null.
                            break;
                            }
                        case ProfileCurveArcDefinitionMethod.DeltaX:
                            {
                            double endX = (EndEntry as SignedDistanceEntry).Value;
                            // Two DeltaX values are used directly as offsets, without adding the
                            // start to the end.
                            return new ProfileParabola(originPt, k, startX, endX);
                            }
                        case ProfileCurveArcDefinitionMethod.TangencyPoint:
                            {
                            break;
                            }
                        }
                    break;
                    }
                case ProfileCurveArcDefinitionMethod.TangencyPoint:
                    {
                    switch (EndArcDefinitionMethod.Value)
                        {
                        case ProfileCurveArcDefinitionMethod.Point:
                            {
                            DPoint3d endPoint = (EndEntry as PointEntry).Value;
                            // A tangent start with a point end builds the parabola from the start
                            // element, the origin and that point.
                            return ProfileParabolaConstructor.CreateTangentParabola(StartReferencedElement.BaseGeometry as ProfileElement, originPt, endPoint);
                            }
                        case ProfileCurveArcDefinitionMethod.DeltaX:
                            {
                            double startX = (StartEntry as SignedDistanceEntry).Value;
                            double endX = (EndEntry as SignedDistanceEntry).Value;
                            return new ProfileParabola(originPt, k, startX, endX);
                            }
                        case ProfileCurveArcDefinitionMethod.TangencyPoint:
                            {
                            // Two tangent elements give a list of candidate parabolas of the base
                            // radius; the first one is used, and an empty list leads to null.
                            ProfileParabola[] alignment = ProfileParabolaConstructor.CreateTangentParabolaTwoElementsByRadius(StartReferencedElement.BaseGeometry as ProfileElement,
                                  EndReferencedElement.BaseGeometry as ProfileElement, radius);
                            if (alignment.Length > 0)
                                return alignment[0];
                            break;
                            }
                        }
                    break;
                    }
                }
            return null;
            }

        private ProfileElement ConstructCircularArc()
            {
            if (!CurveBaseRule.IsValid)
                {
                return null;
                }

            double radius = CurveBaseRule.TargetRadius.Distance;
            DPoint3d originPt = CurveBaseRule.TargetOriginPoint.Coordinates;
            // The circle centre lies one radius above the origin point in Y: origin (1000,50) with
            // radius 500 gives centre (1000,550).
            DPoint3d circleCenter = new DPoint3d(originPt.X, originPt.Y + radius);
            // Same start and end dispatch as the parabola, with arcs built from the origin, the
            // radius and the X offsets.
            switch (StartArcDefinitionMethod.Value)
                {
                case ProfileCurveArcDefinitionMethod.Point:
                    {
                    DPoint3d startPoint = (StartEntry as PointEntry).Value;
                    double startX = startPoint.X - originPt.X;
                    double endX = 0.0;
                    switch (EndArcDefinitionMethod.Value)
                        {
                        case ProfileCurveArcDefinitionMethod.Point:
                            {
                            DPoint3d endPoint = (EndEntry as PointEntry).Value;
                            endX = endPoint.X - originPt.X;
                            break;
                            }
                        case ProfileCurveArcDefinitionMethod.Length:
                            {
                            endX = (EndEntry as SignedDistanceEntry).Value + startX;
                            break;
                            }
                        case ProfileCurveArcDefinitionMethod.DeltaX:
                            {
                            // When the base rule is a high/low point rule, the end mirrors the
                            // start about the origin and the entry value is not read, e.g. startX
                            // -40 gives endX 40. For other base rules the value is added to startX
                            // as for Length.
                            if (CurveBaseRule is ProfileCurveHighLowPointRule)
                                {
                                endX = -startX;
                                }
                            else
                                {
                                endX = (EndEntry as SignedDistanceEntry).Value + startX;
                                }
                            break;
                            }
                        case ProfileCurveArcDefinitionMethod.TangencyPoint:
                            {
                            // Candidate arcs tangent to the extended end element, with the fixed
                            // centre, are tried in order. The first of at most two that sweeps
                            // less than a half turn and ends within 0.01 of the start point in XY
                            // is returned; otherwise the result is null.
                            DPoint3d pt = (StartEntry as PointEntry).Value;
                            ProfileCircularArc[] alignment = ProfileCircularArcConstructor.CreateTangentCircularArc(Helpers.ExtendElement(EndReferencedElement.BaseGeometry) as ProfileElement, circleCenter, pt);
                            if (alignment.Length > 0 && Math.Abs(alignment[0].SweepAngle) < Math.PI)
                                {
                                if (alignment[0].EndPoint.Coordinates.DistanceXY(pt) < 0.01)
                                    return alignment[0];
                                }
                            if (alignment.Length > 1 && Math.Abs(alignment[1].SweepAngle) < Math.PI)
                                {
                                if (alignment[1].EndPoint.Coordinates.DistanceXY(pt) < 0.01)
                                    return alignment[1];
                                }
                            return null;
                            }
                        }
                    // As for the parabola, startX 50 with endX -30 becomes -30 to 50 before the
                    // arc is built.
                    if (startX > 0.0 && endX < 0.0)
                        {
                        var tmp = startX;
                        startX = endX;
                        endX = tmp;
                        }

                    return ProfileCircularArcConstructor.CreateCircularArcByParameters(originPt, radius, startX, endX);
                    }
                case ProfileCurveArcDefinitionMethod.DeltaX:
                    {
                    double startX = (StartEntry as SignedDistanceEntry).Value;
                    switch (EndArcDefinitionMethod.Value)
                        {
                        case ProfileCurveArcDefinitionMethod.Point:
                            {
                            // A DeltaX start with a point end builds no arc and returns null.
                            return null;
                            }
                        case ProfileCurveArcDefinitionMethod.Length:
                            {
                            break;
                            }
                        case ProfileCurveArcDefinitionMethod.DeltaX:
                            {
                            // Here the end DeltaX value is used as given, like the parabola
                            // branch, e.g. 80 gives endX 80.
                            double endX = (EndEntry as SignedDistanceEntry).Value;
                            return ProfileCircularArcConstructor.CreateCircularArcByParameters(originPt, radius, startX, endX);
                            }
                        case ProfileCurveArcDefinitionMethod.TangencyPoint:
                            {
                            break;
                            }
                        }
                    break;
                    }
                case ProfileCurveArcDefinitionMethod.TangencyPoint:
                    {
                    switch (EndArcDefinitionMethod.Value)
                        {
                        case ProfileCurveArcDefinitionMethod.Point:
                            {
                            DPoint3d pt = (EndEntry as PointEntry).Value;
                            // The tangent-start case matches the tangent-end one: candidates from
                            // the extended start element and the centre are checked in order
                            // against the end point with the same half-turn and 0.01 tests.
                            ProfileCircularArc[] alignment = ProfileCircularArcConstructor.CreateTangentCircularArc(Helpers.ExtendElement(StartReferencedElement.BaseGeometry) as ProfileElement, circleCenter, pt);
                            if (alignment.Length > 0 && Math.Abs(alignment[0].SweepAngle) < Math.PI)
                                {
                                if (alignment[0].EndPoint.Coordinates.DistanceXY(pt) < 0.01)
                                    return alignment[0];
                                }
                            if (alignment.Length > 1 && Math.Abs(alignment[1].SweepAngle) < Math.PI)
                                {
                                if (alignment[1].EndPoint.Coordinates.DistanceXY(pt) < 0.01)
                                    return alignment[1];
                                }
                            return null;
                            }
                        case ProfileCurveArcDefinitionMethod.DeltaX:
                            {
                            double startX = (StartEntry as SignedDistanceEntry).Value;
                            double endX = (EndEntry as SignedDistanceEntry).Value;
                            return ProfileCircularArcConstructor.CreateCircularArcByParameters(originPt, radius, startX, endX);
                            }
                        case ProfileCurveArcDefinitionMethod.TangencyPoint:
                            {
                            // For two tangent elements the first candidate arc of the base radius
                            // is used with no sweep or distance test; an empty list gives null.
                            ProfileCircularArc[] alignment = ProfileCircularArcConstructor.CreateTangentCircularArcTwoElementsByRadius(StartReferencedElement.BaseGeometry as ProfileElement,
                                EndReferencedElement.BaseGeometry as ProfileElement, radius);
                            if (alignment.Length > 0)
                                return alignment[0];
                            break;
                            }
                        }
                    break;
                    }
                }
            return null;
            }
        /// <summary>
        /// Get arc length from start to end tangent point for arc curve, and delta X from start to end tangent point for parabolic curve
        /// Used to calculate driven curve radius in ProfileCurveRadiusConstrainInstance::UpdateRadiusFromCifElement
        /// </summary>
        public double GetSignedDistance()
            {
            // Returns 0 when the target has no geometry or is not in the Valid state.
            if (TargetProfileEntity.BaseGeometry == null)
                return 0;

            if (TargetProfileEntity.State != State.Valid)
                return 0;

            // The start offset is computed first because a Length or DeltaX end is measured from
            // it.
            double startDeltaX = GetStartDeltaX();
            double endDeltaX = GetEndDeltaX(startDeltaX);

            // The result is the X span between the two offsets: start point X 1080 and end point X
            // 1150 with origin X 1000 give 150 - 80 = 70; an end left of the start gives a
            // negative value.
            return endDeltaX - startDeltaX;

            }
        /// <summary>
        /// Get Start Delta X value
        /// </summary>
        private double GetStartDeltaX()
            {
            DPoint3d originPt = CurveBaseRule.TargetOriginPoint.Coordinates;
            double startDeltaX = 0;
            // Only DeltaX and Point starts give an offset; any other start method counts as 0,
            // i.e. the origin itself.
            switch (StartArcDefinitionMethod.Value)
                {
                case ProfileCurveArcDefinitionMethod.DeltaX:
                    {
                    startDeltaX = (StartEntry as SignedDistanceEntry).Value;
                    break;
                    }
                                case ProfileCurveArcDefinitionMethod.Point:
                    {
                    DPoint3d startPoint = (StartEntry as PointEntry).Value;
                    startDeltaX = startPoint.X - originPt.X;
                    break;
                    }
                }
            return startDeltaX;
            }
        /// <summary>
        /// Get End Delta X value
        /// </summary>
        private double GetEndDeltaX(double startDeltaX)
            {
            DPoint3d originPt = CurveBaseRule.TargetOriginPoint.Coordinates;
            double endDeltaX = 0;
            // Point ends are measured from the origin, Length and DeltaX ends from the start
            // offset, and a tangency end gives 0. With a high/low point base rule a DeltaX end is
            // minus the start, e.g. start -40 gives 40, as in ConstructCircularArc.
            switch (EndArcDefinitionMethod.Value)
                {
                case ProfileCurveArcDefinitionMethod.Point:
                    DPoint3d endPoint = (EndEntry as PointEntry).Value;
                    endDeltaX = endPoint.X - originPt.X;
                    break;
                case ProfileCurveArcDefinitionMethod.Length:
                    endDeltaX = (EndEntry as DistanceEntry).Value + startDeltaX;
                    break;
                case ProfileCurveArcDefinitionMethod.DeltaX:
                    if (CurveBaseRule is ProfileCurveHighLowPointRule)
                        {
                        endDeltaX = -startDeltaX;
                        }
                    else
                        {
                        endDeltaX = (EndEntry as SignedDistanceEntry).Value + startDeltaX;
                        }
                    break;
                }
            return endDeltaX;
            }
            
        /// <summary>
        /// Adds nothing to the report and does not run the base check.
        /// </summary>
        protected override void CheckIntegrity(ModelIntegrityReport report)
            {
            }

        internal class Logger
            {
            /// <summary>
            /// A single static logger for the class, shared by all instances.
            /// </summary>
            private static ILogger s_logger = LoggerManager.CreateLogger("Geometry.Model.ProfileCurveRule");
            public static ILogger Log { get { return s_logger; } }
            } 
        }
    }
