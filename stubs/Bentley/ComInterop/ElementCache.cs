// Stand-in for the host's COM element cache of a model under the interop's older namespace
// (MicroStationDGN.ElementCache); the stand-in's model element cache implements it.
namespace MicroStationDGN
{
    public interface ElementCache
    {
        Element GetLastValidElement();
    }
}
