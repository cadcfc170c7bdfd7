// Stand-in for the host's Bentley.GeometryNET.DVector3d (for the geometry model 009): dot products (3D and in plan,
// with another vector or its components), the cross product in plan, quarter turns in plan, negation and angles
// between vectors.
using System;

namespace Bentley.GeometryNET
{
    public partial struct DVector3d
    {
        public double DotProduct(DVector3d other)
        {
            return X * other.X + Y * other.Y + Z * other.Z;
        }

        public double DotProduct(double x, double y)
        {
            return X * x + Y * y;
        }

        public double DotProduct(double x, double y, double z)
        {
            return X * x + Y * y + Z * z;
        }

        public double DotProductXY(DVector3d other)
        {
            return X * other.X + Y * other.Y;
        }

        /// <summary>The z component of the cross product of the two vectors in plan.</summary>
        public double CrossProductXY(DVector3d other)
        {
            return X * other.Y - Y * other.X;
        }

        /// <summary>The vector turned a quarter clockwise in plan.</summary>
        public DVector3d Rotate90CWXY()
        {
            return new DVector3d(Y, -X, Z);
        }

        /// <summary>The vector turned a quarter counterclockwise in plan.</summary>
        public DVector3d Rotate90CCWXY()
        {
            return new DVector3d(-Y, X, Z);
        }

        public static DVector3d Negate(DVector3d vector)
        {
            return new DVector3d(-vector.X, -vector.Y, -vector.Z);
        }

        /// <summary>The angle (0 to pi) between the two vectors.</summary>
        public Angle AngleTo(DVector3d other)
        {
            double cross = new DVector3d(Y * other.Z - Z * other.Y, Z * other.X - X * other.Z, X * other.Y - Y * other.X).Magnitude;
            return Angle.FromRadians(Math.Atan2(cross, DotProduct(other)));
        }

        /// <summary>The signed angle (-pi to pi) from this vector to the other in plan.</summary>
        public Angle AngleToXY(DVector3d other)
        {
            return Angle.FromRadians(Math.Atan2(CrossProductXY(other), DotProductXY(other)));
        }

        /// <summary>The signed angle (-pi to pi) from the first vector to the second in plan.</summary>
        public static Angle AngleXYBetween(DVector3d vector0, DVector3d vector1)
        {
            return vector0.AngleToXY(vector1);
        }
    }
}
