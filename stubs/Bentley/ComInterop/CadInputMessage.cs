// Stand-in for the host's COM input message under the interop's older namespace (MicroStationDGN.CadInputMessage): the
// kind of an input GetInput returned and, for a data point, its point (master units).
namespace MicroStationDGN
{
    public interface CadInputMessage
    {
        MsdCadInputType InputType { get; }
        Point3d Point { get; }
        string Keyin { get; }
    }
}
