// Stand-in for Autodesk.Civil.Runtime.ParamSurfaceCollection: the surfaces assigned to a subassembly's
// logical names, by id. Value throws for a name with no surface assigned.
using System;
using System.Collections.Generic;
using Autodesk.AutoCAD.DatabaseServices;

namespace Autodesk.Civil.Runtime
{
    public class ParamSurfaceCollection
    {
        private readonly Dictionary<string, ObjectId> items = new Dictionary<string, ObjectId>(StringComparer.OrdinalIgnoreCase);

        public int Count => items.Count;
        public void Add(string key, ObjectId surfaceId) => items[key] = surfaceId;
        public ObjectId Value(string key) =>
            items.TryGetValue(key, out var t) ? t : throw new ArgumentException("No surface assigned to " + key + ".", nameof(key));
    }
}
