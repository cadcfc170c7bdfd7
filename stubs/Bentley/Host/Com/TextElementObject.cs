// Stand-in for the host's COM text element object: the string kept in the element's text value.
using Bentley.Interop.MicroStationDGN;

namespace Bentley.Host.Com
{
    internal sealed class TextElementObject : ElementObject, TextElement
    {
        internal TextElementObject(ElementData data) : base(data) { }

        /// <summary>The element's own text style; setting one copies its name, sizes and justification into the element.</summary>
        public TextStyle TextStyle
        {
            get { return new ElementTextStyleObject(this); }
            set { SetStyle(this, value); }
        }

        /// <summary>Copies a text style's name, height, width, line spacing and justification into a text element or node.</summary>
        internal static void SetStyle(ElementData element, TextStyle style)
        {
            SetStyle((ElementObject)From(element), style);
        }

        private static void SetStyle(ElementObject element, TextStyle style)
        {
            if (style == null)
                return;
            element.Set("textstyle", style.Name);
            element.Set("height", style.Height);
            element.Set("width", style.Width);
            element.Set("linespacing", style.NodeLineSpacing);
            element.Set("justification", style.Justification.ToString());
        }

        public string Text
        {
            get { string text; return Pending.TryGetValue(TextData.Key, out text) ? text : string.Empty; }
            set { Pending[TextData.Key] = value; }
        }
    }
}
