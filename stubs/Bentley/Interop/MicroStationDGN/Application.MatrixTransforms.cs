// Stand-in for the host's COM application (Bentley.Interop.MicroStationDGN.Application): degrees to radians, a scale
// matrix from three factors, the product of two matrices, a transform from a matrix and a translation, and a transform's
// inverse (216_Signals places its scaled, turned cells with them).
namespace Bentley.Interop.MicroStationDGN
{
    public partial class Application
    {
        public double Radians(double Degrees)
        {
            return Degrees * System.Math.PI / 180.0;
        }

        public Matrix3d Matrix3dFromScaleFactors(double ScaleX, double ScaleY, double ScaleZ)
        {
            return new Matrix3d { RowX = new Point3d { X = ScaleX }, RowY = new Point3d { Y = ScaleY }, RowZ = new Point3d { Z = ScaleZ } };
        }

        /// <summary>Matrix1 * Matrix2.</summary>
        public Matrix3d Matrix3dFromMatrix3dTimesMatrix3d(ref Matrix3d Matrix1, ref Matrix3d Matrix2)
        {
            Matrix3d a = Matrix1, b = Matrix2;
            return new Matrix3d { RowX = TimesRows(a.RowX, b), RowY = TimesRows(a.RowY, b), RowZ = TimesRows(a.RowZ, b) };
        }

        /// <summary>p' = Matrix p + Translation.</summary>
        public Transform3d Transform3dFromMatrix3dPoint3d(ref Matrix3d Matrix, ref Point3d Translation)
        {
            return new Transform3d
            {
                RowX = Matrix.RowX, TranslationX = Translation.X,
                RowY = Matrix.RowY, TranslationY = Translation.Y,
                RowZ = Matrix.RowZ, TranslationZ = Translation.Z,
            };
        }

        /// <summary>The transform undoing this one (the transform itself back when its matrix is singular).</summary>
        public Transform3d Transform3dInverse(ref Transform3d Transform)
        {
            Point3d x = Transform.RowX, y = Transform.RowY, z = Transform.RowZ;
            double det = x.X * (y.Y * z.Z - y.Z * z.Y) - x.Y * (y.X * z.Z - y.Z * z.X) + x.Z * (y.X * z.Y - y.Y * z.X);
            if (System.Math.Abs(det) < 1.0e-14)
                return Transform;
            Point3d ix = new Point3d { X = (y.Y * z.Z - y.Z * z.Y) / det, Y = (x.Z * z.Y - x.Y * z.Z) / det, Z = (x.Y * y.Z - x.Z * y.Y) / det };
            Point3d iy = new Point3d { X = (y.Z * z.X - y.X * z.Z) / det, Y = (x.X * z.Z - x.Z * z.X) / det, Z = (x.Z * y.X - x.X * y.Z) / det };
            Point3d iz = new Point3d { X = (y.X * z.Y - y.Y * z.X) / det, Y = (x.Y * z.X - x.X * z.Y) / det, Z = (x.X * y.Y - x.Y * y.X) / det };
            double tx = Transform.TranslationX, ty = Transform.TranslationY, tz = Transform.TranslationZ;
            return new Transform3d
            {
                RowX = ix, TranslationX = -(ix.X * tx + ix.Y * ty + ix.Z * tz),
                RowY = iy, TranslationY = -(iy.X * tx + iy.Y * ty + iy.Z * tz),
                RowZ = iz, TranslationZ = -(iz.X * tx + iz.Y * ty + iz.Z * tz),
            };
        }

        private static Point3d TimesRows(Point3d row, Matrix3d b)
        {
            return new Point3d
            {
                X = row.X * b.RowX.X + row.Y * b.RowY.X + row.Z * b.RowZ.X,
                Y = row.X * b.RowX.Y + row.Y * b.RowY.Y + row.Z * b.RowZ.Y,
                Z = row.X * b.RowX.Z + row.Y * b.RowY.Z + row.Z * b.RowZ.Z,
            };
        }
    }
}
