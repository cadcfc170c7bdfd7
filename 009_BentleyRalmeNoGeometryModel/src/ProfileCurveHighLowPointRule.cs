/*
 * Builds a symmetric vertical curve from a start point and the curve's high or low point, as a
 * parabola or a circular arc according to the curve geometry option. ConstructCurve reflects the
 * start point across the high/low point's X to get the other end at the start's elevation. It then
 * orders the two ends by X and passes the high/low point as a point the curve must pass through.
 * ReverseRule mirrors both stored points along the plan element, so the reflected end becomes the
 * new start, and then calls the base ReverseRule.
 */
using Bentley.RalmeNo.Geometry;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using Bentley.ECSystem.Logging;
using Bentley.Logging;
using Bentley.GeometryNET;

namespace Bentley.RalmeNo.GeometryModel
    {
    public class ProfileCurveHighLowPointRule : ProfileCurveBaseRule
        {
        /// <summary>
        /// Tags under which the two point entries are stored and read back.
        /// </summary>
        public enum EntryTag
            {
            StartPoint = 1,
            HighLowPoint = 2
            }

        protected ProfileCurveHighLowPointRule()
            {
            }

        /// <summary>Create a new instance.</summary>
        internal static ProfileCurveHighLowPointRule Create()
            {
            return new ProfileCurveHighLowPointRule();
            }

        public ProfileCurveHighLowPointRule(CivilModel civilModel, PointEntry startPoint, PointEntry highLowPoint, OptionEntry<ProfileCurveGeometry> curveGeometry, IPointEntity2dFactory factory) : base(civilModel, curveGeometry)
            {
            // Both entries are stored as shallow copies and registered before ConstructTargets so
            // the StartPoint and HighLowPoint properties can find them.
            AddEntry((uint)EntryTag.HighLowPoint, highLowPoint.ShallowCopy());
            AddEntry((uint)EntryTag.StartPoint, startPoint.ShallowCopy());

            ConstructTargets(factory);
            }

        public PointEntry StartPoint
            {
            get { return (PointEntry)GetEntry((uint)EntryTag.StartPoint); }
            }

        public PointEntry HighLowPoint
            {
            get { return (PointEntry)GetEntry((uint)EntryTag.HighLowPoint); }
            }

        protected override ProfileElement ConstructCurve()
            {
            bool isCircle = (this.CurveGeometry.Value == ProfileCurveGeometry.ArcOfCircle);
            DPoint3d highLowPt = HighLowPoint.Value;
            DPoint3d startPt = StartPoint.Value;

            // Returns null when the elevation difference exceeds the horizontal one, i.e. a chord
            // steeper than 1:1; start (0,10) with high point (40,12) passes, since 2 is not above
            // 40.
            if (System.Math.Abs(startPt.Y - highLowPt.Y) > System.Math.Abs(startPt.X - highLowPt.X))
                return null;

            //Construct the other end point of the parabola
            DPoint3d endPt = new DPoint3d(highLowPt.X + (highLowPt.X - startPt.X), startPt.Y);
            // Both formulas give end X = 2 * highLowX - startX at the start's Y: start X 0 with
            // high point X 40 gives end X 80, and start X 100 with high point X 60 gives end X 20.
            if (startPt.X > highLowPt.X)
                {
                endPt = new DPoint3d(highLowPt.X - (startPt.X - highLowPt.X), startPt.Y);
                }

            // The ends are passed in increasing X order, and the high/low point is the through
            // point for both the parabola and the arc.
            if (endPt.X < startPt.X)
                {
                if (!isCircle)
                    return ProfileParabolaConstructor.createParabolaByEndPtsAndThruPoint(endPt, startPt, highLowPt);
                return new ProfileCircularArc(endPt, startPt, highLowPt);
                }
            else
                {
                if (!isCircle)
                    return ProfileParabolaConstructor.createParabolaByEndPtsAndThruPoint(startPt, endPt, highLowPt);
                return new ProfileCircularArc(startPt, endPt, highLowPt);
                }
            }

        public override void ReverseRule(object element)
            {
            double planElementLength = GetPlanElementLength(element as ProfileEntity);

            // Old coordinates are read before either point is rewritten, because the mirrored end
            // point is derived from both of them.
            DPoint3d highLowPt = HighLowPoint.PointElement.Coordinates;
            DPoint3d startPt = StartPoint.PointElement.Coordinates;
            DPoint3d endPt = new DPoint3d(highLowPt.X + (highLowPt.X - startPt.X), startPt.Y);
            HighLowPoint.PointElement.Coordinates = new DPoint3d(planElementLength - highLowPt.X, highLowPt.Y);
            // With length 100, start X 0 and high point X 40 the end lies at 80, so the high point
            // moves to 60 and the start to 20: the old end, mirrored, becomes the new start at the
            // start's Y.
            StartPoint.PointElement.Coordinates = new DPoint3d(planElementLength - endPt.X, endPt.Y);

            base.ReverseRule(element);
            }


        internal class Logger
            {
            private static ILogger s_logger = LoggerManager.CreateLogger("Geometry.Model.ProfileCurve2ThroughPointsVPIRule");

            public static ILogger Log
                {
                get { return s_logger; }
                }
            }
        }
    }
