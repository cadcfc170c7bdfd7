/*
 * Defines a horizontal line segment whose start sits on the origin of a held LineRule and whose
 * direction follows that rule's TargetDirection. The ends come from a SegmentDefinition. A Point
 * or Distance end keeps a position entry, while a TangencyPoint or PerpendicularPoint end
 * references another linear element onto which the origin is projected. ConstructTarget turns the
 * line rule plus these ends into a Line, preferring a signed distance and otherwise an end point,
 * and returns null when the line rule is invalid or the result is degenerate. Split yields two new
 * through-point segments meeting at a given point.
 */
using System.Collections.Generic;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Geometry;
using Bentley.GeometryNET;
using Bentley.Logging;
using Bentley.ECSystem.Logging;
using Helper = Bentley.RalmeNo.Geometry.Helper;
using BCUtil = Bentley.Cif.LinearGeometry.BCUtil;

namespace Bentley.RalmeNo.GeometryModel
{
    public class LineSegmentRule : BaseStartAndEndLinElemRefHorizontalRule
    {
        /// <summary>
        /// Unlike the line rule classes, this logger field is per instance; Log creates it on first
        /// use.
        /// </summary>
        private ILogger m_logger;
        internal enum EntryTag
        {
            StartPosition = 1,
            EndPosition = 2
        }
        private enum ReferenceTag
        {
            LineOrigin = 1,
            LineDirection = 2,
            StartElement = 3,
            EndElement = 4
        }
        /// <summary>
        /// Holds the LineRule this segment is built on; the LineRule property reads it back with an
        /// as cast, giving null for any other object.
        /// </summary>
        private IObjectHolder m_lineRuleHolder = new ObjectHolder();
        /// <summary>
        /// The start method defaults to Point and the end method to Distance until
        /// SetSegmentDefinition overwrites both.
        /// </summary>
        private OptionEntry<SegmentDefinitionMethod> m_startLineDefinition = new OptionEntry<SegmentDefinitionMethod>(SegmentDefinitionMethod.Point);
        private OptionEntry<SegmentDefinitionMethod> m_endLineDefinition = new OptionEntry<SegmentDefinitionMethod>(SegmentDefinitionMethod.Distance);

        protected LineSegmentRule() : base() { }

        internal static LineSegmentRule Create()
        {
            return new LineSegmentRule();
        }

        public LineSegmentRule(Model.CivilModel civilModel, LineRule lineRule, SegmentDefinition segDefinition,
            ILinearEntity2dFactory factory)
            : base(civilModel)
        {
            // The line rule is stored before the references below because both referenced entities
            // come from it, and ConstructTarget later reads it.
            LineRuleHolder.ObjectReference = lineRule;

            AddMandatoryReferenceEntity((uint)ReferenceTag.LineOrigin, lineRule.OriginPointEntity);
            AddMandatoryReferenceEntity((uint)ReferenceTag.LineDirection, lineRule.TargetDirection);

            // Entries and method options must be in place before geometry is created, since
            // ConstructTarget reads the end method and position entries.
            SetSegmentDefinition(segDefinition);
            CreateGeometry(factory, false);
        }

        public LineSegmentRule(Model.CivilModel civilModel, LineRule lineRule, SegmentDefinition segDefinition,
            LinearEntity2d template, bool isReplaceTemplateElement)
            : base(civilModel)
        {
            LineRuleHolder.ObjectReference = lineRule;

            AddMandatoryReferenceEntity((uint)ReferenceTag.LineOrigin, lineRule.OriginPointEntity);
            AddMandatoryReferenceEntity((uint)ReferenceTag.LineDirection, lineRule.TargetDirection);

            SetSegmentDefinition(segDefinition);
            // With isReplaceTemplateElement the template itself becomes the target and is updated
            // in place; otherwise new geometry is created from the template.
            if(isReplaceTemplateElement)
            {
                SetTargetEntity(template);
                UpdateGeometry();
            }
            else
            {
                CreateGeometry(template, false);
            }
        }

        public LineRule LineRule
        {
            get
            {
                return LineRuleHolder.ObjectReference as LineRule;
            }
        }

        /// <summary>
        /// Exposes the held line rule to the base class as its embedded rule.
        /// </summary>
        public override BaseGeometricRule EmbeddedRule
        {
            get
            {
                return LineRule;
            }
        }

        public OptionEntry<SegmentDefinitionMethod> StartSegmentDefinitionMethod
        {
            get { return m_startLineDefinition; }
            set { m_startLineDefinition = value; }
        }

