/*
 * Holds one drainage outfall's data as plain settable properties: a 3D point, an element id, and
 * text fields for the item type values, the alignment location, geographic coordinates and the
 * coordinate system.
 */
using Bentley.GeometryNET;

namespace BrareLor {
    public class DrainageOutfallObject {
        public DPoint3d Point { get; set; }
        public long ElementId { get; set; }
        public string OutfallInfo { get; set; }
        public string Description { get; set; }
        public string DrainageArea { get; set; }
        public string ReceivingWater { get; set; }
        public string AssociatedAlignment { get; set; }
        /// <summary>
        /// Station, offset and the coordinates are kept as text exactly as read from the element,
        /// not as numbers.
        /// </summary>
        public string Station { get; set; }
        public string Offset { get; set; }
        public string Latitude { get; set; }
        public string Longitude { get; set; }
        public string Northing { get; set; }
        public string Easting { get; set; }
        public string GCSSystem { get; set; }
    }
}
