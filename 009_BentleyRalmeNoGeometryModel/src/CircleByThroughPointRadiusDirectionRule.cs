/*
 * Builds a full circle whose center is derived from a through point, a radius and a direction
 * through BCMath.LocateByDistanceDirection2d. The radius entry's parameter is also passed to the
 * base constructor. The three entries are shallow-copied before ConstructTargets. Reverse has an
 * empty body, so the entries are left unchanged on reversal.
 */
using System;

using Bentley.GeometryNET;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;


namespace Bentley.RalmeNo.GeometryModel
{
    public class CircleByThroughPointRadiusDirectionRule : CircleRule
    {
        protected CircleByThroughPointRadiusDirectionRule() : base() { }

        internal static new CircleByThroughPointRadiusDirectionRule Create()
        {
            return new CircleByThroughPointRadiusDirectionRule();
        }

        public enum EntryTag : int
        {
            ThruPoint = 0,
            Direction = 1,
            Radius = 2
        }

        public CircleByThroughPointRadiusDirectionRule(CivilModel civilModel, PointEntry thruPoint, RadiusEntry radius, DirectionEntry direction, IPointEntity2dFactory factory)
            : base(civilModel, (DistanceParameter)radius.Parameter)
        {
            base.AddEntry((uint)EntryTag.ThruPoint, thruPoint.ShallowCopy());
            base.AddEntry((uint)EntryTag.Direction, direction.ShallowCopy());
            base.AddEntry((uint)EntryTag.Radius, radius.ShallowCopy());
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

        public RadiusEntry Radius
        {
            get { return (RadiusEntry)base.GetEntry((uint)EntryTag.Radius); }
        }

        protected override CircularArc ConstructCircle()
        {
            double dRadius = this.Radius.Value;
            double dDirection = this.Direction.Value;
            DPoint3d xyzThruPoint = this.ThruPoint.PointElement.Coordinates;

            double xCenter, yCenter;
            // The center's x and y come from the through point's x and y, with the radius as the
            // distance and the direction value as the angle.
            BCMath.LocateByDistanceDirection2d(out xCenter, out yCenter, xyzThruPoint.X, xyzThruPoint.Y, dRadius, dDirection);

            // The center takes the through point's Z, so the circle lies at that height.
            return CircularArc.Create1(new DPoint3d(xCenter, yCenter, xyzThruPoint.Z), dRadius, 0.0, Math.PI * 2.0); // 360 degres
        }

        protected override void CheckIntegrity(ModelIntegrityReport report)
        {
            base.CheckIntegrity(report);

            if (this.ThruPoint == null)
                report.AddLog(true/*bIsError*/, this, " : Missing ThruPoint.");

            if (this.Direction == null)
                report.AddLog(true/*bIsError*/, this, " : Missing Direction.");

            if (this.Radius == null)
                report.AddLog(true/*bIsError*/, this, " : Missing Radius.");
        }
        /// <summary>
        /// The empty body means the base Reverse is never run.
        /// </summary>
        internal override void Reverse()
        {
        }
    } 
}
