/*
 * Wraps a terrain model as a surface element, passing draping and projection queries to it and
 * converting its results into this library's types. When no terrain model is held, each query
 * returns null, false or an empty result. Point draping wraps the terrain result in a DrapedPoint
 * with a fixed upward normal. Linear draping splits the draped points into separate runs wherever
 * the line leaves the terrain or crosses a void. Dispose releases the held model, and Clone gives
 * the copy its own cloned model.
 */
using Bentley.GeometryNET;
using Bentley.TerrainModelNET;
using Bentley.RalmeNo.TerrainModel;
using Bentley.RalmeNo.LinearGeometry;
using System.Collections;
using System.Collections.Generic;

namespace Bentley.RalmeNo.Geometry
{
    public class DTMElement : SurfaceElement
    {
        private DTM m_dtm = null;

        public DTMElement(DTM dtm)
        {
            m_dtm = dtm;
        }

        public DTM DTM { get { return m_dtm; } }

        public override SurfaceElement Clone()
        {
            // With no terrain model there is nothing to copy, so the clone is null rather than an
            // empty element.
            if (m_dtm != null)
            {
                return new DTMElement(m_dtm.Clone());
            }
            return null;
        }

        protected override void Dispose(bool disposing)
        {
            // The flag stops a second Dispose call from releasing the terrain model again, while
            // the base class still runs its own disposal on every call.
            if (!m_isDisposed)
            {
                if (m_dtm != null)
                    m_dtm.Dispose();
            }
            base.Dispose(disposing);
        }

        public override DrapedPoint DrapePoint(DPoint3d point)
        {
            if (m_dtm != null)
            {
                DTMDrapedPoint result = m_dtm.DrapePoint(point);
                // The normal is always the unit Z vector and is not taken from the terrain; only
                // the coordinates and the drape code come from the terrain result.
                return new DrapedPoint(result.Coordinates, (DPoint3d)DVector3d.UnitZ, result.Code);
            }
            return null;
        }

        public override IEnumerable<IEnumerable<DPoint3d>> DrapeLinear(ICollection<DPoint3d> points)
        {
            // The two-argument overload passes false for topSurfaceOnly.
            return DrapeLinear(points, false);
        }

        public override IEnumerable<IEnumerable<DPoint3d>> DrapeLinear(ICollection<DPoint3d> points, bool topSurfaceOnly)
        {
            // Each inner list is one unbroken run of draped points lying on the terrain.
            var result = new List<ICollection<DPoint3d>>();

            if (m_dtm != null)
            {
                var resultList = new List<DPoint3d>();
                var drapedPoints = m_dtm.DrapeLinearPoints(points);
                foreach (DTMDrapedLinearElementPoint pt in drapedPoints)
                {
                    switch (pt.Code)
                    {
                        // An External or Void code closes the current run. For example, codes on,
                        // on, void, on give the runs [p0, p1] and [p3]. The count check keeps
                        // consecutive break codes from adding empty runs.
                        case Bentley.TerrainModelNET.DTMDrapedLinearElementPointCode.External:
                        case Bentley.TerrainModelNET.DTMDrapedLinearElementPointCode.Void:
                            {
                                if (resultList.Count > 0)
                                {
                                    result.Add(resultList);
                                    resultList = new List<DPoint3d>();
                                }
                                break;
                            }
                        default:
                            {
                                resultList.Add(pt.Coordinates);
                                break;
                            }
                    }
                }

                // Flushes the final run, since a break code only closes runs that come before it.
                if (resultList.Count > 0)
                    result.Add(resultList);
            }

            return result;
        }

        public override ProfileElement DrapeLinear(LinearPointCollection points, bool significantOnly, bool topSurfaceOnly = true)
        {
            // Fewer than two points cannot form a line to drape.
            if (m_dtm == null || points == null || points.Count < 2)
                return null;

            Bentley.TerrainModelNET.DTMDrapedLinearElement drape = null;
            try
            {
                drape = Bentley.RalmeNo.TerrainModel.Helper.DTMDrapeLinearPoints(m_dtm, points);
            }
            catch (System.Exception)
            {
                // A failure inside the drape helper is reported as null, the same result as
                // missing input.
                return null;
            }

            // significantOnly selects the plain profile builder; otherwise the breakline profile
            // is built from the same drape.
            return (significantOnly) ? Bentley.RalmeNo.TerrainModel.Helper.DTMDrapedLinearElementGetProfile(drape) : Bentley.RalmeNo.TerrainModel.Helper.DTMDrapedLinearElementGetBreaklineProfile(drape);
        }

        public override SurfaceElementResult GetClippedSurface(PolyfaceHeader punch, bool outside, bool heal)
        {
            return null;
        }

        public override bool GetProjectedPoint(ref DPoint3d pointOnDTM, DMap4d viewMap, DPoint3d testPoint)
        {
            // Without a terrain model the result is false and pointOnDTM keeps the value it came
            // in with.
            return (m_dtm != null) ? m_dtm.GetProjectedPointOnDTM(out pointOnDTM, ref viewMap, testPoint) : false;
        }

        public override SurfaceElement Transform(DTransform3d transform)
        {
            return null;
        }
    }

    /// <summary>
    /// An immutable holder for a draped point's coordinates, normal and drape code.
    /// </summary>
    public class DrapedPoint
    {
        public DrapedPoint(DPoint3d point, DPoint3d normal, DTMDrapedPointCode returnCode)
        {
            _point = point;
            _normal = normal;
            _returnCode = returnCode;
        }

        public DPoint3d Coordinates
        {
            get { return _point; }
        }
        public DPoint3d Normal
        {
            get { return _normal; }
        }
        public DTMDrapedPointCode Code
        {
            get { return _returnCode; }
        }

        DPoint3d _point;
        DPoint3d _normal;
        DTMDrapedPointCode _returnCode;
    }

    public partial class SurfaceElementResult
    {
        /// <summary>
        /// The status is stored exactly as given; its meaning is left to the code that creates and
        /// reads it.
        /// </summary>
        public SurfaceElementResult(SurfaceElement surface, int status)
        {
            m_surface = surface;
            m_status = status;
        }

        public SurfaceElement GetElement()
        {
            return m_surface;
        }

        public int GetStatus()
        {
            return m_status;
        }

        private SurfaceElement m_surface;
        private int m_status;
    }
}
