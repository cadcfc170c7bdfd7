/*
 * Supplies the two-point circle's radius from a sweep angle, using the chord relation R = (d/2) /
 * sin(θ/2); the base class then finds the center. The constructor adds the angle under tag 11,
 * clear of the base tags, before ConstructTargets.
 */
using System;

using Bentley.GeometryNET;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;

namespace Bentley.RalmeNo.GeometryModel
{
    public class CircleBy2ThroughPointsSweepRule : CircleBy2ThroughPointsRule
    {
        protected CircleBy2ThroughPointsSweepRule() : base() { }

        internal static new CircleBy2ThroughPointsSweepRule Create()
        {
            return new CircleBy2ThroughPointsSweepRule();
        }

        public enum EntryTag : int
        {
            SweepAngle = 11
        }

        public CircleBy2ThroughPointsSweepRule(CivilModel civilModel, PointEntry startPnt2d, PointEntry endPnt2d, AngleEntry sweepAngle, OptionEntry<CircleSide> circleSide, IPointEntity2dFactory factory)
            : base(civilModel, startPnt2d, endPnt2d, circleSide)
        {
            base.AddEntry((uint)EntryTag.SweepAngle, sweepAngle.ShallowCopy());

            ConstructTargets(factory);
        }

        public AngleEntry SweepAngle
        {
            get { return (AngleEntry)base.GetEntry((uint)EntryTag.SweepAngle); }
        }

        public override double GetRadius()
        {
            double dAngle = this.SweepAngle.Value;
            // Angles over π are folded to 2π − θ, so a sweep and its complement give the same
            // radius. For example, d = 10 and θ = 3π/2 fold to π/2, and sin(π/4) = 0.7071 gives R
            // = 7.071.
            if (dAngle > Math.PI)
                dAngle = Math.PI * 2.0 - dAngle;

            double sinAlpha = Math.Sin(dAngle / 2.0);
            double dRadius = this.Distance / 2.0;
            // When the sine is zero, as for θ = 0 or 2π, the radius stays at half the chord.
            if (sinAlpha != 0.0)
                dRadius /= sinAlpha;

            return dRadius;
        }

        protected override void CheckIntegrity(ModelIntegrityReport report)
        {
            base.CheckIntegrity(report);

            if (this.SweepAngle == null)
                report.AddLog(true/*bIsError*/, this, " : Missing SweepAngle.");
        }
    } 
}
