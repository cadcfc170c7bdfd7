// Stand-in for Autodesk.AutoCAD.DatabaseServices.DBObjectCollection: a list of database objects (for example the
// pieces of an exploded block reference, which belong to no database until appended).
using System.Collections;
using System.Collections.Generic;

namespace Autodesk.AutoCAD.DatabaseServices
{
    public class DBObjectCollection : IEnumerable<DBObject>, IEnumerable, System.IDisposable
    {
        private readonly List<DBObject> items = new List<DBObject>();

        public int Count => items.Count;
        public DBObject this[int index] => items[index];
        public int Add(DBObject value) { items.Add(value); return items.Count - 1; }
        public void Remove(DBObject value) => items.Remove(value);
        public bool Contains(DBObject value) => items.Contains(value);
        public void Clear() => items.Clear();
        public IEnumerator<DBObject> GetEnumerator() => items.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
        public void Dispose() { }
    }
}
