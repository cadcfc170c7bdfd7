using System;
using System.Collections.Generic;
using System.Linq;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.LinearGeometry.ComplexConstructions;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using Bentley.Civil.RoadwayDesigner.Interface;
using Bentley.ECSystem.Logging;
using Bentley.GeometryNET;
using Bentley.Logging;

namespace Bentley.RalmeNo.GeometryModel
{
    /// <summary>
    /// A ChamferRule models a subdivision of a LegacyRoundRule that connects two linear elements on either side of a shared
    /// vertex with a combination of parametric spirals, circular arcs and tangents to replace a curve connecting
    /// two element using a tangent-arc-tangent curve (TAT). LegacyChamferRule will use the elements that the original 
    /// round rule uses for intersection, but may still project the points back to the original elements in the round rule.
    /// </summary>
    public class ChamferRule : TransitionRule, IGeometryTagProvider
    {
        /// <summary>
        /// Tags for <see cref="GeometryTag"/>.
        /// </summary>
        public static class Tags
        {
            /// <summary>
            /// Tag for the LegacyChamferRule's back circular arc created from a given  <see cref="RadiusEntry"/>
            /// </summary>
            public static GeometryTag BackRadius
            {
                get
                {
                    // InitializeTag receives the static backing field by ref, so the tag can be
                    // stored there and one GeometryTag instance shared by every rule.
                    return GeometryTag.InitializeTag(ref s_backRadius, TAG_BackRadius, CurveSetComponent.CurvePrimitive_11);
                }
            }
            /// <summary>
            /// Tag for a legacy chamfer's middle connection linear element.
            /// </summary>
            public static GeometryTag Line
            {
                get
                {
                    // Same pattern as BackRadius, with s_line as the backing field and its own tag
                    // name and curve component.
                    return GeometryTag.InitializeTag(ref s_line, TAG_Line, CurveSetComponent.CurvePrimitive_13);
                }
            }
            /// <summary>
            /// Tag for the LegacyChamferRule's ahead circular arc created from a given  <see cref="RadiusEntry"/>
            /// </summary>
            public static GeometryTag AheadRadius
            {
                get
                {
                    // Same pattern again, with s_aheadRadius as the backing field.
                    return GeometryTag.InitializeTag(ref s_aheadRadius, TAG_AheadRadius, CurveSetComponent.CurvePrimitive_12);
                }
            }

            /// <summary>
            /// Static backing fields filled by InitializeTag; they are shared by all ChamferRule
            /// instances.
            /// </summary>
            private static GeometryTag s_backRadius;
            private static GeometryTag s_line;
            private static GeometryTag s_aheadRadius;
        }
        /// <summary>
        /// /// Defines the  methods in which it is derived  from two input radii,a point value ( start or end of chamfer),  two offsets
        /// The value of the offset must be larger than 0 and less than the radii defined.
        /// Defines the valid parametric spirals to be used in the chamfer construction by passing in an enum.
        /// </summary>
        public enum ChamferMethod
        {
            /// <summary>
            /// LegacyChamferParameter is undeclared
            /// </summary>
            None,
            /// <summary>
            /// Defines the length of the tangent portion of the chamfer
            /// </summary>
            Length,
            /// <summary>
            /// Defines the length along the bisector of the angle from the vertex to end-of-spiral, 
            /// </summary>
            PerpendicularLength,
            /// <summary>
            ///    Determines a combination of elements that connect two linear elements with a minimum angle between the approach and exit linear element.
            /// </summary>
            LengthAngle,
            /// <summary>
            /// Determines a combination of elements that connect two linear elements with a approach  length along the back linear element and  exit length along the ahead linear element.
            /// </summary>
            ExitLength,
            /// <summary>
            /// Determines a combination of elements that connect two linear elements with a approach  length along the back linear element and  exit length along the ahead linear element
            /// </summary>
            ApproachExitLengths,
        }
        /// <summary>
        /// Defines the valid parametric spirals to be used in the chamfer construction by passing in an enum.
        /// </summary>
        public enum ChamferType
        {
            /// <summary>
            /// The type is undefined
            /// </summary>
            Unspecified = 0,
            /// <summary>
            /// Default value given to m_chamferType on every new rule.
            /// </summary>
            Length = 1,
            /// <summary>
            /// The back and ahead elements intersect on a straight line, the chamfer will intersect with the abatement elements on both sides of the vertex with a combination of circular arcs and a parametric spirals from the start to end of the chamfer.
            /// </summary>
            Deflection = 2,
            /// <summary>
            /// The back and ahead elements intersect on a straight line, the chamfer will be defined relative to the linear element(s) that pass through the vertex(intersection).
            /// </summary>
            Perpendicular = 3,
        }
        /// <summary>
        /// Leaves every entry slot empty and only binds the extend/trim helper to this instance
        /// through an Accessor. Entries, method and sector must be set before any geometry is
        /// built.
        /// </summary>
        protected ChamferRule()
        {
            m_extendOrTrimHelper = new TransitionExtendOrTrimHelper(new Accessor(this));
        }
        /// <summary>
        /// Internal factory over the protected constructor, giving a rule with no entries and the
        /// field defaults.
        /// </summary>
        internal static ChamferRule Create()
        {
            return new ChamferRule();
        }

        /// <summary>
        /// Constructor for LegacyChamferRule.
        /// Each linear element entity must have an offset already assigned
        /// Must provide a radius for both back and ahead, or at least the radius that corresponds to the ChamferParameter that will be used.
        /// The parameter derived from the radii and point. The Type argument defines the method in which it is derived from two input radii,
        /// a point value, two offsets (back and ahead), or one point and one offset. The value for the offset must be less than the value for the radius
        /// or both cannot be 0. The default value is zero for the offsets. The enums for ChamferParameterType are:<see cref="ChamferType"/> and  <see cref="ChamferMethod"/>
        /// </summary>
        /// <param name="civilModel">Y.</param>
        /// <param name="backElementReference">Back Element Reference.</param>
        /// <param name="aheadElementReference">Y.</param>
        /// <param name="backOffset">Y.</param>
        /// <param name="aheadOffset">Y.</param>
        /// <param name="backRadius">Y.</param>
        /// <param name="aheadRadius">Y.</param>
        /// <param name="startPoint">Y.</param>
        /// <param name="endPoint">Y.</param>
        /// <param name="linearTransitionLength"> simplified desription of a chamfer detail</param>
        /// <param name="linearTransitionAngle">Y.</param>
        /// <param name="perpendicularTransitionLength">Y.</param>
        /// <param name="chamferMethod">method by which shape of chamfer is constructed from parameters</param>
        /// <param name="transitionSector">the net effect of a chamfer is the part of the vertex that is cut off, chamfer sectors indicate which of the four sectors defined by the two back and ahead linear elements can have a transition</param>
        /// <param name="truncateOption"> truncateOption for back extend or ahead back</param>
        public ChamferRule(CivilModel civilModel,
            LinearEntity2d backElementReference,
            LinearEntity2d aheadElementReference,
            OffsetEntry backOffset,
            OffsetEntry aheadOffset,
            RadiusEntry backRadius,
            RadiusEntry aheadRadius,
            PointEntry startPoint,
            PointEntry endPoint,
            SignedDistanceEntry linearTransitionLength,
            AngleEntry linearTransitionAngle,
            SignedDistanceEntry perpendicularTransitionLength,
            OptionEntry<ChamferMethod> chamferMethod,
            OptionEntry<TransitionSector> transitionSector,
            OptionEntry<TransitionExtendOrTrimElementOption> truncateOption, ILinearEntity2dFactory factory, IConstrainedPointEntity2dFactory constrainedPointEntity2dFactory)
            : base(civilModel, backElementReference, backOffset, new TransitionDefinition(), aheadElementReference, aheadOffset, new TransitionDefinition(), truncateOption, constrainedPointEntity2dFactory)
        {
            // Both radii are stored without a null check, unlike the optional entries below. Each
            // value is stored as a shallow copy, not as the caller's object.
            AddEntry((uint)EntryTag.BackRadius, backRadius.ShallowCopy());
            AddEntry((uint)EntryTag.AheadRadius, aheadRadius.ShallowCopy());

            // The start point shares its slot with ApproachLength. This constructor can only put a
            // point there; SetApproachLength later swaps the point for a distance.
            if (startPoint != null)
                AddEntry((uint)EntryTag.StartPointOrApproachLength, startPoint.ShallowCopy());

            // The end point likewise shares its slot with ExitLength.
            if (endPoint != null)
                AddEntry((uint)EntryTag.EndPointOrExitLength, endPoint.ShallowCopy());

            if (linearTransitionLength != null)
                AddEntry((uint)EntryTag.LinearTransitionLength, linearTransitionLength.ShallowCopy());

            if (linearTransitionAngle != null)
                AddEntry((uint)EntryTag.LinearTransitionAngle, linearTransitionAngle.ShallowCopy());

            if (perpendicularTransitionLength != null)
                AddEntry((uint)EntryTag.PerpendicularTransitionLength, perpendicularTransitionLength.ShallowCopy());

            // The OptionEntry reference passed in is assigned as is. ConstructTarget switches on
            // its Value.
            ChamferMetod = chamferMethod;

            // A null truncateOption keeps the field's default of None here, even though the same
            // argument also goes to the base constructor.
            if (truncateOption != null)
                m_truncateOption = truncateOption;

            // The Accessor reads and writes this rule's own holder and truncate-option fields, so
            // the helper acts on this instance.
            m_extendOrTrimHelper = new TransitionExtendOrTrimHelper(new Accessor(this));

            m_sector = transitionSector;

            // Geometry is built last because the constructors read the radii, points, lengths,
            // method and sector assigned above.
            CreateGeometry(factory, false);
        }


