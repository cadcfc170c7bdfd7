// Stand-in for Autodesk.AutoCAD.DatabaseServices.DBDictionary: objects filed under names (compared without case);
// the named-objects dictionary and extension dictionaries are of this kind.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using Autodesk.AutoCAD.Runtime;

namespace Autodesk.AutoCAD.DatabaseServices
{
    public class DBDictionary : DBObject, IEnumerable<DBDictionaryEntry>, IEnumerable
    {
        private DBObject Find(string key) =>
            Owned.FirstOrDefault(o => string.Equals(o.ownerKey, key, StringComparison.OrdinalIgnoreCase));

        public int Count => Owned.Count();

        public bool Contains(string key) => Find(key) != null;
        public bool Contains(ObjectId id) => id.Target != null && !id.Target.erased && id.Target.owner == this;

        public ObjectId GetAt(string key)
        {
            var o = Find(key);
            if (o == null) throw new Runtime.Exception(ErrorStatus.KeyNotFound, "eKeyNotFound: " + key);
            return o.ObjectId;
        }

        public ObjectId this[string key] => GetAt(key);

        public ObjectId SetAt(string key, DBObject value)
        {
            if (database == null) throw new Runtime.Exception(ErrorStatus.NotInDatabase);
            RecordChange();
            var old = Find(key);
            if (old != null && old != value) { old.RecordChange(); old.erased = true; }
            if (value.Database == null) return database.AddObject(value, this, key);
            value.RecordChange();
            value.owner?.owned.Remove(value);
            value.owner = this; value.ownerKey = key;
            owned.Add(value);
            return value.ObjectId;
        }

        /// <summary>
        /// This stub also marks the removed object erased, whereas AutoCAD's DBDictionary.Remove
        /// only takes the entry out of the dictionary and leaves the object unerased.
        /// </summary>
        public void Remove(string key)
        {
            var o = Find(key);
            if (o == null) throw new Runtime.Exception(ErrorStatus.KeyNotFound, "eKeyNotFound: " + key);
            RecordChange();
            owned.Remove(o);
            o.RecordChange();
            o.erased = true;
        }

        public void Remove(ObjectId id)
        {
            if (!Contains(id)) throw new Runtime.Exception(ErrorStatus.KeyNotFound);
            Remove(id.Target.ownerKey);
        }

        public string NameAt(ObjectId id) => Contains(id) ? id.Target.ownerKey : null;

        public IEnumerator<DBDictionaryEntry> GetEnumerator() =>
            Owned.Select(o => new DBDictionaryEntry(o.ownerKey, o.ObjectId)).ToList().GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
    }
}
