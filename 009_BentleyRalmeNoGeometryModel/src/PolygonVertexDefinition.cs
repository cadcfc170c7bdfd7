using System;
using Bentley.GeometryNET;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.TerrainModel;

namespace Bentley.RalmeNo.GeometryModel
{
    /// <summary>
    /// One polygon corner: position, per-polygon tag and an added radius; values are set only
    /// inside this assembly.
    /// </summary>
    internal sealed class PolygonVertexDefinition
    {
        #region Constructors

        /// <summary>
        /// Create returns an all-default instance: zero coordinates, tag 0, radius 0 and both flags
        /// false.
        /// </summary>
        private PolygonVertexDefinition() { }

        /// <summary>
        /// Creates a new PolygonVertexDefinition.
        /// </summary>
        /// <returns>A PolygonVertexDefinition.</returns>
        internal static PolygonVertexDefinition Create()
        {
            return new PolygonVertexDefinition();
        }

        ///<summary>
        /// Constructs a new PolygonVertexDefinition.
        /// </summary>
        /// <param name="tag">unique tag per polygon.</param>
        /// <param name="coordinates">vertex coordinates.</param>
        /// <param name="radius">radius at vertex to add to default object radius if set.</param>
        /// <returns>PolygonVertexDefinition.</returns>
        public PolygonVertexDefinition(UInt32 tag, DPoint3d coordinates, Double radius)
        {
            // RuledPoint and RuledRadius are not set here and stay false.
            Tag = tag;
            Coordinates = coordinates;
            Radius = radius;
        }
        #endregion
        /// <summary>
        /// The vertex coordinates.
        /// </summary>
        public DPoint3d Coordinates { get; internal set; }
        /// <summary>
        /// Unique to each polygon.
        /// </summary>
        public UInt32 Tag { get; internal set; }
        /// <summary>
        /// adds radius at vertex to object radius
        /// </summary>
        public Double Radius { get; internal set; }

        public Boolean RuledPoint { get; internal set; }

        public Boolean RuledRadius { get; internal set; }
    }
    
}
