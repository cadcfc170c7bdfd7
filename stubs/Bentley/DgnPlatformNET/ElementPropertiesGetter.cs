// Stand-in for the host's element property reader (Bentley.DgnPlatformNET.ElementPropertiesGetter): the graphic group
// number an element holds ("graphicGroup" in the stand-in's element values; 0 for none).
using Bentley.DgnPlatformNET.Elements;

namespace Bentley.DgnPlatformNET
{
    public class ElementPropertiesGetter
    {
        private readonly Element element;

        public ElementPropertiesGetter(Element element)
        {
            this.element = element;
        }

        public uint GraphicGroup
        {
            get { string value; return element.Data.Values.TryGetValue("graphicGroup", out value) ? uint.Parse(value, System.Globalization.CultureInfo.InvariantCulture) : 0; }
        }
    }
}