        /// <summary>
        /// always radius for back element, even if it is a spiral 
        /// </summary>
        public RadiusEntry BackRadius
        {
            // Gives null both when the slot is empty and when it holds an entry that is not a
            // RadiusEntry.
            get
            {
                Entry entryByTag = GetEntry((uint)EntryTag.BackRadius);
                if (entryByTag == null)
                    return null;
                if (entryByTag is RadiusEntry)
                    return entryByTag as RadiusEntry;
                return null;
            }
        }
        /// <summary>
        /// always radius for ahead element, even if it is a spiral 
        /// </summary>
        public RadiusEntry AheadRadius
        {
            get
            {
                // Mirrors BackRadius, but reads the ahead slot.
                Entry entryByTag = GetEntry((uint)EntryTag.AheadRadius);

                if (entryByTag == null)
                    return null;
                if (entryByTag is RadiusEntry)
                    return entryByTag as RadiusEntry;
                return null;
            }
        }
        public AngleEntry LinearTransitionAngle
        {
            get
            {
                // This is a direct cast, not an as-check: a missing entry gives null, while an
                // entry of another type raises InvalidCastException.
                return (AngleEntry)GetEntry((uint)EntryTag.LinearTransitionAngle);
            }
        }
        public DistanceEntry ExitLength
        {
            get
            {
                // This slot holds either an end point or an exit length, and only a plain
                // DistanceEntry is reported here.
                Bentley.RalmeNo.Model.Entry entryByTag = GetEntry((uint)EntryTag.EndPointOrExitLength);

                if (entryByTag == null)
                    return null;
                // The SignedDistanceEntry test comes first, so such an entry yields null even if
                // it would also pass the DistanceEntry test below.
                if (entryByTag is SignedDistanceEntry)
                    return null;
                if (entryByTag is DistanceEntry)
                    return entryByTag as DistanceEntry;
                return null;
            }
        }
        public SignedDistanceEntry LinearTransitionLength
        {
            get
            {
                // Direct cast; a missing entry yields null. ConstructChamferByLength dereferences
                // this value without a check.
                return (SignedDistanceEntry)GetEntry((uint)EntryTag.LinearTransitionLength);
            }
        }
        public SignedDistanceEntry PerpendicularTransitionLength
        {
            get
            {
                // Direct cast; a missing entry yields null. Read by
                // ConstructChamferByPerpendicular.
                return (SignedDistanceEntry)GetEntry((uint)EntryTag.PerpendicularTransitionLength);
            }
        }
        public virtual PointEntry StartPoint
        {
            get
            {
                // StartPoint and ApproachLength read the same slot. When that slot holds a
                // PointEntry this one returns it and ApproachLength returns null.
                Entry entryByTag = GetEntry((uint)EntryTag.StartPointOrApproachLength);

                if (entryByTag == null)
                    return null;
                if (entryByTag is PointEntry)
                    return entryByTag as PointEntry;
                return null;
            }
        }
        public DistanceEntry ApproachLength
        {
            get
            {
                // Same rule as ExitLength: a SignedDistanceEntry or PointEntry in the shared slot
                // gives null.
                Bentley.RalmeNo.Model.Entry entryByTag = GetEntry((uint)EntryTag.StartPointOrApproachLength);
                if (entryByTag == null)
                    return null;
                if (entryByTag is SignedDistanceEntry)
                    return null;
                if (entryByTag is DistanceEntry)
                    return entryByTag as DistanceEntry;
                return null;
            }
        }
        public virtual PointEntry EndPoint
        {
            get
            {
                // Counterpart of StartPoint for the end slot, which it shares with ExitLength.
                Entry entryByTag = GetEntry((uint)EntryTag.EndPointOrExitLength);

                if (entryByTag == null)
                    return null;
                if (entryByTag is PointEntry)
                    return entryByTag as PointEntry;
                return null;
            }
        }
        public OptionEntry<TransitionSector> ChamferSector
        {
            get
            {
                // The sector decides sign choices in every constructor: which direction approach
                // and exit lengths run, and on which side the helper offsets and near points are
                // placed.
                return m_sector;
            }
            set
            {
                m_sector = value;
            }
        }
        public OptionEntry<ChamferType> TransitionType
        {
            get
            {
                // ConstructTarget switches on ChamferMetod, not on this value, and no construction
                // step reads it.
                return m_chamferType;
            }
            set
            {
                m_chamferType = value;
            }
        }

