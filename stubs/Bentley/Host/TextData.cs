// Stand-in for how the host keeps a text element's string or a text node's lines: in the element's "text" value, the
// lines of a node joined by line breaks.
using System.Collections.Generic;

namespace Bentley.Host
{
    public static class TextData
    {
        public const string Key = "text";

        public static string Join(IEnumerable<string> lines)
        {
            return string.Join("\n", lines);
        }

        public static string[] Lines(ElementData element)
        {
            string text;
            return element.Values.TryGetValue(Key, out text) ? text.Split('\n') : new string[0];
        }
    }
}
