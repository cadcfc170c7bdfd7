/*
 * Wraps a PolyfaceHeader mesh as a SurfaceElement that answers volume and area queries, drapes
 * points and linestrings vertically onto the mesh, and clips the mesh by the boundary loops of a
 * punch mesh. Static helpers compute tiled cut/fill between two meshes and extract the parts
 * visible along Z. Clipping, cut/fill and visibility share one sequence: scale the inputs by
 * UnitScaleFactor about an area centroid, run the library operation, fix T-vertices where needed,
 * then apply the inverse transform to the inputs and the results. Cut/fill splits the plan range
 * into tiles that are processed in parallel and merged under locks. The element owns its mesh and
 * disposes it, while Clone and Transform work on copies.
 */
using Bentley.GeometryNET;
using Bentley.TerrainModelNET;
using System;
using System.Collections.Generic;
using System.Threading.Tasks;

namespace Bentley.RalmeNo.Geometry
{
    public class MeshElement: SurfaceElement
    {
        #region Constants
        /// <summary>
        /// Largest plan (XY) distance at which a draped vertex still counts as lying over the
        /// queried point in DrapePointLinear.
        /// </summary>
        private const double POINTDISTANCE_TOLERANCE = 0.000001;
        /// <summary>
        /// Tolerance passed to every ComputePrincipalMomentsAllowMissingSideFacets call except the
        /// one in AreVolumesAlmostEqual, which uses its own local 1e-3.
        /// </summary>
        private const double _MeshVolumeTol = 1.0E-3;
        /// <summary>
        /// Uniform scale applied about a centroid before clipping, cut/fill and visibility, and
        /// undone afterwards by the inverse transform. A vertex 1 unit from the centroid sits 100
        /// units from it while the operation runs.
        /// </summary>
        private const double UnitScaleFactor = 100.0;
        #endregion

        #region Members
        /// <summary>
        /// Owned mesh, disposed and set to null in Dispose, so members that dereference it must not
        /// be called afterwards.
        /// </summary>
        PolyfaceHeader m_polyface;
        #endregion


        /// <summary>
        /// 
        /// </summary>
        /// <param name="polyface"></param>
        public MeshElement(PolyfaceHeader polyface)
        {
            // Stores the given reference as is, and this element disposes it in Dispose.
            m_polyface = polyface;
        }

        /// <summary>
        /// 
        /// </summary>
        public PolyfaceHeader Polyface
        {
            get
            {
                // Returns the held instance itself, so changes the caller makes to it affect this
                // element.
                return m_polyface;
            }
        }

        /// <summary>
        /// 
        /// </summary>
        /// <returns></returns>
        public override SurfaceElement Clone()
        {
            // An element whose mesh is null, for instance after Dispose, clones to null rather
            // than to an empty mesh.
            if (m_polyface != null)
            {
                PolyfaceHeader newMesh = new PolyfaceHeader();
                // Fills a fresh header so that the clone wraps its own PolyfaceHeader instance and
                // can be disposed separately.
                m_polyface.CopyTo(newMesh);
                return new MeshElement(newMesh);
            }

            return null;
        }

        /// <summary>
        /// 
        /// </summary>
        public double PolyfaceVolume
        {
            get
            {
                double volume = 0.0;
                DPoint3d centroid;
                DMatrix3d axes;
                DVector3d productMoments;
                // Only a successful computation counts. The magnitude is returned so that either
                // facet orientation gives the same value, and a failed computation yields 0.
                if (m_polyface.ComputePrincipalMomentsAllowMissingSideFacets(out volume, out centroid, out axes, out productMoments, true, _MeshVolumeTol))
                {
                    return Math.Abs(volume);
                }

                return 0.0;
            }
        }

