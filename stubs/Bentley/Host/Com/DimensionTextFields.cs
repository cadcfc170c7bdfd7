// Stand-in for the host's COM indexed property PrimaryText(segment, field) of a dimension element: the element's text
// values by segment and field.
using System.Runtime.CompilerServices;
using Bentley.Interop.MicroStationDGN;

namespace Bentley.Host.Com
{
    public sealed class DimensionTextFields
    {
        private readonly ElementData data;

        internal DimensionTextFields(ElementData data)
        {
            this.data = data;
        }

        [IndexerName("Item")]
        public string this[int Segment, MsdDimTextField Field]
        {
            get { string text; return data.Values.TryGetValue(Key(Segment, Field), out text) ? text : string.Empty; }
            set { data.Values[Key(Segment, Field)] = value; }
        }

        private static string Key(int segment, MsdDimTextField field)
        {
            return "primarytext:" + segment + ":" + field;
        }
    }
}
