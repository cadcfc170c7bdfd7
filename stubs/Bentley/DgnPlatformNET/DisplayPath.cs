// Stand-in for the host's display path (Bentley.DgnPlatformNET.DisplayPath): the chain of elements from the outermost
// to the one an associative point is rooted in.
using System.Collections.Generic;
using Bentley.DgnPlatformNET.Elements;

namespace Bentley.DgnPlatformNET
{
    public class DisplayPath
    {
        internal List<Element> Elements { get; } = new List<Element>();

        public void PushPathElement(Element element)
        {
            Elements.Add(element);
        }

        /// <summary>The innermost element of the path, or null for an empty path.</summary>
        internal Element Tail => Elements.Count == 0 ? null : Elements[Elements.Count - 1];
    }
}
