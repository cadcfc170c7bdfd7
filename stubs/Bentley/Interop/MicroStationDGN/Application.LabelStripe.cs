// Stand-in for the host's COM application (Bentley.Interop.MicroStationDGN.Application), the members
// 197_PavementMarkingTool's stripe label calls: a vector from a point, the angle between two vectors, and the by-value
// twins of by-reference arguments (COM lets either be passed; generic, so each call finds one form and VB callers keep
// theirs).
using System;

namespace Bentley.Interop.MicroStationDGN
{
    public partial class Application
    {
        public Vector3d Vector3dFromPoint3d<T>(T Point) where T : struct
        {
            Point3d point = (Point3d)(object)Point;
            return new Vector3d { X = point.X, Y = point.Y, Z = point.Z };
        }

        /// <summary>The angle between the two vectors (radians, 0 to pi; 0 when one is zero).</summary>
        public double Vector3dAngleBetweenVectors(ref Vector3d Vector1, ref Vector3d Vector2)
        {
            double dot = Vector1.X * Vector2.X + Vector1.Y * Vector2.Y + Vector1.Z * Vector2.Z;
            double cx = Vector1.Y * Vector2.Z - Vector1.Z * Vector2.Y, cy = Vector1.Z * Vector2.X - Vector1.X * Vector2.Z, cz = Vector1.X * Vector2.Y - Vector1.Y * Vector2.X;
            return Math.Atan2(Math.Sqrt(cx * cx + cy * cy + cz * cz), dot);
        }

        public bool Matrix3dIsXYRotation<T>(T Matrix, ref double RadiansOut) where T : struct
        {
            Matrix3d matrix = (Matrix3d)(object)Matrix;
            return Matrix3dIsXYRotation(ref matrix, ref RadiansOut);
        }

        internal DimensionElement CreateDimensionElement1<T>(_Element Template, T Rotation, MsdDimType Type, View View = null) where T : struct
        {
            Matrix3d rotation = (Matrix3d)(object)Rotation;
            return CreateDimensionElement1(Template, ref rotation, Type, View);
        }
    }
}
