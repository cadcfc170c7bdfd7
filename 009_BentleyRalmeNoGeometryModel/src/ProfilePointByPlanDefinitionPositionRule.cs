/*
 * Places a 2d profile point on the plan definition of a long-section space at a snap position: its
 * first or last point, a segment midpoint, or a keypoint of a segment. ConstructTarget dispatches
 * on the snap type, and the keypoint and midpoint paths flatten the reference geometry into
 * segments. Those paths pick one segment, record its index and the segment count, then add the
 * lengths of the earlier segments so that X is a distance along the whole element. The user point
 * supplies the elevation (Y) and, on the first construction only, the segment and keypoint choice.
 * After that, m_userPointFixed makes later evaluations reuse the stored SegmentIndex and
 * KeyPointIndex.
 */
using System;
using System.Collections.Generic;
using Bentley.RalmeNo.Geometry;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Objects.RuleManagement;
using Bentley.ECSystem.Logging;
using Bentley.GeometryNET;
using Bentley.Logging;
using Helper = Bentley.RalmeNo.Geometry.Helper;

namespace Bentley.RalmeNo.GeometryModel
{
    /// <summary>
    /// A point creation rule that sets the profile point to be a reference to keypoint
    /// index and segment index on a linear referenceEntity.
    /// </summary>
    public class ProfilePointByPlanDefinitionPositionRule : BasePointEntity2dRule, ISnapMode, INonBreakingElevationAdjustment
    {
        /// <summary>
        /// Tags the single mandatory reference, the long-section space, in the rule's reference
        /// table.
        /// </summary>
        private enum ReferenceTag
        {
            LongSectionSpace = 0
        }

        private ILogger m_logger;

        ///  <summary>
        /// Creates a new instance of a ProfilePointByPlanDefinitionPositionRule.
        ///  </summary>
        /// <remarks>
        /// 	<para>Internal use only!!</para>
        /// </remarks>
        protected ProfilePointByPlanDefinitionPositionRule() { }

        internal static ProfilePointByPlanDefinitionPositionRule Create()
        {
            return new ProfilePointByPlanDefinitionPositionRule();
        }

        /// <summary>
        /// Creates a new instance of a ProfilePointByPlanDefinitionPositionRule.
        /// </summary>
        public ProfilePointByPlanDefinitionPositionRule(CivilModel civilModel, LongSectionSpace sectionSpace, DPoint3d userPoint, OptionEntry<SnapPositionType> positionType, int keyPointDivisor, PointEntity2d target, bool holdTarget)
            : base(civilModel, target, holdTarget)
        {
            // Cleared before UpdateGeometry so that the first construction derives segment and
            // keypoint indices from userPoint rather than from the stored defaults.
            m_userPointFixed = false;
            m_positionType = positionType;
            m_userPoint = userPoint;
            m_keyPointDivisor = keyPointDivisor;
            // The reference must be registered before UpdateGeometry, because ConstructTarget
            // reads it through ReferenceLinearElement.
            AddReference(sectionSpace);
            UpdateGeometry();
        }

        #region Public Properties

        public OptionEntry<SnapPositionType> PositionTypeOption
        {
            get { return m_positionType; }
            set { m_positionType = value; }
        }

        OptionEntry<SnapPositionType> m_positionType = new OptionEntry<SnapPositionType>(SnapPositionType.None);

        internal int SegmentIndex { get; set; }

        internal GeometryTag SegmentTag { get; set; }

        internal int KeyPointIndex { get; set; }

        /// <summary>
        /// Segment count seen at the last construction; a change in this count forces the segment
        /// index to be recomputed from the user point.
        /// </summary>
        int m_noOfSegmentsInGeometry = 1;

        public DPoint3d UserPoint
        {
            get { return m_userPoint; }
            set { m_userPoint = value; }
        }
        DPoint3d m_userPoint = new DPoint3d(0.0, 0.0, 0.0);

        public bool UserPointFixed
        {
            get
            {
                return true;
            }
            set { m_userPointFixed = value; }
        }
        bool m_userPointFixed = false;

        public int KeyPointDivisor
        {
            get { return m_keyPointDivisor; }
            set { m_keyPointDivisor = value; }
        }
        /// <summary>
        /// Passed to StrokeByDivisor when keypoints are generated, and multiplied by four for a
        /// full circular arc.
        /// </summary>
        int m_keyPointDivisor = 1;

        internal int NoOfSegmentsInGeometry
        {
            get { return m_noOfSegmentsInGeometry; }
            set { m_noOfSegmentsInGeometry = value; }
        }

