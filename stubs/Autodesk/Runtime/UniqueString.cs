// Stand-in for Autodesk.AutoCAD.UniqueString: an interned string (one instance per text).
using System.Collections.Generic;

namespace Autodesk.AutoCAD
{
    public sealed class UniqueString
    {
        private static readonly Dictionary<string, UniqueString> interned = new Dictionary<string, UniqueString>();

        private UniqueString(string text) { Text = text; }

        internal string Text { get; }

        public static UniqueString Intern(string text)
        {
            lock (interned)
            {
                if (!interned.TryGetValue(text, out var u)) interned[text] = u = new UniqueString(text);
                return u;
            }
        }

        public override string ToString() => Text;
    }
}
