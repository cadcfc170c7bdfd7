// Stand-in for the host geometry library's DgnRuledSweepDetail (Bentley.GeometryNET): the defining data of a RuledSweep solid
// primitive, carried as given (the host's solid geometry is not rebuilt).
namespace Bentley.GeometryNET
{
    public class DgnRuledSweepDetail
    {
    }
}
