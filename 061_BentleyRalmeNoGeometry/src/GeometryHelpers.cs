/*
 * Static geometry helpers for bearings between points, overflow-safe hypotenuse, grade, 3D
 * distance, XY collinearity and tolerance comparisons. IncrementalCurveVectorClipper holds a curve
 * and replaces it on each Clip call with its pieces inside or outside a boundary. Repeated calls
 * therefore clip the curve step by step.
 */
using System;
using Bentley.GeometryNET;

namespace Bentley.RalmeNo.Geometry
{
    /// <summary>
    /// Class for help with geometrical operations
    /// </summary>
    public class GeometryHelpers
    {
        /// <summary>
        /// Compute direction in radians from point p1 to point p2
        /// </summary>
        public static double GetDirection(DPoint3d p1, DPoint3d p2)
        {
            // Converts a clockwise-from-north azimuth into a counterclockwise-from-X direction. A
            // point due east gives azimuth π/2 and direction 0. A point due west gives azimuth
            // 3π/2 and direction −π, so the result can be negative.
            return (Math.PI / 2.0) - GetAzimuth(p1, p2);
        }

        /// <summary>
        /// Compute azimuth in radians from point p1 to point p2
        /// </summary>
        public static double GetAzimuth(DPoint3d p1, DPoint3d p2)
        {
            // When X is equal, the result is 0 for north and π for south. Coincident points also
            // return 0.
            if (p1.X == p2.X)
            {
                if (p2.Y >= p1.Y)
                    return 0.0;

                return Math.PI;
            }

            double angle = Math.Atan2(p2.X - p1.X, p2.Y - p1.Y);
            // In the west half, Atan2 returns a negative angle, and adding 2π maps it into [0,
            // 2π). For example, p2 at (−1, 1) from p1 gives −π/4, which becomes 7π/4.
            return (p2.X > p1.X) ? angle : angle + (2.0 * Math.PI);
        }

        /// <summary>
        /// Compute sqrt(a^2 + b^2) without under/overflow.
        /// </summary>
        public static double Pythag(double a, double b)
        {
            // Scaling by the larger magnitude keeps the squared ratio at or below 1, which avoids
            // overflow. For a = 3 and b = 4: 4·√(1 + 0.5625) = 5.
            double absA = a < 0 ? -a : a;
            double absB = b < 0 ? -b : b;

            if (absA > absB)
                return absA * Math.Sqrt(1 + (absB / absA) * (absB / absA));

            // Here absA ≤ absB, so when absB is at most 1e-15 both values are tiny and 0 is
            // returned instead of dividing by absB.
            return (absB <= 1.0e-15) ? 0.0 : absB * Math.Sqrt(1 + (absA / absB) * (absA / absB));
        }

        /// <summary>
        /// Compute square root of (a^2 + b^2).
        /// </summary>
        public static double Hypot(double a, double b)
        {
            // Squares directly, so very large inputs can overflow where Pythag would not.
            return Math.Sqrt(a * a + b * b);
        }

        /// <summary>
        /// Compute grade.
        /// </summary>
        public static double Grade(double s1, double e1, double s2, double e2)
        {
            // Convert.ToBoolean of a double is false only for zero. Equal stations therefore give
            // a grade of 0 instead of a division by zero. For example, stations 0 and 50 with
            // elevations 10 and 11 give 0.02.
            if (!Convert.ToBoolean(s2 - s1))
                return 0.0;

            return (e2 - e1) / (s2 - s1);
        }

        /// <summary>
        /// Compute distance between "from" and "to" points.
        /// </summary>
        public static double Distance(DPoint3d fromPoint, DPoint3d toPoint)
        {
            double dx = toPoint.X - fromPoint.X;
            double dy = toPoint.Y - fromPoint.Y;
            double dz = toPoint.Z - fromPoint.Z;

            return Math.Sqrt(dx * dx + dy * dy + dz * dz);
        }

