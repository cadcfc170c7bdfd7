/*
 * Supplies the two-point circle's radius as arc length over sweep angle, with the second point
 * used as the through point. The base class then picks the center by side. The sweep and the
 * length go under tags 10 and 11, clear of the base tags 0 and 1, and are added before
 * ConstructTargets.
 */
using Bentley.GeometryNET;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;

namespace Bentley.RalmeNo.GeometryModel
{
    public class CircleByStartPointSweepLengthThroughPointRule : CircleBy2ThroughPointsRule
    {
        protected CircleByStartPointSweepLengthThroughPointRule() : base() { }

        internal static new CircleByStartPointSweepLengthThroughPointRule Create()
        {
            return new CircleByStartPointSweepLengthThroughPointRule();
        }

        public enum EntryTag : int
        {
            SweepAngle = 10,
            Length = 11
        }

        public CircleByStartPointSweepLengthThroughPointRule(CivilModel civilModel, PointEntry startPnt2d, PointEntry thruPnt2d, AngleEntry sweepAngle, DistanceEntry length, OptionEntry<CircleSide> circleSide, IPointEntity2dFactory factory)
            : base(civilModel, startPnt2d, thruPnt2d, circleSide)
        {
            base.AddEntry((uint)EntryTag.Length, length.ShallowCopy());
            base.AddEntry((uint)EntryTag.SweepAngle, sweepAngle.ShallowCopy());
            ConstructTargets(factory);
        }

        public DistanceEntry ArcLength
        {
            get { return (DistanceEntry)base.GetEntry((uint)EntryTag.Length); }
        }

        public AngleEntry SweepAngle
        {
            get { return (AngleEntry)base.GetEntry((uint)EntryTag.SweepAngle); }
        }

        public override double GetRadius()
        {
            double dLength = this.ArcLength.Value;
            double dSweepAngle = this.SweepAngle.Value;
            // A zero sweep returns 0, which the base ConstructCircle turns into no circle instead
            // of dividing by zero.
            if (dSweepAngle == 0.0)
                return 0.0;

            // For example, 30 / 1.5 gives 20. If 20 is below half the start-to-through distance,
            // the base finds no intersection and returns null.
            return dLength / dSweepAngle;
        }

        protected override void CheckIntegrity(ModelIntegrityReport report)
        {
            base.CheckIntegrity(report);

            if (this.SweepAngle == null)
                report.AddLog(true/*bIsError*/, this, " : Missing SweepAngle.");
            if (this.ArcLength == null)
                report.AddLog(true/*bIsError*/, this, " : Missing ArcLength.");
        }
    } 
}
