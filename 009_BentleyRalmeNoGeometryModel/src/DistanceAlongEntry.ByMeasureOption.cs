using Bentley.RalmeNo.Model;

namespace Bentley.RalmeNo.GeometryModel
    {
    public partial class DistanceAlongEntry
        {
        /// <summary>
        /// Creates a DistanceAlongEntry by value, named by how the distance was come by (a tentative one is projected
        /// from a point, not given); the value is stored in a parameter the entry holds, as for any given distance.
        /// </summary>
        public DistanceAlongEntry(double distanceAlong, Entry.DistanceMeasureOption measureOption) :
            this(distanceAlong)
            {
            }
        }
    }
