// Stand-in for the host's COM application object (Bentley.Interop.MicroStationDGN.Application), continued: the point and
// matrix helpers reference-attachment code calls.
namespace Bentley.Interop.MicroStationDGN
{
    public partial class Application
    {
        /// <summary>Whether the points are no farther apart than the tolerance in each coordinate.</summary>
        public bool Point3dEqualTolerance(Point3d Point1, Point3d Point2, double Tolerance)
        {
            return System.Math.Abs(Point1.X - Point2.X) <= Tolerance && System.Math.Abs(Point1.Y - Point2.Y) <= Tolerance
                && System.Math.Abs(Point1.Z - Point2.Z) <= Tolerance;
        }

        /// <summary>Whether the matrix is a rotation in plan (about Z only); its angle in radians when it is.</summary>
        public bool Matrix3dIsXYRotation(ref Matrix3d Matrix, ref double RadiansOut)
        {
            const double tolerance = 1e-10;
            Matrix3d m = Matrix;
            bool planar = System.Math.Abs(m.RowX.Z) < tolerance && System.Math.Abs(m.RowY.Z) < tolerance
                && System.Math.Abs(m.RowZ.X) < tolerance && System.Math.Abs(m.RowZ.Y) < tolerance && System.Math.Abs(m.RowZ.Z - 1) < tolerance
                && System.Math.Abs(m.RowX.X - m.RowY.Y) < tolerance && System.Math.Abs(m.RowX.Y + m.RowY.X) < tolerance
                && System.Math.Abs(m.RowX.X * m.RowX.X + m.RowY.X * m.RowY.X - 1) < tolerance;
            if (planar)
                RadiansOut = System.Math.Atan2(m.RowY.X, m.RowX.X);
            return planar;
        }
    }
}