        /// <summary>
        /// 
        /// TRDM-2611: TileMesh volume is different between V7 and connect
        /// When there is a missing facet and the holes or missing facets are small(<_MeshVolumeTol), we still want to calculate the volume without verifying if the
        /// mesh is closed by edge pairing.
        /// 
        /// </summary>
        public double VolumeNoToleranceCheck
        {
            get
            {
                double volume = 0.0;
                DPoint3d centroid;
                DMatrix3d axes;
                DVector3d productMoments;
                // The success flag is ignored. Unlike PolyfaceVolume, this returns the magnitude
                // of whatever the call left in volume, even when the call reports failure.
                m_polyface.ComputePrincipalMomentsAllowMissingSideFacets(out volume, out centroid, out axes, out productMoments, true, _MeshVolumeTol);

                // Following V7 outcome - volume was negative. Returning absolute value
                return Math.Abs(volume);
            }
        }
        /// <summary>
        /// 
        /// </summary>
        public double PolyfaceArea
        {
            get
            {
                DVector3d productMoments;
                DMatrix3d axes;
                DPoint3d centroid;
                double area = 0.0;
                // Surface area comes from the area moments, and 0 is returned if that computation
                // fails.
                if (m_polyface.ComputePrincipalAreaMoments(out area, out centroid, out axes, out productMoments))
                {
                    return area;
                }

                return 0.0;
            }
        }
        /// <summary>
        /// 
        /// </summary>
        public double SlopedArea
        {
            get
            {
                UInt64 numDownFacing;
                UInt64 numUpFacing;
                UInt64 numDegenerate;
                double triangleArea;
                double breakArea;
                double upFacingArea;
                double downFacingArea;
                double maxPermittedSlopeRadian;

                // Sums facet areas relative to +Z and counts the down-facing, up-facing and
                // degenerate facets.
                m_polyface.SumDirectedAreas(DVector3d.UnitZ, out numDownFacing, out numUpFacing, out numDegenerate,
                                                         out triangleArea, out breakArea, out upFacingArea, out downFacingArea,
                                                         out maxPermittedSlopeRadian);

                // Any down-facing facet selects the up-facing total, and a mesh with none returns
                // the down-facing total. For example, 3 down-facing facets and upFacingArea 250
                // return 250.
                if (numDownFacing > 0)
                    return upFacingArea;

                return downFacingArea;
            }
        }
        /// <summary>
        /// 
        /// </summary>
        public double PlanarArea
        {
            get
            {
                UInt64 numDownFacing;
                UInt64 numUpFacing;
                UInt64 numDegenerate;
                double triangleArea;
                double breakArea;
                double upFacingArea;
                double downFacingArea;
                double maxPermittedSlopeRadian;

                m_polyface.SumDirectedAreas(DVector3d.UnitZ, out numDownFacing, out numUpFacing, out numDegenerate,
                                                     out triangleArea, out breakArea, out upFacingArea, out downFacingArea,
                                                     out maxPermittedSlopeRadian);

                // Uses the same selection rule as SlopedArea, applied to triangleArea and
                // breakArea: triangleArea when any facet faces down, breakArea otherwise.
                if (numDownFacing > 0)
                    return triangleArea;

                return breakArea;
            }
        }

        /// <summary>
        /// 
        /// </summary>
        /// <param name="disposing"></param>
        protected override void Dispose(bool disposing)
        {
            // The disposed flag keeps a second call from touching the mesh, and base.Dispose runs
            // in every case.
            if (!m_isDisposed)
            {
                if (m_polyface != null)
                {
                    m_polyface.Dispose();
                    m_polyface = null;
                }
            }

            base.Dispose(disposing);
        }

        /// <summary>
        /// 
        /// </summary>
        /// <param name="point"></param>
        /// <returns></returns>
        public override DrapedPoint DrapePointLinear(DPoint3d point)
        {          
            // Builds a segment from the point to one unit along +X, e.g. (10, 20, 0) to (11, 20,
            // 0), drapes it, then looks among the draped vertices for the start point.
            List<DPoint3d> testPoints = new List<DPoint3d>() { point,
                                                               new DPoint3d( point.X + 1, point.Y, point.Z) };

            foreach (IEnumerable<DPoint3d> line in this.DrapeLinear(testPoints))
            {                
                foreach (DPoint3d result in line)
                {
                    DrapedPoint drapedPoint = new DrapedPoint(result, DPoint3d.UnitZ, DTMDrapedPointCode.Triangle);
                    // Z is ignored here. The first draped vertex within POINTDISTANCE_TOLERANCE of
                    // the input in plan is returned with its draped elevation, e.g. (10, 20, 5.3),
                    // and is marked Triangle.
                    if (point.DistanceXY(drapedPoint.Coordinates) < POINTDISTANCE_TOLERANCE)
                    {
                        return drapedPoint;
                    }
                }
            }

            // No draped vertex lies over the point, so the input point is returned unchanged and
            // marked External.
            return new DrapedPoint(point, DPoint3d.UnitZ, DTMDrapedPointCode.External);
        }