        /// <summary>
        /// The ChamferMetod is derived from the ChamferType. Setting a  chamferType would set the internal chamferMethod that is more specific.
        /// </summary>
        public OptionEntry<ChamferMethod> ChamferMetod
        {
            get
            {
                // ConstructTarget switches on this Value; a value with no case there leaves the
                // target null.
                return this.m_chamferMethod;
            }
            set
            {
                m_chamferMethod = value;
            }
        }
        public StationEntry DistanceAlong
        {
            get
            {
                // Direct cast of the slot filled by SetDistanceAlong. None of the constructors in
                // this class read it.
                return (StationEntry)GetEntry((uint)EntryTag.DistanceAlong);
            }
        }
        /// <summary>
        /// Get/Set  is of job in project for Chamfers to intersect.
        /// </summary>
        public DPoint3d NearPoint
        {
            get
            {
                // Read by Intersect and by ConstructTarget to choose among several intersections.
                // Most constructors overwrite the backing field, so the value after a build is the
                // one the last constructor computed.
                return m_nearPoint;
            }
            set
            {
                m_nearPoint = value;
            }
        }
        public PointEntry Intersect
        {
            get
            {
                // Both offset elements are extended before intersecting, so the point can lie
                // beyond their actual ends.
                LinearElement lineOnMin = Helpers.ExtendElement(BackOffsetElement);
                LinearElement lineOnMax = Helpers.ExtendElement(AheadOffsetElement);
                // The result is computed fresh on every read. GetApproachLength and GetExitLength
                // each read it twice.
                LinearIntersectionCollection intersections = lineOnMin.Intersect(lineOnMax);
                TwoDSpace space = this.TargetTwoDSpace;

                // When there are several intersections, the one nearest NearPoint wins; when the
                // elements never meet, the result is null.
                if (intersections.Count > 0)
                    return PointEntry.CreateInTwoDSpace(space, Helpers.NearestIntersectToPoint(intersections, NearPoint).PointOn1.Coordinates);
                return null;
            }
        }
        /// <summary>
        /// This is the offset element derived from the back element and offset. It is not exposed to normal users.
        /// </summary>
        public LinearElement BackOffsetElement
        {
            get
            {
                // Built fresh on each read by offsetting the back element's base geometry by
                // BackOffset.Value. It is null when either the offset or the element is missing.
                LinearElement backOffsetElement = null;
                if (BackOffset != null && BackElement != null)
                {
                    backOffsetElement = BackElement.BaseGeometry.GetOffsetElement(BackOffset.Value);
                }
                return backOffsetElement;
            }
        }
        /// <summary>
        /// This is the offset element derived from the ahead element and offset. It is not exposed to normal users.
        /// </summary>
        public LinearElement AheadOffsetElement
        {
            get
            {
                // Same as BackOffsetElement, for the ahead side.
                LinearElement aheadOffsetElement = null;
                if (AheadOffset != null && AheadElement != null)
                    aheadOffsetElement = AheadElement.BaseGeometry.GetOffsetElement(AheadOffset.Value);
                return aheadOffsetElement;
            }
        }
        public void SetNearPoint(DPoint3d nearPoint)
        {
            // Same effect as the NearPoint setter.
            m_nearPoint = nearPoint;
        }
        private ILogger Log
        {
            get
            {
                // Created on first read, using the runtime type name, and cached in m_logger
                // afterwards.
                if (m_logger == null)
                    m_logger = LoggerManager.CreateLogger(GetType().ToString());
                return m_logger;
            }
        }
        protected override void CheckIntegrity(ModelIntegrityReport report)
        {
            base.CheckIntegrity(report);
            // Only the LengthAngle method adds log entries here, one for each missing radius.
            // Other methods get only the base checks.
            if (this.ChamferMetod.Value == ChamferMethod.LengthAngle)
            {
                if (BackRadius == null)
                {
                    report.AddLog(true, this, " : Missing BackRadius.");
                }
                if (AheadRadius == null)
                {
                    report.AddLog(true, this, " : Missing AheadRadius.");
                }
            }
        }
        public double GetApproachLength()
        {
            // Measures from the offset intersection to the start of the built target. Example:
            // intersection (0,0) and target start (3,4) give 5. It returns 0 when no target or
            // base geometry exists.
            if (null != this.TargetLinearEntity)
            {
                var targetLinearElement = this.TargetLinearEntity.BaseGeometry;
                if (null != targetLinearElement)
                {
                    DPoint3d startCoord = targetLinearElement.StartPoint.Coordinates;
                    // When the offset elements do not meet, the start of the back offset element
                    // is the reference instead of the intersection.
                    DPoint3d intersectPoint = BackOffsetElement.StartPoint.Coordinates;
                    if (Intersect != null)
                    {
                        intersectPoint = Intersect.Value;
                    }
                    return BCMath.Distance2d(intersectPoint.X, intersectPoint.Y, startCoord.X, startCoord.Y);
                }
                else
                {
                    return 0.0;
                }
            }
            else
            {
                return 0.0;
            }
        }
        public double GetExitLength()
        {
            // Mirror of GetApproachLength: distance from the intersection to the target's end
            // point. It falls back to the start of the ahead offset element when there is no
            // intersection.
            if (null != this.TargetLinearEntity)
            {
                var targetLinearElement = this.TargetLinearEntity.BaseGeometry;
                if (null != targetLinearElement)
                {
                    DPoint3d endCoord = targetLinearElement.EndPoint.Coordinates;
                    DPoint3d intersectPoint = AheadOffsetElement.StartPoint.Coordinates;
                    if (Intersect != null)
                    {
                        intersectPoint = Intersect.Value;
                    }
                    return BCMath.Distance2d(intersectPoint.X, intersectPoint.Y, endCoord.X, endCoord.Y);
                }
                else
                {
                    return 0.0;
                }
            }
            else
            {
                return 0.0;
            }
        }
        public double GetLinearTransitionAngle()
        {
            var line = GetLinearTransition();
            if (null != line)
            {
                // Absolute difference between the middle line's direction and the back offset's
                // tangent at the point perpendicular to the line's start.
                double angle = Math.Abs(line.Direction - Helpers.ExtendElement(this.BackOffsetElement).ProjectPointOnPerpendicular(line.StartPoint.Coordinates).TangentDirection);
                // The two folds bring the angle into 0 to π/2. Example: a difference of 5.0
                // becomes 2π − 5 ≈ 1.283. A difference of 2.8 stays at 2.8 after the first test
                // and then becomes π − 2.8 ≈ 0.342.
                if (angle > Math.PI)
                    angle = 2.0 * Math.PI - angle;
                if (angle > Math.PI / 2.0)
                    angle = Math.PI - angle;
                return angle;
            }
            else
                return 0.0;
        }
        public double GetLinearTransitionLength()
        {
            // Measures the middle line as if stretched or cut to meet the extended back and ahead
            // offset elements. It returns 0 when there is no middle line, when either intersection
            // is missing, or when a trim yields no Line.
            LinearElement lineOnMin = Helpers.ExtendElement(BackOffsetElement);
            LinearElement lineOnMax = Helpers.ExtendElement(AheadOffsetElement);
            Line transitionLine = GetLinearTransition();
            LinearElement tl = Helpers.ExtendElement(transitionLine);
            if (transitionLine != null)
            {
                LinearIntersectionCollection intersections = lineOnMin.Intersect(tl);
                if (intersections.Count == 0)
                    return 0.0;
                // The crossing nearest the line's current start becomes its new start.
                DPoint3d newStartPt = Helpers.NearestIntersectToPoint(intersections, transitionLine.StartPoint.Coordinates).PointOn1.Coordinates;
                transitionLine = transitionLine.ExtendOrTrimBeginByPoint(newStartPt) as Line;
                if (transitionLine == null)
                    return 0.0;
                // tl is the extension of the original middle line, so the ahead crossing is
                // searched along the same infinite line. The crossing nearest the current end then
                // becomes the new end.
                intersections = lineOnMax.Intersect(tl);
                if (intersections.Count == 0)
                    return 0.0;
                newStartPt = Helpers.NearestIntersectToPoint(intersections, transitionLine.EndPoint.Coordinates).PointOn1.Coordinates;
                transitionLine = transitionLine.ExtendOrTrimEndByPoint(newStartPt) as Line;
                if (transitionLine == null)
                    return 0.0;
                return transitionLine.Length;
            }
            return 0.0;
        }
        public double GetPerpendicularTransitionLength()
        {
            var line = GetLinearTransition();
            // Perpendicular distance from the offset intersection to the middle line, measured on
            // the line's extension and made positive. It is 0 when there is no middle line or no
            // intersection.
            if (line != null && Intersect != null)
            {
                line.ProjectPointOnPerpendicular(Intersect.Value);
                return Math.Abs(line.ProjectPointOnPerpendicular(Intersect.Value).OffsetOnExtension);
            }
            return 0.0;
        }
        public double GetStartRadius()
        {
            // A target that is a single arc returns its own radius. A complex target returns the
            // radius of its first sub-element only when that element is an arc. It returns 0 when
            // the first element is a line or a spiral, or when there is no target.
            if (null != this.TargetLinearEntity)
            {
                var targetLinearElement = this.TargetLinearEntity.BaseGeometry;
                if (null != targetLinearElement)
                {
                    var route = targetLinearElement as LinearComplex;
                    if (null == route)
                    {
                        var arc = targetLinearElement as CircularArc;
                        if (arc != null)
                            return arc.Radius;
                        return 0.0;
                    }

                    var arcs = route.GetSubLinearElements();
                    if (arcs.Length < 1)
                        return 0.0;
                    var arcOut = arcs[0] as CircularArc;
                    if (arcOut == null)
                        return 0.0;
                    return arcOut.Radius;
                }
                return 0.0;
            }
            return 0.0;

        }
        public double GetEndRadius()
        {
            // Same as GetStartRadius but takes the last sub-element, so for a single-arc target
            // the start and end radii are equal.
            if (null != this.TargetLinearEntity)
            {
                var targetLinearElement = this.TargetLinearEntity.BaseGeometry;
                if (null != targetLinearElement)
                {
                    var route = targetLinearElement as LinearComplex;
                    if (null == route)
                    {
                        var arc = targetLinearElement as CircularArc;
                        if (arc != null)
                            return arc.Radius;
                        return 0.0;
                    }

                    var arcs = route.GetSubLinearElements();
                    if (arcs.Length < 1)
                        return 0.0;
                    var arcOut = arcs[arcs.Length - 1] as CircularArc;
                    if (arcOut == null)
                        return 0.0;
                    return arcOut.Radius;
                }
                return 0.0;
            }
            return 0.0;
        }
        /// <summary>
        /// Returns a copy of the back arc.
        /// </summary>
        /// <returns>A copy of the back circular arc. Returns null if back arc of the chamfer is a parametric spiral.</returns>
        public CircularArc GetBackArc()
        {
            // A target that is one arc is returned by both GetBackArc and GetAheadArc. For a
            // complex target only the first sub-element is examined.
            if (null != this.TargetLinearEntity)
            {
                var targetLinearElement = this.TargetLinearEntity.BaseGeometry;
                if (null != targetLinearElement)
                {
                    var route = targetLinearElement as LinearComplex;
                    if (null == route)
                    {
                        return targetLinearElement as CircularArc;
                    }

                    var arcs = route.GetSubLinearElements();
                    if (arcs.Length < 1)
                        return null;
                    return arcs[0] as CircularArc;

                }
                return null;
            }
            return null;
        }
        /// <summary>
        /// Returns a copy of the ahead arc.
        /// </summary>
        /// <returns>A copy of the ahead circular arc. Returns null if ahead arc of the chamfer is a parametric spiral.</returns>
        public CircularArc GetAheadArc()
        {
            // Looks only at the last sub-element of a complex target.
            if (null != this.TargetLinearEntity)
            {
                var targetLinearElement = this.TargetLinearEntity.BaseGeometry;
                if (null != targetLinearElement)
                {
                    var route = targetLinearElement as LinearComplex;
                    if (null == route)
                    {
                        return targetLinearElement as CircularArc;
                    }

                    var arcs = route.GetSubLinearElements();
                    if (arcs.Length < 1)
                        return null;
                    return arcs[arcs.Length - 1] as CircularArc;

                }
                return null;
            }
            return null;
        }
        /// <summary>
        /// Returns a copy of the middle line.
        /// </summary>
        /// <returns>A copy of the middle line. returns null if there is no middle line.</returns>
        public Line GetLinearTransition()
        {
            // A target that is a single Line is returned directly. In a complex target only the
            // first two sub-elements are checked, so a line at the third place or later is not
            // found.
            if (null != this.TargetLinearEntity)
            {
                var targetLinearElement = this.TargetLinearEntity.BaseGeometry;
                if (null != targetLinearElement)
                {
                    var route = targetLinearElement as LinearComplex;
                    if (null == route)
                    {
                        return targetLinearElement as Line;
                    }

                    var arcs = route.GetSubLinearElements();
                    if (arcs.Length < 1)
                        return null;
                    Line line = arcs[0] as Line;
                    if (line != null)
                    {
                        return line;
                    }
                    if (arcs.Length > 1)
                    {
                        line = arcs[1] as Line;
                        if (line != null)
                        {
                            return line;
                        }
                    }
                    return null;

                }
                return null;
            }
            return null;
        }
        public void SetStartPoint(PointEntry startPoint)
        {
            // Fills an empty slot with a shallow copy. Otherwise it replaces whatever the slot
            // holds, whether a point or an approach length, unless the stored entry equals the
            // argument.
            Entry entryByTag = GetEntry((uint)EntryTag.StartPointOrApproachLength);

            if (entryByTag == null)
            {
                AddEntry((uint)EntryTag.StartPointOrApproachLength, startPoint.ShallowCopy());
                return;
            }
            if (entryByTag != startPoint)
                ReplaceEntry((uint)EntryTag.StartPointOrApproachLength, entryByTag, startPoint.ShallowCopy());
        }
        public void SetEndPoint(PointEntry endPoint)
        {
            // Same as SetStartPoint, for the slot shared with ExitLength.
            Entry entryByTag = GetEntry((uint)EntryTag.EndPointOrExitLength);

            if (entryByTag == null)
            {
                AddEntry((uint)EntryTag.EndPointOrExitLength, endPoint.ShallowCopy());
                return;
            }
            if (entryByTag != endPoint)
                ReplaceEntry((uint)EntryTag.EndPointOrExitLength, entryByTag, endPoint.ShallowCopy());
        }
        public void SetBackRadius(RadiusEntry radius)
        {
            // Adds a copy when the slot is empty; otherwise it replaces the entry BackRadius
            // returns, unless that entry equals the argument.
            if (GetEntry((uint)EntryTag.BackRadius) == null)
            {
                AddEntry((uint)EntryTag.BackRadius, radius.ShallowCopy());
                return;
            }
            if (BackRadius != radius)
                ReplaceEntry((uint)EntryTag.BackRadius, BackRadius, radius.ShallowCopy());
        }
        public void SetAheadRadius(RadiusEntry radius)
        {

            // Same add-or-replace rule as SetBackRadius, for the ahead radius.
            if (GetEntry((uint)EntryTag.AheadRadius) == null)
            {
                AddEntry((uint)EntryTag.AheadRadius, radius.ShallowCopy());
                return;
            }
            if (AheadRadius != radius)
                ReplaceEntry((uint)EntryTag.AheadRadius, AheadRadius, radius.ShallowCopy());
        }
        public void SetLinearTransitionLength(SignedDistanceEntry length)
        {
            // Same add-or-replace rule, for the slot read by ConstructChamferByLength.
            if (GetEntry((uint)EntryTag.LinearTransitionLength) == null)
            {
                AddEntry((uint)EntryTag.LinearTransitionLength, length.ShallowCopy());
                return;
            }
            if (LinearTransitionLength != length)
                ReplaceEntry((uint)EntryTag.LinearTransitionLength, LinearTransitionLength, length.ShallowCopy());
        }
        public void SetPerpendicularTransitionLength(SignedDistanceEntry length)
        {
            // Same add-or-replace rule, for the slot read by ConstructChamferByPerpendicular.
            if (GetEntry((uint)EntryTag.PerpendicularTransitionLength) == null)
            {
                AddEntry((uint)EntryTag.PerpendicularTransitionLength, length.ShallowCopy());
                return;
            }
            if (PerpendicularTransitionLength != length)
                ReplaceEntry((uint)EntryTag.PerpendicularTransitionLength, PerpendicularTransitionLength, length.ShallowCopy());
        }
        public void SetApproachLength(DistanceEntry length)
        {
            // Switching the shared slot from a point to a length replaces the stored StartPoint.
            // The last branch covers only slots that already hold a non-point entry.
            Entry entryByTag = GetEntry((uint)EntryTag.StartPointOrApproachLength);

            if (entryByTag == null)
            {
                AddEntry((uint)EntryTag.StartPointOrApproachLength, length.ShallowCopy());
                return;
            }
            if (entryByTag is PointEntry)
            {
                ReplaceEntry((uint)EntryTag.StartPointOrApproachLength, StartPoint, length.ShallowCopy());
                return;
            }
            if (ApproachLength != length)
                ReplaceEntry((uint)EntryTag.StartPointOrApproachLength, ApproachLength, length.ShallowCopy());

        }
        public void SetExitLength(DistanceEntry length)
        {
            // Mirror of SetApproachLength for the end slot; a stored EndPoint is replaced by the
            // length.
            Entry entryByTag = GetEntry((uint)EntryTag.EndPointOrExitLength);

            if (entryByTag == null)
            {
                AddEntry((uint)EntryTag.EndPointOrExitLength, length.ShallowCopy());
                return;
            }
            if (entryByTag is PointEntry)
            {
                ReplaceEntry((uint)EntryTag.EndPointOrExitLength, EndPoint, length.ShallowCopy());
                return;
            }
            if (ExitLength != length)
                ReplaceEntry((uint)EntryTag.EndPointOrExitLength, ExitLength, length.ShallowCopy());

        }
        public void SetDistanceAlong(StationEntry distance)
        {
            // Same add-or-replace rule, for the DistanceAlong slot.
            if (GetEntry((uint)EntryTag.DistanceAlong) == null)
            {
                AddEntry((uint)EntryTag.DistanceAlong, distance.ShallowCopy());
                return;
            }
            if (DistanceAlong != distance)
                ReplaceEntry((uint)EntryTag.DistanceAlong, DistanceAlong, distance.ShallowCopy());
        }
        public void SetLinearTransitionAngle(AngleEntry angle)
        {
            // Same add-or-replace rule, for the slot read by ConstructChamferByLengthAngle.
            if (GetEntry((uint)EntryTag.LinearTransitionAngle) == null)
            {
                AddEntry((uint)EntryTag.LinearTransitionAngle, angle.ShallowCopy());
                return;
            }
            if (LinearTransitionAngle != angle)
                ReplaceEntry((uint)EntryTag.LinearTransitionAngle, LinearTransitionAngle, angle.ShallowCopy());
        }
        public void SetChamferType(OptionEntry<ChamferType> chamferType)
        {
            // Copies only the Value into the existing m_chamferType object. The TransitionType
            // setter, by contrast, swaps the object itself.
            m_chamferType.Value = chamferType.Value;
        }
        public IntervalMarkerDefinition GetAheadElementExtendOrTrimInfo()
        {
            // Returns the definition from the ahead holder's referenced object when that object is
            // an IntervalMarkerDefinitionRuleInterest. If the holder has no reference or holds
            // some other type, a new default definition is returned.
            var aheadExtendOrTrimInterestObject = AheadIntervalMarkerDefinitionHolder.ObjectReference != null ? AheadIntervalMarkerDefinitionHolder.ObjectReference as IntervalMarkerDefinitionRuleInterest : null;

            if (aheadExtendOrTrimInterestObject != null)
                return aheadExtendOrTrimInterestObject.GetIntervalMarkerDefinition();

            return new IntervalMarkerDefinition();
        }


