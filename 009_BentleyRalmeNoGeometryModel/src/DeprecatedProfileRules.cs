using System;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.Geometry;
using Bentley.GeometryNET;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Objects.ECObjects;
using Bentley.Logging;
using Bentley.ECSystem.Logging;
using Helper = Bentley.RalmeNo.Geometry.Helper;

namespace Bentley.RalmeNo.GeometryModel
{
    /// <summary>
    /// Rule that constructs a profile line based on a segment definition
    /// </summary>
    public class ProfileLineSegmentRule : BaseProfileEntityRule
    {
        private enum EntryTag
        {
            StartPosition = 1,
            EndPosition = 2
        }

        private enum ReferenceTag
        {
            LineOrigin = 1,
            LineGrade = 2,
            StartElement = 3,
            EndElement = 4
        }

        /// <summary>
        /// The rule that constructs this segment is not unique. The solution selection indicates which
        /// one of two solutions shall be implemented.
        /// </summary>
        public enum SolutionSelection
        {
            /// <summary>
            /// The solution with decreasing stationing, or toward the back of the alignment.
            /// </summary>
            Back = 1,
            /// <summary>
            /// The solution with increasing stationing, or toward the forward of the alignment.
            /// </summary>
            Ahead = 2
        }

        ILogger m_logger = null;
        private OptionEntry<SolutionSelection> m_solutionSelection = new OptionEntry<SolutionSelection>(SolutionSelection.Back);
        private IObjectHolder m_lineRuleHolder = new ObjectHolder();
        private OptionEntry<SegmentDefinitionMethod> m_startLineDefinition = new OptionEntry<SegmentDefinitionMethod>(SegmentDefinitionMethod.Point);
        private OptionEntry<SegmentDefinitionMethod> m_endLineDefinition = new OptionEntry<SegmentDefinitionMethod>(SegmentDefinitionMethod.Distance);

        protected ProfileLineSegmentRule()
        {
        }

        internal static ProfileLineSegmentRule Create()
        {
            return new ProfileLineSegmentRule();
        }

        /// <summary>
        /// Create a profile segment rule based on the provided profile line rule and segment definition
        /// </summary>
        /// <param name="civilModel">The Civil model</param>
        /// <param name="lineRule">The defining line rule</param>
        /// <param name="segDefinition">the segment definition for the segment</param>
        /// <param name="factory">The factory that generates the target entity</param>
        public ProfileLineSegmentRule(CivilModel civilModel, ProfileLineRule lineRule, SegmentDefinition segDefinition, BaseProfileEntityFactory factory)
            : base(civilModel)
        {
            ProfileLineRuleHolder.ObjectReference = lineRule;
            AddMandatoryReferenceEntity((uint)ReferenceTag.LineOrigin, lineRule.OriginPointEntity);
            AddMandatoryReferenceEntity((uint)ReferenceTag.LineGrade, lineRule.TargetGrade);

            // initialize the segment definition entries
            SetSegmentDefinition(segDefinition);

            CreateGeometry(factory, false);
        }
        /// <summary>
        /// Create a profile segment rule based on the provided profile line rule and segment definition
        /// </summary>
        /// <param name="civilModel">The Civil model</param>
        /// <param name="lineRule">The defining line rule</param>
        /// <param name="segDefinition">the segment definition for the segment</param>
        /// <param name="template">The target element to construct or repurpose</param>
        /// <param name="isReplaceTemplateElement">True to use the provided element, false to construct a new one</param>
        public ProfileLineSegmentRule(CivilModel civilModel, ProfileLineRule lineRule, SegmentDefinition segDefinition, ProfileEntity template, bool isReplaceTemplateElement)
            : base(civilModel)
        {
            ProfileLineRuleHolder.ObjectReference = lineRule;
            AddMandatoryReferenceEntity((uint)ReferenceTag.LineOrigin, lineRule.OriginPointEntity);
            AddMandatoryReferenceEntity((uint)ReferenceTag.LineGrade, lineRule.TargetGrade);

            // initialize the segment definition entries
            SetSegmentDefinition(segDefinition);

            if (isReplaceTemplateElement)
            {
                SetTargetEntity(template, false);
                UpdateGeometry();
            }
            else
            {
                CreateGeometry(template, false);
            }
        }

