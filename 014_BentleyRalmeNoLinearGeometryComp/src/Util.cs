/*
 * Computes transition-curve quantities: the radial shift and abscissa of a clothoid spiral, found
 * by evaluating points through a native library call, and the same two quantities for a
 * circular-arc transition, found in closed form. The spiral methods take a spiral type, parameter
 * and abscissae from GpkClothoidUtil and pass them by reference to the native routine with a zero
 * offset. The file also defines the status codes, construction kinds, sector and selection enums,
 * and the constructor interfaces that curve and fillet constructors share; several enums give two
 * names to one value.
 */
using Bentley.GeometryNET;
using System;
using System.Runtime.InteropServices;
using Bentley.RalmeNo;

namespace Bentley.RalmeNo.LinearGeometry.ComplexConstructions
{
    public partial class Util
    {
        #region Constructor

        #endregion

        #region Constants

        const double TOLERANCE = 0.000001;

        const double ELEMENT_EXTENSION_DISTANCE = 1000000.0;


        #endregion


        #region API
        /// <summary>
        /// Native routine that returns a spiral point (ptXP, ptYP) and tangent components (tgXP,
        /// tgYP) for a spiral parameter, a position along the spiral and a lateral offset;
        /// formulaType is 1 or 2, as mapped from ClothoidType below.
        /// </summary>
        [DllImport("BCivilBase.3.0.dll", EntryPoint = "bcMath_calculateSpiralPointByDistanceAndOffset")]
        static extern Int32 __bcMath_calculateSpiralPointByDistanceAndOffset(out double ptXP, out double ptYP, out double tgXP, out double tgYP, ref double param, ref double position, ref double offset, Int32 formulaType);
        /// <summary>
        /// Evaluates the spiral at its start and end abscissae, expresses the chord in a frame
        /// turned by the start tangent, and subtracts the circular offset of the joined radius. The
        /// sign of spiralLength is dropped first, so a negative length gives the same result.
        /// </summary>
        public static double GetSpiralRadialShift(double spiralLength, double radius1, double radius2, ClothoidType formulaType)
        {
            int nSpiralType = GpkClothoidUtil.CalculateSpiralType(radius1, radius2);
            spiralLength = Math.Abs(spiralLength);

            double param = GpkClothoidUtil.CalculateParameter(nSpiralType, spiralLength, radius1, radius2);

            double a = GpkClothoidUtil.CalculateStartAbscissa(nSpiralType, param, spiralLength, radius1);
            double b = GpkClothoidUtil.CalculateEndAbscissa(nSpiralType, param, spiralLength, radius2);

            // Orders the abscissae so a is the smaller; a = 80, b = 30 becomes a = 30, b = 80, so
            // the first evaluation, whose tangent sets the frame, is at the lower position.
            bool pickStart = (a > b);
            if (pickStart)
            {
                double tmp = b;
                b = a;
                a = tmp;
            }
            // Directorix and Default map to formula 1 and Bearing to 2; any other ClothoidType
            // keeps 1.
            Int32 formType = 1;
            double offset = 0;

            if ((ClothoidType.Directorix == formulaType) || (ClothoidType.Default == formulaType))
                formType = 1;
            else if (ClothoidType.Bearing == formulaType)
                formType = 2;

            double XP1, YP1, XP2, YP2, TZP2, TZP1, TGP2, TGP1;
            // The first call gives the point and tangent at a; the second gives only the point at
            // b, and its tangent outputs are discarded.
            int n = __bcMath_calculateSpiralPointByDistanceAndOffset(out XP1, out YP1, out TGP1, out TGP2,
            ref param, ref a, ref offset, formType);
            n = __bcMath_calculateSpiralPointByDistanceAndOffset(out XP2, out YP2, out TZP1, out TZP2,
            ref param, ref b, ref offset, formType);

            DVector3d vector = new DVector3d(TGP1, TGP2, 0);
            // alpha is the negated direction of the start tangent, so the rotation in the next two
            // lines measures dy across that tangent.
            double alpha = -Helper.GetVectorDirection(vector);

            double dx = (XP2 - XP1) * Math.Cos(alpha) - (YP2 - YP1) * Math.Sin(alpha);
            double dy = (XP2 - XP1) * Math.Sin(alpha) + (YP2 - YP1) * Math.Cos(alpha);

            double dq;
            // Type 1 uses radius2 and type 2 uses radius1; any other type takes the compound
            // formula below.
            if ((nSpiralType == 1) || (nSpiralType == 2))
            {
                double angle = 0;
                double r = 0;

                if (nSpiralType == 1)
                {
                    angle = 0.5 * spiralLength / radius2;
                    r = radius2;
                }
                else if (nSpiralType == 2)
                {
                    angle = 0.5 * spiralLength / radius1;
                    r = radius1;
                }
                // With L = 100 and r = 500, angle = 0.1 rad and r(1 − cos angle) ≈ 2.498, so dq =
                // dy − 2.498.
                dq = dy - r * (1 - Math.Cos(angle));
            }
            else
            {
                // Puts the larger radius in radius1; 500 and 1000 become 1000 and 500.
                if (radius1 < radius2)
                {
                    double tmp = radius1;
                    radius1 = radius2;
                    radius2 = tmp;
                }

                double angleA = 0.5 * spiralLength / radius1;
                double angleB = 0.5 * spiralLength / radius2;

                // With L = 100, radius1 = 1000 and radius2 = 500: angleA = 0.05, angleB = 0.1, so
                // dq = 500 + (dy − 1000 + 500·cos 0.15) / cos 0.05.
                dq = radius1 - radius2 + ((dy - radius1 + radius2 * Math.Cos(angleA + angleB)) / Math.Cos(angleA));
            }

            return dq;
        }
        /// <summary>
        /// Returns XP2 − radius·sin(L / (2·radius)), where XP2 is the x of the spiral end from
        /// radius1 = 0 to radius; with L = 100 and radius = 500 that subtracts about 49.917. Unlike
        /// GetSpiralRadialShift, the end point stays in the native routine's own frame with no
        /// rotation.
        /// </summary>
        public static double GetSpiralAbscissa(double spiralLength, double radius, ClothoidType formulaType)
        {
            int formType = 1;
            double offset = 0;
            if ((ClothoidType.Directorix == formulaType) || (ClothoidType.Default == formulaType))
                formType = 1;
            else if (ClothoidType.Bearing == formulaType)
                formType = 2;

            spiralLength = Math.Abs(spiralLength);

            double radius1 = 0;
            double radius2 = radius;
            int nSpiralType = GpkClothoidUtil.CalculateSpiralType(radius1, radius2);
            double param = GpkClothoidUtil.CalculateParameter(nSpiralType, spiralLength, radius1, radius2);
            double b = GpkClothoidUtil.CalculateEndAbscissa(nSpiralType, param, spiralLength, radius2);

            double XP2, YP2, TZP2, TZP1;
            int n = __bcMath_calculateSpiralPointByDistanceAndOffset(out XP2, out YP2, out TZP1, out TZP2, ref param, ref b, ref offset, formType);

            double angle = 0.5 * spiralLength / radius;
            double value = XP2 - radius * Math.Sin(angle);

            return value;
        }

