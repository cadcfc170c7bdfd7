// Stand-in for the host geometry library's ellipse axes (Bentley.GeometryNET.DEllipse3d.GetMajorMinorData), for
// 197_PavementMarkingTool's end caps: the centre, the frame of the two axes (columns: first axis, second axis,
// normal, as unit vectors), their lengths, and the start and sweep angles (the stand-in's ellipses have square axes).
namespace Bentley.GeometryNET
{
    public partial struct DEllipse3d
    {
        public void GetMajorMinorData(out DPoint3d center, out DMatrix3d matrix, out double radius0, out double radius90, out Angle start, out Angle sweep)
        {
            center = Center;
            radius0 = Vector0.Magnitude;
            radius90 = Vector90.Magnitude;
            DVector3d x = Vector0, y = Vector90;
            x.NormalizeInPlace();
            y.NormalizeInPlace();
            DVector3d z = x.CrossProduct(y);
            matrix = new DMatrix3d(x.X, y.X, z.X, x.Y, y.Y, z.Y, x.Z, y.Z, z.Z);
            start = Start;
            sweep = Sweep;
        }
    }
}