        /// <summary>
        /// The method by which the solution shall be determined from possible solutions
        /// </summary>
        public OptionEntry<SolutionSelection> SolutionSelect
        {
            get { return m_solutionSelection; }
            set { m_solutionSelection = value; }
        }
        /// <summary>
        /// The profile line rule responsible for generating the line that contains this segment.
        /// </summary>
        public ProfileLineRule ProfileLineRule
        {
            get
            {
                return this.m_lineRuleHolder.ObjectReference as ProfileLineRule;
            }
        }
        /// <summary>
        /// The line rule of this segment, which is user-definable and can be updated through traversal.
        /// </summary>
        public override BaseGeometricRule EmbeddedRule { get { return ProfileLineRule; } }
        /// <summary>
        /// The context of the start point
        /// </summary>
        public OptionEntry<SegmentDefinitionMethod> StartSegmentDefinitionMethod
        {
            get { return m_startLineDefinition; }
            set { m_startLineDefinition = value; }
        }
        /// <summary>
        /// The context of the end point
        /// </summary>
        public OptionEntry<SegmentDefinitionMethod> EndSegmentDefinitionMethod
        {
            get { return m_endLineDefinition; }
            set { m_endLineDefinition = value; }
        }
        /// <summary>
        /// The value entry defining the segment position of the segment's start
        /// </summary>
        public Entry StartPositionEntry { get { return GetEntry((uint)EntryTag.StartPosition); } }
        /// <summary>
        /// The value entry defining the segment position of the segment's end
        /// </summary>
        public Entry EndPositionEntry { get { return GetEntry((uint)EntryTag.EndPosition); } }
        /// <summary>
        /// The element referenced to define the segment start point
        /// </summary>
        public ProfileEntity StartReferencedElement
        {
            get { return GetReferenceEntity<ProfileEntity>((uint)ReferenceTag.StartElement); }
        }
        /// <summary>
        /// The element referenced to calculatet or define the segment end point
        /// </summary>
        public ProfileEntity EndReferencedElement
        {
            get { return GetReferenceEntity<ProfileEntity>((uint)ReferenceTag.EndElement); }
        }
        /// <summary>
        /// The start point as a 2D point entity
        /// </summary>
        public PointEntity2d StartPointEntity2d
        {
            get { return ProfileLineRule?.OriginPointEntity; }
        }
        /// <summary>
        /// The end point as a 2D point entity
        /// </summary>
        public PointEntity2d EndPointEntity2d
        {
            get
            {
                TwoDSpace space = this.TargetTwoDSpace;
                // Point and Distance ends both read a stored point entry; the other methods solve
                // the end from the referenced element.
                if (this.EndSegmentDefinitionMethod.Value == SegmentDefinitionMethod.Point || this.EndSegmentDefinitionMethod.Value == SegmentDefinitionMethod.Distance)
                {
                    var pe = this.EndPositionEntry as PointEntry;
                    if (pe != null)
                        return pe.PointElement;
                    // A Point or Distance end with no point entry is switched to Distance, so this
                    // getter changes rule state as a side effect.
                    this.m_endLineDefinition.Value = SegmentDefinitionMethod.Distance;
                    return space.GetPointEntity2dFactory().CreatePointEntity2d(Helper.UndefinedPoint);
                }
                // A skew of zero projects along the line for tangency; a right angle gives the
                // perpendicular point.
                double skewAngle = 0.0;
                if (this.EndSegmentDefinitionMethod.Value == SegmentDefinitionMethod.PerpendicularPoint)
                    skewAngle = Math.PI / 2.0;
                // Several projections can come back; the first one whose direction from the origin
                // matches the target grade is chosen. If none matches, the first point is used.
                LinearPointCollection solvedPoints = Helpers.ProjectPointOnExtendedElementWithSkewAngle(this.EndReferencedElement.BaseGeometry,
                    this.ProfileLineRule.OriginPointEntity.Coordinates, skewAngle);
                if (solvedPoints == null)
                    return space.GetPointEntity2dFactory().CreatePointEntity2d(Helper.UndefinedPoint);
                if (solvedPoints.Count > 0)
                {
                    int index = 0;
                    int itr = 0;
                    foreach (LinearPoint p in solvedPoints)
                    {
                        double angle = BCMath.Direction2d(this.ProfileLineRule.OriginPointEntity.Coordinates.X, this.ProfileLineRule.OriginPointEntity.Coordinates.Y,
                            p.Coordinates.X, p.Coordinates.Y);
                        angle = BCMath.NormalizeAngle(angle);
                        // The grade's slope is turned into a direction and both are normalized before
                        // comparing, so equal bearings stated in different turns still match.
                        if (ComparisonHelpers.DirectionNearEqual(BCMath.NormalizeAngle(Math.Atan(this.ProfileLineRule.TargetGrade.Slope)), angle))
                        {
                            index = itr;
                            break;
                        }
                        ++itr;
                    }
                    return space.GetPointEntity2dFactory().CreatePointEntity2d(solvedPoints.Item(index).Coordinates);
                }
                return space.GetPointEntity2dFactory().CreatePointEntity2d(Helper.UndefinedPoint);
            }
        }
        internal IObjectHolder ProfileLineRuleHolder
        {
            get { return m_lineRuleHolder; }
            set { m_lineRuleHolder = value; }
        }
        /// <summary>
        /// Set the segment definition
        /// </summary>
        /// <param name="lineDefinition">The definition for the segment start and end points</param>
        public void SetSegmentDefinition(SegmentDefinition lineDefinition)
        {
            // Tangency and perpendicular starts are driven by a referenced element, so any stored
            // start position entry is removed to keep one source for the start.
            if (lineDefinition.StartPositionMethod == SegmentDefinitionMethod.TangencyPoint ||
                lineDefinition.StartPositionMethod == SegmentDefinitionMethod.PerpendicularPoint)
            {
                if (this.StartPositionEntry != null)
                    RemoveEntry((uint)EntryTag.StartPosition, this.StartPositionEntry);
                if (this.StartReferencedElement != null)
                    ReplaceReferenceEntity((uint)ReferenceTag.StartElement, this.StartReferencedElement, lineDefinition.StartElement);
                else
                    AddNotMandatoryReferenceEntity((uint)ReferenceTag.StartElement, lineDefinition.StartElement, false);
            }
            else
            {
                // The entry is stored as a shallow copy, so this rule holds its own entry object
                // rather than the definition's instance.
                if (this.StartPositionEntry == null)
                {
                    AddEntry((uint)EntryTag.StartPosition, lineDefinition.StartPositionEntry.ShallowCopy());
                }
                else if (this.StartPositionEntry != lineDefinition.StartPositionEntry)
                {
                    ReplaceEntry((uint)EntryTag.StartPosition, this.StartPositionEntry, lineDefinition.StartPositionEntry.ShallowCopy());
                }
            }
            // The end side follows the same rules as the start: a referenced element for tangency
            // or perpendicular, otherwise a copied position entry.
            if (lineDefinition.EndPositionMethod == SegmentDefinitionMethod.TangencyPoint ||
                lineDefinition.EndPositionMethod == SegmentDefinitionMethod.PerpendicularPoint)
            {
                if (this.EndPositionEntry != null)
                    RemoveEntry((uint)EntryTag.EndPosition, this.EndPositionEntry);
                if (this.EndReferencedElement != null)
                    ReplaceReferenceEntity((uint)ReferenceTag.EndElement, this.EndReferencedElement, lineDefinition.EndElement);
                else
                    AddNotMandatoryReferenceEntity((uint)ReferenceTag.EndElement, lineDefinition.EndElement, false);
            }
            else
            {
                if (this.EndPositionEntry == null)
                {
                    AddEntry((uint)EntryTag.EndPosition, lineDefinition.EndPositionEntry.ShallowCopy());
                }
                else if (this.EndPositionEntry != lineDefinition.EndPositionEntry)
                {
                    ReplaceEntry((uint)EntryTag.EndPosition, this.EndPositionEntry, lineDefinition.EndPositionEntry.ShallowCopy());
                }
            }

            // initialize context
            StartSegmentDefinitionMethod.Value = lineDefinition.StartPositionMethod;
            // The methods are set after the entries and references so that getters reading them
            // see a matching state.
            EndSegmentDefinitionMethod.Value = lineDefinition.EndPositionMethod;
        }
        /// <summary>
        /// Replace the line rule that generates the line upon which this segment is constructed.
        /// </summary>
        /// <param name="lineRule">The new line rule</param>
        public void SetProfileLineRule(ProfileLineRule lineRule)
        {
            // The previous rule must be non-null, since its origin and grade are the references
            // being replaced.
            var prevRule = (ProfileLineRule)ProfileLineRuleHolder.ObjectReference;
            ProfileLineRuleHolder.ObjectReference = lineRule;
            // The origin and grade references are swapped for the new rule's so that changes to
            // the new line drive this segment.
            ReplaceReferenceEntity((uint)ReferenceTag.LineOrigin, prevRule.OriginPointEntity, lineRule.OriginPointEntity);
            ReplaceReferenceEntity((uint)ReferenceTag.LineGrade, prevRule.TargetGrade, lineRule.TargetGrade);
        }
        /// <summary>
        /// Calculate a signed distance for the profile line segment
        /// </summary>
        public double GetSignedDistance()
        {
            // A missing or invalid target gives zero rather than a signed length.
            if (TargetProfileEntity.BaseGeometry == null)
                return 0.0;
            if (TargetProfileEntity.State != State.Valid)
                return 0.0;
            ProfileLine l = TargetProfileEntity.BaseGeometry as ProfileLine;
            // The sign comes from the solution side: Back negates DeltaX, so a back segment with
            // DeltaX 25 returns -25.
            if (this.SolutionSelect.Value != SolutionSelection.Back)
                return l.DeltaX;
            else
                return -l.DeltaX;
        }
        /// <summary>
        /// Split this rule into two child rules, back and ahead, based on the provided split point. The new rules will use the
        /// same line the original rule had specified along with the results of the split point.
        /// </summary>
        /// <param name="splitPointEntry">The split point</param>
        /// <param name="backRule">The lower stationed rule</param>
        /// <param name="aheadRule">The higher stationed rule</param>
        /// <returns>True if changes were made to the rule</returns>
        public bool Split(PointEntry splitPointEntry, out BaseLinearEntity2dRule backRule, out BaseLinearEntity2dRule aheadRule)
        {
            // When the start or end point is missing or undefined, the target geometry's own
            // endpoint is used so that both halves still span the full segment.
            PointEntity2d startPoint = this.StartPointEntity2d;
            PointEntry pe0;
            if (startPoint == null || Helper.IsPointUndefined(startPoint.Coordinates))
                pe0 = PointEntry.CreateInTwoDSpace(this.TargetTwoDSpace, this.TargetLinearEntity.BaseGeometry.StartPoint.Coordinates);
            else
                pe0 = new PointEntry(startPoint, true);
            PointEntity2d endPoint = this.EndPointEntity2d;
            PointEntry pe2;
            if (endPoint == null || Helper.IsPointUndefined(endPoint.Coordinates))
                pe2 = PointEntry.CreateInTwoDSpace(this.TargetTwoDSpace, this.TargetLinearEntity.BaseGeometry.EndPoint.Coordinates);
            else
                pe2 = new PointEntry(endPoint, true);
            // Both halves share the split point entry, so the back half ends and the ahead half
            // starts on the same point.
            SegmentDefinition seg0 = new SegmentDefinition(pe0, splitPointEntry);
            SegmentDefinition seg1 = new SegmentDefinition(splitPointEntry, pe2);

            var template = this.TargetLinearEntity as ProfileEntity;
            // Each half gets its own origin-through-point line, so the halves no longer depend on
            // the original line rule or its grade.
            ProfileLineByOriginThroughPointRule l0 = new ProfileLineByOriginThroughPointRule(base.CivilModel, pe0, splitPointEntry);
            // The current target is passed as a template with false, so each half builds a new
            // element instead of reusing the original.
            ProfileLineSegmentRule segRule0 = new ProfileLineSegmentRule(base.CivilModel, l0, seg0, template, false);
            ProfileLineByOriginThroughPointRule l1 = new ProfileLineByOriginThroughPointRule(base.CivilModel, splitPointEntry, pe2);
            ProfileLineSegmentRule segRule1 = new ProfileLineSegmentRule(base.CivilModel, l1, seg1, template, false);

            backRule = segRule0;
            aheadRule = segRule1;

            return true;
        }
        /// <summary>
        /// Calculate the start point of the segment
        /// </summary>
        /// <returns>The coordinates of the start point</returns>
        private DPoint3d GetStartPoint()
        {
            return this.ProfileLineRule.OriginPointEntity.Coordinates;
        }
        /// <summary>
        /// Calculate the end point of the segment
        /// </summary>
        /// <returns>The coordinates of the end point</returns>
        private DPoint3d GetEndPoint()
        {
            // Unlike EndPointEntity2d, a Distance end falls through to the projection branch here.
            // ConstructTarget switches Distance to Point before calling this.
            if (this.EndSegmentDefinitionMethod.Value == SegmentDefinitionMethod.Point)
            {
                PointEntry pe = this.EndPositionEntry as PointEntry;
                if (pe != null)
                    return pe.Value;
                // A Point end with no point entry is switched to Distance and gives an undefined
                // point, which the caller treats as no line.
                this.m_endLineDefinition.Value = SegmentDefinitionMethod.Distance;
                return Helper.UndefinedPoint;
            }
            double skewAngle = 0.0;
            if (this.EndSegmentDefinitionMethod.Value == SegmentDefinitionMethod.PerpendicularPoint)
                skewAngle = Math.PI / 2.0;
            LinearPointCollection solvedPoints = Helpers.ProjectPointOnExtendedElementWithSkewAngle(this.EndReferencedElement.BaseGeometry,
                this.ProfileLineRule.OriginPointEntity.Coordinates, skewAngle);
            if (solvedPoints == null)
                return new DPoint3d(Helper.UndefinedPoint);
            if (solvedPoints.Count > 0)
            {
                int index = 0;
                int itr = 0;
                foreach (LinearPoint p in solvedPoints)
                {
                    // The match here is made by slope through a probe line, whereas
                    // EndPointEntity2d compares directions.
                    ProfileLine probeLine = new ProfileLine(this.ProfileLineRule.OriginPointEntity.Coordinates, p.Coordinates);
                    if (ComparisonHelpers.SlopesNearEqual(probeLine.Slope, this.ProfileLineRule.TargetGrade.Slope))
                    {
                        index = itr;
                        break;
                    }
                    ++itr;
                }
                return solvedPoints.Item(index).Coordinates;
            }
            return Helper.UndefinedPoint;
        }
        /// <summary>
        /// The logger of this line rule
        /// </summary>
        private ILogger Log
        {
            get
            {
                // The logger is created lazily on first use and cached per instance.
                if (this.m_logger == null)
                    this.m_logger = LoggerManager.CreateLogger(this.GetType().ToString());
                return this.m_logger;
            }
        }
        /// <summary>
        /// Construct the target
        /// </summary>
        /// <param name="closedPlanGeometry">True if the geometry is a planform geometry</param>
        /// <param name="profileSpaceRange">The backmost distance to construct representation geometry</param>
        /// <returns>The constructed target. Null if construction produced nothing.</returns>
        protected override ProfileElement ConstructTarget(bool closedPlanGeometry, double profileSpaceRange)
        {
            // If the profile line rule isn't valid, don't construct
            if (null == this.ProfileLineRule || !this.ProfileLineRule.IsValid)
                return null;

            // construct line
            ProfileLine profileline = null;

            // grab the basic values for construction
            double slope = this.ProfileLineRule.TargetGrade.Slope;
            DPoint3d start = GetStartPoint();

            DistanceEntry ePosEntry = this.EndPositionEntry as DistanceEntry;
            // An origin-and-grade line always has a length set by distance. Any other line uses
            // distance only when the end is a distance entry.
            bool constructByDistance = this.ProfileLineRule is ProfileLineByOriginGradeRule ||
                    (this.EndSegmentDefinitionMethod.Value == SegmentDefinitionMethod.Distance && ePosEntry != null);
            if (constructByDistance)
            {
                double delta;
                if (ePosEntry != null)
                    delta = ePosEntry.Value;
                else
                    delta = EndPointEntity2d.Coordinates.X - StartPointEntity2d.Coordinates.X;
                profileline = new ProfileLine(start, slope, delta);
                // The side follows the sign of delta: a negative delta builds the line backward
                // and marks the solution as Back.
                SolutionSelect.Value = SolutionSelection.Ahead;
                if (delta < 0.0)
                    SolutionSelect.Value = SolutionSelection.Back;
            }
            else
            {
                // Distance is not valid without a distance entry, so the end is treated as a point
                // before it is solved.
                if (this.EndSegmentDefinitionMethod.Value == SegmentDefinitionMethod.Distance)
                    this.m_endLineDefinition.Value = SegmentDefinitionMethod.Point;
                DPoint3d end = GetEndPoint();
                if (!Helper.IsPointUndefined(end))
                {
                    // The line is always built from the lower X to the higher X, and the side
                    // records which way it runs from the origin.
                    if (end.X < start.X)
                    {
                        profileline = new ProfileLine(end, start);
                        SolutionSelect.Value = SolutionSelection.Back;
                    }
                    else
                    {
                        profileline = new ProfileLine(start, end);
                        SolutionSelect.Value = SolutionSelection.Ahead;
                    }
                }
            }

            // Lines of zero length or NaN length count as nothing constructed, so the caller gets
            // null.
            if (profileline != null && profileline.Length == 0)
                profileline = null;

            if (profileline != null && Double.IsNaN(profileline.Length))
                profileline = null;

            return profileline;
        }
        protected override void CheckIntegrity(ModelIntegrityReport report)
        {
            // The missing start and end points are logged as errors (true). Points found in the
            // wrong space are logged with false.
            if (StartPointEntity2d == null)
                report.AddLog(true, this, " : Missing StartPointEntity2d.");
            if (EndPointEntity2d == null)
                report.AddLog(true, this, " : Missing EndPointEntity2d.");
            if (StartPointEntity2d != null && TargetGeometricEntity != null && StartPointEntity2d.GeometricSpace != TargetGeometricEntity.GeometricSpace)
                report.AddLog(false, this, " : Point entity has been added to the wrong space.");
            if (EndPointEntity2d != null && TargetGeometricEntity != null && EndPointEntity2d.GeometricSpace != TargetGeometricEntity.GeometricSpace)
                report.AddLog(false, this, " : Point entity has been added to the wrong space.");
            // Every end method except Point, tangency and perpendicular is expected to keep an end position entry.
            if (EndSegmentDefinitionMethod.Value != SegmentDefinitionMethod.Point &&
                EndSegmentDefinitionMethod.Value != SegmentDefinitionMethod.TangencyPoint &&
                EndSegmentDefinitionMethod.Value != SegmentDefinitionMethod.PerpendicularPoint && EndPositionEntry == null)
                report.AddLog(true, this, " : Missing EndPositionEntry.");
        }
    }
    /// <summary>
    /// Base rule that constructs a profile line with an origin point and a slope
    /// </summary>
    public abstract class ProfileLineRule : BaseGeometricRule
    {
        /// <summary>
        /// The Logger for this class
        /// </summary>
        internal class Logger
        {
            public static ILogger Log
            {
                [System.Diagnostics.DebuggerHiddenAttribute]
                get
                {
                    return s_logger;
                }
            }