        /// <summary>
        /// 
        /// </summary>
        /// <param name="point"></param>
        /// <returns></returns>
        public override DrapedPoint DrapePoint(DPoint3d point)
        {
            // Point draping uses the same linear-drape search.
            return DrapePointLinear(point);
        }

        /// <summary>
        /// 
        /// </summary>
        /// <param name="points"></param>
        public override IEnumerable<IEnumerable<DPoint3d>> DrapeLinear(ICollection<DPoint3d> points)
        {
            // Drapes against every facet, not only the parts visible from above.
            return DrapeLinear(points, false);
        }        

        /// <summary>
        /// 
        /// </summary>
        /// <param name="points"></param>
        public override IEnumerable<IEnumerable<DPoint3d>> DrapeLinear(ICollection<DPoint3d> points, bool topSurfaceOnly)
        {
            PolyfaceHeader polyface = m_polyface;
            // With topSurfaceOnly, the drape target becomes PolyfaceHeader.VisibleParts of this
            // mesh along +Z instead of the mesh itself.
            if (topSurfaceOnly)
            {
                var list = new List<PolyfaceHeader>() { m_polyface };
                polyface = PolyfaceHeader.VisibleParts(list, DVector3d.UnitZ);
            }

            List<DPoint3d> pts = new List<DPoint3d>(points);
            // Projects the linestring onto the mesh along Z. The result can be null.
            CurveVector drapedLines = polyface.DrapeLinestring(pts, DVector3d.UnitZ);

            List<IEnumerable<DPoint3d>> listOfPoints = new List<IEnumerable<DPoint3d>>();

            // When nothing was draped, callers get an empty list rather than null.
            if (drapedLines == null)
            {
                return listOfPoints;
            }

            foreach (CurvePrimitive curve in drapedLines)
            {
                // Only line and linestring primitives are converted, and any other primitive type
                // in the draped result is skipped.
                if (curve.GetCurvePrimitiveType() != CurvePrimitive.CurvePrimitiveType.Line &&
                    curve.GetCurvePrimitiveType() != CurvePrimitive.CurvePrimitiveType.LineString)
                {
                    continue;
                }

                List<DPoint3d> curvePoints = new List<DPoint3d>();
                // Each converted primitive becomes one point list, so a drape that breaks into
                // several pieces returns several lists.
                if (curve.TryGetLineString(curvePoints))
                {
                    listOfPoints.Add(curvePoints);
                }
            }

            return listOfPoints;
        }

        /// <summary>
        /// 
        /// </summary>
        /// <param name="points"></param>
        /// <param name="significantOnly"></param>
        /// <param name="topSurfaceOnly"></param>
        /// <returns></returns>
        public override RalmeNo.LinearGeometry.ProfileElement DrapeLinear(RalmeNo.LinearGeometry.LinearPointCollection points, bool significantOnly, bool topSurfaceOnly = true)
        {
            // Requests for significant points only get null. Every other request goes to
            // Helper.CreateProfileFromSurfaceDrape together with topSurfaceOnly.
            if (significantOnly == true)
            {
                return null;
            }

            return Helper.CreateProfileFromSurfaceDrape(this, points, topSurfaceOnly);
        }

        /// <summary>
        /// 
        /// </summary>
        /// <param name="pointOnDTM"></param>
        /// <param name="viewMap"></param>
        /// <param name="testPoint"></param>
        /// <returns></returns>
        public override bool GetProjectedPoint(ref DPoint3d pointOnDTM, DMap4d viewMap, DPoint3d testPoint)
        {
            return false;
        }

