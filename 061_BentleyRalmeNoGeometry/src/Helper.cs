/*
 * Static helpers for XY point comparison, exaggerated directions, an undefined-point marker, shape
 * union through a service located on first use, collinear point removal, and building profiles
 * from surface drapes. CreateProfileFromSurfaceDrape calls CreateProfileSegment for each
 * consecutive pair of linear points. Each call drapes the pair over the surface and maps every
 * draped point to (distance along, elevation). The resulting line strings are then joined into a
 * single profile.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Bentley.GeometryNET;
using Bentley.RalmeNo.LinearGeometry;

namespace Bentley.RalmeNo.Geometry
{
    static public class Helper
    {
        private static IShapeHelper s_shapeHelper = null;

        static public bool NearEqualXY(DPoint3d pointP1, DPoint3d pointP2, double epsilon)
        {
            DVector3d vector = new DVector3d(pointP1, pointP2);
            // Z is zeroed so that elevation differences do not affect the XY comparison against
            // epsilon.
            vector.Z = 0.0;

            return vector.NormalizeInPlace() <= epsilon;
        }

        static public bool NearEqualXY(LinearPoint pointP1, LinearPoint pointP2, double epsilon)
        {
            DVector3d vector = new DVector3d(pointP1.Coordinates, pointP2.Coordinates);
            vector.Z = 0.0;

            return vector.NormalizeInPlace() <= epsilon;
        }

        static public double DistanceBetweenPoints(LinearPoint pointP1, LinearPoint pointP2)
        {
            return pointP1.Coordinates.Distance(pointP2.Coordinates);
        }

        static public DPoint3d GetPointAtDistanceAndDirectionExaggeration(DPoint3d originPt, double direction, double distance, double exaggeration)
        {
            double x = originPt.X + Math.Cos(direction) * distance;
            // Only Y is divided by the exaggeration, which undoes vertical exaggeration. For
            // example, with exaggeration 10, direction π/2 and distance 5, the Y offset is 0.5.
            double y = originPt.Y + Math.Sin(direction) * distance / exaggeration;
            double z = originPt.Z;

            return new DPoint3d(x, y, z);
        }

        static public double GetExaggeratedAngle(double angle, double exaggeration)
        {
            DVector3d vect = LinearGeometry.Helper.GetDVector3d(angle, 1.0);

            // Stretching only the Y component by the exaggeration changes the angle the way
            // vertical exaggeration would.
            vect.Y *= exaggeration;

            return LinearGeometry.Helper.GetVectorDirection(vect);
        }

        /// <summary>
        /// Uses NaN as a marker. NaN never compares equal, so test for it with IsPointUndefined
        /// rather than ==. That test checks only X and Y.
        /// </summary>
        static public DPoint3d UndefinedPoint => new DPoint3d(double.NaN, double.NaN, double.NaN);

        public static bool IsPointUndefined(this DPoint3d inPoint)
        {
            return (double.IsNaN(inPoint.X) || double.IsNaN(inPoint.Y));
        }

        public static DPoint3d[][] ShapesUnion(DPoint3d[] shape1, DPoint3d[] shape2)
        {
            // The service is cached after a successful lookup. A null lookup is retried on the
            // next call, and without a service the result is an empty array.
            if (s_shapeHelper == null)
            {
                s_shapeHelper = ServiceManager.Instance.GetService<IShapeHelper>();
            }
            if (s_shapeHelper != null)
            {
                return s_shapeHelper.Union(shape1, shape2);
            }
            return new DPoint3d[0][];
        }

        static public List<ProfileLineString> CreateProfileSegment(SurfaceElement surface, LinearPoint start, LinearPoint stop, bool topSurfaceOnly = true)
        {
            var list = new List<ProfileLineString>();

            if (surface == null || start == null || stop == null)
                return list;

            double length = start.Coordinates.DistanceXY(stop.Coordinates);
            // sf converts horizontal distance into distance-along units. For example, start at
            // 100, stop at 120 and an XY length of 10 give sf = 2, so a point draped 4 units from
            // start maps to X = 108.
            double sf = (stop.DistanceAlong - start.DistanceAlong) / length;

            ICollection<DPoint3d> pts = new List<DPoint3d>() { start.Coordinates, stop.Coordinates };
            IEnumerable<IEnumerable<DPoint3d>> drapedPts;

            drapedPts = surface.DrapeLinear(pts, topSurfaceOnly);
            List<DPoint3d> drapedPtsOrdered = new List<DPoint3d>();
            foreach (var col in drapedPts)
            {
                foreach (var pt in col)
                {
                    var newPt = DPoint3d.Zero;
                    // Moves the point into profile space: X becomes distance along and Y becomes
                    // elevation.
                    newPt.X = start.DistanceAlong + (sf * pt.DistanceXY(start.Coordinates));
                    newPt.Y = pt.Z;
                    bool insertPt = true;
                    // A point whose X exactly matches one already collected is skipped, so the
                    // first occurrence wins.
                    foreach (var point in drapedPtsOrdered)
                    {
                        if (point.X.Equals(newPt.X))
                        {
                            insertPt = false;
                        }
                    }

                    if (insertPt)
                        drapedPtsOrdered.Add(newPt);
                }

                // Each draped run becomes its own line string sorted by X. Runs left with a single
                // point are dropped, and the buffer is cleared for the next run.
                if (drapedPtsOrdered.Count > 1)
                    list.Add(new ProfileLineString(drapedPtsOrdered.OrderBy(l => l.X).ToArray()));
                drapedPtsOrdered.Clear();
            }

            return list;
        }

        static public ProfileElement CreateProfileFromSurfaceDrape(SurfaceElement surface, LinearPointCollection points, bool topSurfaceOnly = true)
        {
            if (surface == null || points == null || points.Count < 2)
                return null;

            var leCol = new LinearElementCollection();

            for (int i = 0; i < points.Count - 1; i++)
            {
                var list = CreateProfileSegment(surface, points[i], points[i + 1], topSurfaceOnly);
                if (list.Count != 0)
                {
                    foreach (var ls in list)
                    {
                        leCol.AddLinearElement(ls);
                    }
                }
            }

            // A single element is returned directly; the cast yields null if that element is not a
            // ProfileElement.
            if (leCol.Count == 1)
                return leCol.Item(0).LinearElement as ProfileElement;
            else if (leCol.Count > 1)
            {
                // Joins elements whose ends coincide within 0.001; gap entries are skipped when
                // collecting the result.
                LinearElementCollection newCol = leCol.CreateJoinCoincidentCol(0.001);

                var leList = new List<ProfileElement>();
                for (int i = 0; i < newCol.Count; i++)
                {
                    var cc = newCol.Item(i);
                    if (!cc.IsGap && cc.LinearElement is ProfileElement)
                    {
                        leList.Add(cc.LinearElement as ProfileElement);
                    }
                }
                if (leList.Count > 0)
                    return new ProfileComplex(leList.ToArray());
            }

            return null;
        }

        static public double CorridorClippingBoundaryTol
        {
            get
            {
                // The default is 1e-3, and a defined named setting overrides it each time the
                // property is read.
                double tol = 1.0E-3;   // 1mm 

                if (NamedSettings.IsVariableDefined("_CorridorClippingBoundaryTol"))
                    tol = NamedSettings.GetDistanceConfigVariableValue("_CorridorClippingBoundaryTol", tol);

                return tol;
            }
        }

        static public List<DPoint3d> RemoveColinearPoints2D(DPoint3d[] points, double tolerance)
        {
            List<DPoint3d> outPoints = new List<DPoint3d>();

            // The first and last points are always kept. A middle point is kept only when the XY
            // cross product of vectors from it to the last kept point and to the next point
            // exceeds tolerance. For example, (0,0), (1,0), (2,0), (2,1) reduces to (0,0), (2,0),
            // (2,1).
            if (points.Length > 0)
                outPoints.Add(points[0]);

            for (int i = 1; i < points.Length - 1; i++)
            {
                DVector3d v1 = new DVector3d(outPoints[outPoints.Count - 1].X - points[i].X, outPoints[outPoints.Count - 1].Y - points[i].Y, 0.0);
                DVector3d v2 = new DVector3d(points[i + 1].X - points[i].X, points[i + 1].Y - points[i].Y, 0.0);

                DVector3d cross = v1.CrossProduct(v2);
                if (Math.Abs(cross.Z) > tolerance)
                {
                    outPoints.Add(points[i]);
                }
            }

            if (points.Length > 1)
                outPoints.Add(points[points.Length - 1]);

            return outPoints;
        }
    }
}