            private static ILogger s_logger = Bentley.ECSystem.Logging.LoggerManager.CreateLogger("Geometry.Model.ProfileLineRule");
        }

        internal abstract PointEntity2d OriginPointEntity { get; }

        protected enum ProfileLineRuleTargetTag
        {
            TargetGeometry = 1,
            TargetGrade = 2
        }

        /// <summary>
        /// Construct the profile line for the rule
        /// </summary>
        /// <returns>The constructed line. Null if the construction produced nothing.</returns>
        protected abstract ProfileLine ConstructLine();

        protected internal ProfileLineRule()
        {
        }
        public ProfileLineRule(CivilModel civilModel, SlopeParameter slope)
            : base(civilModel)
        {
            // A new slope parameter is made from the given value, so the rule owns its grade and
            // never shares the caller's parameter.
            AddMandatoryOwnedTargetEntity((uint)ProfileLineRuleTargetTag.TargetGrade, new SlopeParameter(slope.Slope));
        }
        protected ProfileLineRule(CivilModel civilModel)
            : base(civilModel)
        {
            // Without a given slope, the owned grade starts flat at 0.0 until a line is
            // constructed.
            AddMandatoryOwnedTargetEntity((uint)ProfileLineRuleTargetTag.TargetGrade, new SlopeParameter(0.0));
        }
        internal SlopeParameter TargetGrade
        {
            get { return GetTargetEntity<SlopeParameter>((uint)ProfileLineRuleTargetTag.TargetGrade); }
        }
        /// <summary>
        /// Determine if this rule is valid
        /// </summary>
        /// <values>True if this rule is valid, false otherwise</values>
        public bool IsValid
        {
            // Validity builds a new line on each call; for the origin-and-grade rule it is always
            // true.
            get { return ConstructLine() != null; }
        }
        protected override bool VetoTarget(Entity target)
        {
            // do not allow us to set our target origin point
            return target == this.OriginPointEntity;
        }
        protected void SetTargetOriginPoint(PointEntity2d targetOriginPoint)
        {
            SetTargetEntity(targetOriginPoint);
        }
        protected void ConstructTargets()
        {
            EvaluateTarget(null);
        }
        protected override void EvaluateTarget(IObjectTracker objectSpace)
        {
            // With no line, the target and grade keep their previous values; changes are still
            // persisted when a tracker is given.
            ProfileLine line = ConstructLine();
            if (line != null)
            {
                DPoint3d point = line != null ? line.StartPoint.Coordinates : new DPoint3d(0, 0);
                double slope = line != null ? line.Slope : 0;
                if (TargetEntity != null && TargetEntity is PointEntity2d)
                    (TargetEntity as PointEntity2d).Coordinates = point;
                // The grade is rewritten from the built line, so TargetGrade always follows the
                // inputs rather than being an input.
                TargetGrade.Slope = slope;
            }
            if (objectSpace != null)
                objectSpace.PersistChanges(this);
        }
        /// <summary>
        /// Reverse the rule.  This is typically used during alignment reversal.
        /// </summary>
        /// <param name="element">The element being reversed</param>
        public virtual void ReverseRule(object element)
        {
            // Do nothing by default
        }

