using System.Collections.Generic;
using Bentley.Exceptions;

using Bentley.GeometryNET;

using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Application;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.GeometryModel.ContentManagement;
using Bentley.RalmeNo.Objects.RuleManagement;

namespace Bentley.RalmeNo.GeometryModel
{
    /// <summary>
    /// Represents the base class for all PointEntities
    /// </summary>
    public abstract class PointFeaturizedEntity : GeometricEntity
    {
        /// <summary>
        /// Constructor
        /// </summary>
        protected PointFeaturizedEntity(bool assignNewSyncId)
            : base(assignNewSyncId)
        {
        }

        ///<inheritdoc cref="Bentley.RalmeNo.Model.FeaturizedEntity.ApplicationFeatureDefinitionType"/>
        public override System.Type ApplicationFeatureDefinitionType
        {
            // Point entities use PointObjectSettings as their feature definition type.
            get
            {
                return typeof(PointObjectSettings);
            }
        }

        /// <summary>
        /// Returns the reference to an elevation constraint rule (typically an offset rule)
        /// </summary>
        public PointEntity2dElevationByEntityOffsetRule ElevationConstraintRule
        {
            get
            {
                // Returns the first elevation offset rule among all rule references, or null when
                // there is none.
                foreach (IRule rule in this.AllRuleReferences)
                {
                    PointEntity2dElevationByEntityOffsetRule offsetRule = rule as PointEntity2dElevationByEntityOffsetRule;
                    if (offsetRule != null)
                        return offsetRule;
                }
                return null;
            }
        }
    }

    /// <summary>
    /// Represents an ordered list of PointEntities in the plan (order defines 'grouping')
    /// </summary>
    public sealed class PointOrderedList : PointFeaturizedEntity
    {
        /// <summary>
        /// Holds the list of points in the ordered list
        /// </summary>
        private System.Collections.IList m_pointList = new System.Collections.ArrayList();

        /// <summary>
        /// Holds the Active3dsByPlanElevationRule
        /// </summary>
        IObjectHolder m_active3dsByPlanElevationRuleHolder = new ObjectHolder();

        /// <summary>
        /// Holds the Active3dsByPlanRotationRule
        /// </summary>
        IObjectHolder m_active3dsByPlanRotationRuleHolder = new ObjectHolder();

        /// <summary>
        /// Holds the associated PointGroup element reference
        /// </summary>
        IObjectHolder m_active3dPointGroupHolder = new ObjectHolder();

        /// <summary>
        /// Default Constructor
        /// </summary>
        private PointOrderedList()
            : base(false)
        {
        }

        /// <summary>
        /// Alternate Constructor
        /// </summary>
        private PointOrderedList(bool assignNewSyncId)
            : base(assignNewSyncId)
        {
        }

        /// <summary>
        /// Constructor.  No parameters are required.
        /// </summary>
        internal static PointOrderedList Create()
        {
            // Passes false, so no new sync id is assigned on this path.
            return new PointOrderedList();
        }

        /// <summary>
        /// Constructor
        /// </summary>
        private PointOrderedList(System.Collections.Generic.IEnumerable<PointEntity2dInPlan> pointEntities)
            : base(true)
        {
            // Iterate our list of points and add them to this list sequentially
            foreach (PointEntity2dInPlan point in pointEntities)
                Add(point);
        }

        /// <summary>
        /// Constructor
        /// </summary>
        internal static PointOrderedList Create(System.Collections.Generic.IEnumerable<PointEntity2dInPlan> pointEntities)
        {
            return new PointOrderedList(pointEntities);
        }

        /// <summary>
        /// Adds a point to the list
        /// </summary>
        /// <param name="point"></param>
        public void Add(PointEntity2dInPlan point)
        {
            // Ensure the added point has the correct geometry class for this type of object
            point.GeometryClass = GeometryClass.Normal;
            // Each point is marked as a representation of this list and appended at the end, so
            // insertion order is the grouping order; the same point can be added twice.
            point.SetRepresentionOf(this);
            m_pointList.Add(point);
        }

        /// <summary>
        /// Removes a point at the specified index
        /// </summary>
        /// <param name="index"></param>
        public void RemoveAt(int index)
        {
            // Only the list entry is removed; the representation link made in Add is not undone.
            // An out-of-range index throws.
            m_pointList.RemoveAt(index);
        }

        /// <summary>
        /// Gets the point entity at the specified index
        /// </summary>
        public PointEntity2dInPlan GetPointEntityAt(int index)
        {
            // Returns null when the entry at that index is not a PointEntity2dInPlan; an
            // out-of-range index throws.
            return m_pointList[index] as PointEntity2dInPlan;
        }

        /// <summary>
        /// Gets the index of the specified point
        /// </summary>
        public int GetIndexOf(PointEntity2d point)
        {
            // Returns -1 when the point is not in the list.
            return m_pointList.IndexOf(point);
        }

        /// <summary>
        /// Number of points in the point ordered list
        /// </summary>
        public int PointCount
        {
            get
            {
                return m_pointList.Count;
            }
        }

        /// <summary>
        /// Gets or sets the point list - supports serialization
        /// </summary>
        internal System.Collections.IList PointList
        {
            get
            {
                return m_pointList;
            }
            set
            {
                // Replacing the list wholesale bypasses Add, so the points it contains get neither
                // the class nor the representation setup.
                m_pointList = value;
            }
        }

