// Stand-in for the host's COM text style of one text element or text node: the element's own height, width, line
// spacing and justification, kept in its values ("height", "width", "linespacing", "justification"), so that changing
// this style changes the element.
using System;
using Bentley.Interop.MicroStationDGN;

namespace Bentley.Host.Com
{
    internal sealed class ElementTextStyleObject : TextStyle
    {
        private readonly ElementObject element;

        internal ElementTextStyleObject(ElementObject element)
        {
            this.element = element;
        }

        public string Name
        {
            get { string name; return element.Data.Values.TryGetValue("textstyle", out name) ? name : string.Empty; }
        }

        public double Height
        {
            get { return element.Data.Number("height"); }
            set { element.Set("height", value); }
        }

        public double Width
        {
            get { return element.Data.Number("width"); }
            set { element.Set("width", value); }
        }

        public double NodeLineSpacing
        {
            get { return element.Data.Number("linespacing"); }
            set { element.Set("linespacing", value); }
        }

        public MsdTextJustification Justification
        {
            get { string name; MsdTextJustification value; return element.Data.Values.TryGetValue("justification", out name) && Enum.TryParse(name, out value) ? value : MsdTextJustification.msdTextJustificationLeftBottom; }
            set { element.Set("justification", value.ToString()); }
        }

        public MsdTextJustification NodeJustification
        {
            get { return Justification; }
            set { Justification = value; }
        }

        /// <summary>The element's font, kept by name in its values ("font"; none: the host's default font).</summary>
        public Font Font
        {
            get { string name; return element.Data.Values.TryGetValue("font", out name) && name.Length > 0 ? new FontObject(name, MsdFontType.msdFontTypeWindowsTrueType) : null; }
            set { element.Set("font", value?.Name ?? string.Empty); }
        }

        /// <summary>Whether the element's text is bold, kept in its values ("bold").</summary>
        public bool IsBold
        {
            get { return element.Data.Values.ContainsKey("bold"); }
            set { if (value) element.Set("bold", "1"); else element.Data.Values.Remove("bold"); }
        }

        /// <summary>Whether the element's text is italic, kept in its values ("italic").</summary>
        public bool IsItalic
        {
            get { return element.Data.Values.ContainsKey("italic"); }
            set { if (value) element.Set("italic", "1"); else element.Data.Values.Remove("italic"); }
        }

        /// <summary>The element's longest line in characters (0: no limit), kept in its values ("linelength").</summary>
        public int NodeLineLength
        {
            get { return (int)element.Data.Number("linelength"); }
            set { element.Set("linelength", value); }
        }
    }
}
