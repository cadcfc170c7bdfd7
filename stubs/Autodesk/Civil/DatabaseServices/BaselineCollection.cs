// Stand-in for Autodesk.Civil.DatabaseServices.BaselineCollection: a corridor's baselines, by index.
using System.Collections;
using System.Collections.Generic;
using System.Linq;

namespace Autodesk.Civil.DatabaseServices
{
    /// <summary>
    /// Rereads the corridor's Regions text each time Count is read; each access builds a new
    /// Baseline.
    /// </summary>
    public sealed class BaselineCollection : IEnumerable<Baseline>
    {
        private readonly Corridor corridor;
        internal BaselineCollection(Corridor corridor) { this.corridor = corridor; }

        public int Count => corridor.ReadRegions().Count;
        public Baseline this[int index] => index >= 0 && index < Count ? new Baseline(corridor, index) : throw new System.ArgumentOutOfRangeException(nameof(index));

        public IEnumerator<Baseline> GetEnumerator() => Enumerable.Range(0, Count).Select(i => new Baseline(corridor, i)).GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
    }
}
