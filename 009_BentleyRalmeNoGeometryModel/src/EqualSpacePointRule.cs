/*
 * Places equally spaced points on the straight segment between a start point entry and an end
 * point entry. The constructor registers those two entries, the interval and the rotation, keeps
 * the point count as given, and then creates the target. CreateGeometry reads them back: a count
 * of 0 gives no points and a count of 1 gives the midpoint. A larger count strokes a line into
 * count-1 parts and writes the resulting spacing back into Interval. CheckIntegrity reports a
 * missing start or end point.
 */
using Bentley.RalmeNo.Framework;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using Bentley.GeometryNET;
using System.Collections.Generic;

namespace Bentley.RalmeNo.GeometryModel
{
    public class EqualSpacePointRule : BaseEqualSpacedPointRule
    {
        private enum TargetTag
        {
            ConstrainedPoint = 1
        }

        protected EqualSpacePointRule() { }

        internal static EqualSpacePointRule Create()
        {
            return new EqualSpacePointRule();
        }

        /// <summary>
        /// Point entries, interval and rotation are stored through ShallowCopy, while numOfPoints
        /// is stored as the caller's instance.
        /// </summary>
        public EqualSpacePointRule(IPointOrderedListFactory factory,
                                    PointEntry startPnt2d,
                                    PointEntry endPnt2d,
                                    DistanceEntry interval,
                                   
                                    IntegerEntry numOfPoints,
                                    DirectionEntry rotation)
        {
          
            AddEntry((uint)EntryTag.StartPoint, startPnt2d.ShallowCopy());
            AddEntry((uint)EntryTag.EndPoint, endPnt2d.ShallowCopy());
            AddEntry((uint)EntryTag.Interval, interval.ShallowCopy());
            AddEntry((uint)EntryTag.Rotation, rotation.ShallowCopy());
            m_numberOfPoints = numOfPoints;

            CreateTarget(factory);
        }

        /// <summary>
        /// Adds the entry when absent; otherwise replaces it only when != reports a different
        /// entry. SetStartPoint and SetRotation follow the same pattern.
        /// </summary>
        public void SetEndPoint(PointEntry endPoint)
        {
            if (GetEntry((uint)EntryTag.EndPoint) == null)
            {
                AddEntry((uint)EntryTag.EndPoint, endPoint.ShallowCopy());
                return;
            }

            if (EndPoint != endPoint)
                ReplaceEntry((uint)EntryTag.EndPoint, EndPoint, endPoint.ShallowCopy());
        }

        public void SetStartPoint(PointEntry startPoint)
        {
            if (GetEntry((uint)EntryTag.StartPoint) == null)
            {
                AddEntry((uint)EntryTag.StartPoint, startPoint.ShallowCopy());
                return;
            }

            if (StartPoint != startPoint)
                ReplaceEntry((uint)EntryTag.StartPoint, StartPoint, startPoint.ShallowCopy());
        }
        
        public void SetRotation(DirectionEntry rotationEntry)
        {
            if (GetEntry((uint)EntryTag.Rotation) == null)
            {
                AddEntry((uint)EntryTag.Rotation, rotationEntry.ShallowCopy());
                return;
            }

            if (Rotation != rotationEntry)
                ReplaceEntry((uint)EntryTag.Rotation, Rotation, rotationEntry.ShallowCopy());
        }

        
        public LinearEntity2d ReferenceElement
        {
            get
            {
                return ConstrainedPoint.BaseElement;
            }
        }
        public ConstrainedPointEntity2d ConstrainedPoint
        {
            get { return GetContrainedPoint((int)TargetTag.ConstrainedPoint); }
        }

        protected override IList<DPoint3d> CreateGeometry()
        {
            List<DPoint3d> pointList = new List<DPoint3d>();
            if (StartPoint != null && EndPoint != null)
            {
                DPoint3d startPoint = this.StartPoint.PointElement.Coordinates;
                DPoint3d endPoint = this.EndPoint.PointElement.Coordinates;
                // Only X and Y are averaged below, so the midpoint's Z stays 0.
                DPoint3d middlePoint = new DPoint3d(0, 0, 0);
                Bentley.RalmeNo.LinearGeometry.Line referenceLine = Bentley.RalmeNo.LinearGeometry.Line.Create1(startPoint, endPoint);
                // n points need n-1 gaps; for example, n = 5 on a line of length 100 gives divisor
                // 4 and spacing 25.
                int divisorValueForNumOfPoint = this.m_numberOfPoints.Value - 1;
                middlePoint.X = (this.StartPoint.PointElement.Coordinates.X + this.EndPoint.PointElement.Coordinates.X) / 2;
                middlePoint.Y = (this.StartPoint.PointElement.Coordinates.Y + this.EndPoint.PointElement.Coordinates.Y) / 2;
                if (this.m_numberOfPoints.Value == 0)
                {
                    return pointList;
                }
                else if (this.m_numberOfPoints.Value == 1)
                {
                    pointList.Add(middlePoint);
                    // Returns an array, which satisfies the IList<DPoint3d> return type.
                    return pointList.ToArray();
                }
                else if (referenceLine.Length > 0)
                {
                    foreach (Bentley.RalmeNo.LinearGeometry.LinearPoint point in referenceLine.StrokeByDivisor(divisorValueForNumOfPoint))
                    {
                        pointList.Add(point.Coordinates);
                    }
                    // Interval is overwritten with the spacing actually used, so it becomes an
                    // output in this branch.
                    Interval.Value = referenceLine.Length / divisorValueForNumOfPoint;
                }
                else
                {
                    // When start and end coincide, the list still holds n points: n-1 copies of
                    // the start followed by the end.
                    for (int i = 0; i < divisorValueForNumOfPoint; i++)
                    {
                        pointList.Add(startPoint);
                    }
                    pointList.Add(endPoint);
                }
            }

            // Empty when either endpoint entry is missing.
            return pointList;
        }

        protected override void CheckIntegrity(ModelIntegrityReport report)
        {
            // Only the two endpoints are checked; Interval and the point count are not logged
            // here.
            if (StartPoint == null)
                report.AddLog(true, this, " : Missing StartPoint.");
            if (EndPoint == null)
                report.AddLog(true, this, " : Missing EndPoint.");
        }
    }
}