        /// <summary>
        /// weAngle, endArcAngle and refArcArngle hold the absolute radii despite their names; the
        /// subtended angle is arcTransitionLength / arcTransitionRadius throughout.
        /// </summary>
        internal static double GetArcRadialShift(double arcTransitionLength, double arcTransitionRadius, double endArcRadius, double refArcRadius, bool isReverseCurve)
        {

            double weAngle = Math.Abs(arcTransitionRadius);
            double endArcAngle = Math.Abs(endArcRadius);
            double refArcArngle = Math.Abs(refArcRadius);
            double dq;
            // A reference radius under 0.001 is treated as absent. Cos is even, so the sign of
            // arcTransitionRadius does not matter: length 50, transition radius 200 and end radius
            // 100 give angle 0.25 rad and dq = 100·(1 − cos 0.25) ≈ 3.109.
            if (Math.Abs(refArcArngle) < 0.001)
            {
                dq = (weAngle - endArcAngle) * (1 - Math.Cos(arcTransitionLength / arcTransitionRadius));
            }
            else
            {
                double value;
                // value is the third side by the law of cosines from aValue and bValue; the
                // reverse case adds the radii and subtracts the cosine term, the other case takes
                // their difference and adds it, and dq is what remains between value and the other
                // two radii.
                if (isReverseCurve)
                {
                    double aValue = refArcArngle + weAngle;
                    double bValue = weAngle - endArcAngle;
                    value = Math.Sqrt(aValue * aValue + bValue * bValue - 2 * aValue * bValue * Math.Cos(arcTransitionLength / arcTransitionRadius));
                    dq = Math.Abs(value) - Math.Abs(refArcArngle) - Math.Abs(endArcAngle);
                }
                else
                {
                    double aValue = refArcArngle - weAngle;
                    double bValue = weAngle - endArcAngle;
                    value = Math.Sqrt(aValue * aValue + bValue * bValue + 2 * aValue * bValue * Math.Cos(arcTransitionLength / arcTransitionRadius));
                    dq = Math.Abs(refArcArngle) - Math.Abs(endArcAngle) - Math.Abs(value);
                }
            }
            return dq;

        }

