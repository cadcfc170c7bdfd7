/*
 * Builds a connection between two linear elements made of a first arc leaving element1, an
 * optional connecting tangent line and a second arc reaching element2, each arc optionally flanked
 * by spirals. Callers set radii or a radius ratio, spiral and tangent parameters, start and/or end
 * points and a near point through write-only properties, then call GetSolution. GetSolution fixes
 * the first arc's center from the start point, then derives or searches for the second arc's
 * center. It hands both centers to CalculateElements, which uses CalculatePTAndPCPoints for the
 * tangent points and builds the candidate arcs and spirals. Spiral lengths and shifts from
 * GetSpiralValues are kept in fields shared by these methods.
 */
using Bentley.GeometryNET;
using System;
using System.Linq;
using Bentley.Logging;
using Bentley.ECSystem.Logging;
using System.Windows.Forms;

namespace Bentley.RalmeNo.LinearGeometry.ComplexConstructions
{
    /// <summary>
    /// Constructs a SCS-TS-CSC-S solution that connects from any type of first to any type of second element.
    /// </summary>
    public partial class SCSTSCSFromAnyToAnyConstructor
    {
        /// <summary>
        /// Gives the class a single logger, created through LoggerManager on the first read of Log
        /// and returned unchanged on every later read; creating a Logger instance does nothing.
        /// </summary>
        internal class Logger
        {
            public Logger()
            {
            }
            static ILogger s_logger;
            public static ILogger Log
            {
                get
                {
                    // A null field means Log has not been read yet; the string passed here is the
                    // category name of the created logger.
                    if (s_logger == null)
                        s_logger =
                            LoggerManager.CreateLogger(
                                "ComplexConstructions.SCSTSCSFromAnyToAnyConstructor");

                    return s_logger;
                }
            }
        }

        /// <summary>
        /// Both elements are replaced by Helpers.ExtendElement results at the start of each
        /// GetSolution call, and for an end-point-only input they are swapped, so after a call they
        /// need not be the objects passed to the constructor.
        /// </summary>
        private LinearElement element1;
        private LinearElement element2;
        /// <summary>
        /// Passed only to the first entrance spiral. The exit spiral at element2 and the spirals
        /// beside the connecting tangent are always built as Clothoid objects, and all shift values
        /// come from the BienenfeldType2 formulas in GetSpiralValues.
        /// </summary>
        private SpiralType m_spiralType;
        /// <summary>
        /// entranceSpiral1 sits between element1 and the first arc and exitSpiral2 between the
        /// second arc and element2; entranceSpiral2 and exitSpiral1 flank the connecting tangent,
        /// with entranceSpiral2 sized on arcRadius1 and exitSpiral1 on arcRadius2. A Type of None
        /// leaves that spiral out.
        /// </summary>
        private SpiralParameter entranceSpiral1;
        private SpiralParameter exitSpiral1;
        private SpiralParameter entranceSpiral2;
        private SpiralParameter exitSpiral2;
        /// <summary>
        /// Values below TOLERANCE2 are raised to TOLERANCE2 when GetSolution starts. GetSolution
        /// overwrites one or both when it derives them from the other radius or from radiusRatio,
        /// so after a call the fields hold the derived values.
        /// </summary>
        private double arcRadius1=0;
        private double arcRadius2=0;
        /// <summary>
        /// Its Type selects the search in GetSolution: for Direction the ParameterValue is the
        /// tangent's azimuth, for Length it is the tangent's length. GetSolution and
        /// CalculateElements may rewrite it to None.
        /// </summary>
        private TangentParameter connectingTangentParameter;
        /// <summary>
        /// startPoint is projected onto element1 to give the connection's first point; for an
        /// end-point-only input GetSolution copies endPoint into it after swapping the elements.
        /// </summary>
        private DPoint3d startPoint;
        private DPoint3d endPoint;
        private byte pointSet = 0;// 0 - no point set, 1 - start point set, 2 - end point set, 3 - both points set
        /// <summary>
        /// Set the first time an end-point-only call swaps the elements and never cleared, so a
        /// repeated call on the same instance keeps the swapped order instead of swapping back.
        /// </summary>
        private bool elementsSwapped = false;
        private byte radiusSet = 0;//0 - no radius, 1 - first arc radius set, 2 - second arc radius set, 3 - both radii set, 4 - radius ratio given
        /// <summary>
        /// Used only when radiusSet is exactly 4. GetSolution sets arcRadius1 to arcRadius2 times
        /// this value, so 2 makes the first arc twice the second.
        /// </summary>
        private double radiusRatio = 0;//the ratio of radius1 to radius2
        /// <summary>
        /// Chooses among candidate solutions. Its side of element1 sets the turning side, and in
        /// the one-point search the candidate whose offset from the normal line at the start point
        /// is closest to this point's offset wins.
        /// </summary>
        private DPoint3d nearPoint=new DPoint3d();
        /// <summary>
        /// Kept normalized by its setter. In the Length and None cases it decides whether travel
        /// follows element1's tangent direction at the start point or runs against it.
        /// </summary>
        private double approximateStartDirection = 0;
        /// <summary>
        /// Used as a very large distance, so the line built through the start point along
        /// element1's normal reaches far enough to act as an unbounded line.
        /// </summary>
        private const int RMAXI4 = int.MaxValue;
        private const double ARCLENGTH_TOLERANCE = 0.0001;
        /// <summary>
        /// Angle and offset tolerance: IsTtDirection accepts an arc only if its start heading
        /// matches within it, and GetProjectPoint accepts a point only if its offset matches the
        /// radius within it; radii below it are rejected in the ratio solve.
        /// </summary>
        private const double TOLERANCE = (1E-06);
        /// <summary>
        /// Smallest radius GetSolution allows. An unset radius (0) becomes this value, so a test
        /// such as arcRadius2 &gt; TOLERANCE2 is false for an unset radius.
        /// </summary>
        private const double TOLERANCE2 = 0.00001;
        /// <summary>
        /// Spirals built by the last GetSolution call. linExitSpiral2 also moves the end point
        /// handed to CalculateElements, and CalculateElements fills linEntranceSpiral2 and
        /// linExitSpiral1 when it picks a candidate.
        /// </summary>
        private Spiral linEntranceSpiral1 = null;
        private Spiral linExitSpiral1 = null;
        private Spiral linEntranceSpiral2 = null;
        private Spiral linExitSpiral2 = null;
        /// <summary>
        /// Length and shifts of the two spirals that flank the connecting tangent. GetSolution
        /// fills them through GetSpiralValues and CalculateElements and CalculatePTAndPCPoints read
        /// them. They stay 0 until a spiral is sized and keep their values between calls.
        /// </summary>
        private double entranceSpiral2Length = 0;
        private double entranceSpiral2RadialShift = 0;
        private double entranceSpiral2AbscissaShift = 0;
        private double exitSpiral1Length = 0;
        private double exitSpiral1RadialShift = 0;
        private double exitSpiral1AbscissaShift = 0;

