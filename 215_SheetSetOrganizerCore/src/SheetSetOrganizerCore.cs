/*
 * Registers the SheetSetOrganizerCore command, which creates a new MainMenu on each run, keeps it
 * in the static mainForm field and shows it as a modeless dialog.
 */
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.EditorInput;
using System.Windows.Forms;

namespace SheetSetOrganizerCore
{
    public static class SheetSetOrganizerCore
    {
        public static MainMenu mainForm;

        [Autodesk.AutoCAD.Runtime.CommandMethod("SheetSetOrganizerCore")]
        public static void Test()
        {
            mainForm = new MainMenu();
            Autodesk.AutoCAD.ApplicationServices.Application.ShowModelessDialog(mainForm);

        }
    }
}
