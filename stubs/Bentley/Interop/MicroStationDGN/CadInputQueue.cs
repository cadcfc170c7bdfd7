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

        /// <summary>A data point (master units) to the active command, as the key-in "point absolute".</summary>
        public void SendDataPoint(Point3d Point, int View = 1)
        {
            HostRuntime.Keyin(string.Format(System.Globalization.CultureInfo.InvariantCulture, "point absolute {0:R},{1:R},{2:R}", Point.X, Point.Y, Point.Z));
        }

        public void SendReset()
        {
            HostRuntime.Keyin("reset");
        }
    }
}
