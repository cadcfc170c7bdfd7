// Stand-in for the host geometry library's 3D point (Bentley.GeometryNET): real arithmetic.
using System;

namespace Bentley.GeometryNET
{
    public partial struct DPoint3d
    {
        public double X;
        public double Y;
        public double Z;

        public DPoint3d(double x, double y, double z)
        {
            X = x; Y = y; Z = z;
        }

        public DPoint3d(double x, double y) : this(x, y, 0) { }

        public DPoint3d(DPoint3d point) : this(point.X, point.Y, point.Z) { }

        /// <summary>The origin.</summary>
        public static readonly DPoint3d Zero = new DPoint3d(0, 0, 0);

        public double Distance(DPoint3d other)
        {
            return Math.Sqrt((X - other.X) * (X - other.X) + (Y - other.Y) * (Y - other.Y) + (Z - other.Z) * (Z - other.Z));
        }

        public static DPoint3d operator +(DPoint3d point, DVector3d vector)
        {
            return new DPoint3d(point.X + vector.X, point.Y + vector.Y, point.Z + vector.Z);
        }

        public static DVector3d operator -(DPoint3d a, DPoint3d b)
        {
            return new DVector3d(a.X - b.X, a.Y - b.Y, a.Z - b.Z);
        }

        public override string ToString()
        {
            return X + "," + Y + "," + Z;
        }

        public static DPoint3d Add(DPoint3d point, DVector3d vector)
        {
            return point + vector;
        }

        /// <summary>The sum of two points taken as vectors.</summary>
        public static DPoint3d Add(DPoint3d a, DPoint3d b)
        {
            return new DPoint3d(a.X + b.X, a.Y + b.Y, a.Z + b.Z);
        }

        /// <summary>The vector scaled, as a point.</summary>
        public static DPoint3d Multiply(DVector3d vector, double scale)
        {
            return new DPoint3d(vector.X * scale, vector.Y * scale, vector.Z * scale);
        }

        public static DVector3d Subtract(DPoint3d a, DPoint3d b)
        {
            return a - b;
        }

        public static DPoint3d operator +(DPoint3d a, DPoint3d b)
        {
            return new DPoint3d(a.X + b.X, a.Y + b.Y, a.Z + b.Z);
        }

        /// <summary>Distance in the XY plane (Z ignored).</summary>
        public double DistanceXY(DPoint3d other)
        {
            return Math.Sqrt((X - other.X) * (X - other.X) + (Y - other.Y) * (Y - other.Y));
        }

        /// <summary>True if X and Y are exactly equal (Z ignored).</summary>
        public bool EqualsXY(DPoint3d other)
        {
            return X == other.X && Y == other.Y;
        }

        /// <summary>True if X and Y each differ by no more than the tolerance (Z ignored).</summary>
        public bool IsWithinToleranceXY(DPoint3d other, double tolerance)
        {
            return Math.Abs(X - other.X) <= tolerance && Math.Abs(Y - other.Y) <= tolerance;
        }

        public static readonly DPoint3d UnitZ = new DPoint3d(0, 0, 1);

        /// <summary>The point at that distance from the origin in the direction of the angle in plan.</summary>
        public static DPoint3d Polar(double radius, Angle angle)
        {
            return new DPoint3d(radius * System.Math.Cos(angle.Radians), radius * System.Math.Sin(angle.Radians), 0);
        }
    }
}
