// Stand-in for the host's COM text style collection of a design file: all its styles, in name order
// (197_PavementMarkingTool lists them).
using System.Collections.Generic;
using System.Linq;
using Bentley.Interop.MicroStationDGN;

namespace Bentley.Host.Com
{
    internal sealed partial class TextStylesObject
    {
        internal IEnumerable<TextStyle> All()
        {
            return design.Properties.Keys.Where(k => k.StartsWith(Bentley.DgnPlatformNET.DgnTextStyle.Prefix)).OrderBy(k => k)
                .Select(k => Find(k.Substring(Bentley.DgnPlatformNET.DgnTextStyle.Prefix.Length))).ToList();
        }
    }
}
