// Stand-in for the host's COM view under the interop's older namespace (MicroStationDGN.View): the same stand-in
// objects as Bentley.Interop.MicroStationDGN.View, whose members it carries (public, as that one is), and Fit.
namespace MicroStationDGN
{
    public interface View : Bentley.Interop.MicroStationDGN.View
    {
        void Fit(bool IncludeReferences = false);
    }
}
