using System;
using System.Collections.Generic;
using System.Linq;
using Bentley.RalmeNo.Geometry.ParametricCell;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Objects.Data;
using Bentley.RalmeNo.Formatting;
using Bentley.RalmeNo.GeometryModel.ContentManagement;
using Bentley.RalmeNo.GeometryModel.Rail;

namespace Bentley.RalmeNo.GeometryModel.RoadwayDesigner
{
    ///<summary>
    ///Rule containing corridor features that the corridor must always pass through.
    ///Class have access methods to define additional constraints on the behavior
    ///of the resulting corridor.  This class is being reviewed for end-application
    ///accessibility
    ///</summary>
    public sealed class PointControlRule : BaseCorridorElementRule
    {
        /// <summary>
        /// The only constructor without arguments is private, so code outside the class goes
        /// through Create.
        /// </summary>
        private PointControlRule()
        {
        }

        internal static PointControlRule Create()
        {
            return new PointControlRule();
        }

        /// <summary>
        /// The partial horizontal and the point control go to the base rule; every other reference
        /// is attached later through the Set methods.
        /// </summary>
        internal PointControlRule(CivilModel civilModel, PointControl pointControl, LinearEntity partialHorizontal)
            : base(civilModel, partialHorizontal, pointControl)
        {

        }

        ///<summary>
        /// Reference plan entity for superelevation diagram
        ///</summary>
        public LinearEntity ReferencePlanEntity
        {
            get { return GetReferenceEntity<LinearEntity>((uint)ReferenceTag.ReferencePlanEntity); }
        }

        /// <summary>
        /// With null and an existing reference, the reference is removed. With an entity and an
        /// existing reference, it is replaced. With an entity and no reference, it is added as
        /// mandatory. With null and no reference, nothing happens.
        /// </summary>
        public void SetReferencePlanEntity(LinearEntity linearEntity)
        {
            if (linearEntity == null && ReferencePlanEntity != null)
            {
                RemoveReferenceEntity((uint)ReferenceTag.ReferencePlanEntity, ReferencePlanEntity);
            }
            else if (linearEntity != null && ReferencePlanEntity != null)
            {
                ReplaceReferenceEntity((uint)ReferenceTag.ReferencePlanEntity, ReferencePlanEntity, linearEntity);
            }
            else if (linearEntity != null)
            {
                AddMandatoryReferenceEntity((uint)ReferenceTag.ReferencePlanEntity, linearEntity);
            }
        }
        ///<summary>
        /// Reference profile entity for superelevation diagram
        ///</summary>
        public ProfileEntity ReferenceProfileEntity
        {
            get { return GetReferenceEntity<ProfileEntity>((uint)ReferenceTag.ReferenceProfileEntity); }
        }

        /// <summary>
        /// Null always removes, even when no profile is currently referenced. Otherwise the
        /// reference is replaced first.
        /// </summary>
        public void SetReferenceProfileEntity(ProfileEntity profileEntity)
        {
            if (profileEntity == null)
            {
                RemoveReferenceEntity((uint)ReferenceTag.ReferenceProfileEntity, ReferenceProfileEntity);
            }
            else
            {
                ReplaceReferenceEntity((uint)ReferenceTag.ReferenceProfileEntity, ReferenceProfileEntity, profileEntity);
                //Adds if this is the first time assignment
                if (ReferenceProfileEntity == null)
                    AddMandatoryReferenceEntity((uint)ReferenceTag.ReferenceProfileEntity, profileEntity);
            }
        }

        ///<summary>
        /// Reference feature
        ///</summary>
        public LinearEntity ReferenceFeature
        {
            get { return GetReferenceEntity<LinearEntity>((uint)ReferenceTag.ReferenceFeature); }
        }

        /// <summary>
        /// Follows the same remove, replace or add pattern as SetReferencePlanEntity.
        /// </summary>
        public void SetReferenceFeature(LinearEntity linearEntity)
        {
            if (linearEntity == null && ReferenceFeature != null)
            {
                RemoveReferenceEntity((uint)ReferenceTag.ReferenceFeature, ReferenceFeature);
            }
            else if (linearEntity != null && ReferenceFeature != null)
            {
                ReplaceReferenceEntity((uint)ReferenceTag.ReferenceFeature, ReferenceFeature, linearEntity);
            }
            else if (linearEntity != null)
            {
                AddMandatoryReferenceEntity((uint)ReferenceTag.ReferenceFeature, linearEntity);
            }
        }

