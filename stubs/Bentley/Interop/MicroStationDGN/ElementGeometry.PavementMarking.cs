// Stand-in for members of the host's COM element interfaces (Bentley.Interop.MicroStationDGN LineElement, ArcElement,
// ComplexStringElement, Element) that 197_PavementMarkingTool's striping calls: the point at a distance along, the foot
// of the perpendicular from a point, the intersections with another element in plan, an arc's chainable view, a complex string's components (lines between its corners), a graphic group and the kind
// tests and casts on any element. Master units; internal, as the interfaces they extend.
using System;
using System.Collections.Generic;
using System.Linq;
using Bentley.Host.Com;

namespace Bentley.Interop.MicroStationDGN
{
    /// <summary>
    /// Gives the pavement-marking calls plain geometry for lines, arcs and complex strings: each
    /// member turns its element into a polyline or circle and passes it to the shared private
    /// helpers for distance along, nearest point and crossings.
    /// </summary>
    internal static class ElementGeometryPavementMarking
    {
        private static Application App => Bentley.MstnPlatformNET.InteropServices.Utilities.ComApp;

        extension(LineElement line)
        {
            /// <summary>The point that far along the line (its ends beyond it).</summary>
            public Point3d PointAtDistance(double Distance) { return PolylineAt(line.GetVertices(), Distance); }
            // The view matrix is ignored, unlike in MicroStation, where the projection is taken
            // through the given view; the foot is found in 3D.
            public Point3d ProjectPointOnPerpendicular(ref Point3d Point, ref Matrix3d View) { return Foot(line.GetVertices(), Point); }
            public Point3d ProjectPointOnPerpendicular<TMatrix>(ref Point3d Point, TMatrix View) where TMatrix : struct { return Foot(line.GetVertices(), Point); }
            public Point3d ProjectPointOnPerpendicular<TPoint, TMatrix>(TPoint Point, TMatrix View) where TPoint : struct where TMatrix : struct { return Foot(line.GetVertices(), (Point3d)(object)Point); }
            // Crossings are found in plan whatever the view, where MicroStation finds them as seen
            // through the given view.
            public Point3d[] GetIntersectionPoints(Element Element, ref Matrix3d View) { return Intersections(line.GetVertices(), Polyline(Element)); }
            public Point3d[] GetIntersectionPoints<TMatrix>(Element Element, TMatrix View) where TMatrix : struct { return Intersections(line.GetVertices(), Polyline(Element)); }
            public Point3d ProjectPointOnPerpendicular2<TMatrix>(ref Point3d Point, TMatrix View) where TMatrix : struct { return Foot(line.GetVertices(), Point); }
        }

        extension(ArcElement arc)
        {
            public Point3d PointAtDistance(double Distance) { return ArcAt(arc, arc.StartAngle + Math.Sign(arc.SweepAngle) * Distance / arc.PrimaryRadius); }
            /// <summary>The point on the arc's circle nearest the point.</summary>
            public Point3d ProjectPointOnPerpendicular(ref Point3d Point, ref Matrix3d View) { return CircleFoot(arc, Point); }
            public Point3d ProjectPointOnPerpendicular<TMatrix>(ref Point3d Point, TMatrix View) where TMatrix : struct { return CircleFoot(arc, Point); }
            public Point3d ProjectPointOnPerpendicular<TPoint, TMatrix>(TPoint Point, TMatrix View) where TPoint : struct where TMatrix : struct { return CircleFoot(arc, (Point3d)(object)Point); }
            // The arc is crossed as 64 chords, so its points are approximate, unlike
            // MicroStation's exact arc intersections.
            public Point3d[] GetIntersectionPoints(Element Element, ref Matrix3d View) { return Intersections(Stroke(arc), Polyline(Element)); }
            public Point3d[] GetIntersectionPoints<TMatrix>(Element Element, TMatrix View) where TMatrix : struct { return Intersections(Stroke(arc), Polyline(Element)); }
            public Point3d ProjectPointOnPerpendicular2<TMatrix>(ref Point3d Point, TMatrix View) where TMatrix : struct { return CircleFoot(arc, Point); }
            /// <summary>The arc as a chainable element (it is one).</summary>
            public ArcElement AsChainableElement() { return arc; }
        }

        extension(ComplexStringElement chain)
        {
            public Point3d ProjectPointOnPerpendicular(ref Point3d Point, ref Matrix3d View) { return Foot(chain.GetVertices(), Point); }
            public Point3d ProjectPointOnPerpendicular<TMatrix>(ref Point3d Point, TMatrix View) where TMatrix : struct { return Foot(chain.GetVertices(), Point); }
            public Point3d ProjectPointOnPerpendicular<TPoint, TMatrix>(TPoint Point, TMatrix View) where TPoint : struct where TMatrix : struct { return Foot(chain.GetVertices(), (Point3d)(object)Point); }
            public Point3d[] GetIntersectionPoints(Element Element, ref Matrix3d View) { return Intersections(chain.GetVertices(), Polyline(Element)); }
            public Point3d[] GetIntersectionPoints<TMatrix>(Element Element, TMatrix View) where TMatrix : struct { return Intersections(chain.GetVertices(), Polyline(Element)); }
            /// <summary>The components: lines between the chain's corners.</summary>
            public ElementEnumerator GetSubElements()
            {
                // The components are rebuilt as new straight lines between the stored corners,
                // whereas MicroStation hands back the chain's own components, arcs included.
                Point3d[] v = chain.GetVertices();
                var lines = new List<_Element>();
                for (int i = 1; i < v.Length; i++)
                    lines.Add(App.CreateLineElement2(null, ref v[i - 1], ref v[i]));
                return new ElementEnumerator(lines);
            }
        }

