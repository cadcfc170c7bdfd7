// Stand-in for more of the host geometry library (Bentley.GeometryNET), for 019's manipulators: the intersection of two
// ranges and a range's diagonal, the X and Y unit vectors, XY magnitudes, a point's tolerance test and the 2D distance.
using System;

namespace Bentley.GeometryNET
{
    public static class RangeVectorToleranceMembers
    {
        extension(DRange3d)
        {
            /// <summary>The part common to both ranges (empty, low above high, when they do not overlap).</summary>
            public static DRange3d FromIntersection(DRange3d a, DRange3d b)
            {
                DRange3d range = new DRange3d();
                range.Low = new DPoint3d(Math.Max(a.Low.X, b.Low.X), Math.Max(a.Low.Y, b.Low.Y), Math.Max(a.Low.Z, b.Low.Z));
                range.High = new DPoint3d(Math.Min(a.High.X, b.High.X), Math.Min(a.High.Y, b.High.Y), Math.Min(a.High.Z, b.High.Z));
                return range;
            }
        }

        extension(DRange3d range)
        {
            public DVector3d DiagonalVector => range.High - range.Low;
        }

        extension(DVector3d)
        {
            public static DVector3d UnitX => new DVector3d(1, 0, 0);

            public static DVector3d UnitY => new DVector3d(0, 1, 0);
        }

        extension(DVector3d vector)
        {
            public double MagnitudeXY => Math.Sqrt(vector.X * vector.X + vector.Y * vector.Y);
        }

        extension(DPoint3d point)
        {
            public double MagnitudeXY => Math.Sqrt(point.X * point.X + point.Y * point.Y);

            /// <summary>True when every coordinate differs from the other point's by at most tolerance.</summary>
            public bool IsWithinTolerance(DPoint3d other, double tolerance)
            {
                return Math.Abs(point.X - other.X) <= tolerance && Math.Abs(point.Y - other.Y) <= tolerance && Math.Abs(point.Z - other.Z) <= tolerance;
            }
        }

        extension(DPoint2d point)
        {
            public double Distance(DPoint2d other)
            {
                double dx = point.X - other.X, dy = point.Y - other.Y;
                return Math.Sqrt(dx * dx + dy * dy);
            }
        }
    }
}
