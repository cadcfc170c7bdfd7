/*
 * Ties a corridor to a surface-boolean rule: the corridor's exported linear and surface entities
 * are the cuttees, and the boolean results among the targets are matched back to them by name.
 * ConstructTarget hands off to AddTargetEntityToCorridor. For each cuttee that has a matching
 * result, that method queues a tag for the result on the corridor and sets the source to
 * Construction; a surface cuttee without a match gets a display class taken from the corridor
 * rule's settings. OnPreEvaluation and OnPostEvaluate share the m_killItself flag. The first sets
 * it when a relationship on this rule is deleted and no cutters remain; the second then deletes
 * the rule and resets the display classes of the corridor's entities.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Bentley.RalmeNo.Geometry;
using Bentley.RalmeNo.TerrainModel;
using Bentley.RalmeNo.Objects.Rule;
using Bentley.TerrainModelNET;
using static Bentley.RalmeNo.Model.EnhancedRule;
using Bentley.RalmeNo.Objects.Data;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Repository;
using Bentley.RalmeNo.Model;
using Bentley.EC.Persistence;

namespace Bentley.RalmeNo.GeometryModel
    {
    public class BooleanCorridorBySurfaceRule : BooleanBySurfaceRule
        {
        /// <summary>
        /// Tag under which the corridor is stored as a mandatory reference; CorridorReference reads
        /// it back by the same value.
        /// </summary>
        enum ReferenceTags : uint
            {
            ReferenceCorridor = 10
            }

        protected BooleanCorridorBySurfaceRule() { }

        internal static BooleanCorridorBySurfaceRule Create() { return new BooleanCorridorBySurfaceRule(); }

        public BooleanCorridorBySurfaceRule(CivilModel civilModel, RoadwayDesigner.Corridor corridor, SurfaceEntity booleanCutter, IObjectTracker objectSpace)
            : base(civilModel, booleanCutter, objectSpace)
            {
            // With a null corridor no reference is added under ReferenceCorridor, so later
            // corridor lookups find nothing.
            if (null != corridor)
                AddMandatoryReferenceEntity((uint)ReferenceTags.ReferenceCorridor, corridor);
            }
        public RoadwayDesigner.Corridor CorridorReference //Input of this rule
            {
            get { return GetReferenceEntity<RoadwayDesigner.Corridor>((uint)ReferenceTags.ReferenceCorridor); }
            }

        private void AddTargetEntityToCorridor(IObjectTracker objectSpace)
            {
            // CorridorReference must be set here, because it supplies both the rule settings and,
            // through BooleanCutteeReferences, the entities walked below. A corridor whose
            // BaseRule is not a CorridorRule, or whose rule has no Settings, leaves setting null.
            GeometryModel.RoadwayDesigner.CorridorRule rule = CorridorReference.BaseRule as GeometryModel.RoadwayDesigner.CorridorRule;

            GeometryModel.ContentManagement.CorridorObjectSettings setting = null;
            if (null != rule && null != rule.Settings)
                setting = rule.Settings;

            // Each fallback class starts as Normal and becomes Construction only when a non-null
            // setting turns the matching display flag off; for example, TopMeshDisplay false makes
            // topSurfaceClass Construction. With setting null, all four stay Normal.
            GeometryClass lin3dClass = GeometryClass.Normal;
            if (null != setting && !setting.LinearFeaturesDisplay)
                lin3dClass = GeometryClass.Construction;

            GeometryClass surfaceClass = GeometryClass.Normal;
            if (null != setting && !setting.ComponentsDisplay)
                surfaceClass = GeometryClass.Construction;

            GeometryClass topSurfaceClass = GeometryClass.Normal;
            if (null != setting && !setting.TopMeshDisplay)
                topSurfaceClass = GeometryClass.Construction;

            GeometryClass innerSurfaceClass = GeometryClass.Normal;
            if (null != setting && !setting.BottomMeshDisplay)
                innerSurfaceClass = GeometryClass.Construction;

            // Entities without a GeometricComponentRelationEmbedding are left untouched, and
            // surfaces are also left untouched while m_booleanOpException is true.
            foreach (GeometricEntity entity in this.BooleanCutteeReferences)
                {
                LinearEntity3d lin3d = entity as LinearEntity3d;
                SurfaceEntity surfaceEntity = entity as SurfaceEntity;
                string tag = "";
                bool isTopMesh = false;
                bool isBottomMesh = false;
                bool isWebSurface = false;

                if (null != lin3d && null != lin3d.GeometricComponentRelationEmbedding)
                    {
                    // The boolean result for a cuttee is found among the targets by the cuttee's
                    // own name, so the result and its source must share a name exactly.
                    LinearEntity3d SourceLin = GetTargetEntityByName(lin3d.Name) as LinearEntity3d;

                    if (null != SourceLin && BooleanEnabled)
                        {
                        // Each relation type, plain or already boolean, maps to its boolean
                        // counterpart, so running this again over an already tagged entity yields
                        // the same tag; types outside the four groups get the generic linear
                        // boolean tag.
                        tag = RoadwayDesigner.Corridor.LinearEntity3dBooleanTag;

                        if (lin3d.GeometricComponentRelationEmbedding.Type == RoadwayDesigner.Corridor.LinearEntity3dTopBottomTag || lin3d.GeometricComponentRelationEmbedding.Type == RoadwayDesigner.Corridor.LinearEntity3dTopBottomBooleanTag)
                            tag = RoadwayDesigner.Corridor.LinearEntity3dTopBottomBooleanTag;
                        else if (lin3d.GeometricComponentRelationEmbedding.Type == RoadwayDesigner.Corridor.LinearEntity3dTopTag || lin3d.GeometricComponentRelationEmbedding.Type == RoadwayDesigner.Corridor.LinearEntity3dTopBooleanTag)
                            tag = RoadwayDesigner.Corridor.LinearEntity3dTopBooleanTag;
                        else if (lin3d.GeometricComponentRelationEmbedding.Type == RoadwayDesigner.Corridor.LinearEntity3dBottomTag || lin3d.GeometricComponentRelationEmbedding.Type == RoadwayDesigner.Corridor.LinearEntity3dBottomBooleanTag)
                            tag = RoadwayDesigner.Corridor.LinearEntity3dBottomBooleanTag;
                        else if (lin3d.GeometricComponentRelationEmbedding.Type == RoadwayDesigner.Corridor.LinearEntity3dNullTag || lin3d.GeometricComponentRelationEmbedding.Type == RoadwayDesigner.Corridor.LinearEntity3dNullBooleanTag)
                            tag = RoadwayDesigner.Corridor.LinearEntity3dNullBooleanTag;
                        else
                            tag = RoadwayDesigner.Corridor.LinearEntity3dBooleanTag;                        
                        

                        // The tag is only queued on the corridor here and takes effect in
                        // ExecuteTagLin3dEntities after the loop; the source line is then set to
                        // Construction.
                        CorridorReference.AddTagLin3dEntity(SourceLin, tag);
                        lin3d.GeometryClass = GeometryClass.Construction;
                        }
                    else
                        {
                        lin3d.GeometryClass = lin3dClass;
                        lin3d.GeometryClass = GeometryClass.Construction;
                        }
                    }
                else if (null != surfaceEntity && null != surfaceEntity.GeometricComponentRelationEmbedding && (m_booleanOpException == false))
                    {
                    // Default tag: surface types outside the listed groups keep it. The hidden-top
                    // type also gets this plain boolean tag but is flagged as top mesh, so without
                    // a result it takes topSurfaceClass.
                    tag = RoadwayDesigner.Corridor.SurfaceEntityBooleanTag;
                         
                    if (surfaceEntity.GeometricComponentRelationEmbedding.Type == RoadwayDesigner.Corridor.SurfaceEntityTag || surfaceEntity.GeometricComponentRelationEmbedding.Type == RoadwayDesigner.Corridor.SurfaceEntityBooleanTag || surfaceEntity.GeometricComponentRelationEmbedding.Type == RoadwayDesigner.Corridor.HiddenSurfaceEntityTopTag)
                        {
                        if(surfaceEntity.GeometricComponentRelationEmbedding.Type == RoadwayDesigner.Corridor.HiddenSurfaceEntityTopTag)
                            isTopMesh = true;
                        tag = RoadwayDesigner.Corridor.SurfaceEntityBooleanTag;
                        }
                    else if (surfaceEntity.GeometricComponentRelationEmbedding.Type == RoadwayDesigner.Corridor.SurfaceEntityTopTag || surfaceEntity.GeometricComponentRelationEmbedding.Type == RoadwayDesigner.Corridor.SurfaceEntityTopBooleanTag)
                        {
                        isTopMesh = true;
                        tag = RoadwayDesigner.Corridor.SurfaceEntityTopBooleanTag;
                        }
                    else if (surfaceEntity.GeometricComponentRelationEmbedding.Type == RoadwayDesigner.Corridor.SurfaceEntityBottomTag || surfaceEntity.GeometricComponentRelationEmbedding.Type == RoadwayDesigner.Corridor.SurfaceEntityBottomBooleanTag)
                        {
                        isBottomMesh = true;
                        tag = RoadwayDesigner.Corridor.SurfaceEntityBottomBooleanTag; 
                        }

                    // Meshes named exactly "Outer Mesh" or "Inside Mesh" count as web surfaces;
                    // without a result they become Construction unless they were already flagged
                    // as top or bottom.
                    if (surfaceEntity.Name.Equals("Outer Mesh") || surfaceEntity.Name.Equals("Inside Mesh"))
                        isWebSurface = true;

                    SurfaceEntity SourceSurface = GetTargetEntityByName(surfaceEntity.Name) as SurfaceEntity;
                    if (null != SourceSurface && this.BooleanEnabled)
                        {                        
                        MeshSurfaceEntity corrSurface = surfaceEntity as MeshSurfaceEntity;
                        MeshSurfaceEntity terrainSurface = SourceSurface as MeshSurfaceEntity;
                        // Station range and description are copied from the corridor mesh to the
                        // result only when both are MeshSurfaceEntity; a hidden-top source makes
                        // the result Construction, and any other source makes it Normal.
                        if (null != terrainSurface && null != corrSurface)
                            {
                            terrainSurface.StartStation = corrSurface.StartStation;
                            terrainSurface.EndStation = corrSurface.EndStation;
                            terrainSurface.Description = corrSurface.Description;
                            if (corrSurface.GeometricComponentRelationEmbedding.Type == RoadwayDesigner.Corridor.HiddenSurfaceEntityTopTag)
                                terrainSurface.GeometryClass = GeometryClass.Construction;
                            else
                                terrainSurface.GeometryClass = GeometryClass.Normal;
                            }

                        // Queued like the linear case and applied by ExecuteTagSurfaceEntities
                        // after the loop.
                        CorridorReference.AddTagSurfaceEntity(SourceSurface, tag);
                        surfaceEntity.GeometryClass = GeometryClass.Construction;
                        }
                    else if (isTopMesh)
                        surfaceEntity.GeometryClass = topSurfaceClass;
                    else if (isBottomMesh)
                        surfaceEntity.GeometryClass = innerSurfaceClass;
                    else if (isWebSurface)
                        surfaceEntity.GeometryClass = GeometryClass.Construction;
                    else
                        surfaceEntity.GeometryClass = surfaceClass;
                    }
                }

            // The queued tags are applied once, surfaces before linear entities.
            CorridorReference.ExecuteTagSurfaceEntities();
            CorridorReference.ExecuteTagLin3dEntities();
            } 
      
        /// <summary>
        /// Returns true only when the given surface, run as a Difference boolean against the
        /// clipper of one of the corridor's "Outer Mesh" cuttees, yields a boolean surface; it
        /// stops at the first such mesh. A null input, or no Outer Mesh among the cuttees, gives
        /// false. The resulting surface is only tested for null and is not kept.
        /// </summary>
        public bool TryBooleanSurface(GeometricSpace geometricSpace, Entity surfaceEntity)
            {
            var geometricValue = ClippingStatus.ERROR;

            if (BooleanEnabled)
                {
                if (null != surfaceEntity)
                    {
                    // The single input surface is wrapped in a one-entry name set keyed by its
                    // Name before being handed to the clipper.
                    SurfaceEntity entityDTM = surfaceEntity as SurfaceEntity;
                    SurfaceEntityNameSet entitysDTM = new SurfaceEntityNameSet();
                    entitysDTM.Add(entityDTM.Name, entityDTM);

                    foreach (GeometricEntity dtmEntity in this.BooleanCutteeReferences)
                        {
                        MeshSurfaceEntity InputEntity = dtmEntity as MeshSurfaceEntity;
                        if (null != entityDTM && null != InputEntity && InputEntity.Name.Equals("Outer Mesh"))
                            {
                            IncrementalSurfaceClipper clipper = InputEntity.GetSurfaceClipper();
                            clipper.Boolean(entitysDTM, SurfaceEntityBooleanMethod.Difference);
                            if (null != clipper.GetBooleanSurfaceEntity())
                                {
                                geometricValue = ClippingStatus.SUCCESS;
                                break;
                                }
                            }
                        }
                    }
                }

            return (geometricValue == ClippingStatus.SUCCESS);
            }

        /// <summary>
        /// Mesh surface and 3D linear targets are matched by name; a target of another type is
        /// passed over.
        /// </summary>
        private Entity GetTargetEntityByName(string entityName)
            {
            // The first match in TargetEntities order wins, so duplicate names resolve to the
            // earliest; null is returned when no mesh or 3D linear target carries the name.
            foreach (Entity entity in TargetEntities)
                {
                MeshSurfaceEntity meshTarget = entity as MeshSurfaceEntity;
                LinearEntity3d linTarget = entity as LinearEntity3d;
                if ((null != meshTarget && meshTarget.Name == entityName) || (null != linTarget && linTarget.Name == entityName))
                    return entity;
                }
            return null;
            }

        public override IEnumerable<GeometricEntity> BooleanCutteeReferences
            {
            get
                {
                // Without a corridor there are no cuttees, and null is returned rather than an
                // empty sequence.
                if (CorridorReference != null)
                    return CorridorReference.GetGeometricEntitiesForExport();
                else
                    return null;
                }
            }

        /// <summary>
        /// Always true for this rule, so the BooleanEnabled checks in AddTargetEntityToCorridor and
        /// TryBooleanSurface never block.
        /// </summary>
        public override bool BooleanEnabled
            {
            get { return true; }
            }

        protected override TargetEvaluationStatus OnPreEvaluation(IObjectTracker objectSpace, IEnumerable<ObjectChangeInfo> changeEvents)
            {
            // Self-deletion is requested only when a relationship change on this rule is a
            // deletion and no boolean cutter references remain; the deletion itself waits for
            // OnPostEvaluate. Evaluation is accepted in every case.
            foreach (ObjectChangeInfo changeEvent in changeEvents)
                {
                if (changeEvent.CLRObject == this && changeEvent.IsOnRelationship
                    && changeEvent.RelationshipChangeInfo.Action == ChangeSetElementState.Deleted &&
                    this.BooleanCutterReferences.ToList().Count == 0)
                    {
                    m_killItself = true;
                    break;
                    }
                }

            return TargetEvaluationStatus.Accepted;
            }
        protected override void OnPostEvaluate(IObjectTracker objectSpace, IEnumerable<ObjectChangeInfo> changeEvents)
            {
            // On self-deletion the corridor's entities get fixed classes back: linear entities
            // Normal, the two web meshes and hidden-top surfaces Construction, and other surfaces
            // Normal. The corridor settings used in AddTargetEntityToCorridor are not consulted
            // here, and each entity is persisted on its own.
            if (m_killItself)
                {
                objectSpace.MarkForDeletion(this);

                foreach (GeometricEntity entity in CorridorReference.GetGeometricEntitiesForExport())
                    {
                    LinearEntity3d lin3d = entity as LinearEntity3d;
                    SurfaceEntity surfaceEntity = entity as SurfaceEntity;
                    if (null != lin3d)
                        {
                        entity.GeometryClass = GeometryClass.Normal;
                        }
                    else if (null != surfaceEntity)
                        {
                        if (surfaceEntity.Name.Equals("Outer Mesh") || surfaceEntity.Name.Equals("Inside Mesh"))
                            entity.GeometryClass = GeometryClass.Construction;
                        else if (null != surfaceEntity.GeometricComponentRelationEmbedding && surfaceEntity.GeometricComponentRelationEmbedding.Type == RoadwayDesigner.Corridor.HiddenSurfaceEntityTopTag)
                            entity.GeometryClass = GeometryClass.Construction;
                        else
                            entity.GeometryClass = GeometryClass.Normal;
                        }
                    objectSpace.PersistChanges(entity);
                    }
                }
            }

        protected override void ConstructTarget()
            {
            // m_activeSpace comes from the base rule; all the target wiring happens in
            // AddTargetEntityToCorridor.
            AddTargetEntityToCorridor(m_activeSpace);
            }
        } 
    }
