/*
 * Collects the lanes of one superelevation range and finds the pivot they rotate about. Lanes are
 * added one at a time through AddLane, which rescans the whole set after each add. The rescan sets
 * the pivot offset and the weighted lane counts on each side of it, where a lane no wider than the
 * half-lane width counts 0.5. SetLanePivots uses that result to rebuild every lane relative to the
 * pivot. It uses PivotIsRightEdge and PivotIsLeftEdge to choose each lane's rotation edge. Pivot
 * methods are the codes "0" to "6" produced by CreationByCorridorSettings.
 */
using System.Collections.Generic;
using Bentley.RalmeNo.Geometry;
using Bentley.RalmeNo.Formatting;
using Bentley.RalmeNo.LinearGeometry;

using Bentley.RalmeNo.Geometry.ScalableMesh;

using Bentley.RalmeNo.Objects.RuleManagement;
using Bentley.RalmeNo.Objects.GraphicalFilters;
using Bentley.RalmeNo.Objects.RoadSection;
using Bentley.RalmeNo.Objects.CadSystem;
using Bentley.RalmeNo.DomainModel;
using Bentley.RalmeNo.Dgn;
using Bentley.DgnPlatformNET;
using Bentley.GeometryNET;

using Bentley.RalmeNo.Objects.GeometricModel;

using Bentley.RalmeNo.Model.Serialization.Xml;
using Bentley.RalmeNo.Objects.Data;
using Bentley.RalmeNo.DomainModel.Superelevation;

namespace Bentley.RalmeNo.GeometryModel.SuperElevation
{
    public class SuperRangeLaneSet
    {
        public SuperRangeLaneSet()
        {
            m_laneSet = new List<SuperElevationHelpers.LaneInfo>();
        }

        /// <summary>
        /// halfLaneWidth is multiplied by the master-units-to-meters factor before being compared
        /// with lane widths; the parameterless constructor leaves it 0.0, so any lane with positive
        /// width counts as a full lane.
        /// </summary>
        public SuperRangeLaneSet(double halfLaneWidth)
        {
            m_laneSet = new List<SuperElevationHelpers.LaneInfo>();
            m_halfLaneWidth = halfLaneWidth * FormatSettingsConstants.GetMasterUnitsToMeters();
        }

        public List<SuperElevationHelpers.LaneInfo> LaneSet { get { return m_laneSet; } set { m_laneSet = value; } }


