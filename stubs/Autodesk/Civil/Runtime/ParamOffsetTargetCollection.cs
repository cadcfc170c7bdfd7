// Stand-in for Autodesk.Civil.Runtime.ParamOffsetTargetCollection: the offset targets assigned to a
// subassembly's logical names. Value throws for a name with no target assigned.
using System;
using System.Collections.Generic;
using Autodesk.Civil.DatabaseServices;

namespace Autodesk.Civil.Runtime
{
    public class ParamOffsetTargetCollection
    {
        private readonly Dictionary<string, WidthOffsetTarget> items = new Dictionary<string, WidthOffsetTarget>(StringComparer.OrdinalIgnoreCase);

        public int Count => items.Count;
        public void Add(string key, WidthOffsetTarget target) => items[key] = target;
        public WidthOffsetTarget Value(string key) =>
            items.TryGetValue(key, out var t) ? t : throw new ArgumentException("No target assigned to " + key + ".", nameof(key));
    }
}