        /// <summary>
        /// Could be used to construct a SCS-TS-CSC-S solution from any type of linear elements.
        /// </summary>
        /// <param name="element1">The first element of the connection.</param>
        /// <param name="element2">The second element of the connection.</param>
        /// <param name="spiralType">The type of the spirals to be used in the connection.</param>
        public SCSTSCSFromAnyToAnyConstructor(LinearElement element1, LinearElement element2, SpiralType spiralType)
        {
            this.element1 = element1;
            this.element2 = element2;
            this.m_spiralType = spiralType;
            // Both flag fields start at 0, meaning no point and no radius; each property setter
            // then adds its own bit.
            this.pointSet = 0;
            this.radiusSet = 0;
            // Every spiral and the connecting tangent start as None, so one that is never set is
            // left out of the solution.
            this.entranceSpiral1.Type = SpiralParameterType.None;
            this.entranceSpiral2.Type = SpiralParameterType.None;
            this.exitSpiral1.Type = SpiralParameterType.None;
            this.exitSpiral2.Type = SpiralParameterType.None;
            this.connectingTangentParameter.Type = TangentParameterType.None;
        }
        /// <summary>
        /// Could be used to construct a SCS-TS-CSC-S solution from any type of linear elements using clothoids.
        /// </summary>
        /// <param name="element1">The first element of the connection.</param>
        /// <param name="element2">The second element of the connection.</param>
        public SCSTSCSFromAnyToAnyConstructor(LinearElement element1, LinearElement element2) : this(element1, element2, SpiralType.Clothoid)
        { }
        /// <summary>
        /// Sets the spiral parameter for the entrance spiral of the first arc.
        /// </summary>
        public SpiralParameter EntranceSpiral1 { set { entranceSpiral1 = value; } }
        /// <summary>
        /// Sets the spiral parameter for the entrance spiral of the second arc.
        /// </summary>
        public SpiralParameter EntranceSpiral2 { set { entranceSpiral2 = value; } }
        /// <summary>
        /// Sets the spiral parameter for the exit spiral of the first arc.
        /// </summary>
        public SpiralParameter ExitSpiral1 { set { exitSpiral1 = value; } }
        /// <summary>
        /// Sets the spiral parameter for the exit spiral of the second arc.
        /// </summary>
        public SpiralParameter ExitSpiral2 { set { exitSpiral2 = value; } }
        /// <summary>
        /// Sets the radius of the first arc.
        /// </summary>
        public double ArcRadius1 {
            // Each setter ORs its bit into radiusSet without clearing the others. ArcRadius1 and
            // ArcRadius2 give 3, and adding RadiusRatio gives 7. The two-point branch of
            // GetSolution handles only 1, 2, 3 and 4 and returns null for any other value.
            set {
                this.arcRadius1 = value;
                this.radiusSet |= 1;
            } }
        /// <summary>
        /// Sets the radius of the second arc.
        /// </summary>
        public double ArcRadius2 {
            set {
                this.arcRadius2 = value;
                this.radiusSet |= 2;
            } }
        /// <summary>
        /// Sets the value of the ratio of the desired radii.
        /// </summary>
        public double RadiusRatio {
            set {
                this.radiusRatio = value;
                this.radiusSet |= 4;
            } }
        /// <summary>
        /// Sets the value of  the tangent parameter, which connects the arcs.
        /// </summary>
        public TangentParameter ConnectingTangentParameter { set { this.connectingTangentParameter = value; } }
        /// <summary>
        /// Sets the start point of the connection.
        /// </summary>
        public DPoint3d StartPoint {
            // pointSet accumulates bits: StartPoint alone gives 1, EndPoint alone 2, both 3.
            // GetSolution returns null while it is 0.
            set {
                this.startPoint = value;
                this.pointSet |= 1;
            } }
        /// <summary>
        /// Sets the end point of the connection.
        /// </summary>
        public DPoint3d EndPoint {
            set {
                this.endPoint = value;
                this.pointSet |= 2;
            } }
        /// <summary>
        /// a point that identifies a specific computation of a set of possible solutions.
        /// </summary>
        public DPoint3d NearPoint{ set { nearPoint = value; } }
        /// <summary>
        /// Sets the start direction of the connection.
        /// </summary>
        public double ApproximateStartDirection { set { approximateStartDirection = value; approximateStartDirection = BCMath.NormalizeAngle(approximateStartDirection); } }
        /// <summary>
        /// Returns the assembled connection or null. It extends both elements and fixes the first
        /// arc's center at arcRadius1 from the projected start point, on the near point's side.
        /// With both points it derives missing radii and the second center directly. With one point
        /// it searches an offset of element2 for second-center candidates and keeps the one nearest
        /// the near point. sameSide picks which side of element2 holds the second center. The two
        /// adjust flags go to ConstructSolution, swapped for end-point-only input.
        /// </summary>
        public LinearElement GetSolution(bool sameSide, bool adjustElement1, bool adjustElement2)
        {
            // If either element cannot be extended, the call ends with null before any radius or
            // point handling.
            element1 = Helpers.ExtendElement(element1);
            if (element1 == null)
                return null;
            element2 = Helpers.ExtendElement(element2);
            if (element2 == null)
                return null;
            Spiral exitSpiralStart = null;
            Spiral resultEntranceSpiral2 = null;
            Spiral resultExitSpiral1 = null;
            bool isP1Calculated = true;
            bool isP2Calculated = true;
            bool isTangentCounterClockWise = true;
            double yTangentDirection = 0;
            double direction;
            LinearPoint x, y;
            x = y = null;
            CircularArc firstArc = null;
            CircularArc secondArc = null;
            Line tangent = null;
            // Clamping keeps the later divisions and spiral formulas away from a zero radius; an
            // unset radius becomes 0.00001.
            if (arcRadius1 < TOLERANCE2)
                arcRadius1 = TOLERANCE2;
            if (arcRadius2 < TOLERANCE2)
                arcRadius2 = TOLERANCE2;
            // With only an end point the problem is mirrored: element2 becomes the starting
            // element, the end point serves as the start point, and the adjust flags are swapped
            // to follow their elements.
            if(pointSet == 2)
            {
                if (!elementsSwapped)
                {
                    LinearElement temp = element1;
                    element1 = element2;
                    element2 = temp;
                    elementsSwapped = true;
                }
                this.startPoint = this.endPoint;
                bool te = adjustElement1;
                adjustElement1 = adjustElement2;
                adjustElement2 = te;
            }
            // x is the start of the connection on element1 and np the foot of the near point.
            // nearSideOfLine tells which side of element1's tangent at np the near point lies on.
            x = element1.ProjectPointOnPerpendicular(this.startPoint);
            LinearPoint np = element1.ProjectPointOnPerpendicular(nearPoint);
            int nearSideOfLine = BCMath.SideOfLine2d(this.nearPoint.X, this.nearPoint.Y, np.Coordinates.X, np.Coordinates.Y, np.Coordinates.X + np.Tangent.X, np.Coordinates.Y + np.Tangent.Y);
            double az;
            // az is the normal at x chosen by that side: the tangent direction minus a right angle
            // when the side is 1, plus a right angle otherwise.
            if (nearSideOfLine == 1)
                az = x.TangentDirection - BCConversion.dc_piover2;
            else
                az = x.TangentDirection + BCConversion.dc_piover2;
            // pointTemp starts as the first arc's center, arcRadius1 from x along az; an entrance
            // spiral moves it below.
            double ayLat, ayLon;
            BCMath.LocateByDistanceDirection2d(out ayLat, out ayLon,
                x.Coordinates.X, x.Coordinates.Y, arcRadius1, az);
            DPoint3d pointTemp = new DPoint3d(ayLat, ayLon);
            // This first pass sets isP1Calculated, which records whether travel runs within 90
            // degrees of element1's tangent at x. The second half of each test covers angles close
            // across the zero direction: tangent 10 and direction 350 degrees differ by 340, yet
            // lie 20 apart, so they count as within 90.
            if (pointSet == 3)
            {
                y = element2.ProjectPointOnPerpendicular(this.endPoint);

                // With both points, the chord from x to the projected end point gives the travel
                // direction.
                direction = BCMath.Direction2d(x.Coordinates.X, x.Coordinates.Y, y.Coordinates.X,
                    y.Coordinates.Y);
                if (Math.Abs(BCMath.NormalizeAngle(direction) -
                             BCMath.NormalizeAngle(x.TangentDirection)) < BCConversion.dc_piover2 ||
                    Math.Abs(BCMath.NormalizeAngle(direction) -
                             BCMath.NormalizeAngle(x.TangentDirection)) > 3 * BCConversion.dc_piover2)
                {
                    isP1Calculated = true;
                }
                else
                {
                    isP1Calculated = false;
                }
            }
            else
            {
                bool av;
                // With one point the reference depends on the tangent type: the direction to the
                // near point for Direction, approximateStartDirection for Length or None. Any
                // other type leaves isP1Calculated at true.
                if (pointSet == 2 || pointSet == 1)
                    av = true;
                else
                    av = false;
                if (av)
                {
                    if (connectingTangentParameter.Type == TangentParameterType.Direction)
                    {
                        direction = BCMath.Direction2d(x.Coordinates.X, x.Coordinates.Y, nearPoint.X,
                            nearPoint.Y);
                        if (Math.Abs(BCMath.NormalizeAngle(direction) -
                                     BCMath.NormalizeAngle(x.TangentDirection)) < BCConversion.dc_piover2 ||
                            Math.Abs(BCMath.NormalizeAngle(direction) -
                                     BCMath.NormalizeAngle(x.TangentDirection)) > 3 * BCConversion.dc_piover2)
                        {
                            isP1Calculated = true;
                        }
                        else
                        {
                            isP1Calculated = false;
                        }
                    }
                    else if (connectingTangentParameter.Type == TangentParameterType.Length || connectingTangentParameter.Type == TangentParameterType.None)
                    {
                        if (Math.Abs(approximateStartDirection - BCMath.NormalizeAngle(x.TangentDirection)) < BCConversion.dc_piover2 ||
                                    Math.Abs(approximateStartDirection - BCMath.NormalizeAngle(x.TangentDirection)) > 3 * BCConversion.dc_piover2)
                        {
                            isP1Calculated = true;
                        }
                        else
                        {
                            isP1Calculated = false;
                        }
                    }
                }
            }
            // The turning sense comes from travel direction and near side together: forward travel
            // with the near point on side 1, or backward travel with it on the other side, turns
            // counterclockwise.
            if (isP1Calculated && nearSideOfLine == 1 || !isP1Calculated && nearSideOfLine != 1) //rotate left
            {
                isTangentCounterClockWise = true;
            }
            else if (isP1Calculated && nearSideOfLine != 1 || !isP1Calculated && nearSideOfLine == 1) //rotate right
            {
                isTangentCounterClockWise = false;
            }
            // An entrance spiral runs from x along element1's tangent or its reverse, as
            // isP1Calculated decides, with a hand that mirrors with the side. The center then
            // moves to arcRadius1 from the spiral's end, a right angle from the spiral's end
            // tangent toward the turn.
            if (entranceSpiral1.Type != SpiralParameterType.None)
            {
                double spiralLength, radialShift, abscissaShift;
                GetSpiralValues(this.entranceSpiral1, arcRadius1, out spiralLength, out radialShift, out abscissaShift);

                double offsetAngle;
                if (isP1Calculated && nearSideOfLine == 1)
                {
                    linEntranceSpiral1 = new Spiral(x.Coordinates, 0, arcRadius1, spiralLength,
                        x.TangentDirection, m_spiralType, Hand.Right);
                    offsetAngle = linEntranceSpiral1.EndPoint.TangentDirection - BCConversion.dc_piover2;
                }
                else if (!isP1Calculated && nearSideOfLine == 1)
                {
                    linEntranceSpiral1 = new Spiral(x.Coordinates, 0, arcRadius1, spiralLength,
                        x.TangentDirection + BCConversion.dc_pi, m_spiralType, Hand.Left);
                    offsetAngle = linEntranceSpiral1.EndPoint.TangentDirection + BCConversion.dc_piover2;
                }
                else if (isP1Calculated && nearSideOfLine != 1)
                {
                    linEntranceSpiral1 = new Spiral(x.Coordinates, 0, arcRadius1, spiralLength,
                        x.TangentDirection, m_spiralType, Hand.Left);
                    offsetAngle = linEntranceSpiral1.EndPoint.TangentDirection + BCConversion.dc_piover2;
                }
                else
                {
                    linEntranceSpiral1 = new Spiral(x.Coordinates, 0, arcRadius1, spiralLength,
                        x.TangentDirection + BCConversion.dc_pi, m_spiralType, Hand.Right);
                    offsetAngle = linEntranceSpiral1.EndPoint.TangentDirection - BCConversion.dc_piover2;
                }
                double pyLat2, pyLon2;
                BCMath.LocateByDistanceDirection2d(out pyLat2, out pyLon2,
                    linEntranceSpiral1.EndPoint.Coordinates.X, linEntranceSpiral1.EndPoint.Coordinates.Y,
                    arcRadius1, offsetAngle);
                pointTemp = new DPoint3d(pyLat2, pyLon2);
            }

            // nearSideOfLine2 records which side of element2 the start point x lies on; together
            // with sameSide it picks the side of element2 that holds the second center.
            LinearPoint alongPoint = element2.ProjectPointOnPerpendicular(x.Coordinates);
            int nearSideOfLine2 = BCMath.SideOfLine2d(x.Coordinates.X, x.Coordinates.Y, alongPoint.Coordinates.X,
                alongPoint.Coordinates.Y, alongPoint.Coordinates.X + alongPoint.Tangent.X,
                alongPoint.Coordinates.Y + alongPoint.Tangent.Y);
            // yp1 and yp2 lie int.MaxValue away from x in both senses of az, so l1 stands for the
            // whole normal line through x. possibilityDistance is the near point's offset from
            // that line, the reference for choosing between candidates.
            double ax, ay;
            BCMath.LocateByDistanceDirection2d(out ax, out ay,
                x.Coordinates.X, x.Coordinates.Y, RMAXI4, az);
            DPoint3d yp1 = new DPoint3d(ax, ay);
            BCMath.LocateByDistanceDirection2d(out ax, out ay,
                x.Coordinates.X, x.Coordinates.Y, RMAXI4,
                az + BCConversion.dc_pi);
            DPoint3d yp2 = new DPoint3d(ax, ay);
            Line l1 = new Line(yp1, yp2);
            double possibilityDistance = l1.ProjectPointOnPerpendicular(nearPoint).Offset;
            // Both points known: y is fixed, so only the missing radii and the second center
            // remain to be found.
            if (this.pointSet == 3)
            {
                y = element2.ProjectPointOnPerpendicular(this.endPoint);

                direction = BCMath.Direction2d(x.Coordinates.X, x.Coordinates.Y, y.Coordinates.X,
                    y.Coordinates.Y);
                if (Math.Abs(BCMath.NormalizeAngle(direction) -
                             BCMath.NormalizeAngle(x.TangentDirection)) < BCConversion.dc_piover2 ||
                    Math.Abs(BCMath.NormalizeAngle(direction) -
                             BCMath.NormalizeAngle(x.TangentDirection)) > 3 * BCConversion.dc_piover2)
                {
                    isP1Calculated = true;
                }
                else
                {
                    isP1Calculated = false;
                }
                // sameSidePoint chooses the normal at y along which the second center lies: y's
                // tangent minus a right angle when true, plus a right angle when false.
                bool sameSidePoint;
                if (sameSide == true && nearSideOfLine2 == 1 ||
                    sameSide == false && nearSideOfLine2 == -1)
                {
                    sameSidePoint = true;
                }
                else
                {
                    sameSidePoint = false;
                }
                if (sameSidePoint) //rotate left
                    yTangentDirection = y.TangentDirection - BCConversion.dc_piover2;
                else //rotate right
                    yTangentDirection = y.TangentDirection + BCConversion.dc_piover2;
                // Without a tangent the formulas below use a tangent length of 0.
                if (connectingTangentParameter.Type == TangentParameterType.None)
                    connectingTangentParameter.ParameterValue = 0;
                DPoint3d pp;
                // Only arcRadius1 given. For centers joined across a tangent of length t, their
                // distance squared is (r1+r2)^2 + t^2. With the second center on y's normal, d the
                // distance from the first center to y and angle between that normal and the
                // direction to the first center, this gives r2 = (d^2 - t^2 - r1^2) / (2 (r1 + d
                // cos angle)). Example: d=100, t=0, r1=30, angle 0 gives r2 = 9100/260 = 35,
                // centers 65 apart.
                if (this.radiusSet == 1)
                {
                    // The radius solve only knows a tangent length, so a Direction or other
                    // tangent type ends the call.
                    if (this.connectingTangentParameter.Type != TangentParameterType.None && this.connectingTangentParameter.Type != TangentParameterType.Length)
                        return null;

                    double centerDistance = BCMath.Distance2d(pointTemp.X, pointTemp.Y, y.Coordinates.X, y.Coordinates.Y);
                    double centerDirection = BCMath.Direction2d(y.Coordinates.X, y.Coordinates.Y, pointTemp.X, pointTemp.Y);
                    double angle = BCMath.NormalizeAngle(BCMath.NormalizeAngle(centerDirection) - BCMath.NormalizeAngle(yTangentDirection));
                    // Folding into 0..pi makes the angle the unsigned one between the two
                    // directions; 300 degrees becomes 60.
                    if (angle > BCConversion.dc_pi)
                    {
                        angle = BCConversion.dc_2pi - angle;
                    }
                    double tangentLength = this.connectingTangentParameter.ParameterValue;
                    this.arcRadius2 = 0.5 * (centerDistance * centerDistance - tangentLength * tangentLength - this.arcRadius1 * this.arcRadius1) / (this.arcRadius1 + centerDistance * Math.Cos(angle));
                    // A negative radius describes no arc, so the call fails.
                    if (this.arcRadius2 < 0d)
                    {
                        return null;
                    }

                    BCMath.LocateByDistanceDirection2d(out ax, out ay,
                        y.Coordinates.X, y.Coordinates.Y, arcRadius2, yTangentDirection);
                    pp = new DPoint3d(ax, ay);
                }
                else if (this.radiusSet == 2)
                {
                    // Only arcRadius2 given: the same relation with the roles swapped solves
                    // arcRadius1 from the second center on y's normal, x and az, and the first
                    // center is then placed again from x.
                    if (this.connectingTangentParameter.Type != TangentParameterType.None && this.connectingTangentParameter.Type != TangentParameterType.Length)
                        return null;
                    BCMath.LocateByDistanceDirection2d(out ax, out ay,
                        y.Coordinates.X, y.Coordinates.Y, arcRadius2, yTangentDirection);
                    pp = new DPoint3d(ax, ay);

                    double centerDistance = BCMath.Distance2d(pp.X, pp.Y, x.Coordinates.X, x.Coordinates.Y);
                    double centerDirection = BCMath.Direction2d(x.Coordinates.X, x.Coordinates.Y, pp.X, pp.Y);
                    double angle = BCMath.NormalizeAngle(BCMath.NormalizeAngle(centerDirection) - BCMath.NormalizeAngle(az));
                    if (angle > BCConversion.dc_pi)
                    {
                        angle = BCConversion.dc_2pi - angle;
                    }
                    double tangentLength = this.connectingTangentParameter.ParameterValue;
                    this.arcRadius1 = 0.5 * (centerDistance * centerDistance - tangentLength * tangentLength - this.arcRadius2 * this.arcRadius2) / (this.arcRadius2 + centerDistance * Math.Cos(angle));
                    if (this.arcRadius1 < 0d)
                    {
                        return null;
                    }

                    BCMath.LocateByDistanceDirection2d(out ax, out ay,
                        x.Coordinates.X, x.Coordinates.Y, arcRadius1, az);
                    pointTemp = new DPoint3d(ax, ay);
                }
                else if (this.radiusSet == 3)
                {
                    // Both radii given: each center lies its radius from its point along that
                    // point's normal, and an exit spiral at y moves the second center.
                    BCMath.LocateByDistanceDirection2d(out ax, out ay,
                        y.Coordinates.X, y.Coordinates.Y, arcRadius2, yTangentDirection);
                    pp = new DPoint3d(ax, ay);
                    // isP2Calculated tests whether the direction from element1 back toward x runs
                    // with element2's tangent at y. With the side it picks the spiral's heading
                    // and hand, as for the entrance spiral, and the center ends up arcRadius2 from
                    // the spiral's end.
                    if (this.exitSpiral2.Type != SpiralParameterType.None)
                    {
                        LinearPoint y1 = element1.ProjectPointOnPerpendicular(y.Coordinates);
                        direction = BCMath.Direction2d(y1.Coordinates.X, y1.Coordinates.Y,
                            x.Coordinates.X, x.Coordinates.Y);
                        if (Math.Abs(BCMath.NormalizeAngle(direction) -
                                     BCMath.NormalizeAngle(y.TangentDirection)) < BCConversion.dc_piover2 ||
                            Math.Abs(BCMath.NormalizeAngle(direction) -
                                     BCMath.NormalizeAngle(y.TangentDirection)) > 3 * BCConversion.dc_piover2)
                        {
                            isP2Calculated = true;
                        }
                        else
                        {
                            isP2Calculated = false;
                        }
                        double spiralLength, radialShift, abscissaShift;
                        GetSpiralValues(exitSpiral2, arcRadius2, out spiralLength,
                            out radialShift, out abscissaShift);
                        double offsetAngle;
                        if (isP2Calculated && nearSideOfLine2 == 1)
                        {
                            this.linExitSpiral2 = new Clothoid(y.Coordinates, 0, arcRadius2, spiralLength,
                                y.TangentDirection, Hand.Right);
                            offsetAngle = this.linExitSpiral2.EndPoint.TangentDirection - BCConversion.dc_piover2;
                        }
                        else if (!isP2Calculated && nearSideOfLine2 == 1)
                        {
                            this.linExitSpiral2 = new Clothoid(y.Coordinates, 0, arcRadius2, spiralLength,
                                y.TangentDirection + BCConversion.dc_pi, Hand.Left);
                            offsetAngle = this.linExitSpiral2.EndPoint.TangentDirection + BCConversion.dc_piover2;
                        }
                        else if (isP2Calculated && nearSideOfLine2 != 1)
                        {
                            this.linExitSpiral2 = new Clothoid(y.Coordinates, 0, arcRadius2, spiralLength,
                                y.TangentDirection, Hand.Left);
                            offsetAngle = this.linExitSpiral2.EndPoint.TangentDirection + BCConversion.dc_piover2;
                        }
                        else
                        {
                            this.linExitSpiral2 = new Clothoid(y.Coordinates, 0, arcRadius2, spiralLength,
                                y.TangentDirection + BCConversion.dc_pi, Hand.Right);
                            offsetAngle = this.linExitSpiral2.EndPoint.TangentDirection - BCConversion.dc_piover2;
                        }

                        BCMath.LocateByDistanceDirection2d(out ax, out ay,
                            this.linExitSpiral2.EndPoint.Coordinates.X, this.linExitSpiral2.EndPoint.Coordinates.Y, arcRadius2,
                            offsetAngle);
                        pp = new DPoint3d(ax, ay);
                    }
                }
                else if (this.radiusSet == 4)
                {
                    // Ratio given: a tangent length below TOLERANCE or an Unspecified type is
                    // turned into None with value 0, which rewrites the field for later calls too.
                    if (this.connectingTangentParameter.Type == TangentParameterType.Length && Math.Abs(this.connectingTangentParameter.ParameterValue) < TOLERANCE || this.connectingTangentParameter.Type == TangentParameterType.Unspecified)
                    {
                        this.connectingTangentParameter.Type = TangentParameterType.None;
                        this.connectingTangentParameter.ParameterValue = 0;
                    }

                    // tac is the unsigned angle between the chord x to y and the first arc's
                    // normal az, tobnd the angle between the reversed chord and y's normal;
                    // direction still holds the chord azimuth computed above.
                    double tac = BCMath.NormalizeAngle(BCMath.NormalizeAngle(direction) - BCMath.NormalizeAngle(az));
                    if (tac > BCConversion.dc_pi)
                    {
                        tac = BCConversion.dc_2pi - tac;
                    }
                    double tobnd = BCMath.NormalizeAngle(BCMath.NormalizeAngle(direction + BCConversion.dc_pi) - BCMath.NormalizeAngle(yTangentDirection));
                    if (tobnd > BCConversion.dc_pi)
                    {
                        tobnd = BCConversion.dc_2pi - tobnd;
                    }
                    double x1x2 = BCMath.Distance2d(x.Coordinates.X, x.Coordinates.Y, y.Coordinates.X, y.Coordinates.Y);
                    double lambda;
                    // When tobnd is near zero the second center lies on the chord and the relation
                    // is linear: r2 = (x1x2^2 - t^2) / (2 x1x2 (1 + radiusRatio)). Example:
                    // x1x2=100, t=0, ratio 1 gives r2 = 25 and r1 = 25.
                    if (Math.Abs(tobnd) < TOLERANCE) //alpha2=pi 
                    {
                        this.arcRadius2 = 0.5 * (x1x2 * x1x2 - Math.Pow(this.connectingTangentParameter.ParameterValue, 2)) / (x1x2 * (1 + this.radiusRatio));
                        if (this.arcRadius2 < 0d)
                        {
                            return null;
                        }
                    }
                    else
                    {
                        // Otherwise arcRadius2 solves A r^2 + N r + c = 0, with A and N built from
                        // the two angles, lambda and the ratio, and c = x1x2^2 - t^2.
                        lambda = this.radiusRatio * Math.Sin(tac) / Math.Sin(tobnd);
                        double cosMu = (lambda * Math.Cos(tobnd) - this.radiusRatio * Math.Cos(tac)) / (1 + lambda);
                        double A = (1 + lambda) * (1 + lambda) * (1 + cosMu * cosMu - 2 * cosMu * Math.Cos(tobnd)) - (1 + this.radiusRatio) * (1 + this.radiusRatio);
                        double N = 2 * x1x2 * (1 + lambda) * (cosMu - Math.Cos(tobnd));
                        double c = x1x2 * x1x2 - Math.Pow(this.connectingTangentParameter.ParameterValue, 2);

                        // With A near zero the equation is linear, r = -c/N, and a result below
                        // TOLERANCE fails.
                        if (Math.Abs(A) < TOLERANCE)
                        {
                            this.arcRadius2 = -c / N;
                            if (this.arcRadius2 < TOLERANCE)
                            {
                                return null;
                            }
                        }
                        else
                        {
                            // A negative discriminant has no real radius. The root with +sqrt is
                            // tried first and the first one above TOLERANCE is kept; if neither
                            // is, the call fails.
                            if (N * N - 4 * A * c < 0)
                            {
                                return null;
                            }
                            double oo = Math.Sqrt(N * N - 4 * A * c);
                            double r1 = (-N + oo) / (2 * A);
                            double r2 = (-N - oo) / (2 * A);
                            if (r1 > TOLERANCE)
                            {
                                this.arcRadius2 = r1;
                            }
                            else if (r2 > TOLERANCE)
                            {
                                this.arcRadius2 = r2;
                            }
                            else
                            {
                                return null;
                            }
                        }
                    }
                    // radiusRatio is the first radius over the second; both centers are then
                    // placed from x and y along their normals.
                    this.arcRadius1 = this.arcRadius2 * this.radiusRatio;

                    BCMath.LocateByDistanceDirection2d(out ax, out ay,
                        x.Coordinates.X, x.Coordinates.Y, arcRadius1, az);
                    pointTemp = new DPoint3d(ax, ay);
                    BCMath.LocateByDistanceDirection2d(out ax, out ay,
                        y.Coordinates.X, y.Coordinates.Y, arcRadius2, yTangentDirection);
                    pp = new DPoint3d(ax, ay);
                }
                else
                {
                    return null;
                }

                // The second arc ends at y, or at the exit spiral's end when there is one.
                DPoint3d P2 = y.Coordinates;
                if (linExitSpiral2 != null)
                    P2 = linExitSpiral2.EndPoint.Coordinates;
                // The tangent-side spirals are sized only now, once the radii are final, because
                // CalculateElements reads these shared fields; a None spiral leaves its fields as
                // they were.
                if (this.entranceSpiral2.Type != SpiralParameterType.None)
                {
                    GetSpiralValues(this.entranceSpiral2, arcRadius1, out entranceSpiral2Length, out entranceSpiral2RadialShift, out entranceSpiral2AbscissaShift);
                }
                if (this.exitSpiral1.Type != SpiralParameterType.None)
                {
                    GetSpiralValues(this.exitSpiral1, arcRadius2, out exitSpiral1Length, out exitSpiral1RadialShift, out exitSpiral1AbscissaShift);
                }

                // CalculateElements fails when the centers are too close for the tangent and
                // spirals or when no candidate arc leaves the start in the travel sense; either
                // gives null.
                if (this.CalculateElements(pointTemp, pp, P2, isP1Calculated, isTangentCounterClockWise, out firstArc, out secondArc, out tangent, out resultEntranceSpiral2, out resultExitSpiral1))
                    return ConstructSolution(x, y, adjustElement1, adjustElement2, firstArc, secondArc, tangent);
                return null;

            }
            else if (this.pointSet == 1 || this.pointSet == 2)
            {
                // Only one point known: the second center must lie on an offset of element2 at
                // arcRadius2 plus the exit spiral's radial shift, so candidates come from
                // intersecting that offset with a curve built from the first arc.
                double bestDistance = 0;
                double exitSpiral2RadialShift = 0;
                double exitSpiral2AbscissaShift = 0;
                double exitSpiral2Length = 0;
                // An unset arcRadius2 stays at TOLERANCE2 and fails this test, leaving the
                // exit-spiral values at 0.
                if (arcRadius2 > TOLERANCE2)
                {
                    this.GetSpiralValues(this.exitSpiral2, arcRadius2, out exitSpiral2Length, out exitSpiral2RadialShift, out exitSpiral2AbscissaShift);
                }
                LinearElement offsetElement;
                // The offset's sign puts it on the side chosen by sameSide and the start point's
                // side of element2; an offset that cannot be built gives null.
                if (sameSide == true && nearSideOfLine2 == 1 ||
                        sameSide == false && nearSideOfLine2 == -1)
                {
                    offsetElement = element2.GetOffsetElement(arcRadius2 + exitSpiral2RadialShift);
                }
                else
                {
                    offsetElement = element2.GetOffsetElement(-(arcRadius2 + exitSpiral2RadialShift));
                }
                if (offsetElement == null)
                    return null;
                // Direction: the connecting tangent has a fixed azimuth. The first arc is swept
                // from x until its heading points that way, then second centers are searched along
                // a line in that azimuth.
                if (connectingTangentParameter.Type == TangentParameterType.Direction)
                {
                    bool isStartDirectionSet = false;
                    double tangentDirection = this.connectingTangentParameter.ParameterValue;
                    if (this.pointSet == 2)
                    {
                        // The elements were swapped for an end-point-only input, so the tangent
                        // direction is reversed to keep the same travel sense.
                        tangentDirection = tangentDirection + BCConversion.dc_pi;
                    }
                    direction = BCMath.Direction2d(x.Coordinates.X, x.Coordinates.Y, nearPoint.X,
                            nearPoint.Y);
                    if (Math.Abs(BCMath.NormalizeAngle(direction) -
                                BCMath.NormalizeAngle(x.TangentDirection)) < BCConversion.dc_piover2 ||
                            Math.Abs(BCMath.NormalizeAngle(direction) -
                                BCMath.NormalizeAngle(x.TangentDirection)) > 3 * BCConversion.dc_piover2)
                    {
                        isP1Calculated = true;
                    }
                    else
                    {
                        isP1Calculated = false;
                    }
                    // isStartDirectionSet sets the first arc's turning sense from side and travel
                    // direction; a nearSideOfLine that is neither 1 nor -1 leaves it false.
                    if (nearSideOfLine == 1 && isP1Calculated)
                    {
                        isStartDirectionSet = false;
                    }
                    else if (nearSideOfLine == 1 && !isP1Calculated)
                    {
                        isStartDirectionSet = true;
                    }
                    else if (nearSideOfLine == -1 && isP1Calculated)
                    {
                        isStartDirectionSet = true;
                    }
                    else if (nearSideOfLine == -1 && !isP1Calculated)
                    {
                        isStartDirectionSet = false;
                    }
                    double startDirection;
                    // arcStartDirection is the radius direction from the center to x. Where the
                    // arc's heading equals tangentDirection, the radius points a right angle away:
                    // minus for a counterclockwise sweep, plus for clockwise.
                    double arcStartDirection = BCMath.Direction2d(pointTemp.X, pointTemp.Y,
                                x.Coordinates.X, x.Coordinates.Y);
                    if (isStartDirectionSet)
                        startDirection = BCMath.NormalizeAngle(tangentDirection - BCConversion.dc_piover2);
                    else
                        startDirection = BCMath.NormalizeAngle(tangentDirection + BCConversion.dc_piover2);
                    double sweepAngle;
                    // The sweep is taken counterclockwise in 0..2pi, then made negative for
                    // clockwise. Example: from 350 to 10 degrees gives 360 + (10 - 350) = 20
                    // degrees, or -340 clockwise.
                    if (arcStartDirection > startDirection)
                        sweepAngle = BCConversion.dc_2pi + (startDirection - arcStartDirection);
                    else
                        sweepAngle = startDirection - arcStartDirection;
                    if (!isStartDirectionSet)
                        sweepAngle = sweepAngle - BCConversion.dc_2pi;
                    firstArc = new CircularArc(pointTemp, arcRadius1, arcStartDirection, sweepAngle);
                    // pointTemp1 lies arcRadius2 beyond the first arc's end on the same radius.
                    // The line through it in tangentDirection holds every second center whose
                    // circle touches the tangent leaving that arc end.
                    direction = BCMath.Direction2d(pointTemp.X, pointTemp.Y,
                                firstArc.EndPoint.Coordinates.X, firstArc.EndPoint.Coordinates.Y);
                    BCMath.LocateByDistanceDirection2d(out ax, out ay,
                                firstArc.EndPoint.Coordinates.X, firstArc.EndPoint.Coordinates.Y, arcRadius2, direction);
                    DPoint3d pointTemp1 = new DPoint3d(ax, ay);
                    Line secondArcLine = Line.Create4(pointTemp1, tangentDirection);
                    // Each intersection with element2's offset is a candidate second center;
                    // GetProjectPoint must confirm a foot on element2 at exactly that offset, and
                    // candidates without one are skipped.
                    LinearIntersectionCollection intersectionsCollection = offsetElement.Intersect(secondArcLine);
                    int count = 0;
                    if (intersectionsCollection.Count != 0)
                    {
                        DPoint3d[] intersections = new DPoint3d[intersectionsCollection.Count];
                        int i = 0;
                        foreach (LinearIntersection inter in intersectionsCollection)
                        {
                            intersections[i++] = inter.PointOn1.Coordinates;
                        }
                        for (i = 0; i < intersectionsCollection.Count; i++)
                        {
                            LinearPoint pt = GetProjectPoint(intersections[i], element2, this.arcRadius2 + exitSpiral2RadialShift, 0);
                            if (pt == null)
                            {
                                continue;
                            }
                            pt = element2.ProjectPointOnPerpendicular(pt.Coordinates);

                            CircularArc arc1, arc2;
                            Line l2;
                            if (this.CalculateElements(pointTemp, intersections[i],
                                    pt.Coordinates, isP1Calculated, isTangentCounterClockWise, out arc1,
                                    out arc2, out l2, out resultEntranceSpiral2, out resultExitSpiral1))
                            {
                                count++;
                                // Among candidates accepted by CalculateElements, the one whose
                                // offset from l1 is closest to possibilityDistance wins; on a tie
                                // the earlier one stays.
                                double dd = l1.ProjectPointOnPerpendicular(intersections[i]).Offset;
                                if (count == 1)
                                {
                                    bestDistance = Math.Abs(dd - possibilityDistance);
                                    firstArc = arc1;
                                    secondArc = arc2;
                                    tangent = l2;
                                    y = pt;
                                }
                                else if (Math.Abs(dd - possibilityDistance) < bestDistance)
                                {
                                    bestDistance = Math.Abs(dd - possibilityDistance);
                                    firstArc = arc1;
                                    secondArc = arc2;
                                    tangent = l2;
                                    y = pt;
                                }
                            }
                        }
                        if (count > 0)
                            return ConstructSolution(x, y, adjustElement1, adjustElement2, firstArc, secondArc, tangent);
                    }
                    // No intersection or no accepted candidate gives null.
                    return null;
                }
                else if (connectingTangentParameter.Type == TangentParameterType.Length || connectingTangentParameter.Type == TangentParameterType.None)
                {
                    // Length or None: the tangent's length, not its direction, is fixed, so the
                    // second center lies at a fixed distance from the first.
                    if (Math.Abs(approximateStartDirection - BCMath.NormalizeAngle(x.TangentDirection)) < BCConversion.dc_piover2 ||
                                Math.Abs(approximateStartDirection - BCMath.NormalizeAngle(x.TangentDirection)) > 3 * BCConversion.dc_piover2)
                    {
                        isP1Calculated = true;
                    }
                    else
                    {
                        isP1Calculated = false;
                    }
                    if (this.entranceSpiral2.Type != SpiralParameterType.None)
                    {
                        this.GetSpiralValues(this.entranceSpiral2, arcRadius1, out entranceSpiral2Length, out entranceSpiral2RadialShift, out entranceSpiral2AbscissaShift);
                    }
                    if (this.exitSpiral1.Type != SpiralParameterType.None && this.arcRadius2 > TOLERANCE2)
                    {
                        this.GetSpiralValues(this.exitSpiral1, arcRadius2, out exitSpiral1Length, out exitSpiral1RadialShift, out exitSpiral1AbscissaShift);
                    }
                    // minimumDistance is the center distance for a tangent of zero length: shifted
                    // radii add across the centers and abscissa shifts along the tangent. A
                    // tangent of length t adds at right angles. Example: radii 50 and 30, no
                    // spirals, t = 40 give minimumDistance 80 and lambda about 89.44.
                    double totalRadialShift = arcRadius1 + entranceSpiral2RadialShift + arcRadius2 + exitSpiral1RadialShift;
                    double totalAbscissaShift = entranceSpiral2AbscissaShift + exitSpiral1AbscissaShift;
                    double minimumDistance = Math.Sqrt(totalRadialShift * totalRadialShift + totalAbscissaShift * totalAbscissaShift);

                    double lambda;
                    if (this.connectingTangentParameter.Type == TangentParameterType.None)
                    {
                        lambda = minimumDistance;
                    }
                    else
                    {
                        lambda = Math.Sqrt(Math.Pow(this.connectingTangentParameter.ParameterValue, 2) + Math.Pow(minimumDistance, 2));
                    }

                    // A full circle of radius lambda around the first center meets element2's
                    // offset at every second center that fits; each intersection is a candidate.
                    CircularArc searchCircle = new CircularArc(pointTemp, lambda, 0, BCConversion.dc_2pi);
                    LinearIntersectionCollection intersectionsCollection = offsetElement.Intersect(searchCircle);
                    if (intersectionsCollection.Count != 0)
                    {
                        DPoint3d[] intersections = new DPoint3d[intersectionsCollection.Count];
                        int i = 0;
                        foreach (LinearIntersection inter in intersectionsCollection)
                        {
                            intersections[i++] = inter.PointOn1.Coordinates;
                        }
                        int count = 0;
                        LinearPoint exitPoint = null;
                        for (i = 0; i < intersectionsCollection.Count; i++)
                        {
                            LinearPoint pt = GetProjectPoint(intersections[i], element2, arcRadius2 + exitSpiral2RadialShift, 0);
                            if (pt == null)
                            {
                                continue;
                            }
                            pt = element2.ProjectPointOnPerpendicular(pt.Coordinates);
                            // With an exit spiral, the foot pt moves along element2 by the
                            // spiral's abscissa shift, backward when isP2Calculated and forward
                            // otherwise, and the spiral is built from there. The second arc must
                            // then end at the spiral's end projected onto element2.
                            if (exitSpiral2.Type != SpiralParameterType.None)
                            {
                                direction = BCMath.Direction2d(pt.Coordinates.X, pt.Coordinates.Y,
                                    x.Coordinates.X, x.Coordinates.Y);
                                if (Math.Abs(BCMath.NormalizeAngle(direction) -
                                             BCMath.NormalizeAngle(pt.TangentDirection)) < BCConversion.dc_piover2 ||
                                    Math.Abs(BCMath.NormalizeAngle(direction) -
                                             BCMath.NormalizeAngle(pt.TangentDirection)) > 3 * BCConversion.dc_piover2)
                                {
                                    isP2Calculated = true;
                                }
                                else
                                {
                                    isP2Calculated = false;
                                }
                                if (isP2Calculated)
                                    pt = element2.GetPointAtDistanceOffset(pt.DistanceAlong - exitSpiral2AbscissaShift, 0);
                                else
                                    pt = element2.GetPointAtDistanceOffset(pt.DistanceAlong + exitSpiral2AbscissaShift, 0);

                                if (isP2Calculated && nearSideOfLine2 == 1)
                                    exitSpiralStart = new Clothoid(pt.Coordinates, 0, arcRadius2, exitSpiral2Length,
                                        pt.TangentDirection, Hand.Right);
                                else if (!isP2Calculated && nearSideOfLine2 == 1)
                                    exitSpiralStart = new Clothoid(pt.Coordinates, 0, arcRadius2, exitSpiral2Length,
                                        pt.TangentDirection + BCConversion.dc_pi, Hand.Left);
                                else if (isP2Calculated && nearSideOfLine2 != 1)
                                    exitSpiralStart = new Clothoid(pt.Coordinates, 0, arcRadius2, exitSpiral2Length,
                                        pt.TangentDirection, Hand.Left);
                                else
                                    exitSpiralStart = new Clothoid(pt.Coordinates, 0, arcRadius2, exitSpiral2Length,
                                        pt.TangentDirection + BCConversion.dc_pi, Hand.Right);
                                exitPoint = element2.ProjectPointOnPerpendicular(exitSpiralStart.EndPoint.Coordinates);
                            }
                            else
                            {
                                exitPoint = pt;
                            }
                            CircularArc arc1, arc2;
                            Line l2;

                            if (this.CalculateElements(pointTemp, intersections[i],
                                    exitPoint.Coordinates, isP1Calculated, isTangentCounterClockWise, out arc1,
                                    out arc2, out l2,
                                    out resultEntranceSpiral2, out resultExitSpiral1))
                            {
                                // The kept candidate stores its spirals in the fields and sets y
                                // to the spiral's start on element2 rather than the arc's end.
                                count++;
                                double dd = l1.ProjectPointOnPerpendicular(intersections[i]).Offset;
                                if (count == 1)
                                {
                                    bestDistance = Math.Abs(dd - possibilityDistance);
                                    linExitSpiral2 = exitSpiralStart;
                                    linEntranceSpiral2 = resultEntranceSpiral2;
                                    linExitSpiral1 = resultExitSpiral1;
                                    firstArc = arc1;
                                    secondArc = arc2;
                                    tangent = l2;
                                    y = pt;
                                }
                                else if (Math.Abs(dd - possibilityDistance) < bestDistance)
                                {
                                    bestDistance = Math.Abs(dd - possibilityDistance);
                                    linExitSpiral2 = exitSpiralStart;
                                    linEntranceSpiral2 = resultEntranceSpiral2;
                                    linExitSpiral1 = resultExitSpiral1;
                                    firstArc = arc1;
                                    secondArc = arc2;
                                    tangent = l2;
                                    y = pt;
                                }
                            }
                        }
                        if (count > 0)
                            return ConstructSolution(x, y, adjustElement1, adjustElement2, firstArc, secondArc, tangent);
                    }
                    return null;
                }
            }
            else
                return null;
            // Other tangent types with one point, and a pointSet of 0, end here with null.
            return null;
        }
        /// <summary>
        /// Calculates the correct starting points for the linear elements that should be connected.
        /// </summary>
        /// <param name="firstCC">The center of the first arc</param>
        /// <param name="secondCC">The center of the second arc</param>
        /// <param name="startClock">Direction of rotation(true - Counter Clock Wise; false - Clock Wise)</param>
        /// <param name="PT1">The first couple of tangent points</param>
        /// <param name="PT2">The second couple of tangent points</param>
        /// <param name="PC1">The first couple of curve points</param>
        /// <param name="PC2">The second couple of curve points</param>
        /// <param name="tempSpiral1">Spiral in PT point</param>
        /// <param name="tempSpiral2">Spiral in PC points</param>
        private void CalculatePTAndPCPoints(DPoint3d firstCC, DPoint3d secondCC, bool startClock, out DPoint3d PT1, out DPoint3d PT2, out DPoint3d PC1, out DPoint3d PC2, out Spiral tempSpiral1, out Spiral tempSpiral2)
        {
            // Finds where the connecting tangent touches the two circles enlarged by the
            // tangent-side spirals' radial shifts. PT1/PC1 and PT2/PC2 are the two crossing
            // tangents, at plus and minus acos((shifted r1 + shifted r2) / TD) from the center
            // line, with PC points taken from the second center in the opposite direction. The
            // spiral outputs stay null except in the no-tangent case with spirals.
            tempSpiral1 = null;
            tempSpiral2 = null;
            double spiralDirection = 0;
            double x, yCoord;
            // TD is the center distance and y the azimuth from the first center to the second.
            double TD = BCMath.Distance2d(firstCC.X, firstCC.Y, secondCC.X, secondCC.Y);
            double y = BCMath.Direction2d(firstCC.X, firstCC.Y, secondCC.X, secondCC.Y);
            if (this.connectingTangentParameter.Type == TangentParameterType.None)
            {
                // No tangent and no spirals: the circles touch, and the contact point lies
                // arcRadius1 from the first center toward the second, so all four outputs are that
                // point.
                if (this.entranceSpiral2.Type == SpiralParameterType.None && this.exitSpiral1.Type == SpiralParameterType.None)
                {
                    BCMath.LocateByDistanceDirection2d(out x, out yCoord,
                                firstCC.X, firstCC.Y, this.arcRadius1, y);
                    PT1 = new DPoint3d(x, yCoord);
                    PT2 = PT1;
                    PC1 = PT1;
                    PC2 = PT1;
                }
                else
                {
                    double pi = this.arcRadius1 + this.entranceSpiral2RadialShift;
                    double pc = this.arcRadius2 + this.exitSpiral1RadialShift;
                    double za = 0;
                    // With spirals and no tangent, za stays 0 unless the centers are farther apart
                    // than the shifted radii, which also keeps Acos within its domain.
                    if (TD > pi + pc)
                    {
                        za = Math.Acos((pi + pc) / TD);
                    }
                    BCMath.LocateByDistanceDirection2d(out x, out yCoord,
                                firstCC.X, firstCC.Y, pi, y + za);
                    PT1 = new DPoint3d(x, yCoord);
                    BCMath.LocateByDistanceDirection2d(out x, out yCoord,
                                firstCC.X, firstCC.Y, pi, y - za);
                    PT2 = new DPoint3d(x, yCoord);
                    double sX, sY;
                    BCMath.LocateByDistanceDirection2d(out sX, out sY,
                                secondCC.X, secondCC.Y, pc, y + za + BCConversion.dc_pi);
                    PC1 = new DPoint3d(sX, sY);
                    BCMath.LocateByDistanceDirection2d(out sX, out sY,
                                secondCC.X, secondCC.Y, pc, y - za + BCConversion.dc_pi);
                    PC2 = new DPoint3d(sX, sY);
                    // startClock picks one of the two tangents, and the point shared by the
                    // spirals lies entranceSpiral2AbscissaShift from its PT toward its PC.
                    if (!startClock)
                    {
                        spiralDirection = BCMath.Direction2d(PT2.X, PT2.Y, PC2.X, PC2.Y);
                        BCMath.LocateByDistanceDirection2d(out x, out yCoord,
                                    PT2.X, PT2.Y, entranceSpiral2AbscissaShift, spiralDirection);
                    }
                    else
                    {
                        spiralDirection = BCMath.Direction2d(PT1.X, PT1.Y, PC1.X, PC1.Y);
                        BCMath.LocateByDistanceDirection2d(out x, out yCoord,
                                    PT1.X, PT1.Y, entranceSpiral2AbscissaShift, spiralDirection);
                    }
                    DPoint3d firstSpiralPoint = new DPoint3d(x, yCoord);
                    // Both spirals start from that one point: the entrance spiral runs back toward
                    // the first arc with its heading reversed, the exit spiral forward toward the
                    // second, hands set by startClock. Their ends become the arc ends, so both PT
                    // outputs and both PC outputs coincide.
                    if (this.entranceSpiral2.Type != SpiralParameterType.None)
                    {
                        if (!startClock)
                        {
                            tempSpiral1 = new Clothoid(firstSpiralPoint, 0, this.arcRadius1,
                                this.entranceSpiral2Length, spiralDirection + BCConversion.dc_pi, Hand.Right);
                        }
                        else
                        {
                            tempSpiral1 = new Clothoid(firstSpiralPoint, 0, this.arcRadius1,
                                this.entranceSpiral2Length, spiralDirection + BCConversion.dc_pi, Hand.Left);
                        }
                        PT1 = tempSpiral1.EndPoint.Coordinates;
                        PT2 = tempSpiral1.EndPoint.Coordinates;
                    }
                    else
                    {
                        PT1 = firstSpiralPoint;
                        PT2 = firstSpiralPoint;
                    }
                    if (this.exitSpiral1.Type != SpiralParameterType.None)
                    {
                        if (!startClock)
                        {
                            tempSpiral2 = new Clothoid(firstSpiralPoint, 0, this.arcRadius2, this.exitSpiral1Length,
                                spiralDirection, Hand.Right);
                        }
                        else
                        {
                            tempSpiral2 = new Clothoid(firstSpiralPoint, 0, this.arcRadius2, this.exitSpiral1Length,
                                spiralDirection, Hand.Left);
                        }
                        PC1 = tempSpiral2.EndPoint.Coordinates;
                        PC2 = tempSpiral2.EndPoint.Coordinates;
                    }
                    else
                    {
                        PC1 = firstSpiralPoint;
                        PC2 = firstSpiralPoint;
                    }
                }
            }
            else
            {
                // Example: TD=100 and shifted radii summing to 50 give angle4 = acos(0.5) = 60
                // degrees. When reached from CalculateElements, TD exceeds that sum by at least
                // 0.001, since closer centers switch the tangent to None or fail, so the Acos
                // argument stays below 1.
                double pi1 = this.arcRadius1 + this.entranceSpiral2RadialShift;
                double pc1 = this.arcRadius2 + this.exitSpiral1RadialShift;
                double angle4 = Math.Acos((pi1 + pc1) / TD);
                double xL, yL;
                BCMath.LocateByDistanceDirection2d(out xL, out yL,
                        firstCC.X, firstCC.Y, pi1, y + angle4);
                PT1 = new DPoint3d(xL, yL);
                BCMath.LocateByDistanceDirection2d(out xL, out yL,
                        firstCC.X, firstCC.Y, pi1, y - angle4);
                PT2 = new DPoint3d(xL, yL);
                double sX, sY;
                BCMath.LocateByDistanceDirection2d(out sX, out sY,
                        secondCC.X, secondCC.Y, pc1, y + angle4 + BCConversion.dc_pi);
                PC1 = new DPoint3d(sX, sY);
                BCMath.LocateByDistanceDirection2d(out sX, out sY,
                        secondCC.X, secondCC.Y, pc1, y - angle4 + BCConversion.dc_pi);
                PC2 = new DPoint3d(sX, sY);
            }
        }