        /// <summary>
        /// The first lane added fixes the left range offset, and every add moves the right range
        /// offset to the newest lane, so the range edges assume lanes arrive left to right. Pivot
        /// offset and side counts are reset and rebuilt on each call, so only the state after the
        /// last add matters.
        /// </summary>
        public void AddLane(SuperElevationHelpers.LaneInfo lane, string pivotMethod)
        {
            if (m_laneSet.Count == 0)
            {
                m_dLeftRangeOffset = (lane.Side == Bentley.RalmeNo.Geometry.Side.Left) ? lane.OutsideEdgeOffset : lane.InsideEdgeOffset;
            }
            m_dRightLaneOffset = (lane.Side == Bentley.RalmeNo.Geometry.Side.Right) ? lane.OutsideEdgeOffset : lane.InsideEdgeOffset;

            m_laneSet.Add(lane);

            m_laneCount += IsHalfLane(lane) ? 0.5 : 1.0;

            m_dPivotOffset = 0.0;
            m_nLanesLeftOfPivot = 0.0;
            m_nLanesRightOfPivot = 0.0;
            // Walks lanes in order. Left lanes sloping down or flat, and right lanes sloping up,
            // lie left of the pivot and move it to their far edge. The first left lane sloping up,
            // or the first right lane sloping down or flat, ends the scan and fixes the right
            // count as total minus left. Example: two left then two right full lanes, all at
            // -0.02, give the pivot at the first right lane's inside edge with 2 lanes left and 4
            // - 2 = 2 right.
            for (int counter = 0; counter < m_laneSet.Count; counter++)
            {
                SuperElevationHelpers.LaneInfo oldLane = m_laneSet[counter];

                if (oldLane.Side == Bentley.RalmeNo.Geometry.Side.Left)
                {
                    // For centerline, slope is ignored: every left lane counts left with its
                    // inside edge as pivot.
                    if (pivotMethod == "6")
                    {
                        m_dPivotOffset = oldLane.InsideEdgeOffset;

                        m_nLanesLeftOfPivot += IsHalfLane(oldLane) ? 0.5 : 1.0;
                    }
                    else if (oldLane.NormalCrossSlope <= 0.0)
                    {
                        m_dPivotOffset = oldLane.InsideEdgeOffset;

                        m_nLanesLeftOfPivot += IsHalfLane(oldLane) ? 0.5 : 1.0;
                    }
                    else if (oldLane.NormalCrossSlope > 0.0)
                    {
                        m_dPivotOffset = oldLane.OutsideEdgeOffset;
                        m_nLanesRightOfPivot = m_laneCount - m_nLanesLeftOfPivot;

                        break;
                    }
                }
                else if (oldLane.Side == Bentley.RalmeNo.Geometry.Side.Right)
                {
                    // For centerline there is no break, so each later right lane moves the pivot
                    // to its own inside edge.
                    if (pivotMethod == "6")
                    {
                        m_dPivotOffset = oldLane.InsideEdgeOffset;
                        m_nLanesRightOfPivot = m_laneCount - m_nLanesLeftOfPivot;
                    }
                    else if (oldLane.NormalCrossSlope <= 0.0)
                    {
                        m_dPivotOffset = oldLane.InsideEdgeOffset;
                        m_nLanesRightOfPivot = m_laneCount - m_nLanesLeftOfPivot;
                        break;
                    }
                    else if (oldLane.NormalCrossSlope > 0.0)
                    {
                        m_dPivotOffset = oldLane.OutsideEdgeOffset;
                        m_nLanesLeftOfPivot += IsHalfLane(oldLane) ? 0.5 : 1.0;
                    }
                }
            }
        }

        public double LeftRangeOffset { get { return m_dLeftRangeOffset; } }
        public double RightRangeOffset { get { return m_dRightLaneOffset; } }
        public double PivotOffset { get { return m_dPivotOffset; } }
        public double LaneCount { get { return m_laneCount; } }

        /// <summary>
        /// Crown ("0") uses the larger side of the pivot found by AddLane, e.g. 3 left and 2 right
        /// gives 3. Centerline ("6") recounts by each lane's Side regardless of pivot. Every other
        /// method rotates all lanes together, returning the full lane count.
        /// </summary>
        public double NumberOfRotatedLanes(string pivotType)
        {
            if (pivotType == "0")
            {
                return ((m_nLanesLeftOfPivot > m_nLanesRightOfPivot) ? m_nLanesLeftOfPivot : m_nLanesRightOfPivot);
            }
            else if (pivotType == "6")
            {
                double numLanesLeft = 0.0;
                double numLanesRight = 0.0;

                foreach (SuperElevationHelpers.LaneInfo lane in LaneSet)
                {
                    if (lane.Side == Bentley.RalmeNo.Geometry.Side.Left)
                    {
                        numLanesLeft += IsHalfLane(lane) ? 0.5 : 1.0;
                    }
                    
                    if (lane.Side == Bentley.RalmeNo.Geometry.Side.Right)
                    {
                        numLanesRight += IsHalfLane(lane) ? 0.5 : 1.0;
                    }
                }
                return ((numLanesLeft > numLanesRight) ? numLanesLeft : numLanesRight);
            }
            else
            {
                return m_laneCount;
            }
        }

