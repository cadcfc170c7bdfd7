using System;
using System.Collections.Generic;
using System.Linq;
using Bentley.Interop.MicroStationDGN;
using BELTALOR.Helpers;

namespace App.Commands
{
    /// <summary>
    /// The chain of elements the trace command builds: each picked element (a line or line string) becomes a link
    /// whose vertices run in chain order, so the chain has a start and an end. Merging gives a new chain and leaves
    /// both inputs as they were; the chain becomes a complex string for display and a complex shape when closed.
    /// </summary>
    class MyChain
    {
        private const double Tolerance = 1e-9;

        private class Link
        {
            internal Element Source;
            internal Point3d[] Points;
        }

        private readonly List<Link> links = new List<Link>();

        /// <summary>The elements the chain was built from, in chain order.</summary>
        public List<Element> Elements
        {
            get { return links.Select(l => l.Source).ToList(); }
        }

        /// <summary>Adds the element at the chain's end, in its own direction.</summary>
        public void Add(Element element)
        {
            if (!element.IsLineElement())
                throw new ArgumentException("Only lines and line strings can be traced.");
            Point3d[] points = element.AsLineElement().GetVertices();
            if (points.Length < 2)
                throw new ArgumentException("The element has no length to trace.");
            links.Add(new Link { Source = element, Points = points });
        }

        public Point3d? GetStartPoint()
        {
            if (links.Count == 0) return null;
            return links[0].Points[0];
        }

        public Point3d? GetEndPoint()
        {
            if (links.Count == 0) return null;
            Point3d[] last = links[links.Count - 1].Points;
            return last[last.Length - 1];
        }

        /// <summary>The point of the chain nearest the given point; with no point, the chain's start.</summary>
        public Point3d GetClosestToPoint(Point3d? point)
        {
            if (point == null) return GetStartPoint().Value;
            Point3d best = GetStartPoint().Value;
            double bestDistance = double.MaxValue;
            foreach (Point3d[] segment in Segments())
            {
                Point3d candidate = Project(point.Value, segment[0], segment[1]);
                double distance = candidate.Distance(point.Value);
                if (distance < bestDistance) { bestDistance = distance; best = candidate; }
            }
            return best;
        }

        /// <summary>Whether every element of this chain is already in the other (the pick adds nothing new).</summary>
        public bool ChainsEqual(MyChain other)
        {
            if (links.Count == 0 || other.links.Count == 0) return false;
            return links.All(l => other.links.Any(o => o.Source.ID == l.Source.ID));
        }

        /// <summary>
        /// Whether the other chain meets this one anywhere but at a plain joint (a point that is both an end of the
        /// other chain and the start or end of this one).
        /// </summary>
        public bool IsIntersecting(MyChain other)
        {
            if (links.Count == 0 || other.links.Count == 0) return false;
            return Intersections(other).Any();
        }

        /// <summary>
        /// Merges a chain that crosses this one: this chain is cut at the crossing nearest its end, and the other is
        /// cut there too, keeping its part on the side of the given point. Null when the chains do not cross.
        /// </summary>
        public MyChain TryMerge(MyChain other, Point3d nearest)
        {
            var crossing = Intersections(other).OrderByDescending(c => c.Item1).FirstOrDefault();
            if (crossing == null) return null;
            Point3d x = crossing.Item2;
            MyChain merged = CutAt(crossing.Item1, x);

            // The other chain splits at the crossing; the part nearer the picked side goes on from the crossing.
            List<Point3d> all = other.Points();
            double position = other.PositionOf(x);
            int index = (int)Math.Floor(position);
            List<Point3d> before = all.Take(index + 1).ToList();
            before.Add(x);
            List<Point3d> after = new List<Point3d> { x };
            after.AddRange(all.Skip(index + 1));
            before.Reverse();
            List<Point3d> kept = DistanceToPolyline(nearest, after) <= DistanceToPolyline(nearest, before) ? after : before;
            kept = Distinct(kept);
            if (kept.Count < 2) return null;

            // A part that runs on across the chain's beginning closes the chain there: the beginning before that
            // crossing and the rest of the part are cut off.
            MyChain closing = new MyChain();
            closing.links.Add(new Link { Source = other.links[0].Source, Points = kept.ToArray() });
            var back = merged.links.Count == 0 ? null : merged.Intersections(closing)
                .Where(c => !c.Item2.PointsEqual(x, Tolerance))
                .OrderBy(c => closing.PositionOf(c.Item2)).FirstOrDefault();
            if (back != null)
            {
                int upTo = (int)Math.Floor(closing.PositionOf(back.Item2));
                kept = Distinct(kept.Take(upTo + 1).Concat(new[] { back.Item2 }).ToList());
                merged = merged.StartAt(back.Item1, back.Item2);
            }
            merged.links.Add(new Link { Source = other.links[0].Source, Points = kept.ToArray() });
            return merged;
        }