        public OptionEntry<SegmentDefinitionMethod> EndSegmentDefinitionMethod
        {
            get { return m_endLineDefinition; }
            set { m_endLineDefinition = value; }
        }

        public Entry StartPositionEntry
        {
            get
            {
                return GetEntry((uint)EntryTag.StartPosition);
            }
        }

        public Entry EndPositionEntry
        {
            get
            {
                return GetEntry((uint)EntryTag.EndPosition);
            }
        }

        public PointEntity2d StartPointEntity2d
        {
            get
            {
                // The segment start is the line rule's own origin entity, returned by reference.
                return LineRule.OriginPointEntity;
            }
        }

        public PointEntity2d EndPointEntity2d
        {
            get
            {
                TwoDSpace twoDSpace = TargetTwoDSpace;

                PointEntry pointEntry;
                // Point and Distance ends return the stored point entry's element; an entry of
                // another type switches the end method to Distance as a side effect of this read
                // and returns a new undefined point.
                switch (EndSegmentDefinitionMethod.Value)
                {
                    case SegmentDefinitionMethod.Point:
                    case SegmentDefinitionMethod.Distance:
                        pointEntry = EndPositionEntry as PointEntry;
                        if (pointEntry != null)
                        {
                            return pointEntry.PointElement;
                        }
                        else
                        {
                            m_endLineDefinition.Value = SegmentDefinitionMethod.Distance;
                            return twoDSpace.GetPointEntity2dFactory().CreatePointEntity2d(Helper.UndefinedPoint);
                        }

                    default:
                        {
                            // PerpendicularPoint projects the line origin onto the extended end
                            // element with skew angle BCMath.Angle_Half_PI; TangencyPoint and any
                            // other method use 0.
                            double skewAngle = 0.0;
                            if (EndSegmentDefinitionMethod.Value == SegmentDefinitionMethod.PerpendicularPoint)
                            {
                                skewAngle = BCMath.Angle_Half_PI;
                            }

                            LinearPointCollection intersectionPointSet = Helpers.ProjectPointOnExtendedElementWithSkewAngle(EndReferencedElement.BaseGeometry, this.LineRule.OriginPointEntity.Coordinates, skewAngle);
                            if (intersectionPointSet == null)
                            {
                                return twoDSpace.GetPointEntity2dFactory().CreatePointEntity2d(Helper.UndefinedPoint);
                            }

                            if (intersectionPointSet.Count > 0)
                            {
                                // Picks the first intersection whose direction from the origin
                                // matches the normalized TargetDirection; if none matches the
                                // index stays 0. Example: intersections at directions 3.1 and 0.2
                                // with a target direction of 0.2 stop at count 1, so the second
                                // point is returned.
                                int nearInerdex = 0;
                                int count = 0;
                                foreach (LinearPoint intersectionPoint in intersectionPointSet)
                                {
                                    double angle = BCMath.Direction2d(this.LineRule.OriginPointEntity.Coordinates.X,
                                        this.LineRule.OriginPointEntity.Coordinates.Y,
                                        intersectionPoint.Coordinates.X,
                                        intersectionPoint.Coordinates.Y);

                                    angle = BCMath.NormalizeAngle(angle);
                                    if (ComparisonHelpers.DirectionNearEqual(BCMath.NormalizeAngle(this.LineRule.TargetDirection.Direction), angle))
                                    {
                                        nearInerdex = count;
                                        break;
                                    }
                                    else
                                    {
                                        count++;
                                    }
                                }

                                return twoDSpace.GetPointEntity2dFactory().CreatePointEntity2d(intersectionPointSet.Item(nearInerdex).Coordinates);
                            }

                            // An empty intersection set also yields an undefined point rather than
                            // null.
                            return twoDSpace.GetPointEntity2dFactory().CreatePointEntity2d(Helper.UndefinedPoint);
                        }
                }
            }
        }

        internal IObjectHolder LineRuleHolder
        {
            get
            {
                return m_lineRuleHolder;
            }
            set
            {
                m_lineRuleHolder = value;
            }
        }