        public override GeometricEntity TargetGeometricEntity
        {
            get { return null; }
        }

        protected override uint TargetEntityTag
        {
            get { return (uint) ProfileLineRuleTargetTag.TargetGeometry; }
        }
    }

    /// <summary>
    /// Rule that constructs a profile line from an origin point and slope
    /// </summary>
    public class ProfileLineByOriginGradeRule : ProfileLineRule
    {
        private static ILogger m_logger = null;

        /// <summary>
        /// Enumerates the element geometry points used internally
        /// </summary>
        private enum EntryTag
        {
            OriginPoint = 1,
            Grade = 2
        }

        protected ProfileLineByOriginGradeRule()
        {
        }

        internal static ProfileLineByOriginGradeRule Create()
        {
            return new ProfileLineByOriginGradeRule();
        }

        /// <summary>
        /// Create the rule from an origin and slope
        /// </summary>
        /// <param name="civilModel">The Civil model</param>
        /// <param name="originPoint">The origin point of the line</param>
        /// <param name="slope">The slope of the line</param>
        public ProfileLineByOriginGradeRule(CivilModel civilModel, PointEntry originPoint, SlopeEntry slope)
            : base(civilModel, slope.Parameter)
        {
            AddEntry((uint)EntryTag.OriginPoint, originPoint.ShallowCopy());
            AddEntry((uint)EntryTag.Grade, slope.ShallowCopy());
            ConstructTargets();
        }
        /// <summary>
        /// The origin of the line
        /// </summary>
        public PointEntry OriginPoint { get { return (PointEntry)GetEntry((uint)EntryTag.OriginPoint); } }
        /// <summary>
        /// The slope grade of the line
        /// </summary>
        public SlopeEntry Grade { get { return (SlopeEntry)GetEntry((uint)EntryTag.Grade); } }
        internal override PointEntity2d OriginPointEntity { get { return OriginPoint?.PointElement; } }
        /// <summary>
        /// The logger of this line rule
        /// </summary>
        private ILogger Log
        {
            get
            {
                if (m_logger == null)
                    m_logger = LoggerManager.CreateLogger(this.GetType().ToString());
                return m_logger;
            }
        }
        /// <summary>
        /// Construct the profile line for the rule
        /// </summary>
        /// <returns>The constructed line. Null if the construction produced nothing.</returns>
        protected override ProfileLine ConstructLine()
        {
            // The length is arbitrary. It only needs to be nonzero so that the line has a
            // direction and a slope.
            return new ProfileLine(OriginPoint.PointElement.Coordinates, Grade.Value, 10000.0);     // pick a large delta distance
        }
        public override void ReverseRule(object element)
        {
            // The station is mirrored about the alignment length and the grade is negated, so the
            // same line runs the other way. For example, length 1000 and X 200 give X 800.
            double alignmentLength = (OriginPointEntity.GeometricSpace as SectionSpace).LinearDefinition.BaseGeometry.Length;
            DPoint3d pt = OriginPoint.PointElement.Coordinates;
            OriginPoint.PointElement.Coordinates = new DPoint3d(alignmentLength - pt.X, pt.Y);
            Grade.Value = -Grade.Value;
            base.ReverseRule(element);
        }

