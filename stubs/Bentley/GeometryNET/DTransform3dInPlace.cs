// Stand-in for the host's in-place matrix and transform members (Bentley.GeometryNET.DMatrix3d.ScaleInPlace,
// DTransform3d.Matrix, DTransform3d.MultiplyInPlace), for 005_BentleyRalmeNoDgn's arrow drawing.
namespace Bentley.GeometryNET
{
    public partial struct DMatrix3d
    {
        /// <summary>Scales every entry by the factor.</summary>
        public void ScaleInPlace(double scale)
        {
            XX *= scale; XY *= scale; XZ *= scale;
            YX *= scale; YY *= scale; YZ *= scale;
            ZX *= scale; ZY *= scale; ZZ *= scale;
        }
    }

    public partial struct DTransform3d
    {
        /// <summary>The turn and scale part.</summary>
        public DMatrix3d Matrix
        {
            get { return new DMatrix3d(M00, M01, M02, M10, M11, M12, M20, M21, M22); }
            set
            {
                M00 = value.XX; M01 = value.XY; M02 = value.XZ;
                M10 = value.YX; M11 = value.YY; M12 = value.YZ;
                M20 = value.ZX; M21 = value.ZY; M22 = value.ZZ;
            }
        }

        /// <summary>Replaces the point by its transformed position.</summary>
        public void MultiplyInPlace(ref DPoint3d point)
        {
            point = Multiply(point);
        }
    }
}
