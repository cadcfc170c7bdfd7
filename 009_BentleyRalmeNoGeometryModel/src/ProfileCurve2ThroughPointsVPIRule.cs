/*
 * Defines a vertical curve of a profile from a start point, an end point and a vertical point of
 * intersection (VPI), built as a parabola or as a circular arc according to the curve geometry
 * option of the two-through-points base rule. The VPI is stored as an extra point entry beside the
 * base rule's start and end entries. ConstructCurve orders the two ends by increasing X and
 * replaces the VPI's X before building the curve, so only the VPI's Y is taken as entered.
 * ReverseRule mirrors the VPI along the plan element and then calls the base ReverseRule.
 */
using Bentley.RalmeNo.Geometry;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using Bentley.ECSystem.Logging;
using Bentley.Logging;
using Bentley.GeometryNET;
using System;

namespace Bentley.RalmeNo.GeometryModel
    {
    public class ProfileCurve2ThroughPointsVPIRule : ProfileCurve2ThroughPointsRule
        {
        /// <summary>
        /// Tag value under which the VPI entry is stored with AddEntry and read back with GetEntry.
        /// </summary>
        public enum EntryTag
            {
            VpiPoint = 11
            }

        protected ProfileCurve2ThroughPointsVPIRule()
            {
            }

        /// <summary>Create a new instance.</summary>
        internal static ProfileCurve2ThroughPointsVPIRule Create()
            {
            return new ProfileCurve2ThroughPointsVPIRule();
            }

        public ProfileCurve2ThroughPointsVPIRule(CivilModel civilModel, PointEntry startPoint, PointEntry endPoint, PointEntry vpiPoint, OptionEntry<ProfileCurveGeometry> curveGeometry, IPointEntity2dFactory factory)
            : base(civilModel, startPoint, endPoint, curveGeometry)
            {
            // Stores a shallow copy of the passed VPI entry, not the entry object itself, and
            // registers it before ConstructTargets so the VpiPoint property can find it.
            AddEntry((uint)EntryTag.VpiPoint, vpiPoint.ShallowCopy());

            ConstructTargets(factory);
            }

        public PointEntry VpiPoint
            {
            get { return (PointEntry)GetEntry((uint)EntryTag.VpiPoint); }
            }

        protected override ProfileElement ConstructCurve()
            {
            // Arc geometry goes to ConstructCircularArc, which computes its own VPI X; the rest of
            // this method builds a parabola.
            if (CurveGeometry.Value == ProfileCurveGeometry.ArcOfCircle)
                return ConstructCircularArc();

            DPoint3d vpi = VpiPoint.Value;
            DPoint3d endPt = EndPoint.Value;
            DPoint3d startPt = StartPoint.Value;
            // For the parabola the VPI is put midway between the ends in X: start X 100 and end X
            // 300 give VPI X 200, while the VPI's Y stays as entered.
            vpi.X = (startPt.X + endPt.X) * 0.5;

            // The parabola constructor gets the ends in increasing X order, so a start point lying
            // right of the end point is passed second.
            if (endPt.X < startPt.X)
                {
                return ProfileParabolaConstructor.createParabolaByEndPtsAndVpiPoint(endPt, startPt, vpi);
                }
            else
                {
                return ProfileParabolaConstructor.createParabolaByEndPtsAndVpiPoint(startPt, endPt, vpi);
                }
            }

        public ProfileElement ConstructCircularArc()
            {
            DPoint3d vpi = VpiPoint.Value;
            // The ends are swapped when the end lies left of the start, so startPt has the smaller
            // X; equal X values keep the given order.
            bool reverse = EndPoint.Value.X < StartPoint.Value.X;
            DPoint3d endPt = reverse ? StartPoint.Value : EndPoint.Value;
            DPoint3d startPt = reverse ? EndPoint.Value : StartPoint.Value;
            // The VPI keeps its Y and is moved to the X that is equally far from both ends, which
            // makes the arc symmetric about that X.
            vpi.X = VPIActualX(startPt, endPt, vpi);
            CircularArc circularArc = CircularArc.Create13(startPt, vpi, endPt);
            // A null arc or one sweeping more than a half turn makes the method return null;
            // otherwise only the ordered ends, the radius and the sweep angle go to
            // ProfileCircularArc.Create1.
            if (((circularArc != null) && (Math.Abs(circularArc.SweepAngle) <= Math.PI)))
                return ProfileCircularArc.Create1(startPt, endPt, circularArc.Radius, circularArc.SweepAngle);
            return null;
            }

        /// <summary>
        /// returns the projection of the VPI onto the (horizontal) axis of symmetry for isosceles circular arcs
        /// </summary>
        /// <remarks>given a VPI (x,y), and two more points A:(x1,y1), B:(x2,y2), this function returns a value
        /// X such that (X,y) is the closest point on the line {y=constant} that is equidistant from the points A and B
        /// </remarks>
        private double VPIActualX(DPoint3d startPoint, DPoint3d endPoint, DPoint3d vpiPoint)
            {
            double vpi_x = vpiPoint.X;
            double vpi_y = vpiPoint.Y;
            double a_x = startPoint.X;
            double a_y = startPoint.Y;
            double b_x = endPoint.X;
            double b_y = endPoint.Y;

            // a and b are the squared vertical gaps from the VPI level to each end, and c is the
            // difference of the squared end X values; equating the squared distances to A and B
            // cancels the X squared terms and leaves a linear equation in X.
            double a = (vpi_y - a_y) * (vpi_y - a_y);
            double b = (vpi_y - b_y) * (vpi_y - b_y);
            double c = b_x * b_x - a_x * a_x;
            // Worked case: A (0,0), B (10,2) and VPI Y 2 give a 4, b 0 and c 100, so X = 96 / 20 =
            // 4.8, and (4.8,2) lies 5.2 from both ends. Equal end X values make the divisor zero
            // and the result not finite.
            return ((b - a + c) / (2.0 * (b_x - a_x)));
            }

        public override void ReverseRule(object element)
            {
            // The plan element length is the span used to mirror X values; the argument is cast
            // with as, so anything that is not a ProfileEntity reaches GetPlanElementLength as
            // null.
            double planElementLength = GetPlanElementLength(element as ProfileEntity);

            DPoint3d vpiPt = VpiPoint.Value;
            // Mirrors the VPI about that span while keeping its Y, e.g. length 500 and VPI X 120
            // give X 380, and writes the result straight to the point element's coordinates.
            VpiPoint.PointElement.Coordinates = new DPoint3d(planElementLength - vpiPt.X, vpiPt.Y);

            base.ReverseRule(element);
            }

        protected override void CheckIntegrity(ModelIntegrityReport report)
            {
            // Runs the base checks first, then adds a log entry when the VPI entry cannot be
            // found.
            base.CheckIntegrity(report);

            //Vpi point
            if (VpiPoint == null)
                report.AddLog (true, this, " : Missing VpiPoint.");
            }

        internal class Logger
            {
            /// <summary>
            /// A single static logger for the class, shared by all instances.
            /// </summary>
            private static ILogger s_logger = LoggerManager.CreateLogger("Geometry.Model.ProfileCurve2ThroughPointsVPIRule");
            public static ILogger Log { get { return s_logger; } }
            }
        }
    }
