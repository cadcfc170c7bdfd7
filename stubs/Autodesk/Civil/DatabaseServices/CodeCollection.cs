// Stand-in for the host's code list of a subassembly point, link or shape (Autodesk.Civil.DatabaseServices
// codes): the codes in the order added, each once.
using System.Collections;
using System.Collections.Generic;

namespace Autodesk.Civil.DatabaseServices
{
    public class CodeCollection : IEnumerable<string>
    {
        private readonly List<string> codes = new List<string>();

        public int Count => codes.Count;
        public string this[int index] => codes[index];

        public void Add(string code) { if (!TryAdd(code)) throw new System.ArgumentException("Code already present: " + code); }

        /// <summary>Adds a non-empty code not yet there; false otherwise.</summary>
        public bool TryAdd(string code)
        {
            if (string.IsNullOrEmpty(code) || codes.Contains(code)) return false;
            codes.Add(code);
            return true;
        }

        internal void AddAll(IEnumerable<string> list) { if (list != null) foreach (var c in list) TryAdd(c); }

        public IEnumerator<string> GetEnumerator() => codes.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
        public override string ToString() => string.Join(",", codes);
    }
}