        /// <summary>
        /// Determines if the three points p1, p2 and p3 are collinear.
        /// </summary>
        public static bool ArePointsColinear(DPoint3d p1, DPoint3d p2, DPoint3d p3, double tol)
        {
            DPoint3d d1 = new DPoint3d();
            DPoint3d d2 = new DPoint3d();

            // Only X and Y are used, so Z is ignored. The cross product of the two consecutive
            // segments equals twice the triangle's area, so tol is compared against an area-like
            // value that grows with segment length.
            d1.X = p2.X - p1.X;
            d1.Y = p2.Y - p1.Y;
            d2.X = p3.X - p2.X;
            d2.Y = p3.Y - p2.Y;

            /* vector cross product */
            if (!ISSMALL(d1.X * d2.Y - d1.Y * d2.X, tol))
                return false;

            return true;
        }

        /// <summary>
        /// Test if a value is small enough given a tolerance.
        /// </summary>
        public static bool ISSMALL(double a, double tol)
        {
            // Both bounds are inclusive, so a value exactly equal to ±tol counts as small.
            return (a <= tol && a >= -tol);
        }

        /// <summary>
        /// Determines if values are equals within 1e-4.
        /// </summary>
        public static bool AreEqual(double a, double b)
        {
            // The tolerance is absolute and strict: a difference of exactly 1e-4 is not equal.
            return Math.Abs(a - b) < 1e-4;
        }
    }


    public class IncrementalCurveVectorClipper
    {
        private CurveVector m_curve;
        /// <summary>
        /// Pieces whose midpoint lies within this XY distance of the boundary are treated as lying
        /// on it and are dropped from both sides.
        /// </summary>
        private const double _DISTANCE_TOL = 0.001;

        public IncrementalCurveVectorClipper(CurveVector curve)
        {
            m_curve = curve;
        }

        public void Clip(CurveVector clipBoundary, bool outside)
        {
            // A null curve stays null, so Clip has no effect.
            if (m_curve == null)
            {
                return;
            }
            m_curve = DoClip(clipBoundary, outside);
        }

        private CurveVector DoClip(CurveVector cvBoundaries, bool outside)
        {
            if (m_curve == null)
            {
                return null;
            }
            CurveVector curveVector = CurveVector.Create(CurveVector.BoundaryType.Open);
            CurveVector curveVector2 = CurveVector.Create(CurveVector.BoundaryType.Open);
            AppendSplitCurvesByRegion(m_curve, cvBoundaries, curveVector, curveVector2);
            // If no piece is classified, for example when the curve runs along the boundary, the
            // curve is kept unchanged rather than emptied.
            if (((CurveVectorIList)curveVector).Count == 0 && ((CurveVectorIList)curveVector2).Count == 0)
            {
                return m_curve;
            }
            if (outside)
            {
                return curveVector2;
            }
            return curveVector;
        }

        private void AppendSplitCurvesByRegion(CurveVector cv, CurveVector cvBoundaries, CurveVector cvInside, CurveVector cvOutside)
        {
            foreach (CurvePrimitive item in cv.CloneWithSplits(cvBoundaries))
            {
                // Because the curve is split at boundary crossings, each piece lies wholly on one
                // side, and its midpoint classifies the whole piece. Pieces whose midpoint cannot
                // be evaluated are dropped.
                if (item.FractionToPoint(0.5, out var point))
                {
                    if (cvBoundaries.ClosestPointBoundedXY(point).Point.DistanceXY(point) > _DISTANCE_TOL)
                    {
                        // A point classified as On goes to neither output.
                        CurveVector.InOutClassification inOutClassification = cvBoundaries.PointInOnOutXY(point);
                        if (inOutClassification == CurveVector.InOutClassification.In)
                        {
                            ((CurveVectorIList)cvInside).Add(item.Clone());
                        }
                        if (inOutClassification == CurveVector.InOutClassification.Out)
                        {
                            ((CurveVectorIList)cvOutside).Add(item.Clone());
                        }
                    }
                }
            }
        }

        public CurveVector CurveVector
        {
            get
            {
                return m_curve;
            }
        }
    }
}