        /// <summary>
        /// Each end is handled on its own. TangencyPoint and PerpendicularPoint drop any position
        /// entry and reference the definition's element, replacing one already referenced. Point
        /// and Distance add a shallow copy of the definition's entry, or replace the stored entry
        /// when it is a different object.
        /// </summary>
        public void SetSegmentDefinition(SegmentDefinition lineDefinition)
        {
            #region segment start position

            if (lineDefinition.StartPositionMethod == SegmentDefinitionMethod.TangencyPoint ||
                lineDefinition.StartPositionMethod == SegmentDefinitionMethod.PerpendicularPoint)
            {
                // set method == TangencyPoint || PerpendicularPoint
                if (StartPositionEntry != null)
                {
                    RemoveEntry((uint)EntryTag.StartPosition, StartPositionEntry);
                }

                if (StartReferencedElement != null)
                {
                    ReplaceReferenceEntity((uint)ReferenceTag.StartElement, StartReferencedElement, lineDefinition.StartElement);
                }
                else
                {
                    AddNotMandatoryReferenceEntity((uint)ReferenceTag.StartElement, lineDefinition.StartElement);
                }
            }
            else
            {
                // set method == Point || Distance
                if (StartPositionEntry == null)
                {
                    AddEntry((uint)EntryTag.StartPosition, lineDefinition.StartPositionEntry.ShallowCopy());
                }
                else if (StartPositionEntry != lineDefinition.StartPositionEntry)
                {
                    ReplaceEntry((uint)EntryTag.StartPosition, StartPositionEntry, lineDefinition.StartPositionEntry.ShallowCopy());
                }
            }

            #endregion

            #region segment end position

            if (lineDefinition.EndPositionMethod == SegmentDefinitionMethod.TangencyPoint ||
                lineDefinition.EndPositionMethod == SegmentDefinitionMethod.PerpendicularPoint)
            {
                // set method == TangencyPoint || PerpendicularPoint
                if (EndPositionEntry != null)
                {
                    RemoveEntry((uint)EntryTag.EndPosition, EndPositionEntry);
                }

                if (EndReferencedElement != null)
                {
                    ReplaceReferenceEntity((uint)ReferenceTag.EndElement, EndReferencedElement, lineDefinition.EndElement);
                }
                else
                {
                    AddNotMandatoryReferenceEntity((uint)ReferenceTag.EndElement, lineDefinition.EndElement);
                }
            }
            else
            {
                // set method == Point || Distance
                if (EndPositionEntry == null)
                {
                    AddEntry((uint)EntryTag.EndPosition, lineDefinition.EndPositionEntry.ShallowCopy());
                }
                else if (EndPositionEntry != lineDefinition.EndPositionEntry)
                {
                    ReplaceEntry((uint)EntryTag.EndPosition, EndPositionEntry, lineDefinition.EndPositionEntry.ShallowCopy());
                }
            }

            #endregion

            // Method options are set last, after entries and references reflect the new
            // definition.
            StartSegmentDefinitionMethod.Value = lineDefinition.StartPositionMethod;
            EndSegmentDefinitionMethod.Value = lineDefinition.EndPositionMethod;
        }

        public void SetLineRule(LineRule lineRule)
        {
            // Requires a line rule already held: the previous rule's origin and direction are the
            // entities swapped out of the two references.
            LineRule prevLineRule = (LineRule)LineRuleHolder.ObjectReference;
            LineRuleHolder.ObjectReference = lineRule;

            ReplaceReferenceEntity((uint)ReferenceTag.LineOrigin, prevLineRule.OriginPointEntity, lineRule.OriginPointEntity);
            ReplaceReferenceEntity((uint)ReferenceTag.LineDirection, prevLineRule.TargetDirection, lineRule.TargetDirection);
        }

        /// <summary>
        /// Returns the segment length signed against the line rule's direction, or 0.0 when there
        /// is no base geometry or the target is not in the Valid state.
        /// </summary>
        public double GetSignedDistance()
        {
            if (null == TargetLinearEntity.BaseGeometry)
            {
                return 0.0;
            }

            if (TargetLinearEntity.State != State.Valid)
            {
                return 0.0;
            }

            double ratio = 1.0;
            double targetDirection = LineRule.TargetDirection.Direction;
            Line baseLine = TargetLinearEntity.BaseGeometry as Line;
            // The sign turns negative when BCUtil.EqualDouble rejects the built line's direction
            // against TargetDirection with Angle_Half_PI as third argument, so a segment 25 long
            // judged opposite to the line returns -25.
            if (!BCUtil.EqualDouble(baseLine.Direction, targetDirection, BCMath.Angle_Half_PI))
            {
                ratio = -1.0;
            }

            return baseLine.Length * ratio;
        }

