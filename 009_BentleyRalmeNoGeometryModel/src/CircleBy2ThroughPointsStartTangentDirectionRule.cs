/*
 * Builds a full circle from a start point, an end point and a direction value. It calls
 * CircularArc.Create15 for an arc and keeps only that arc's center and radius. Unlike the
 * end-tangent rule, it has no Reverse override. The constructor shallow-copies the three entries
 * under tags 1 to 3 before it calls ConstructTargets.
 */
using System;

using Bentley.RalmeNo.LinearGeometry;
using Bentley.GeometryNET;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;

namespace Bentley.RalmeNo.GeometryModel
{
    public class CircleBy2ThroughPointsStartTangentDirectionRule : CircleRule
    {
        protected CircleBy2ThroughPointsStartTangentDirectionRule() : base() { }

        /// <summary>
        /// Returns an instance with no entries and no targets; only the public constructor adds the
        /// entries that the getters and ConstructCircle read.
        /// </summary>
        internal static new CircleBy2ThroughPointsStartTangentDirectionRule Create()
        {
            return new CircleBy2ThroughPointsStartTangentDirectionRule();
        }

        public enum EntryTag : int
        {
            StartPoint = 1,
            EndPoint = 2,
            Direction = 3
        }

        public CircleBy2ThroughPointsStartTangentDirectionRule(CivilModel civilModel, PointEntry startPnt2d, PointEntry endPnt2d, DirectionEntry tangentDirection, IPointEntity2dFactory factory)
            : base(civilModel)
        {
            base.AddEntry((uint)EntryTag.StartPoint, startPnt2d.ShallowCopy());
            base.AddEntry((uint)EntryTag.EndPoint, endPnt2d.ShallowCopy());
            base.AddEntry((uint)EntryTag.Direction, tangentDirection.ShallowCopy());
            ConstructTargets(factory);
        }

        public PointEntry StartPoint
        {
            get { return (PointEntry)base.GetEntry((uint)EntryTag.StartPoint); }
        }

        public PointEntry EndPoint
        {
            get { return (PointEntry)base.GetEntry((uint)EntryTag.EndPoint); }
        }

        public DirectionEntry TangentDirection
        {
            get { return (DirectionEntry)base.GetEntry((uint)EntryTag.Direction); }
        }

        protected override CircularArc ConstructCircle()
        {
            double dTangentDirection = this.TangentDirection.Value;
            // A NaN direction yields no circle, so Create15 is never called with an undefined
            // angle.
            if (Double.IsNaN(dTangentDirection))
                return null;

            DPoint3d xyzStart = this.StartPoint.PointElement.Coordinates;
            DPoint3d xyzEnd = this.EndPoint.PointElement.Coordinates;

            CircularArc circularGeometry = CircularArc.Create15(xyzStart, xyzEnd, dTangentDirection);
            // A null arc from Create15 gives no circle. Otherwise the arc's sweep is discarded and
            // a closed circle is rebuilt from its center and radius.
            if (circularGeometry != null)
            {
                return CircularArc.Create1(circularGeometry.CenterPoint, circularGeometry.Radius, 0.0, Math.PI * 2.0); // 360 degres
            }
            return null;
        }

        protected override void CheckIntegrity(ModelIntegrityReport report)
        {
            // The base checks run first; each absent entry then logs its own error.
            base.CheckIntegrity(report);

            if (this.TangentDirection == null)
                report.AddLog(true/*bIsError*/, this, " : Missing ReferencedElement.");

            if (this.StartPoint == null)
                report.AddLog(true/*bIsError*/, this, " : Missing StartPoint.");

            if (this.EndPoint == null)
                report.AddLog(true/*bIsError*/, this, " : Missing EndPoint.");
        }
    } 
}
