/*
 * Registers the DordaDor command, which opens the sync form as a modeless AutoCAD dialog.
 */
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.Runtime;

namespace DordaDor
{
    public class Commands
    {
        [CommandMethod("DordaDor")]
        public void Main()
        {
            Application.ShowModelessDialog(new DordaDor());
        }
    }
}
