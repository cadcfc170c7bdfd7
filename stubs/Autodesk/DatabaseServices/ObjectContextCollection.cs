// Stand-in for Autodesk.AutoCAD.DatabaseServices.ObjectContextCollection: the drawing's annotation scales (records
// of its scale list dictionary ACAD_SCALELIST, names compared without case), each handed out as an AnnotationScale.
// CurrentContext is the scale named by the drawing's CANNOSCALE header value ("1:1" when unset).
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using AutodeskHost;

namespace Autodesk.AutoCAD.DatabaseServices
{
    public sealed class ObjectContextCollection : IEnumerable<ObjectContext>
    {
        private readonly Database database;
        internal ObjectContextCollection(Database database, string name) { this.database = database; Name = name; }

        public string Name { get; }

        private DBDictionary ScaleList(bool create)
        {
            var nod = (DBDictionary)database.NamedObjectsDictionaryId.Target;
            if (nod.Contains("ACAD_SCALELIST")) return (DBDictionary)nod.GetAt("ACAD_SCALELIST").Target;
            if (!create) return null;
            var list = new DBDictionary();
            nod.SetAt("ACAD_SCALELIST", list);
            return list;
        }

        private IEnumerable<ScaleRecord> Records() =>
            ScaleList(false)?.Owned.OfType<ScaleRecord>() ?? Enumerable.Empty<ScaleRecord>();

        private AnnotationScale ToContext(ScaleRecord r) => new AnnotationScale
        {
            Name = r.Name, PaperUnits = r.PaperUnits, DrawingUnits = r.DrawingUnits,
            UniqueIdentifier = ObjectIdNumbers.NumberOf(r), CollectionName = Name,
        };

        public bool HasContext(string name) => Records().Any(r => string.Equals(r.Name, name, StringComparison.OrdinalIgnoreCase));

        public ObjectContext GetContext(string name)
        {
            var r = Records().FirstOrDefault(x => string.Equals(x.Name, name, StringComparison.OrdinalIgnoreCase));
            return r == null ? null : ToContext(r);
        }

        public void AddContext(ObjectContext context)
        {
            var scale = context as AnnotationScale ?? throw new Runtime.Exception(Runtime.ErrorStatus.InvalidInput);
            if (HasContext(scale.Name)) throw new Runtime.Exception(Runtime.ErrorStatus.DuplicateKey, "eDuplicateKey: " + scale.Name);
            var list = ScaleList(true);
            var record = new ScaleRecord { Name = scale.Name, PaperUnits = scale.PaperUnits, DrawingUnits = scale.DrawingUnits };
            list.SetAt("A" + database.nextHandle, record);
            scale.UniqueIdentifier = ObjectIdNumbers.NumberOf(record);
            scale.CollectionName = Name;
        }

        public void RemoveContext(string name)
        {
            var r = Records().FirstOrDefault(x => string.Equals(x.Name, name, StringComparison.OrdinalIgnoreCase));
            if (r == null) throw new Runtime.Exception(Runtime.ErrorStatus.KeyNotFound, "eKeyNotFound: " + name);
            r.Erase();
        }

        public ObjectContext CurrentContext => GetContext(database.GetHeaderValue("CANNOSCALE") ?? "1:1");

        public IEnumerator<ObjectContext> GetEnumerator() => Records().Select(ToContext).Cast<ObjectContext>().ToList().GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
    }
}