        /// <summary>
        /// Calculates the needed LinearElements for the connection and returns them.
        /// </summary>
        /// <param name="firstCC">The center of the first arc</param>
        /// <param name="secondCC">The center of the second arc</param>
        /// <param name="endt">The ending point of the line/spiral</param>
        /// <param name="isTangentDirection">Connecting direction (true - Tangent Direction; false - Curvature Direction)</param>
        /// <param name="startClock">Direction of rotation (true - Counter Clock Wise; false - Clock Wise)</param>
        /// <param name="firstArc">The first arc member of the connection</param>
        /// <param name="secondArc">The second arc member of the connection</param>
        /// <param name="tangent">The connectind tangent member of the connection</param>
        /// <param name="tempSpiral1">First spiral member of the connection</param>
        /// <param name="tempSpiral2">Second spiral member of the connection</param>
        /// <returns>Returns true if the calculation is correct and finished and false otherwise</returns>
        private bool CalculateElements(DPoint3d firstCC, DPoint3d secondCC, DPoint3d endt, bool isTangentDirection, bool startClock, out CircularArc firstArc, out CircularArc secondArc, out Line tangent, out Spiral tempSpiral1, out Spiral tempSpiral2)
        {
            // Outputs start null, so when the call returns false, firstArc, secondArc and tangent
            // are null.
            tempSpiral1 = null;
            tempSpiral2 = null;
            firstArc = null;
            secondArc = null;
            tangent = null;
            Line l1, l2;

            // The first arc starts at x on element1, or at the entrance spiral's end when there is
            // one; firstStartDirection is the radius direction from the first center to that
            // start.
            LinearPoint firstSpiralStart = element1.ProjectPointOnPerpendicular(this.startPoint);
            if (entranceSpiral1.Type != SpiralParameterType.None)
                firstSpiralStart = linEntranceSpiral1.EndPoint;
            double firstStartDirection = BCMath.Direction2d(firstCC.X, firstCC.Y, firstSpiralStart.Coordinates.X, firstSpiralStart.Coordinates.Y);
            // This evaluates to 5, so the check below compares distances rounded to 5 decimals.
            int touleranceSignificantDigits = (int)Math.Round(Math.Log10(99999.99999999999));
            double d = BCMath.Distance2d(firstCC.X, firstCC.Y, secondCC.X, secondCC.Y);
            double rAll = this.arcRadius1 + this.entranceSpiral2RadialShift + this.arcRadius2 + this.exitSpiral1RadialShift;
            double sAll = this.entranceSpiral2AbscissaShift + this.exitSpiral1AbscissaShift;
            double minimumDistance = Math.Sqrt(rAll * rAll + sAll * sAll);
            // Centers within 0.001 of the zero-tangent distance are treated as touching, and the
            // tangent type field becomes None, which stays for later calls on this instance.
            // Centers closer than that distance after rounding cannot fit the arcs and spirals and
            // fail.
            if (Math.Abs(d - minimumDistance) < 0.001)
            {
                this.connectingTangentParameter.Type = TangentParameterType.None;
            }
            else if (Math.Round(d, touleranceSignificantDigits) < Math.Round(minimumDistance, touleranceSignificantDigits))
            {
                return false;
            }
            DPoint3d PT1, PT2, PC1, PC2;
            this.CalculatePTAndPCPoints(firstCC, secondCC, startClock, out PT1, out PT2, out PC1, out PC2, out tempSpiral1, out tempSpiral2);
            // linResult1 to linResult4 are the tangent-side spirals for the two tangent pairs;
            // only the chosen pair's spirals are kept.
            Clothoid linResult2 = null;
            Clothoid linResult1 = null;
            Clothoid linResult4 = null;
            Clothoid linResult3 = null;
            // With a tangent, each tangent line has its ends moved by the negated abscissa shifts
            // of the spirals at those ends, and PT and PC are read back from the moved line.
            l1 = new Line(PT1, PC1);
            if (this.connectingTangentParameter.Type != TangentParameterType.None)
            {
                if (l1 != null)
                    l1 = (Line)l1.ExtendOrTrimBegin(-this.entranceSpiral2AbscissaShift);
                if (l1 != null)
                    l1 = (Line)l1.ExtendOrTrimEnd(-this.exitSpiral1AbscissaShift);
                if (l1 != null)
                    PT1 = l1.StartPoint.Coordinates;
                if (l1 != null)
                    PC1 = l1.EndPoint.Coordinates;
            }
            l2 = new Line(PT2, PC2);
            if (this.connectingTangentParameter.Type != TangentParameterType.None)
            {
                if (l2 != null)
                    l2 = (Line)l2.ExtendOrTrimBegin(-this.entranceSpiral2AbscissaShift);
                if (l2 != null)
                    l2 = (Line)l2.ExtendOrTrimEnd(-this.exitSpiral1AbscissaShift);
                if (l2 != null)
                    PT2 = l2.StartPoint.Coordinates;
                if (l2 != null)
                    PC2 = l2.EndPoint.Coordinates;
            }
            // For each tangent, IsCounterClockWise compares the radius direction at the tangent
            // point with the tangent's heading to get each arc's sense. With no tangent the senses
            // are fixed: pair 1 has the first arc counterclockwise and the second clockwise, pair
            // 2 the reverse.
            double leadDir = BCMath.Direction2d(PT1.X, PT1.Y, PC1.X, PC1.Y);
            double magWithDir = BCMath.Direction2d(PT2.X, PT2.Y, PC2.X, PC2.Y);
            double teta2 = BCMath.Direction2d(firstCC.X, firstCC.Y, PT1.X, PT1.Y);
            double teta1 = BCMath.Direction2d(firstCC.X, firstCC.Y, PT2.X, PT2.Y);
            bool direction = IsCounterClockWise(teta2, leadDir);
            if (this.connectingTangentParameter.Type == TangentParameterType.None)
                direction = true;
            Hand side = Hand.Right;
            if (!direction)
                side = Hand.Left;
            DPoint3d startPoint = PT1;
            // With a tangent and an entrance spiral, the spiral is built from PT back along the
            // tangent (heading plus pi), and the first arc ends where the spiral ends.
            if (this.connectingTangentParameter.Type != TangentParameterType.None && this.entranceSpiral2.Type != SpiralParameterType.None)
            {
                linResult2 = new Clothoid(PT1, 0, this.arcRadius1, entranceSpiral2Length, l1.Direction + BCConversion.dc_pi,
                side);
                startPoint = linResult2.EndPoint.Coordinates;
            }
            double sweepAngle;
            // The first arc sweeps from firstSpiralStart to that end point in the sense just
            // chosen.
            this.CalculateSweepAngleTwoPointsFromCenter(out sweepAngle, firstCC.X, firstCC.Y, firstSpiralStart.Coordinates.X, firstSpiralStart.Coordinates.Y,
                    startPoint.X, startPoint.Y, direction);
            CircularArc firstArc1 = new CircularArc(firstCC, this.arcRadius1, firstStartDirection, sweepAngle);
            direction = IsCounterClockWise(teta1, magWithDir);
            if (this.connectingTangentParameter.Type == TangentParameterType.None)
                direction = false;
            side = Hand.Right;
            if (!direction)
                side = Hand.Left;
            startPoint = PT2;
            if (this.connectingTangentParameter.Type != TangentParameterType.None && this.entranceSpiral2.Type != SpiralParameterType.None)
            {
                linResult1 = new Clothoid(PT2, 0, this.arcRadius1, this.entranceSpiral2Length, l2.Direction + BCConversion.dc_pi,
                side);
                startPoint = linResult1.EndPoint.Coordinates;
            }
            this.CalculateSweepAngleTwoPointsFromCenter(out sweepAngle, firstCC.X, firstCC.Y, firstSpiralStart.Coordinates.X, firstSpiralStart.Coordinates.Y, startPoint.X, startPoint.Y, direction);
            CircularArc firstArc2 = new CircularArc(firstCC, this.arcRadius1, firstStartDirection, sweepAngle);
            // The second arcs are built the same way from PC, or from the exit spiral's end, to
            // endt; their spiral hand is the mirror of the first arc's, Left when
            // counterclockwise.
            double o2Dir = BCMath.Direction2d(secondCC.X, secondCC.Y, PC1.X, PC1.Y);
            double o1Dir = BCMath.Direction2d(secondCC.X, secondCC.Y, PC2.X, PC2.Y);
            direction = IsCounterClockWise(o2Dir, leadDir);
            if (this.connectingTangentParameter.Type == TangentParameterType.None)
                direction = false;
            side = Hand.Right;
            if (direction)
                side = Hand.Left;
            startPoint = PC1;
            if (this.connectingTangentParameter.Type != TangentParameterType.None && this.exitSpiral1.Type != SpiralParameterType.None)
            {
                linResult4 = new Clothoid(PC1, 0, this.arcRadius2, exitSpiral1Length, l1.Direction, side);
                startPoint = linResult4.EndPoint.Coordinates;
            }
            this.CalculateSweepAngleTwoPointsFromCenter(out sweepAngle, secondCC.X, secondCC.Y, startPoint.X, startPoint.Y, endt.X, endt.Y, direction);
            o2Dir = BCMath.Direction2d(secondCC.X, secondCC.Y, startPoint.X, startPoint.Y);
            CircularArc secondArc1 = new CircularArc(secondCC, this.arcRadius2, o2Dir, sweepAngle);
            direction = IsCounterClockWise(o1Dir, magWithDir);
            if (this.connectingTangentParameter.Type == TangentParameterType.None)
                direction = true;
            side = Hand.Right;
            if (direction)
                side = Hand.Left;
            startPoint = PC2;
            if (this.connectingTangentParameter.Type != TangentParameterType.None && this.exitSpiral1.Type != SpiralParameterType.None)
            {
                linResult3 = new Clothoid(PC2, 0, this.arcRadius2, exitSpiral1Length, l2.Direction,
                side);
                startPoint = linResult3.EndPoint.Coordinates;
            }
            this.CalculateSweepAngleTwoPointsFromCenter(out sweepAngle, secondCC.X, secondCC.Y, startPoint.X, startPoint.Y, endt.X, endt.Y, direction);
            o1Dir = BCMath.Direction2d(secondCC.X, secondCC.Y, startPoint.X, startPoint.Y);
            CircularArc secondArc2 = new CircularArc(secondCC, this.arcRadius2, o1Dir, sweepAngle);
            // The pair is chosen by whether the first arc leaves its start heading the way travel
            // expects. IsTtDirection compares the arc's start heading with the tangent at
            // firstSpiralStart, and the expected result is true after an entrance spiral, else
            // isTangentDirection. Pair 1 is tried first, and if neither pair matches the call
            // fails.
            bool counterClock = true;
            if (this.entranceSpiral1.Type == SpiralParameterType.None)
                counterClock = isTangentDirection;
            if (IsTtDirection(firstArc1, firstSpiralStart) == counterClock)
            {
                firstArc = firstArc1;
                secondArc = secondArc1;
                // The tangent line and the tangent-side spirals are produced only when a tangent
                // type is set; with None the arcs meet directly and tangent stays null.
                if (this.connectingTangentParameter.Type != TangentParameterType.None)
                    tangent = new Line(PT1, PC1);
                if (this.connectingTangentParameter.Type != TangentParameterType.None && this.entranceSpiral2.Type != SpiralParameterType.None)
                    linEntranceSpiral2 = linResult2;
                if (this.connectingTangentParameter.Type != TangentParameterType.None && this.exitSpiral1.Type != SpiralParameterType.None)
                    linExitSpiral1 = linResult4;
            }
            else if (IsTtDirection(firstArc2, firstSpiralStart) == counterClock)
            {
                firstArc = firstArc2;
                secondArc = secondArc2;
                if (this.connectingTangentParameter.Type != TangentParameterType.None)
                    tangent = new Line(PT2, PC2);
                if (this.connectingTangentParameter.Type != TangentParameterType.None && this.entranceSpiral2.Type != SpiralParameterType.None)
                    linEntranceSpiral2 = linResult1;
                if (this.connectingTangentParameter.Type != TangentParameterType.None && this.exitSpiral1.Type != SpiralParameterType.None)
                    linExitSpiral1 = linResult3;
            }
            else
                return false;
            return true;

        }

