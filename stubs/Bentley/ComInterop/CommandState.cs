// Stand-in for the host's COM command state under the interop's older namespace (MicroStationDGN.CommandState); the
// stand-in's command state object implements it.
namespace MicroStationDGN
{
    public interface CommandState
    {
        void StartDefaultCommand();
        Bentley.Interop.MicroStationDGN.View LastView { get; }
    }
}
