// Stand-in for the host's B-spline surface (Bentley.GeometryNET.MSBsplineSurface): a surface the host's kernel builds;
// the kernel is not rebuilt, so it only stands as the type the display interfaces hand on.
namespace Bentley.GeometryNET
{
    public class MSBsplineSurface
    {
    }
}
