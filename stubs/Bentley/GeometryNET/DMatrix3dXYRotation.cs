// Stand-in for the host geometry library's rotations in the XY plane (Bentley.GeometryNET.DMatrix3d.XYRotation and
// IsXYRotation): a rotation about Z by an angle, and the test whether a matrix is one (giving its angle).
using System;

namespace Bentley.GeometryNET
{
    public static class DMatrix3dXYRotation
    {
        private const double Tolerance = 1.0e-10;

        extension(DMatrix3d)
        {
            public static DMatrix3d XYRotation(Angle angle)
            {
                return DMatrix3d.Rotation(2, angle);
            }
        }

        extension(DMatrix3d matrix)
        {
            /// <summary>True when the matrix turns about Z only (no scale, no tilt); the angle is then its turn.</summary>
            public bool IsXYRotation(out Angle angle)
            {
                angle = Angle.FromRadians(Math.Atan2(matrix.YX, matrix.XX));
                return Math.Abs(matrix.ZZ - 1.0) < Tolerance
                    && Math.Abs(matrix.XZ) < Tolerance && Math.Abs(matrix.YZ) < Tolerance
                    && Math.Abs(matrix.ZX) < Tolerance && Math.Abs(matrix.ZY) < Tolerance
                    && Math.Abs(matrix.XX - matrix.YY) < Tolerance && Math.Abs(matrix.XY + matrix.YX) < Tolerance
                    && Math.Abs(matrix.XX * matrix.XX + matrix.YX * matrix.YX - 1.0) < Tolerance;
            }
        }
    }
}
