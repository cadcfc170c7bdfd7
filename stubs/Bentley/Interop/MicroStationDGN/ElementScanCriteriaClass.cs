// Stand-in for the host's COM scan criteria class (Bentley.Interop.MicroStationDGN.ElementScanCriteriaClass), the
// creatable form of ElementScanCriteria.
namespace Bentley.Interop.MicroStationDGN
{
    public class ElementScanCriteriaClass : ElementScanCriteria
    {
    }
}