        /// <summary>
        /// Checks if the direcation of the arc agrees with the direction of the linear point.
        /// </summary>
        /// <param name="arc">The arc that should be checked.</param>
        /// <param name="lp">The linear point where the arc could be connected.</param>
        private bool IsTtDirection(CircularArc arc, LinearPoint lp)
        {
            // d is the arc's heading at its start: the radius direction turned a right angle
            // forward for a positive (counterclockwise) sweep and backward otherwise.
            double tolerance = TOLERANCE;
            double d;
            if (arc.SweepAngle > 0)
            {
                d = arc.StartDirection + BCConversion.dc_piover2;
            }
            else
            {
                d = arc.StartDirection - BCConversion.dc_piover2;
            }
            // The arc agrees when d matches lp's tangent within TOLERANCE; the second test covers
            // values near 0 and 2pi. Example: start direction 0 and a positive sweep give d =
            // pi/2, matching a tangent of pi/2.
            if (Math.Abs(BCMath.NormalizeAngle(d) - BCMath.NormalizeAngle(lp.TangentDirection)) < tolerance ||
                Math.Abs(BCMath.NormalizeAngle(d) - BCMath.NormalizeAngle(lp.TangentDirection)) > BCConversion.dc_2pi - tolerance)
                return true;
            return false;
        }

