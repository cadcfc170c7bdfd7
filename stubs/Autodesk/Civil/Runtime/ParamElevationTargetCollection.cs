// Stand-in for Autodesk.Civil.Runtime.ParamElevationTargetCollection: the elevation targets assigned to a
// subassembly's logical names. Value throws for a name with no target assigned.
using System;
using System.Collections.Generic;
using Autodesk.Civil.DatabaseServices;

namespace Autodesk.Civil.Runtime
{
    public class ParamElevationTargetCollection
    {
        private readonly Dictionary<string, SlopeElevationTarget> items = new Dictionary<string, SlopeElevationTarget>(StringComparer.OrdinalIgnoreCase);

        public int Count => items.Count;
        public void Add(string key, SlopeElevationTarget target) => items[key] = target;
        public SlopeElevationTarget Value(string key) =>
            items.TryGetValue(key, out var t) ? t : throw new ArgumentException("No target assigned to " + key + ".", nameof(key));
    }
}
