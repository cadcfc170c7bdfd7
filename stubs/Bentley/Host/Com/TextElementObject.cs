// Stand-in for the host's COM text element object: the string kept in the element's text value.
using Bentley.Interop.MicroStationDGN;

namespace Bentley.Host.Com
{
    internal sealed class TextElementObject : ElementObject, TextElement
    {
        internal TextElementObject(ElementData data) : base(data) { }

        public string Text
        {
            get { string text; return Pending.TryGetValue(TextData.Key, out text) ? text : string.Empty; }
            set { Pending[TextData.Key] = value; }
        }
    }
}
