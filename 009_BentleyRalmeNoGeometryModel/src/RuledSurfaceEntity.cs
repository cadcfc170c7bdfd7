using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.Objects;
using Bentley.GeometryNET;

namespace Bentley.RalmeNo.GeometryModel
    {
    /// <summary>
    /// Defines a surface by a pair of Centerlines.
    /// </summary>
    public class RuledSurfaceEntity : MeshSurfaceEntity
        {
        private IObjectHolder m_fromPointCollection = new ObjectHolder();
        private IObjectHolder m_toPointCollection = new ObjectHolder();

        #region Constructors
        /// <summary>
        /// The base constructor clones the mesh, so the caller keeps sole use of the mesh passed
        /// in.
        /// </summary>
        internal RuledSurfaceEntity(Bentley.RalmeNo.Geometry.MeshElement data)
            : base(data)
        {
        }
        private RuledSurfaceEntity ()
            : base(false)
        {
        }

        protected internal RuledSurfaceEntity(bool assignNewSyncId)
            : base(assignNewSyncId)
        {
        }
        internal static RuledSurfaceEntity Create()
        {
            return new RuledSurfaceEntity();
        }

        /// <summary>
        /// Ctor for creating a ruled surface between two linear point collections on two linears
        /// </summary>
        public RuledSurfaceEntity ( LinearEntity2d elementFrom, LinearPointCollection ptsFrom,
                                    LinearEntity2d elementTo, LinearPointCollection ptsTo )
            : base (true)
            {
            // create linear point collection entities to hand them to the underlying holders.
            LinearPointCollectionEntity fromPointCollectionEntity = new LinearPointCollectionEntity (elementFrom, ptsFrom);
            LinearPointCollectionEntity toPointCollectionEntity = new LinearPointCollectionEntity (elementTo, ptsTo);

            // Each side is held through an object holder; the internal holder properties below can
            // swap the holder itself.
            m_fromPointCollection.ObjectReference = fromPointCollectionEntity;
            m_toPointCollection.ObjectReference = toPointCollectionEntity;
            }

        public RuledSurfaceEntity (LinearEntity2d elementFrom, DPoint3d[] ptsFrom,
                                   LinearEntity2d elementTo, DPoint3d[] ptsTo)
            : base(true)
            {
            // create linear point collection entities to hand them to the underlying holders.
            LinearPointCollectionEntity fromPointCollectionEntity = new LinearPointCollectionEntity (elementFrom, ptsFrom);
            LinearPointCollectionEntity toPointCollectionEntity = new LinearPointCollectionEntity (elementTo, ptsTo);

            m_fromPointCollection.ObjectReference = fromPointCollectionEntity;
            m_toPointCollection.ObjectReference = toPointCollectionEntity;
                }
        #endregion
        /// <summary>
        /// Get the points of the obj that forms the originating ("from") side of the of the ruled surface.
        /// </summary>
        public LinearPointCollectionEntity FromPointCollectionEntity
        {
            // Returns null if the holder's reference is not a LinearPointCollectionEntity.
            get {return m_fromPointCollection.ObjectReference as LinearPointCollectionEntity; }
            set { m_fromPointCollection.ObjectReference = value; }
        }

        /// <summary>
        /// Get the points of the obj that forms the far ("to") side of the of the ruled surface.
        /// </summary>
        public LinearPointCollectionEntity ToPointCollectionEntity
        {
            get {return m_toPointCollection.ObjectReference as LinearPointCollectionEntity; }
            set { m_toPointCollection.ObjectReference = value; }
        }

        internal IObjectHolder FromPointCollectionEntityHolder
        {
            get { return m_fromPointCollection; }
            set { m_fromPointCollection = value; }
        }

        internal IObjectHolder ToPointCollectionEntityHolder
        {
            get { return m_toPointCollection; }
            set { m_toPointCollection = value; }
        }
    }
}
