using System;

namespace Bentley.Services.Core.Geometry
{
    /// <summary>A point in space.</summary>
    [Serializable]
    public class Point3D : IBoundable2D, IBoundable3D
    {
        /// <summary>Which two axes a plan (2D) point's X and Y stand for, the third being the remaining axis.</summary>
        public enum AxisMapping
        {
            XY = 0,
            XZ = 1,
            YZ = 2,
        }

        public Point3D()
        {
        }

        public Point3D(double x, double y, double z)
        {
            X = x;
            Y = y;
            Z = z;
        }

        public Point3D(Point3D point) : this(point.X, point.Y, point.Z)
        {
        }

        /// <summary>The plan point at the given elevation.</summary>
        public Point3D(Point2D point, double z) : this(point.X, point.Y, z)
        {
        }

        /// <summary>The 2D point placed on the mapped axes, the third coordinate on the remaining one.</summary>
        public Point3D(Point2D point, AxisMapping axisMapping, double thirdCoordinate)
        {
            switch (axisMapping)
            {
                case AxisMapping.XZ: X = point.X; Z = point.Y; Y = thirdCoordinate; break;
                case AxisMapping.YZ: Y = point.X; Z = point.Y; X = thirdCoordinate; break;
                default: X = point.X; Y = point.Y; Z = thirdCoordinate; break;
            }
        }

        /// <summary>The point at the fraction of the line's length from its start (0 the start, 1 the end).</summary>
        public Point3D(Line3D line, double fraction)
            : this(line.StartPoint.X + fraction * (line.EndPoint.X - line.StartPoint.X),
                line.StartPoint.Y + fraction * (line.EndPoint.Y - line.StartPoint.Y),
                line.StartPoint.Z + fraction * (line.EndPoint.Z - line.StartPoint.Z))
        {
        }

        /// <summary>A point with no coordinates (all NaN), a placeholder until a real one is known.</summary>
        public static Point3D Invalid
        {
            get { return new Point3D(double.NaN, double.NaN, double.NaN); }
        }

        /// <summary>A new point at the origin (each call gives its own point, so it can be filled in).</summary>
        public static Point3D Origin
        {
            get { return new Point3D(0, 0, 0); }
        }

        public double X { get; set; }
        public double Y { get; set; }
        public double Z { get; set; }

        // A point's bounds are the point itself.
        public double MinX { get { return X; } }
        public double MaxX { get { return X; } }
        public double MinY { get { return Y; } }
        public double MaxY { get { return Y; } }
        public double MinZ { get { return Z; } }
        public double MaxZ { get { return Z; } }

        public double DistanceTo(Point3D other)
        {
            double dx = other.X - X, dy = other.Y - Y, dz = other.Z - Z;
            return Math.Sqrt(dx * dx + dy * dy + dz * dz);
        }
    }
}
