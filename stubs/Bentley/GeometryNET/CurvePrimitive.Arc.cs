// Stand-in for the host geometry library's arc of a curve primitive (Bentley.GeometryNET.CurvePrimitive.TryGetArc), for
// 197_PavementMarkingTool's end caps: the ellipse of an arc primitive; false for a line string.
namespace Bentley.GeometryNET
{
    public partial class CurvePrimitive
    {
        public bool TryGetArc(out DEllipse3d ellipse)
        {
            ellipse = arc.GetValueOrDefault();
            return arc.HasValue;
        }
    }
}