        /// <summary>
        /// 
        /// </summary>
        /// <param name="punch"></param>
        /// <param name="outside"></param>
        /// <param name="heal"></param>
        /// <returns></returns>
        public override SurfaceElementResult GetClippedSurface(PolyfaceHeader punch, bool outside, bool heal)
        {
            //Make a copy
            PolyfaceHeader polyface = PolyfaceHeader.New();

            //Try to minimize usage of m_polyface, because part of the new user interface
            //schedules this to be called in a separate thread and m_polyface may be
            //deleted by the time we use it.
            m_polyface.CopyTo(polyface);

            //This is required for UpdateSweptPolygonClip to give predictable answers.
            polyface.Triangulate();

            // Each boundary loop of the punch mesh is extracted as one curve. Every loop clips the
            // result of the previous loop, so several loops narrow the mesh step by step.
            int numBoundaryLoops = 0;
            int numBoundaryEdges = 0;
            IEnumerable<CurvePrimitive> curves = punch.ExtractBoundaryStrings(out numBoundaryLoops, out numBoundaryEdges);
            foreach (CurvePrimitive curve in curves)
            {
                List<DPoint3d> lineString = new List<DPoint3d>();
                if (curve.TryGetLineString(lineString))
                {
                    // Linestrings of two points or fewer enclose no area and are skipped.
                    if (lineString.Count <= 2) continue;

                    // Colinear points are dropped in plan, within
                    // Helper.CorridorClippingBoundaryTol, before clipping.
                    lineString = Helper.RemoveColinearPoints2D(lineString.ToArray(), Helper.CorridorClippingBoundaryTol);

                    PolyfaceHeader inside;
                    PolyfaceHeader outer;
                    // Splits the working mesh into the parts inside and outside the vertical prism
                    // swept by the loop.
                    SweptPolygonClipPolyface(polyface, lineString, heal, out inside, out outer);

                    // The part chosen by outside replaces the working mesh only if ReplaceVolume
                    // accepts it. A null part leaves the working mesh as it was.
                    if (outside)
                    {
                        ReplaceVolume(ref polyface, outer);
                    }
                    else
                    {
                        ReplaceVolume(ref polyface, inside);
                    }
                }
            }

            // Clipping can remove every facet. In that case NoResult is returned with a null
            // element.
            if (polyface != null && polyface.HasFacets)
            {
                // Diagonal edges are hidden first, then the new MeshElement takes over the clipped
                // mesh.
                polyface.MarkDiagonalEdgesInvisible(22.5 / 360.0);

                return new SurfaceElementResult(new MeshElement(polyface), SurfaceElementResult.SurfaceHelperResult.PerformedOK);
            }

            return new SurfaceElementResult(null, SurfaceElementResult.SurfaceHelperResult.NoResult);
        }

        /// <summary>
        /// 
        /// </summary>
        /// <param name="polyface"></param>
        /// <param name="polygon"></param>
        /// <param name="heal"></param>
        /// <param name="inside"></param>
        /// <param name="outside"></param>
        private static void SweptPolygonClipPolyface(PolyfaceHeader polyface, IList<DPoint3d> polygon, bool heal, out PolyfaceHeader inside, out PolyfaceHeader outside)
        {
            Bentley.GeometryNET.DVector3d productMoments;
            Bentley.GeometryNET.DMatrix3d axes;
            Bentley.GeometryNET.DPoint3d centroid;
            Bentley.GeometryNET.DTransform3d transform;
            double area;

            // The area centroid is the fixed point of the scale, so the mesh is enlarged around
            // its own centre.
            polyface.ComputePrincipalAreaMoments(out area, out centroid, out axes, out productMoments);
            // Example of the scale: with centroid (500, 200, 0), a vertex at (501, 200, 0) moves
            // to (600, 200, 0).
            transform = DTransform3d.FromUniformScaleAndFixedPoint(centroid, UnitScaleFactor);

            // Transform mesh into a scale we can work with
            polyface.Transform(ref transform, false);

            // Convert data to CurveVector
            var shape = CurveVector.CreateLinear(polygon, CurveVector.BoundaryType.Outer, false);
            // The polygon gets the same transform so that it stays aligned with the scaled mesh.
            shape.Transform(transform);

            List<DPoint3d> ps = new List<DPoint3d>();
            // Reads the scaled points back out of the single linear primitive created above.
            shape.GetPrimitive(0).TryGetLineString(ps);

            // Clips along +Z, so the polygon acts as a vertical prism through the mesh.
            PolyfaceHeader.SweptPolygonClipPolyface(polyface, ps, DVector3d.UnitZ, heal, out inside, out outside);

            // Repair runs only when both parts have facets. Each part not closed by edge pairing
            // is then replaced by a T-vertex-fixed clone.
            if (inside != null && inside.HasFacets && outside != null && outside.HasFacets)
            {
                if (!inside.IsClosedByEdgePairing)
                {
                    inside = PolyfaceHeader.CloneWithTVertexFixup(new List<PolyfaceHeader>() { inside });
                }
                
                if (!outside.IsClosedByEdgePairing)
                {
                    outside = PolyfaceHeader.CloneWithTVertexFixup(new List<PolyfaceHeader>() { outside });
                }
            }
            
            DTransform3d inverse = new DTransform3d();
            // The input mesh was scaled in place, so the inverse is applied to it as well as to
            // each non-empty part, including any repaired clone.
            transform.TryInvert(out inverse);

            polyface.Transform(ref inverse, false);

            if (inside != null && inside.HasFacets)
            {
                inside.Transform(ref inverse, false);
            }

            if (outside != null && outside.HasFacets)
            {
                outside.Transform(ref inverse, false);
            }
        }

