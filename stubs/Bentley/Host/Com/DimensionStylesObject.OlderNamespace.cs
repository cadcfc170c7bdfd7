// Stand-in for the host's COM dimension style collection: Find, the style of that name or none.
using Bentley.Interop.MicroStationDGN;

namespace Bentley.Host.Com
{
    internal sealed partial class DimensionStylesObject
    {
        public DimensionStyle Find(string Name)
        {
            return Name != null && design.Properties.ContainsKey(DimensionStyleObject.Prefix + Name) ? new DimensionStyleObject(Name) : null;
        }
    }
}
