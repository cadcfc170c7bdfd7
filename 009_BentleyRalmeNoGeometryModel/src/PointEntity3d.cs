namespace Bentley.RalmeNo.GeometryModel
	{
	using Bentley.ECObjects.Instance;
    using System.Collections;
	
	/// <summary>
	/// Represents a point Entity stored in a model space. 
	/// this point entity stores a status indicating it is 3d.
	/// </summary>
	public class PointEntity3d : PointEntity2d
        {
        #region Private storage

        private Bentley.RalmeNo.Objects.IObjectHolder m_pointGroupHolder = new Bentley.RalmeNo.Objects.ObjectHolder();
        private IList m_dtmPropertiesLink = new ArrayList();
        private Bentley.RalmeNo.Objects.IObjectHolder m_parentPointEntity2dInPlanHolder = new Bentley.RalmeNo.Objects.ObjectHolder();
        #endregion

        #region Construction

        /// <summary>
        /// Initializes a new instance of the <see cref="PointEntity3d"/> class at the given coordinates.
        /// </summary>
        /// <param name="coordinates">The 3-dimensional point, with Z = elevation.</param>
        protected PointEntity3d(Bentley.GeometryNET.DPoint3d coordinates) : base(coordinates)
            {
            }

        /// <summary>
        /// Initializes a new instance of the <see cref="PointEntity3d"/> class.
        /// </summary>
        /// <param name="assignNewSyncId">if set to <c>true</c> [assign new sync id].</param>
        protected PointEntity3d(bool assignNewSyncId) : base(assignNewSyncId)
            {
            }


        /// <summary>
        /// Initializes a new instance of the <see cref="PointEntity3d"/> class as a dummy.
        /// </summary>
        private PointEntity3d() : base(false)
            {
            }


        /// <summary>
        /// Creates a new instance.
        /// </summary>
        /// <returns>
        /// A <see cref="PointEntity3d"/>.
        /// </returns>
        internal static PointEntity3d Create()
            {
            return new PointEntity3d();
            }


        /// <summary>
        /// Creates a new instance.
        /// </summary>
        /// <param name="coordinates">The coordinates.</param>
        /// <returns>
        /// A <see cref="PointEntity3d"/>.
        /// </returns>
        internal static PointEntity3d Create(Bentley.GeometryNET.DPoint3d coordinates)
            {
            return new PointEntity3d(coordinates);
            }

        #endregion

        #region Properties

        /// <summary>
        /// Gets the elevation (Z) of the point.
        /// </summary>
        /// <value>
        /// The value of Z in the point's coordinates.
        /// </value>
        public double Elevation
            {
            get { return this.m_geometryProxy.GetCoordinates().Z; }
            }

        /// <summary>
        /// Gets the parent active point entity 2D in plan.
        /// </summary>
        /// <value>
        /// The parent active point entity 2D in plan.
        /// </value>
        public PointEntity2dInPlan ParentActivePointEntity2dInPlan
            {
            get { return this.m_parentPointEntity2dInPlanHolder.ObjectReference as PointEntity2dInPlan; }
            }

        public bool IsPointGroupPoint
            {
            get
                {
                // True once a group reference is defined, even if it does not resolve to a
                // PointGroup.
                return m_pointGroupHolder.IsReferenceDefined;
                }
            }

        internal Bentley.RalmeNo.Objects.IObjectHolder ParentActivePointEntity2dInPlanHolder
            {
            get
                {
                return m_parentPointEntity2dInPlanHolder;
                }
            set
                {
                m_parentPointEntity2dInPlanHolder = value;
                }
            }

        internal IList DTMPropertiesLink
            {
            get
                {
                return m_dtmPropertiesLink;
                }
            set
                {
                m_dtmPropertiesLink = value;
                }
            }

        internal Bentley.RalmeNo.Objects.IObjectHolder PointGroupHolder
            {
            get { return m_pointGroupHolder; }
            set { m_pointGroupHolder = value;}
            }

        /// <summary>
        /// Gets the point group that owns this 3D point.
        /// </summary>
        public PointGroup PointGroup
            {
            get
                {
                if (m_pointGroupHolder != null)
                    return m_pointGroupHolder.ObjectReference as PointGroup;
                else
                    return null;
                }
            }

        protected override bool IsEmbeddedInSomethingElseThanComponent
            {
            get
                {
                // Membership in a point group counts as embedding, so grouped points are handled
                // like embedded entities.
                return base.IsEmbeddedInSomethingElseThanComponent || m_pointGroupHolder.ObjectReference != null;
                }
            }

        protected override bool AllowItemType(Bentley.ECObjects.Instance.IECInstance itemType)
            {
            // Item types already on the plan parent are refused, so a type is not attached to both
            // points.
            if (this.ParentActivePointEntity2dInPlan != null && this.ParentActivePointEntity2dInPlan.ContainsItemTypeOfType(itemType.ClassDefinition))
                return false;

            return true;
            }

        /// <summary>
        /// With a plan parent, rotation is read from and written to that parent; this point's own
        /// rotation is then not used.
        /// </summary>
        public override double Rotation
            {
            get
                {
                if (this.ParentActivePointEntity2dInPlan != null)
                    return this.ParentActivePointEntity2dInPlan.Rotation;
                else
                    return base.Rotation;
                }
            set
                {
                if (this.ParentActivePointEntity2dInPlan != null)
                    this.ParentActivePointEntity2dInPlan.Rotation = value;
                else
                    base.Rotation = value;
                }
            }

        #endregion
        }
	}