        #region constructors
        /// <summary>
        /// Asks the solver for a curve whose connecting part meets the given deflection angle. The
        /// start point comes from the approach length or the projected StartPoint, and the near
        /// point is placed on the chosen sector's side. If the first solve fails, it retries once
        /// with the supplementary angle: 0.5 rad becomes π − 0.5 ≈ 2.642.
        /// </summary>
        private LinearElement ConstructChamferByLengthAngle()
        {
            var intersect = 0.0;
            CTCFromAnyToAnyConstructor cc = new CTCFromAnyToAnyConstructor(this.BackElement.BaseGeometry, this.AheadElement.BaseGeometry);
            cc.StartOffset = BackOffset.Value;
            cc.EndOffset = AheadOffset.Value;
            ChamferParameter chparam = new ChamferParameter();
            chparam.Type = ChamferParameterType.DeflectionAngle;
            chparam.ParameterValue = this.LinearTransitionAngle.Value;
            cc.ConnectingChamferParameter = chparam;
            LinearElement lineOnMin = Helpers.ExtendElement(this.BackElement.BaseGeometry);
            LinearElement lineOnMax = Helpers.ExtendElement(this.AheadElement.BaseGeometry);
            LinearElement oboOBack = Helpers.ExtendElement(this.BackOffsetElement);
            LinearElement oboOAhead = Helpers.ExtendElement(this.AheadOffsetElement);
            // The perpendicular offset of the ahead element's end from the extended back offset
            // tells which side of the back element the ahead element ends on. Only its sign is
            // used, to pick the ahead helper's side below.
            double sign = oboOBack.ProjectPointOnPerpendicular(oboOAhead.EndPoint.Coordinates).Offset;
            LinearIntersectionCollection boLineIntersections = oboOBack.Intersect(oboOAhead);
            if (boLineIntersections.Count > 0)
            {
                // Distance along the extended back offset to its first crossing with the ahead
                // offset. When there is no crossing it stays 0 and the unextended offset elements
                // are used instead.
                intersect = boLineIntersections.Item(0).PointOn1.DistanceAlong;
            }
            else
            {
                oboOBack = this.BackOffsetElement;
                oboOAhead = this.AheadOffsetElement;
            }
            double sign1 = 1.0;
            // InsideOuter and OutsideInner measure the approach length backwards. Example: a
            // crossing at 120 with an approach of 30 puts the start at 150, or at 90 for those two
            // sectors.
            if (this.ChamferSector.Value == TransitionSector.InsideOuter || this.ChamferSector.Value == TransitionSector.OutsideInner)
            {
                sign1 = -1.0;
            }
            DPoint3d startPt = DPoint3d.Zero;
            double distAlong = 0.0;
            if (this.ApproachLength != null)
            {

                distAlong = intersect;
                distAlong = distAlong + (sign1) * this.ApproachLength.Value;
                startPt = oboOBack.GetPointAtDistanceOffset(distAlong, 0.0).Coordinates;
            }
            else
            {
                // Without an approach length, the StartPoint entry is projected onto the back
                // offset, so one of the two forms must be present.
                startPt = oboOBack.ProjectPointOnPerpendicular(this.StartPoint.Value).Coordinates;
            }
            cc.StartPoint = startPt;

            double sign2 = 10.0 + Math.Max(0.0, BackOffset.Value); //10 is added to the offsets so the back offset may intersect the abatement and generate a parametric spiral instead of truncating
            // Inside sectors put the back helper on the negative side. Example: BackOffset 2 gives
            // 12 or −12; a negative offset such as −3 is clamped to 0 and gives ±10.
            if (this.ChamferSector.Value == TransitionSector.InsideOuter || this.ChamferSector.Value == TransitionSector.InsideInner)
            {
                sign2 = -10.0 - Math.Max(0.0, BackOffset.Value);
            }
            var backOffsetElement = lineOnMin.GetOffsetElement(sign2);

            // The ahead helper's side depends on both the sector and the sign computed above. Only
            // the listed sector and side combinations move it to the negative side.
            sign2 = 10.0 + Math.Max(0.0, AheadOffset.Value);
            if (this.ChamferSector.Value == TransitionSector.InsideOuter || this.ChamferSector.Value == TransitionSector.OutsideInner)
            {
                if (sign <= 0.0)
                {
                    sign2 = -10.0 - Math.Max(0.0, AheadOffset.Value);
                }
            }
            if (this.ChamferSector.Value == TransitionSector.InsideInner || this.ChamferSector.Value == TransitionSector.OutsideOuter)
            {
                if (sign > 0.0)
                {
                    sign2 = -10.0 - Math.Max(0.0, AheadOffset.Value);
                }
            }

            LinearElement aheadOffsetElement = lineOnMax.GetOffsetElement(sign2);
            boLineIntersections = backOffsetElement.Intersect(aheadOffsetElement);
            // The first crossing of the two helper offsets becomes the near point handed to the
            // solver.
            if (boLineIntersections.Count > 0)
            {
                m_nearPoint = boLineIntersections.Item(0).PointOn1.Coordinates;
            }
            else
            {
                // When the helpers do not cross, the midpoint of the two offset starts is used.
                // Example: starts (0,0) and (10,4) give (5,2).
                m_nearPoint.X = .5 * (oboOBack.StartPoint.Coordinates.X + oboOAhead.StartPoint.Coordinates.X);
                m_nearPoint.Y = .5 * (oboOBack.StartPoint.Coordinates.Y + oboOAhead.StartPoint.Coordinates.Y);
            }
            cc.NearPoint = m_nearPoint;

            // Radii are read through .Value, so both must be present; CheckIntegrity reports them
            // missing for this method.
            cc.ArcRadius1 = BackRadius.Value;
            cc.ArcRadius2 = AheadRadius.Value;
            var sol = cc.GetSolution(false, false);
            if (sol == null)
            {
                chparam.ParameterValue = Math.PI - this.LinearTransitionAngle.Value;
                cc.ConnectingChamferParameter = chparam;
                sol = cc.GetSolution(false, false);
            }
            if (sol != null)
            {

                return sol;
            }
            return null;
        }
        /// <summary>
        /// Uses the solver with a tangent-length parameter when the offset elements cross. When
        /// they do not cross, it builds a straight bisector line instead and searches for a start
        /// point that gives the requested length.
        /// </summary>
        private LinearElement ConstructChamferByLength()
        {
            CTCFromAnyToAnyConstructor cc = new CTCFromAnyToAnyConstructor(this.BackElement.BaseGeometry, this.AheadElement.BaseGeometry);
            cc.StartOffset = BackOffset.Value;
            cc.EndOffset = AheadOffset.Value;
            ChamferParameter chparam = new ChamferParameter();
            chparam.Type = ChamferParameterType.TangentLength;
            chparam.ParameterValue = this.LinearTransitionLength.Value;
            cc.ConnectingChamferParameter = chparam;
            var lineOnMin = Helpers.ExtendElement(this.BackElement.BaseGeometry);
            var lineOnMax = Helpers.ExtendElement(this.AheadElement.BaseGeometry);
            var offsetOnMin = Helpers.ExtendElement(this.BackOffsetElement);
            var offsetOnMax = Helpers.ExtendElement(this.AheadOffsetElement);
            LinearIntersectionCollection boLineIntersections = offsetOnMin.Intersect(offsetOnMax);
            // With no crossing, a negative requested length returns the bisector through
            // StartPoint without fitting its length.
            if (boLineIntersections.Count == 0)
            {
                if (this.LinearTransitionLength.Value < 0.0)
                {
                    return TangentBisectorChamferUsingThruPoint(this.StartPoint.Value);
                }
                var line = TangentBisectorChamferUsingThruPoint(this.StartPoint.Value);
                var length = 1.0;
                var prevLength = 100000000.0;
                var sign = 1.0;
                // Each pass moves the start along the back offset by half the length error.
                // Example: target 50 and a 60-long line give an error of 10, so the start moves
                // +5. Once the error's size grows, sign becomes −1 and stays −1 for the rest of
                // the loop.
                while (Math.Abs(length) > 0.00001)
                {
                    length = line.Length - this.LinearTransitionLength.Value;
                    if (Math.Abs(length) > Math.Abs(prevLength))
                        sign = -1.0;
                    prevLength = length;
                    double distance = offsetOnMin.ProjectPointOnPerpendicular(line.StartPoint.Coordinates).DistanceAlong;
                    DPoint3d newStartCoord = offsetOnMin.GetPointAtDistanceOffset(distance + sign * length / 2.0, 0.0).Coordinates;
                    line = TangentBisectorChamferUsingThruPoint(newStartCoord);
                }
                return line;
            }
            // The near point sits 10 beyond the crossing along the back offset, or 10 before it
            // for the four listed sectors. Example: a crossing at 200 gives 210 or 190.
            var distAlong1 = boLineIntersections.Item(0).PointOn1.DistanceAlong + 10;
            if (this.ChamferSector.Value == TransitionSector.InsideOuter || this.ChamferSector.Value == TransitionSector.InsideOuterReverse || this.ChamferSector.Value == TransitionSector.OutsideInnerReverse || this.ChamferSector.Value == TransitionSector.OutsideInner)
            {
                distAlong1 = distAlong1 - 20;
            }
            // The near point is set 0.1 off the back offset, on the negative side for the four
            // Inside sectors.
            var tsign = 0.1;
            if (this.ChamferSector.Value == TransitionSector.InsideOuter || this.ChamferSector.Value == TransitionSector.InsideOuterReverse || this.ChamferSector.Value == TransitionSector.InsideInnerReverse || this.ChamferSector.Value == TransitionSector.InsideInner)
            {
                tsign = -0.1;
            }
            m_nearPoint = offsetOnMin.GetPointAtDistanceOffset(distAlong1, tsign).Coordinates;
            cc.NearPoint = m_nearPoint;
            cc.ArcRadius1 = BackRadius.Value;
            cc.ArcRadius2 = AheadRadius.Value;
            var temp = cc.GetSolution(false, false);
            if (temp != null)
            {
                return temp;
            }
            return null;
        }
        private LinearElement ConstructChamferByApproachLengthExitLength()
        {
            var intersect = 0.0;
            var approachLine = 0.0;
            LinearElement oboOBack = Helpers.ExtendElement(this.BackOffsetElement);
            LinearElement oboOAhead = Helpers.ExtendElement(this.AheadOffsetElement);
            var sign = oboOBack.ProjectPointOnPerpendicular(oboOAhead.EndPoint.Coordinates).Offset;
            LinearIntersectionCollection boLineIntersections = oboOBack.Intersect(oboOAhead);
            if (boLineIntersections.Count > 0)
            {
                LinearIntersection intersection = boLineIntersections.Item(0);

                intersect = intersection.PointOn1.DistanceAlong;
                // approachLine holds the crossing's distance along the ahead offset element, which
                // is where the exit length is measured from.
                approachLine = intersection.PointOn2.DistanceAlong;
            }
            else
            {
                oboOBack = this.BackOffsetElement;
                oboOAhead = this.AheadOffsetElement;
            }
            double sign1 = 1.0;
            if (this.ChamferSector.Value == TransitionSector.InsideOuter || this.ChamferSector.Value == TransitionSector.OutsideInner)
            {
                sign1 = -1.0;
            }
            DPoint3d startPt = DPoint3d.Zero;
            double distAlong = 0.0;
            if (this.ApproachLength != null)
            {

                distAlong = intersect;
                distAlong = distAlong + (sign1) * this.ApproachLength.Value;
                startPt = oboOBack.GetPointAtDistanceOffset(distAlong, 0.0).Coordinates;
            }
            else
            {
                startPt = oboOBack.ProjectPointOnPerpendicular(this.StartPoint.Value).Coordinates;
            }
            // A separate sector rule applies to the exit direction: InsideOuter and InsideInner
            // flip it.
            sign1 = 1.0;
            if (this.ChamferSector.Value == TransitionSector.InsideOuter || this.ChamferSector.Value == TransitionSector.InsideInner)
            {
                sign1 = -1.0;
            }
            DPoint3d endPt = DPoint3d.Zero;
            distAlong = 0.0;
            if (this.ExitLength != null)
            {

                // Direction along the ahead element combines the sector with the ahead element's
                // side. Example: crossing at 80, exit 25 and InsideInner give 55 when sign > 0 and
                // 105 otherwise.
                distAlong = approachLine;
                if (sign > 0.0)
                {
                    distAlong = distAlong + (sign1) * this.ExitLength.Value;
                }
                if (sign <= 0.0)
                {
                    distAlong = distAlong - (sign1) * this.ExitLength.Value;
                }

                endPt = oboOAhead.GetPointAtDistanceOffset(distAlong, 0.0).Coordinates;
            }
            else if (this.EndPoint != null)
            {
                endPt = oboOAhead.ProjectPointOnPerpendicular(this.EndPoint.Value).Coordinates;
            }
            else
            {
                return null;
            }
            // The line through start and end is lengthened before intersecting, so crossings
            // beyond those two points are still found.
            LinearElement temp = Line.Create1(startPt, endPt);
            temp = temp.ExtendOrTrimBegin(20000.0);
            temp = temp.ExtendOrTrimEnd(20000.0, 0.0);
            var lp1 = oboOBack.Intersect(temp).Item(0).PointOn1;
            var lp2 = oboOAhead.Intersect(temp).Item(0).PointOn1;

            return Line.Create1(lp1.Coordinates, lp2.Coordinates);
        }
        /// <summary>
        /// Same near-point placement as ConstructChamferByLength, but the solver gets a
        /// perpendicular-length parameter. When the offsets do not cross, it falls back to the
        /// bisector through StartPoint and ignores the perpendicular length.
        /// </summary>
        private LinearElement ConstructChamferByPerpendicular()
        {
            CTCFromAnyToAnyConstructor cc = new CTCFromAnyToAnyConstructor(this.BackElement.BaseGeometry, this.AheadElement.BaseGeometry);
            cc.StartOffset = BackOffset.Value;
            cc.EndOffset = AheadOffset.Value;
            ChamferParameter chparam = new ChamferParameter();
            chparam.Type = ChamferParameterType.PerpendicularLength;
            chparam.ParameterValue = this.PerpendicularTransitionLength.Value;
            cc.ConnectingChamferParameter = chparam;
            var lineOnMin = Helpers.ExtendElement(this.BackElement.BaseGeometry);
            var lineOnMax = Helpers.ExtendElement(this.AheadElement.BaseGeometry);
            var oboOBack = Helpers.ExtendElement(this.BackOffsetElement);
            var oboOAhead = Helpers.ExtendElement(this.AheadOffsetElement);
            if (oboOBack.Intersect(oboOAhead).Count == 0)
            {
                return TangentBisectorChamferUsingThruPoint(this.StartPoint.Value);
            }
            // The near point is 10 past the crossing along the back offset, or 10 before it for
            // the listed sectors, and 0.1 off the line to a sector-chosen side.
            var distAlong1 = oboOBack.Intersect(oboOAhead).Item(0).PointOn1.DistanceAlong + 10;
            if (this.ChamferSector.Value == TransitionSector.InsideOuter || this.ChamferSector.Value == TransitionSector.InsideOuterReverse || this.ChamferSector.Value == TransitionSector.OutsideInnerReverse || this.ChamferSector.Value == TransitionSector.OutsideInner)
            {
                distAlong1 = distAlong1 - 20;
            }
            var tsign = 0.1;
            if (this.ChamferSector.Value == TransitionSector.InsideOuter || this.ChamferSector.Value == TransitionSector.InsideOuterReverse || this.ChamferSector.Value == TransitionSector.InsideInnerReverse || this.ChamferSector.Value == TransitionSector.InsideInner)
            {
                tsign = -0.1;
            }
            m_nearPoint = oboOBack.GetPointAtDistanceOffset(distAlong1, tsign).Coordinates;
            cc.NearPoint = m_nearPoint;
            cc.ArcRadius1 = BackRadius.Value;
            cc.ArcRadius2 = AheadRadius.Value;
            var temp = cc.GetSolution(false, false);
            if (temp != null)
            {
                return temp;
            }
            return null;
        }
        /// <summary>
        /// The default method's constructor. Both end points come from the approach/exit lengths or
        /// the stored points, the solver gets an Undeclared chamfer parameter, and the result is
        /// the solver's curve, or null when the end slot is empty.
        /// </summary>
        private LinearElement ConstructCTCByApproachLengthExitLength()
        {
            CTCFromAnyToAnyConstructor cc = new CTCFromAnyToAnyConstructor(this.BackElement.BaseGeometry, this.AheadElement.BaseGeometry);
            cc.StartOffset = BackOffset.Value;
            cc.EndOffset = AheadOffset.Value;
            ChamferParameter chparam = new ChamferParameter();
            chparam.Type = ChamferParameterType.Undeclared;
            cc.ConnectingChamferParameter = chparam;
            LinearElement oboOBack = Helpers.ExtendElement(this.BackOffsetElement);
            LinearElement oboOAhead = Helpers.ExtendElement(this.AheadOffsetElement);
            var intersect = 0.0;
            var intersect1 = 0.0;
            if (oboOBack.Intersect(oboOAhead).Count > 0)
            {
                LinearIntersection intersection = oboOBack.Intersect(oboOAhead).Item(0);

                intersect = intersection.PointOn1.DistanceAlong;
                intersect1 = intersection.PointOn2.DistanceAlong;
            }
            else
            {
                oboOBack = this.BackOffsetElement;
                oboOAhead = this.AheadOffsetElement;
            }
            // This sign is taken after any fallback, so when the extended elements do not meet it
            // is measured against the unextended back offset element.
            var sign = oboOBack.ProjectPointOnPerpendicular(oboOAhead.EndPoint.Coordinates).Offset;
            var sign1 = 1.0;
            if (this.ChamferSector.Value == TransitionSector.InsideOuter || this.ChamferSector.Value == TransitionSector.OutsideInner)
            {
                sign1 = -1.0;
            }
            DPoint3d startPt = DPoint3d.Zero;
            double distAlong = 0.0;
            if (this.ApproachLength != null)
            {

                distAlong = intersect;
                distAlong = distAlong + (sign1) * this.ApproachLength.Value;
                startPt = oboOBack.GetPointAtDistanceOffset(distAlong, 0.0).Coordinates;
            }
            else
            {
                startPt = oboOBack.ProjectPointOnPerpendicular(this.StartPoint.Value).Coordinates;
            }
            sign1 = 1.0;
            if (this.ChamferSector.Value == TransitionSector.InsideOuter || this.ChamferSector.Value == TransitionSector.InsideInner)
            {
                sign1 = -1.0;
            }
            DPoint3d endPt = DPoint3d.Zero;
            distAlong = 0.0;
            if (this.ExitLength != null)
            {

                // intersect1 is the crossing's distance along the ahead offset, and the exit
                // length is applied from there with the same sector and side rule as above.
                distAlong = intersect1;
                if (sign > 0.0)
                {
                    distAlong = distAlong + (sign1) * this.ExitLength.Value;
                }
                if (sign <= 0.0)
                {
                    distAlong = distAlong - (sign1) * this.ExitLength.Value;
                }

                endPt = oboOAhead.GetPointAtDistanceOffset(distAlong, 0.0).Coordinates;
            }
            else if (this.EndPoint != null)
            {
                endPt = oboOAhead.ProjectPointOnPerpendicular(this.EndPoint.Value).Coordinates;
            }
            else
            {
                return null;
            }
            LinearElement line = Line.Create1(startPt, endPt);
            // Evaluated at the line's full length, this is the end point itself, so the solver's
            // near point equals endPt.
            m_nearPoint = line.GetPointAtDistanceOffset(line.Length, 0).Coordinates;
            cc.NearPoint = m_nearPoint;
            cc.StartPoint = startPt;
            cc.EndPoint = endPt;
            cc.ArcRadius1 = BackRadius.Value;
            cc.ArcRadius2 = AheadRadius.Value;
            return cc.GetSolution(false, false);
        }
        private Line TangentBisectorChamferUsingThruPoint(DPoint3d startPt) // New Degenerate Chamfer type
        {
            // Searches for a line direction through startPt that crosses the back and ahead offset
            // elements at equal acute angles. It then returns that line trimmed to the two
            // crossings.
            LinearElement oboOBack = Helpers.ExtendElement(this.BackOffsetElement);
            LinearElement oboOAhead = Helpers.ExtendElement(this.AheadOffsetElement);
            LinearIntersectionCollection boLineIntersections = oboOBack.Intersect(oboOAhead);
            var direction = 0.0;
            var diff = 1000000.0;
            LinearIntersectionCollection boIntersections = null;
            LinearIntersectionCollection aoIntersections = null;

            double bisectDiff = 1.0;

            int pass = 0;
            // A second pass runs only if the first did not bring the angle difference under
            // 0.00001, and it steps the direction the other way, since bisectDiff becomes −1.
            while (pass < 2 && Math.Abs(diff) > 0.00001)
            {
                diff = 1000000.0;
                var projPoint = this.BackOffsetElement.ProjectPointOnPerpendicular(startPt);
                // Each pass starts perpendicular to the back offset at startPt's projection.
                direction = projPoint.TangentDirection + Math.PI / 2.0;
                var startDir = direction;
                var count = 0;
                // The inner loop runs at most 20 steps and ends early when a crossing is missing
                // or the direction has drifted over 1 radian from its start.
                while (Math.Abs(diff) > 0.00001 && count < 20)
                {
                    var bisect = Line.Create4(startPt, direction);
                    var bisectDistance = projPoint.DistanceAlong;
                    var ohisectDistance = this.BackElement.BaseGeometry.StartPoint.DistanceAlong;
                    boIntersections = oboOBack.Intersect(bisect);
                    aoIntersections = oboOAhead.Intersect(bisect);
                    DPoint3d boDPoint3d = DPoint3d.Zero;
                    if (boIntersections.Count > 0)
                        boDPoint3d = Helpers.NearestIntersectToPoint(boIntersections, startPt).PointOn1.Coordinates;
                    DPoint3d aoDPoint3d = DPoint3d.Zero;
                    if (aoIntersections.Count > 0)
                        aoDPoint3d = Helpers.NearestIntersectToPoint(aoIntersections, startPt).PointOn1.Coordinates;

                    var distObo = BCMath.Distance2d(boDPoint3d.X, boDPoint3d.Y, aoDPoint3d.X, aoDPoint3d.Y);
                    if (boIntersections.Count > 0 && aoIntersections.Count > 0)
                    {
                        var boTanDir = Helpers.NearestIntersectToPoint(boIntersections, startPt).PointOn1.TangentDirection;
                        var aoTanDir = Helpers.NearestIntersectToPoint(aoIntersections, startPt).PointOn1.TangentDirection;
                        // Both angles are folded into 0 to π/2, so the line's direction along each
                        // element does not matter.
                        var boDiff = Math.Abs(BCMath.AngleBetweenDirections(boTanDir, direction));
                        if (boDiff > Math.PI / 2.0)
                        {
                            boDiff = Math.PI - boDiff;
                        }
                        var aoDiff = Math.Abs(BCMath.AngleBetweenDirections(aoTanDir, direction));
                        if (aoDiff > Math.PI / 2.0)
                        {
                            aoDiff = Math.PI - aoDiff;
                        }
                        diff = boDiff - aoDiff;
                        // Rotates by half the difference. Example: boDiff 0.3 and aoDiff 0.1 give
                        // diff 0.2, so the direction changes by +0.1 on pass one or −0.1 on pass
                        // two.
                        direction = direction + bisectDiff * diff / 2;
                        if (Math.Abs(startDir - direction) > 1.0)
                        {
                            count = 20;
                        }
                        projPoint = this.BackElement.BaseGeometry.ProjectPointOnPerpendicular(boDPoint3d);
                        count = count + 1;
                    }
                    else
                    {
                        count = 20;
                    }
                }
                pass = pass + 1;
                bisectDiff = -1.0;
            }

            // The final line is rebuilt from the last direction and cut at the crossings nearest
            // startPt.
            Line l1 = Line.Create4(startPt, direction);
            boIntersections = oboOBack.Intersect(l1);
            aoIntersections = oboOAhead.Intersect(l1);
            var p1 = Helpers.NearestIntersectToPoint(boIntersections, startPt).PointOn1.Coordinates;
            var p2 = Helpers.NearestIntersectToPoint(aoIntersections, startPt).PointOn1.Coordinates;

            l1 = l1.ExtendOrTrimBeginByPoint(p1) as Line;
            l1 = l1?.ExtendOrTrimEndByPoint(p2) as Line;
            // If trimming yields no Line, the same cut is tried on the line pointing the opposite
            // way.
            if (l1 == null)
            {
                l1 = Line.Create4(startPt, direction + Math.PI);
                l1 = l1.ExtendOrTrimBeginByPoint(p1) as Line;
                l1 = l1.ExtendOrTrimEndByPoint(p2) as Line;
            }
            return l1;
        }
        #endregion
        protected override LinearElement ConstructTarget()
        {
            // Before building, it stores the crossing of the extended offset elements that lies
            // nearest NearPoint in m_interSectOffsetElements. Example: crossings 3 and 7 away from
            // NearPoint keep the first. With no crossing, the field keeps its earlier value.
            LinearElement oboOBack = Helpers.ExtendElement(this.BackOffsetElement);
            LinearElement oboOAhead = Helpers.ExtendElement(this.AheadOffsetElement);
            LinearIntersectionCollection boLineIntersections = oboOBack.Intersect(oboOAhead);
            int i = 0;
            var minDist = 99999999.0;
            if (boLineIntersections.Count > 0)
            {
                for (; i < boLineIntersections.Count; i++)
                {
                    var pt = boLineIntersections.Item(i).PointOn1.Coordinates;

                    // compute the distance from the near point
                    double dist = BCMath.Distance2d(pt.X, pt.Y, this.NearPoint.X, this.NearPoint.Y);

                    // Save the closed intersection to the near point.
                    if (dist < minDist)
                    {
                        minDist = dist;
                        m_interSectOffsetElements = boLineIntersections.Item(i);
                    }
                }
            }



            LinearElement temp = null;
            // Method values with no case here leave temp null, and the error branch below handles
            // that.
            switch (ChamferMetod.Value)
            {
                case ChamferMethod.Length:
                    temp = ConstructChamferByLength();
                    break;
                case ChamferMethod.PerpendicularLength:
                    temp = ConstructChamferByPerpendicular();
                    break;
                case ChamferMethod.ApproachExitLengths:
                    temp = ConstructCTCByApproachLengthExitLength();
                    break;
                case ChamferMethod.LengthAngle:
                    temp = ConstructChamferByLengthAngle();
                    break;
            }

            if (temp != null)
            {
                // The result's end goes to the ahead constrained point and its start to the back
                // one, so the result must run from back to ahead.
                this.AheadElementConstrainedPoint.SetCoordinates(temp.EndPoint.Coordinates);
                this.BackElementConstrainedPoint.SetCoordinates(temp.StartPoint.Coordinates);
            }
            else
            {
                this.AheadElementConstrainedPoint.SetError();
                this.BackElementConstrainedPoint.SetError();
            }

            return temp;
        }
        List<GeometryTagBucket> GetValidGeometryTags()
        {
            // Tags are numbered from 1 in back, line, ahead order, counting only the pieces found.
            // Example: an arc-line-arc target yields ids 1, 2, 3; a single Line target yields only
            // Line with id 1. A single-arc target gives both arc tags, because both GetBackArc and
            // GetAheadArc return that arc.
            List<GeometryTagBucket> tags = new List<GeometryTagBucket>(3);
            int id = 0;
            if (GetBackArc() != null)
            {
                tags.Add(new GeometryTagBucket(++id, Tags.BackRadius));
            }

            if (GetLinearTransition() != null)
            {
                tags.Add(new GeometryTagBucket(++id, Tags.Line));
            }

            if (GetAheadArc() != null)
            {
                tags.Add(new GeometryTagBucket(++id, Tags.AheadRadius));
            }
            return tags;
        }
        List<GeometryTagBucket> IGeometryTagProvider.GetValidGeometryTags() //we only expose backarc , line , and Aheadarc
        {
            return GetValidGeometryTags();
        }
        LinearElement IGeometryTagProvider.GetGeometryFromTag(GeometryTag tag)
        {
            // The numbered tag list is rebuilt from the current target on each call. A target that
            // is not a LinearComplex is passed as null.
            return GeometryTag.GetGeometryFromTag(tag, GetValidGeometryTags(), this.TargetLinearEntity.BaseGeometry as LinearComplex);
        }