        ///<summary> Returns an object of type <see cref="Bentley.RalmeNo.GeometryModel.SuperElevation.SuperElevationNamedEntity"/> from the target of a reference.
        /// </summary>
        public Bentley.RalmeNo.GeometryModel.SuperElevation.SuperElevationNamedEntity ReferenceSuperElevationNamedEntity
        {
            get { return GetReferenceEntity<Bentley.RalmeNo.GeometryModel.SuperElevation.SuperElevationNamedEntity>((uint)ReferenceTag.ReferenceSuperElevationNamedEntity); }
        }

        ///<summary> Sets ReferenceSuperElevationNamedEntity to point to the input <paramref name="entity"/> of type <see cref="Bentley.RalmeNo.GeometryModel.SuperElevation.SuperElevationNamedEntity"/>.
        /// </summary>
        public void SetReferenceSuperElevationNamedEntity(Bentley.RalmeNo.GeometryModel.SuperElevation.SuperElevationNamedEntity entity)
        {
            if (entity == null && ReferenceSuperElevationNamedEntity != null)
            {
                RemoveReferenceEntity((uint)ReferenceTag.ReferenceSuperElevationNamedEntity, ReferenceSuperElevationNamedEntity);
            }
            else if (entity != null && ReferenceSuperElevationNamedEntity != null)
            {
                ReplaceReferenceEntity((uint)ReferenceTag.ReferenceSuperElevationNamedEntity, ReferenceSuperElevationNamedEntity, entity);
            }
            else if (entity != null)
            {
                AddMandatoryReferenceEntity((uint)ReferenceTag.ReferenceSuperElevationNamedEntity, entity);
            }
        }

        ///<summary> Returns an object of type <see cref="Bentley.RalmeNo.GeometryModel.Rail.CantEntity"/> from the target of a reference.
        /// </summary>
        public Bentley.RalmeNo.GeometryModel.Rail.CantEntity ReferenceCantEntity
        {
            get { return GetReferenceEntity<Bentley.RalmeNo.GeometryModel.Rail.CantEntity>((uint)ReferenceTag.ReferenceCantEntity); }
        }

        ///<summary> Sets ReferenceCantEntity to point to the input <paramref name="entity"/> of type <see cref="Bentley.RalmeNo.GeometryModel.Rail.CantEntity"/>.
        /// </summary>
        public void SetReferenceCantEntity(Bentley.RalmeNo.GeometryModel.Rail.CantEntity entity)
        {
            if (entity == null && ReferenceCantEntity != null)
            {
                RemoveReferenceEntity((uint)ReferenceTag.ReferenceCantEntity, ReferenceCantEntity);
            }
            else if (entity != null && ReferenceCantEntity != null)
            {
                ReplaceReferenceEntity((uint)ReferenceTag.ReferenceCantEntity, ReferenceCantEntity, entity);
            }
            else if (entity != null)
            {
                AddMandatoryReferenceEntity((uint)ReferenceTag.ReferenceCantEntity, entity);
            }
        }

        ///<summary> Returns an object of type <see cref="Bentley.RalmeNo.GeometryModel.Corridor"/> from the target of a reference.
        /// </summary>
        /// <remarks>
        /// hidden(Not Exposed Through API Surface) : Reference to the CorridorDefinition that contains this PointControl.
        ///</remarks>
        public Corridor ReferenceCorridor
        {
            get { return GetReferenceEntity<Corridor>((uint)ReferenceTag.ReferenceCorridor); }
        }

        ///<summary> Sets ReferenceCorridor to point to the input <paramref name="entity"/> of type <see cref="Bentley.RalmeNo.GeometryModel.Corridor"/>.
        /// </summary>
        /// <remarks>
        /// hidden(Not Exposed Through API Surface) : Reference to the CorridorDefinition that contains this PointControl.
        ///</remarks>
        public void SetReferenceCorridor(Corridor entity)
        {
            if (entity == null && ReferenceCorridor != null)
            {
                RemoveReferenceEntity((uint)ReferenceTag.ReferenceCorridor, ReferenceCorridor);
            }
            else if (entity != null && ReferenceCorridor != null)
            {
                ReplaceReferenceEntity((uint)ReferenceTag.ReferenceCorridor, ReferenceCorridor, entity);
            }
            else if (entity != null)
            {
                AddMandatoryReferenceEntity((uint)ReferenceTag.ReferenceCorridor, entity);
            }
        }

        ///<summary> Returns an object of type <see cref="Bentley.RalmeNo.ContentManagementModel.ObjectSettings"/> from the target of a reference.
        /// </summary>
        public Bentley.RalmeNo.ContentManagementModel.ObjectSettings ReferenceFeatureDefinition
        {
            get { return GetReferenceEntity<Bentley.RalmeNo.ContentManagementModel.ObjectSettings>((uint)ReferenceTag.ReferenceFeatureDefinition); }
        }

