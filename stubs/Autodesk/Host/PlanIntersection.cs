// Plumbing of the Autodesk host stand-in (no host API): where two entities cross in plan (projected onto XY),
// for Entity.IntersectWith, and the box an entity fills, for Entity.Bounds. Lines and polylines are straight
// pieces; arcs and circles are circle pieces; text fills the box of its characters. Elevations of the crossings
// are the first entity's.
using System;
using System.Collections.Generic;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;

namespace AutodeskHost
{
    /// <summary>
    /// Breaks each entity into straight and circle pieces, crosses every piece of the first with
    /// every piece of the second, and keeps a crossing only where it lies on both pieces or the
    /// mode extends that piece. Bounds boxes the ends of straight pieces, the whole circle of round
    /// ones, text corners, and a block's contents moved by the reference transform.
    /// </summary>
    internal static class PlanIntersection
    {
        private abstract class Piece { }
        private sealed class Straight : Piece { public Point3d A, B; }
        private sealed class Round : Piece { public Point3d C; public double R, From, To; public bool Full; }

        private static List<Piece> Pieces(Entity e)
        {
            var list = new List<Piece>();
            switch (e)
            {
                case Line l: list.Add(new Straight { A = l.StartPoint, B = l.EndPoint }); break;
                case Polyline p: foreach (var (a, b) in p.Segments()) list.Add(new Straight { A = a, B = b }); break;
                case Polyline2d p2: for (int i = 0; i < (int)p2.EndParam; i++) list.Add(new Straight { A = p2.GetPointAtParameter(i), B = p2.GetPointAtParameter(i + 1) }); break;
                case Arc a: list.Add(new Round { C = a.Center, R = a.Radius, From = a.StartParam, To = a.EndParam }); break;
                case Circle c: list.Add(new Round { C = c.Center, R = c.Radius, Full = true }); break;
                case Autodesk.Civil.DatabaseServices.Entity ce when ce.BaseCurve != null: list.AddRange(Pieces(ce.BaseCurve)); break;
            }
            return list;
        }

        public static void Intersect(Entity first, Entity second, Intersect mode, Point3dCollection points)
        {
            bool extendFirst = mode == Autodesk.AutoCAD.DatabaseServices.Intersect.ExtendThis || mode == Autodesk.AutoCAD.DatabaseServices.Intersect.ExtendBoth;
            bool extendSecond = mode == Autodesk.AutoCAD.DatabaseServices.Intersect.ExtendArgument || mode == Autodesk.AutoCAD.DatabaseServices.Intersect.ExtendBoth;
            foreach (var p in Pieces(first))
                foreach (var q in Pieces(second))
                    foreach (var x in Cross(p, extendFirst, q, extendSecond))
                        points.Add(x);
        }

        /// <summary>
        /// Two round pieces give no crossing here, while the host finds where arcs and circles
        /// meet.
        /// </summary>
        private static IEnumerable<Point3d> Cross(Piece p, bool extendP, Piece q, bool extendQ)
        {
            if (p is Straight s1 && q is Straight s2)
            {
                var d1 = s1.B - s1.A; var d2 = s2.B - s2.A;
                double den = d1.X * d2.Y - d1.Y * d2.X;
                if (Math.Abs(den) < 1e-12) yield break;
                double wx = s2.A.X - s1.A.X, wy = s2.A.Y - s1.A.Y;
                double t = (wx * d2.Y - wy * d2.X) / den, u = (wx * d1.Y - wy * d1.X) / den;
                if ((extendP || Within(t)) && (extendQ || Within(u))) yield return s1.A + d1 * t;
                yield break;
            }
            if (p is Straight s && q is Round r)
            {
                foreach (var (t, pt) in LineCircle(s, r))
                    if ((extendP || Within(t)) && (extendQ || OnArc(r, pt))) yield return pt;
                yield break;
            }
            if (p is Round r1 && q is Straight s3)
            {
                foreach (var (t, pt) in LineCircle(s3, r1))
                    if ((extendQ || Within(t)) && (extendP || OnArc(r1, pt))) yield return new Point3d(pt.X, pt.Y, r1.C.Z);
            }
        }

