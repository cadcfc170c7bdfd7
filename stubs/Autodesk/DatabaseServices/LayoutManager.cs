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

        /// <summary>The layout of that name (case ignored), or a null id.</summary>
        public ObjectId GetLayoutId(string name) => LayoutDictionary.Find(HostApplicationServices.WorkingDatabase, name);

        /// <summary>
        /// A new layout named newName, a copy of the layout copyName: a new paper space block record holding copies of
        /// its entities. Throws when copyName is missing or newName taken. The tab order is not kept by the stand-in.
        /// </summary>
        public void CloneLayout(string copyName, string newName, int newTabOrder)
        {
            var db = HostApplicationServices.WorkingDatabase;
            var source = GetLayoutId(copyName);
            if (source.IsNull || !GetLayoutId(newName).IsNull)
                throw new Runtime.Exception(Runtime.ErrorStatus.InvalidInput, "eInvalidInput: " + copyName + " -> " + newName);
            var blocks = (BlockTable)db.BlockTableId.Target;
            int n = 0;
            while (blocks.Has(BlockTableRecord.PaperSpace + n)) n++;
            var record = new BlockTableRecord { Name = BlockTableRecord.PaperSpace + n };
            blocks.Add(record);
            var sourceRecord = (BlockTableRecord)((Layout)source.Target).BlockTableRecordId.Target;
            foreach (ObjectId id in sourceRecord)
                if (id.Target is Entity entity && !entity.IsErased)
                    record.AppendEntity((Entity)entity.Clone());
            LayoutDictionary.Layouts(db).SetAt(newName, new Layout { LayoutName = newName, BlockTableRecordId = record.ObjectId });
        }

        /// <summary>Erases the layout of that name and its paper space block record; the current layout becomes Model when it was current.</summary>
        public void DeleteLayout(string name)
        {
            var db = HostApplicationServices.WorkingDatabase;
            var id = GetLayoutId(name);
            if (id.IsNull || ((Layout)id.Target).LayoutName == "Model")
                throw new Runtime.Exception(Runtime.ErrorStatus.InvalidInput, "eInvalidInput: " + name);
            var layout = (Layout)id.Target;
            if (string.Equals(CurrentLayout, layout.LayoutName, System.StringComparison.OrdinalIgnoreCase))
                db.SetHeaderValue("CTAB", "Model");
            layout.BlockTableRecordId.Target?.Erase();
            layout.Erase();
        }

        public int LayoutCount => LayoutDictionary.Layouts(HostApplicationServices.WorkingDatabase)?.Count ?? 0;
    }
}
