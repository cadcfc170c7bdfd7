// Stand-in for the host geometry library's affine transform (Bentley.GeometryNET.DTransform3d): a 3x3 matrix and a
// translation, point' = matrix * point + translation.
namespace Bentley.GeometryNET
{
    public struct DTransform3d
    {
        public double M00, M01, M02, Tx;
        public double M10, M11, M12, Ty;
        public double M20, M21, M22, Tz;

        /// <summary>A uniform scale that leaves the fixed point where it is.</summary>
        public static DTransform3d FromUniformScaleAndFixedPoint(DPoint3d fixedPoint, double scale)
        {
            return new DTransform3d
            {
                M00 = scale, M11 = scale, M22 = scale,
                Tx = fixedPoint.X * (1 - scale),
                Ty = fixedPoint.Y * (1 - scale),
                Tz = fixedPoint.Z * (1 - scale),
            };
        }

        /// <summary>A move by the given distances (no rotation or scale).</summary>
        public static DTransform3d FromTranslation(double x, double y, double z)
        {
            return new DTransform3d { M00 = 1, M11 = 1, M22 = 1, Tx = x, Ty = y, Tz = z };
        }

        public DPoint3d Multiply(DPoint3d point)
        {
            return new DPoint3d(
                M00 * point.X + M01 * point.Y + M02 * point.Z + Tx,
                M10 * point.X + M11 * point.Y + M12 * point.Z + Ty,
                M20 * point.X + M21 * point.Y + M22 * point.Z + Tz);
        }
    }
}
