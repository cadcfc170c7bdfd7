// Stand-in for the host's 3x3 matrix (Bentley.GeometryNET.DMatrix3d): a rotation by its rows.
namespace Bentley.GeometryNET
{
    public struct DMatrix3d
    {
        public double XX, XY, XZ, YX, YY, YZ, ZX, ZY, ZZ;

        public DMatrix3d(double xx, double xy, double xz, double yx, double yy, double yz, double zx, double zy, double zz)
        {
            XX = xx; XY = xy; XZ = xz; YX = yx; YY = yy; YZ = yz; ZX = zx; ZY = zy; ZZ = zz;
        }

        public static DMatrix3d Identity
        {
            get { return new DMatrix3d { XX = 1, YY = 1, ZZ = 1 }; }
        }
    }
}
