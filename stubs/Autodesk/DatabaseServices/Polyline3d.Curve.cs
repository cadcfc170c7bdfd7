// Stand-in for Autodesk.AutoCAD.DatabaseServices.Polyline3d (continued): as a curve, straight segments through its
// vertices in order.
using System.Collections.Generic;
using System.Linq;
using Autodesk.AutoCAD.Geometry;

namespace Autodesk.AutoCAD.DatabaseServices
{
    public partial class Polyline3d
    {
        /// <summary>
        /// The path is always built open: a closed AutoCAD Polyline3d adds a segment back to its
        /// first vertex, and this path has none.
        /// </summary>
        private VertexPath Path => new VertexPath(Owned.OfType<PolylineVertex3d>().Where(v => !v.IsErased).Select(v => v.Position).ToList(), false);

        [AutodeskHost.HostTransient] public override double StartParam => 0.0;
        [AutodeskHost.HostTransient] public override double EndParam => Path.Segments;
        public override Point3d GetPointAtParameter(double value) => Path.PointAt(value);
        protected override double NearestParameter(Point3d point, bool extend) => Path.Nearest(point);
        public override Vector3d GetFirstDerivative(double value) => Path.Derivative(value);
        public override double GetDistanceAtParameter(double value) => Path.DistanceAt(value);
        public override double GetParameterAtDistance(double dist) => Path.ParameterAt(dist);
    }
}
