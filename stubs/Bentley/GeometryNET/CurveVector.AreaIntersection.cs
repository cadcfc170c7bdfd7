// Stand-in for the host geometry library's region boolean (Bentley.GeometryNET.CurveVector.AreaIntersection), for the
// civil geometry model (009_BentleyRalmeNoGeometryModel), which limits a clipping polygon to a corridor's hull: the
// area common to two regions (single loops, parity regions with holes, union regions) in plan, computed with the
// Clipper2 polygon library. Arcs are stroked; the result lies at z = 0.
using System;
using System.Collections.Generic;
using Clipper2Lib;

namespace Bentley.GeometryNET
{
    public partial class CurveVector
    {
        private const int AreaBooleanPrecision = 4;
        private const int ArcStrokesPerTurn = 64;

        /// <summary>
        /// The area inside both regions: one loop (Outer), a loop with holes (ParityRegion) or several (UnionRegion);
        /// null when either is no region or they have no area in common.
        /// </summary>
        public static CurveVector AreaIntersection(CurveVector regionA, CurveVector regionB)
        {
            PathsD a = RegionPaths(regionA), b = RegionPaths(regionB);
            if (a == null || b == null)
                return null;
            var clipper = new ClipperD(AreaBooleanPrecision);
            clipper.AddSubject(a);
            clipper.AddClip(b);
            var tree = new PolyTreeD();
            if (!clipper.Execute(ClipType.Intersection, FillRule.NonZero, tree))
                return null;
            var regions = new List<CurveVector>();
            AddRegions(tree, regions);
            if (regions.Count == 0)
                return null;
            if (regions.Count == 1)
                return regions[0];
            var union = Create(BoundaryType.UnionRegion);
            foreach (CurveVector region in regions)
                union.Add(CurvePrimitive.CreateChildCurveVectorSwapFromSource(region));
            return union;
        }

        /// <summary>The region's area as loops of one orientation (holes the other way); null for no region.</summary>
        private static PathsD RegionPaths(CurveVector region)
        {
            if (region == null)
                return null;
            var paths = new PathsD();
            switch (region.GetBoundaryType())
            {
                case BoundaryType.UnionRegion:
                case BoundaryType.ParityRegion:
                    foreach (CurvePrimitive primitive in region)
                    {
                        PathsD child = RegionPaths(primitive.GetChildCurveVector());
                        if (child == null)
                            return null;
                        paths.AddRange(child);
                    }
                    FillRule rule = region.GetBoundaryType() == BoundaryType.UnionRegion ? FillRule.NonZero : FillRule.EvenOdd;
                    return Union(paths, rule);
                case BoundaryType.Outer:
                case BoundaryType.Inner:
                    paths.Add(LoopPath(region));
                    return Union(paths, FillRule.EvenOdd);
                default:
                    return null;
            }
        }

        /// <summary>The area the paths fill by the rule, as loops of one orientation (holes the other way).</summary>
        private static PathsD Union(PathsD paths, FillRule rule)
        {
            var clipper = new ClipperD(AreaBooleanPrecision);
            clipper.AddSubject(paths);
            var result = new PathsD();
            clipper.Execute(ClipType.Union, rule, result);
            return result;
        }

        /// <summary>The loop's points in plan, each primitive after the other (arcs stroked).</summary>
        private static PathD LoopPath(CurveVector loop)
        {
            var path = new PathD();
            foreach (CurvePrimitive primitive in loop)
            {
                var points = new List<DPoint3d>();
                DEllipse3d arc;
                if (primitive.TryGetArc(out arc))
                {
                    int steps = Math.Max(2, (int)Math.Ceiling(Math.Abs(arc.Sweep.Radians) / (2 * Math.PI) * ArcStrokesPerTurn));
                    for (int i = 0; i <= steps; i++)
                        points.Add(arc.PointAtFraction((double)i / steps));
                }
                else
                    primitive.TryGetLineString(points);
                foreach (DPoint3d point in points)
                    path.Add(new PointD(point.X, point.Y));
            }
            return path;
        }

        /// <summary>Each outer loop of the tree with its holes as a region; islands in holes as regions of their own.</summary>
        private static void AddRegions(PolyPathD parent, List<CurveVector> regions)
        {
            for (int i = 0; i < parent.Count; i++)
            {
                PolyPathD outer = parent[i];
                CurveVector outerLoop = LoopVector(outer.Polygon, BoundaryType.Outer);
                if (outer.Count == 0)
                {
                    regions.Add(outerLoop);
                    continue;
                }
                var parity = Create(BoundaryType.ParityRegion);
                parity.Add(CurvePrimitive.CreateChildCurveVectorSwapFromSource(outerLoop));
                for (int j = 0; j < outer.Count; j++)
                {
                    parity.Add(CurvePrimitive.CreateChildCurveVectorSwapFromSource(LoopVector(outer[j].Polygon, BoundaryType.Inner)));
                    AddRegions(outer[j], regions);
                }
                regions.Add(parity);
            }
        }

        private static CurveVector LoopVector(PathD path, BoundaryType boundaryType)
        {
            var points = new List<DPoint3d>();
            foreach (PointD point in path)
                points.Add(new DPoint3d(point.x, point.y, 0));
            return CreateLinear(points, boundaryType, false);
        }
    }
}
