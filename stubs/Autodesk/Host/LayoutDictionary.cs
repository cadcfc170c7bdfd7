// Plumbing of the Autodesk host stand-in (no host API): the drawing's layouts, kept as Layout objects in the
// named-objects dictionary under ACAD_LAYOUT, one for each model or paper space block record.
using System;
using System.Linq;
using Autodesk.AutoCAD.DatabaseServices;

namespace AutodeskHost
{
    public static class LayoutDictionary
    {
        public const string Key = "ACAD_LAYOUT";

        /// <summary>The ACAD_LAYOUT dictionary, made when missing (null for a database without named objects).</summary>
        public static DBDictionary Layouts(Database db)
        {
            var nod = db?.NamedObjectsDictionaryId.Target as DBDictionary;
            if (nod == null) return null;
            if (!nod.Contains(Key)) nod.SetAt(Key, new DBDictionary());
            var dict = (DBDictionary)nod.GetAt(Key).Target;
            foreach (var btr in BlockRecords(db).Where(b => b.IsLayout))
                if (!dict.Cast<DBDictionaryEntry>().Any(e => ((Layout)e.Value.Target).BlockTableRecordId == btr.ObjectId))
                {
                    string name = NameFor(db, btr);
                    dict.SetAt(name, new Layout { LayoutName = name, BlockTableRecordId = btr.ObjectId, ModelType = name == "Model" });
                }
            return dict;
        }

        private static System.Collections.Generic.IEnumerable<BlockTableRecord> BlockRecords(Database db) =>
            ((BlockTable)db.BlockTableId.Target).Cast<ObjectId>().Select(id => id.Target).OfType<BlockTableRecord>();

        private static string NameFor(Database db, BlockTableRecord btr)
        {
            if (SymbolUtilityServices.IsBlockModelSpaceName(btr.Name)) return "Model";
            var papers = BlockRecords(db).Where(b => b.IsLayout && !SymbolUtilityServices.IsBlockModelSpaceName(b.Name))
                                         .Select(b => b.Name).OrderBy(n => n, StringComparer.OrdinalIgnoreCase).ToList();
            return "Layout" + (papers.IndexOf(btr.Name) + 1);
        }

        public static ObjectId LayoutOf(BlockTableRecord btr)
        {
            if (!btr.IsLayout || btr.Database == null) return ObjectId.Null;
            var dict = Layouts(btr.Database);
            if (dict == null) return ObjectId.Null;
            foreach (DBDictionaryEntry e in dict)
                if (((Layout)e.Value.Target).BlockTableRecordId == btr.ObjectId) return e.Value;
            return ObjectId.Null;
        }

        /// <summary>The layout of that name (case ignored), or a null id.</summary>
        public static ObjectId Find(Database db, string name)
        {
            var dict = Layouts(db);
            if (dict == null) return ObjectId.Null;
            foreach (DBDictionaryEntry e in dict)
                if (string.Equals(((Layout)e.Value.Target).LayoutName, name, StringComparison.OrdinalIgnoreCase)) return e.Value;
            return ObjectId.Null;
        }
    }
}
