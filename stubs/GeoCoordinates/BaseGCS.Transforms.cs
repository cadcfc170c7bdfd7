// Stand-in for the host coordinate system's conversions the geometry model (009) calls (Bentley.GeoCoordinatesNET
// BaseGCS: well-known text, equivalence, projection code, cartesian/latitude-longitude conversions) and its GeoPoint.
// The stand-in's library holds no projection parameters: a latitude/longitude system (projection "LL") converts as
// X = longitude, Y = latitude in its units; a projected system reports a failing status (1), as does a datum shift
// between different datums.
using System;
using Bentley.GeometryNET;

namespace Bentley.GeoCoordinatesNET
{
    /// <summary>A geographic point: longitude, latitude (degrees) and elevation.</summary>
    public struct GeoPoint
    {
        public double Longitude;
        public double Latitude;
        public double Elevation;

        public GeoPoint(double longitude, double latitude, double elevation)
        {
            Longitude = longitude;
            Latitude = latitude;
            Elevation = elevation;
        }
    }

    public partial class BaseGCS
    {
        public enum WellKnownTextFlavor
        {
            Unknown = 0,
        }

        public enum ProjectionCodeValue
        {
            /// <summary>A projection the stand-in does not convert.</summary>
            Unknown = 0,
            /// <summary>Latitude/longitude (no projection).</summary>
            Unity = 1,
        }

        /// <summary>Unity for a latitude/longitude system, Unknown otherwise.</summary>
        public ProjectionCodeValue ProjectionCode
        {
            get { return string.Equals(Projection, "LL", StringComparison.OrdinalIgnoreCase) ? ProjectionCodeValue.Unity : ProjectionCodeValue.Unknown; }
        }

        /// <summary>The definition as well-known text (GEOGCS for latitude/longitude, PROJCS otherwise); 0 on success.</summary>
        public int GetWellKnownText(out string wellKnownText, WellKnownTextFlavor flavor, bool originalIfPresent)
        {
            bool latLong = ProjectionCode == ProjectionCodeValue.Unity;
            string geographic = string.Format("GEOGCS[\"{0}\",DATUM[\"{1}\",SPHEROID[\"{2}\"]],UNIT[\"{3}\"]]",
                latLong ? Name : DatumName, DatumName, EllipsoidName, latLong ? Units : "Degree");
            wellKnownText = latLong ? geographic : string.Format("PROJCS[\"{0}\",{1},PROJECTION[\"{2}\"],UNIT[\"{3}\"]]", Name, geographic, Projection, Units);
            return 0;
        }

        /// <summary>True when both name the same projection, datum, ellipsoid and units.</summary>
        public bool IsEquivalent(BaseGCS other)
        {
            return other != null && string.Equals(Projection, other.Projection, StringComparison.OrdinalIgnoreCase)
                && string.Equals(DatumName, other.DatumName, StringComparison.OrdinalIgnoreCase)
                && string.Equals(EllipsoidName, other.EllipsoidName, StringComparison.OrdinalIgnoreCase)
                && string.Equals(Units, other.Units, StringComparison.OrdinalIgnoreCase);
        }

        /// <summary>The latitude/longitude of the cartesian point; 0 on success, 1 for a projected system.</summary>
        public int LatLongFromCartesian(ref GeoPoint outLatLong, ref DPoint3d inCartesian)
        {
            if (ProjectionCode != ProjectionCodeValue.Unity)
                return 1;
            outLatLong = new GeoPoint(inCartesian.X, inCartesian.Y, inCartesian.Z);
            return 0;
        }

        /// <summary>The cartesian point of the latitude/longitude; 0 on success, 1 for a projected system.</summary>
        public int CartesianFromLatLong(ref DPoint3d outCartesian, ref GeoPoint inLatLong)
        {
            if (ProjectionCode != ProjectionCodeValue.Unity)
                return 1;
            outCartesian = new DPoint3d(inLatLong.Longitude, inLatLong.Latitude, inLatLong.Elevation);
            return 0;
        }

        /// <summary>The latitude/longitude in the target's datum; 0 on success (same datum), 1 when a datum shift is needed.</summary>
        public int LatLongFromLatLong(ref GeoPoint outLatLong, ref GeoPoint inLatLong, BaseGCS targetGCS)
        {
            if (targetGCS == null || !string.Equals(DatumName, targetGCS.DatumName, StringComparison.OrdinalIgnoreCase))
                return 1;
            outLatLong = inLatLong;
            return 0;
        }
    }
}
