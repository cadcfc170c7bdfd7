// Stand-in for the host geometry library's DgnRotationalSweepDetail (Bentley.GeometryNET): the defining data of a RotationalSweep solid
// primitive, carried as given (the host's solid geometry is not rebuilt).
namespace Bentley.GeometryNET
{
    public class DgnRotationalSweepDetail
    {
    }
}