        /// <summary>
        /// Joins a chain that does not cross this one at this chain's end, turned so that its start is the end
        /// nearer this chain's end (an empty chain takes it as it is).
        /// </summary>
        public MyChain TryMerge(MyChain other, Point3d nearestPoint, Point3d nearest)
        {
            if (other.links.Count == 0) return null;
            MyChain merged = Copy();
            MyChain next = other;
            if (links.Count > 0)
            {
                Point3d end = GetEndPoint().Value;
                if (other.GetEndPoint().Value.Distance(end) < other.GetStartPoint().Value.Distance(end))
                    next = other.Reverse();
            }
            merged.links.AddRange(next.links);
            return merged;
        }

        /// <summary>Whether two segments of the chain that are not neighbours cross each other.</summary>
        public bool SelfIntersects()
        {
            List<Point3d[]> segments = Segments().ToList();
            for (int i = 0; i < segments.Count; i++)
                for (int j = i + 2; j < segments.Count; j++)
                {
                    double t, u;
                    if (Cross(segments[i][0], segments[i][1], segments[j][0], segments[j][1], out t, out u) &&
                        t > Tolerance && t < 1 - Tolerance && u > Tolerance && u < 1 - Tolerance)
                        return true;
                }
            return false;
        }

        public MyChain Reverse()
        {
            MyChain reversed = new MyChain();
            for (int i = links.Count - 1; i >= 0; i--)
                reversed.links.Add(new Link { Source = links[i].Source, Points = Enumerable.Reverse(links[i].Points).ToArray() });
            return reversed;
        }

        /// <summary>The chain without its last element.</summary>
        public MyChain Rewind()
        {
            MyChain rewound = Copy();
            if (rewound.links.Count > 0)
                rewound.links.RemoveAt(rewound.links.Count - 1);
            return rewound;
        }

        /// <summary>The chain closed into a complex shape (its end joined back to its start); null with fewer than three corners.</summary>
        public ComplexShapeElement TryComplete()
        {
            List<Point3d> corners = Distinct(AllPoints());
            if (corners.Count > 1 && corners[0].PointsEqual(corners[corners.Count - 1]))
                corners.RemoveAt(corners.Count - 1);
            if (corners.Count < 3) return null;
            ChainableElement[] parts = LinkElements();
            return AddInMain.ComApp.CreateComplexShapeElement1(ref parts, MsdFillMode.msdFillModeNotFilled);
        }

        public ComplexStringElement AsComplexStringElement()
        {
            ChainableElement[] parts = LinkElements();
            return AddInMain.ComApp.CreateComplexStringElement1(ref parts);
        }

        private ChainableElement[] LinkElements()
        {
            return links.Select(l =>
            {
                Point3d[] points = l.Points;
                return (ChainableElement)AddInMain.ComApp.CreateLineElement1(null, ref points);
            }).ToArray();
        }

        private MyChain Copy()
        {
            MyChain copy = new MyChain();
            copy.links.AddRange(links);
            return copy;
        }

        /// <summary>The chain up to the given point, which lies at the given position (segment index plus fraction).</summary>
        private MyChain CutAt(double position, Point3d x)
        {
            MyChain cut = new MyChain();
            int segment = (int)Math.Floor(position), offset = 0;
            foreach (Link link in links)
            {
                if (segment < offset + link.Points.Length - 1)
                {
                    List<Point3d> points = link.Points.Take(segment - offset + 1).ToList();
                    points.Add(x);
                    points = Distinct(points);
                    if (points.Count >= 2)
                        cut.links.Add(new Link { Source = link.Source, Points = points.ToArray() });
                    return cut;
                }
                cut.links.Add(link);
                // The joint to the next link is a segment of its own.
                if (segment == offset + link.Points.Length - 1)
                    return cut;
                offset += link.Points.Length;
            }
            return cut;
        }

        /// <summary>The chain from the given point on, which lies at the given position (segment index plus fraction).</summary>
        private MyChain StartAt(double position, Point3d x)
        {
            MyChain rest = new MyChain();
            int segment = (int)Math.Floor(position), offset = 0;
            bool started = false;
            foreach (Link link in links)
            {
                if (started)
                    rest.links.Add(link);
                else if (segment < offset + link.Points.Length - 1)
                {
                    started = true;
                    List<Point3d> points = new List<Point3d> { x };
                    points.AddRange(link.Points.Skip(segment - offset + 1));
                    points = Distinct(points);
                    if (points.Count >= 2)
                        rest.links.Add(new Link { Source = link.Source, Points = points.ToArray() });
                }
                offset += link.Points.Length;
            }
            return rest;
        }

