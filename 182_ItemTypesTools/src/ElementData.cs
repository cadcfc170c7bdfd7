using System.Collections.Generic;

using Bentley.GeometryNET;

namespace ItemTypesTools
{
    /// <summary>
    /// Structure for storing element information
    /// </summary>
    public class ElementData
    {
        private ShapeGeometryType _geometryType;
        private List<DPoint3d> _pointList;
        private DPoint3d _centroid;
        private double _area = 0.0;
        private double _length = 0.0;
        private ItemPropertyCollection _itemProperties;

        /// <summary>
        /// Geometry type
        /// </summary>
        public ShapeGeometryType GeometryType
        {
            get { return _geometryType; }
            internal set { _geometryType = value; }
        }

        /// <summary>
        /// List of vertex points
        /// </summary>
        public List<DPoint3d> PointList
        {
            get { return _pointList; }
            internal set { _pointList = value; }
        }

        /// <summary>
        /// Centroid (or midpoint for lines)
        /// </summary>
        public DPoint3d Centroid
        {
            get { return _centroid; }
            internal set { _centroid = value; }
        }

        /// <summary>
        /// Area
        /// </summary>
        public double Area
        {
            get { return _area; }
            internal set { _area = value; }
        }

        /// <summary>
        /// Length
        /// </summary>
        public double Length
        {
            get { return _length; }
            internal set { _length = value; }
        }

        /// <summary>
        /// Itemized properties collection
        /// </summary>
        public ItemPropertyCollection ItemProperties
        {
            get { return _itemProperties; }
            // Unlike the other properties this setter is public, so callers outside the assembly
            // may replace the collection, including with null.
            set { _itemProperties = value; }
        }

        /// <summary>
        /// Create the list and set defaults
        /// </summary>
        public ElementData()
        {
            // Every field starts non-null so callers can add points or properties without
            // checking, even before any geometry is read.
            _pointList = new List<DPoint3d>();
            _geometryType = ShapeGeometryType.None;
            // DPoint3d is a value type, so Centroid and the default origin are copied on each
            // assignment rather than shared.
            _centroid = new DPoint3d();
            _area = 0.0;
            _length = 0.0;
            _itemProperties = new ItemPropertyCollection("");
        }

        /// <summary>
        /// Clone the object
        /// </summary>
        public ElementData Clone()
        {
            // The copy shares the same point list and property collection with this object, so
            // adding points or properties through either one changes both; only the value fields
            // are independent.
            ElementData e = new ElementData
            {
                PointList = _pointList,
                GeometryType = _geometryType,
                Centroid = _centroid,
                Area = _area,
                Length = _length,
                ItemProperties = _itemProperties
            };

            return e;
        }
    }
}
