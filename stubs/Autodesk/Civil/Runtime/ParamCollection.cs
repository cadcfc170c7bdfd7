// Stand-in for the common part of the host's parameter collections (Autodesk.Civil.Runtime.ParamLongCollection,
// ...): parameters by name, not case-sensitive. Add sets the value of a parameter already there and returns it.
// Value and Item throw for a name that is not there, as the host does (the parts catch it and use defaults).
using System;
using System.Collections;
using System.Collections.Generic;

namespace Autodesk.Civil.Runtime
{
    public abstract class ParamCollection<TParam> : IEnumerable<TParam> where TParam : class, IParam
    {
        private readonly List<TParam> items = new List<TParam>();

        public int Count => items.Count;

        public bool Contains(string key) => Find(key) != null;

        public TParam Item(string key) => Find(key) ?? throw new ArgumentException("No parameter named " + key + ".", nameof(key));

        public TParam Item(int index) => items[index];

        internal TParam Find(string key) => items.Find(p => string.Equals(p.Key, key, StringComparison.OrdinalIgnoreCase));

        protected TParam AddOrSet(string key, Func<TParam> create, Action<TParam> set)
        {
            var p = Find(key);
            if (p == null) { p = create(); items.Add(p); }
            else set(p);
            return p;
        }

        public void Remove(string key) => items.RemoveAll(p => string.Equals(p.Key, key, StringComparison.OrdinalIgnoreCase));

        public IEnumerator<TParam> GetEnumerator() => items.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
    }
}
