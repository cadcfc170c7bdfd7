using System;
using System.Collections.Generic;
using System.Linq;

namespace Bentley.Services.Core.Geometry 
{
    /// <summary>
    /// Points are kept in order, and each line or segment joins a point to the next one.
    /// </summary>
    [Serializable]
    public class Polyline : IBoundable2D, IBoundable3D
    {
        #region PRIVATE_VARIABLES
        private readonly List<Point3D> _3DPoints = new List<Point3D>();
        #endregion

        #region CONSTRUCTORS
        public Polyline() {}

        public Polyline(IEnumerable<Point3D> points)
        {
            // Each point is copied through the Point3D constructor, so the polyline does not share
            // the caller's point objects.
            _3DPoints = points.Select(point => new Point3D(point)).ToList();
        }

        public Polyline(IEnumerable<Point2D> points) : this(points, 0.0)
        {
        }

        public Polyline(IEnumerable<Point2D> points, double z)
        {
            _3DPoints = new List<Point3D>();
            _3DPoints = points.Select(point => new Point3D(point, z)).ToList();
        }

        public Polyline(IEnumerable<Point2D> points, Point3D.AxisMapping axisMapping) : this(points, axisMapping, 0.0)
        {
        }

        public Polyline(IEnumerable<Point2D> points, Point3D.AxisMapping axisMapping, double thirdCoordinate)
        {
            _3DPoints = new List<Point3D>();
            _3DPoints = points.Select(point => new Point3D(point, axisMapping, thirdCoordinate)).ToList();
        }
        #endregion

        #region PUBLIC_PROPERTIES
        /// <summary>
        /// This returns the live list, so callers that add or remove points change the polyline
        /// itself.
        /// </summary>
        public List<Point3D> Points => _3DPoints;
        public double Length3D => Get3DLines().Sum(line => line.Length);
        public double PlanLength => Get2DLines().Sum(line => line.Length);

        /// <summary>
        /// Minimum x value for what the polyline covers.
        /// .NET does not have a XYBoundary class that can be passed there, so we're returning the coordinates separately, from min to max.
        /// </summary>
        public double MinX => _3DPoints.Min(point => point.X);

        /// <summary>
        /// Maximum x value for what the polyline covers.
        /// .NET does not have a XYBoundary class that can be passed there, so we're returning the coordinates separately, from min to max.
        /// </summary>
        public double MaxX => _3DPoints.Max(point => point.X);

        /// <summary>
        /// Minimum y value for what the polyline covers.
        /// .NET does not have a XYBoundary class that can be passed there, so we're returning the coordinates separately, from min to max.
        /// </summary>
        public double MinY => _3DPoints.Min(point => point.Y);

        /// <summary>
        /// Maximum y value for what the polyline covers.
        /// .NET does not have a XYBoundary class that can be passed there, so we're returning the coordinates separately, from min to max.
        /// </summary>
        public double MaxY => _3DPoints.Max(point => point.Y);
        /// <summary>
        /// Min and Max throw InvalidOperationException on a polyline with no points.
        /// </summary>
        public double MinZ => _3DPoints.Min(point => point.Z);
        public double MaxZ => _3DPoints.Max(point => point.Z);
        #endregion

        #region PUBLIC_METHODS
        public List<Point2D> Get2DPoints()
        {
            return _3DPoints.Select(point3D => new Point2D(point3D)).ToList();
        }

        public List<Point2D> Get2DPoints(Point3D.AxisMapping axisMapping)
        {
            return _3DPoints.Select(point3D => new Point2D(point3D, axisMapping)).ToList();
        }

        public List<Line3D> Get3DLines()
        {
            List<Line3D> lines = new List<Line3D>();
            // Count - 1 lines for Count points; an empty or single-point list yields no lines, so
            // both lengths are then zero.
            for (int i = 0; i < _3DPoints.Count - 1; i++)
            {
                lines.Add(new Line3D(_3DPoints[i], _3DPoints[i + 1]));
            }
            return lines;
        }

        public List<Line2D> Get2DLines()
        {
            List<Point2D> points = Get2DPoints();
            List<Line2D> lines = new List<Line2D>();
            for (int i = 0; i < points.Count - 1; i++)
            {
                lines.Add(new Line2D(points[i], points[i + 1]));
            }
            return lines;
        }

        public List<Line2D> Get2DLines(Point3D.AxisMapping axisMapping)
        {
            List<Point2D> points = Get2DPoints(axisMapping);
            List<Line2D> lines = new List<Line2D>();
            for (int i = 0; i < points.Count - 1; i++)
            {
                lines.Add(new Line2D(points[i], points[i + 1]));
            }
            return lines;
        }

        public List<PolylineSegment> GetSegments()
        {
            double startStation = 0.0;
            List<PolylineSegment> lineSegments = new List<PolylineSegment>();
            for (int i = 0; i < _3DPoints.Count - 1; i++)
            {
                // The index i ties each segment back to its start point in Points.
                PolylineSegment segment = new PolylineSegment(_3DPoints[i], _3DPoints[i + 1], i)
                {
                    StartStation = startStation
                };
                // Stations accumulate segment lengths, so lengths 3 and 4 give stations 0-3 and
                // 3-7.
                startStation += segment.Length;
                segment.EndStation = startStation;
                lineSegments.Add(segment);
            }
            return lineSegments;
        }


        /// <summary>
        /// In cases where consecutive points are so close that they may as well be the same, this method eliminated
        /// subsequent spuriously close points. 
        /// </summary>
        public void StripDuplicatePoints()
        {
            // Default tolerance of 1e-7 in the same units as the point coordinates.
            StripDuplicatePoints(1e-7);
        }

        /// <summary>
        /// In cases where consecutive points are so close that they may as well be the same, this method eliminated
        /// subsequent spuriously close points. 
        /// </summary>
        public void StripDuplicatePoints(double tolerance)
        {
            // With fewer than two points there is no pair to compare, and the do-while would index
            // past the list.
            if (_3DPoints.Count < 2) return;

            int i = 1;

            do
            {
                // Each point is compared with the point now before it, which is the last point
                // kept. A run closer than tolerance collapses onto its first point even when its
                // ends drift further apart, e.g. 0, 0.6e-7, 1.2e-7 with tolerance 1e-7 leaves only
                // 0.
                if (this._3DPoints[i - 1].DistanceTo(_3DPoints[i]) < tolerance)
                {
                    // Removing shifts the next point into index i, so i must stay put or that
                    // point would go unchecked.
                    this._3DPoints.RemoveAt(i);
                }
                else
                {
                    i += 1;
                }
            } while (i < this._3DPoints.Count);
        }
        #endregion

    }
}
