// Stand-in host key-in "geocoordinate assign <key name>": gives the active design file that geographic coordinate system
// (its "GCS" property) and writes the file.
namespace Bentley.Host.Keyins
{
    internal static class GeoCoordinateKeyins
    {
        [HostKeyin("geocoordinate assign")]
        private static void Assign(string unparsed)
        {
            if (HostRuntime.ActiveDesign == null) { HostRuntime.Print("No design file open"); return; }
            HostRuntime.ActiveDesign.Properties["GCS"] = unparsed.Trim();
            if (HostRuntime.ActiveDesign.Path != null)
                DesignFileFormat.Save(HostRuntime.ActiveDesign, HostRuntime.ActiveDesign.Path);
            HostRuntime.Print("Coordinate system assigned: " + unparsed.Trim());
        }
    }
}
