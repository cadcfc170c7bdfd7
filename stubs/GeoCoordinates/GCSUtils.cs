// Stand-in for the host's coordinate system helpers (Bentley.GeoCoordinatesNET.GCSUtils), for
// 009_BentleyRalmeNoGeometryModel's terrain coordinate system read back from its stored name and well-known text: the
// library's coordinate system of that key name, else one defined by the text (as BaseGCS.GetWellKnownText writes it:
// name, datum, spheroid, projection, units); null when neither gives one.
using System;
using System.Runtime.InteropServices;
using System.Text.RegularExpressions;

namespace Bentley.GeoCoordinatesNET
{
    public static class GCSUtils
    {
        public static BaseGCS From(string name, string wellKnownText)
        {
            if (!string.IsNullOrEmpty(name) && CoordinateSystemLibrary.IsSystem(name))
                return new BaseGCS(name);
            if (string.IsNullOrEmpty(wellKnownText))
                return null;
            Match head = Regex.Match(wellKnownText, "^\\s*(PROJCS|GEOGCS)\\[\"([^\"]*)\"");
            if (!head.Success)
                return null;
            bool latLong = head.Groups[1].Value == "GEOGCS";
            MatchCollection units = Regex.Matches(wellKnownText, "UNIT\\[\"([^\"]*)\"");
            return BaseGCS.FromText(string.IsNullOrEmpty(name) ? head.Groups[2].Value : name, Field(wellKnownText, "DATUM"),
                Field(wellKnownText, "SPHEROID"), latLong ? "LL" : Field(wellKnownText, "PROJECTION"),
                units.Count > 0 ? units[units.Count - 1].Groups[1].Value : string.Empty);
        }

        private static string Field(string wellKnownText, string keyword)
        {
            Match match = Regex.Match(wellKnownText, keyword + "\\[\"([^\"]*)\"");
            return match.Success ? match.Groups[1].Value : string.Empty;
        }
    }

    public partial class BaseGCS
    {
        /// <summary>A coordinate system of its own definition (a peer of its own, as one made by key name has).</summary>
        internal static BaseGCS FromText(string name, string datum, string ellipsoid, string projection, string units)
        {
            var definition = new Definition { Name = name, DatumName = datum, EllipsoidName = ellipsoid, Projection = projection, Units = units };
            IntPtr peer = GCHandle.ToIntPtr(GCHandle.Alloc(definition));
            lock (s_definitions)
                s_definitions.Add(peer, definition);
            return new BaseGCS(peer);
        }
    }
}
