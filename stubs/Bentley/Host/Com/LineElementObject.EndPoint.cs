// Stand-in for the host's COM line element object: its end point (the last vertex, master units), for
// 197_PavementMarkingTool's label placement.
using Bentley.Interop.MicroStationDGN;

namespace Bentley.Host.Com
{
    internal sealed partial class LineElementObject
    {
        public Point3d EndPoint
        {
            get { Point3d[] v = GetVertices(); return v[v.Length - 1]; }
        }
    }
}
