/*
 * Carries a selected database object together with a message and a removal flag.
 */
using Autodesk.AutoCAD.DatabaseServices;

namespace PavementMarkingToolsCore
{
    public class SelectedEntity
    {
        public string Message { get; set; }
        public DBObject SelectedObject { get; set; }
        public bool Remove { get; set; }
    }
}