        /// <summary>
        /// Checks if the spiral could be rotates counter clock wise between lead and tangent directions.
        /// </summary>
        /// <param name="radiusDirection">Direction of the radics of the element.</param>
        /// <param name="tangentDirection">Tangent direction</param>
        private bool IsCounterClockWise(double radiusDirection, double tangentDirection)
        {
            // True when the tangent's quadrant is the one just before the radius's quadrant, with
            // quadrant 1 wrapping to 4. A radius in quadrant 2 with a tangent in quadrant 1 gives
            // true, a tangent in quadrant 3 false, and directions in the same quadrant false.
            int q1 = BCConversion.QuadrantNumber(radiusDirection);
            int q2 = BCConversion.QuadrantNumber(tangentDirection);
            if (q1 != 1 && q2 == q1 - 1)
            {
                return true;
            }
            else if (q1 == 1 && q2 == 4)
            {
                return true;
            }
            return false;
        }

        /// <summary>
        /// Calculates the scope angle of the arc that connects the centers of the two arcs and uses the
        /// startPoint of the firstArc and endPoint of the secondArc.
        /// </summary>
        /// <param name="sweepAngle">Angle trough which the arc should go.</param>
        /// <param name="x">X of the center of the two circles</param>
        /// <param name="y">Y of the center of the two circles</param>
        /// <param name="x1">X of the start point of the first arc </param>
        /// <param name="y1">Y of the start point of the first arc </param>
        /// <param name="x2">X of the end point of the second arc</param>
        /// <param name="y2">Y of the end point of the second arc</param>
        /// <param name="direct">The sweep direction of the transition</param>
        private int CalculateSweepAngleTwoPointsFromCenter(out double sweepAngle, double x, double y, double x1, double y1, double x2, double y2, bool direct)
        {
            double dd = 0;
            double p, q;

            sweepAngle = 0;
            p = x1 - x;
            q = y1 - y;
            // A point at the center has no direction, so the method returns 1 with sweepAngle left
            // at 0.
            if (p == 0 && q == 0)
                return 1;
            double startAng = Math.Atan2(q, p);
            p = x2 - x;
            q = y2 - y;
            if (p == 0 && q == 0)
                return 1;
            double endAng = Math.Atan2(q, p);
            // The counterclockwise sweep from startAng to endAng lies in 0..2pi; Atan2 results 3
            // and -3 give 2pi - 6, about 0.283. When direct is false, 2pi is subtracted for the
            // clockwise sweep, so equal angles give 0 counterclockwise but -2pi clockwise.
            if (startAng > endAng)
                dd = BCConversion.dc_2pi + (endAng - startAng);
            else
                dd = endAng - startAng;
            if (!direct)
                dd = dd - BCConversion.dc_2pi;
            // A return of 0 marks a computed sweep.
            sweepAngle = dd;
                return 0;
        }