        private static bool Within(double t) => t >= -1e-9 && t <= 1 + 1e-9;

        private static bool OnArc(Round r, Point3d pt)
        {
            if (r.Full) return true;
            double a = Math.Atan2(pt.Y - r.C.Y, pt.X - r.C.X);
            while (a < r.From - 1e-9) a += 2 * Math.PI;
            return a <= r.To + 1e-9;
        }

        private static IEnumerable<(double, Point3d)> LineCircle(Straight s, Round r)
        {
            var d = s.B - s.A;
            double fx = s.A.X - r.C.X, fy = s.A.Y - r.C.Y;
            double a = d.X * d.X + d.Y * d.Y, b = 2 * (fx * d.X + fy * d.Y), c = fx * fx + fy * fy - r.R * r.R;
            double disc = b * b - 4 * a * c;
            if (a == 0 || disc < 0) yield break;
            double sq = Math.Sqrt(disc);
            double t1 = (-b - sq) / (2 * a), t2 = (-b + sq) / (2 * a);
            yield return (t1, s.A + d * t1);
            if (sq > 0) yield return (t2, s.A + d * t2);
        }

        public static Extents3d? Bounds(Entity e)
        {
            // A block reference fills the box of its block's entities, moved into place.
            if (e is BlockReference br) return BlockBounds(br);
            // Text fills the box of its lines of characters.
            if (e is MText mt) return Box(mt.TextCorners());
            if (e is DBText t) return Box(t.TextCorners());
            var pts = new List<Point3d>();
            foreach (var p in Pieces(e))
            {
                // An arc is boxed as its whole circle here, so its box can be larger than the
                // host's extents, which follow only the swept part.
                if (p is Straight s) { pts.Add(s.A); pts.Add(s.B); }
                else if (p is Round r) { pts.Add(new Point3d(r.C.X - r.R, r.C.Y - r.R, r.C.Z)); pts.Add(new Point3d(r.C.X + r.R, r.C.Y + r.R, r.C.Z)); }
            }
            return pts.Count == 0 ? null : Box(pts);
        }

        private static Extents3d? Box(IEnumerable<Point3d> pts)
        {
            double minX = double.MaxValue, minY = double.MaxValue, minZ = double.MaxValue, maxX = double.MinValue, maxY = double.MinValue, maxZ = double.MinValue;
            foreach (var p in pts)
            {
                minX = Math.Min(minX, p.X); minY = Math.Min(minY, p.Y); minZ = Math.Min(minZ, p.Z);
                maxX = Math.Max(maxX, p.X); maxY = Math.Max(maxY, p.Y); maxZ = Math.Max(maxZ, p.Z);
            }
            return new Extents3d(new Point3d(minX, minY, minZ), new Point3d(maxX, maxY, maxZ));
        }

        private static Extents3d? BlockBounds(BlockReference br)
        {
            var btr = br.BlockTableRecord.Target as BlockTableRecord;
            if (btr == null) return null;
            var m = br.BlockTransform;
            var corners = new List<Point3d>();
            foreach (ObjectId id in btr)
            {
                // An attribute definition shows in a reference only when it is constant.
                if (id.Target is AttributeDefinition ad && !ad.Constant) continue;
                var piece = (Entity)((Entity)id.Target).Clone();
                piece.TransformBy(m);
                var b = Bounds(piece);
                if (b == null) continue;
                corners.Add(b.Value.MinPoint);
                corners.Add(b.Value.MaxPoint);
            }
            return corners.Count == 0 ? null : Box(corners);
        }

        /// <summary>The corners of a box w wide along the rotation from origin, reaching from bottom to top across
        /// it: top left, top right, bottom left, bottom right.</summary>
        public static Point3d[] TurnedBox(Point3d origin, double rotation, double w, double bottom, double top)
        {
            double c = Math.Cos(rotation), s = Math.Sin(rotation);
            Point3d At(double x, double y) => new Point3d(origin.X + x * c - y * s, origin.Y + x * s + y * c, origin.Z);
            return new[] { At(0, top), At(w, top), At(0, bottom), At(w, bottom) };
        }
    }
}
