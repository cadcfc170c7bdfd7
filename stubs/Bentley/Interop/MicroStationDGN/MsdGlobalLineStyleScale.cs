// Stand-in for the host's COM enumeration Bentley.Interop.MicroStationDGN.MsdGlobalLineStyleScale (values named by the parts that use it).
namespace Bentley.Interop.MicroStationDGN
{
    public enum MsdGlobalLineStyleScale
    {
    }
}