        /// <summary>Crossings with the other chain as (position along this chain, point), plain joints left out.</summary>
        private List<Tuple<double, Point3d>> Intersections(MyChain other)
        {
            var result = new List<Tuple<double, Point3d>>();
            List<Point3d[]> mine = Segments().ToList();
            List<Point3d[]> theirs = other.Segments().ToList();
            Point3d[] otherEnds = { other.GetStartPoint().Value, other.GetEndPoint().Value };
            Point3d[] myEnds = { GetStartPoint().Value, GetEndPoint().Value };
            for (int i = 0; i < mine.Count; i++)
                foreach (Point3d[] segment in theirs)
                {
                    double t, u;
                    if (!Cross(mine[i][0], mine[i][1], segment[0], segment[1], out t, out u)) continue;
                    if (t < -Tolerance || t > 1 + Tolerance || u < -Tolerance || u > 1 + Tolerance) continue;
                    Point3d x = Along(mine[i][0], mine[i][1], t);
                    x.Z = mine[i][0].Z;
                    if (otherEnds.Any(e => e.PointsEqual(x, Tolerance)) && myEnds.Any(e => e.PointsEqual(x, Tolerance))) continue;
                    result.Add(Tuple.Create(i + Math.Max(0, Math.Min(1, t)), x));
                }
            return result;
        }

        /// <summary>Where the point lies along the chain (segment index plus fraction).</summary>
        private double PositionOf(Point3d p)
        {
            List<Point3d[]> segments = Segments().ToList();
            double best = 0, bestDistance = double.MaxValue;
            for (int i = 0; i < segments.Count; i++)
            {
                double t = Parameter(p, segments[i][0], segments[i][1]);
                Point3d q = Along(segments[i][0], segments[i][1], t);
                double distance = q.Distance(p);
                if (distance < bestDistance) { bestDistance = distance; best = i + Math.Min(t, 1 - Tolerance); }
            }
            return best;
        }

        private List<Point3d> AllPoints()
        {
            List<Point3d> points = new List<Point3d>();
            foreach (Link link in links)
                foreach (Point3d p in link.Points)
                    if (points.Count == 0 || !points[points.Count - 1].PointsEqual(p))
                        points.Add(p);
            return points;
        }

        /// <summary>The links' vertices one after another (a joint between links gives a segment of no length).</summary>
        private List<Point3d> Points()
        {
            return links.SelectMany(l => l.Points).ToList();
        }

        private IEnumerable<Point3d[]> Segments()
        {
            List<Point3d> points = Points();
            for (int i = 1; i < points.Count; i++)
                yield return new[] { points[i - 1], points[i] };
        }

        private static List<Point3d> Distinct(List<Point3d> points)
        {
            List<Point3d> result = new List<Point3d>();
            foreach (Point3d p in points)
                if (result.Count == 0 || !result[result.Count - 1].PointsEqual(p, Tolerance))
                    result.Add(p);
            return result;
        }

        private static double DistanceToPolyline(Point3d p, List<Point3d> points)
        {
            double best = double.MaxValue;
            for (int i = 1; i < points.Count; i++)
                best = Math.Min(best, Project(p, points[i - 1], points[i]).Distance(p));
            return best;
        }

        private static double Parameter(Point3d p, Point3d a, Point3d b)
        {
            double dx = b.X - a.X, dy = b.Y - a.Y, length = dx * dx + dy * dy;
            return length == 0 ? 0 : Math.Max(0, Math.Min(1, ((p.X - a.X) * dx + (p.Y - a.Y) * dy) / length));
        }

        /// <summary>The point at the fraction along a-b, rounded to 1e-9 so that points worked out on different elements compare equal.</summary>
        private static Point3d Along(Point3d a, Point3d b, double t)
        {
            return new Point3d { X = Math.Round(a.X + t * (b.X - a.X), 9), Y = Math.Round(a.Y + t * (b.Y - a.Y), 9), Z = Math.Round(a.Z + t * (b.Z - a.Z), 9) };
        }

        private static Point3d Project(Point3d p, Point3d a, Point3d b)
        {
            return Along(a, b, Parameter(p, a, b));
        }

        /// <summary>Where the lines through a-b and c-d meet, as fractions along each; false when they are parallel.</summary>
        private static bool Cross(Point3d a, Point3d b, Point3d c, Point3d d, out double t, out double u)
        {
            double rx = b.X - a.X, ry = b.Y - a.Y, sx = d.X - c.X, sy = d.Y - c.Y;
            double denominator = rx * sy - ry * sx;
            t = u = 0;
            if (Math.Abs(denominator) < 1e-12) return false;
            t = ((c.X - a.X) * sy - (c.Y - a.Y) * sx) / denominator;
            u = ((c.X - a.X) * ry - (c.Y - a.Y) * rx) / denominator;
            return true;
        }
    }
}