        /// <summary>
        /// A positive direction takes the first lane's slope, zero or negative the last lane's; an
        /// empty set throws ArgumentOutOfRangeException.
        /// </summary>
        public double NormalCrossSlope(int curveDirection) { return (curveDirection > 0) ? LaneSet[0].NormalCrossSlope : LaneSet[LaneSet.Count - 1].NormalCrossSlope; }

        /// <summary>
        /// Builds a new LaneInfo from each lane and replaces the list, so a list obtained earlier
        /// from LaneSet no longer matches. Offsets are shifted by PivotOffset while PivotOffset and
        /// the range offsets stay as they were, so a second call would shift the offsets again.
        /// </summary>
        public void SetLanePivots(int curveDirection, string pivotMethod)
        {
            List<SuperElevationHelpers.LaneInfo> newLaneSet = new List<SuperElevationHelpers.LaneInfo>();

            for (int counter = 0; counter < LaneSet.Count; counter++)
            {
                SuperElevationHelpers.LaneInfo newLane = new SuperElevationHelpers.LaneInfo(LaneSet[counter]);
                // A lane whose midpoint lies before the pivot becomes Left and faces it with its
                // right edge; when the edge changes, the slope sign flips so the lane keeps its
                // fall relative to the new edge.
                if (0.5 * (newLane.InsideEdgeOffset + newLane.OutsideEdgeOffset) < PivotOffset)
                {
                    newLane.Side = Bentley.RalmeNo.Geometry.Side.Left;
                    
                    if (newLane.Pivot != PivotEdgeType.RightEdge)
                    {
                        newLane.NormalCrossSlope = -newLane.NormalCrossSlope;
                        newLane.Pivot = PivotEdgeType.RightEdge;
                    }
                }
                else
                {
                    newLane.Side = Bentley.RalmeNo.Geometry.Side.Right;
                    if (newLane.Pivot != PivotEdgeType.LeftEdge)
                    {
                        newLane.NormalCrossSlope = -newLane.NormalCrossSlope;
                        newLane.Pivot = PivotEdgeType.LeftEdge;
                    }
                }

                // After this shift the pivot sits at offset 0 and every offset is measured from
                // it.
                newLane.InsideEdgeOffset -= PivotOffset;
                newLane.OutsideEdgeOffset -= PivotOffset;

                // The final edge may differ from the one used to flip the slope above. For "5" and
                // "6", an off-zero pivot puts all lanes on the edge given by its sign, while a
                // pivot near zero keeps the side-based edge.
                if (pivotMethod == "5" || pivotMethod == "6")
                {
                    if (!(ComparisonHelpers.DistancesNearEqual(0.0, PivotOffset)))
                    {
                        if (PivotOffset < 0.0)
                        {
                            newLane.Pivot = PivotEdgeType.RightEdge;
                        }
                        else
                        {
                            newLane.Pivot = PivotEdgeType.LeftEdge;
                        }
                    }
                }
                else if (PivotIsRightEdge(curveDirection, pivotMethod))
                {
                    newLane.Pivot = PivotEdgeType.RightEdge;
                }
                else if (PivotIsLeftEdge(curveDirection, pivotMethod))
                {
                    newLane.Pivot = PivotEdgeType.LeftEdge;
                }
                else if (pivotMethod == "1")
                {
                    if (curveDirection < 0)
                    {
                        newLane.Pivot = PivotEdgeType.LeftEdge;
                    }
                    else
                    {
                        newLane.Pivot = PivotEdgeType.RightEdge;
                    }
                }
                else
                {
                    // Fallback: each lane rotates on its edge facing the pivot, as set by the side
                    // test above.
                    if (newLane.Side == Bentley.RalmeNo.Geometry.Side.Left)
                    {
                        newLane.Pivot = PivotEdgeType.RightEdge;
                    }
                    else
                    {
                        newLane.Pivot = PivotEdgeType.LeftEdge;
                    }
                }
                newLaneSet.Add(newLane);
            }
            m_laneSet = newLaneSet;
        }