        /// <summary>
        /// 
        /// </summary>
        /// <param name="polyface"></param>
        /// <param name="polygon"></param>
        /// <param name="heal"></param>
        /// <param name="inside"></param>
        public static void SweptPolygonClipPolyface(PolyfaceHeader polyface, IList<DPoint3d> polygon, bool heal, out PolyfaceHeader inside)
        {
            // Follows the same scale, clip, repair and restore sequence as the two-output
            // overload, but only the inside part is computed and repaired.
            Bentley.GeometryNET.DVector3d productMoments;
            Bentley.GeometryNET.DMatrix3d axes;
            Bentley.GeometryNET.DPoint3d centroid;
            Bentley.GeometryNET.DTransform3d transform;
            double area;

            polyface.ComputePrincipalAreaMoments(out area, out centroid, out axes, out productMoments);
            transform = DTransform3d.FromUniformScaleAndFixedPoint(centroid, UnitScaleFactor);

            // Transform mesh into a scale we can work with
            polyface.Transform(ref transform, false);

            // Convert data to CurveVector
            var shape = CurveVector.CreateLinear(polygon, CurveVector.BoundaryType.Outer, false);
            shape.Transform(transform);

            List<DPoint3d> ps = new List<DPoint3d>();
            shape.GetPrimitive(0).TryGetLineString(ps);

            PolyfaceHeader.SweptPolygonClipPolyface(polyface, ps, DVector3d.UnitZ, heal, out inside);

            if (inside != null && inside.HasFacets)
            {
                if (!inside.IsClosedByEdgePairing)
                {
                    inside = PolyfaceHeader.CloneWithTVertexFixup(new List<PolyfaceHeader>() { inside });
                }
            }

            DTransform3d inverse = new DTransform3d();
            transform.TryInvert(out inverse);

            polyface.Transform(ref inverse, false);

            if (inside != null && inside.HasFacets)
            {
                inside.Transform(ref inverse, false);
            }
        }

        /// <summary>
        /// 
        /// </summary>
        /// <param name="p0"></param>
        /// <param name="p1"></param>
        private void ReplaceVolume(ref PolyfaceHeader p0, PolyfaceHeader p1)
        {
            // A null candidate changes nothing. An open working mesh, or a closed candidate, is
            // always taken. A closed working mesh is swapped for an open candidate only when their
            // volumes differ, so a clip that opens the mesh without changing its volume keeps the
            // closed one.
            if (p1 != null)
            {
                if (p0.IsClosedByEdgePairing)
                {
                    if (!p1.IsClosedByEdgePairing)
                    {
                        if (!AreVolumesAlmostEqual(p0, p1))
                        {
                            p0 = p1;
                        }
                    }
                    else
                    {
                        p0 = p1;
                    }
                }
                else
                {
                    p0 = p1;
                }
            }
        }

        /// <summary>
        /// 
        /// </summary>
        /// <param name="p0"></param>
        /// <param name="p1"></param>
        /// <returns></returns>
        private bool AreVolumesAlmostEqual(PolyfaceHeader p0, PolyfaceHeader p1)
        {
            DVector3d productMoments;
            DMatrix3d axes;
            DPoint3d centroid;
            double tol = 1e-3;
            double volume0 = 0.0;
            p0.ComputePrincipalMomentsAllowMissingSideFacets(out volume0, out centroid, out axes, out productMoments, true, tol);

            double volume1 = 0.0;
            p1.ComputePrincipalMomentsAllowMissingSideFacets(out volume1, out centroid, out axes, out productMoments, true, tol);

            // Volumes count as equal when they differ by less than 5e-3. For example, 10.002 and
            // 10.006 differ by 0.004 and count as equal, while 10.000 and 10.010 do not.
            return Math.Abs(volume0 - volume1) < (tol * 5);
        }

