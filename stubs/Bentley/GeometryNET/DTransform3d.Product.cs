// Stand-in for the host geometry library's transform product (Bentley.GeometryNET.DTransform3d * DTransform3d), for
// 197_PavementMarkingTool's end cap rotation: the transform applying the right one first, then the left one.
namespace Bentley.GeometryNET
{
    public partial struct DTransform3d
    {
        public static DTransform3d operator *(DTransform3d a, DTransform3d b)
        {
            DTransform3d r = new DTransform3d();
            r.M00 = a.M00 * b.M00 + a.M01 * b.M10 + a.M02 * b.M20;
            r.M01 = a.M00 * b.M01 + a.M01 * b.M11 + a.M02 * b.M21;
            r.M02 = a.M00 * b.M02 + a.M01 * b.M12 + a.M02 * b.M22;
            r.M10 = a.M10 * b.M00 + a.M11 * b.M10 + a.M12 * b.M20;
            r.M11 = a.M10 * b.M01 + a.M11 * b.M11 + a.M12 * b.M21;
            r.M12 = a.M10 * b.M02 + a.M11 * b.M12 + a.M12 * b.M22;
            r.M20 = a.M20 * b.M00 + a.M21 * b.M10 + a.M22 * b.M20;
            r.M21 = a.M20 * b.M01 + a.M21 * b.M11 + a.M22 * b.M21;
            r.M22 = a.M20 * b.M02 + a.M21 * b.M12 + a.M22 * b.M22;
            r.Tx = a.M00 * b.Tx + a.M01 * b.Ty + a.M02 * b.Tz + a.Tx;
            r.Ty = a.M10 * b.Tx + a.M11 * b.Ty + a.M12 * b.Tz + a.Ty;
            r.Tz = a.M20 * b.Tx + a.M21 * b.Ty + a.M22 * b.Tz + a.Tz;
            return r;
        }
    }
}
