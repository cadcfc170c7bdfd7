/*
 * Places a 2D point entity on a reference linear element according to a snap mode (key point,
 * first/origin, last, bisector, centre, mid point or nearest), and recomputes that position
 * whenever the rule is evaluated. The public constructor stores the user's click, registers the
 * reference (optionally tagging the clicked segment) and builds the geometry; ConstructTarget then
 * hands off to ConstructTargetPositionType, which dispatches per mode. Geometry is fetched through
 * GetReferenceGeometry (whole element or tagged part) and
 * GetSegmentAndUpdateNoOfSegmentsAndSegmentIndex (one segment of it). The first construction
 * derives segment index, key point index and near point ratio from the user point, then sets
 * m_userPointFixed so later evaluations reuse those stored values. Reverse mirrors those values so
 * the point stays put when the reference direction flips.
 */
using System;
using System.Collections.Generic;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using Bentley.GeometryNET;
using Bentley.RalmeNo.Geometry;
using Bentley.Logging;
using Bentley.RalmeNo.Objects.RuleManagement;
using Bentley.Geometry.CentroidCalculations;

namespace Bentley.RalmeNo.GeometryModel
    {
    /// <summary>
    /// Rule class that places a point on a LinearElement.
    /// </summary>
    public class Pnt2dToLinElemPositionRule : BasePointEntity2dRule, ISnapMode
        {
        #region private members
        // A logger is required in the RuleScheduler attribute.
        private Bentley.Logging.ILogger m_logger = null;

        /// <summary>
        /// Keys for the rule's reference slots; each member is cast to uint when adding, removing
        /// or reading a reference entity.
        /// </summary>
        private enum ReferenceTag
            {
            ReferencedLinearElement,
            }

        /// <summary>
        /// Starts at None, which ConstructTarget rejects with an exception, so a real mode must be
        /// assigned before the target is built.
        /// </summary>
        private OptionEntry<SnapPositionType> m_positionType = new OptionEntry<SnapPositionType>(SnapPositionType.None);
        // As input should contain segment index in original linear element.
        private int m_segmentIndex;
        /// <summary>
        /// Segment count of the split reference geometry at the last evaluation;
        /// GetSegmentAndUpdateNoOfSegmentsAndSegmentIndex compares it with the current count to
        /// detect changed geometry.
        /// </summary>
        private int m_noOfSegmentsInGeometry = 1;
        /// <summary>
        /// Null means no segment memorizing; an empty-string tag also counts as absent wherever the
        /// code checks it.
        /// </summary>
        private GeometryTag m_segmentTag;
        /// <summary>
        /// Filled as an out value by LinearEntity2d.GetGeometry and copied into SegmentIndex when
        /// the split geometry has a single segment.
        /// </summary>
        private int m_indexOfTaggedSegment;
        /// <summary>
        /// Segment count reported by the tagged lookup, compared with NoOfSegmentsInGeometry to
        /// decide whether the tagged geometry is still used.
        /// </summary>
        private int m_noOfSegmentsInTaggedGeometry = 1;
        /// <summary>
        /// Set by GetReferenceGeometry when a non-empty tag resolves to geometry, and cleared when
        /// the tagged geometry is dropped for the base geometry.
        /// </summary>
        private bool m_segmentTagFound;
        /// <summary>
        /// Number of intervals a segment is stroked into for key point snapping; a full circle uses
        /// four times this value.
        /// </summary>
        private int m_keyPointDivisor = 1;
        /// <summary>
        /// Position among the distinct stroked key points, counted from the start of the segment;
        /// equal to the divisor it marks the segment end.
        /// </summary>
        private int m_keyPointIndex;
        /// <summary>
        /// Raw click position, later overwritten by each constructed target so tag lookups and
        /// segment searches use the snapped point.
        /// </summary>
        private DPoint3d m_userPoint = new DPoint3d(0, 0, 0);
        /// <summary>
        /// Fraction of the reference length where a Nearest snap lies, e.g. 0.25 on a 120 long
        /// element is 30 along.
        /// </summary>
        private double m_nearPointRatio;
        /// <summary>
        /// False only until the first target is built; while false, indices and ratios are derived
        /// from UserPoint, afterwards the stored values are reused.
        /// </summary>
        private bool m_userPointFixed;
        /// <summary>
        /// When set, UserPoint is derived from this distance/offset pair on the reference plan
        /// geometry instead of the stored coordinates.
        /// </summary>
        private LinearPoint m_tmpLinearUserPoint;

        #endregion

        #region Constructors

        /// <summary>
        /// Default constructor.
        /// </summary>
        protected Pnt2dToLinElemPositionRule() : base()
            {
            }

        /// <summary>
        /// Parameterless factory for internal callers; the result has no reference or user point
        /// until these are assigned.
        /// </summary>
        internal static Pnt2dToLinElemPositionRule Create()
            {
            // Goes through the protected constructor, so no UpdateGeometry runs here.
            return new Pnt2dToLinElemPositionRule();
            }

        /// <summary>
        /// Constructor.
        /// </summary>
        /// <param name="civilModel">The civil model to which the target be added.</param>
        /// <param name="referenceLinElem">The linear element to snap to.</param>
        /// <param name="userPoint">The user defined point.</param>
        /// <param name="positionType">The position type PositionKeyPoint, First, Last or Center.</param>
        /// <param name="keyPointDivisor">The number of segments to divide the linear element (used when PositionKeyPoint is specified).</param>
        /// <param name="target">The target for this rule.</param>
        /// <param name="holdTarget">True if the rule should hold the point location and just snap to the linear element.</param>
        /// <param name="memorizeSegment">True to maintain update to segment when parent linear element is updated.</param>
        public Pnt2dToLinElemPositionRule(CivilModel civilModel, LinearEntity referenceLinElem, DPoint3d userPoint, OptionEntry<SnapPositionType> positionType, int keyPointDivisor, PointEntity2d target, bool holdTarget, bool memorizeSegment)
            : base(civilModel, target, holdTarget)
            {
            // Keeping the point unfixed makes the first construction derive the segment and key
            // point from the click.
            m_userPointFixed = false;
            m_positionType = positionType;
            m_userPoint = userPoint;
            m_keyPointDivisor = keyPointDivisor;
            // The user point is stored first because AddReference computes the segment tag from
            // it.
            this.AddReference(referenceLinElem, memorizeSegment);

            // Builds the target immediately so the new rule starts with a computed position.
            UpdateGeometry();
            }
        #endregion

        #region public_properties
        /// <summary>
        /// Get/Set the SnapMode Type.
        /// </summary>
        public OptionEntry<SnapPositionType> PositionTypeOption
            {
            // Returns the live option object, so changes to its Value are seen by the rule.
            get { return m_positionType; }

            set { m_positionType = value; }
            }

        /// <summary>
        /// KeyPointIndex  is relative to linear element the snap happens to,
        /// so during the reverse of reference element need to reverse the SegmentIndex.
        /// </summary>
        internal int SegmentIndex
            {
            get
                {
                // Maps the -1 sentinel to the last segment of the current geometry.
                return GetSegmentIndex();
                }
            set
                {
                // The last segment is stored as -1 so it keeps tracking the end if the segment
                // count changes; e.g. with 4 segments a value of 3 is stored as -1 and later reads
                // as 5 when the geometry has 6 segments. With a single segment this applies only
                // when the key point sits at the segment end.
                if ((m_noOfSegmentsInGeometry > 1 || m_keyPointDivisor == m_keyPointIndex) && value == m_noOfSegmentsInGeometry - 1)
                    {
                    m_segmentIndex = -1;
                    }
                else
                    {
                    m_segmentIndex = value;
                    }
                }
            }

        /// <summary>
        /// Example: stored -1 with 3 segments returns 2; any other stored value is returned as is.
        /// </summary>
        private int GetSegmentIndex()
            {
            if (m_segmentIndex == -1)
                {
                return m_noOfSegmentsInGeometry - 1;
                }
            else
                {
                return m_segmentIndex;
                }
            }
        /// <summary>
        /// Returns the raw stored value, including the -1 end sentinel, unlike SegmentIndex.
        /// </summary>
        internal int GetSegmentIndexForBinder()
            {
            return m_segmentIndex;
            }
        internal GeometryTag SegmentTag
            {
            get { return m_segmentTag; }
            set { m_segmentTag = value; }
            }
        
        internal int KeyPointIndex
            {
            get { return m_keyPointIndex; }
            set { m_keyPointIndex = value; }
            }

        /// <summary>
        /// UserPoint is raw coordinates of user click. The point is snapped to reference element.
        /// During/after reading will be updated with snapped coordinates to make sure that
        /// the point will actually be at segment for UserPointFixed to be properly calculated/evaluated
        /// List of conditions for updating UserPoint are:
        /// if KeyPoint value changed and we are stroking reference linear element
        /// when switching SnapMode to Center point. We could set SnapMode but PositionRule does not know proper point coordinates to snap to.
        /// if ForceUpdateGeometry or UpdateGeometry is called.
        /// </summary>
        public DPoint3d UserPoint
            {
            get
                {
                // With a temporary linear point set, the coordinates are recomputed from its
                // distance along and offset on the current plan geometry and cached into
                // m_userPoint, so the getter follows changes to the reference.
                if (m_tmpLinearUserPoint != null && ReferenceLinearElement != null && ReferenceLinearElement.PlanGeometry != null)
                    m_userPoint = ReferenceLinearElement.PlanGeometry.GetPointAtDistanceOffset(m_tmpLinearUserPoint.DistanceAlong, m_tmpLinearUserPoint.Offset).Coordinates;
                return m_userPoint;
                }
            // Called by ConstructTargetPositionType with each computed target, so the snapped
            // location becomes the new user point.
            internal set
                {
                m_userPoint = value;
                }
            }
        /// <summary>
        /// Get/Set if current user point is fixed. For now always true after initial Evaluation.
        /// There could be how to reset UserPoint if elements associated with rule are moved?
        /// </summary>
        public bool UserPointFixed
            {
            // The getter reports true whatever the field holds; code in this class reads
            // m_userPointFixed directly instead.
            get { return true; }
            internal set { m_userPointFixed = value; }
            }

        /// <summary>
        /// KeyPointDivisor value can be changed during reverse
        /// so we need to reverse KeyPointIndex.
        /// </summary>
        public int KeyPointDivisor
            {
            get { return m_keyPointDivisor; }
            set { m_keyPointDivisor = value; }
            }

        /// <summary>
        /// Gets/Sets the total number of segments in the original geometry 
        /// </summary> 
        internal int NoOfSegmentsInGeometry
            {
            get { return m_noOfSegmentsInGeometry; }
            set { m_noOfSegmentsInGeometry = value; }
            }


        /// <summary>
        /// Get/Set near point ratio : distanceIn point/perpLength. 
        /// </summary>
        internal double NearPointRatio
            {
            get { return m_nearPointRatio; }
            set { m_nearPointRatio = value; }
            }

        /// <summary>
        /// Gets the reference linear element.
        /// </summary>
        public LinearEntity ReferenceLinearElement
            {
            get
                {
                return GetReferenceEntity<LinearEntity>((uint)ReferenceTag.ReferencedLinearElement);
                }
            }

        /// <summary>
        /// Compute and return the snapped segmented geometry.
        /// </summary>
        /// <returns></returns>
        public LinearElement GetSnappedSegmentGeometry()
            {
            // Besides returning the segment, this refreshes NoOfSegmentsInGeometry and
            // SegmentIndex as a side effect.
            return GetSegmentAndUpdateNoOfSegmentsAndSegmentIndex(this.GetReferenceGeometry());
            }
        
        /// <summary>
        /// Updates the reference linear element with a new linear element.
        /// </summary>
        /// <param name="referenceLinElem">The new linear element.</param>
        protected void SetReferenceGeometry(LinearEntity referenceLinElem)
            {
            // The old reference is removed before the new one is added so the slot holds only one
            // entity.
            RemoveReferenceEntity((uint)ReferenceTag.ReferencedLinearElement, ReferenceLinearElement);
            // Memorizing is kept on only if a tag already existed; the new tag is taken at the
            // current UserPoint.
            AddReference(referenceLinElem, m_segmentTag != null);
            }

        /// <summary>
        /// Evaluate this rule.
        /// </summary>
        /// <param name="objectSpace">The set of objects tracked.</param>
        /// <param name="changeEvents">The changes to process.</param>
        /// <param name="info">The RuleSchedulerAttribute attribute.</param>
        /// <returns>The status of the rule evaluation (</returns>
        protected override RuleEvaluationReport Evaluate(IObjectTracker objectSpace, IEnumerable<ObjectChangeInfo> changeEvents, DependencyCycleInfo info)
            {
            // Evaluation is skipped when the pre-evaluation check does not accept, yet Accepted is
            // still reported so processing goes on.
            if (TargetEvaluationStatus.Accepted != OnPreEvaluation(objectSpace, changeEvents))
                // skipping rule when rule not valid to evaluate
                return new RuleEvaluationReport(RuleProcessingStatus.Accepted);

            RuleEvaluationReport status = base.Evaluate(objectSpace, changeEvents, info);

            // Post-evaluation runs only after the base evaluation accepted.
            if (RuleProcessingStatus.Accepted == status.RuleProcessingStatus)
                OnPostEvaluation(objectSpace, changeEvents);

            return status;
            }

        /// <summary>
        /// Recalculate geometry of the rule and optionally creat new tag for segment if memorizeSegment is true.
        /// </summary>
        /// <param name="memorizeSegment">If true Segment tag will be reset to KeyPoint tag.</param>
        public void ForceUpdateGeometry(bool memorizeSegment)
            {
            var referenceLinElem2d = ReferenceLinearElement as LinearEntity2d;

            // With memorizing on a 2D reference, the tag is rebuilt at the current UserPoint;
            // otherwise an existing tag becomes an empty-string tag, which GetReferenceGeometry
            // treats as no tag.
            if (referenceLinElem2d != null && memorizeSegment)
                m_segmentTag = referenceLinElem2d.GetTag(UserPoint, false);
            else if (m_segmentTag != null)
                m_segmentTag = new GeometryTag(""); 

            // Rebuilds the geometry after the tag change so the position reflects the new segment
            // choice.
            UpdateGeometry();
            }

        /// <summary>
        /// method to set the reference geometry and optionaly set geometry tag if referenceLinElem is LinearEntity2d.
        /// </summary>
        /// <param name="referenceLinElem"></param>
        /// <param name="memorizeSegment"></param>
        private void AddReference(LinearEntity referenceLinElem, bool memorizeSegment)
            {
            // Only LinearEntity2d can produce segment tags; for other references the tag is always
            // cleared.
            var referenceLinElem2d = referenceLinElem as LinearEntity2d;

            if (referenceLinElem2d != null && memorizeSegment)
                m_segmentTag = referenceLinElem2d.GetTag(UserPoint, false);
            else
                m_segmentTag = null;

            // The reference is registered as mandatory under the single ReferencedLinearElement
            // key.
            AddMandatoryReferenceEntity((uint)ReferenceTag.ReferencedLinearElement, referenceLinElem);
            }

        /// <summary>
        /// Method to Replace referenced entity and update reference tag if reference is LinearEntity2d with new one.
        /// </summary>
        /// <param name="referenceLinElem"></param>
        /// <param name="newReferenceEntity"></param>
        public void ReplaceReferenceEntity(LinearEntity2d referenceLinElem, LinearEntity2d newReferenceEntity)
            {
            // Swaps the referenced entity in the base rule before re-tagging on the new one.
            base.ReplaceReferenceEntity(referenceLinElem, newReferenceEntity);

            // Re-tags only when a non-empty tag was in use, using UserPoint to find the matching
            // segment on the new entity.
            if (m_segmentTag != null && !string.IsNullOrEmpty(m_segmentTag.ToString()))
                m_segmentTag = newReferenceEntity.GetTag(UserPoint, false);
            }
        #endregion
        #region private methods

        /// <summary>
        /// Construct a linear element target location.
        /// </summary>
        /// <returns>The location of the target.</returns>
        protected override DPoint3d ConstructTarget()
            {
            // A missing or not valid reference yields the helper's undefined point instead of
            // throwing.
            if (ReferenceLinearElement == null || ReferenceLinearElement.State != State.Valid)
                return Bentley.RalmeNo.Geometry.Helper.UndefinedPoint;

            // A rule with no snap mode cannot be placed, so this is reported as an exception.
            if (m_positionType.Value == SnapPositionType.None)
                throw new Exception("SnapPositionType must be defined.");

            DPoint3d targetPosition = ConstructTargetPositionType();
            // From here on later evaluations reuse stored indices and ratios instead of
            // re-deriving them from the click.
            m_userPointFixed = true;
            return targetPosition;
            }

        private DPoint3d ConstructTargetPositionType()
            {
            DPoint3d targetPosition;

            // May be a tagged part of the reference rather than the whole element, depending on
            // m_segmentTag.
            LinearElement referenceGeometry = GetReferenceGeometry();
            if (referenceGeometry == null)
                return Bentley.RalmeNo.Geometry.Helper.UndefinedPoint;

            switch (m_positionType.Value)
                {
                case SnapPositionType.Keypoint:
                    targetPosition = ConstructTargetPositionTypeKeyPoint(referenceGeometry);
                    break;

                case SnapPositionType.First:
                case SnapPositionType.Origin:
                    // When reversed, First and Origin take the end point so the snap stays on the
                    // same physical end.
                    targetPosition = ReverseStatus ? referenceGeometry.EndPoint.Coordinates : referenceGeometry.StartPoint.Coordinates;
                    break;

                case SnapPositionType.Last:
                    targetPosition = ReverseStatus ? referenceGeometry.StartPoint.Coordinates : referenceGeometry.EndPoint.Coordinates;
                    break;

                case SnapPositionType.Bisector:
                    // Uses the whole reference geometry, unlike MidPoint which uses the current
                    // segment; e.g. length 120 gives the point 60 along.
                    double bisectorDistance = referenceGeometry.Length * 0.5;
                    targetPosition = referenceGeometry.GetPointAtDistanceOffset(bisectorDistance, 0.0, 0.0).Coordinates;
                    break;

                case SnapPositionType.Center:
                    // Picks the current segment; arcs give their centre and parabolas their VPI
                    // point.
                    LinearElement segmentGeometry = GetSegmentAndUpdateNoOfSegmentsAndSegmentIndex(referenceGeometry);

                    var circularArc = segmentGeometry as CircularArc;
                    var profileParabola = segmentGeometry as ProfileParabola;
                    if (circularArc != null)
                            targetPosition = circularArc.CenterPoint;
                    else if (profileParabola != null)
                        targetPosition = profileParabola.VPIPoint;
                    else
                        {
                        var element = referenceGeometry;

                        // Complex elements use the length-weighted centre from
                        // CalcMSComplexCentrePoint.
                        if (referenceGeometry is LinearComplex)
                            targetPosition = CalcMSComplexCentrePoint((LinearComplex)referenceGeometry);
                        else if (referenceGeometry is ProfileComplex)
                            targetPosition = CalcMSComplexCentrePoint((ProfileComplex)referenceGeometry);
                        else
                            {
                            // Other elements use the centre of their range box, e.g. low (0,0,0)
                            // and high (10,4,0) give (5,2,0).
                            var range = element.Range;
                            targetPosition = new DPoint3d((range.Low.X + range.High.X) / 2.0, (range.Low.Y + range.High.Y) / 2.0, (range.Low.Z + range.High.Z) / 2.0);
                            }
                        }
                    break;
                case SnapPositionType.MidPoint:
                    targetPosition = ConstructTargetPositionTypeMidPoint(referenceGeometry);
                    break;
                case SnapPositionType.Nearest:
                    // The first time, the click is projected and its fraction of the length
                    // stored, e.g. 30 along on length 120 gives 0.25.
                    if (!m_userPointFixed)
                        {
                    LinearPoint ppr = referenceGeometry.ProjectPointOnPerpendicular(UserPoint);
                    m_nearPointRatio = ppr.DistanceAlong / referenceGeometry.Length;
                    targetPosition = ppr.Coordinates;
                        }
                    else
                        {
                        // Later, reversal reads the ratio from the other end: 0.25 becomes 0.75,
                        // i.e. 90 along on length 120.
                        double effectiveNearPointRatio = ReverseStatus ? 1 - m_nearPointRatio : m_nearPointRatio;
                        double distanceAlong = referenceGeometry.Length * effectiveNearPointRatio;
                        targetPosition = referenceGeometry.GetPointAtDistanceOffset(distanceAlong, 0.0).Coordinates;
                        }
                    break;
                default:
                    throw new Exception("SnapPositionType must be defined.");
                }
            // Storing the target as UserPoint keeps later tag lookups and segment searches on the
            // snapped location.
            UserPoint = targetPosition;
            return targetPosition;
            }
        /// <summary>
        /// Averages the centres of the sub-elements weighted by their lengths; e.g. a 10 long part
        /// centred at x=5 and a 30 long part centred at x=20 give x=(50+600)/40=16.25.
        /// </summary>
        private DPoint3d CalcMSComplexCentrePoint (LinearElement cmplex)
            {
            LinearElement[] subElements = null;
            double totalLength, totalX, totalY, totalZ;

            // LinearComplex is split into nested sub-elements and ProfileComplex into its profile
            // sub-elements.
            if ((cmplex as LinearComplex) != null)
                subElements = ((LinearComplex)cmplex).GetNestedSubLinearElements();
            else if ((cmplex as ProfileComplex) != null)
                subElements = ((ProfileComplex)cmplex).GetSubProfileElements();

            totalLength = totalX = totalY = totalZ = 0.0;
            for (int i = 0; i < subElements.Length; i++)
                {
                LinearElement element = subElements[i];
                // For non-arcs the centre is the centre of the element's range box.
                var range = element.Range;
                var centre = new DPoint3d((range.Low.X + range.High.X) / 2.0, (range.Low.Y + range.High.Y) / 2.0, (range.Low.Z + range.High.Z) / 2.0);
                var arc = element as CircularArc;
                if (arc != null)
                    {
                    // For arcs the swept-area centroid replaces the box centre, since the arc's
                    // box centre is not its centroid.
                    CentroidAccumulator accumulator = new CentroidAccumulator();
                    DPoint3d arcCentre = arc.CenterPoint;
                    var start = arc.StartPoint.Coordinates;
                    var end = arc.EndPoint.Coordinates;
                    var ellipse = default(DEllipse3d);
                    // The accumulator gets data only if an ellipse can be formed from centre,
                    // start and end.
                    if (DEllipse3d.TryCircularArcFromCenterStartEnd(arcCentre, start, end, out ellipse))
                        accumulator.AccumulateSweptArea(ref ellipse);
                
                    DPoint3d testCentroid;
                    double area;
                    if (accumulator.GetProjectedCentroid(2, out testCentroid, out area))
                        centre = testCentroid;
                    else
                        {
                        // Default code
                        double decimalPrecision = 0.001;
                        // Falls back to the arc's own centroid at a precision of 0.001 when the
                        // projected centroid is unavailable.
                        centre = arc.GetCentroid(decimalPrecision);
                        }

                    }

                // Each centre is weighted by its element length so longer parts pull the result
                // more.
                totalX += centre.X * element.Length;
                totalY += centre.Y * element.Length;
                totalZ += centre.Z * element.Length;
                totalLength += element.Length;
                }
            return new DPoint3d(totalX / totalLength, totalY / totalLength, totalZ / totalLength);
            }

        /// <summary>
        /// Value returned is index along posibleKeyPoints where
        /// 0 is minimal DistanceAlong and increased along with DistanceAlong
        /// independently of reverse.
        /// </summary>
        private int GetIndexOfKeyPointOnSegment(DPoint3d currentSnapPoint, LinearPointCollection posibleKeyPoints, LinearElement segmentGeometry)
            {
            // Projects the snap point onto the segment and walks the stroked points, counting
            // points with the same distance along only once; e.g. distances 0, 0, 5, 10 with the
            // snap at 10 give index 2.
            LinearPoint projectedSnapPoint = segmentGeometry.ProjectPointOnPerpendicular(currentSnapPoint);
            int indexOfKeyPoint = -1;
            int index = 0;
            double prevDistanceAlong = -1.0;
            foreach (LinearPoint keyPoint in posibleKeyPoints)
                {
                // Consecutive points near-equal in distance are skipped without counting, so
                // duplicates from stroking do not shift indices.
                if (ComparisonHelpers.DistancesNearEqual(prevDistanceAlong, keyPoint.DistanceAlong))
                    continue;
                if (ComparisonHelpers.DistancesNearEqual(projectedSnapPoint.DistanceAlong, keyPoint.DistanceAlong))
                    {
                    indexOfKeyPoint = index;
                    break;
                    }
                prevDistanceAlong = keyPoint.DistanceAlong;
                ++index;
                }

            // No match falls back to the first key point.
            if (indexOfKeyPoint == -1)
                indexOfKeyPoint = 0;

            return indexOfKeyPoint;
            }

        /// <summary>
        /// Returns the point at a distinct-point index; when reversed counting starts from Count-1
        /// and runs down, e.g. distances 0, 5, 10 and index 0 return the point at 10.
        /// </summary>
        private LinearPoint GetPointByIndex(int index, LinearPointCollection posibleKeyPoints)
            {
            bool isReversed = ReverseStatus;
            int posibleIndex = isReversed ? posibleKeyPoints.Count - 1 : 0;
            double prevDistanceAlong = -1.0;
            foreach (LinearPoint keyPoint in posibleKeyPoints)
                {
                // Near-duplicate points are skipped the same way as in GetIndexOfKeyPointOnSegment
                // so both count alike.
                if (ComparisonHelpers.DistancesNearEqual(prevDistanceAlong, keyPoint.DistanceAlong))
                    continue;
                if (posibleIndex == index)
                    return keyPoint;
                prevDistanceAlong = keyPoint.DistanceAlong;
                if (isReversed)
                    --posibleIndex;
                else
                    ++posibleIndex;
                }
            // An index not reached falls back to the first point in the collection.
            return posibleKeyPoints.Item(0);
            }

        private Line3d CreateLine(DPoint3d pt1, DPoint3d pt2)
            {
            // Coincident points produce null so zero-length segments are dropped by the caller.
            if (!pt1.Equals(pt2))
                {
                return new Line3d(pt1, pt2);
                }
            else
                {
                return null;
                }
            }

        /// <summary>
        /// Flattens an element into simple segments: line strings become one Line3d per
        /// non-degenerate edge, complexes are split recursively and anything else stays whole; e.g.
        /// vertices A, B, B, C give the two lines AB and BC.
        /// </summary>
        private LinearElement[] GetElementSegments(LinearElement element)
            {
            List<LinearElement> segments = new List<LinearElement>();

            if (element is LineString)
                {
                var ls = element as LineString;
                DPoint3d ptFrom = ls.Vertex(0);
                DPoint3d ptTo;

                for (int i = 1; i < ls.VerticesCount; ++i)
                    {
                    ptTo = ls.Vertex(i);
                    Line3d line = CreateLine(ptFrom, ptTo);
                    ptFrom = ptTo;
                    if (line == null)
                        continue;

                    segments.Add(line);
                    }
                }
            else if (element is ProfileLineString)
                {
                var ls = element as ProfileLineString;
                DPoint3d ptFrom = ls.Vertex(0);
                DPoint3d ptTo;

                for (int i = 1; i < ls.VerticesCount; ++i)
                    {
                    ptTo = ls.Vertex(i);
                    Line3d line = CreateLine(ptFrom, ptTo);
                    ptFrom = ptTo;
                    if (line == null)
                        continue;

                    segments.Add(line);
                    }
                }
            else if (element is LinearComplex)
                {
                LinearElement[] elements = ((LinearComplex)element).GetSubLinearElements();
                // A complex with no sub-elements is kept as one segment so the result is never
                // empty for it.
                if (elements.Length == 0)
                    segments.Add(element);
                else
                    foreach (var chainSegment in elements)
                        segments.AddRange(GetElementSegments(chainSegment));
                }
            else if (element is ProfileComplex)
                {
                ProfileElement[] elements = ((ProfileComplex)element).GetSubProfileElements();
                if (elements.Length == 0)
                    segments.Add(element);
                else
                    foreach (var chainSegment in elements)
                        segments.AddRange(GetElementSegments(chainSegment));
                }
            else
                segments.Add(element);

            return segments.ToArray();
            }

        /// <summary>
        /// Returns the first segment the point lies on within tolerance, otherwise the nearest one;
        /// if every segment is skipped the stored m_segmentIndex comes back unchanged.
        /// </summary>
        private int GetIndexOfSegmentAtCoordinates(LinearElement[] segments, DPoint3d point)
            {
            double distance = Double.MaxValue;

            int indexOfSegment = m_segmentIndex;
            for (int j = 0; j < segments.Length; ++j)
                {
                // Spirals at the first or last position get special handling of projections that
                // fall on their extension.
                bool liesOnExtendedSpiralStart = segments[j] is Spiral && (j == 0 || j == (segments.Length - 1));
                
                LinearPoint pprSeg = segments[j].ProjectPointOnPerpendicular(point);

                if (pprSeg == null)
                    continue;

                DPoint3d projSeg = pprSeg.Coordinates;

                // Projections on an extension are skipped, except for end spirals, where only a
                // projection at zero distance along the extension is skipped.
                if ((!liesOnExtendedSpiralStart && pprSeg.IsOnExtension) || (liesOnExtendedSpiralStart && pprSeg.IsOnExtension && ComparisonHelpers.DistancesNearEqual(pprSeg.DistanceOnExtension, 0.0)))
                    continue;

                double distPointProj = point.Distance(projSeg);

                // A point within the distance tolerance ends the search at once, so the earliest
                // matching segment wins over later ones.
                if (distPointProj < ComparisonHelpers.DISTANCE_TOLERANCE)
                    {
                    indexOfSegment = j;
                    break;
                    }
                else if (distPointProj < distance)
                    {
                    distance = distPointProj;
                    indexOfSegment = j;
                    }
                }

            // Clamps an index carried over from a larger segment count to the last segment.
            if (indexOfSegment >= segments.Length)
                indexOfSegment = segments.Length - 1;

            return indexOfSegment;
            }

        internal LinearElement GetReferenceGeometry()
            {
            // Only 2D references support segment tags; other references return their plan
            // geometry.
            var referenceLinElem2d = ReferenceLinearElement as LinearEntity2d;
            if (referenceLinElem2d != null)
                {
                LinearElement baseGeometry = referenceLinElem2d.BaseGeometry;

                // A non-empty tag selects the tagged part of the base geometry and also yields its
                // segment count and index.
                if (m_segmentTag != null && !string.IsNullOrEmpty(m_segmentTag.ToString()))
                    {
                    if (referenceLinElem2d.BaseGeometry != null)
                        {
                        baseGeometry = referenceLinElem2d.GetGeometry(m_segmentTag, out m_noOfSegmentsInTaggedGeometry, out m_indexOfTaggedSegment);
                        // When the tag no longer resolves, a fresh tag is taken at UserPoint so
                        // evaluation can go on.
                        if (baseGeometry == null)
                            {
                            // do not reset Segment tag in  AddReference method when read
                            // do not reset SegmentIndex to zero in ConstructTargetPositionType() when re-evaluate rule
                            // so we get correct evaluation if segment tag is absent
                            m_segmentTag = referenceLinElem2d.GetTag(UserPoint, false);
                            }
                        // Looked up again so the counts and index come from the current tag.
                        baseGeometry = referenceLinElem2d.GetGeometry(m_segmentTag, out m_noOfSegmentsInTaggedGeometry, out m_indexOfTaggedSegment);
                        }
                    m_segmentTagFound = (baseGeometry != null);
                    }

                // The tagged geometry is dropped when it has more segments than last recorded
                // while the point is pinned to the end (key point at divisor, index -1), so the
                // end point is taken from the base geometry.
                if (m_segmentTagFound && m_noOfSegmentsInTaggedGeometry > NoOfSegmentsInGeometry && m_keyPointIndex == m_keyPointDivisor && m_segmentIndex == -1)
                    m_segmentTagFound = false;

                if (!m_segmentTagFound)
                    baseGeometry = referenceLinElem2d.BaseGeometry;

                return baseGeometry;
                }
            else
                return this.ReferenceLinearElement.PlanGeometry;
            }

        /// <summary>
        /// Splits the geometry into segments, picks the one the point belongs to, updates
        /// NoOfSegmentsInGeometry and SegmentIndex, and returns it.
        /// </summary>
        private LinearElement GetSegmentAndUpdateNoOfSegmentsAndSegmentIndex(LinearElement referenceElement)
            {
            LinearElement[] elementSegments = GetElementSegments(referenceElement);
            if (elementSegments != null && elementSegments.Length > 1)
                {
                int index = 0;
                // The segment is recomputed when the point is not yet fixed or the segment count
                // has changed: -1 or an end key point selects the last segment, otherwise the
                // segment nearest UserPoint.
                if (!m_userPointFixed || (m_userPointFixed && elementSegments.Length != NoOfSegmentsInGeometry))
                    {
                    // Example: stored -1 and 6 segments now selects index 5.
                    if (m_segmentIndex == -1 || (NoOfSegmentsInGeometry == 1 && elementSegments.Length > 1 && KeyPointIndex == KeyPointDivisor) )
                        index = elementSegments.Length - 1;
                    else
                        index = GetIndexOfSegmentAtCoordinates(elementSegments, UserPoint);
                    }
                else if (elementSegments.Length == NoOfSegmentsInGeometry || SegmentIndex < elementSegments.Length)
                        index = SegmentIndex;
                else
                    index = elementSegments.Length - 1;
                
                // The stored count is updated only after the comparison above, which needs the old
                // value.
                NoOfSegmentsInGeometry = elementSegments.Length;
                
                // On line strings an end key point on the last segment is stored as -1 so it keeps
                // following the end when vertices are added.
                if (m_userPointFixed && KeyPointIndex == KeyPointDivisor &&
                    ((referenceElement is LineString || referenceElement is ProfileLineString) && index == elementSegments.Length - 1))
                        SegmentIndex = -1;
                else
                    SegmentIndex = index;
                }
            else
                {
                // A single segment with a resolved tag takes the tagged count and index, returning
                // the sole element.
                if (m_segmentTagFound)
                    {
                    NoOfSegmentsInGeometry = m_noOfSegmentsInTaggedGeometry;
                    SegmentIndex = m_indexOfTaggedSegment;
                    return elementSegments[0];
                    }
                else
                    {
                NoOfSegmentsInGeometry = 1;
                SegmentIndex = 0;
                    }
                }
            // Reads through SegmentIndex so the -1 sentinel maps to the last segment.
            return elementSegments[SegmentIndex];
            }

        /// <summary>
        /// Divides the current segment into KeyPointDivisor intervals and snaps to one of the
        /// resulting points; empty or zero-length segments return UserPoint unchanged.
        /// </summary>
        private DPoint3d ConstructTargetPositionTypeKeyPoint(LinearElement referenceEntity)
            {
            DPoint3d targetPosition;

            LinearElement segmentGeometry = GetSegmentAndUpdateNoOfSegmentsAndSegmentIndex(referenceEntity);

            if (segmentGeometry != null && segmentGeometry.Length > 0.0)
                {
                int noOfIntervalsSegment = m_keyPointDivisor;

                var circularArc = (segmentGeometry as CircularArc);
                if (circularArc != null)
                    {
                    // A full circle gets four times the intervals, e.g. divisor 2 gives 8.
                    if (circularArc.SweepAngle == 2 * Math.PI) // This is a circle
                        noOfIntervalsSegment *= 4;

                    // On the first construction a click on the arc centre switches the mode to
                    // Center and returns the centre.
                    if (!m_userPointFixed && ComparisonHelpers.PointsNearEqual(circularArc.CenterPoint, UserPoint))
                        {
                        this.m_positionType.Value = SnapPositionType.Center;
                        return circularArc.CenterPoint;
                        }
                    }

                LinearPointCollection posibleKeyPoints = segmentGeometry.StrokeByDivisor(noOfIntervalsSegment);

                if (!m_userPointFixed)
                    {
                    // The index is derived from the click only once; later evaluations reuse the
                    // stored KeyPointIndex.
                    KeyPointIndex = GetIndexOfKeyPointOnSegment(UserPoint, posibleKeyPoints, segmentGeometry);
                    }
                // GetPointByIndex applies ReverseStatus when mapping the index to a point.
                targetPosition = GetPointByIndex(KeyPointIndex, posibleKeyPoints).Coordinates;
                }
            else
                {
                targetPosition = UserPoint;
                }
            return targetPosition;
            }

        private DPoint3d ConstructTargetPositionTypeMidPoint(LinearElement referenceEntity)
            {
            DPoint3d targetPosition;

            LinearElement segmentGeometry = GetSegmentAndUpdateNoOfSegmentsAndSegmentIndex(referenceEntity);

            // As with key points, a first click on an arc centre switches the rule to Center mode.
            if (!m_userPointFixed && segmentGeometry is CircularArc)
                {
                var circularArc = (CircularArc)segmentGeometry;
                if (ComparisonHelpers.PointsNearEqual(circularArc.CenterPoint, UserPoint))
                    {
                    this.m_positionType.Value = SnapPositionType.Center;
                    return circularArc.CenterPoint;
                    }
                }

            // Half the current segment length, e.g. a 40 long segment gives the point 20 along.
            double bisectorDistance = 0.5 * segmentGeometry.Length;
            targetPosition = segmentGeometry.GetPointAtDistanceOffset(bisectorDistance, 0.0, 0.0).Coordinates;
            return targetPosition;
            }
        #endregion

        #region Infrastructure

        private ILogger Log
            {
            get
                {
                // Created on first use and named after the runtime type of the rule.
                if (null == m_logger)
                    {
                    m_logger = Bentley.ECSystem.Logging.LoggerManager.CreateLogger(GetType().ToString());
                    }
                return m_logger;
                }
            }
        #endregion

        #region ISnapMode Members

        SnapPositionType ISnapMode.SnapMode
            {
            // Exposes the current value of the snap option to ISnapMode callers.
            get { return this.PositionTypeOption.Value; }
            }

        GeometricEntity ISnapMode.Reference1
            {
            get { return this.ReferenceLinearElement; }
            }

        GeometricEntity ISnapMode.Reference2
            {
            // This rule uses only one reference, so the second one is always null.
            get { return null; }
            }
        #endregion

        /// <summary>
        /// Perform an integrity check of this rule and report any problems.
        /// </summary>
        /// <param name="report">The integrity report.</param>
        protected override void CheckIntegrity(ModelIntegrityReport report)
            {
            // Base checks run first; a missing reference is then logged as an error entry.
            base.CheckIntegrity(report);
            if (ReferenceLinearElement == null)
                {
                report.AddLog(true, this, " : Missing ReferenceLinearElement.");
                }
            }

        /// <summary>
        /// Reverse the reference geometry associated with the Override Rule. In the past it was applied to start and parent path.
        /// This work before reference resolution because now we represent StartPath and ParentPath with proper Geometry rule and not an Override Rule.
        /// </summary>
        internal override void Reverse()
            {
            // First and Origin become Last and Last becomes Origin, so the same physical end is
            // kept.
            if (m_positionType.Value == SnapPositionType.Origin || m_positionType.Value == SnapPositionType.First)
                m_positionType.Value = SnapPositionType.Last;
            else if (m_positionType.Value == SnapPositionType.Last)
                m_positionType.Value = SnapPositionType.Origin;
            // Mirrors the segment index, e.g. index 1 of 5 becomes 3; index 0 becomes 4, which the
            // setter stores as -1.
            SegmentIndex = NoOfSegmentsInGeometry - SegmentIndex - 1;
            // Mirrors the key point, e.g. index 1 with divisor 4 becomes 3.
            KeyPointIndex = m_keyPointDivisor - KeyPointIndex;
            // Mirrors the nearest ratio, e.g. 0.25 becomes 0.75.
            m_nearPointRatio = 1 - (m_nearPointRatio);
            }

        /// <summary>
        /// RCAD can set UserPoint absolutely outside geometry whick could make 
        /// LinearElement NearestPoint API work incorrect.
        /// Same can happened when there is no reverse on Geometry.
        /// </summary>
        public void SetTempLinearUserPoint(LinearPoint linearPoint)
            {
            // After this call UserPoint is derived from this distance/offset pair whenever the
            // reference plan geometry is available.
            this.m_tmpLinearUserPoint = linearPoint;
            }
        }
    }
