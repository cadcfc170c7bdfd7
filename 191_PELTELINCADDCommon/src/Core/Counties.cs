/*
 * Looks up counties in a fixed in-memory table of 67 rows. GetCounties turns every row into a new
 * CountyData, and both lookups run over that fresh list, so each lookup rebuilds all 67 objects
 * and scans them in order. GetCountyByNumber compares numbers as integers, so leading zeros and
 * surrounding spaces don't matter, while GetCountyByName compares trimmed names without regard to
 * case. Neither lookup throws on null or unknown input; both return null.
 */
using System.Collections.Generic;
using System.Linq;

namespace PELTELIN.CADD.Common.Core
{
    /// <summary>
    /// The built-in table of the 67 counties (name, two-digit county number, district, State Plane zone), the same
    /// table 048_CreateFileC3D holds in FloridaCounties; the county number is the one a project's projectid.xml gives.
    /// </summary>
    public static class Counties
    {
        /// <summary>
        /// Columns by index: 0 name, 1 number, 2 district, 3 zone. Numbers rise through the rows
        /// but skip between groups (18 to 26, 39 to 46, 61 to 70, 79 to 86). Every number must stay
        /// parseable as an integer, since GetCountyByNumber parses each one.
        /// </summary>
        private static readonly string[,] table =
        {
            { "Charlotte", "01", "1", "FL83-WF" },
            { "Citrus", "02", "7", "FL83-WF" },
            { "Collier", "03", "1", "FL83-EF" },
            { "DeSoto", "04", "1", "FL83-WF" },
            { "Glades", "05", "1", "FL83-EF" },
            { "Hardee", "06", "1", "FL83-WF" },
            { "Hendry", "07", "1", "FL83-EF" },
            { "Hernando", "08", "7", "FL83-WF" },
            { "Highlands", "09", "1", "FL83-EF" },
            { "Hillsborough", "10", "7", "FL83-WF" },
            { "Lake", "11", "5", "FL83-EF" },
            { "Lee", "12", "1", "FL83-WF" },
            { "Manatee", "13", "1", "FL83-WF" },
            { "Pasco", "14", "7", "FL83-WF" },
            { "Pinellas", "15", "7", "FL83-WF" },
            { "Polk", "16", "1", "FL83-WF" },
            { "Sarasota", "17", "1", "FL83-WF" },
            { "Sumter", "18", "5", "FL83-WF" },
            { "Alachua", "26", "2", "FL83-NF" },
            { "Baker", "27", "2", "FL83-NF" },
            { "Bradford", "28", "2", "FL83-NF" },
            { "Columbia", "29", "2", "FL83-NF" },
            { "Dixie", "30", "2", "FL83-NF" },
            { "Gilchrist", "31", "2", "FL83-NF" },
            { "Hamilton", "32", "2", "FL83-NF" },
            { "Lafayette", "33", "2", "FL83-NF" },
            { "Levy", "34", "2", "FL83-NF" },
            { "Madison", "35", "2", "FL83-NF" },
            { "Marion", "36", "5", "FL83-WF" },
            { "Suwannee", "37", "2", "FL83-NF" },
            { "Taylor", "38", "2", "FL83-NF" },
            { "Union", "39", "2", "FL83-NF" },
            { "Bay", "46", "3", "FL83-NF" },
            { "Calhoun", "47", "3", "FL83-NF" },
            { "Escambia", "48", "3", "FL83-NF" },
            { "Franklin", "49", "3", "FL83-NF" },
            { "Gadsden", "50", "3", "FL83-NF" },
            { "Gulf", "51", "3", "FL83-NF" },
            { "Holmes", "52", "3", "FL83-NF" },
            { "Jackson", "53", "3", "FL83-NF" },
            { "Jefferson", "54", "3", "FL83-NF" },
            { "Leon", "55", "3", "FL83-NF" },
            { "Liberty", "56", "3", "FL83-NF" },
            { "Okaloosa", "57", "3", "FL83-NF" },
            { "Santa Rosa", "58", "3", "FL83-NF" },
            { "Wakulla", "59", "3", "FL83-NF" },
            { "Walton", "60", "3", "FL83-NF" },
            { "Washington", "61", "3", "FL83-NF" },
            { "Brevard", "70", "5", "FL83-EF" },
            { "Clay", "71", "2", "FL83-NF" },
            { "Duval", "72", "2", "FL83-NF" },
            { "Flagler", "73", "5", "FL83-EF" },
            { "Nassau", "74", "2", "FL83-NF" },
            { "Orange", "75", "5", "FL83-EF" },
            { "Putnam", "76", "2", "FL83-NF" },
            { "Seminole", "77", "5", "FL83-EF" },
            { "St. Johns", "78", "2", "FL83-NF" },
            { "Volusia", "79", "5", "FL83-EF" },
            { "Broward", "86", "4", "FL83-EF" },
            { "Miami-Dade", "87", "6", "FL83-EF" },
            { "Indian River", "88", "4", "FL83-EF" },
            { "Martin", "89", "4", "FL83-EF" },
            { "Monroe", "90", "6", "FL83-EF" },
            { "Okeechobee", "91", "1", "FL83-EF" },
            { "Osceola", "92", "5", "FL83-EF" },
            { "Palm Beach", "93", "4", "FL83-EF" },
            { "St. Lucie", "94", "4", "FL83-EF" },
        };

        /// <summary>Every county, in county-number order.</summary>
        public static List<CountyData> GetCounties()
        {
            // A new list and new objects on each call, so a caller may change or reorder the
            // result without touching the table or other callers' lists.
            List<CountyData> counties = new List<CountyData>();
            for (int i = 0; i < table.GetLength(0); i++)
                counties.Add(new CountyData { Name = table[i, 0], Number = table[i, 1], District = table[i, 2], CoordinateSystem = table[i, 3] });
            return counties;
        }

        /// <summary>The county with this number ("16" or "016" alike); null when no county has it.</summary>
        public static CountyData GetCountyByNumber(string number)
        {
            int value;
            // Null becomes empty, which fails to parse and returns null, as does "abc"; " 016 "
            // trims and parses to 16.
            if (!int.TryParse((number ?? string.Empty).Trim(), out value))
                return null;
            // Matching on integer values lets both "016" and "16" reach Polk and lets "7" reach
            // Hendry ("07"); a value no row has, such as 20 or -16, gives null from
            // FirstOrDefault.
            return GetCounties().FirstOrDefault(c => int.Parse(c.Number) == value);
        }

        /// <summary>The county with this name, ignoring case; null when none.</summary>
        public static CountyData GetCountyByName(string name)
        {
            // Only trimming and case are forgiven: " palm BEACH " finds Palm Beach, but "St Johns"
            // without the period, or "Dade", finds nothing and returns null.
            return GetCounties().FirstOrDefault(c => string.Equals(c.Name, (name ?? string.Empty).Trim(), System.StringComparison.OrdinalIgnoreCase));
        }
    }
}
