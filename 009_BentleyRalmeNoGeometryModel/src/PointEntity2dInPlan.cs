using System.Collections.Generic;

using Bentley.Exceptions;
using Bentley.ECObjects.Schema;

using Bentley.GeometryNET;
using Bentley.TerrainModelNET;
using Bentley.DgnPlatformNET.Elements;

using Bentley.RalmeNo.Geometry;
using Bentley.RalmeNo.Geometry.ScalableMesh;
using Bentley.RalmeNo.LinearGeometry;

using Bentley.RalmeNo.Dgn;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using BE = Bentley.RalmeNo.Objects.ObjectExtensionMethods;
using Bentley.RalmeNo.Geometry.Services;
using System;
using Bentley.Civil.RoadwayDesigner.Interface;

namespace Bentley.RalmeNo.GeometryModel
{
    /// <summary>
    /// Represents a 2d point that lives in the plan
    /// </summary>
    public class PointEntity2dInPlan : PointEntity2d
    {        
        /// <summary>
        /// Holds the point list object
        /// </summary>
        IObjectHolder m_pointListHolder = new ObjectHolder();

        /// <summary>
        /// Holds the Active3dByPlanElevationRuleHolder object
        /// </summary>
        IObjectHolder m_active3dByPlanElevationRuleHolder = new ObjectHolder();

        /// <summary>
        /// Holds the associated PointEntity3d
        /// </summary>
        IObjectHolder m_activePointEntity3dHolder = new ObjectHolder();

        /// <summary>
        /// Holds the PointEntity when absolute rotation is not in use
        /// </summary>
        IObjectHolder m_relativeRotationRuleHolder = new ObjectHolder();

        /// <summary>
        /// Stores the absolute rotation of the point
        /// </summary>
        private double m_rotation;

        /// <summary>
        /// Stores the point description
        /// </summary>
        private string m_description;

        /// <summary>
        /// Constructor - intended for internal use only
        /// </summary>
        protected PointEntity2dInPlan(DPoint3d coordinates)
            : base(coordinates)
        {
            // Points created with coordinates are tagged Normal here, the same class
            // PointOrderedList.Add forces on its members.
            GeometryClass = GeometryClass.Normal;
        }

        /// <summary>
        /// Default Constructor
        /// </summary>
        private PointEntity2dInPlan()
            : base(false)
        {
            // The parameterless path passes false so no new sync id is assigned, and still tags
            // the point as Normal geometry.
            GeometryClass = GeometryClass.Normal;
        }

        /// <summary>
        /// Alternate Constructor
        /// </summary>
        protected PointEntity2dInPlan(bool assignNewSyncId)
            : base(assignNewSyncId)
        {
        }

        /// <summary>
        /// Constructor.  No parameters are required.
        /// </summary>
        internal static PointEntity2dInPlan Create()
        {
            return new PointEntity2dInPlan();
        }

        /// <summary>
        /// Constructor.
        /// </summary>
        internal static PointEntity2dInPlan Create(DPoint3d coordinates)
        {
            return new PointEntity2dInPlan(coordinates);
        }

        /// <summary>
        /// Get or Set Active PointEntity3d
        /// </summary>
        public PointEntity3d ActivePointEntity3d
        {
            get
            {
                // Returns null when the holder is empty or holds something other than a
                // PointEntity3d.
                return ActivePointEntity3dHolder.ObjectReference as PointEntity3d;
            }
            // The 3D point is marked as a representation of this plan point before it is stored,
            // so the link exists before the holder sees it; a null value throws here, before the
            // holder is touched.
            internal set
            {
                // Set the representation
                value.SetRepresentionOf(this);

                //  Set the active point entity holder
                ActivePointEntity3dHolder.ObjectReference = value;
            }
        }

        /// <summary>
        /// Gets the elevation of the point based on a Active3dByPlanElevationRule rule
        /// </summary>
        public double Elevation
        {
            get
            {
                // NaN, not zero, means no elevation rule is attached, so callers can tell an unset
                // elevation from an elevation of 0.
                if (m_active3dByPlanElevationRuleHolder.ObjectReference != null)
                    return (m_active3dByPlanElevationRuleHolder.ObjectReference as Active3dByPlanElevationRule).ActiveElevation;
                return double.NaN;
            }
        }

        /// <summary>
        /// Gets the point's parent PointOrderedList (null if not part of one)
        /// </summary>
        public PointOrderedList PointList
        {
            get
            {
                return m_pointListHolder.ObjectReference as PointOrderedList;
            }
        }