        /// <summary>
        /// Resolves the long-section space and returns its linear definition; all geometry in this
        /// rule is read from here.
        /// </summary>
        public LinearEntity2d ReferenceLinearElement { get { return GetReferenceEntity<LongSectionSpace>((uint)ReferenceTag.LongSectionSpace).LinearDefinition; } }

        #endregion

        #region Evaluation

        protected override RuleEvaluationReport Evaluate(IObjectTracker objectSpace, IEnumerable<ObjectChangeInfo> changeEvents, DependencyCycleInfo info)
        {
            // When pre-evaluation rejects the change, an Accepted report is returned without
            // running the base evaluation, so the target is left as it is.
            if (OnPreEvaluation(objectSpace, changeEvents) == TargetEvaluationStatus.Accepted)
            {
                var report = base.Evaluate(objectSpace, changeEvents, info);
                // Post-evaluation runs only when the base evaluation accepted the result.
                if (report.RuleProcessingStatus == RuleProcessingStatus.Accepted)
                    OnPostEvaluation(objectSpace, changeEvents);
                return report;
            }
            else
                return new RuleEvaluationReport(RuleProcessingStatus.Accepted);
        }

        void AddReference(LongSectionSpace sectionSpace)
        {
            AddMandatoryReferenceEntity((uint)ReferenceTag.LongSectionSpace, sectionSpace);
        }

        protected override DPoint3d ConstructTarget()
        {
            // An invalid reference yields the undefined point instead of an exception.
            if (ReferenceLinearElement.State != State.Valid)
                return Helper.UndefinedPoint;

            if (m_positionType.Value == SnapPositionType.None)
                throw new System.Exception("SnapPositionType must be defined.");

            var target = ConstructTargetPositionType();
            // From here on, keypoint and segment choices are taken from the stored indices rather
            // than re-snapped from UserPoint.
            m_userPointFixed = true;

            return target;
        }

        DPoint3d ConstructTargetPositionType()
        {
            //construct a new target point
            DPoint3d target;

            var referenceElement = GetReferenceGeometry();
            if (referenceElement == null)
                return Helper.UndefinedPoint;

            switch (m_positionType.Value)
            {
                case SnapPositionType.Keypoint:
                    target = ConstructTargetPositionTypeKeyPoint(referenceElement); break;
                case SnapPositionType.First:
                case SnapPositionType.Origin:
                    // First and Origin both resolve to the start point, and this path returns plan
                    // coordinates as they are, unlike the keypoint and midpoint paths, which
                    // return distance-along values.
                    target = referenceElement.StartPoint.Coordinates; break;
                case SnapPositionType.Last:
                    target = referenceElement.EndPoint.Coordinates; break;
                case SnapPositionType.MidPoint:
                    target = ConstructTargetPositionTypeMidPoint(referenceElement); break;
                default: throw new Exception("SnapPositionType must be defined.");
            }
            // Storing the result as the new user point means that a later recomputation of the
            // segment is based on this target.
            UserPoint = target;
            return target;
        }

        private int GetIndexOfKeyPointOnSegment(DPoint3d currentSnapPoint, LinearPointCollection posibleKeyPoints, LinearElement segmentGeometry)
        {
            // The snap point's X is treated as a distance along the segment, with zero offset.
            var dip = segmentGeometry.GetPointAtDistanceOffset(currentSnapPoint.X, 0.0);

            int indexOfKeyPoints = -1;
            int curIndex = 0;
            double lastDist = -1.0;

            foreach (LinearPoint keyPoint in posibleKeyPoints)
            {
                // Consecutive keypoints at nearly equal distances count as one, so the index
                // counts distinct distances; for distances 0, 0, 5, 10 and a snap at 5, the index
                // is 1.
                if (!ComparisonHelpers.DistancesNearEqual(lastDist, keyPoint.DistanceAlong))
                {
                    if (ComparisonHelpers.DistancesNearEqual(dip.DistanceAlong, keyPoint.DistanceAlong))
                    {
                        indexOfKeyPoints = curIndex;
                        break;
                    }
                    lastDist = keyPoint.DistanceAlong;
                    curIndex++;
                }
            }

            // When no keypoint matches, the index falls back to the first keypoint.
            if (indexOfKeyPoints == -1)
            {
                indexOfKeyPoints = 0;
            }

            return indexOfKeyPoints;
        }

