// Stand-in for Autodesk.AutoCAD.DatabaseServices.Polyline2d (continued): as a curve, straight segments through its
// vertices in order (the stand-in keeps no curve fitting or bulges). A polyline made from points keeps them until
// vertices are appended.
using System.Collections.Generic;
using System.Linq;
using Autodesk.AutoCAD.Geometry;

namespace Autodesk.AutoCAD.DatabaseServices
{
    public partial class Polyline2d
    {
        /// <summary>
        /// The constructor's points stay in this list rather than becoming Vertex2d objects as in
        /// AutoCAD, and its type, widths and bulges are ignored, all of which AutoCAD applies.
        /// </summary>
        private readonly List<Point3d> givenPoints = new List<Point3d>();
        private bool closed;

        public Polyline2d(Poly2dType type, Point3dCollection vertices, double elevation, bool closed, double startWidth, double endWidth, DoubleCollection bulges)
        {
            foreach (Point3d p in vertices) givenPoints.Add(new Point3d(p.X, p.Y, elevation));
            this.closed = closed;
        }

        [AutodeskHost.HostTransient] public override bool Closed => closed;

        private VertexPath Path
        {
            get
            {
                var owned = Owned.OfType<Vertex2d>().Where(v => !v.IsErased).Select(v => v.Position).ToList();
                return new VertexPath(owned.Count > 0 ? owned : givenPoints, closed);
            }
        }

        [AutodeskHost.HostTransient] public override double StartParam => 0.0;
        [AutodeskHost.HostTransient] public override double EndParam => Path.Segments;
        public override Point3d GetPointAtParameter(double value) => Path.PointAt(value);
        protected override double NearestParameter(Point3d point, bool extend) => Path.Nearest(point);
        public override Vector3d GetFirstDerivative(double value) => Path.Derivative(value);
        public override double GetDistanceAtParameter(double value) => Path.DistanceAt(value);
        public override double GetParameterAtDistance(double dist) => Path.ParameterAt(dist);
    }
}
