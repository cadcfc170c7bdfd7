// Stand-in for Autodesk.AutoCAD.DatabaseServices.DBDictionaryEntry: one key and object id of a dictionary.
namespace Autodesk.AutoCAD.DatabaseServices
{
    public struct DBDictionaryEntry
    {
        public DBDictionaryEntry(string key, ObjectId value) { Key = key; Value = value; }
        public string Key { get; }
        public ObjectId Value { get; }
        public ObjectId m_value => Value;

        public static implicit operator System.Collections.DictionaryEntry(DBDictionaryEntry e) => new System.Collections.DictionaryEntry(e.Key, e.Value);
    }
}
