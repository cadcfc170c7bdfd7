// Stand-in host key-ins "filedesign" (writes the active file, as "file save"), "compress" (compresses the active file:
// the stand-in's files keep no deleted elements, so nothing is dropped) and "delete unused linestyles" (the stand-in's
// files define no line styles apart from those their elements name, so none is unused).
namespace Bentley.Host.Keyins
{
    internal static class CompressKeyins
    {
        [HostKeyin("filedesign")]
        private static void FileDesign(string unparsed)
        {
            if (HostRuntime.ActiveDesign == null) { HostRuntime.Print("No design file open"); return; }
            FileKeyins.Save(HostRuntime.ActiveDesign);
            HostRuntime.Print("Design file saved: " + HostRuntime.ActiveDesign.Path);
        }

        [HostKeyin("compress")]
        private static void Compress(string unparsed)
        {
            if (HostRuntime.ActiveDesign == null) { HostRuntime.Print("No design file open"); return; }
            HostRuntime.Print("Design file compressed: " + HostRuntime.ActiveDesign.Path);
        }

        [HostKeyin("delete unused linestyles")]
        private static void DeleteUnusedLineStyles(string unparsed)
        {
            if (HostRuntime.ActiveDesign == null) { HostRuntime.Print("No design file open"); return; }
            HostRuntime.Print("Unused line styles deleted: 0");
        }
    }
}