        private LinearPoint GetPointByIndex(int index, LinearPointCollection posibleKeyPoints)
        {
            var isReversed = ReverseStatus;
            // Profile entities are always counted forward, whatever ReverseStatus says.
            if(ReferenceLinearElement is ProfileEntity)
                isReversed = false;
            // In reverse, counting starts at Count - 1 and decreases; with 5 distinct keypoints,
            // index 4 returns the first keypoint.
            int curIndex = isReversed ? posibleKeyPoints.Count - 1 : 0;
            double lastDist = -1.0;

            foreach (LinearPoint keyPoint in posibleKeyPoints)
            {
                if (!ComparisonHelpers.DistancesNearEqual(lastDist, keyPoint.DistanceAlong))
                {
                    if (curIndex == index)
                    {
                        return keyPoint;
                    }
                    lastDist = keyPoint.DistanceAlong;

                    if (isReversed)
                        curIndex--;
                    else
                        curIndex++;
                }
            }
            // An index that matches nothing falls back to the first keypoint in the collection.
            return posibleKeyPoints.Item(0);
        }
        
        private LinearElement[] GetElementSegments(LinearElement element)
        {
            var segments = new List<LinearElement>();
            // A line string with n vertices gives n - 1 straight segments, one for each pair of
            // consecutive vertices.
            if (element is LineString) //Polyline support start , for polyline need to make linesegment from every vertex
            {
                var lineString = element as LineString;
                var firstPoint = lineString.Vertex(0);
                for (var i = 1; i < lineString.VerticesCount; ++i)
                {
                    var point = lineString.Vertex(i);
                    var lineElement = new Line3d(firstPoint, point);
                    firstPoint = point;
                    segments.Add(lineElement);
                }
            }//Polyline support finish
            else if (element is LinearComplex)
            {
                // Complex elements are flattened recursively; a complex with no sub-elements is
                // kept whole as a single segment.
                var subElements = (element as LinearComplex).GetSubLinearElements();
                if (subElements.Length == 0)
                {
                    segments.Add(element);
                }
                else
                {
                    foreach (var subElement in subElements)
                    {
                        segments.AddRange(GetElementSegments(subElement));
                    }
                }
            }
            else
            {
                segments.Add(element);
            }

            return segments.ToArray();
        }

        private int GetIndexOfSegmentAtCoordinates(LinearElement[] segments, DPoint3d point)
        {
            double sumLength = 0;
            for (var i = 0; i < segments.Length; ++i)
            {
                var segmentLength = segments[i].Length;
                var sumLengthInCurrentSegment = sumLength + segmentLength;
                // Both bounds are inclusive, so a boundary point goes to the earlier segment; for
                // lengths 10, 5, 7, X = 10 gives 0 and X = 12 gives 1.
                if (((point.X > sumLength || ComparisonHelpers.DistancesNearEqual(point.X, sumLength)) &&
                     (point.X < sumLengthInCurrentSegment || ComparisonHelpers.DistancesNearEqual(point.X, sumLengthInCurrentSegment))))
                {
                    return i;
                }

                sumLength += segmentLength;
            }

            // An X that lies outside every segment's range maps to the last segment.
            return segments.Length - 1;
        }

        private LinearElement GetReferenceGeometry()
        {
            var referenceElement = ReferenceLinearElement.BaseGeometry;
            if (SegmentTag != null)
            {
                // A known segment tag narrows the geometry to that tagged part of the linear
                // definition.
                referenceElement = ReferenceLinearElement.GetGeometry(SegmentTag);
            }

            // when segment tag is not known
            // fall back to base geometry
            if (referenceElement == null)
			{
				referenceElement = ReferenceLinearElement.BaseGeometry;
			}

			return referenceElement;
        }

        private LinearElement GetSegmentAndUpdateNoOfSegmentsAndSegmentIndex(LinearElement referenceElement)
        {
            var segments = GetElementSegments(referenceElement);
            if (segments != null && segments.Length > 1)
            {
                int segIndex = 0;
                // The index is re-snapped from UserPoint on the first construction, or when the
                // segment count has changed since the stored index was taken.
                if (!m_userPointFixed || (m_userPointFixed && segments.Length != NoOfSegmentsInGeometry))
                {
                    segIndex = GetIndexOfSegmentAtCoordinates(segments, UserPoint);
                }
                else
                {
                    if (segments.Length == NoOfSegmentsInGeometry || SegmentIndex < segments.Length)
                        segIndex = SegmentIndex;
                    else
                        segIndex = (segments.Length - 1);
                }
                // The count and index are saved so that the next evaluation can tell whether the
                // geometry was split or merged.
                NoOfSegmentsInGeometry = segments.Length;
                SegmentIndex = segIndex;
            }
            else
            {
                // A single segment always resets the index to 0.
                NoOfSegmentsInGeometry = 1;
                SegmentIndex = 0;
            }

            // The segment is chosen by the just-updated SegmentIndex, which keeps it consistent
            // with GetLengthBeforeSegmentIndex.
            return segments[SegmentIndex];
        }

