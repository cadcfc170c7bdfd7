// Stand-in for the host geometry library's 3D vector (Bentley.GeometryNET): real arithmetic.
using System;

namespace Bentley.GeometryNET
{
    public partial struct DVector3d
    {
        public double X;
        public double Y;
        public double Z;

        public DVector3d(double x, double y, double z)
        {
            X = x; Y = y; Z = z;
        }

        /// <summary>The angle of the vector's projection on the XY plane, from the X axis, counter-clockwise.</summary>
        public Angle AngleXY
        {
            get { return Angle.FromRadians(Math.Atan2(Y, X)); }
        }

        public double Magnitude
        {
            get { return Math.Sqrt(X * X + Y * Y + Z * Z); }
        }

        public static DVector3d operator *(DVector3d vector, double scale)
        {
            return new DVector3d(vector.X * scale, vector.Y * scale, vector.Z * scale);
        }

        public static DVector3d operator +(DVector3d a, DVector3d b)
        {
            return new DVector3d(a.X + b.X, a.Y + b.Y, a.Z + b.Z);
        }

        /// <summary>Scales the vector to unit length (a zero vector stays zero); returns its length before.</summary>
        public double NormalizeInPlace()
        {
            double magnitude = Magnitude;
            if (magnitude > 0)
            {
                X /= magnitude; Y /= magnitude; Z /= magnitude;
            }
            return magnitude;
        }

        public void ScaleInPlace(double scale)
        {
            X *= scale; Y *= scale; Z *= scale;
        }

        public static explicit operator DPoint3d(DVector3d vector)
        {
            return new DPoint3d(vector.X, vector.Y, vector.Z);
        }

        /// <summary>The vector from the first point to the second.</summary>
        public DVector3d(DPoint3d start, DPoint3d end) : this(end.X - start.X, end.Y - start.Y, end.Z - start.Z)
        {
        }

        public static readonly DVector3d UnitZ = new DVector3d(0, 0, 1);

        public static readonly DVector3d Zero = new DVector3d(0, 0, 0);

        /// <summary>The X, Y or Z component for index 0, 1 or 2 (any other index taken cyclically).</summary>
        public double GetComponent(int index)
        {
            switch (Geometry.Cyclic3dAxis(index))
            {
                case 0: return X;
                case 1: return Y;
                default: return Z;
            }
        }

        public void NegateInPlace()
        {
            X = -X; Y = -Y; Z = -Z;
        }

        public DVector3d CrossProduct(DVector3d other)
        {
            return new DVector3d(Y * other.Z - Z * other.Y, Z * other.X - X * other.Z, X * other.Y - Y * other.X);
        }

        /// <summary>True when each component differs from the other's by no more than the tolerance.</summary>
        public bool IsWithinTolerance(DVector3d other, double tolerance)
        {
            return System.Math.Abs(X - other.X) <= tolerance && System.Math.Abs(Y - other.Y) <= tolerance && System.Math.Abs(Z - other.Z) <= tolerance;
        }
    }
}