        /// <summary>
        /// 
        /// </summary>
        /// <param name="terrain"></param>
        /// <param name="road"></param>
        /// <param name="cutMesh"></param>
        /// <param name="fillMesh"></param>
        /// <param name="option"></param>
        public static void ComputeSingleSheetCutFill(PolyfaceHeader terrain, PolyfaceHeader road, out PolyfaceHeader cutMesh, out PolyfaceHeader fillMesh, PolyfaceHeader.ComputeSingleSheetOption option)
        {
            DVector3d productMoments;
            DMatrix3d axes;
            DPoint3d centroid;
            double area;
            // Both meshes are scaled in place about the road's area centroid and restored only at
            // the end, so callers see them scaled while this runs.
            road.ComputePrincipalAreaMoments(out area, out centroid, out axes, out productMoments);
            DTransform3d transform = DTransform3d.FromUniformScaleAndFixedPoint(centroid, UnitScaleFactor);
            terrain.Transform(ref transform, false);
            road.Transform(ref transform, false);
            
            PolyfaceConstruction pcCut = new PolyfaceConstruction();
            PolyfaceConstruction pcFill = new PolyfaceConstruction();

            PolyfaceHeader polyface = road;
            // The mesh with fewer facets drives the tiling: terrain when the road has more facets,
            // otherwise the road, which also wins ties.
            if (road.FacetCount > terrain.FacetCount)
            {
                polyface = terrain;
            }
            // Tile limit is one sixteenth of that facet count, but never below 10000. For example,
            // 320000 facets give 20000 and 50000 give 10000.
            uint maxfacets = (Convert.ToUInt32((polyface.FacetCount/16)) > 10000) ? polyface.FacetCount / 16 : 10000;

            // With 320000 facets and a limit of 20000, the range is halved four times into 16
            // tiles. With 50000 facets and a limit of 10000, it yields 8 tiles.
            var ranges = PartitionRange(polyface.PointRange(), polyface.FacetCount, maxfacets);

            // Tiles run in parallel against the same scaled terrain and road. Their results are
            // merged into the two shared builders, each guarded by its own lock.
            Parallel.ForEach(ranges, r =>
            {
                {
                    var terrainTemp = PolyfaceHeader.New();
                    var roadTemp = PolyfaceHeader.New();

                    // The tile's cut result lands in terrainTemp and its fill result in roadTemp.
                    // A tile that yields nothing leaves the empty headers created above, which are
                    // not added.
                    ComputeSingleSheetCutFill(terrain, road, r, ref terrainTemp, ref roadTemp, option);

                    lock (pcCut)
                    {
                        if (terrainTemp != null && terrainTemp.HasFacets)
                        {
                            pcCut.Add(terrainTemp);
                        }
                    }

                    lock (pcFill)
                    {
                        if (roadTemp != null && roadTemp.HasFacets)
                        {
                            pcFill.Add(roadTemp);
                        }
                    }
                }
            }
            );

            // Each builder's accumulated tile pieces become one mesh.
            cutMesh = pcCut.GetClientMesh();
            fillMesh = pcFill.GetClientMesh();

            // We want to convert it to single index mesh
            if (cutMesh != null && cutMesh.HasFacets)
            {
                // Merged tile pieces are joined by T-vertex fixup and duplicate faces are removed.
                // Facets are then flipped if the volume comes out negative.
                cutMesh = PolyfaceHeader.CloneWithTVertexFixup(new List<PolyfaceHeader>() { cutMesh });
                cutMesh = PolyfaceHeader.RemoveDuplicateFaces(cutMesh, false);
                ForcePositiveVolume(ref cutMesh);
            }

            if (fillMesh != null && fillMesh.HasFacets)
            {
                fillMesh = PolyfaceHeader.CloneWithTVertexFixup(new List<PolyfaceHeader>() { fillMesh });
                fillMesh = PolyfaceHeader.RemoveDuplicateFaces(fillMesh, false);
                ForcePositiveVolume(ref fillMesh);
            }
            
            DTransform3d inverse = new DTransform3d();
            // The inverse undoes the scale on the caller's terrain and road and on each non-empty
            // result.
            transform.TryInvert(out inverse);

            terrain.Transform(ref inverse, false);
            road.Transform(ref inverse, false);

            if (cutMesh != null && cutMesh.HasFacets)
            {
                cutMesh.Transform(ref inverse, false);
            }
            if (fillMesh != null && fillMesh.HasFacets)
            {
                fillMesh.Transform(ref inverse, false);
            }
        }

