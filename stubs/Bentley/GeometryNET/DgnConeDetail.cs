// Stand-in for the host geometry library's DgnConeDetail (Bentley.GeometryNET): the defining data of a Cone solid
// primitive, carried as given (the host's solid geometry is not rebuilt).
namespace Bentley.GeometryNET
{
    public class DgnConeDetail
    {
    }
}
