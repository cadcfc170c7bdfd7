// Stand-in for Autodesk.Civil.DatabaseServices.BaselineRegionCollection: a baseline's regions, by index.
using System.Collections;
using System.Collections.Generic;
using System.Linq;

namespace Autodesk.Civil.DatabaseServices
{
    /// <summary>
    /// Rereads the corridor's region text each time Count is read; each access builds a new
    /// BaselineRegion for that index.
    /// </summary>
    public sealed class BaselineRegionCollection : IEnumerable<BaselineRegion>
    {
        private readonly Baseline baseline;
        internal BaselineRegionCollection(Baseline baseline) { this.baseline = baseline; }

        public int Count => baseline.Corridor.ReadRegions()[baseline.Index].Count;
        public BaselineRegion this[int index] => index >= 0 && index < Count ? new BaselineRegion(baseline, index) : throw new System.ArgumentOutOfRangeException(nameof(index));

        public IEnumerator<BaselineRegion> GetEnumerator() => Enumerable.Range(0, Count).Select(i => new BaselineRegion(baseline, i)).GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
    }
}
