using System;

namespace Bentley.Services.Core.Geometry
{
    /// <summary>A point in a plane; one made as the intersection of two lines is valid only where they cross.</summary>
    [Serializable]
    public class Point2D
    {
        public Point2D()
        {
            IsValid = true;
        }

        public Point2D(double x, double y)
        {
            X = x;
            Y = y;
            IsValid = true;
        }

        /// <summary>The point's plan position (X, Y).</summary>
        public Point2D(Point3D point) : this(point.X, point.Y)
        {
        }

        /// <summary>The point's coordinates on the mapped axes.</summary>
        public Point2D(Point3D point, Point3D.AxisMapping axisMapping)
        {
            switch (axisMapping)
            {
                case Point3D.AxisMapping.XZ: X = point.X; Y = point.Z; break;
                case Point3D.AxisMapping.YZ: X = point.Y; Y = point.Z; break;
                default: X = point.X; Y = point.Y; break;
            }
            IsValid = true;
        }

        /// <summary>Where the two lines cross; not valid when they are parallel or cross outside either line.</summary>
        public Point2D(Line2D line1, Line2D line2)
        {
            double d1x = line1.EndPoint.X - line1.StartPoint.X, d1y = line1.EndPoint.Y - line1.StartPoint.Y;
            double d2x = line2.EndPoint.X - line2.StartPoint.X, d2y = line2.EndPoint.Y - line2.StartPoint.Y;
            double denominator = d1x * d2y - d1y * d2x;
            if (denominator == 0)
            {
                X = Y = double.NaN;
                return;
            }
            double ex = line2.StartPoint.X - line1.StartPoint.X, ey = line2.StartPoint.Y - line1.StartPoint.Y;
            double t1 = (ex * d2y - ey * d2x) / denominator;
            double t2 = (ex * d1y - ey * d1x) / denominator;
            X = line1.StartPoint.X + t1 * d1x;
            Y = line1.StartPoint.Y + t1 * d1y;
            IsValid = t1 >= 0 && t1 <= 1 && t2 >= 0 && t2 <= 1;
        }

        public double X { get; set; }
        public double Y { get; set; }

        public bool IsValid { get; private set; }
    }
}
