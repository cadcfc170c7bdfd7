// Stand-in for the host's COM transient element container (Bentley.Interop.MicroStationDGN.TransientElementContainer):
// elements drawn for display only, never added to a model; Reset takes them off the screen.
namespace Bentley.Interop.MicroStationDGN
{
    public interface TransientElementContainer
    {
        void Reset();
    }
}