        private static void ForcePositiveVolume(ref PolyfaceHeader polyface)
        {
            // Null or empty meshes are left untouched. If the volume computation fails, the
            // orientation is also left as it is.
            if (polyface != null && polyface.HasFacets)
            {
                double volume = 0.0;
                DPoint3d centroid;
                DMatrix3d axes;
                DVector3d productMoments;
                if (polyface.ComputePrincipalMomentsAllowMissingSideFacets(out volume, out centroid, out axes, out productMoments, false, _MeshVolumeTol))
                {
                    if (volume < 0)
                    {
                        // A negative volume means the faces are wound the other way, so every
                        // face's indices are reversed using the Negate action.
                        polyface.ReverseIndexesAllFaces(true, true, true, PolyfaceHeader.IndexAction.Negate);
                    }
                }
            }
        }

        /// <summary>
        /// 
        /// </summary>
        /// <param name="terrain"></param>
        /// <param name="road"></param>
        /// <param name="r"></param>
        /// <param name="cutMesh"></param>
        /// <param name="fillMesh"></param>
        /// <param name="option"></param>
        private static void ComputeSingleSheetCutFill(PolyfaceHeader terrain, PolyfaceHeader road, DRange3d r, ref PolyfaceHeader cutMesh, ref PolyfaceHeader fillMesh, PolyfaceHeader.ComputeSingleSheetOption option)
        {
            // A tile with an empty input produces nothing and leaves cutMesh and fillMesh as they
            // were passed in.
            if (terrain != null && terrain.HasFacets && road != null && road.HasFacets)
            {
                List<DPoint3d> b = new List<DPoint3d>();
                // The tile's plan rectangle at z = 0, listed counterclockwise from the low corner.
                // The range's Z bounds play no part because clipping sweeps along +Z.
                b.Add(new DPoint3d(r.Low.X, r.Low.Y, 0.0));
                b.Add(new DPoint3d(r.High.X, r.Low.Y, 0.0));
                b.Add(new DPoint3d(r.High.X, r.High.Y, 0.0));
                b.Add(new DPoint3d(r.Low.X, r.High.Y, 0.0));

                PolyfaceHeader terrainTemp = PolyfaceHeader.New();
                PolyfaceHeader roadTemp = PolyfaceHeader.New();

                // Each input is cut to the tile, so the library cut/fill only sees the facets over
                // that rectangle.
                PolyfaceHeader.SweptPolygonClipPolyface(terrain, b, DVector3d.UnitZ, false, out terrainTemp);
                PolyfaceHeader.SweptPolygonClipPolyface(road, b, DVector3d.UnitZ, false, out roadTemp);

                // Cut/fill is computed only when both clipped pieces have facets.
                if (terrainTemp != null && terrainTemp.HasFacets && roadTemp != null && roadTemp.HasFacets)
                {
                    // Index signs are forced positive on both pieces before cut/fill.
                    terrainTemp.ReverseIndexesAllFaces(true, true, true, PolyfaceHeader.IndexAction.ForcePositive);
                    roadTemp.ReverseIndexesAllFaces(true, true, true, PolyfaceHeader.IndexAction.ForcePositive);

                    PolyfaceHeader.ComputeSingleSheetCutFill(terrainTemp, roadTemp, out cutMesh, out fillMesh, option);
                }
            }
        }