        /// <summary>
        /// Adds up the lengths of the element's flattened segments before SegmentIndex. For segments
        /// 10, 5, 7 and SegmentIndex 2, this gives 15.
        /// </summary>
        private double GetLengthBeforeSegmentIndex(LinearElement referenceEntity)
        {
            double lengthToSegment = 0.0;
            var segments = GetElementSegments(referenceEntity);
            // The result is zero for a single segment or for the first segment.
            if (segments.Length > 1 && SegmentIndex > 0)
            {
                var i = 0;
                foreach (var subElement in segments)
                {
                    lengthToSegment += subElement.Length;

                    i++;
                    if (i == SegmentIndex)
                        break;
                }
            }
            return lengthToSegment;
        }

        private DPoint3d ConstructTargetPositionTypeKeyPoint(LinearElement referenceEntity)
        {
            DPoint3d target;
            var segment = GetSegmentAndUpdateNoOfSegmentsAndSegmentIndex(referenceEntity);
            if (segment != null && segment.Length > 0.0)
            {
                int divisor = m_keyPointDivisor;

                var circle = segment as  CircularArc;
                if (circle != null)
                {
                    // A full circle starts and ends at the same point, so it is divided four times
                    // as finely to give distinct keypoints.
                    if (circle.SweepAngle == Math.PI * 2.0)
                        divisor *= 4;
                }

                var allKeyPoints = segment.StrokeByDivisor(divisor);

                if (!m_userPointFixed)
                {
                    // The keypoint is picked by nearness to the user point only before the point
                    // is fixed; after that, the stored KeyPointIndex is used.
                    KeyPointIndex = GetIndexOfKeyPointOnSegment(UserPoint, allKeyPoints, segment);
                }

                double lengthToSegment = GetLengthBeforeSegmentIndex(referenceEntity);
                // The keypoint's distance within the segment plus the length of the preceding
                // segments gives the distance along the whole element; for a keypoint 4 into
                // segment 1 after a 10-long segment, X = 14.
                var x = GetPointByIndex(KeyPointIndex, allKeyPoints).DistanceAlong + lengthToSegment;
                var y = m_userPoint.Y; //for snap keep the user Y=elevation
                var z = 0.0;
                
                target = new DPoint3d(x, y, z);
            }
            else
            {
                // A null or zero-length segment keeps the current user point as the target.
                target = UserPoint;
            }

            return target;
        }

        private DPoint3d ConstructTargetPositionTypeMidPoint(LinearElement referenceEntity)
        {
            var segment = GetSegmentAndUpdateNoOfSegmentsAndSegmentIndex(referenceEntity);

            double lengthToSegment = GetLengthBeforeSegmentIndex(referenceEntity);
            // For lengths 10, 5, 7 and SegmentIndex 2, X = 15 + 3.5 = 18.5.
            var x = lengthToSegment + segment.Length*0.5;
            var y = m_userPoint.Y; //for snap keep the user Y
            var z = 0.0;
            return new DPoint3d(x, y, z);
        }
        #endregion
        private ILogger Log
        {
            get
            {
                // The logger is created on first use and named after the runtime type.
                if (m_logger == null)
                    m_logger = LoggerManager.CreateLogger(GetType().ToString());
                return m_logger;
            }
        }
        #region ISnapMode members

        SnapPositionType ISnapMode.SnapMode
        {
            get { return PositionTypeOption.Value; }
        }

        GeometricEntity ISnapMode.Reference1
        {
             get { return ReferenceLinearElement; } }

        GeometricEntity ISnapMode.Reference2
        {
            // Only one reference takes part in the snap, so there is no second reference.
            get { return null; }
        }

        #endregion

        #region INonBreakingElevationAdjustment
        double INonBreakingElevationAdjustment.Elevation
        {
            // The elevation is read from the current target, but it is written into the user
            // point, which the keypoint and midpoint paths reuse as Y on the next construction.
            get { return TargetPointEntity2d.Coordinates.Y; }
            set
            {
                m_userPoint.Y = value;
            }
        }

        #endregion
    }
}
