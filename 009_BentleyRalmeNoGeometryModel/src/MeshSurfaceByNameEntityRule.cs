/*
 * Builds one mesh surface target by uniting a set of referenced surfaces, some of them with their
 * face orientation reversed. References are stored under two tags, reversed or not, after
 * SelectReferenceEntity narrows a corridor to its named raw surface; DTM and mesh entities are
 * taken as they are. CreateSurfaceEntity copies every reference, flips the reversed ones and
 * unites them. CreateTargetSurface makes that result the owned target when the rule is built, and
 * UpdataTargetSurface copies a rebuilt surface into the existing target on each evaluation.
 * Changes to DTM entities do not trigger re-evaluation, and a rule left with no references deletes
 * itself.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Bentley.RalmeNo.Geometry;
using Bentley.RalmeNo.Model;
using static Bentley.RalmeNo.Model.EnhancedRule;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Objects.Data;
using Bentley.RalmeNo.Objects.Rule;
using Bentley.RalmeNo.Repository;
using Bentley.RalmeNo.TerrainModel;
using Bentley.EC.Persistence;
using Bentley.GeometryNET;
using Bentley.TerrainModelNET;

namespace Bentley.RalmeNo.GeometryModel
    {
    #region  === MeshSurfaceByNameEntityRule  === 
    public class MeshSurfaceByNameEntityRule : BaseGeometricRule
        {
        /// <summary>
        /// References are split by tag: those under ReferenceReverseNameEntity have their faces
        /// reversed before the union.
        /// </summary>
        internal enum ReferenceTag : uint
            {
            ReferenceNotReverseNameEntity = 1,
            ReferenceReverseNameEntity = 2
            }

        private enum TargetTags : uint
            {
            TargetGeometry = 1
            }

        protected MeshSurfaceByNameEntityRule() { }
        internal static MeshSurfaceByNameEntityRule Create() { return new MeshSurfaceByNameEntityRule(); }

        #region  === Constructor === 
        /// <summary>
        /// surfaceName and isReverses are read at the same index as entities, so when given they
        /// need at least as many items; null lists mean an empty name and not reversed. A null or
        /// empty entities list leaves the rule with neither references nor a target.
        /// </summary>
        public MeshSurfaceByNameEntityRule(CivilModel civilModel, GeometricSpace geomSpace, List<MeshSurfaceEntity> entities, List<string> surfaceName, List<bool> isReverses)
            : base(civilModel)
            {
            if (null == entities || entities.Count == 0)
                return;

            for (int i = 0; i < entities.Count; i++)
                AddReferenceEntity(entities[i], null != surfaceName ? surfaceName[i] : string.Empty, (null != isReverses) ? isReverses[i] : false);

            CreateTargetSurface(geomSpace);
            }

        /// <summary>
        /// A null entity leaves the rule with neither references nor a target.
        /// </summary>
        public MeshSurfaceByNameEntityRule(CivilModel civilModel, GeometricSpace geomSpace, Entity entity, string surfaceName, bool breverse)
            : base(civilModel)
            {
            if (null == entity)
                return;

            AddReferenceEntity(entity, surfaceName, breverse);
            CreateTargetSurface(geomSpace);
            }
        #endregion


        #region  === BaseRule Data Members === 
        public IEnumerable<Entity> ReverseReferencedEntities
            {
            get { return GetReferenceEntities<Entity>((uint)ReferenceTag.ReferenceReverseNameEntity); }
            }

        public IEnumerable<Entity> NOTReverseReferencedEntities
            {
            get { return GetReferenceEntities<Entity>((uint)ReferenceTag.ReferenceNotReverseNameEntity); }
            }

        public MeshSurfaceEntity TargetMeshSurface
            {
            get { return TargetEntity as MeshSurfaceEntity; }
            }

        public override GeometricEntity TargetGeometricEntity
            {
            get { return this.TargetMeshSurface; }
            }
        #endregion

        #region  === BaseGeometricRule Data Members === 
        protected override uint TargetEntityTag
            {
            get { return (uint)TargetTags.TargetGeometry; }
            }
        #endregion

        #region  === Public Methods === 
        /// <summary>
        /// A corridor resolves to the raw surface whose name equals surfaceName. The loop does not
        /// stop at a match, so with duplicate names the last one wins, and with no match the result
        /// is null. DTM and mesh entities ignore surfaceName; any other type gives null.
        /// </summary>
        private Entity SelectReferenceEntity(Entity entity, string surfaceName)
            {
            Entity result = null;
            if (entity is RoadwayDesigner.Corridor)
                {
                foreach (MeshSurfaceEntity surface in (entity as RoadwayDesigner.Corridor).GetRawSurfaceEntities())
                    {
                    if (null != surface && surface.Name.Equals(surfaceName))
                        result = surface; 
                    }
                }
            else if (entity is DTMEntity)
                result = entity;
            else if (entity is MeshSurfaceEntity)
                result = entity;

            return result;
            }
        private void CreateTargetSurface(GeometricSpace geometricSpace)
            {
            // The target is set only when the built surface is a MeshSurfaceEntity; a null result,
            // as with no references, leaves the rule without a target.
            MeshSurfaceEntity meshSurfaceEntity = this.CreateSurfaceEntity() as MeshSurfaceEntity;
            if (null != meshSurfaceEntity)
                {
                meshSurfaceEntity.GeometricSpace = geometricSpace;
                SetOwnedTargetEntity(meshSurfaceEntity);
                }
            }

        /// <summary>
        /// Geometry and representation are copied into the existing target rather than replacing
        /// it; nothing changes when no target exists or no surface is built.
        /// </summary>
        private void UpdataTargetSurface()
            {
            MeshSurfaceEntity meshSurfaceEntity = this.CreateSurfaceEntity() as MeshSurfaceEntity;
            if (null != meshSurfaceEntity)
                {
                if (null != this.TargetMeshSurface)
                    {
                    this.TargetMeshSurface.AssignGeometry(meshSurfaceEntity.Surface);
                    this.TargetMeshSurface.SetRepresentionOf(meshSurfaceEntity);
                    }
                }
            }

        private SurfaceEntity CreateSurfaceEntity()
            {

            // The first copy built becomes the clipper base and the rest are collected for the
            // union; not-reversed references are visited first, so one of them is the base
            // whenever any exist.
            List<SurfaceEntity> unitSurfaceEntity = new List<SurfaceEntity>();
            SurfaceEntity firstSurface = null;

            foreach (Entity entity in this.NOTReverseReferencedEntities)
                {
                MeshSurfaceEntity unitSurface = null;
                if (entity is MeshSurfaceEntity)
                    {
                    // Mesh references are cloned and DTM references are meshed from their
                    // polyface, so later changes such as the class and the reversal apply to the
                    // copies; each copy is InternalConstruction.
                    unitSurface = (entity as MeshSurfaceEntity).Clone() as MeshSurfaceEntity;
                    unitSurface.GeometryClass = GeometryClass.InternalConstruction;
                    }
                else if (entity is DTMEntity)
                    {
                    DTMEntity tinSurface = entity as DTMEntity;
                    MeshElement meshElement = new MeshElement(Bentley.RalmeNo.TerrainModel.CivilDTM.CreatePolyface(tinSurface.DTM));
                    unitSurface = (tinSurface.GeometricSpace as ThreeDSpace).GetMeshSurfaceEntityFactory().CreateMeshSurfaceEntity(meshElement);
                    unitSurface.GeometryClass = GeometryClass.InternalConstruction;
                    }

                if (null == firstSurface)
                    firstSurface = unitSurface;
                else
                    unitSurfaceEntity.Add(unitSurface);
                }

            foreach (Entity entity in this.ReverseReferencedEntities)
                {
                MeshSurfaceEntity unitSurface = null;
                if (entity is MeshSurfaceEntity)
                    {
                    unitSurface = (entity as MeshSurfaceEntity).Clone() as MeshSurfaceEntity;
                    unitSurface.GeometryClass = GeometryClass.InternalConstruction;
                    }
                else if (entity is DTMEntity)
                    {
                    DTMEntity tinSurface = entity as DTMEntity;
                    MeshElement meshElement = new MeshElement(Bentley.RalmeNo.TerrainModel.CivilDTM.CreatePolyface(tinSurface.DTM));
                    unitSurface = (tinSurface.GeometricSpace as ThreeDSpace).GetMeshSurfaceEntityFactory().CreateMeshSurfaceEntity(meshElement);
                    unitSurface.GeometryClass = GeometryClass.InternalConstruction;
                    }
                // Face index order is reversed on the copy, flipping its orientation before it
                // joins the union.
                unitSurface.Surface.Polyface.ReverseIndexesAllFaces(true, false, false, PolyfaceHeader.IndexAction.Negate);
                if (null == firstSurface)
                    firstSurface = unitSurface;
                else
                    unitSurfaceEntity.Add(unitSurface);
                }

            // Example: two plain meshes and one reversed mesh make the first plain copy the base
            // and leave a list of two, which are united with it. With a single reference the list
            // is empty and that copy is returned without a boolean; with none, null is returned. A
            // null union result also falls back to the base alone.
            if (unitSurfaceEntity.Count != 0)
                {
                IncrementalSurfaceClipper surfacerClipper = firstSurface.GetSurfaceClipper();
                surfacerClipper.Boolean(unitSurfaceEntity, SurfaceEntityBooleanMethod.Unite);
                SurfaceEntity compoundSurface = surfacerClipper.GetBooleanSurfaceEntity();
                if (null != compoundSurface)
                    {
                    compoundSurface.GeometryClass = GeometryClass.InternalConstruction;
                    return compoundSurface;
                    }
                }

            return firstSurface;
            }

        /// <summary>
        /// Checks the whole ReferencedEntities set, whatever the tag.
        /// </summary>
        public bool Contains(Entity entity)
            {
            bool hasEntity = false;
            if (ReferencedEntities.Contains(entity))
                hasEntity = true;
            return hasEntity;
            }
        
        public void AddReferenceEntity(Entity entity, string surfaceName, bool breverse)
            {
            if (entity == null)
                return;
            Entity refEntity = SelectReferenceEntity(entity, surfaceName);
            if (null != refEntity)
                {
                // The reverse flag only selects the tag under which the reference is stored.
                if (breverse)
                    AddNotMandatoryReferenceEntity((uint)ReferenceTag.ReferenceReverseNameEntity, refEntity, false);
                else
                    AddNotMandatoryReferenceEntity((uint)ReferenceTag.ReferenceNotReverseNameEntity, refEntity, false);
                }
            }

        public void RemoveSurfaceEntity(Entity entity)
            {
            if (null == entity)
                return;

            // A corridor removes every one of its raw mesh surfaces that is referenced under
            // either tag, not only the one picked by name when it was added.
            if (entity is RoadwayDesigner.Corridor)
                {
                foreach (SurfaceEntity surface in (entity as RoadwayDesigner.Corridor).GetRawSurfaceEntities())
                    {
                    MeshSurfaceEntity meshSurfaceEntity = surface as MeshSurfaceEntity;
                    if (null != meshSurfaceEntity && this.EntityExists(meshSurfaceEntity))
                        base.RemoveReferenceEntity(meshSurfaceEntity);
                    }
                }
            else
                {
                // The name is not needed here, since DTM and mesh entities resolve to themselves
                // and other types give null.
                Entity refEntity = SelectReferenceEntity(entity, string.Empty);
                if (null == refEntity)
                    return;
                if (this.EntityExists(refEntity))
                    base.RemoveReferenceEntity(refEntity);
                }
            }

        /// <summary>
        /// Searches both tags directly, whereas Contains uses ReferencedEntities.
        /// </summary>
        public bool EntityExists(Entity surfaceEntity)
            {
            foreach (Entity refsurface in base.GetReferencedEntities((uint)ReferenceTag.ReferenceReverseNameEntity, InterestSelection.SelectAll, true))
                {
                if (refsurface == surfaceEntity)
                    return true;
                }
            foreach (Entity refsurface in base.GetReferencedEntities((uint)ReferenceTag.ReferenceNotReverseNameEntity, InterestSelection.SelectAll, true))
                {
                if (refsurface == surfaceEntity)
                    return true;
                }

            return false;
            }
        #endregion

        #region  === BaseRule Override === 
        /// <summary>
        /// Changes to a DTMEntity never count as impact, so editing a referenced DTM alone does not
        /// rebuild the target.
        /// </summary>
        protected override bool HasImpact(ObjectChangeInfo changeInfo)
            {
            if (changeInfo.CLRObject is DTMEntity)
                return false;

            return base.HasImpact(changeInfo);
            }
        #endregion

        #region  === BaseRule Override === 
        protected override void CheckIntegrity(ModelIntegrityReport report)
            {
            if (this.ReferencedEntities.Count() == 0)
                report.AddLog(true, this, " : ReferenceEntity is empty.");

            if (null == this.TargetEntity)
                report.AddLog(true, this, " : Missing TargetSurfaceEntity.");
            }

        /// <summary>
        /// A rule with no references marks itself for deletion instead of rebuilding; otherwise the
        /// target is refreshed in place. The rule is then persisted when an object space is given.
        /// </summary>
        protected override void EvaluateTarget(IObjectTracker objectSpace)
            {
            if (this.ReferenceCount == 0)
                {
                objectSpace.MarkForDeletion(this);
                }
            else
                {
                this.UpdataTargetSurface();
                }
            if (null != objectSpace)
                objectSpace.PersistChanges(this);
            }

        #endregion
        }
    #endregion
    }