        /// <summary>
        /// Exposes this rule's private extend/trim holders and truncate option to
        /// TransitionExtendOrTrimHelper; each get and set goes straight to the rule's fields.
        /// </summary>
        class Accessor : TransitionInstanceAccessor
        {
            ChamferRule m_rule;

            public Accessor(ChamferRule rule) { m_rule = rule; }

            public override IObjectHolder BackExtenOrTrimfInfoHolder { get { return m_rule.m_backExtenOrTrimfInfoHolder; } set { m_rule.m_backExtenOrTrimfInfoHolder = value; } }
            public override IObjectHolder AheadExtenOrTrimfInfoHolder { get { return m_rule.m_aheadExtenOrTrimfInfoHolder; } set { m_rule.m_aheadExtenOrTrimfInfoHolder = value; } }

            public override OptionEntry<TransitionExtendOrTrimElementOption> TruncateOption
            {
                get { return m_rule.m_truncateOption; }
                set { m_rule.m_truncateOption = value; }
            }
        }
        /// <summary>
        /// These values are the keys used with AddEntry, GetEntry and ReplaceEntry, so they must
        /// stay distinct. The two shared slots each hold either a point or a distance.
        /// </summary>
        enum EntryTag : uint
        {
            BackRadius = 50,
            AheadRadius = 51,
            DistanceAlong = 9,
            StartPointOrApproachLength = 10,
            EndPointOrExitLength = 11,
            LinearTransitionLength = 12,
            LinearTransitionAngle = 13,
            PerpendicularTransitionLength = 14,
        }
        /// <summary>
        /// TransitionType's getter returns this object, and SetChamferType writes into it.
        /// </summary>
        OptionEntry<ChamferType> m_chamferType = new OptionEntry<ChamferType>(ChamferType.Length);//This availability is for the user interface only and has no meaning when setting
        /// <summary>
        /// A rule made through Create uses the approach/exit-length solver construction until the
        /// method is changed.
        /// </summary>
        OptionEntry<ChamferMethod> m_chamferMethod = new OptionEntry<ChamferMethod>(ChamferMethod.ApproachExitLengths);//less limiting that Legacy chamfers ( but these are more modern)
        /// <summary>
        /// Starts at the origin. Intersect and ConstructTarget's nearest-crossing search read it
        /// before a constructor overwrites it.
        /// </summary>
        private DPoint3d m_nearPoint = new DPoint3d(0.0, 0.0);
        /// <summary>
        /// None matches no sector test in the constructors, so every sign keeps its positive
        /// default.
        /// </summary>
        OptionEntry<TransitionSector> m_sector = new OptionEntry<TransitionSector>(TransitionSector.None);

