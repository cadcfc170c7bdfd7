// Stand-in for the host geometry library's point, vector and angle members the civil geometry model
// (009_BentleyRalmeNoGeometryModel) calls: uniform scaling matrix, transform from matrix and translation, point equality, scaling, Set, FromXY/FromXYZ and squared distances, the 2D vector's
// normalization, dot and cross products and scaling, angle sum, PI and radian normalization (of an angle's radians too). Extension members, so the
// structs themselves are untouched.
using System;

namespace Bentley.GeometryNET
{
    public static class PointVectorAngleMembers
    {
        extension(DPoint3d)
        {
            /// <summary>Exact equality of the three coordinates.</summary>
            public static bool operator ==(DPoint3d left, DPoint3d right)
            {
                return left.X == right.X && left.Y == right.Y && left.Z == right.Z;
            }

            public static bool operator !=(DPoint3d left, DPoint3d right)
            {
                return !(left == right);
            }

            public static DPoint3d operator *(double scale, DPoint3d point)
            {
                return new DPoint3d(scale * point.X, scale * point.Y, scale * point.Z);
            }

            public static DPoint3d FromXY(double x, double y)
            {
                return new DPoint3d(x, y, 0.0);
            }

            public static DPoint3d FromXYZ(double x, double y, double z)
            {
                return new DPoint3d(x, y, z);
            }
        }

        extension(ref DPoint3d point)
        {
            public void Set(double x, double y, double z)
            {
                point.X = x;
                point.Y = y;
                point.Z = z;
            }
        }

        extension(DPoint3d point)
        {
            public double DistanceSquared(DPoint3d other)
            {
                double dx = point.X - other.X, dy = point.Y - other.Y, dz = point.Z - other.Z;
                return dx * dx + dy * dy + dz * dz;
            }

            public double DistanceSquaredXY(DPoint3d other)
            {
                double dx = point.X - other.X, dy = point.Y - other.Y;
                return dx * dx + dy * dy;
            }
        }

        extension(DMatrix3d)
        {
            /// <summary>The uniform scaling matrix.</summary>
            public static DMatrix3d Scale(double scale)
            {
                return new DMatrix3d(scale, 0, 0, 0, scale, 0, 0, 0, scale);
            }
        }

        extension(DTransform3d)
        {
            /// <summary>The matrix followed by the translation (the origin goes to the translation).</summary>
            public static DTransform3d FromMatrixAndTranslation(DMatrix3d matrix, DPoint3d translation)
            {
                DTransform3d transform = new DTransform3d(matrix);
                transform.Tx = translation.X;
                transform.Ty = translation.Y;
                transform.Tz = translation.Z;
                return transform;
            }
        }

        extension(DVector2d)
        {
            public static DVector2d Multiply(double scale, DVector2d vector)
            {
                return new DVector2d(scale * vector.X, scale * vector.Y);
            }
        }

        extension(ref DVector2d vector)
        {
            /// <summary>Scales the vector to unit length (a zero vector stays zero).</summary>
            public void NormalizeInPlace()
            {
                double magnitude = Math.Sqrt(vector.X * vector.X + vector.Y * vector.Y);
                if (magnitude == 0.0)
                    return;
                vector.X /= magnitude;
                vector.Y /= magnitude;
            }
        }

        extension(DVector2d vector)
        {
            public double DotProduct(DVector2d other)
            {
                return vector.X * other.X + vector.Y * other.Y;
            }

            public double CrossProduct(DVector2d other)
            {
                return vector.X * other.Y - vector.Y * other.X;
            }
        }

        extension(Angle)
        {
            public static Angle operator +(Angle left, Angle right)
            {
                return Angle.FromRadians(left.Radians + right.Radians);
            }

            public static Angle PI => Angle.Pi;

            /// <summary>The same direction in [0, 2π).</summary>
            public static double NormalizeRadiansToPositive(double radians)
            {
                double twoPi = 2.0 * Math.PI;
                double value = radians % twoPi;
                return value < 0.0 ? value + twoPi : value;
            }

            /// <summary>The same direction in (-π, π].</summary>
            public static double NormalizeRadiansAroundZero(double radians)
            {
                double value = NormalizeRadiansToPositive(radians);
                return value > Math.PI ? value - 2.0 * Math.PI : value;
            }
        }
    }

    /// <summary>Radian normalization on an angle's radians (apart from Angle's static forms, which lower to the same signatures).</summary>
    public static class RadianMembers
    {
        extension(double radians)
        {
            /// <summary>The same direction in [0, 2π).</summary>
            public double NormalizeRadiansToPositive()
            {
                return Angle.NormalizeRadiansToPositive(radians);
            }

            /// <summary>The same direction in (-π, π].</summary>
            public double NormalizeRadiansAroundZero()
            {
                return Angle.NormalizeRadiansAroundZero(radians);
            }
        }
    }
}
