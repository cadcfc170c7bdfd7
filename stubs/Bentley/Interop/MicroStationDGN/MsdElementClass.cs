// Stand-in for the host's COM element class enumeration (Bentley.Interop.MicroStationDGN.MsdElementClass): the names
// the parts use.
namespace Bentley.Interop.MicroStationDGN
{
    public enum MsdElementClass
    {
        Primary = 0,
        Construction = 2,
        msdElementClassConstruction = 2,
    }
}
