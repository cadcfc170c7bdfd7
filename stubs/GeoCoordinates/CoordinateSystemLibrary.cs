// Stand-in for the host's coordinate system dictionary: a small library of its own, enough for the pickers to list,
// search and show coordinate systems (key name, description, projection, datum, ellipsoid, units, group, EPSG code).
using System;
using System.Collections.Generic;
using System.Linq;

namespace Bentley.GeoCoordinatesNET
{
    /// <summary>
    /// Holds eight systems where the host's dictionary holds thousands, so a key name missing here
    /// makes BaseGCS(string) fail even when the host knows it.
    /// </summary>
    public static class CoordinateSystemLibrary
    {
        public sealed class Definition
        {
            public string Name, Description, Projection, Datum, Ellipsoid, Units, Group;
            public int EPSGCode;
        }

        private static Definition D(string name, string description, string projection, string datum, string ellipsoid, string units, string group, int epsg)
        {
            return new Definition { Name = name, Description = description, Projection = projection, Datum = datum, Ellipsoid = ellipsoid, Units = units, Group = group, EPSGCode = epsg };
        }

        /// <summary>The library's coordinate systems.</summary>
        public static IList<Definition> Systems { get; } = new List<Definition>
        {
            D("LL84", "WGS84 datum, Latitude-Longitude; Degrees", "LL", "WGS84", "WGS84", "Degree", "LL", 4326),
            D("LL83", "NAD83 datum, Latitude-Longitude; Degrees", "LL", "NAD83", "GRS1980", "Degree", "LL", 4269),
            D("UTM84-17N", "UTM with WGS84, Zone 17, Northern Hemisphere", "TM", "WGS84", "WGS84", "Meter", "UTM", 32617),
            D("UTM83-17", "NAD83 UTM, Zone 17 North, Meter", "TM", "NAD83", "GRS1980", "Meter", "UTM", 26917),
            D("FL83-EF", "NAD83 Florida State Planes, East Zone, US Foot", "TM", "NAD83", "GRS1980", "US Survey Foot", "USA-FL", 2236),
            D("FL83-WF", "NAD83 Florida State Planes, West Zone, US Foot", "TM", "NAD83", "GRS1980", "US Survey Foot", "USA-FL", 2237),
            D("FL83-NF", "NAD83 Florida State Planes, North Zone, US Foot", "LM2SP", "NAD83", "GRS1980", "US Survey Foot", "USA-FL", 2238),
            D("FL83-E", "NAD83 Florida State Planes, East Zone, Meter", "TM", "NAD83", "GRS1980", "Meter", "USA-FL", 26958),
        };

        /// <summary>The library's groups, in order.</summary>
        public static IList<string> Groups
        {
            get { return Systems.Select(s => s.Group).Distinct().ToList(); }
        }

        public static Definition Find(string name)
        {
            return Systems.FirstOrDefault(s => string.Equals(s.Name, name, StringComparison.OrdinalIgnoreCase));
        }

        public static bool IsSystem(string name)
        {
            return Find(name) != null;
        }
    }
}