        /// <summary>
        /// Calculates the exact projection point close to the given one.
        /// </summary>
        /// <param name="point">The desired projection point</param>
        /// <param name="element">The element that should be connected</param>
        /// <param name="radius">Desired radius for the given points position</param>
        /// <param name="startEndElement">If the linear point is part of a LinearComplex or for LineString. 0 - not from LinearComplex,1 - in the middle of the element, 2 - in the beginning of the element, 3 - in the end of the element</param>
        /// <returns>The projection point</returns>
        private LinearPoint GetProjectPoint(DPoint3d point, LinearElement element, double radius, int startEndElement)
        {
            // Looks for a perpendicular foot whose offset from the element equals radius within
            // TOLERANCE. A LinearComplex is searched piece by piece and a LineString segment by
            // segment, and the first match is returned, or null.
            LinearElement[] linearElements;
            DPoint3d[] vertices;
            LineString lineString = element as LineString;
            LinearComplex linearComplex = element as LinearComplex;
            if (linearComplex != null)
            {
                linearElements = linearComplex.GetSubLinearElements();
                // Each piece gets a position code before the recursive call, so nested complexes
                // are searched depth first.
                for (int i = 0; i < linearElements.Length; i++)
                {
                    if (startEndElement == 0)
                    {
                        if (i == 0)
                        {
                            startEndElement = 2;
                        }
                        else if (i == linearElements.Length - 1)
                        {
                            startEndElement = 3;
                        }
                        else
                        {
                            startEndElement = 1;
                        }
                    }
                    else if (startEndElement == 2 && i == 0)
                    {
                        startEndElement = 2;
                    }
                    else if (startEndElement == 3 && i == linearElements.Length - 1)
                    {
                        startEndElement = 3;
                    }
                    else
                    {
                        startEndElement = 1;
                    }
                    LinearPoint pt = GetProjectPoint(point, linearElements[i], radius, startEndElement);
                    if (pt != null)
                    {
                        return pt;
                    }
                }
            }
            else if (lineString != null)
            {
                vertices = lineString.GetVertices();
                // Each pair of consecutive vertices becomes a Line; fewer than two vertices give
                // no segment and a null result.
                for (int i = 0; i < vertices.Length - 1; i++)
                {
                    Line line = new Line(vertices[i], vertices[i + 1]);
                    if (startEndElement == 0)
                    {
                        if (i == 0)
                        {
                            startEndElement = 2;
                        }
                        else if (i == vertices.Length - 2)
                        {
                            startEndElement = 3;
                        }
                        else
                        {
                            startEndElement = 1;
                        }
                    }
                    else if (startEndElement == 2 && i == 0)
                    {
                        startEndElement = 2;
                    }
                    else if (startEndElement == 3 && i == vertices.Length - 2)
                    {
                        startEndElement = 3;
                    }
                    else
                    {
                        startEndElement = 1;
                    }
                    LinearPoint pt = GetProjectPoint(point, line, radius, startEndElement);
                    if (pt != null)
                    {
                        return pt;
                    }
                }
            }
            else
            {
                LinearPoint pt = element.ProjectPointOnPerpendicular(point);
                // A foot on an extension is rejected for code 1. Code 2 rejects a positive
                // DistanceOnExtension, code 3 a negative one, and code 0 accepts either.
                if (pt.IsOnExtension)
                {
                    if (startEndElement == 1)
                    {
                        return null;
                    }
                    else if (startEndElement == 2 && pt.DistanceOnExtension > 0)
                    {
                        return null;
                    }
                    else if (startEndElement == 3 && pt.DistanceOnExtension < 0)
                    {
                        return null;
                    }
                }
                // Only a foot at the radius offset counts, so the caller's intersection point must
                // lie on that offset of this piece.
                if (Math.Abs(Math.Abs(pt.Offset) - radius) < TOLERANCE)
                {
                    return pt;
                }
            }
            return null;
        }