        protected override void CheckIntegrity(ModelIntegrityReport report)
        {
            // Nothing to check
        }
    }

    /// <summary>
    /// Rule that constructs a profile line from its origin point and a through point
    /// </summary>
    public class ProfileLineByOriginThroughPointRule : ProfileLineRule
    {
        private static ILogger m_logger = null;

        /// <summary>
        /// Enumerates the element geometry points used internally
        /// </summary>
        private enum EntryTag
        {
            OriginPoint = 1,
            ThroughPoint = 2
        }

        protected ProfileLineByOriginThroughPointRule()
        {
        }

        internal static ProfileLineByOriginThroughPointRule Create()
        {
            return new ProfileLineByOriginThroughPointRule();
        }

        /// <summary>
        /// Create the rule from the origin and a through point of the line
        /// </summary>
        /// <param name="civilModel">The civil model the rule belongs to</param>
        /// <param name="originPoint">The defining origin</param>
        /// <param name="throughPoint">the defining through point</param>
        public ProfileLineByOriginThroughPointRule(CivilModel civilModel, PointEntry originPoint, PointEntry throughPoint)
            : base(civilModel)
        {
            AddEntry((uint)EntryTag.OriginPoint, originPoint.ShallowCopy());
            AddEntry((uint)EntryTag.ThroughPoint, throughPoint.ShallowCopy());
            ConstructTargets();
        }
        /// <summary>
        /// The origin point of this rule
        /// </summary>
        public PointEntry OriginPoint { get { return (PointEntry)GetEntry((uint)EntryTag.OriginPoint); } }
        /// <summary>
        /// The through point of this rule
        /// </summary>
        public PointEntry ThroughPoint { get { return (PointEntry)GetEntry((uint)EntryTag.ThroughPoint); } }
        internal override PointEntity2d OriginPointEntity { get { return OriginPoint?.PointElement; } }
        /// <summary>
        /// The logger of this line rule
        /// </summary>
        private ILogger Log
        {
            get
            {
                if (m_logger == null)
                    m_logger = LoggerManager.CreateLogger(this.GetType().ToString());
                return m_logger;
            }
        }
        /// <summary>
        /// Construct the profile line from start and through points
        /// </summary>
        /// <returns>The constructed line. Null if the construction produced nothing.</returns>
        protected override ProfileLine ConstructLine()
        {
            Log.debug("Start ConstructLine.");
            if (Helper.IsPointUndefined(OriginPoint.PointElement.Coordinates) || Helper.IsPointUndefined(ThroughPoint.PointElement.Coordinates))
                return null;
            return new ProfileLine(OriginPoint.PointElement.Coordinates, ThroughPoint.PointElement.Coordinates);
        }
        public override void ReverseRule(object element)
        {
            double alignmentLength = (OriginPointEntity.GeometricSpace as SectionSpace).LinearDefinition.BaseGeometry.Length;
            // Constrained points are positioned by other rules, so only free points are mirrored
            // here.
            if(!OriginPoint.PointElement.IsConstrained)
            {
                DPoint3d ptOrigin = OriginPoint.PointElement.Coordinates;
                OriginPoint.PointElement.Coordinates = new DPoint3d(alignmentLength - ptOrigin.X, ptOrigin.Y);
            }
            if (!ThroughPoint.PointElement.IsConstrained)
            {
                DPoint3d ptThrough = ThroughPoint.PointElement.Coordinates;
                ThroughPoint.PointElement.Coordinates = new DPoint3d(alignmentLength - ptThrough.X, ptThrough.Y);
            }
            base.ReverseRule(element);
        }

        protected override void CheckIntegrity(ModelIntegrityReport report)
        {
            // Nothing to check
        }
    }
}
