// The civil geometry's mesh topology helpers (Bentley.RalmeNo.Geometry.CivilPolyfaceHeader).
using System;
using System.Collections.Generic;
using Bentley.GeometryNET;

namespace Bentley.RalmeNo.Geometry
{
    /// <summary>
    /// Topology of a mesh (PolyfaceHeader) read from its faces.
    /// </summary>
    public static class CivilPolyfaceHeader
    {
        /// <summary>
        /// The mesh's boundary loops: chains of the edges that only one face has (faces meeting at equal points share
        /// an edge), each closed (its first point repeated at its end), the one of largest plan area first (the outer
        /// boundary), then the others (holes) by decreasing area. Null for no mesh; empty for a closed mesh.
        /// </summary>
        public static DPoint3d[][] GetTopologicalBoundaries(PolyfaceHeader mesh)
        {
            if (mesh == null)
                return null;

            // Each face's edges in their direction; an edge that another face also has (either way) is inner.
            var edgeCount = new Dictionary<Tuple<DPoint3d, DPoint3d>, int>();
            var directed = new List<Tuple<DPoint3d, DPoint3d>>();
            PolyfaceVisitor visitor = PolyfaceVisitor.Attach(mesh, true);
            visitor.NumberWrap = 0;
            visitor.Reset();
            while (visitor.AdvanceToNextFace())
            {
                IList<DPoint3d> face = visitor.Point;
                for (int i = 0; i < face.Count; i++)
                {
                    DPoint3d start = face[i], end = face[(i + 1) % face.Count];
                    if (start.Equals(end))
                        continue;
                    var key = EdgeKey(start, end);
                    int count;
                    edgeCount.TryGetValue(key, out count);
                    edgeCount[key] = count + 1;
                    directed.Add(Tuple.Create(start, end));
                }
            }

            var next = new Dictionary<DPoint3d, Queue<DPoint3d>>();
            foreach (var edge in directed)
            {
                if (edgeCount[EdgeKey(edge.Item1, edge.Item2)] != 1)
                    continue;
                Queue<DPoint3d> ends;
                if (!next.TryGetValue(edge.Item1, out ends))
                    next[edge.Item1] = ends = new Queue<DPoint3d>();
                ends.Enqueue(edge.Item2);
            }

            var loops = new List<DPoint3d[]>();
            foreach (var edge in directed)
            {
                Queue<DPoint3d> ends;
                if (!next.TryGetValue(edge.Item1, out ends) || ends.Count == 0)
                    continue;
                var loop = new List<DPoint3d> { edge.Item1 };
                DPoint3d current = edge.Item1;
                while (next.TryGetValue(current, out ends) && ends.Count > 0)
                {
                    current = ends.Dequeue();
                    loop.Add(current);
                    if (current.Equals(loop[0]))
                        break;
                }
                if (loop.Count > 3 && current.Equals(loop[0]))
                    loops.Add(loop.ToArray());
            }

            loops.Sort((a, b) => Math.Abs(AreaXY(b)).CompareTo(Math.Abs(AreaXY(a))));
            return loops.ToArray();
        }

        private static Tuple<DPoint3d, DPoint3d> EdgeKey(DPoint3d a, DPoint3d b)
        {
            bool ordered = a.X < b.X || (a.X == b.X && (a.Y < b.Y || (a.Y == b.Y && a.Z <= b.Z)));
            return ordered ? Tuple.Create(a, b) : Tuple.Create(b, a);
        }

        private static double AreaXY(DPoint3d[] loop)
        {
            double sum = 0;
            for (int i = 1; i < loop.Length; i++)
                sum += loop[i - 1].X * loop[i].Y - loop[i].X * loop[i - 1].Y;
            return sum / 2;
        }
    }
}
