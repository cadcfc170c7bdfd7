/*
 * Derives the radius of a circle through two points from a given arc length, then leaves building
 * the circle to the two-point base class. GetRadius solves sin(x) = k·x, where k is chord over
 * length and x is half the swept angle, and returns length / (2x). GetDeductedHand uses that
 * radius to choose between the two arcs around a center.
 */
using System;

using Bentley.GeometryNET;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.LinearGeometry;

namespace Bentley.RalmeNo.GeometryModel
{
    public class CircleBy2ThroughPointsLengthRule : CircleBy2ThroughPointsRule
    {
        protected CircleBy2ThroughPointsLengthRule() : base() { }

        internal static new CircleBy2ThroughPointsLengthRule Create()
        {
            return new CircleBy2ThroughPointsLengthRule();
        }

        public enum EntryTag : int
        {
            Length = 11
        }

        public CircleBy2ThroughPointsLengthRule(CivilModel civilModel, PointEntry startPnt2d, PointEntry endPnt2d, DistanceEntry length, OptionEntry<CircleSide> circleSide, IPointEntity2dFactory factory)
            : base(civilModel, startPnt2d, endPnt2d, circleSide)
        {
            base.AddEntry((uint)EntryTag.Length, length.ShallowCopy());

            ConstructTargets(factory);
        }

        public DistanceEntry Length
        {
            get { return (DistanceEntry)base.GetEntry((uint)EntryTag.Length); }
        }

        /// <summary>
        /// A zero radius returns Hand.Minus at once; otherwise both hands are tried, and Plus wins
        /// only when its arc length is strictly closer to Length, so a tie stays Minus.
        /// </summary>
        internal Hand GetDeductedHand(DPoint3d centerPoint)
        {
            Hand deducedHand = Hand.Minus;

            if (GetRadius() == 0.0)
                return deducedHand;

            DPoint3d xyzStart = this.StartPoint.PointElement.Coordinates;
            DPoint3d xyzEnd = this.EndPoint.PointElement.Coordinates;

            CircularArc circMinus = CircularArc.Create7(centerPoint, xyzStart, xyzEnd, Hand.Minus);
            CircularArc circPlus = CircularArc.Create7(centerPoint, xyzStart, xyzEnd, Hand.Plus);

            if (Math.Abs(circMinus.Length - this.Length.Value) > Math.Abs(circPlus.Length - this.Length.Value))
                deducedHand = Hand.Plus;

            return deducedHand;
        }

        /// <summary>
        /// Newton iteration for sin(x) - k·x = 0: step 0 starts from sqrt(6 - 6k), the root of the
        /// series form 1 - x²/6 = k, and each further step applies x - f(x)/f'(x) to the previous
        /// step's result.
        /// </summary>
        double fxN(int nIter, double k)
        {
            if (0 == nIter)
                return Math.Sqrt(6.0 - 6.0 * k);
            double xn0 = fxN(nIter - 1, k);
            return (xn0 - (Math.Sin(xn0) - k * xn0) / (Math.Cos(xn0) - k));
        }

        public override double GetRadius()
        {
            double dLength = this.Length.Value;
            double k1 = this.Distance / dLength;
            // A chord at least as long as the arc allows no circle, so 0 is returned, which the
            // base ConstructCircle turns into no circle.
            if (k1 >= 1.0) return 0.0;
            // Example: a half circle of radius 10 has chord 20 and length 31.416, so k = 0.6366;
            // the start guess is about 1.477, Newton moves it to π/2, and the radius comes out as
            // 31.416 / π = 10.
            double x = fxN(7, k1);

            if (x > 0.0)
                return (dLength / (2.0 * x));
            return (dLength / 2.0);
        }

        protected override void CheckIntegrity(ModelIntegrityReport report)
        {
            base.CheckIntegrity(report);

            if (this.Length == null)
                report.AddLog(true/*bIsError*/, this, " : Missing Length.");
        }

        internal override void Reverse()
        {
            base.Reverse();
        }
    } 
}
