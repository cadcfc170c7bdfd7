// Stand-in for the host geometry library's affine transform (Bentley.GeometryNET.DTransform3d): a 3x3 matrix and a
// translation, point' = matrix * point + translation.
namespace Bentley.GeometryNET
{
    public partial struct DTransform3d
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

        /// <summary>The matrix's turn and scale, no translation.</summary>
        public DTransform3d(DMatrix3d matrix)
        {
            M00 = matrix.XX; M01 = matrix.XY; M02 = matrix.XZ; Tx = 0;
            M10 = matrix.YX; M11 = matrix.YY; M12 = matrix.YZ; Ty = 0;
            M20 = matrix.ZX; M21 = matrix.ZY; M22 = matrix.ZZ; Tz = 0;
        }

        /// <summary>A move by the given distances (no rotation or scale).</summary>
        public static DTransform3d FromTranslation(double x, double y, double z)
        {
            return new DTransform3d { M00 = 1, M11 = 1, M22 = 1, Tx = x, Ty = y, Tz = z };
        }

        public DVector3d RowX
        {
            get { return new DVector3d(M00, M01, M02); }
        }

        public DVector3d RowY
        {
            get { return new DVector3d(M10, M11, M12); }
        }

        public DVector3d RowZ
        {
            get { return new DVector3d(M20, M21, M22); }
        }

        /// <summary>The translation part.</summary>
        public DPoint3d Translation
        {
            get { return new DPoint3d(Tx, Ty, Tz); }
            set { Tx = value.X; Ty = value.Y; Tz = value.Z; }
        }

        /// <summary>Sets the matrix row of that index (0 to 2).</summary>
        public void SetRow(int index, DVector3d row)
        {
            switch (index)
            {
                case 0: M00 = row.X; M01 = row.Y; M02 = row.Z; break;
                case 1: M10 = row.X; M11 = row.Y; M12 = row.Z; break;
                case 2: M20 = row.X; M21 = row.Y; M22 = row.Z; break;
                default: throw new System.ArgumentOutOfRangeException("index");
            }
        }

        public DPoint3d Multiply(DPoint3d point)
        {
            return new DPoint3d(
                M00 * point.X + M01 * point.Y + M02 * point.Z + Tx,
                M10 * point.X + M11 * point.Y + M12 * point.Z + Ty,
                M20 * point.X + M21 * point.Y + M22 * point.Z + Tz);
        }

        /// <summary>The inverse transform; false (and the identity) when the matrix part is singular.</summary>
        public bool TryInvert(out DTransform3d inverse)
        {
            double det = M00 * (M11 * M22 - M12 * M21) - M01 * (M10 * M22 - M12 * M20) + M02 * (M10 * M21 - M11 * M20);
            inverse = new DTransform3d { M00 = 1, M11 = 1, M22 = 1 };
            if (det == 0)
                return false;
            inverse.M00 = (M11 * M22 - M12 * M21) / det;
            inverse.M01 = (M02 * M21 - M01 * M22) / det;
            inverse.M02 = (M01 * M12 - M02 * M11) / det;
            inverse.M10 = (M12 * M20 - M10 * M22) / det;
            inverse.M11 = (M00 * M22 - M02 * M20) / det;
            inverse.M12 = (M02 * M10 - M00 * M12) / det;
            inverse.M20 = (M10 * M21 - M11 * M20) / det;
            inverse.M21 = (M01 * M20 - M00 * M21) / det;
            inverse.M22 = (M00 * M11 - M01 * M10) / det;
            inverse.Tx = -(inverse.M00 * Tx + inverse.M01 * Ty + inverse.M02 * Tz);
            inverse.Ty = -(inverse.M10 * Tx + inverse.M11 * Ty + inverse.M12 * Tz);
            inverse.Tz = -(inverse.M20 * Tx + inverse.M21 * Ty + inverse.M22 * Tz);
            return true;
        }

        /// <summary>The matrix applied about the fixed point (which stays where it is).</summary>
        public static DTransform3d FromMatrixAndFixedPoint(DMatrix3d matrix, DPoint3d fixedPoint)
        {
            DTransform3d t = new DTransform3d
            {
                M00 = matrix.XX, M01 = matrix.XY, M02 = matrix.XZ,
                M10 = matrix.YX, M11 = matrix.YY, M12 = matrix.YZ,
                M20 = matrix.ZX, M21 = matrix.ZY, M22 = matrix.ZZ,
            };
            DPoint3d moved = t.Multiply(fixedPoint);
            t.Tx = fixedPoint.X - moved.X;
            t.Ty = fixedPoint.Y - moved.Y;
            t.Tz = fixedPoint.Z - moved.Z;
            return t;
        }

        public void Multiply(out DPoint3d result, DPoint3d point)
        {
            result = Multiply(point);
        }
    }
}