        ///<summary> Sets ReferenceFeatureDefinition to point to the input <paramref name="entity"/> of type <see cref="Bentley.RalmeNo.ContentManagementModel.ObjectSettings"/>.
        /// </summary>
        public void SetReferenceFeatureDefinition(Bentley.RalmeNo.ContentManagementModel.ObjectSettings entity)
        {
            if (entity == null && ReferenceFeatureDefinition != null)
            {
                RemoveReferenceEntity((uint)ReferenceTag.ReferenceFeatureDefinition, ReferenceFeatureDefinition);
            }
            else if (entity != null && ReferenceFeatureDefinition != null)
            {
                ReplaceReferenceEntity((uint)ReferenceTag.ReferenceFeatureDefinition, ReferenceFeatureDefinition, entity);
            }
            else if (entity != null)
            {
                AddMandatoryReferenceEntity((uint)ReferenceTag.ReferenceFeatureDefinition, entity);
            }
        }

        ///<summary> Returns an object of type <see cref="Bentley.RalmeNo.GeometryModel.RoadwayDesigner.CurveWidening"/> from the target of a reference.
        /// </summary>
        public CurveWidening ReferenceCurveWidening
        {
            get { return GetReferenceEntity<CurveWidening>((uint)ReferenceTag.ReferenceCurveWidening); }
        }

        ///<summary> Sets ReferenceCurveWidening to point to the input <paramref name="curveWidening"/> of type <see cref="Bentley.RalmeNo.GeometryModel.RoadwayDesigner.CurveWidening"/>.
        /// </summary>
        public void SetReferenceCurveWidening(CurveWidening curveWidening)
        {
            if (curveWidening == null && ReferenceCurveWidening != null)
            {
                RemoveReferenceEntity((uint)ReferenceTag.ReferenceCurveWidening, ReferenceCurveWidening);
            }
            else if (curveWidening != null && ReferenceCurveWidening != null)
            {
                ReplaceReferenceEntity((uint)ReferenceTag.ReferenceCurveWidening, ReferenceCurveWidening, curveWidening);
            }
            else if (curveWidening != null)
            {
                AddMandatoryReferenceEntity((uint)ReferenceTag.ReferenceCurveWidening, curveWidening);
            }
        }
        /// <summary>
        /// Decides whether a change in the model must re-trigger this rule. If the base rule
        /// reports no impact, deleted links to dependencies are still checked. If the base rule
        /// reports an impact, changes inside the owning corridor are filtered out unless they touch
        /// a referenced entity.
        /// </summary>
        protected override bool HasImpact(Bentley.RalmeNo.Objects.ObjectChangeInfo changeInfo)
        {
            bool hasImpact = base.HasImpact(changeInfo);
            // If the base class does not care then it is probably not our object changing, but the dependent objects could have changed.
            // 1.Test if  we're deleting the relationship between the reference super elevation and this point control rule
            // 2.Test if we're deleting the super elevation named entity
            if (!hasImpact)
            {
                bool changedDependency = false;
                // A deleted relationship on a point control rule counts only when its target is a
                // kind of entity this rule depends on.
                if (changeInfo.ObjectType == typeof(PointControlRule))
                {
                    if (changeInfo.Action == Bentley.EC.Persistence.ChangeSetElementState.Deleted)
                    {
                        RelationshipChangeInfo info = null;
                        // The relationship change may arrive directly or wrapped in an embedded
                        // object change; both forms are unwrapped here.
                        if (changeInfo.IsOnRelationship)
                        {
                            info = changeInfo.RelationshipChangeInfo;
                        }
                        else if (changeInfo.IsOnEmbedded && changeInfo.EmbeddedObjectChange.IsOnRelationship)
                        {
                            info = changeInfo.EmbeddedObjectChange.RelationshipChangeInfo;
                        }

                        if (info != null)
                        {
                            Type targetType = info.TargetType;
                            // A relationship without a target type can't be matched, so it is
                            // treated as no impact.
                            if (null != targetType)
                            {
                                // LinearEntity is tested with IsSubclassOf, so a target whose type
                                // is exactly LinearEntity does not match. The other types must
                                // match exactly.
                                if (   targetType.IsSubclassOf(typeof(LinearEntity))
                                    || targetType == typeof(ProfileEntity)
                                    || targetType == typeof(Corridor)
                                    || targetType == typeof(Bentley.RalmeNo.GeometryModel.SuperElevation.SuperElevationNamedEntity)
                                    || targetType == typeof(Bentley.RalmeNo.GeometryModel.Rail.CantEntity)
                                    || targetType == typeof(Bentley.RalmeNo.GeometryModel.ContentManagement.LinearGeometryAspect)
                                    || targetType == typeof(Bentley.RalmeNo.Model.TimeStampedRuleInterest)
                                   )
                                {
                                    changedDependency = true;
                                }
                            }
                        }
                    }
                }
                else if (changeInfo.ObjectType == typeof(Bentley.RalmeNo.GeometryModel.SuperElevation.SuperElevationNamedEntity))
                {
                    // The super elevation diagram changed.  Check to see if we are the rule that owns it.
                    if (changeInfo.Action == Bentley.EC.Persistence.ChangeSetElementState.Deleted && changeInfo.IsOnEmbedded && changeInfo.EmbeddedObjectChange != null && changeInfo.EmbeddedObjectChange.ObjectType == typeof(Bentley.RalmeNo.GeometryModel.SuperElevation.SuperElevationNamedEntityRule))
                    {
                        changedDependency = true;
                    }
                }
                else if (changeInfo.ObjectType == typeof(Bentley.RalmeNo.GeometryModel.Rail.CantEntity))
                {
                    // Works like the superelevation case: only the deletion of a cant entity
                    // embedded in a cant rule counts.
                    if (changeInfo.Action == Bentley.EC.Persistence.ChangeSetElementState.Deleted && changeInfo.IsOnEmbedded && changeInfo.EmbeddedObjectChange != null && changeInfo.EmbeddedObjectChange.ObjectType == typeof(Bentley.RalmeNo.GeometryModel.Rail.CantRule))
                    {
                        changedDependency = true;
                    }
                }
                if (changedDependency)
                {
                    hasImpact = true;
                }
            }
            else
            {
                // A change whose object is not a GeometricEntity always keeps the impact. So does
                // a change to an entity outside ReferenceCorridor.
                GeometricEntity geometricEntity = changeInfo.CLRObject as GeometricEntity;
                // Ignore changes to entities embedded in the corridor unless they are one of the referenced entities.
                hasImpact = (geometricEntity == null
                    || geometricEntity.EmbeddingComponent != ReferenceCorridor
                    || geometricEntity == ReferenceFeature
                    || geometricEntity == ReferencePartialHorizontal
                    || geometricEntity == ReferencePlanEntity
                    || geometricEntity == ReferenceProfileEntity
                    );
            }
            return hasImpact;
        }

