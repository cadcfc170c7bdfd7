// Stand-in for Autodesk.AutoCAD.EditorInput.KeywordCollection: the keywords a prompt accepts besides its value.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;

namespace Autodesk.AutoCAD.EditorInput
{
    public sealed class KeywordCollection : IEnumerable
    {
        private readonly List<(string global, string local)> words = new List<(string, string)>();

        public string Default { get; set; }
        public int Count => words.Count;

        public void Add(string globalName) => Add(globalName, globalName);
        public void Add(string globalName, string localName) => words.Add((globalName, localName));
        /// <summary>
        /// The display name is ignored here; the library keeps it.
        /// </summary>
        public void Add(string globalName, string localName, string displayName) => words.Add((globalName, localName));
        /// <summary>
        /// Display name, visible and enabled are ignored, so Display and Match use every keyword,
        /// hidden or disabled.
        /// </summary>
        public void Add(string globalName, string localName, string displayName, bool visible, bool enabled) => words.Add((globalName, localName));
        public void Clear() => words.Clear();

        /// <summary>The global name of the keyword the input names (whole word or unique start, without case); null if none.</summary>
        internal string Match(string input)
        {
            if (string.IsNullOrEmpty(input)) return null;
            var exact = words.FirstOrDefault(w => string.Equals(w.local, input, StringComparison.OrdinalIgnoreCase) || string.Equals(w.global, input, StringComparison.OrdinalIgnoreCase));
            if (exact.global != null) return exact.global;
            var starts = words.Where(w => w.local.StartsWith(input, StringComparison.OrdinalIgnoreCase)).ToList();
            return starts.Count == 1 ? starts[0].global : null;
        }

        internal string Display => words.Count == 0 ? "" : " [" + string.Join("/", words.Select(w => w.local)) + "]";

        public IEnumerator GetEnumerator() => words.Select(w => w.global).GetEnumerator();
    }
}
