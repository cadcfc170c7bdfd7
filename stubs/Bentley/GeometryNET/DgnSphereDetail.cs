// Stand-in for the host geometry library's DgnSphereDetail (Bentley.GeometryNET): the defining data of a Sphere solid
// primitive, carried as given (the host's solid geometry is not rebuilt).
namespace Bentley.GeometryNET
{
    public class DgnSphereDetail
    {
    }
}
