using System;
using System.Collections.Generic;
using System.Linq;

namespace Bentley.Services.Core.Geometry
{
    /// <summary>
    /// A point located on a polyline, carrying its station, the bearing of the segment it lies on
    /// and that segment. When no position can be found, Station and Bearing are NaN and LineSegment
    /// is null.
    /// </summary>
    [Serializable]
    public class PolylinePoint : Point3D
    {
        /// <summary>
        ///     Initializes a new instance of the <see cref="PolylinePoint" /> class.
        /// </summary>
        public PolylinePoint(Polyline polyline, double station)
        {
            // Walks the segments in order, subtracting each length from the requested station
            // until the remainder falls inside a segment. For example, station 25 over segments of
            // 10, 10 and 10 lands 5 into the third segment, at fraction 0.5.
            var segments = polyline.GetSegments();
            var traveled = station;

            foreach (var segment in segments)
            {
                // Strictly greater, so a station exactly at a vertex resolves to the end of the
                // earlier segment rather than the start of the next one.
                if (traveled > segment.Length)
                {
                    traveled -= segment.Length;
                }
                else
                {
                    // A zero-length segment would divide by zero. The search stops here, leaving
                    // the NaN result, rather than moving on to later segments.
                    if (segment.Length == 0)
                    {
                        break;
                    }
                    var fraction = traveled/segment.Length;
                    var derivedPoint = new Point3D(segment, fraction);

                    X = derivedPoint.X;
                    Y = derivedPoint.Y;
                    Z = derivedPoint.Z;
                    Station = station;
                    Bearing = segment.Bearing;
                    LineSegment = segment;

                    return;
                }
            }

            // Reached for a negative-free overshoot past the total length, an empty polyline or a
            // zero-length segment hit first. X, Y and Z keep their default values.
            Station = double.NaN;
            Bearing = double.NaN;
            LineSegment = null;
        }

        /// <summary>
        ///     Initializes a new instance at the first intersection
        ///     of the given line with the polyline.
        /// </summary>
        /// <param name="polyline">Polyline under consideration</param>
        /// <param name="line2D">line to be tested for intersection.</param>
        public PolylinePoint(Polyline polyline, Line2D line2D)
        {
            // Keyed by intersection point. If two segments report an equal point, for example
            // where the line passes exactly through a shared vertex, the earlier segment is kept.
            var segments = polyline.GetSegments();

            var lineDictionary = new Dictionary<Point2D, PolylineSegment>();

            foreach (var segment in segments)
            {
                // construct a line from the polyline to test for intersections.
                var segment2D = new Line2D(segment);

                // calculates if the line has intersections.
                var intersectionPoint = new Point2D(line2D, segment2D);

                if (intersectionPoint.IsValid && !lineDictionary.ContainsKey(intersectionPoint))
                {
                    lineDictionary.Add(intersectionPoint, segment);
                }
            }

            if (lineDictionary.Count == 0)
            {
                Station = double.NaN;
                Bearing = double.NaN;
                LineSegment = null;
            }
            else
            {
                // "First" means nearest the start of the crossing line, measured by its own
                // parameter T, not first along the polyline.
                var lowestT = lineDictionary.Keys.Min(key => line2D.T(key));
                var first = lineDictionary.First(pair => line2D.T(pair.Key).Equals(lowestT));
                // T on the segment's own 2D line is reused as the 3D interpolation fraction, so Z
                // comes from the segment's slope in plan.
                var lineT = new Line2D(first.Value).T(first.Key);
                var derivedPoint = new Point3D(first.Value, lineT);

                X = derivedPoint.X;
                Y = derivedPoint.Y;
                Z = derivedPoint.Z;
                LineSegment = first.Value;
                Station = LineSegment.StartStation + lineT*LineSegment.Length;
                Bearing = LineSegment.Bearing;
            }
        }

        /// <summary>
        /// Finds the nearest approach of the point to the polyline: perpendicular feet on segments
        /// whose span covers the point, plus vertices in the gaps outside every span.
        /// </summary>
        public PolylinePoint(Polyline polyline, Point3D point3D)
        {
            var segments = polyline.GetSegments();
            var lineSegmentList = new List<Line3D>();

            var lineDictionary = new Dictionary<Line3D, PolylineSegment>();

            // Set when the point lies beyond the end of a segment. If the next segment then has
            // the point before its start, the point sits in the outside wedge of a vertex, so that
            // vertex is taken as a candidate.
            var dirtyBit = false;

            foreach (var segment in segments)
            {
                var fraction = segment.T(point3D);

                // Fraction 0..1 means the perpendicular foot falls within this segment.
                if (fraction >= 0 && fraction <= 1)
                {
                    var normal = new Line3D(point3D, segment);

                    lineSegmentList.Add(normal);
                    lineDictionary.Add(normal, segment);
                    dirtyBit = false;
                }
                else if (fraction > 1)
                {
                    dirtyBit = true;
                }
                else if (fraction < 0)
                {
                    if (dirtyBit)
                    {
                        // The candidate runs to the start vertex of the current segment, which is
                        // also the end of the segment that was overshot.
                        var normal = new Line3D(point3D, segment.StartPoint);
                        lineSegmentList.Add(normal);
                        lineDictionary.Add(normal, segment);
                    }
                    dirtyBit = false;
                }
            }

            if (lineSegmentList.Count == 0)
            {
                Station = double.NaN;
                Bearing = double.NaN;
                LineSegment = null;
            }
            else
            {
                var shortestLength = lineSegmentList.Min(normal => normal.Length);
                // Ties keep the earliest candidate in segment order.
                var singleNormal = lineSegmentList.First(normal => normal.Length.Equals(shortestLength));
                // EndPoint of each candidate line is the point on the polyline, either the
                // perpendicular foot or a vertex.
                X = singleNormal.EndPoint.X;
                Y = singleNormal.EndPoint.Y;
                Z = singleNormal.EndPoint.Z;
                LineSegment = lineDictionary[singleNormal];
                var lineT = LineSegment.T(singleNormal.EndPoint);
                Station = LineSegment.StartStation + lineT*LineSegment.Length;
                Bearing = LineSegment.Bearing;
            }
        }

        /// <summary>
        ///     Gets or sets the bearing.
        /// </summary>
        /// <value>The bearing.</value>
        public double Bearing { get; set; }

        /// <summary>
        ///     Gets or sets the line segment.
        /// </summary>
        /// <value>The line segment.</value>
        public PolylineSegment LineSegment { get; set; }

        /// <summary>
        ///     Gets or sets the station.
        /// </summary>
        /// <value>The station.</value>
        public double Station { get; set; }
    }
}
