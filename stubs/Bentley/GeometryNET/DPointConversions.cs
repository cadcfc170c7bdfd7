// Stand-in for the host geometry library's conversions between its 2D and 3D points that the civil geometry model (009)
// makes (Bentley.GeometryNET.DPoint3d from a DPoint2d at zero elevation, DPoint2d from a DPoint3d's X and Y) and the
// plan vector from one point to another, a point moved along a scaled vector.
namespace Bentley.GeometryNET
{
    public partial struct DPoint3d
    {
        public DPoint3d(DPoint2d point) : this(point.X, point.Y, 0) { }

        /// <summary>The point moved along the vector by the scale (point + scale · vector).</summary>
        public static DPoint3d Add(DPoint3d point, DVector3d vector, double scale)
        {
            return new DPoint3d(point.X + scale * vector.X, point.Y + scale * vector.Y, point.Z + scale * vector.Z);
        }
    }

    public partial struct DPoint2d
    {
        public DPoint2d(DPoint3d point) : this(point.X, point.Y) { }
    }

    public partial struct DVector2d
    {
        /// <summary>The plan vector from the start point to the end point.</summary>
        public DVector2d(DPoint3d start, DPoint3d end) : this(end.X - start.X, end.Y - start.Y) { }
    }
}
