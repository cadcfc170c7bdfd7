// Stand-in for the host geometry library's 3D point (Bentley.GeometryNET): real arithmetic.
using System;

namespace Bentley.GeometryNET
{
    public struct DPoint3d
    {
        public double X;
        public double Y;
        public double Z;

        public DPoint3d(double x, double y, double z)
        {
            X = x; Y = y; Z = z;
        }

        public DPoint3d(double x, double y) : this(x, y, 0) { }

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
    }
}
