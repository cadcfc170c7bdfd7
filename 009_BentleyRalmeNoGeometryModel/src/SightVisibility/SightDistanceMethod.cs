namespace Bentley.RalmeNo.GeometryModel.SightVisibility
{
    /// <summary>
    /// Purpose: Sight distance model used to model sight visibility
    /// </summary>
    public enum SightDistanceMethod
    {
        /// <summary>
        /// Table is zero and so is the default. The other members each name a sight distance
        /// method.
        /// </summary>
        Table = 0,
        Italian_SSD = 1,
        AASHTO_2011_SSD = 2,
        Australian_SSD = 3,
        French_ARP_SSD = 4,
        Standard_9_71 = 5
    }
}