        /// <summary>
        /// Takes the same inputs and the same 0.001 cut-off for the reference radius as
        /// GetArcRadialShift.
        /// </summary>
        internal static double GetArcAbscissa(double arcTransitionLength, double arcTransitionRadius, double endArcRadius, double refArcRadius, bool isReverseCurve)
        {
            double weAngle = Math.Abs(arcTransitionRadius);
            double endArcAngle = Math.Abs(endArcRadius);
            double refArcArngle = Math.Abs(refArcRadius);
            double dq;
            if (Math.Abs(refArcArngle) < 0.001)
            {
                // Sin is odd, so a negative arcTransitionRadius gives a negative abscissa; length
                // 50, radius 200 and end radius 100 give dq = 100·sin 0.25 ≈ 24.74.
                dq = (weAngle - endArcAngle) * Math.Sin(arcTransitionLength / arcTransitionRadius);
            }
            else
            {
                double value;
                if (!isReverseCurve)
                {
                    double aValue = refArcArngle - weAngle;
                    double bValue = weAngle - endArcAngle;
                    value = Math.Sqrt(aValue * aValue + bValue * bValue + 2 * aValue * bValue * Math.Cos(arcTransitionLength / arcTransitionRadius));
                    // The law of sines gives an angle at the reference center, which refArcArngle
                    // turns into arc length; Math.Asin returns NaN if the ratio leaves −1 to 1.
                    dq = refArcArngle * Math.Asin((weAngle - endArcAngle) * Math.Sin(arcTransitionLength / arcTransitionRadius) / value);
                }
                else
                {
                    double aValue = refArcArngle + weAngle;
                    double bValue = weAngle - endArcAngle;
                    value = Math.Sqrt(aValue * aValue + bValue * bValue - 2 * aValue * bValue * Math.Cos(arcTransitionLength / arcTransitionRadius));
                    dq = refArcArngle * Math.Asin((weAngle - endArcAngle) * Math.Sin(arcTransitionLength / arcTransitionRadius) / value);
                }
            }
            return dq;
        }

        #endregion

        #region Auxilary Method
        /// <summary>
        /// Compares lp's tangent with the element's start tangent when startOrEnd is 1, its end
        /// tangent when 2, and a direction of 0 otherwise; both angles are normalized before the
        /// difference is checked against TOLERANCE.
        /// </summary>
        static bool IsTtDirection(LinearElement element, LinearPoint lp, int startOrEnd)
        {
            double dir = 0;
            if (startOrEnd == 1)
                dir = element.StartPoint.TangentDirection;
            if (startOrEnd == 2)
                dir = element.EndPoint.TangentDirection;
            if (Math.Abs(BCMath.NormalizeAngle(dir) - BCMath.NormalizeAngle(lp.TangentDirection)) < TOLERANCE)
                return true;
            else
                return false;
        }
        #endregion

    }
    #region Constructor classes and Enumerations

    public enum ErrorStatus
    {
        Success,
        NoSolutionFound,
        RangeRatioBeyoudLimit,
        /// <summary>
        /// Second name for value 2, so either name compares equal.
        /// </summary>
        RangeRatioBeyondLimit = RangeRatioBeyoudLimit,
        SmallSpiralTangentAngle,
    };

    public enum ArcConstructionType
    {
        RadiusAndEndPoint = 1,
        DirectionAndEndPoint = 2,
        TwoThroughPoints = 3,
        StartPointAndEndPoint = 4,
        StartPointDirectionRadiusAndThroughPoint = 5,
        // Kinds the geometry model reads.
        Unknown = 0,
        /// <summary>
        /// Shares value 1 with RadiusAndEndPoint, so Enum.ToString may return either name.
        /// </summary>
        ByRadiusAndEnd = 1,
        ByRadius = 6,
        ByThru = 7,
        ArcRadius = 8,
        ByEndDirectionAndRadius = 9,
        ByThroughPointAndEnd = 10,
        ThroughDeltaAngleLengthOut = 11
    }

    public enum CurveDrivingParameter
    {
        Radius = 0,
        Direction = 1
    };

    public enum TangentParameterType
    {
        Unspecified = 0,
        None = 1,
        Length = 2,
        Direction = 3,
        // Types the geometry model reads.
        Angle = 4,
        LinearDistance = 5,
        MatchParent = 6,
        Slope = 7
    };

    public enum TangentConstructionType
    {
        TangentWithThroughPoint = 0,
        TangentWithDirection = 1,
        Arclength = 2
    }

    public enum SpiralParameterType
    {
        None = 0,
        Parameter = 1,
        Angle = 2,
        Length = 3
    };