        /// <summary>
        /// Gets the abscissa shift, radial shift and the length of the spiral with the desired parameter value and arc radius.
        /// </summary>
        /// <param name="spiral">The parameters of the spiral.</param>
        /// <param name="arcRadius">Arc radius.</param>
        /// <param name="spiralLength">Output, length of the spiral.</param>
        /// <param name="radialShift">Output, radial shift of the spiral.</param>
        /// <param name="abscissaShift">Output, abscissa shift of the spiral.</param>
        private void GetSpiralValues(SpiralParameter spiral, double arcRadius, out double spiralLength, out double radialShift, out double abscissaShift)
        {
            // Any other Type, such as None, returns zeros, so an absent spiral adds no length or
            // shift.
            radialShift = abscissaShift = spiralLength = 0;
            if (spiral.Type == SpiralParameterType.Length)
            {
                spiralLength = spiral.ParameterValue;
                // Shifts use the BienenfeldType2 clothoid formulas whatever spiral type the
                // constructor was given.
                radialShift = Util.GetSpiralRadialShift(spiralLength, 0, arcRadius, ClothoidType.BienenfeldType2);
                abscissaShift = Util.GetSpiralAbscissa(spiralLength, arcRadius, ClothoidType.BienenfeldType2);
            }
            else if (spiral.Type == SpiralParameterType.Angle)
            {
                // A clothoid's end tangent angle is its length over twice the radius, so L = 2 R
                // theta; R=200 and theta=0.1 give 40.
                spiralLength = 2 * arcRadius * spiral.ParameterValue;
                radialShift = Util.GetSpiralRadialShift(spiralLength, 0, arcRadius, ClothoidType.BienenfeldType2);
                abscissaShift = Util.GetSpiralAbscissa(spiralLength, arcRadius, ClothoidType.BienenfeldType2);
            }
            else if (spiral.Type == SpiralParameterType.Parameter)
            {
                // A clothoid's parameter satisfies A^2 = R L, so L = A^2 / R; A=100 and R=200 give
                // 50.
                spiralLength = spiral.ParameterValue * spiral.ParameterValue / arcRadius;
                radialShift = Util.GetSpiralRadialShift(spiralLength, 0, arcRadius, ClothoidType.BienenfeldType2);
                abscissaShift = Util.GetSpiralAbscissa(spiralLength, arcRadius, ClothoidType.BienenfeldType2);
            }
        }
    }
}