        /// <summary>
        /// Indicates whether or not this point is part of a point list
        /// </summary>
        public bool IsInPointList
        {
            get
            {
                return m_pointListHolder.IsReferenceDefined;
            }
        }

        /// <summary>
        /// Indicates whether or not absolute rotation is in use
        /// </summary>
        public bool AbsoluteAngle
        {
            get
            {
                // Absolute rotation applies whenever there is no relative rule or the rule has no
                // linear entity; a rule with a null entity still counts as absolute.
                if (CurrentRelativeRotationRule?.LinearEntity != null)
                    return false;
                else
                    return true;
                
            }
        }

        /// <summary>
        /// Holds the absolute rotation value
        /// </summary>
        public double AbsoluteRotation
        {
            get
            {
                return m_rotation;
            }
        }

        /// <summary>
        /// Gets or Sets the absolute or relative rotation of the 2d point depending on the Rule it holds
        /// </summary>
        public override double Rotation
        {
            get
            {
                if (CurrentRelativeRotationRule?.LinearEntity?.BaseGeometry != null)
                {
                    // The tangent is taken where the point projects perpendicularly onto the
                    // reference geometry; a null result (no projection) falls back to the stored
                    // rotation.
                    LinearPoint tangent = CurrentRelativeRotationRule.LinearEntity.BaseGeometry.ProjectPointOnPerpendicular(Coordinates);
                    if (tangent != null)
                    {
                        // Both angles are brought into the positive range before adding so the sum
                        // is consistent, and the quarter turn is subtracted so a stored rotation
                        // of 0 lies perpendicular to the tangent. Example: stored 0 with tangent
                        // π/2 gives 0 + π/2 − π/2 = 0.
                        double rotationNormalized = Angle.NormalizeRadiansToPositive(m_rotation);
                        double tangentNormalized = Angle.NormalizeRadiansToPositive(tangent.TangentDirection);
                        return Angle.NormalizeRadiansAroundZero(rotationNormalized + tangentNormalized - (Math.PI / 2.0));
                    }
                }
                // With no usable relative reference the stored value is returned unchanged, which
                // is then an absolute rotation.
                return m_rotation;
            }
            set
            {
                // The setter stores the raw value in both places; in relative mode it is an
                // offset, and the getter combines it with the tangent on each read.
                m_rotation = value;
                base.Rotation = value;
            }
        }

        /// <summary>
        /// Holds the associated entity name
        /// </summary>
        public string RotationReference
        {
            get
            {
                return CurrentRelativeRotationRule?.LinearEntity?.Name;
            }
        }

        /// <summary>
        /// Gets or Sets the point description
        /// </summary>
        public string Description
        {
            get
            {
                return m_description;
            }
            set
            {
                m_description = value;
            }
        }

        #region Package methods

        /// <summary>
        /// Get or Set the Active3dByPlanElevationRuleHolder
        /// </summary>
        internal IObjectHolder Active3dByPlanElevationRuleHolder
        {
            get
            {
                return m_active3dByPlanElevationRuleHolder;
            }
            set
            {
                m_active3dByPlanElevationRuleHolder = value;
            }
        }

        /// <summary>
        /// Gets or Sets the ActivePointEntity3dHolder
        /// </summary>
        internal IObjectHolder ActivePointEntity3dHolder
        {
            get
            {
                return m_activePointEntity3dHolder;
            }
            set
            {
                m_activePointEntity3dHolder = value;
            }
        }


        /// <summary>
        /// Gets or Sets the PointListHolder
        /// </summary>
        internal IObjectHolder PointListHolder
        {
            get
            {
                return m_pointListHolder;
            }
            set
            {
                m_pointListHolder = value;
            }
        }

        #endregion

        #region Overridden Methods

        /// <summary>
        /// Get the entities that will be deleted when deleting this entity (but only those that will not be deleted through the normal 
        /// delete mechanism - i.e. only nonFeaturizedEntities)
        /// </summary>
        /// <returns></returns>
        public override IEnumerable<Entity> GetEntitiesThatWillBeDeletedWithMe()
        {
            // Only the derived 3D point is listed; when no 3D point exists the sequence is empty.
            if (ActivePointEntity3d != null)
                yield return ActivePointEntity3d;
        }

