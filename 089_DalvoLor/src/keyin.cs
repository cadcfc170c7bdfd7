/*
 * Static key-in handlers. CmdLoadMain ignores its argument text and opens the main form through
 * the running add-in instance, and CmdNotUsed does nothing.
 */
using System.Windows;
using Bentley.DgnPlatformNET;
using Bentley.DgnPlatformNET.Elements;
using Bentley.MstnPlatformNET.InteropServices;
using Bentley.Interop.MicroStationDGN;
using Bentley.GeometryNET;
using Bentley.MstnPlatformNET;
using View = Bentley.Interop.MicroStationDGN.View;

namespace DalvoLor
{
    public class Keyin
    {
        public static void CmdLoadMain(string unparsed)
        {
            Program.Instance().LoadMain();
        }

        public static void CmdNotUsed(string unparsed)
        {
        }
    }
}
