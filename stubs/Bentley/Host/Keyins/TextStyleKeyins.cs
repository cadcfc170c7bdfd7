// Stand-in host key-in that makes a text style in the active design file: "textstyle create <name> <height> <width>"
// (master units; a name with spaces in quotes).
using System.Globalization;
using Bentley.DgnPlatformNET;

namespace Bentley.Host.Keyins
{
    internal static class TextStyleKeyins
    {
        [HostKeyin("textstyle create")]
        private static void Create(string unparsed)
        {
            DesignData design = HostRuntime.ActiveDesign;
            if (design == null) { HostRuntime.Print("No design file open"); return; }
            var words = KeyinDispatcher.SplitArguments(unparsed);
            double height = double.Parse(words[1], CultureInfo.InvariantCulture);
            double width = double.Parse(words[2], CultureInfo.InvariantCulture);
            design.Properties[DgnTextStyle.Prefix + words[0]] = string.Format(CultureInfo.InvariantCulture, "{0};{1};0", height, width);
            HostRuntime.Print("Text style created: " + words[0]);
        }
    }
}
