/*
 * Builds a full circle around a given center, with the radius taken as arc length divided by sweep
 * angle in radians, from s = R·θ. The three entries are shallow-copied under tags 0 to 2 before
 * ConstructTargets. The sweep only sets the radius, since the result always spans 0 to 2π.
 */
using System;

using Bentley.GeometryNET;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;


namespace Bentley.RalmeNo.GeometryModel
{
    public class CircleByCenterSweepLengthRule : CircleRule
    {
        protected CircleByCenterSweepLengthRule() : base() { }

        /// <summary>
        /// Returns an instance with no entries and no targets; the entries are only added by the
        /// public constructor.
        /// </summary>
        internal static new CircleByCenterSweepLengthRule Create()
        {
            return new CircleByCenterSweepLengthRule();
        }

        public enum EntryTag : int
        {
            CenterPoint = 0,
            Length = 1,
            SweepAngle = 2
        }

        public CircleByCenterSweepLengthRule(CivilModel civilModel, PointEntry centerPnt2d, AngleEntry sweepAngle, DistanceEntry length, IPointEntity2dFactory factory)
            : base(civilModel)
        {
            base.AddEntry((uint)EntryTag.CenterPoint, centerPnt2d.ShallowCopy());
            base.AddEntry((uint)EntryTag.SweepAngle, sweepAngle.ShallowCopy());
            base.AddEntry((uint)EntryTag.Length, length.ShallowCopy());

            ConstructTargets(factory);
        }

        public PointEntry CenterPoint
        {
            get { return (PointEntry)base.GetEntry((uint)EntryTag.CenterPoint); }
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
            // A zero sweep would divide by zero, so no circle is built. Otherwise, for example, a
            // length of 50 and a sweep of 0.5 give a radius of 100.
            if (this.SweepAngle.Value == 0.0)
                return null;

            return CircularArc.Create1(this.CenterPoint.PointElement.Coordinates, (ArcLength.Value / SweepAngle.Value), 0.0, Math.PI * 2.0); // 360 degres
        }

        protected override void CheckIntegrity(ModelIntegrityReport report)
        {
            // After the base checks, each missing entry adds its own error.
            base.CheckIntegrity(report);

            if (this.CenterPoint == null)
                report.AddLog(true/*bIsError*/, this, " : Missing CenterPoint.");

            if (this.ArcLength == null)
                report.AddLog(true/*bIsError*/, this, " : Missing ArcLength.");

            if (this.SweepAngle == null)
                report.AddLog(true/*bIsError*/, this, " : Missing SweepAngle.");
        }
    } 
}
