namespace PELTELIN.CADD.Common.Core
{
    /// <summary>
    /// One county of the built-in county table (Counties): its name, county number (two digits, as a project's
    /// projectid.xml writes it), district and State Plane zone.
    /// </summary>
    public class CountyData
    {
        public string Name { get; set; }
        public string Number { get; set; }
        public string District { get; set; }
        public string CoordinateSystem { get; set; }
    }
}
