// Stand-in for the host geometry library's DgnTorusPipeDetail (Bentley.GeometryNET): the defining data of a TorusPipe solid
// primitive, carried as given (the host's solid geometry is not rebuilt).
namespace Bentley.GeometryNET
{
    public class DgnTorusPipeDetail
    {
    }
}
