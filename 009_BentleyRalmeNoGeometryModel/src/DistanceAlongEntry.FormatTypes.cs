using Bentley.RalmeNo.Formatting;

namespace Bentley.RalmeNo.GeometryModel
    {
    public partial class DistanceAlongEntry
        {
        /// <summary>
        /// The formats a distance along entry is shown in (the entry's Format): a distance along
        /// is shown as a station of its alignment.
        /// </summary>
        public static class FormatTypes
            {
            public const int Station = (int)DistanceEntryFormat.Stationing;
            }
        }
    }
