// Stand-in for the host's COM dimension style collection of a design file: all its styles, in name order
// (197_PavementMarkingTool lists them).
using System.Collections.Generic;
using System.Linq;
using Bentley.Interop.MicroStationDGN;

namespace Bentley.Host.Com
{
    internal sealed partial class DimensionStylesObject
    {
        internal IEnumerable<DimensionStyle> All()
        {
            return design.Properties.Keys.Where(k => k.StartsWith(DimensionStyleObject.Prefix)).OrderBy(k => k)
                .Select(k => (DimensionStyle)new DimensionStyleObject(k.Substring(DimensionStyleObject.Prefix.Length))).ToList();
        }
    }
}
