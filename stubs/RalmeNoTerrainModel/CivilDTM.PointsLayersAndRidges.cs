// Stand-in for the civil engine's terrain helpers (Bentley.RalmeNo.TerrainModel.CivilDTM), the members the geometry
// model (009) calls: a line's points thinned before they go into a terrain, the layer meshes below a terrain and their
// volumes, and the ridge or sump lines of a triangulation. Done with 032's DTM (whose terrain work is native and cannot
// run here) and on the points themselves.
using System;
using System.Collections.Generic;
using Bentley.GeometryNET;
using Bentley.TerrainModelNET;

namespace Bentley.RalmeNo.TerrainModel
{
    /// <summary>Called with each ridge or sump line found; returning false stops the browsing.</summary>
    public delegate bool RidgeOrSumpLinesBrowsingDelegate(DTMDynamicFeatureType featureType, DPoint3d[] points, object oArg);

    public static partial class CivilDTM
    {
        /// <summary>
        /// Drops the inner points of the line that lie within the tolerance of the chord that replaces them, as long as
        /// that chord is no longer than the largest gap; the first and last points stay.
        /// </summary>
        public static void FilterLinePoints(ref DPoint3d[] points, double tolerance, double maxGap)
        {
            if (points == null || points.Length < 3)
                return;
            var kept = new List<DPoint3d> { points[0] };
            int anchor = 0;
            for (int i = 1; i < points.Length - 1; i++)
            {
                DPoint3d start = points[anchor], end = points[i + 1];
                bool droppable = start.Distance(end) <= maxGap;
                for (int j = anchor + 1; droppable && j <= i; j++)
                    droppable = DistanceToSegment(points[j], start, end) <= tolerance;
                if (!droppable)
                {
                    kept.Add(points[i]);
                    anchor = i;
                }
            }
            kept.Add(points[points.Length - 1]);
            points = kept.ToArray();
        }

        private static double DistanceToSegment(DPoint3d point, DPoint3d start, DPoint3d end)
        {
            DVector3d along = new DVector3d(start, end), toPoint = new DVector3d(start, point);
            double length2 = along.X * along.X + along.Y * along.Y + along.Z * along.Z;
            double fraction = length2 > 0 ? (toPoint.X * along.X + toPoint.Y * along.Y + toPoint.Z * along.Z) / length2 : 0;
            fraction = Math.Max(0, Math.Min(1, fraction));
            return point.Distance(new DPoint3d(start.X + fraction * along.X, start.Y + fraction * along.Y, start.Z + fraction * along.Z));
        }

        /// <summary>
        /// One mesh per layer depth: the terrain lowered by the depth. Each layer's volume (between it and the next
        /// shallower layer, or the terrain itself) is added to the volumes, in the depths' order.
        /// </summary>
        public static List<PolyfaceHeader> CreateLayerPolyfaces(DTM dtm, List<double> layerDepths, List<double> volumes)
        {
            var layers = new List<PolyfaceHeader>();
            foreach (double depth in layerDepths)
            {
                double above = 0;
                foreach (double other in layerDepths)
                    if (other < depth && other > above)
                        above = other;
                DTM top = dtm.DeltaElevation(-above), bottom = dtm.DeltaElevation(-depth);
                layers.Add(CreatePolyface(bottom));
                CutFillResult between = top.CalculateCutFillVolume(bottom, new VolumeCriteria());
                volumes.Add(between.CutVolume + between.FillVolume);
            }
            return layers;
        }

        /// <summary>
        /// Hands each triangle edge of the terrain that is a ridge (both triangles at it fall away from it) or, for any
        /// other feature type asked, a sump (both fall towards it) to the delegate. A triangle flatter than the slope
        /// makes no ridge or sump.
        /// </summary>
        public static void BrowseRidgeOrSumpLines(DTM dtm, DTMDynamicFeatureType featureType, double falseSlope, RidgeOrSumpLinesBrowsingDelegate hdlP, object oArg)
        {
            var opposite = new Dictionary<(double, double, double, double, double, double), List<DPoint3d>>();
            var downhill = new Dictionary<(double, double, double, double, double, double), List<DVector3d>>();
            dtm.BrowseTriangles(new TrianglesBrowsingCriteria(), (info, arg) =>
            {
                DPoint3d[] p = info.FeaturePoints;
                DVector3d normal = new DVector3d(p[0], p[1]).CrossProduct(new DVector3d(p[0], p[2]));
                DVector3d fall = normal.Z == 0 ? DVector3d.Zero : new DVector3d(normal.X / normal.Z, normal.Y / normal.Z, 0);
                for (int i = 0; i < 3; i++)
                {
                    var key = EdgeKey(p[i], p[(i + 1) % 3]);
                    if (!opposite.ContainsKey(key))
                    {
                        opposite[key] = new List<DPoint3d>();
                        downhill[key] = new List<DVector3d>();
                    }
                    opposite[key].Add(p[(i + 2) % 3]);
                    downhill[key].Add(fall);
                }
                return true;
            }, null);

            bool ridge = featureType == DTMDynamicFeatureType.Ridge;
            foreach (var edge in opposite)
            {
                if (edge.Value.Count != 2)
                    continue;
                DPoint3d a = new DPoint3d(edge.Key.Item1, edge.Key.Item2, edge.Key.Item3), b = new DPoint3d(edge.Key.Item4, edge.Key.Item5, edge.Key.Item6);
                bool found = true;
                for (int side = 0; side < 2 && found; side++)
                {
                    DVector3d fall = downhill[edge.Key][side];
                    if (fall.Magnitude < falseSlope || fall.Magnitude == 0)
                        found = false;
                    else
                    {
                        double towardsVertex = CrossXY(a, b, edge.Value[side].X - a.X, edge.Value[side].Y - a.Y);
                        double towardsFall = CrossXY(a, b, fall.X, fall.Y);
                        found = ridge ? towardsVertex * towardsFall > 0 : towardsVertex * towardsFall < 0;
                    }
                }
                if (found && !hdlP(featureType, new[] { a, b }, oArg))
                    return;
            }
        }

        private static (double, double, double, double, double, double) EdgeKey(DPoint3d a, DPoint3d b)
        {
            if (a.X > b.X || (a.X == b.X && a.Y > b.Y))
            {
                DPoint3d swap = a;
                a = b;
                b = swap;
            }
            return (a.X, a.Y, a.Z, b.X, b.Y, b.Z);
        }

        private static double CrossXY(DPoint3d a, DPoint3d b, double x, double y)
        {
            return (b.X - a.X) * y - (b.Y - a.Y) * x;
        }
    }
}
