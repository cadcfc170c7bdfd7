// Stand-in for the host geometry library's 3D vector (Bentley.GeometryNET): real arithmetic.
using System;

namespace Bentley.GeometryNET
{
    public struct DVector3d
    {
        public double X;
        public double Y;
        public double Z;

        public DVector3d(double x, double y, double z)
        {
            X = x; Y = y; Z = z;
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

        /// <summary>Scales the vector to unit length (a zero vector stays zero).</summary>
        public void NormalizeInPlace()
        {
            double magnitude = Magnitude;
            if (magnitude > 0)
            {
                X /= magnitude; Y /= magnitude; Z /= magnitude;
            }
        }

        public void ScaleInPlace(double scale)
        {
            X *= scale; Y *= scale; Z *= scale;
        }

        public static explicit operator DPoint3d(DVector3d vector)
        {
            return new DPoint3d(vector.X, vector.Y, vector.Z);
        }
    }
}
