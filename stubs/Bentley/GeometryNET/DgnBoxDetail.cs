// Stand-in for the host geometry library's DgnBoxDetail (Bentley.GeometryNET): the defining data of a Box solid
// primitive, carried as given (the host's solid geometry is not rebuilt).
namespace Bentley.GeometryNET
{
    public class DgnBoxDetail
    {
    }
}
