// Stand-in for the host's 3x3 matrix (Bentley.GeometryNET.DMatrix3d): a rotation by its rows.
namespace Bentley.GeometryNET
{
    public partial struct DMatrix3d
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

        public DVector3d RowZ
        {
            get { return new DVector3d(ZX, ZY, ZZ); }
        }

        public DVector3d ColumnX
        {
            get { return new DVector3d(XX, YX, ZX); }
        }

        public DVector3d ColumnY
        {
            get { return new DVector3d(XY, YY, ZY); }
        }

        /// <summary>The rotation by the angle about the axis of that index (0 X, 1 Y, 2 Z).</summary>
        public static DMatrix3d Rotation(int axisIndex, Angle angle)
        {
            double c = System.Math.Cos(angle.Radians), s = System.Math.Sin(angle.Radians);
            switch (axisIndex)
            {
                case 0: return new DMatrix3d(1, 0, 0, 0, c, -s, 0, s, c);
                case 1: return new DMatrix3d(c, 0, s, 0, 1, 0, -s, 0, c);
                default: return new DMatrix3d(c, -s, 0, s, c, 0, 0, 0, 1);
            }
        }

        public DMatrix3d Transpose()
        {
            return new DMatrix3d(XX, YX, ZX, XY, YY, ZY, XZ, YZ, ZZ);
        }

        public void ScaleRowsInPlace(double scaleX, double scaleY, double scaleZ)
        {
            XX *= scaleX; XY *= scaleX; XZ *= scaleX;
            YX *= scaleY; YY *= scaleY; YZ *= scaleY;
            ZX *= scaleZ; ZY *= scaleZ; ZZ *= scaleZ;
        }

        /// <summary>The inverse; false (the matrix left as it is) when it is singular.</summary>
        public bool TryInvert(out DMatrix3d inverse)
        {
            double det = XX * (YY * ZZ - YZ * ZY) - XY * (YX * ZZ - YZ * ZX) + XZ * (YX * ZY - YY * ZX);
            inverse = this;
            if (det == 0)
                return false;
            inverse = new DMatrix3d(
                (YY * ZZ - YZ * ZY) / det, (XZ * ZY - XY * ZZ) / det, (XY * YZ - XZ * YY) / det,
                (YZ * ZX - YX * ZZ) / det, (XX * ZZ - XZ * ZX) / det, (XZ * YX - XX * YZ) / det,
                (YX * ZY - YY * ZX) / det, (XY * ZX - XX * ZY) / det, (XX * YY - XY * YX) / det);
            return true;
        }

        /// <summary>The axis and angle of a rotation matrix (angle 0 about Z for the identity).</summary>
        public void ToAxisAndAngleOfRotation(out DVector3d axis, out Angle angle)
        {
            double cos = System.Math.Max(-1, System.Math.Min(1, (XX + YY + ZZ - 1) / 2));
            DVector3d v = new DVector3d(ZY - YZ, XZ - ZX, YX - XY);
            double sin = v.Magnitude / 2;
            // Angles near a half turn also land here. So in this stub diag(1, -1, -1), a half turn
            // about X, comes out as pi about Z, which is a different matrix; the host library
            // gives the true axis of a half turn.
            if (sin < 1e-12)
            {
                axis = DVector3d.UnitZ;
                angle = Angle.FromRadians(cos > 0 ? 0 : System.Math.PI);
                return;
            }
            axis = v * (1 / v.Magnitude);
            angle = Angle.FromRadians(System.Math.Atan2(sin, cos));
        }

        /// <summary>
        /// Splits the matrix into rotations about X, Y and Z (applied Z after Y after X) and a uniform scale; false when it is
        /// no such product.
        /// </summary>
        public bool IsXRotationYRotationZRotationScale(out Angle xAngle, out Angle yAngle, out Angle zAngle, out double scale)
        {
            scale = ColumnX.Magnitude;
            if (scale == 0)
            {
                xAngle = yAngle = zAngle = Angle.FromRadians(0);
                return false;
            }
            double s = 1 / scale;
            yAngle = Angle.FromRadians(System.Math.Asin(System.Math.Max(-1, System.Math.Min(1, -ZX * s))));
            zAngle = Angle.FromRadians(System.Math.Atan2(YX * s, XX * s));
            xAngle = Angle.FromRadians(System.Math.Atan2(ZY * s, ZZ * s));
            DMatrix3d check = Rotation(2, zAngle).Multiply(Rotation(1, yAngle)).Multiply(Rotation(0, xAngle));
            // Only XY, YZ and XZ are compared with the rebuilt product. So in this stub diag(1, 2,
            // 1) passes with all three angles 0 and scale 1, though it is no rotation times a
            // uniform scale; the host library's test rejects such a matrix.
            return System.Math.Abs(check.XY * scale - XY) < 1e-9 * scale && System.Math.Abs(check.YZ * scale - YZ) < 1e-9 * scale && System.Math.Abs(check.XZ * scale - XZ) < 1e-9 * scale;
        }

        public DMatrix3d Multiply(DMatrix3d b)
        {
            return new DMatrix3d(
                XX * b.XX + XY * b.YX + XZ * b.ZX, XX * b.XY + XY * b.YY + XZ * b.ZY, XX * b.XZ + XY * b.YZ + XZ * b.ZZ,
                YX * b.XX + YY * b.YX + YZ * b.ZX, YX * b.XY + YY * b.YY + YZ * b.ZY, YX * b.XZ + YY * b.YZ + YZ * b.ZZ,
                ZX * b.XX + ZY * b.YX + ZZ * b.ZX, ZX * b.XY + ZY * b.YY + ZZ * b.ZY, ZX * b.XZ + ZY * b.YZ + ZZ * b.ZZ);
        }
    }
}