        public bool Split(PointEntry splitPointEntry, out BaseLinearEntity2dRule backRule, out BaseLinearEntity2dRule aheadRule)
        {
            // Start and end come from the segment's own point entities, falling back to the
            // current geometry's start or end coordinates when those are null or undefined;
            // reading EndPointEntity2d may change the end method.
            PointEntity2d startPointEntry = StartPointEntity2d;
            PointEntry startPoint;
            if ((null == startPointEntry) || Helper.IsPointUndefined(startPointEntry.Coordinates))
            {
                startPoint = PointEntry.CreateInTwoDSpace(TargetTwoDSpace, TargetLinearEntity.BaseGeometry.StartPoint.Coordinates);
            }
            else
            {
                startPoint = new PointEntry(startPointEntry, false);
            }

            PointEntity2d endPointEntry = EndPointEntity2d;
            PointEntry endPoint;
            if ((null == endPointEntry) || Helper.IsPointUndefined(endPointEntry.Coordinates))
            {
                endPoint = PointEntry.CreateInTwoDSpace(TargetTwoDSpace, TargetLinearEntity.BaseGeometry.EndPoint.Coordinates);
            }
            else
            {
                endPoint = new PointEntry(endPointEntry, false);
            }

            // Both halves are through-point line rules sharing splitPointEntry, each built with
            // the current target as template without replacing it; the method always returns true.
            SegmentDefinition definition1 = new SegmentDefinition(startPoint, splitPointEntry);
            SegmentDefinition definition2 = new SegmentDefinition(splitPointEntry, endPoint);
            LinearEntity2d linearEntity2d = TargetLinearEntity;

            LineByOriginThroughPointRule lineRule1 = new LineByOriginThroughPointRule(CivilModel, startPoint, splitPointEntry);
            LineSegmentRule lineSegmentRule1 = new LineSegmentRule(CivilModel, lineRule1, definition1, linearEntity2d, false);

            LineByOriginThroughPointRule lineRule2 = new LineByOriginThroughPointRule(CivilModel, splitPointEntry, endPoint);
            LineSegmentRule lineSegmentRule2 = new LineSegmentRule(CivilModel, lineRule2, definition2, linearEntity2d, false);

            backRule = lineSegmentRule1;
            aheadRule = lineSegmentRule2;

            return true;
        }

        /// <summary>
        /// The start point is always the line rule's origin coordinates.
        /// </summary>
        private DPoint3d GetStartPoint()
        {
            Log.debug("    Start point: [{0}]", this.LineRule.OriginPointEntity.DebugID);
            return this.LineRule.OriginPointEntity.Coordinates;
        }
        private DPoint3d GetEndPoint()
        {
            // Only the Point method reads the position entry; an entry of another type flips the
            // end method to Distance and yields the undefined point.
            if (this.EndSegmentDefinitionMethod.Value == SegmentDefinitionMethod.Point)
            {
                PointEntry pointEntry = this.EndPositionEntry as PointEntry;
                if (pointEntry != null)
                {
                    Log.debug("    End point: [{0}] (From PointEntry)", pointEntry.PointElement.DebugID);
                    return pointEntry.Value;
                }
                else
                {
                    this.m_endLineDefinition.Value = SegmentDefinitionMethod.Distance;
                    return Helper.UndefinedPoint;
                }
            }
            else
            {
                // Every other method projects the origin onto the extended end element and selects
                // as EndPointEntity2d does: the first intersection lying along TargetDirection,
                // else the first one found.
                double skewAngle = 0.0;
                if (this.EndSegmentDefinitionMethod.Value == SegmentDefinitionMethod.PerpendicularPoint)
                {
                    skewAngle = BCMath.Angle_Half_PI;
                }
                LinearPointCollection intersectionPointSet = Helpers.ProjectPointOnExtendedElementWithSkewAngle(this.EndReferencedElement.BaseGeometry, this.LineRule.OriginPointEntity.Coordinates, skewAngle);
                if (intersectionPointSet == null)
                {
                    return Helper.UndefinedPoint;
                }
                else if (intersectionPointSet.Count > 0)
                {
                    int nearInerdex = 0;
                    int count = 0;
                    foreach (LinearPoint intersectionPoint in intersectionPointSet)
                    {
                        double angle = BCMath.Direction2d(this.LineRule.OriginPointEntity.Coordinates.X, this.LineRule.OriginPointEntity.Coordinates.Y, intersectionPoint.Coordinates.X, intersectionPoint.Coordinates.Y);
                        angle = BCMath.NormalizeAngle(angle);
                        if (ComparisonHelpers.DirectionNearEqual(BCMath.NormalizeAngle(this.LineRule.TargetDirection.Direction), angle))
                        {
                            nearInerdex = count;
                            break;
                        }
                        else
                        {
                            count++;
                        }
                    }
                    return intersectionPointSet.Item(nearInerdex).Coordinates;
                }
                else
                {
                    return Helper.UndefinedPoint;
                }
            }
        }

