using Bentley.ECObjects;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Metadata;
using Bentley.ECObjects.Schema;
using Bentley.GeometryNET;

namespace Bentley.RalmeNo.Objects
    {
    /// <summary>
    /// Definition of a CLR IEC type class that can hold a reference to a DPoint3d.
    /// </summary>
    public class DPoint3dReference
        {
        /// <summary>
        /// The DPoint3d reference.
        /// </summary>
        public DPoint3d Coordinates { get; private set; }

        /// <summary>
        /// Constructor
        /// </summary>
        /// <param name="pt">The point to hold.</param>
        public DPoint3dReference (DPoint3d pt)
            {
            Coordinates = pt;
            }
        }
    }