    public enum ChamferParameterType
    {
        Unspecified = 0,
        Length = 1,
        Deflection = 2,
        Perpendicular = 3,
        // The names the geometry model reads.
        Undeclared = 0,
        TangentLength = 1,
        DeflectionAngle = 2,
        PerpendicularLength = 3
    };

    public enum SpiralDrivingParameter
    {
        EndPoint = 0,
        Direction = 1
    };

    /// <summary>
    /// Each nonzero value is one distinct bit, so values can be OR-ed and tested by mask; the Curve
    /// names alias the CircularArc values.
    /// </summary>
    public enum TransitionLinkType
    {
        None = 0,
        SpiralParameter = 0x0002,
        SpiralDeflection = 0x0010,
        SpiralDeltaR = 0x0020,
        SpiralLength = 0x0004,
        SpiralRL = 0x0080,
        CircularArcDeflection = 0x0100,
        CircularArcDeltaR = 0x0200,
        CircularArcLength = 0x0400,
        // The names the geometry model reads.
        CurveDeflection = CircularArcDeflection,
        CurveDeltaR = CircularArcDeltaR,
        CurveLength = CircularArcLength,
        Clothoid = 0x0800
    };
    public enum TransitionSide
    {
        None = -1,
        Undefined = -1,
        Left = 0,
        Right = 1
    };

    public enum TransitionSector
    {
        None = 0,
        NorthEast = 1,
        SouthEast = 2,
        SouthWest = 3,
        NorthWest = 4,
        IndirectNorthEast = 5,
        IndirectSouthEast = 6,
        IndirectSouthWest = 7,
        IndirectNorthWest = 8,
        // Sectors and choices the geometry model reads.
        Normal = 9,
        Inside = 10,
        NoSolution = 11,
        UseNearPoint = 12,
        InsideInner = 13,
        InsideInnerReverse = 14,
        InsideOuter = 15,
        InsideOuterReverse = 16,
        OutsideInner = 17,
        OutsideInnerReverse = 18,
        OutsideOuter = 19,
        BackSameAheadSame = 20,
        BackSameAheadOther = 21,
        BackSameAheadReverse = 22,
        BackOtherAheadSame = 23,
        BackOtherAheadReverse = 24,
        BackReverseAheadSame = 25,
        BackReverseAheadOther = 26,
        BackReverseAheadReverse = 27,
        CounterclockwiseAheadToBehind = 28,
        ClockwiseAheadToAhead = 29,
        CounterclockwiseBehindToBehind = 30,
        ClockwiseBehindToAhead = 31,
        CounterclockwiseToBehindAndAhead = 32,
        ClockwiseToAheadAndAhead = 33,
        CounterclockwiseAheadAndBehind = 34,
        ClockwiseToBehindAndBehind = 35
    };

    public enum LeftRightSelection
    {
        Left = 0,
        Right = 1,
        LeftSolution = 0,
        RightSolution = 1
    };

    public enum SolutionSelection
    {
        Shortest = 0,
        LeftLeft = 1,
        LeftRight = 2,
        RightLeft = 3,
        RightRight = 4
    };


    public interface ICurveConstructor
    {
        ErrorStatus GetEvaluationError();
        BaseTransitionLink BackTransitionLink { get; set; }
        BaseTransitionLink AheadTransitionLink { get; set; }
        double Radius { get; set; }
    }
    public interface ICurveComplexConstructionConstructor : ICurveConstructor
    {
        SolutionSelection GetSolutionSelectionValueOnReverse(SolutionSelection solSelection);
        CircularArc GetSolutionMainCurveGeometry(SolutionSelection solSelection);
        LinearElement GetSolution(SolutionSelection solSelection);
        /// <summary>
        /// Redeclared with new, so an implementer can give this interface its own
        /// GetEvaluationError, separate from the one reached through ICurveConstructor.
        /// </summary>
        new ErrorStatus GetEvaluationError();
        double InsideCircleMaxRadius { get; }
        double InsideCircleMinRadius { get; }
        Boolean BackIsReverseCurve { get; set; }
        Boolean AheadIsReverseCurve { get; set; }
    }
    public interface IFilletConstructor : ICurveConstructor
    {
        LinearElement GetSolution(bool loop, TransitionSector sector);
        CircularArc GetSolutionMainCurveGeometry(bool loop, TransitionSector sector);
        LinearElement GetThroughPointSolution(bool loop, TransitionSector sector, DPoint3d thruPoint);
        LinearElement GetThroughPointSolution(bool loop, DPoint3d thruPoint);
        LinearElement GetStartPointSolution(bool loop, TransitionSector sector, DPoint3d startPoint);
        TransitionSector GetNearPointSector(bool loop, DPoint3d point);
        bool PreserveGeometry { get; set; }
        DPoint3d NearPoint { get; set; }
    }
    #endregion
}
