// Stand-in for the host's COM text style collection of a design file: its styles by name.
using System;
using Bentley.Interop.MicroStationDGN;

namespace Bentley.Host.Com
{
    internal sealed partial class TextStylesObject : TextStyles
    {
        private readonly DesignData design;

        internal TextStylesObject(DesignData design)
        {
            this.design = design;
        }

        public TextStyle Item(string Name)
        {
            TextStyle style = Find(Name);
            if (style == null)
                throw new ArgumentException("Text style " + Name + " not found");
            return style;
        }

        [System.Runtime.CompilerServices.IndexerName("_Default")]
        public TextStyle this[object Name]
        {
            get { return Item(Convert.ToString(Name)); }
        }

        public TextStyle Find(string Name)
        {
            return TextStyleObject.Of(design, Name);
        }
    }
}
