// Stand-in for the host's COM application (Bentley.Interop.MicroStationDGN.Application), the members 099_BraviLia's sign
// placement calls: a rotation about a vector, the XY cross product, the identity transform, a transform's translation,
// a point plus a scaled vector, an arc through three points, a data block made by its ProgID, and the by-value twins
// of by-reference arguments (COM lets either be passed; generic, so each call finds one form and VB callers keep theirs).
using System;
using Bentley.Host;

namespace Bentley.Interop.MicroStationDGN
{
    public partial class Application
    {
        /// <summary>The rotation by the angle (radians, right-handed) about the vector.</summary>
        public Matrix3d Matrix3dFromVectorAndRotationAngle(ref Point3d Vector, double Radians)
        {
            double length = Math.Sqrt(Vector.X * Vector.X + Vector.Y * Vector.Y + Vector.Z * Vector.Z);
            if (length == 0)
                return Matrix3dIdentity();
            double x = Vector.X / length, y = Vector.Y / length, z = Vector.Z / length, c = Math.Cos(Radians), s = Math.Sin(Radians), t = 1 - c;
            return new Matrix3d
            {
                RowX = new Point3d { X = t * x * x + c, Y = t * x * y - s * z, Z = t * x * z + s * y },
                RowY = new Point3d { X = t * x * y + s * z, Y = t * y * y + c, Z = t * y * z - s * x },
                RowZ = new Point3d { X = t * x * z - s * y, Y = t * y * z + s * x, Z = t * z * z + c },
            };
        }

        public Matrix3d Matrix3dFromVectorAndRotationAngle<T>(T Vector, double Radians) where T : struct
        {
            Point3d vector = (Point3d)(object)Vector;
            return Matrix3dFromVectorAndRotationAngle(ref vector, Radians);
        }

        /// <summary>The z part of the cross product of the two vectors in XY.</summary>
        public double Point3dCrossProductXY<T>(T Vector1, T Vector2) where T : struct
        {
            Point3d v1 = (Point3d)(object)Vector1, v2 = (Point3d)(object)Vector2;
            return v1.X * v2.Y - v1.Y * v2.X;
        }

        public Point3d Point3dSubtract<T>(T Point1, T Point2) where T : struct
        {
            Point3d p1 = (Point3d)(object)Point1, p2 = (Point3d)(object)Point2;
            return Point3dSubtract(ref p1, ref p2);
        }

        public Transform3d Transform3dIdentity()
        {
            return new Transform3d { RowX = new Point3d { X = 1 }, RowY = new Point3d { Y = 1 }, RowZ = new Point3d { Z = 1 } };
        }

        /// <summary>The transform's translation.</summary>
        public Point3d Point3dFromTransform3d(ref Transform3d Transform)
        {
            return new Point3d { X = Transform.TranslationX, Y = Transform.TranslationY, Z = Transform.TranslationZ };
        }

        /// <summary>Point + Scale * Vector.</summary>
        public Point3d Point3dAddScaled(ref Point3d Point, ref Point3d Vector, double Scale)
        {
            return new Point3d { X = Point.X + Scale * Vector.X, Y = Point.Y + Scale * Vector.Y, Z = Point.Z + Scale * Vector.Z };
        }

        public Transform3d Transform3dFromMatrix3dAndFixedPoint3d<T>(ref Matrix3d Matrix, T FixedPoint) where T : struct
        {
            Point3d fixedPoint = (Point3d)(object)FixedPoint;
            return Transform3dFromMatrix3dAndFixedPoint3d(ref Matrix, ref fixedPoint);
        }

        public Transform3d Transform3dFromMatrix3dAndFixedPoint3d<TMatrix, TPoint>(TMatrix Matrix, TPoint FixedPoint) where TMatrix : struct where TPoint : struct
        {
            Matrix3d matrix = (Matrix3d)(object)Matrix;
            Point3d fixedPoint = (Point3d)(object)FixedPoint;
            return Transform3dFromMatrix3dAndFixedPoint3d(ref matrix, ref fixedPoint);
        }

        public TextNodeElement CreateTextNodeElement1<TPoint, TMatrix>(_Element Template, TPoint Origin, TMatrix Rotation) where TPoint : struct where TMatrix : struct
        {
            Point3d origin = (Point3d)(object)Origin;
            Matrix3d rotation = (Matrix3d)(object)Rotation;
            return CreateTextNodeElement1(Template, ref origin, ref rotation);
        }

        /// <summary>An arc (not yet in a model) from the start point through the point on it to the end point (master units).</summary>
        internal ArcElement CreateArcElement3(_Element Template, ref Point3d StartPoint, ref Point3d PointOnCurve, ref Point3d EndPoint)
        {
            Point3d u = CircleCentre(StartPoint, PointOnCurve, EndPoint);
            double start = Math.Atan2(StartPoint.Y - u.Y, StartPoint.X - u.X), through = Math.Atan2(PointOnCurve.Y - u.Y, PointOnCurve.X - u.X), end = Math.Atan2(EndPoint.Y - u.Y, EndPoint.X - u.X);
            Func<double, double> positive = a => (a % (2 * Math.PI) + 2 * Math.PI) % (2 * Math.PI);
            double sweep = positive(end - start);
            // Counter-clockwise unless the point on the curve lies outside that sweep.
            if (positive(through - start) > sweep)
                sweep -= 2 * Math.PI;
            return (ArcElement)Bentley.Host.Com.ElementObject.From(CircularArc(u, StartPoint, start * 180 / Math.PI, sweep * 180 / Math.PI));
        }

        /// <summary>A new object of the host's class with that ProgID (the data block is the one the stand-in makes).</summary>
        public object CreateObjectInMicroStation(string ProgID)
        {
            if (string.Equals(ProgID, "MicroStationDGN.DataBlock", StringComparison.OrdinalIgnoreCase))
                return new DataBlock(new byte[DataBlock.UserDataCapacity]);
            throw new ArgumentException("The stand-in host makes no object of " + ProgID);
        }
    }
}
