// Stand-in for Autodesk.AutoCAD.DatabaseServices.SymbolTable: a table of named records (names compare without
// case), enumerated as object ids.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using Autodesk.AutoCAD.Runtime;

namespace Autodesk.AutoCAD.DatabaseServices
{
    /// <summary>
    /// Records are found by a case-insensitive scan of owned objects, and Add checks the name,
    /// duplicates and databases before attaching. IncludingErased returns this table itself, where
    /// AutoCAD's also lists erased records.
    /// </summary>
    public abstract class SymbolTable : DBObject, IEnumerable<ObjectId>, IEnumerable
    {
        private SymbolTableRecord Find(string name) =>
            Owned.OfType<SymbolTableRecord>().FirstOrDefault(r => string.Equals(r.Name, name, StringComparison.OrdinalIgnoreCase));

        public bool Has(string name) => Find(name) != null;
        public bool Has(ObjectId id) => id.Target != null && !id.Target.erased && id.Target.owner == this;

        public ObjectId this[string name]
        {
            get
            {
                var r = Find(name);
                if (r == null) throw new Runtime.Exception(ErrorStatus.KeyNotFound, "eKeyNotFound: " + name);
                return r.ObjectId;
            }
        }

        public ObjectId Add(SymbolTableRecord record)
        {
            if (string.IsNullOrEmpty(record.Name)) throw new Runtime.Exception(ErrorStatus.InvalidInput, "eInvalidInput: empty name");
            if (Has(record.Name)) throw new Runtime.Exception(ErrorStatus.DuplicateRecordName, "eDuplicateRecordName: " + record.Name);
            if (record.Database != null) throw new Runtime.Exception(ErrorStatus.AlreadyInDb);
            if (database == null) throw new Runtime.Exception(ErrorStatus.NotInDatabase);
            RecordChange();
            return database.AddObject(record, this, null);
        }

        /// <summary>Erased records are left out, as the host does by default.</summary>
        public SymbolTableEnumerator GetEnumerator() => new SymbolTableEnumerator(Owned.Select(o => o.ObjectId).ToList().GetEnumerator());
        IEnumerator<ObjectId> IEnumerable<ObjectId>.GetEnumerator() => GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();

        public SymbolTable IncludingErased => this;
    }
}