        /// <summary>
        /// Gets PointEntities in the PointList
        /// </summary>
        public IEnumerable<PointEntity2dInPlan> PointEntities
        {
            get
            {
                // The cast is checked on every item, so a list holding anything other than a
                // PointEntity2dInPlan throws during enumeration.
                foreach (PointEntity2dInPlan point in m_pointList)
                    yield return point;
            }
        }

        /// <summary>
        /// Gets the coordinates in the PointList
        /// </summary>
        public IEnumerable<DPoint3d> Coordinates
        {
            get
            {
                foreach (PointEntity2dInPlan point in m_pointList)
                    yield return point.Coordinates;
            }
        }

        ///<inheritdoc cref="Bentley.RalmeNo.Model.Entity.Transform"/>
        public override void Transform(DTransform3d transform)
        {
        }

        /// <summary>
        /// Get or Set the Active3dPointGroup
        /// </summary>
        public PointGroup Active3dPointGroup
        {
            get
            {
                return Active3dPointGroupHolder.ObjectReference as PointGroup;
            }
            internal set
            {
                Active3dPointGroupHolder.ObjectReference = value;
            }
        }

        /// <summary>
        /// Gets the elevation of the point based on a Active3dsByPlanElevationRule rule
        /// </summary>
        public double Elevation
        {
            get
            {
                // NaN means no shared elevation rule is attached.
                if (m_active3dsByPlanElevationRuleHolder.ObjectReference != null)
                    return (m_active3dsByPlanElevationRuleHolder.ObjectReference as Active3dsByPlanElevationRule).ActiveElevation;
                return double.NaN;
            }
        }

        /// <summary>
        /// Sets the active elevation for all points
        /// </summary>
        /// <param name="elevation"></param>
        public void SetActiveElevation(double elevation)
        {
            // An existing shared rule is updated in place instead of being replaced.
            if (CurrentActive3dsByPlanElevationRule != null)
            {
                CurrentActive3dsByPlanElevationRule.SetActiveElevation(elevation);
                return;
            }
            // Create the holder rule and add to the point
            this.GeometricSpace.GeometricModel.CreateThreeDSpaceIfNotExist();
            Active3dsByPlanElevationRule rule = new Active3dsByPlanElevationRule(elevation);
            
            // The rule is stored in its holder before the 3D points are constructed from it.
            Active3dsByPlanElevationRuleHolder.ObjectReference = rule;
            
            // Now create the 3d point group and associate with points and the group
            Active3dsByPlanElevationRule.ConstructPointEntity3ds(this, rule);            
        }

        /// <summary>
        /// Sets the elevation of the mesh. The number and order of points must match the order of points in the PointList for this mesh.
        /// </summary>
        /// <param name="points">The point coordinates</param>
        public void SetElevations(IList<DPoint3d> points)
        {
            // When the counts differ the call returns silently and changes nothing. Example: 5
            // list points and 4 elevations is a no-op.
            if (PointList.Count != points.Count)
                return;
            
            GeometricModel model = GeometricSpace.GeometricModel;
            model.CreateThreeDSpaceIfNotExist();

            IPointGroupFactory pointGroupFactory = model.ThreeDSpace.GetPointGroupFactory();
            IList<PointEntity3d> points3d = new List<PointEntity3d>();

            // Only each input's Z is used, matched to a point by index; the X and Y of the inputs
            // are ignored.
            for (int i = 0; i < points.Count; i++)
            {
                PointEntity2dInPlan point2dInPlan = PointList[i] as PointEntity2dInPlan;
                // Entries that are not plan points are skipped, so the group can hold fewer points
                // than the list.
                if (point2dInPlan != null)
                {
                    point2dInPlan.SetActiveElevation(points[i].Z);
                    points3d.Add(point2dInPlan.ActivePointEntity3d);
                }
            }

            // Setup the PointGroup
            PointGroup pointGroup = pointGroupFactory.CreatePointGroup(points3d);
            pointGroup.SetRepresentionOf(this);
            this.Active3dPointGroup = pointGroup;
        }

        /// <summary>
        /// Sets a reference element for rotation for all contained points
        /// </summary>
        /// <param name="referenceElement"></param>
        public void SetReferenceElementForRotation(LinearEntity2dInPlan referenceElement)
        {
            foreach(var point in PointEntities)
            {
                point.SetRelativeRotationEntity(referenceElement);
            }                        
        }
      
        #region Package methods

        /// <summary>
        /// Get or Set the Active3dsByPlanElevationRuleHolder
        /// </summary>
        internal IObjectHolder Active3dsByPlanElevationRuleHolder
        {
            get
            {
                return m_active3dsByPlanElevationRuleHolder;
            }
            set
            {
                m_active3dsByPlanElevationRuleHolder = value;
            }
        }


        /// <summary>
        /// Gets or Sets the Active3dPointGroupHolder
        /// </summary>
        internal IObjectHolder Active3dPointGroupHolder
        {
            get
            {
                return m_active3dPointGroupHolder;
            }
            set
            {
                m_active3dPointGroupHolder = value;
            }
        }

        #endregion

        #region Private / guts methods

        private Active3dsByPlanElevationRule CurrentActive3dsByPlanElevationRule
        {
            get
            {
                return Active3dsByPlanElevationRuleHolder.ObjectReference as Active3dsByPlanElevationRule;
            }
        }

        #endregion
    }
}
