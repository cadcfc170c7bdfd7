// Stand-in for the host's flood (region) boundary: the smallest closed area around a point that the given elements'
// outlines enclose (lines, line strings, shapes, complex shapes; arcs stroked into chords), where an end lying within
// the gap tolerance of another end or of another element is taken as touching it. The outlines are split where they
// cross, and the faces of the drawing they make are walked; the face around the point with the least area is the
// boundary. Points in master units.
using System;
using System.Collections.Generic;
using System.Linq;
using Bentley.GeometryNET;

namespace Bentley.Host
{
    internal static class FloodBoundary
    {
        private const double Epsilon = 1e-9;

        /// <summary>The boundary's corners (counter-clockwise, not repeating the first), or null when no closed area holds the point.</summary>
        public static List<DPoint3d> Find(IEnumerable<ElementData> elements, DPoint3d point, double gapTolerance, double uorPerMaster)
        {
            List<DPoint3d[]> segments = new List<DPoint3d[]>();
            foreach (ElementData element in elements)
                segments.AddRange(Segments(element, uorPerMaster));
            if (segments.Count == 0) return null;
            CloseGaps(segments, gapTolerance);
            segments = Split(segments);

            // The drawing as a graph: corners and the segments between them.
            List<DPoint3d> nodes = new List<DPoint3d>();
            Dictionary<string, int> nodeIndex = new Dictionary<string, int>();
            Func<DPoint3d, int> node = p =>
            {
                string key = Math.Round(p.X, 6) + "," + Math.Round(p.Y, 6);
                int index;
                if (!nodeIndex.TryGetValue(key, out index))
                {
                    index = nodes.Count;
                    nodes.Add(new DPoint3d(p.X, p.Y, 0));
                    nodeIndex[key] = index;
                }
                return index;
            };
            Dictionary<int, HashSet<int>> neighbours = new Dictionary<int, HashSet<int>>();
            foreach (DPoint3d[] s in segments)
            {
                int a = node(s[0]), b = node(s[1]);
                if (a == b) continue;
                if (!neighbours.ContainsKey(a)) neighbours[a] = new HashSet<int>();
                if (!neighbours.ContainsKey(b)) neighbours[b] = new HashSet<int>();
                neighbours[a].Add(b);
                neighbours[b].Add(a);
            }
            Dictionary<int, List<int>> around = neighbours.ToDictionary(n => n.Key,
                n => n.Value.OrderBy(m => Math.Atan2(nodes[m].Y - nodes[n.Key].Y, nodes[m].X - nodes[n.Key].X)).ToList());

            // Each face is walked keeping it on the left: from u to v, then on to the neighbour of v next clockwise from u.
            HashSet<long> walked = new HashSet<long>();
            List<DPoint3d> best = null;
            double bestArea = double.MaxValue;
            foreach (int start in around.Keys)
                foreach (int first in around[start])
                {
                    if (walked.Contains(Key(start, first))) continue;
                    List<int> face = new List<int>();
                    int u = start, v = first;
                    while (walked.Add(Key(u, v)) && face.Count <= 4 * nodes.Count)
                    {
                        face.Add(u);
                        List<int> next = around[v];
                        int w = next[(next.IndexOf(u) - 1 + next.Count) % next.Count];
                        u = v;
                        v = w;
                    }
                    List<DPoint3d> polygon = WithoutSpikes(face).Select(i => nodes[i]).ToList();
                    if (polygon.Count < 3) continue;
                    double area = Area(polygon);
                    if (area <= Epsilon || area >= bestArea || !Contains(polygon, point)) continue;
                    best = polygon;
                    bestArea = area;
                }
            return best;
        }

        private static long Key(int from, int to)
        {
            return ((long)from << 32) | (uint)to;
        }

        /// <summary>The element's outline as segments in master units.</summary>
        private static IEnumerable<DPoint3d[]> Segments(ElementData element, double uor)
        {
            List<DPoint3d> points = element.Points.Select(p => new DPoint3d(p.X / uor, p.Y / uor, 0)).ToList();
            switch (element.Type)
            {
                case "Line":
                case "LineString":
                    break;
                case "Shape":
                case "ComplexShape":
                    if (points.Count > 1) points.Add(points[0]);
                    break;
                case "Arc":
                    points = Stroke(element, uor);
                    break;
                default:
                    yield break;
            }
            for (int i = 1; i < points.Count; i++)
                yield return new[] { points[i - 1], points[i] };
        }

        private static List<DPoint3d> Stroke(ElementData arc, double uor)
        {
            DPoint3d c = arc.Points[0];
            double r1 = arc.Number("Radius1") / uor, r2 = arc.Number("Radius2") / uor;
            if (r2 == 0) r2 = r1;
            double rotation = arc.Number("Rotation") * Math.PI / 180, start = arc.Number("Start") * Math.PI / 180;
            double sweep = (arc.Values.ContainsKey("Sweep") ? arc.Number("Sweep") : 360) * Math.PI / 180;
            int count = Math.Max(8, (int)Math.Ceiling(Math.Abs(sweep) / (Math.PI / 36)));
            List<DPoint3d> points = new List<DPoint3d>();
            for (int i = 0; i <= count; i++)
            {
                double a = start + sweep * i / count;
                double x = r1 * Math.Cos(a), y = r2 * Math.Sin(a);
                points.Add(new DPoint3d(c.X / uor + x * Math.Cos(rotation) - y * Math.Sin(rotation), c.Y / uor + x * Math.Sin(rotation) + y * Math.Cos(rotation), 0));
            }
            return points;
        }

