// Stand-in for the host's COM text element object: the string kept in the element's text value.
using Bentley.Interop.MicroStationDGN;

namespace Bentley.Host.Com
{
    internal sealed class TextElementObject : ElementObject, TextElement, global::MicroStationDGN.TextElement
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

        public Point3d Origin
        {
            get
            {
                double uor = Data.Model == null ? (HostRuntime.ActiveModel == null ? 1 : HostRuntime.ActiveModel.UorPerMaster) : Data.Model.UorPerMaster;
                return Data.Points.Count == 0 ? new Point3d() : new Point3d { X = Data.Points[0].X / uor, Y = Data.Points[0].Y / uor, Z = Data.Points[0].Z / uor };
            }
        }

        public int DataEntryRegionsCount
        {
            get { return DataEntryRegion.Find(Text).Count; }
        }

        public DataEntryRegion get_DataEntryRegion(int Index)
        {
            return DataEntryRegion.Find(Text)[Index - 1];
        }

        public string Text
        {
            get { string text; return Pending.TryGetValue(TextData.Key, out text) ? text : string.Empty; }
            set { Pending[TextData.Key] = value; }
        }
    }
}
