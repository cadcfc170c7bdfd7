using System;

namespace Bentley.Services.Core.Geometry
{
    /// <summary>A straight line from a start point to an end point in a plane.</summary>
    [Serializable]
    public class Line2D
    {
        public Line2D(Point2D startPoint, Point2D endPoint)
        {
            StartPoint = startPoint;
            EndPoint = endPoint;
        }

        /// <summary>The plan line of a line in space.</summary>
        public Line2D(Line3D line) : this(new Point2D(line.StartPoint), new Point2D(line.EndPoint))
        {
        }

        public Point2D StartPoint { get; }
        public Point2D EndPoint { get; }

        public double Length
        {
            get
            {
                double dx = EndPoint.X - StartPoint.X, dy = EndPoint.Y - StartPoint.Y;
                return Math.Sqrt(dx * dx + dy * dy);
            }
        }

        /// <summary>The fraction along the line (0 the start, 1 the end) of the point's foot on it.</summary>
        public double T(Point2D point)
        {
            double dx = EndPoint.X - StartPoint.X, dy = EndPoint.Y - StartPoint.Y;
            double length2 = dx * dx + dy * dy;
            if (length2 == 0)
                return 0;
            return ((point.X - StartPoint.X) * dx + (point.Y - StartPoint.Y) * dy) / length2;
        }
    }
}
