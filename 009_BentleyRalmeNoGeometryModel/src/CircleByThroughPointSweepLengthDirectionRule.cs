/*
 * Builds a full circle from a through point and a direction, with the radius given by arc length
 * over sweep angle. Entries are stored by tag (through point 0, direction 1, length 2, sweep 3),
 * so the order of constructor parameters does not matter, and ConstructTargets runs after all of
 * them are added. Reverse is left empty, so the base reversal is skipped.
 */
using System;

using Bentley.GeometryNET;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.LinearGeometry;

namespace Bentley.RalmeNo.GeometryModel
{
    public class CircleByThroughPointSweepLengthDirectionRule : CircleRule
    {
        protected CircleByThroughPointSweepLengthDirectionRule() : base() { }

        internal static new CircleByThroughPointSweepLengthDirectionRule Create()
        {
            return new CircleByThroughPointSweepLengthDirectionRule();
        }

        public enum EntryTag : int
        {
            ThruPoint = 0,
            Direction = 1,
            Length = 2,
            SweepAngle = 3,
        }
        public CircleByThroughPointSweepLengthDirectionRule(CivilModel civilModel, PointEntry thruPoint, AngleEntry sweepAngle, DistanceEntry length, DirectionEntry direction, IPointEntity2dFactory factory)
            : base(civilModel)
        {
            base.AddEntry((uint)EntryTag.ThruPoint, thruPoint.ShallowCopy());
            base.AddEntry((uint)EntryTag.Direction, direction.ShallowCopy());
            base.AddEntry((uint)EntryTag.SweepAngle, sweepAngle.ShallowCopy());
            base.AddEntry((uint)EntryTag.Length, length.ShallowCopy());
            ConstructTargets(factory);
        }

        public PointEntry ThruPoint
        {
            get { return (PointEntry)base.GetEntry((uint)EntryTag.ThruPoint); }
        }

        public DirectionEntry Direction
        {
            get { return (DirectionEntry)base.GetEntry((uint)EntryTag.Direction); }
        }
        public DistanceEntry ArcLength
        {
            get { return (DistanceEntry)base.GetEntry((uint)EntryTag.Length); }
        }

        public AngleEntry SweepAngle
        {
            get { return (AngleEntry)base.GetEntry((uint)EntryTag.SweepAngle); }
        }

        protected override CircularArc ConstructCircle()
        {
            // A zero sweep yields no circle, which also avoids dividing by zero below.
            if (this.SweepAngle.Value == 0.0)
                return null;

            // From s = R·θ; for example, a length of 40 over 0.8 radians gives a radius of 50.
            double dRadius = ArcLength.Value / SweepAngle.Value;
            double dDirection = this.Direction.Value;
            DPoint3d xyzThruPoint = this.ThruPoint.PointElement.Coordinates;

            double xCenter, yCenter;
            // The center is derived from the through point's x and y, using the computed radius as
            // the distance and the direction value as the angle.
            BCMath.LocateByDistanceDirection2d(out xCenter, out yCenter, xyzThruPoint.X, xyzThruPoint.Y, dRadius, dDirection);

            // The circle keeps the through point's Z.
            return CircularArc.Create1(new DPoint3d(xCenter, yCenter, xyzThruPoint.Z), dRadius, 0.0, Math.PI * 2.0); // 360 degres
        }

        protected override void CheckIntegrity(ModelIntegrityReport report)
        {
            // The base checks run first, then each absent entry adds its own error.
            base.CheckIntegrity(report);

            if (this.ThruPoint == null)
                report.AddLog(true/*bIsError*/, this, " : Missing ThruPoint.");

            if (this.Direction == null)
                report.AddLog(true/*bIsError*/, this, " : Missing Direction.");

            if (this.ArcLength == null)
                report.AddLog(true/*bIsError*/, this, " : Missing ArcLength.");

            if (this.SweepAngle == null)
                report.AddLog(true/*bIsError*/, this, " : Missing SweepAngle.");
        }
        /// <summary>
        /// The empty body means base Reverse is never run, so the entries stay as they are.
        /// </summary>
        internal override void Reverse()
        {
        }
    } 
}
