// Stand-in for CdRtIAssyUtils.IntellassemblyUtilities: the baseline records an assembly tool reads from an entity.
// AddToBaselineRecords keeps a pay item's data as an Xrecord (named after the pay item) in the entity's extension
// dictionary, under the dictionary "IntellAssemblyBaselineRecords": name/value pairs, then the record's place
// (region, station index, offset) and the name pattern it is matched with.
using System.Collections.Generic;
using Autodesk.AutoCAD.DatabaseServices;

namespace CdRtIAssyUtils
{
    public static class IntellassemblyUtilities
    {
        public const string DictionaryName = "IntellAssemblyBaselineRecords";

        public static bool AddToBaselineRecords(ObjectId entityId, string payItem, Dictionary<string, string> data, int region, int index,
                                                double offset, string matchField, string matchPattern)
        {
            if (entityId.IsNull || string.IsNullOrWhiteSpace(payItem) || data == null) return false;
            var db = entityId.Database;
            using (var tr = db.TransactionManager.StartTransaction())
            {
                var obj = tr.GetObject(entityId, OpenMode.ForWrite);
                if (obj.ExtensionDictionary.IsNull) obj.CreateExtensionDictionary();
                var ext = (DBDictionary)tr.GetObject(obj.ExtensionDictionary, OpenMode.ForWrite);
                DBDictionary records;
                if (ext.Contains(DictionaryName)) records = (DBDictionary)tr.GetObject(ext.GetAt(DictionaryName), OpenMode.ForWrite);
                else { records = new DBDictionary(); ext.SetAt(DictionaryName, records); tr.AddNewlyCreatedDBObject(records, true); }

                var rb = new ResultBuffer();
                foreach (var kv in data)
                {
                    rb.Add(new TypedValue((int)DxfCode.Text, kv.Key));
                    rb.Add(new TypedValue((int)DxfCode.Text, kv.Value ?? ""));
                }
                rb.Add(new TypedValue((int)DxfCode.Int32, region));
                rb.Add(new TypedValue((int)DxfCode.Int32, index));
                rb.Add(new TypedValue((int)DxfCode.Real, offset));
                rb.Add(new TypedValue((int)DxfCode.Text, matchField ?? ""));
                rb.Add(new TypedValue((int)DxfCode.Text, matchPattern ?? ""));

                Xrecord xr;
                if (records.Contains(payItem)) xr = (Xrecord)tr.GetObject(records.GetAt(payItem), OpenMode.ForWrite);
                else { xr = new Xrecord(); records.SetAt(payItem, xr); tr.AddNewlyCreatedDBObject(xr, true); }
                xr.Data = rb;
                tr.Commit();
            }
            return true;
        }
    }
}
