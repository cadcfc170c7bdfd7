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

        /// <summary>A data point in a view (the stand-in has one drawing space, so the view is not used).</summary>
        public void SendDataPoint(Point3d Point, View View)
        {
            SendDataPoint(Point, View == null ? 1 : View.Index);
        }

        /// <summary>Hands a message to a loaded host application (the stand-in prints it; it has no such applications).</summary>
        public void SendMessageToApplication(string MdlApplication, string Message)
        {
            HostRuntime.Print("[" + MdlApplication + "] " + Message);
        }

        public void SendReset()
        {
            HostRuntime.Keyin("reset");
        }
    }
}
