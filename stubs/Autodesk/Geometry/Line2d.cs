// Stand-in for Autodesk.AutoCAD.Geometry.Line2d: an unbounded 2D line through two points.
namespace Autodesk.AutoCAD.Geometry
{
    public class Line2d
    {
        public Line2d(Point2d point1, Point2d point2) { PointOnLine = point1; Direction = point2 - point1; }

        public Point2d PointOnLine { get; }
        public Vector2d Direction { get; }

        /// <summary>The crossing of the two lines (one point), or null when they are parallel.</summary>
        public Point2d[] IntersectWith(Line2d other)
        {
            var d1 = Direction; var d2 = other.Direction;
            double den = d1.X * d2.Y - d1.Y * d2.X;
            if (System.Math.Abs(den) < 1e-12) return null;
            var w = other.PointOnLine - PointOnLine;
            double t = (w.X * d2.Y - w.Y * d2.X) / den;
            return new[] { PointOnLine + d1 * t };
        }
    }
}