        /// <summary>Moves each end lying within the tolerance of another end onto it, else onto the nearest other segment within it.</summary>
        private static void CloseGaps(List<DPoint3d[]> segments, double tolerance)
        {
            if (tolerance <= 0) return;
            for (int i = 0; i < segments.Count; i++)
                for (int end = 0; end < 2; end++)
                {
                    DPoint3d p = segments[i][end];
                    if (Connected(segments, i, p)) continue;
                    DPoint3d? target = null;
                    double nearest = tolerance;
                    for (int j = 0; j < segments.Count; j++)
                    {
                        if (j == i) continue;
                        foreach (DPoint3d q in segments[j])
                            if (Distance(p, q) <= nearest && Distance(p, q) > Epsilon) { nearest = Distance(p, q); target = q; }
                    }
                    if (target == null)
                        for (int j = 0; j < segments.Count; j++)
                        {
                            if (j == i) continue;
                            DPoint3d q = Project(p, segments[j][0], segments[j][1]);
                            if (Distance(p, q) <= nearest && Distance(p, q) > Epsilon) { nearest = Distance(p, q); target = q; }
                        }
                    if (target != null)
                        segments[i][end] = target.Value;
                }
        }

        /// <summary>Whether another segment already meets this end.</summary>
        private static bool Connected(List<DPoint3d[]> segments, int index, DPoint3d p)
        {
            for (int j = 0; j < segments.Count; j++)
                if (j != index && Distance(Project(p, segments[j][0], segments[j][1]), p) <= Epsilon)
                    return true;
            return false;
        }

        /// <summary>The segments cut at every point where they cross or touch another.</summary>
        private static List<DPoint3d[]> Split(List<DPoint3d[]> segments)
        {
            List<DPoint3d[]> result = new List<DPoint3d[]>();
            for (int i = 0; i < segments.Count; i++)
            {
                DPoint3d a = segments[i][0], b = segments[i][1];
                List<double> cuts = new List<double> { 0, 1 };
                for (int j = 0; j < segments.Count; j++)
                {
                    if (j == i) continue;
                    DPoint3d c = segments[j][0], d = segments[j][1];
                    double rx = b.X - a.X, ry = b.Y - a.Y, sx = d.X - c.X, sy = d.Y - c.Y, denominator = rx * sy - ry * sx;
                    if (Math.Abs(denominator) > Epsilon)
                    {
                        double t = ((c.X - a.X) * sy - (c.Y - a.Y) * sx) / denominator;
                        double u = ((c.X - a.X) * ry - (c.Y - a.Y) * rx) / denominator;
                        if (t > -Epsilon && t < 1 + Epsilon && u > -Epsilon && u < 1 + Epsilon)
                            cuts.Add(Math.Max(0, Math.Min(1, t)));
                    }
                    else
                    {
                        // Overlapping segments on one line: each is cut at the other's ends.
                        foreach (DPoint3d e in new[] { c, d })
                            if (Distance(Project(e, a, b), e) <= Epsilon)
                                cuts.Add(Parameter(e, a, b));
                    }
                }
                cuts = cuts.Distinct().OrderBy(t => t).ToList();
                for (int k = 1; k < cuts.Count; k++)
                    if (cuts[k] - cuts[k - 1] > Epsilon)
                        result.Add(new[] { Along(a, b, cuts[k - 1]), Along(a, b, cuts[k]) });
            }
            return result;
        }

        private static List<int> WithoutSpikes(List<int> face)
        {
            List<int> result = new List<int>(face);
            bool changed = true;
            while (changed && result.Count >= 3)
            {
                changed = false;
                for (int i = 0; i < result.Count && result.Count >= 3; i++)
                {
                    int previous = result[(i - 1 + result.Count) % result.Count], next = result[(i + 1) % result.Count];
                    if (previous == next)
                    {
                        // A walk out along a dangling segment and back: drop the far end and one of the repeats.
                        result.RemoveAt(i);
                        result.RemoveAt(i % result.Count);
                        changed = true;
                        break;
                    }
                }
            }
            return result;
        }

        private static double Area(List<DPoint3d> polygon)
        {
            double area = 0;
            for (int i = 0; i < polygon.Count; i++)
            {
                DPoint3d p = polygon[i], q = polygon[(i + 1) % polygon.Count];
                area += p.X * q.Y - q.X * p.Y;
            }
            return area / 2;
        }

        private static bool Contains(List<DPoint3d> polygon, DPoint3d point)
        {
            bool inside = false;
            for (int i = 0, j = polygon.Count - 1; i < polygon.Count; j = i++)
            {
                DPoint3d a = polygon[i], b = polygon[j];
                if ((a.Y > point.Y) != (b.Y > point.Y) && point.X < (b.X - a.X) * (point.Y - a.Y) / (b.Y - a.Y) + a.X)
                    inside = !inside;
            }
            return inside;
        }

        private static double Distance(DPoint3d p, DPoint3d q)
        {
            return Math.Sqrt((p.X - q.X) * (p.X - q.X) + (p.Y - q.Y) * (p.Y - q.Y));
        }

        private static double Parameter(DPoint3d p, DPoint3d a, DPoint3d b)
        {
            double dx = b.X - a.X, dy = b.Y - a.Y, length = dx * dx + dy * dy;
            return length == 0 ? 0 : Math.Max(0, Math.Min(1, ((p.X - a.X) * dx + (p.Y - a.Y) * dy) / length));
        }

        private static DPoint3d Along(DPoint3d a, DPoint3d b, double t)
        {
            return new DPoint3d(a.X + t * (b.X - a.X), a.Y + t * (b.Y - a.Y), 0);
        }

        private static DPoint3d Project(DPoint3d p, DPoint3d a, DPoint3d b)
        {
            return Along(a, b, Parameter(p, a, b));
        }
    }
}