        /// <summary>
        /// Divided and centerline answer yes when the range ends at or left of zero. Right Edge
        /// answers yes unless the range's right edge is already the pivot, and Left Edge never
        /// does. For the rest, a left-turning curve picks the right edge for Outside Edge, or for
        /// Crown with no lanes right of the pivot. A right-turning curve picks it for Inside Edge
        /// with no lanes left of the pivot.
        /// </summary>
        public bool PivotIsRightEdge(int curveDirection, string pivotMethod)
        {
            if (pivotMethod == "5" || pivotMethod == "6")
            {
                if (RightRangeOffset < 0.0 || ComparisonHelpers.DistancesNearEqual(RightRangeOffset, 0.0))
                {
                    return true;
                }
                return false;
            }
            else if (pivotMethod == "4")
            {
                if (ComparisonHelpers.DistancesNearEqual(RightRangeOffset, PivotOffset))
                {
                    return false;
                }
                return true;
            }
            else if (pivotMethod == "3")
            {
                return false;
            }
            else if (curveDirection < 0)
            {
                if ((pivotMethod == "0") && (m_nLanesRightOfPivot == 0.0))
                {
                    return true;
                }
                else if (pivotMethod == "2")
                {
                    return true;
                }
            }
            else if (curveDirection > 0)
            {
                if ((pivotMethod == "1") && (m_nLanesLeftOfPivot == 0.0))
                {
                    return true;
                }
            }
            return false;
        }

        /// <summary>
        /// Mirror of PivotIsRightEdge. Divided and centerline need the range to start at or right
        /// of zero, Left Edge holds unless the left range edge is the pivot, and Right Edge never
        /// holds. A right-turning curve takes Outside Edge, or Crown with nothing left of the
        /// pivot. A left-turning curve takes Inside Edge with nothing right of the pivot.
        /// </summary>
        public bool PivotIsLeftEdge(int curveDirection, string pivotMethod)
        {
            if (pivotMethod == "5" || pivotMethod == "6")
            {
                if (LeftRangeOffset > 0.0 || ComparisonHelpers.DistancesNearEqual(LeftRangeOffset, 0.0))
                {
                    return true;
                }
                return false;
            }
            else if (pivotMethod == "3")
            {
                if (ComparisonHelpers.DistancesNearEqual(LeftRangeOffset, PivotOffset))
                {
                    return false;
                }
                return true;
            }
            else if (pivotMethod == "4")
            {
                return false;
            }
            else if (curveDirection > 0)
            {
                if ((pivotMethod == "0") && (m_nLanesLeftOfPivot == 0.0))
                {
                    return true;
                }
                else if (pivotMethod == "2")
                {
                    return true;
                }
            }
            else if (curveDirection < 0)
            {
                if ((pivotMethod == "1") && (m_nLanesRightOfPivot == 0.0))
                {
                    return true;
                }
            }
            return false;
        }

        /// <summary>
        /// A lane is half when its width is below or near the half-lane width; with a converted
        /// half width of 1.8, widths 1.8 and 1.0 count 0.5 and 3.6 counts 1.0.
        /// </summary>
        bool IsHalfLane(SuperElevationHelpers.LaneInfo lane)
        {
            return ((lane.Width > m_halfLaneWidth) && !ComparisonHelpers.DistancesNearEqual(lane.Width, m_halfLaneWidth)) ? false : true;
        }

        List<SuperElevationHelpers.LaneInfo> m_laneSet;
        double m_dLeftRangeOffset;
        double m_dRightLaneOffset;
        double m_dPivotOffset;
        /// <summary>
        /// Lane counts are doubles because half lanes add 0.5.
        /// </summary>
        double m_nLanesLeftOfPivot;
        double m_nLanesRightOfPivot;
        double m_halfLaneWidth;
        double m_laneCount;
    }
}