        /// <summary>
        /// Sets the active elevation for this point
        /// </summary>
        /// <param name="elevation"></param>
        public void SetActiveElevation(double elevation)
        {
            // An existing rule is updated in place, so repeated calls keep the same rule and 3D
            // point instead of creating new ones.
            if (CurrentActive3dByPlanElevationRule != null)
            {
                CurrentActive3dByPlanElevationRule.SetActiveElevation(elevation);
                return;
            }
            // Create the holder rule and add to the point
            this.GeometricSpace.GeometricModel.CreateThreeDSpaceIfNotExist();
            Active3dByPlanElevationRule rule = new Active3dByPlanElevationRule(elevation);
            
            Active3dByPlanElevationRuleHolder.ObjectReference = rule;

            // The rule is stored in its holder before the 3D point is created from it, and the 3D
            // point holder is set straight through the holder, bypassing the ActivePointEntity3d
            // setter.
            ActivePointEntity3dHolder.ObjectReference = Active3dByPlanElevationRule.CreatePointEntity3d(this, rule);
        }

        /// <summary>
        /// Clears the active elevation for this point
        /// </summary>
        public void ClearActiveElevation()
        {
            // Only the rule reference is cleared; the 3D point holder is not touched, so
            // ActivePointEntity3d can remain set while Elevation returns NaN.
            Active3dByPlanElevationRuleHolder.ObjectReference = null;
        }

        /// <summary>
        /// Indicates whether or not anything owns this point
        /// </summary>
        protected override bool IsEmbeddedInSomethingElseThanComponent
        {
            get
            {
                // Membership in a point list counts as being owned, in addition to whatever the
                // base class already counts.
                return base.IsEmbeddedInSomethingElseThanComponent || m_pointListHolder.ObjectReference != null;
            }
        }

        /// <summary>
        /// Sets the absolute rotation
        /// </summary>
        public void SetRotation(double rotation)
        {
            Rotation =  rotation;
        }

        /// <summary>
        /// Sets the linear entity used as reference for the rotation of this point
        /// </summary>
        public void SetRelativeRotationEntity( LinearEntity2dInPlan entity)
        {
            // A new relative rule is only created for a non-null entity; once a rule exists,
            // passing null hands null to that rule rather than removing it.
            if (CurrentRelativeRotationRule == null && entity != null)
            {
                // If one doesn't already exist, we'll create one here
                ObjectExtensionMethods.CreateCallback<Pnt2dRelativeRotationRule> createCallback = () => { return new Pnt2dRelativeRotationRule(entity, this); };
                // The rule is created in the same object space as this point, through the
                // callback.
                ObjectExtensionMethods.CreateInSameObjectSpace(this, createCallback);
            }
            else if (CurrentRelativeRotationRule != null)
            {
                CurrentRelativeRotationRule.SetLinearEntity(entity);
            }
        }

        /// <summary>
        /// Gets whether or not to allow the specified item type to be added to the entity from UMF.  Subclasses may override to limit part types they allow.
        /// </summary>
        /// <param name="itemType">The itemType in question</param>
        /// <returns>True if the item type is allowed to be added to this entity, false otherwise</returns>
        protected override bool AllowItemType(ECObjects.Instance.IECInstance itemType)
        {
            // An item type is refused when the derived 3D point already carries an item of that
            // class, so one item type is not attached to both the plan point and its 3D point.
            if (ActivePointEntity3d != null && ActivePointEntity3d.ContainsItemTypeOfType(itemType.ClassDefinition))
                return false;
            return true;
        }

        private Active3dByPlanElevationRule CurrentActive3dByPlanElevationRule
        {
            get
            {
                return Active3dByPlanElevationRuleHolder.ObjectReference as Active3dByPlanElevationRule;
            }
        }

        private Pnt2dRelativeRotationRule CurrentRelativeRotationRule
        {
            get
            {
                // The first Pnt2dRelativeRotationRule found among the mandatory impacting rules
                // wins; any later ones are ignored.
                foreach (Model.EnhancedRule rule in this.MandatoryImpactingRules)
                {
                    Pnt2dRelativeRotationRule relativeRotationRule = rule as Pnt2dRelativeRotationRule;
                    if (relativeRotationRule != null)
                        return relativeRotationRule;
                }
                return null;
            }
        }

        /// <summary>
        /// Returns the linear entity used for rotation
        /// </summary>
        public LinearEntity2dInPlan RotationReferenceEntity
        {
            get
            {
                return CurrentRelativeRotationRule?.LinearEntity;
            }
        }

        #endregion
    }
}
