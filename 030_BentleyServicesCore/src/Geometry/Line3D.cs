using System;

namespace Bentley.Services.Core.Geometry
{
    /// <summary>A straight line from a start point to an end point in space.</summary>
    [Serializable]
    public class Line3D
    {
        public Line3D(Point3D startPoint, Point3D endPoint)
        {
            StartPoint = new Point3D(startPoint);
            EndPoint = new Point3D(endPoint);
        }

        /// <summary>The normal from the point to the line: from the point to its foot on the line.</summary>
        public Line3D(Point3D point, Line3D line) : this(point, new Point3D(line, line.T(point)))
        {
        }

        public Point3D StartPoint { get; }
        public Point3D EndPoint { get; }

        public double Length
        {
            get { return StartPoint.DistanceTo(EndPoint); }
        }

        /// <summary>Plan bearing of the line in radians, clockwise from north (the +Y axis), in [0, 2π).</summary>
        public double Bearing
        {
            get
            {
                double bearing = Math.Atan2(EndPoint.X - StartPoint.X, EndPoint.Y - StartPoint.Y);
                return bearing < 0 ? bearing + 2 * Math.PI : bearing;
            }
        }

        /// <summary>The fraction along the line (0 the start, 1 the end) of the point's foot on it.</summary>
        public double T(Point3D point)
        {
            double dx = EndPoint.X - StartPoint.X, dy = EndPoint.Y - StartPoint.Y, dz = EndPoint.Z - StartPoint.Z;
            double length2 = dx * dx + dy * dy + dz * dz;
            if (length2 == 0)
                return 0;
            return ((point.X - StartPoint.X) * dx + (point.Y - StartPoint.Y) * dy + (point.Z - StartPoint.Z) * dz) / length2;
        }
    }
}
