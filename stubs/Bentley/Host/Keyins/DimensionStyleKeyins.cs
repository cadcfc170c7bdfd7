// Stand-in host key-in that makes a dimension style in the active design file: "dimstyle create <name>" (a name with
// spaces in quotes), kept in the file's properties as "DimensionStyle:<name>".
namespace Bentley.Host.Keyins
{
    internal static class DimensionStyleKeyins
    {
        [HostKeyin("dimstyle create")]
        private static void Create(string unparsed)
        {
            DesignData design = HostRuntime.ActiveDesign;
            if (design == null) { HostRuntime.Print("No design file open"); return; }
            string name = FileKeyins.Unquote(unparsed);
            design.Properties[Com.DimensionStyleObject.Prefix + name] = string.Empty;
            HostRuntime.Print("Dimension style created: " + name);
        }
    }
}
