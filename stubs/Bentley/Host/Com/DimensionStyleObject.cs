// Stand-in for the host's COM dimension style objects: a design file's dimension style, kept in the file's properties
// as "DimensionStyle:<name>" (made with the host key-in "dimstyle create").
using Bentley.Interop.MicroStationDGN;

namespace Bentley.Host.Com
{
    internal sealed partial class DimensionStyleObject : DimensionStyle, global::MicroStationDGN.DimensionStyle
    {
        internal const string Prefix = "DimensionStyle:";

        internal DimensionStyleObject(string name)
        {
            Name = name;
        }

        public string Name { get; }
    }
}
