/*
 * Maps key-in commands to the add-in. One key-in loads the main window through Program. Another
 * starts a MicroStation locate command with LocateLabelStripeCOM, and that command uses
 * Program.microstation, which LoadMain sets.
 */
using Common;
using Bentley.MstnPlatformNET;
using Bentley.Interop.MicroStationDGN;
using Bentley.DgnPlatformNET;
using Bentley.DgnPlatformNET.Elements;
using System.Windows.Forms;

namespace PavementMarkingTool
{
    public class Keyin
    {
        public static void CmdLoadMain(string unparsed)
        {
            Program.Instance().LoadMain();
        }

        public static void CmdUpdateStation(string unparsed)
        {
        }

        public static void CmdPlaceLabelStripe(string unparsed)
        {
            Program.microstation.CommandState.StartLocate(new LocateLabelStripeCOM());
        }
    }
}
