/*
 * Key-in entry points. CmdLoadMain passes the command to the single add-in instance, which runs
 * LoadMain.
 */
using Bentley.MstnPlatformNET.InteropServices;

namespace BraviLia
{
    public class Keyin
    {
        public static void CmdLoadMain(string unparsed)
        {
            var sApp = SignsApp.Instance();
            sApp.LoadMain();
        }

        public static void CmdUpdateStation(string unparsed)
        {
        }
    }
}
