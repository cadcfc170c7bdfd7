// Stand-in for Autodesk.AutoCAD.DatabaseServices.LayoutManager: the current layout of the working drawing, kept
// in its CTAB header value ("Model" when unset). Making a layout current that the drawing lacks throws.
using AutodeskHost;

namespace Autodesk.AutoCAD.DatabaseServices
{
    public class LayoutManager
    {
        private LayoutManager() { }

        public static LayoutManager Current { get; } = new LayoutManager();

        public string CurrentLayout
        {
            get => HostApplicationServices.WorkingDatabase?.GetHeaderValue("CTAB") ?? "Model";
            set
            {
                var db = HostApplicationServices.WorkingDatabase;
                var id = LayoutDictionary.Find(db, value);
                if (id.IsNull) throw new Runtime.Exception(Runtime.ErrorStatus.InvalidInput, "eInvalidInput: " + value);
                db.SetHeaderValue("CTAB", ((Layout)id.Target).LayoutName);
            }
        }

        public int LayoutCount => LayoutDictionary.Layouts(HostApplicationServices.WorkingDatabase)?.Count ?? 0;
    }
}
