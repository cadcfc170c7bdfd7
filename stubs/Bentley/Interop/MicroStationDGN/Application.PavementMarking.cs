// Stand-in for the host's COM application (Bentley.Interop.MicroStationDGN.Application), the vector members
// 197_PavementMarkingTool's striping calls: a unit vector, point equality, cross products, the signed angle between
// vectors in plan, a rotation in plan, an arc from its start, centre and end, and the by-value twins (a complex string's too) of by-reference
// arguments (COM lets either be passed; generic, so each call finds one form and VB callers keep theirs).
using System;
using System.Linq;
using Bentley.Host;

namespace Bentley.Interop.MicroStationDGN
{
    public partial class Application
    {
        /// <summary>The vector scaled to length 1 (the zero vector stays zero).</summary>
        public Point3d Point3dNormalize(ref Point3d Vector)
        {
            double length = Math.Sqrt(Vector.X * Vector.X + Vector.Y * Vector.Y + Vector.Z * Vector.Z);
            return length == 0 ? Vector : new Point3d { X = Vector.X / length, Y = Vector.Y / length, Z = Vector.Z / length };
        }

        /// <summary>Whether the two points are the same (to 1e-10 master units in each coordinate).</summary>
        public bool Point3dEqual(ref Point3d Point1, ref Point3d Point2)
        {
            return Math.Abs(Point1.X - Point2.X) < 1e-10 && Math.Abs(Point1.Y - Point2.Y) < 1e-10 && Math.Abs(Point1.Z - Point2.Z) < 1e-10;
        }

        public bool Point3dEqual<T>(T Point1, ref Point3d Point2) where T : struct
        {
            Point3d p1 = (Point3d)(object)Point1;
            return Point3dEqual(ref p1, ref Point2);
        }

        public Point3d Point3dCrossProduct(ref Point3d Vector1, ref Point3d Vector2)
        {
            return new Point3d
            {
                X = Vector1.Y * Vector2.Z - Vector1.Z * Vector2.Y,
                Y = Vector1.Z * Vector2.X - Vector1.X * Vector2.Z,
                Z = Vector1.X * Vector2.Y - Vector1.Y * Vector2.X,
            };
        }

        /// <summary>The cross product of the vectors from the origin to the two targets.</summary>
        public Point3d Point3dCrossProduct3Points<T>(T Origin, T Target1, T Target2) where T : struct
        {
            Point3d o = (Point3d)(object)Origin, t1 = (Point3d)(object)Target1, t2 = (Point3d)(object)Target2;
            Point3d v1 = Point3dSubtract(ref t1, ref o), v2 = Point3dSubtract(ref t2, ref o);
            return Point3dCrossProduct(ref v1, ref v2);
        }

        public Point3d Point3dAddScaled<T>(T Point, ref Point3d Vector, double Scale) where T : struct
        {
            Point3d point = (Point3d)(object)Point;
            return Point3dAddScaled(ref point, ref Vector, Scale);
        }

        /// <summary>The signed angle (radians, counter-clockwise positive) from the first vector to the second in plan.</summary>
        public double Point3dAngleBetweenVectorsXY<T>(T Vector1, T Vector2) where T : struct
        {
            Point3d v1 = (Point3d)(object)Vector1, v2 = (Point3d)(object)Vector2;
            return Math.Atan2(v1.X * v2.Y - v1.Y * v2.X, v1.X * v2.X + v1.Y * v2.Y);
        }

        /// <summary>The point turned about the origin in plan.</summary>
        public Point3d Point3dRotateXY(ref Point3d Point, double Radians)
        {
            double c = Math.Cos(Radians), s = Math.Sin(Radians);
            return new Point3d { X = Point.X * c - Point.Y * s, Y = Point.X * s + Point.Y * c, Z = Point.Z };
        }

        /// <summary>An arc (not yet in a model) about the centre from the start point to the end point, counter-clockwise
        /// (master units; the end sets only the sweep).</summary>
        internal ArcElement CreateArcElement1<T>(_Element Template, T Start, T Center, T End) where T : struct
        {
            Point3d StartPoint = (Point3d)(object)Start, CenterPoint = (Point3d)(object)Center, EndPoint = (Point3d)(object)End;
            double start = Math.Atan2(StartPoint.Y - CenterPoint.Y, StartPoint.X - CenterPoint.X);
            double end = Math.Atan2(EndPoint.Y - CenterPoint.Y, EndPoint.X - CenterPoint.X);
            double sweep = ((end - start) % (2 * Math.PI) + 2 * Math.PI) % (2 * Math.PI);
            return (ArcElement)Bentley.Host.Com.ElementObject.From(CircularArc(CenterPoint, StartPoint, start * 180 / Math.PI, sweep * 180 / Math.PI));
        }

        /// <summary>The by-value twin; an arc among the components enters as 16 chords (the stand-in keeps a complex
        /// string as its corners).</summary>
        internal ComplexStringElement CreateComplexStringElement1<T>(T[] Elements) where T : ChainableElement
        {
            ChainableElement[] components = Elements.Select(e => e is ArcElement arc ? (ChainableElement)Chords(arc) : e).ToArray();
            return CreateComplexStringElement1(ref components);
        }

        private LineElement Chords(ArcElement arc)
        {
            Point3d c = arc.CenterPoint;
            return CreateLineElement1(null, Enumerable.Range(0, 17).Select(i => new Point3d
            {
                X = c.X + arc.PrimaryRadius * Math.Cos(arc.StartAngle + arc.SweepAngle * i / 16),
                Y = c.Y + arc.PrimaryRadius * Math.Sin(arc.StartAngle + arc.SweepAngle * i / 16),
                Z = c.Z,
            }).ToArray());
        }

        internal ArcElement CreateArcElement3<T>(_Element Template, T StartPoint, T PointOnCurve, T EndPoint) where T : struct
        {
            Point3d start = (Point3d)(object)StartPoint, through = (Point3d)(object)PointOnCurve, end = (Point3d)(object)EndPoint;
            return CreateArcElement3(Template, ref start, ref through, ref end);
        }
    }
}