        private ILogger Log
        {
            get
            {
                if (this.m_logger == null)
                {
                    m_logger = LoggerManager.CreateLogger(GetType().ToString());
                }
                return this.m_logger;
            }
        }

        /// <summary>
        /// Reading EndPointEntity2d here can switch the end method to Distance, just as its getter
        /// does elsewhere.
        /// </summary>
        protected override void CheckIntegrity(ModelIntegrityReport report)
        {
            if (null == StartPointEntity2d)
            {
                report.AddLog(true, this, " : Missing StartPointEntity2d.");
            }

            if (null == EndPointEntity2d)
            {
                report.AddLog(true, this, " : Missing EndPointEntity2d.");
            }
        }

        private IEnumerable<GeometricEntity> GetBaseReferencedGeometricEntities()
        {
            return base.GetReferencedGeometricEntities();
        }

        /// <summary>
        /// Yields the line rule's referenced entities that are geometric entities first, then the
        /// base class's; the private helper lets this iterator reach the base implementation.
        /// </summary>
        protected override IEnumerable<GeometricEntity> GetReferencedGeometricEntities()
        {
            foreach (Entity entity in LineRule.ReferencedEntities)
            {
                GeometricEntity geom = entity as GeometricEntity;
                if (null != geom)
                {
                    yield return geom;
                }
            }

            foreach (GeometricEntity geom in GetBaseReferencedGeometricEntities())
            {
                yield return geom;
            }
        }

        protected override LinearElement ConstructTarget()
        {
            // An invalid line rule, for example a through-point rule with an undefined point,
            // gives no target.
            if (false == LineRule.IsValid)
            {
                return null;
            }

            Line resultLine = null;

            // Construct line : to compute
            double direction = LineRule.TargetDirection.Direction;
            DPoint3d startPoint = GetStartPoint();

            SignedDistanceEntry endDist = EndPositionEntry as SignedDistanceEntry;
            SignedDistanceEntry startDist = StartPositionEntry as SignedDistanceEntry;
            // A signed end distance wins and goes to Line.Create2; otherwise a signed start
            // distance goes to Line.Create3; otherwise an end point is computed. Example: end
            // method Distance with a SignedDistanceEntry of 40 gives Line.Create2(origin,
            // direction, 40).
            if (this.EndSegmentDefinitionMethod.Value == SegmentDefinitionMethod.Distance && endDist != null)
            {
                resultLine = Line.Create2(startPoint, direction, endDist.Value);
            }
            else if (startDist != null)
            {
                resultLine = Line.Create3(startPoint, direction, startDist.Value);
            }
            else
            {
                // A Distance end without a distance entry is switched to Point, so GetEndPoint
                // reads the position entry instead of projecting onto a referenced element.
                if (this.EndSegmentDefinitionMethod.Value == SegmentDefinitionMethod.Distance)
                {
                    this.m_endLineDefinition.Value = SegmentDefinitionMethod.Point;
                }

                DPoint3d endPoint = GetEndPoint();
                // An undefined end point, from a missing point entry or no intersection, leaves
                // the result null.
                if (!Helper.IsPointUndefined(endPoint))
                {
                    resultLine = Line.Create8(startPoint, endPoint, ComparisonHelpers.POINT_TOLERANCE);
                }
            }

            // Construct line : Set original line
            //   withdraw if it is too short.
            if (resultLine != null)
            {
                // A line whose start and end are near equal under
                // ComparisonHelpers.PointsNearEqual is discarded, so zero-length segments yield no
                // target.
                if ((ComparisonHelpers.PointsNearEqual(resultLine.StartPoint.Coordinates, resultLine.EndPoint.Coordinates)))
                {
                    resultLine = null;
                }
            }

            return resultLine;
        }

        public override IEnumerable<ConstrainedPointEntity2d> GetConstrainedPoints()
        {
            // Constrained points are those of the held line rule.
            return LineRule.GetConstrainedPoints();
        }
    }
}
