/*
 * Registers an AutoCAD command that launches the Reference Manager executable.
 */
using Autodesk.AutoCAD.Runtime;

namespace ReferenceManagerLauncher
{
    public class ReferenceManagerLauncherC3D
    {
        [CommandMethod("LaunchReferenceManager")]
        public void LaunchReferenceManager()
        {
            // Starts it as a separate process from a fixed install path, without waiting for it to
            // exit.
            System.Diagnostics.Process.Start(@"C:\Program Files\Autodesk\AutoCAD 2024\AdRefMan.exe");
        }
    }
}
