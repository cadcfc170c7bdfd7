// Stand-in for the host's COM model interface under the interop's older namespace (MicroStationDGN.ModelReference);
// Bentley.Interop.MicroStationDGN.ModelReference implements it.
namespace MicroStationDGN
{
    public interface ModelReference
    {
        string Name { get; }
        string Description { get; }
        Element GetLastValidGraphicalElement();
        // What 222_SuperSection draws with.
        void AddElement(Element Element);
        void RemoveElement(Element Element);
        ElementCache GraphicalElementCache { get; }
        double UORsPerMasterUnit { get; }
    }
}
