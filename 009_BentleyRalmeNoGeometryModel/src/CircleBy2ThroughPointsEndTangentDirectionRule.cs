/*
 * Builds a full circle from a start point, an end point and a direction value. The points and the
 * direction are kept as shallow-copied entries under fixed tags. ConstructCircle asks
 * CircularArc.Create14 for an arc from those values and keeps only that arc's center and radius.
 * The constructor registers all three entries before it calls ConstructTargets. CheckIntegrity
 * adds one error for each of the three entries that is absent, after the base checks.
 */
using System;

using Bentley.GeometryNET;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;

namespace Bentley.RalmeNo.GeometryModel
{
    public class CircleBy2ThroughPointsEndTangentDirectionRule : CircleRule
    {
        protected CircleBy2ThroughPointsEndTangentDirectionRule() : base() { }

        /// <summary>
        /// Hides the base Create and returns an instance with no entries and no targets built; the
        /// tagged entries that ConstructCircle reads are only added by the public constructor.
        /// </summary>
        internal static new CircleBy2ThroughPointsEndTangentDirectionRule Create()
        {
            return new CircleBy2ThroughPointsEndTangentDirectionRule();
        }

        public enum EntryTag : int
        {
            StartPoint = 1,
            EndPoint = 2,
            Direction = 3
        }

        public CircleBy2ThroughPointsEndTangentDirectionRule(CivilModel civilModel, PointEntry startPnt2d, PointEntry endPnt2d, DirectionEntry tangentDirection, IPointEntity2dFactory factory)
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
            // A NaN direction gives no circle, so Create14 is never called with an undefined
            // angle.
            if (Double.IsNaN(dTangentDirection))
                return null;

            DPoint3d xyzStart = this.StartPoint.PointElement.Coordinates;
            DPoint3d xyzEnd = this.EndPoint.PointElement.Coordinates;
            CircularArc circularGeometry = CircularArc.Create14(xyzStart, xyzEnd, dTangentDirection);
            // Create14 may return null, and then no circle is produced; otherwise the arc's own
            // sweep is dropped and a closed circle is rebuilt around the same center with the same
            // radius.
            if (circularGeometry != null)
            {
                return CircularArc.Create1(circularGeometry.CenterPoint, circularGeometry.Radius, 0.0, Math.PI * 2.0); // 360 degres
            }
            return null;
        }

        protected override void CheckIntegrity(ModelIntegrityReport report)
        {
            base.CheckIntegrity(report);

            // Each missing entry adds its own error log, so one rule can report up to three errors
            // here on top of the base ones.
            if (this.TangentDirection == null)
                report.AddLog(true/*bIsError*/, this, " : Missing ReferencedElement.");

            if (this.StartPoint == null)
                report.AddLog(true/*bIsError*/, this, " : Missing StartPoint.");

            if (this.EndPoint == null)
                report.AddLog(true/*bIsError*/, this, " : Missing EndPoint.");
        }

        /// <summary>
        /// The direction is the tangent at the end point, so swapping the points would move it to
        /// the other point and change the circle; the full circle does not depend on point order,
        /// so reversing keeps the entries as they are.
        /// </summary>
        internal override void Reverse()
        {
            base.Reverse();
        }
    }
}
