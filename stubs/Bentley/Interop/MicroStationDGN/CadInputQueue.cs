// Stand-in for the host's COM input queue (Bentley.Interop.MicroStationDGN.CadInputQueue): a sent key-in runs through the
// stand-in host's key-in dispatch.
using Bentley.Host;

namespace Bentley.Interop.MicroStationDGN
{
    public class CadInputQueue
    {
        public void SendCommand(string Command, bool TreatLikeKeyboardInput = false)
        {
            HostRuntime.Keyin(Command);
        }

        public void SendKeyin(string Keyin)
        {
            HostRuntime.Keyin(Keyin);
        }
    }
}
