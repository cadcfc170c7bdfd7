// Stand-in for Autodesk.AutoCAD.DatabaseServices.Database (continued): the annotation-scale contexts and Purge, which
// leaves in the collection only the ids of objects nothing in the drawing refers to. Referred to: the current
// annotation scale (CANNOSCALE, "1:1" when unset); layer 0 and the current layer; the ByLayer, ByBlock and Continuous
// linetypes; the Standard text style; the model and paper space blocks; a layer or linetype an entity names; and any
// object another live object's ObjectId property points at.
using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;

namespace Autodesk.AutoCAD.DatabaseServices
{
    public partial class Database
    {
        public ObjectContextManager ObjectContextManager => new ObjectContextManager(this);

        public void Purge(ObjectIdCollection ids)
        {
            var live = objects.Values.Where(o => !o.erased).ToList();
            var pointedAt = new HashSet<DBObject>();
            foreach (var o in live)
                foreach (var p in o.GetType().GetProperties(BindingFlags.Public | BindingFlags.Instance))
                {
                    if (p.PropertyType != typeof(ObjectId) || p.GetIndexParameters().Length > 0 || p.Name == "ObjectId" || p.Name == "Id"
                        || p.Name == "OwnerId" || p.Name == "BlockId" || p.Name == "ExtensionDictionary") continue;
                    ObjectId id;
                    try { id = (ObjectId)p.GetValue(o); } catch { continue; }
                    if (!id.IsNull && id.Target != o) pointedAt.Add(id.Target);
                }
            var entities = live.OfType<Entity>().ToList();
            foreach (var id in ids.Cast<ObjectId>().ToList())
                if (id.Target == null || IsReferenced(id.Target, pointedAt, entities)) ids.Remove(id);
        }

        private bool IsReferenced(DBObject o, HashSet<DBObject> pointedAt, List<Entity> entities)
        {
            if (pointedAt.Contains(o)) return true;
            bool Is(string a, string b) => string.Equals(a, b, StringComparison.OrdinalIgnoreCase);
            switch (o)
            {
                case AutodeskHost.ScaleRecord s: return Is(s.Name, GetHeaderValue("CANNOSCALE") ?? "1:1");
                case LayerTableRecord l: return Is(l.Name, "0") || Clayer.Target == l || entities.Any(e => Is(e.Layer, l.Name));
                case LinetypeTableRecord t: return Is(t.Name, "ByLayer") || Is(t.Name, "ByBlock") || Is(t.Name, "Continuous") || entities.Any(e => Is(e.Linetype, t.Name));
                case TextStyleTableRecord ts: return Is(ts.Name, "Standard");
                case BlockTableRecord b: return b.Name.StartsWith("*Model_Space", StringComparison.OrdinalIgnoreCase) || b.Name.StartsWith("*Paper_Space", StringComparison.OrdinalIgnoreCase);
            }
            return false;
        }
    }
}
