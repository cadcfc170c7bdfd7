// Stand-in for the host geometry library's DgnExtrusionDetail (Bentley.GeometryNET): the defining data of a Extrusion solid
// primitive, carried as given (the host's solid geometry is not rebuilt).
namespace Bentley.GeometryNET
{
    public class DgnExtrusionDetail
    {
    }
}
