// Stand-in for Autodesk.AutoCAD.DatabaseServices.DBObject: an object of a drawing database, with its handle,
// owner, extended data (XData) and extension dictionary. The stand-in keeps one instance per object; a
// transaction records an object's state when it is opened for write and puts it back if not committed.
using System;
using System.Collections.Generic;
using System.Linq;
using Autodesk.AutoCAD.Runtime;

namespace Autodesk.AutoCAD.DatabaseServices
{
    public partial class DBObject : Autodesk.AutoCAD.GraphicsInterface.Drawable, IDisposable
    {
        internal const string ExtensionDictionaryKey = "*EXTDICT";

        internal Database database;
        internal long handle;
        internal DBObject owner;
        internal string ownerKey;
        internal bool erased;
        internal readonly List<DBObject> owned = new List<DBObject>();
        internal List<TypedValue> xdata = new List<TypedValue>();

        public ObjectId ObjectId => database == null ? ObjectId.Null : new ObjectId(this);
        public override ObjectId Id => ObjectId;
        public Handle Handle => new Handle(handle);
        public Database Database => database;
        public ObjectId OwnerId => owner == null ? ObjectId.Null : owner.ObjectId;
        public bool IsErased => erased;
        public bool IsWriteEnabled => true;
        public bool IsReadEnabled => true;
        public bool IsNewObject => database == null;
        public bool IsDisposed => false;

        /// <summary>All extended data, grouped by application (each group starts with its 1001 name); null when none.</summary>
        [AutodeskHost.HostTransient]
        public ResultBuffer XData
        {
            get => xdata.Count == 0 ? null : new ResultBuffer(xdata.ToArray());
            set
            {
                // Setting replaces the data of each application named in the buffer and keeps the others.
                var incoming = Group(value == null ? new List<TypedValue>() : value.AsArray().ToList());
                var current = Group(xdata);
                foreach (var app in incoming)
                {
                    if (database != null && !database.HasRegApp(app.Key))
                        throw new Runtime.Exception(ErrorStatus.RegappIdNotFound, "eRegappIdNotFound: " + app.Key);
                    current[app.Key] = app.Value;
                }
                RecordChange();
                xdata = current.Where(g => g.Value.Count > 1).SelectMany(g => g.Value).ToList();
            }
        }

        private static Dictionary<string, List<TypedValue>> Group(List<TypedValue> values)
        {
            var groups = new Dictionary<string, List<TypedValue>>(StringComparer.OrdinalIgnoreCase);
            List<TypedValue> cur = null;
            foreach (var tv in values)
            {
                if (tv.TypeCode == (short)DxfCode.ExtendedDataRegAppName)
                {
                    string name = Convert.ToString(tv.Value);
                    cur = new List<TypedValue> { tv };
                    groups[name] = cur;
                }
                else if (cur != null) cur.Add(tv);
                else throw new Runtime.Exception(ErrorStatus.BadDxfSequence, "Extended data must start with an application name (1001).");
            }
            return groups;
        }

        public ResultBuffer GetXDataForApplication(string applicationName)
        {
            Group(xdata).TryGetValue(applicationName ?? "", out var values);
            return values == null ? null : new ResultBuffer(values.ToArray());
        }

        public ObjectId ExtensionDictionary =>
            owned.FirstOrDefault(o => !o.erased && o.ownerKey == ExtensionDictionaryKey)?.ObjectId ?? ObjectId.Null;

        public void CreateExtensionDictionary()
        {
            if (!ExtensionDictionary.IsNull) return;
            if (database == null) throw new Runtime.Exception(ErrorStatus.NotInDatabase);
            database.AddObject(new DBDictionary(), this, ExtensionDictionaryKey);
        }

        public void Erase() => Erase(true);

        public void Erase(bool erasing)
        {
            RecordChange();
            bool changed = erased != erasing;
            erased = erasing;
            if (changed) database?.RaiseObjectErased(this, erasing);
        }

        public void UpgradeOpen() => RecordChange();
        public void DowngradeOpen() { }
        public void UpgradeFromNotify() { }
        public void DowngradeToNotify(bool wasWritable) { }
        public void Close() { }
        public void Cancel() { }
        public void Dispose() { }

        /// <summary>Lets the top transaction keep this object's state before it changes.</summary>
        internal void RecordChange()
        {
            database?.TransactionManager.TopTransaction?.Record(this);
        }

        /// <summary>The objects this one owns and lists (records of a table, entities of a block, dictionary entries).</summary>
        internal IEnumerable<DBObject> Owned => owned.Where(o => !o.erased && o.ownerKey != ExtensionDictionaryKey);
    }
}
