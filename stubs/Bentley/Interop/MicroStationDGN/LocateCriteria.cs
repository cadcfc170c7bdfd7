// Stand-in for the host's COM locate criteria (Bentley.Interop.MicroStationDGN.LocateCriteria): the element types a
// locate command finds (all until ExcludeAllTypes, then those included).
namespace Bentley.Interop.MicroStationDGN
{
    public interface LocateCriteria
    {
        void ExcludeAllTypes();
        void IncludeType(MsdElementType Type);
    }
}