        [DoNotCopy]
        TransitionExtendOrTrimHelper m_extendOrTrimHelper;
        IObjectHolder m_backIntervalMarkerDefinitionHolder = new ObjectHolder();// legacy
        IObjectHolder m_aheadIntervalMarkerDefinitionHolder = new ObjectHolder();// legacy
        /// <summary>
        /// Read and written through the Accessor; replaced by the constructor's option when one is
        /// passed.
        /// </summary>
        OptionEntry<TransitionExtendOrTrimElementOption> m_truncateOption = new OptionEntry<TransitionExtendOrTrimElementOption>(TransitionExtendOrTrimElementOption.None);
        IObjectHolder m_backExtenOrTrimfInfoHolder = new ObjectHolder();
        IObjectHolder m_aheadExtenOrTrimfInfoHolder = new ObjectHolder();
        BoolEntry m_trimBackElement = new BoolEntry(false);
        BoolEntry m_trimAheadElement = new BoolEntry(false);
        /// <summary>
        /// Last crossing picked by ConstructTarget; it keeps its earlier value when the offsets
        /// stop crossing.
        /// </summary>
        Bentley.RalmeNo.LinearGeometry.LinearIntersection m_interSectOffsetElements;
        private ILogger m_logger;

        /// <summary>
        /// Names passed to GeometryTag.InitializeTag by the Tags properties.
        /// </summary>
        const string TAG_BackRadius = "ChamferBackRadius";
        const string TAG_Line = "Line";
        const string TAG_AheadRadius = "ChamferAheadRadius";
    }
}
