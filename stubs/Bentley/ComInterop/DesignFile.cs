// Stand-in for the host's COM design-file interface under the interop's older namespace (MicroStationDGN.DesignFile);
// Bentley.Interop.MicroStationDGN.DesignFile implements it.
namespace MicroStationDGN
{
    public interface DesignFile
    {
        string Name { get; }
        ModelReferences Models { get; }
        void Close();
    }
}
