// Stand-in for the host's locate result (Bentley.DgnPlatformNET.HitPath): the element a tool's locate found.
using Bentley.DgnPlatformNET.Elements;
using Bentley.Host;

namespace Bentley.DgnPlatformNET
{
    public class HitPath
    {
        private readonly ElementData element;

        internal HitPath(ElementData element)
        {
            this.element = element;
        }

        /// <summary>The number of elements on the path (the stand-in locates one element).</summary>
        public int Count
        {
            get { return 1; }
        }

        public Element GetCursorElement()
        {
            return Element.FromData(element);
        }

        public Element GetHeadElement()
        {
            return Element.FromData(element);
        }
    }
}
