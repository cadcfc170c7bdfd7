// Stand-in for Autodesk.AutoCAD.LayerManager.LayerFilterCollection: the filters nested in a filter.
using System.Collections;
using System.Collections.Generic;

namespace Autodesk.AutoCAD.LayerManager
{
    public class LayerFilterCollection : IEnumerable<LayerFilter>, IEnumerable
    {
        private readonly List<LayerFilter> filters = new List<LayerFilter>();
        private readonly LayerFilter parent;
        internal LayerFilterCollection(LayerFilter parent) { this.parent = parent; }

        public int Count => filters.Count;
        public LayerFilter this[int index] => filters[index];

        public int Add(LayerFilter value)
        {
            value.Parent = parent;
            filters.Add(value);
            return filters.Count - 1;
        }

        public void Remove(LayerFilter value)
        {
            if (filters.Remove(value)) value.Parent = null;
        }

        public bool Contains(LayerFilter value) => filters.Contains(value);

        public IEnumerator<LayerFilter> GetEnumerator() => filters.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
    }
}
