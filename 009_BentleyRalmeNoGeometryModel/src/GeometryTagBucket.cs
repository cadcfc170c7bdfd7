namespace Bentley.RalmeNo.GeometryModel
    {
    /// <summary>
    /// Pair of a source index and a geometry tag
    /// </summary>
    public class GeometryTagBucket
        {
        private GeometryTag m_geometryTag;
        /// <summary>
        /// Starts at -1, but the only constructor always overwrites it.
        /// </summary>
        private int m_sourceIndex = -1;

        /// <summary>
        /// Creates a new geometry tag bucket, with the given index and geometry tag
        /// </summary>
        /// <param name="index"></param>
        /// <param name="geometryTag"></param>
        public GeometryTagBucket(int index, GeometryTag geometryTag)
            {
            // The index is stored as given; the bucket has no setters, so its values are fixed
            // once built.
            m_sourceIndex = index;
            m_geometryTag = geometryTag;
            }

        /// <summary>
        /// Gets the tag of the bucket
        /// </summary>
        public GeometryTag GeometryTag
            {
            get
                {
                return m_geometryTag;
                }
            }

        /// <summary>
        /// Gets the index of the bucket
        /// </summary>
        public int SourceIndex
            {
            get
                {
                return m_sourceIndex;
                }
            }
        };
    }