        /// <summary>
        /// Lets the iterator below reach the base property. base calls can't be made directly from
        /// inside an iterator block.
        /// </summary>
        private IEnumerable<Entity> GetBaseInternalReferencedEntities()
        {
            return base.InternalReferencedEntities;
        }

        internal override void DoNotInheritFromBaseCorridorElementRuleInAnOutsideAssembly()
        {
        }

        protected override IEnumerable<Entity> InternalReferencedEntities
        {
            get
            {
                // When a curve widening is referenced, the rule yields no referenced entities at
                // all.
                if (ReferenceCurveWidening != null)
                {
                   //do nothing, since this is dependent
                }
                else
                {
                    // The corridor is filtered out of the base references. Every other base
                    // reference is passed through unchanged.
                    foreach (Entity entity in GetBaseInternalReferencedEntities())
                    {
                        //Exclude the corridor from being an internal referenced entity (the corridor's XML does not
                        //know about any rules in the corridor definition.
                        if (!(entity is Corridor))
                            yield return entity;
                    }

                    // Only non-null references are yielded, so callers never see null entries.
                    if (ReferencePlanEntity != null)
                        yield return ReferencePlanEntity;

                    if (ReferenceProfileEntity != null)
                        yield return ReferenceProfileEntity;

                    if (ReferenceFeature != null)
                        yield return ReferenceFeature;

                    if (ReferenceFeatureDefinition != null)
                        yield return ReferenceFeatureDefinition;

                    if (ReferenceCurveWidening != null)
                        yield return ReferenceCurveWidening;

                    if (ReferenceSuperElevationNamedEntity != null)
                        yield return ReferenceSuperElevationNamedEntity;
                }
            }
        }

        protected override void CheckIntegrity(ModelIntegrityReport report)
        {
        }

        /// <summary>
        /// These values are cast to uint and used as reference tags. A getter and its setter must
        /// use the same tag, and no two references may share one.
        /// </summary>
        private enum ReferenceTag
        {
            ReferencePlanEntity = 2, ReferenceProfileEntity = 3, ReferenceFeature = 4, ReferenceSuperElevationNamedEntity = 5, 
            ReferenceCorridor = 6, ReferenceFeatureDefinition = 7, ReferenceCurveWidening = 8, ReferenceCantEntity = 9,
        }
    }
}
