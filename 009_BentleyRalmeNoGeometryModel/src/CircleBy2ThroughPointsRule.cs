/*
 * Turns the radius from a subclass's GetRadius into a full circle through a start point and an end
 * point. It chooses between the two possible centers with a left or right side option.
 * ConstructCircle draws a circle of that radius around each point and intersects them, since every
 * intersection lies at that radius from both points. Neither constructor here calls
 * ConstructTargets; subclasses call it after adding their own entries.
 */
using System;

using Bentley.GeometryNET;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;


namespace Bentley.RalmeNo.GeometryModel
{
    public abstract class CircleBy2ThroughPointsRule : CircleRule, ISidedCircleRule
    {
        internal CircleBy2ThroughPointsRule() : base() { }

        public enum EntryTag : int
        {
            StartPoint = 0,
            EndPoint = 1,
        }

        /// <summary>
        /// Left is the default for instances made through the parameterless constructor. Both other
        /// constructors replace it with the passed option as given, without the ShallowCopy that
        /// the point entries get.
        /// </summary>
        private OptionEntry<CircleSide> m_circleSide = new OptionEntry<CircleSide>(CircleSide.Left);

        public CircleBy2ThroughPointsRule(CivilModel civilModel, RadiusParameter radius, PointEntry startPnt2d, PointEntry endPnt2d, OptionEntry<CircleSide> circleSide)
            : base(civilModel, radius)
        {
            base.AddEntry((uint)EntryTag.StartPoint, startPnt2d.ShallowCopy());
            base.AddEntry((uint)EntryTag.EndPoint, endPnt2d.ShallowCopy());

            m_circleSide = circleSide;
        }

        public CircleBy2ThroughPointsRule(CivilModel civilModel, PointEntry startPnt2d, PointEntry endPnt2d, OptionEntry<CircleSide> circleSide)
            : base(civilModel)
        {
            base.AddEntry((uint)EntryTag.StartPoint, startPnt2d.ShallowCopy());
            base.AddEntry((uint)EntryTag.EndPoint, endPnt2d.ShallowCopy());

            m_circleSide = circleSide;
        }

        public PointEntry StartPoint
        {
            get { return (PointEntry)base.GetEntry((uint)EntryTag.StartPoint); }
        }

        public PointEntry EndPoint
        {
            get { return (PointEntry)base.GetEntry((uint)EntryTag.EndPoint); }
        }

        public OptionEntry<CircleSide> Side
        {
            get { return m_circleSide; }
            set { m_circleSide = value; }
        }

        /// <summary>
        /// Planar distance from the x and y of both points, with any Z difference ignored. For
        /// example, (0,0,5) to (3,4,0) gives 5.
        /// </summary>
        protected double Distance
        {
            get
            {
                DPoint3d beg = this.StartPoint.PointElement.Coordinates;
                DPoint3d end = this.EndPoint.PointElement.Coordinates;

                return BCMath.Distance2d(beg.X, beg.Y, end.X, end.Y);
            }
        }

        public abstract double GetRadius();

        protected override CircularArc ConstructCircle()
        {
            DPoint3d xyzStart = this.StartPoint.PointElement.Coordinates;
            DPoint3d xyzEnd = this.EndPoint.PointElement.Coordinates;

            double dRadius = GetRadius();
            // A zero radius from a subclass means its inputs allow no circle.
            if (dRadius == 0.0)
                return null;

            CircularArc circStart = CircularArc.Create1(xyzStart, dRadius, 0.0, Math.PI * 2.0); // 360 degres
            CircularArc circEnd = CircularArc.Create1(xyzEnd, dRadius, 0.0, Math.PI * 2.0); // 360 degres
            LinearIntersectionCollection circIntCol = circStart.Intersect(circEnd);
            if (circIntCol.Count == 2)
            {
                // With the chord taken as +X, a positive XY cross product puts intersection 0 to
                // the left of the start-to-end direction. Left then takes item 0 and Right takes
                // item 1; when the cross product is zero or negative, the two items swap roles.
                double dCross1 = new DVector3d(xyzStart, xyzEnd).CrossProductXY(new DVector3d(xyzStart, circIntCol.Item(0).PointOn1.Coordinates));
                DPoint3d xyzCenter = circIntCol.Item(0).PointOn1.Coordinates;
                if (dCross1 > 0.0)
                {
                    xyzCenter = (CircleSide.Left == m_circleSide.Value) ? circIntCol.Item(0).PointOn1.Coordinates : circIntCol.Item(1).PointOn1.Coordinates;
                }
                else
                {
                    xyzCenter = (CircleSide.Right == m_circleSide.Value) ? circIntCol.Item(0).PointOn1.Coordinates : circIntCol.Item(1).PointOn1.Coordinates;
                }
                return CircularArc.Create1(xyzCenter, dRadius, 0.0, Math.PI * 2.0); // 360 degres
            }
            else if (circIntCol.Count == 1)
            {
                return CircularArc.Create1(circIntCol.Item(0).PointOn1.Coordinates, dRadius, 0.0, Math.PI * 2.0); // 360 degres
            }
            // Any other count, such as zero when the radius is less than half the chord, yields no
            // circle.
            return null;
        }

        protected override void CheckIntegrity(ModelIntegrityReport report)
        {
            base.CheckIntegrity(report);

            if (this.StartPoint == null)
                report.AddLog(true/*bIsError*/, this, " : Missing StartPoint.");

            if (this.EndPoint == null)
                report.AddLog(true/*bIsError*/, this, " : Missing EndPoint.");
        }
    } 
}
