// Stand-in for Autodesk.Aec.PropertyData.DatabaseServices.DictionaryPropertySetDefinitions: the drawing's
// property-set definitions by name, kept in the named-objects dictionary under "AEC_PROPERTY_SET_DEFS".
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Runtime;

namespace Autodesk.Aec.PropertyData.DatabaseServices
{
    public class DictionaryPropertySetDefinitions
    {
        internal const string Key = "AEC_PROPERTY_SET_DEFS";
        private readonly Database db;

        public DictionaryPropertySetDefinitions(Database database) { db = database; }

        private DBDictionary Dictionary(bool create)
        {
            var named = (DBDictionary)db.NamedObjectsDictionaryId.GetObject(OpenMode.ForRead);
            if (named.Contains(Key)) return (DBDictionary)named.GetAt(Key).GetObject(OpenMode.ForRead);
            if (!create) return null;
            var dict = new DBDictionary();
            named.SetAt(Key, dict);
            return dict;
        }

        public bool Has(string name) => Dictionary(false)?.Contains(name) ?? false;

        /// <summary>The definition of that name; the host's eKeyNotFound when the drawing has none.</summary>
        public ObjectId GetAt(string name)
        {
            var dict = Dictionary(false);
            if (dict == null) throw new Exception(ErrorStatus.KeyNotFound, "eKeyNotFound: " + name);
            return dict.GetAt(name);
        }

        public void AddNewRecord(string name, PropertySetDefinition definition) => Dictionary(true).SetAt(name, definition);
    }
}