        extension(_Element element)
        {
            /// <summary>The kind tests and casts of the element an enumerator yields.</summary>
            public bool IsLineElement() { return element is LineElement; }
            public bool IsArcElement() { return element is ArcElement; }
            public bool IsComplexStringElement() { return element is ComplexStringElement; }
            public LineElement AsLineElement() { return (LineElement)element; }
            public ArcElement AsArcElement() { return (ArcElement)element; }
            public ComplexStringElement AsComplexStringElement() { return (ComplexStringElement)element; }

            /// <summary>The graphic group number (written by Rewrite).</summary>
            public int GraphicGroup
            {
                get { return ((ElementObject)element).GraphicGroup; }
                set { ((ElementObject)element).GraphicGroup = value; }
            }
        }

        private static Point3d ArcAt(ArcElement arc, double angle)
        {
            Point3d c = arc.CenterPoint;
            return new Point3d { X = c.X + arc.PrimaryRadius * Math.Cos(angle), Y = c.Y + arc.PrimaryRadius * Math.Sin(angle), Z = c.Z };
        }

        private static Point3d CircleFoot(ArcElement arc, Point3d point)
        {
            Point3d c = arc.CenterPoint;
            return ArcAt(arc, Math.Atan2(point.Y - c.Y, point.X - c.X));
        }

        /// <summary>The arc as 64 chords.</summary>
        private static Point3d[] Stroke(ArcElement arc)
        {
            return Enumerable.Range(0, 65).Select(i => ArcAt(arc, arc.StartAngle + arc.SweepAngle * i / 64)).ToArray();
        }

        private static Point3d[] Polyline(Element element)
        {
            if (element is LineElement line) return line.GetVertices();
            if (element is ArcElement arc) return Stroke(arc);
            if (element is ComplexStringElement chain) return chain.GetVertices();
            // Other element kinds are refused here, while MicroStation intersects other
            // intersectable elements too.
            throw new ArgumentException("The stand-in intersects lines, arcs and complex strings only");
        }

        private static Point3d PolylineAt(Point3d[] v, double distance)
        {
            for (int i = 1; i < v.Length; i++)
            {
                double length = Distance(v[i - 1], v[i]);
                if (distance <= length || i == v.Length - 1)
                    return Lerp(v[i - 1], v[i], length == 0 ? 0 : distance / length);
                distance -= length;
            }
            return v[0];
        }

        /// <summary>The nearest point to the point on the segments (a single segment's line extends past its ends).</summary>
        private static Point3d Foot(Point3d[] v, Point3d point)
        {
            Point3d best = v[0];
            double bestDistance = double.MaxValue;
            for (int i = 1; i < v.Length; i++)
            {
                double dx = v[i].X - v[i - 1].X, dy = v[i].Y - v[i - 1].Y, dz = v[i].Z - v[i - 1].Z;
                double squared = dx * dx + dy * dy + dz * dz;
                double t = squared == 0 ? 0 : ((point.X - v[i - 1].X) * dx + (point.Y - v[i - 1].Y) * dy + (point.Z - v[i - 1].Z) * dz) / squared;
                if (v.Length > 2)
                    t = Math.Max(0, Math.Min(1, t));
                Point3d foot = Lerp(v[i - 1], v[i], t);
                double distance = Distance(foot, point);
                if (distance < bestDistance)
                {
                    bestDistance = distance;
                    best = foot;
                }
            }
            return best;
        }

        /// <summary>Where the segments of the two paths cross in plan (z from the first path).</summary>
        private static Point3d[] Intersections(Point3d[] a, Point3d[] b)
        {
            var points = new List<Point3d>();
            for (int i = 1; i < a.Length; i++)
                for (int j = 1; j < b.Length; j++)
                {
                    double rx = a[i].X - a[i - 1].X, ry = a[i].Y - a[i - 1].Y, sx = b[j].X - b[j - 1].X, sy = b[j].Y - b[j - 1].Y;
                    double d = rx * sy - ry * sx;
                    if (Math.Abs(d) < 1e-12)
                        continue;
                    double qx = b[j - 1].X - a[i - 1].X, qy = b[j - 1].Y - a[i - 1].Y;
                    double t = (qx * sy - qy * sx) / d, u = (qx * ry - qy * rx) / d;
                    if (t >= -1e-9 && t <= 1 + 1e-9 && u >= -1e-9 && u <= 1 + 1e-9)
                        points.Add(Lerp(a[i - 1], a[i], t));
                }
            return points.ToArray();
        }

        private static double Distance(Point3d a, Point3d b)
        {
            return Math.Sqrt((a.X - b.X) * (a.X - b.X) + (a.Y - b.Y) * (a.Y - b.Y) + (a.Z - b.Z) * (a.Z - b.Z));
        }

        private static Point3d Lerp(Point3d a, Point3d b, double t)
        {
            return new Point3d { X = a.X + (b.X - a.X) * t, Y = a.Y + (b.Y - a.Y) * t, Z = a.Z + (b.Z - a.Z) * t };
        }
    }
}