        /// <summary>
        /// 
        /// </summary>
        /// <param name="range"></param>
        /// <param name="nEstFacetCount"></param>
        /// <param name="maxfacets"></param>
        /// <returns></returns>
        private static IEnumerable<DRange3d> PartitionRange(DRange3d range, UInt32 nEstFacetCount, UInt32 maxfacets)
        {
            // Splits while the estimated count exceeds maxfacets. The estimate halves with each
            // split, whatever the actual facet distribution. The longer plan side is halved (Y on
            // ties), Z bounds become 0, and the low half's tiles are yielded first.
            if (nEstFacetCount > maxfacets)
            {
                if (range.XSize > range.YSize)
                {
                    // Low half in X. The high half starts on the same midline, so neighbouring
                    // tiles share an edge.
                    DRange3d halfRange = DRange3d.FromPoints(new DPoint3d(range.Low.X, range.Low.Y, 0), new DPoint3d(range.Low.X + (range.XSize * 0.5), range.High.Y, 0));

                    foreach (DRange3d r in PartitionRange(halfRange, nEstFacetCount / 2, maxfacets))
                    {
                        yield return r;
                    }

                    DRange3d halfRange1 = DRange3d.FromPoints(new DPoint3d(range.Low.X + (range.XSize * 0.5), range.Low.Y, 0), new DPoint3d(range.High.X, range.High.Y, 0));

                    foreach (DRange3d r in PartitionRange(halfRange1, nEstFacetCount / 2, maxfacets))
                    {
                        yield return r;
                    }
                }
                else
                {
                    // Low half in Y, taken when the Y extent is at least the X extent.
                    DRange3d halfRange0 = DRange3d.FromPoints(new DPoint3d(range.Low.X, range.Low.Y, 0), new DPoint3d(range.High.X, range.Low.Y + (range.YSize * 0.5), 0));

                    foreach (DRange3d r in PartitionRange(halfRange0, nEstFacetCount / 2, maxfacets))
                    {
                        yield return r;
                    }

                    DRange3d halfRange1 = DRange3d.FromPoints(new DPoint3d(range.Low.X, range.Low.Y + (range.YSize * 0.5), 0), new DPoint3d(range.High.X, range.High.Y, 0));

                    foreach (DRange3d r in PartitionRange(halfRange1, nEstFacetCount / 2, maxfacets))
                    {
                        yield return r;
                    }
                }
            }
            else
            {
                yield return range;
            }
        }

        /// <summary>
        /// 
        /// </summary>
        /// <param name="transform"></param>
        /// <returns></returns>
        public override SurfaceElement Transform(DTransform3d transform)
        {
            // Transforms a copy, so this element's mesh stays as it is and the new element owns
            // its own mesh.
            var mesh = PolyfaceHeader.New();
            m_polyface.CopyTo(mesh);

            mesh.Transform(ref transform, false);

            return new MeshElement(mesh);
        }

        /// <summary>
        /// 
        /// </summary>
        /// <param name="meshes"></param>
        /// <param name="negate"></param>
        /// <returns></returns>
        public static PolyfaceHeader VisibleParts(IList<PolyfaceHeader> meshes, bool negate)
        {
            // An empty list returns null.
            if (meshes.Count > 0)
            {
                DVector3d productMoments;
                DMatrix3d axes;
                DPoint3d centroid;
                double area;

                // Every mesh is scaled about the first mesh's area centroid and triangulated in
                // place. The scale is undone later, but the triangulation is not.
                meshes[0].ComputePrincipalAreaMoments(out area, out centroid, out axes, out productMoments);
                DTransform3d transform = DTransform3d.FromUniformScaleAndFixedPoint(centroid, UnitScaleFactor);

                foreach (var mesh in meshes)
                {
                    mesh.Transform(ref transform, false);
                    mesh.Triangulate();
                }

                DVector3d direction = DVector3d.UnitZ;
                // negate looks along -Z instead of +Z.
                if (negate)
                {
                    direction.NegateInPlace();
                }

                PolyfaceHeader visibleMesh = PolyfaceHeader.VisibleParts(meshes, direction);

                // Only a non-empty result has its indices forced positive, is T-vertex fixed and
                // is compressed.
                if (visibleMesh != null && visibleMesh.FacetCount > 0)
                {
                    visibleMesh.ReverseIndexesAllFaces(true, true, true, PolyfaceHeader.IndexAction.ForcePositive);
                    visibleMesh = PolyfaceHeader.CloneWithTVertexFixup(new List<PolyfaceHeader>() { visibleMesh });
                    visibleMesh.Compress();
                }

                DTransform3d inverse = new DTransform3d();
                transform.TryInvert(out inverse);

                // Restores the input meshes' position, then the result's.
                foreach (var mesh in meshes)
                {
                    mesh.Transform(ref inverse, false);
                }

                if (visibleMesh != null)
                {
                    visibleMesh.Transform(ref inverse, false);
                }

                return visibleMesh;
            }

            return null;
        }
    }
}
