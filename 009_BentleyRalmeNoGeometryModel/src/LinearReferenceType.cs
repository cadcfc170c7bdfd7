using Bentley.RalmeNo.Formatting;

namespace Bentley.RalmeNo.GeometryModel
    {
    /// <summary>
    /// How a distance along entry refers to its element (the entry's format): Linear is the plain distance along the
    /// element, not a station, shown unformatted as a distance along entry made from a value alone is.
    /// </summary>
    public static class LinearReferenceType
        {
        public const int Linear = (int)DistanceEntryFormat.Default;
        }
    }
