/*
 * Clips a corridor's exported 3D linear features and mesh surfaces against a plan boundary taken
 * from a complex polygon and, optionally, against a 3D mesh, and keeps the results as target
 * entities owned by a deferred rule. Evaluate either runs Clip or, once both the polygon and mesh
 * links have been deleted, marks the rule for deletion and restores each corridor source's display
 * class. Clip reuses earlier clipped targets by matching names and builds a 2D boundary and a
 * punch mesh from the corridor's convex hull intersected with the polygon. It then runs
 * ClippingLoop once per source, in parallel unless that is disabled. Each ClippingLoop call
 * reports new and stale targets through concurrent bags that Clip applies afterward, while one
 * shared spin lock serializes the Boolean steps, corridor tagging and template property copies.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Bentley.DgnPlatformNET;
using Bentley.GeometryNET;
using Bentley.RalmeNo.GeometryModel.ContentManagement;
using Bentley.RalmeNo.GeometryModel.RoadwayDesigner;
using Bentley.RalmeNo.Geometry;
using System.Threading.Tasks;
using Bentley.RalmeNo.Dgn;
using System.Collections.Concurrent;
using Bentley.RalmeNo.LinearGeometry;
using System.Diagnostics;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Objects.RuleManagement;
using Bentley.EC.Persistence;
using System.Threading;
using Helper = Bentley.RalmeNo.Geometry.Helper;

namespace Bentley.RalmeNo.GeometryModel
{
    /// <summary>
    /// The rule links one mandatory corridor and up to two optional clipping sources, a complex
    /// polygon and a mesh surface entity. It owns the clipped copies it creates, all under a single
    /// target tag.
    /// </summary>
    public class ClipCorridorByComplexPolygonRule : EnhancedRule, ICheckIntegrityReporter
    {
        /// <summary>
        /// Keys under which the referenced entities are stored; the third member takes the implicit
        /// value 3, following 1 and 2.
        /// </summary>
        private enum ReferenceTags
        {
            ReferenceCorridor = 1,
            ReferenceComplexPolygon = 2,
            ReferenceMeshSurfaceEntity,
        }

        /// <summary>
        /// Key for the owned clipped targets; every clipped linear or surface copy is added and
        /// removed under this one tag.
        /// </summary>
        private enum TargetTag
        {
            ClippedEntity = 1,
        }

        /// <summary>
        /// Get3DClippingSurfaceNameSet resets this to 0 on each call and then sets it to the sloped
        /// area of the referenced mesh, so no value survives from a previous evaluation. It stays 0
        /// when no mesh is referenced or when the mesh's area is not positive.
        /// </summary>
        protected double m_3dClippingEntityMaxSurfaceArea = 0;
        /// <summary>
        /// Handed to each mesh Boolean clipper as its ForceClosedBooleanMesh option. The field is
        /// protected, so only this class or a derived one can change it from false.
        /// </summary>
        protected bool m_forceClosedBooleanMeshShape = false;

        /// <summary>
        /// Serializes the Boolean operations, corridor tagging, geometry aspect copy and template
        /// property copies that ClippingLoop runs across Parallel.For threads. SpinLock is a
        /// struct, so it must be entered and exited through this field; a copy held in a local
        /// would be a separate lock.
        /// </summary>
        private SpinLock m_criticalSectionClipping = new SpinLock();

        /// <summary>
        /// Adds no references, so an instance built through Create has no corridor, and
        /// CheckIntegrity reports it missing until references exist.
        /// </summary>
        protected ClipCorridorByComplexPolygonRule()
        {
        }

        internal static ClipCorridorByComplexPolygonRule Create()
        {
            return new ClipCorridorByComplexPolygonRule();
        }

        /// <summary>
        /// The corridor is always registered as mandatory, while the polygon and the mesh are each
        /// optional and skipped when null. A rule can therefore clip by polygon, by mesh, or by
        /// both. Passing neither yields a rule that CheckIntegrity flags and that Clip leaves
        /// untouched.
        /// </summary>
        public ClipCorridorByComplexPolygonRule(CivilModel civilModel, Corridor corridor, ComplexPolygon polygon, MeshSurfaceEntity meshSurfaceEntity, IObjectTracker objectSpace) :
            base(civilModel)
        {
            AddMandatoryReferenceEntity((uint)ReferenceTags.ReferenceCorridor, corridor);
            if (polygon != null)
                AddNotMandatoryReferenceEntity((uint)ReferenceTags.ReferenceComplexPolygon, polygon);
            if (meshSurfaceEntity != null)
                AddNotMandatoryReferenceEntity((uint)ReferenceTags.ReferenceMeshSurfaceEntity, meshSurfaceEntity);
        }

        /// <summary>
        /// Each accessor queries the base class by tag on every call rather than holding its own
        /// copy of the reference.
        /// </summary>
        public Corridor CorridorReference { get { return GetReferenceEntity<Corridor>((uint)ReferenceTags.ReferenceCorridor); } }
        public IEnumerable<Entity> CorridorTargetEntities { get { return GetTargetEntities<Entity>((uint)ReferenceTags.ReferenceCorridor); } }
        public ComplexPolygon ComplexPolygonReference { get { return GetReferenceEntity<ComplexPolygon>((uint)ReferenceTags.ReferenceComplexPolygon); } }
        public MeshSurfaceEntity MeshSurfaceEntityReference { get { return GetReferenceEntity<MeshSurfaceEntity>((uint)ReferenceTags.ReferenceMeshSurfaceEntity); } }

        /// <summary>
        /// Adds a polygon or a mesh as a further optional clipping source. Null, an entity already
        /// referenced under either tag, and any other entity type are all ignored, so calling this
        /// twice with the same polygon adds it only once.
        /// </summary>
        public void AddReferenceEntity(Entity entity)
        {
            if (entity == null || EntityExists(entity))
                return;

            if (entity is ComplexPolygon)
                AddNotMandatoryReferenceEntity((uint)ReferenceTags.ReferenceComplexPolygon, entity);
            else if (entity is MeshSurfaceEntity)
                AddNotMandatoryReferenceEntity((uint)ReferenceTags.ReferenceMeshSurfaceEntity, entity);
        }

        /// <summary>
        /// Compares with == across the polygon and mesh reference lists only. The corridor
        /// reference is not searched, so passing the corridor returns false.
        /// </summary>
        public bool EntityExists(Entity refEntity)
        {
            foreach (var ent in GetReferenceEntities((uint)ReferenceTags.ReferenceComplexPolygon))
            {
                if (ent == refEntity)
                    return true;
            }

            foreach (var ent in GetReferenceEntities((uint)ReferenceTags.ReferenceMeshSurfaceEntity))
            {
                if (ent == refEntity)
                    return true;
            }

            return false;
        }

        /// <summary>
        /// Adds the referenced mesh surface entity to the set, keyed by its name. For the fresh set
        /// that Clip passes in, the result has zero or one entry, and Clip reads an empty set as
        /// meaning there is no 3D Boolean step.
        /// </summary>
        private void Get3DClippingSurfaceNameSet(SurfaceEntityNameSet surfaceEntSet)
        {
            m_3dClippingEntityMaxSurfaceArea = 0;
            if (MeshSurfaceEntityReference != null)
            {
                if (MeshSurfaceEntityReference.Surface.SlopedArea > m_3dClippingEntityMaxSurfaceArea)
                    m_3dClippingEntityMaxSurfaceArea = MeshSurfaceEntityReference.Surface.SlopedArea;

                surfaceEntSet.Add(MeshSurfaceEntityReference.Name, MeshSurfaceEntityReference);
            }
        }

        // The basic clipping loop -- uses parallelism
        private void ClippingLoop(Entity entity, QualifiedRelationEmbedding geometricComponentRelationEmbedding, Dictionary<SurfaceEntity, SurfaceEntity> surfaceEntityMap, Dictionary<LinearEntity3d, LinearEntity3d> linearEntityMap,
                                               Corridor corridor, GeometryClass linearGeomClass, GeometryClass nullGeomClass, GeometryClass surfaceGeomClass, GeometryClass topMeshGeomClass, GeometryClass bottomMeshGeomClass,
                                                PolyfaceHeader meshPunch, CurveVector cvBoundaries, SurfaceEntityNameSet sufaceEntSet, GeometricSpace geometricSpace,
                                                    ConcurrentBag<Entity> newTargetEntities, ConcurrentBag<Entity> targetsToRemove, bool bClippingEnabled)
        {
            // Clips one corridor source in four stages: it picks the clipped tag from the source's
            // embedding, runs the 2D boundary clip, runs the 3D Boolean, and then creates or
            // updates the matching target and sets the source's display class. Different calls run
            // at once on different entities. Work on the shared corridor and the Boolean calls
            // goes through m_criticalSectionClipping, and results reach Clip through the
            // concurrent bags. The status starts as ERROR and becomes SUCCESS only when a clipped
            // result is produced.
            ClippingStatus clippingResult = ClippingStatus.ERROR;
            LinearEntity3d linearEntity = entity as LinearEntity3d;
            MeshSurfaceEntity surfaceEntity = entity as MeshSurfaceEntity;
            // Stays empty when the embedding is null, so neither tag branch runs. For a linear
            // source the class then falls back to linearGeomClass, because "" never equals the
            // null clipped tag.
            string entityClippedResultType = "";
            bool isTopSurfaceEntity = false;
            bool isBottomSurfaceEntity = false;

            // The unclipped and the already-clipped form of each embedding type map to the same
            // clipped tag, so reclipping a clipped entity keeps its kind. For example,
            // LinearEntity3dTopTag yields LinearEntity3dTopClippedTag, and any unlisted type
            // yields the plain LinearEntity3dClippedTag.
            if (linearEntity != null && geometricComponentRelationEmbedding != null)
            {
                entityClippedResultType = Corridor.LinearEntity3dClippedTag;
                if (geometricComponentRelationEmbedding.Type == Corridor.LinearEntity3dTopBottomTag || geometricComponentRelationEmbedding.Type == Corridor.LinearEntity3dTopBottomClippedTag)
                    entityClippedResultType = Corridor.LinearEntity3dTopBottomClippedTag;
                else if (geometricComponentRelationEmbedding.Type == Corridor.LinearEntity3dTopTag || geometricComponentRelationEmbedding.Type == Corridor.LinearEntity3dTopClippedTag)
                    entityClippedResultType = Corridor.LinearEntity3dTopClippedTag;
                else if (geometricComponentRelationEmbedding.Type == Corridor.LinearEntity3dBottomTag || geometricComponentRelationEmbedding.Type == Corridor.LinearEntity3dBottomClippedTag)
                    entityClippedResultType = Corridor.LinearEntity3dBottomClippedTag;
                else if (geometricComponentRelationEmbedding.Type == Corridor.LinearEntity3dNullTag || geometricComponentRelationEmbedding.Type == Corridor.LinearEntity3dNullClippedTag)
                    entityClippedResultType = Corridor.LinearEntity3dNullClippedTag;
                else
                    entityClippedResultType = Corridor.LinearEntity3dClippedTag;
            }
            else if (surfaceEntity != null && geometricComponentRelationEmbedding != null)
            {
                entityClippedResultType = Corridor.SurfaceEntityClippedTag;
                // A hidden top surface is tagged as an ordinary clipped surface but still flagged
                // as top, so both its clipped copy and its restored source take topMeshGeomClass.
                // A surface type outside all three groups keeps SurfaceEntityClippedTag with
                // neither flag set.
                if (geometricComponentRelationEmbedding.Type == Corridor.SurfaceEntityTag || geometricComponentRelationEmbedding.Type == Corridor.SurfaceEntityClippedTag || geometricComponentRelationEmbedding.Type == Corridor.HiddenSurfaceEntityTopTag)
                {
                    if(geometricComponentRelationEmbedding.Type == Corridor.HiddenSurfaceEntityTopTag)
                        isTopSurfaceEntity = true;

                    entityClippedResultType = Corridor.SurfaceEntityClippedTag;
                }
                else if (geometricComponentRelationEmbedding.Type == Corridor.SurfaceEntityTopTag || geometricComponentRelationEmbedding.Type == Corridor.SurfaceEntityTopClippedTag)
                {
                    isTopSurfaceEntity = true;
                    entityClippedResultType = Corridor.SurfaceEntityTopClippedTag;
                }
                else if (geometricComponentRelationEmbedding.Type == Corridor.SurfaceEntityBottomTag || geometricComponentRelationEmbedding.Type == Corridor.SurfaceEntityBottomClippedTag)
                {
                    isBottomSurfaceEntity = true;
                    entityClippedResultType = Corridor.SurfaceEntityBottomClippedTag;
                }
            }

            // These record that clipping ran but left no geometry. The final step then hides the
            // source as Construction even though the status is not SUCCESS.
            bool nullClippingPerfomed = false;
            bool nullSurfaceClippingPerfomed = false;

            // With clipping disabled no geometry is produced and clippingResult stays ERROR, so
            // the source only gets its display class restored at the end.
            if (bClippingEnabled)
            {
                // Linear Entity
                if (linearEntity != null)
                {
                    LinearEntity3d clippedLinearEntity = null;
                    // Clip fills this map before any loop starts and it is only read here. Each
                    // source therefore finds the target left by a previous evaluation, or null
                    // when a new target must be made.
                    if (linearEntityMap.ContainsKey(linearEntity))
                    {
                        clippedLinearEntity = linearEntityMap[linearEntity];
                    }

                    // A fresh clipper taken from the source. Without a 2D boundary the Clip call
                    // is skipped, and GetClippingResult is read straight from the unclipped
                    // clipper.
                    IncrementalLinearClipper incrementalClipper = linearEntity.GetLinearClipper;

                    if (cvBoundaries != null)
                        incrementalClipper.Clip(cvBoundaries, LinearEntityClippingMethod.Internal);

                    ClippingResult clippingResult1 = incrementalClipper.GetClippingResult();
                    // The 3D Boolean runs on the 2D result wrapped in a new LinearEntity3d when
                    // there is one, and otherwise on the source's own clipper, so the two steps
                    // compose. The Boolean result replaces clippingResult1 only when it has
                    // geometry, so an empty Boolean leaves the 2D result in place.
                    if (sufaceEntSet != null && sufaceEntSet.Count != 0)
                    {
                        bool lockTaken = false;
                        try
                        {
                            m_criticalSectionClipping.Enter(ref lockTaken);

                            IncrementalLinearClipper incrementalBooleanClipper = null;

                            if (clippingResult1 != null && clippingResult1.ClippedElement != null)
                                incrementalBooleanClipper = new LinearEntity3d(clippingResult1.ClippedElement).GetLinearClipper;
                            else
                                incrementalBooleanClipper = incrementalClipper;

                            // perfom 3d clipping with surface entities that were created for corridor features
                            incrementalBooleanClipper.Boolean(sufaceEntSet, LinearEntityClippingMethod.Internal);

                            if (incrementalBooleanClipper.GetBooleanResult() != null && incrementalBooleanClipper.GetBooleanResult().ClippedElement != null)
                                clippingResult1 = incrementalBooleanClipper.GetBooleanResult();
                        }
                        finally
                        {
                            if (lockTaken)
                                m_criticalSectionClipping.Exit();
                        }
                    }

                    // A result with geometry either becomes a new target or overwrites the matched
                    // one. The name check keeps unnamed results out of the bag that Clip turns
                    // into owned targets, although they are still tagged in the corridor.
                    if (clippingResult1 != null && clippingResult1.ClippedElement != null)
                    {
                        // clippingResult takes the clipper's own status, so the source is hidden
                        // at the end only when that status is SUCCESS.
                        clippingResult = clippingResult1.Status;
                        if (clippedLinearEntity == null)
                        {
                            // The new entity gets the corridor's geometric space and is marked as
                            // a representation of the source. The null clipped tag selects
                            // nullGeomClass, and every other tag selects linearGeomClass.
                            LinearEntity3d newLinearEntity = new LinearEntity3d(clippingResult1.ClippedElement);
                            newLinearEntity.GeometricSpace = geometricSpace;
                            newLinearEntity.SetRepresentionOf(linearEntity);
                            if (newLinearEntity != null)
                            {
                                newLinearEntity.GeometryClass = (entityClippedResultType == Corridor.LinearEntity3dNullClippedTag) ? nullGeomClass : linearGeomClass;
                                if (newLinearEntity.Name != "")
                                    newTargetEntities.Add(newLinearEntity);
                                bool lockTaken = false;
                                try
                                {
                                    m_criticalSectionClipping.Enter(ref lockTaken);
                                    // Tagging changes the shared corridor, so it runs under the
                                    // lock. Clip calls ExecuteTagLin3dEntities once, after every
                                    // loop has finished.
                                    corridor.AddTagLin3dEntity(newLinearEntity, entityClippedResultType);
                                }
                                finally
                                {
                                    if (lockTaken)
                                        m_criticalSectionClipping.Exit();
                                }
                            }
                        }
                        else
                        {
                            // Reusing the matched target keeps its identity and name across
                            // evaluations. Only its geometry, source link, class and template
                            // properties are refreshed.
                            clippedLinearEntity.AssignGeometry(clippingResult1.ClippedElement);
                            clippedLinearEntity.SetRepresentionOf(linearEntity);
                            clippedLinearEntity.GeometryClass = (entityClippedResultType == Corridor.LinearEntity3dNullClippedTag) ? nullGeomClass : linearGeomClass;

                            bool lockTaken = false;
                            try
                            {
                                m_criticalSectionClipping.Enter(ref lockTaken);
                                clippedLinearEntity.GetTemplateProperties().CopyFrom(linearEntity);
                            }
                            finally
                            {
                                if (lockTaken)
                                    m_criticalSectionClipping.Exit();
                            }
                        }
                    }
                    else
                    {
                        // With no clipped geometry, the old target for this source is handed to
                        // Clip for removal. A result whose element is null means the clip left
                        // nothing and sets nullClippingPerfomed, while a null result leaves that
                        // flag clear.
                        if (clippedLinearEntity != null)
                            targetsToRemove.Add(clippedLinearEntity);

                        if (clippingResult1 != null && clippingResult1.ClippedElement == null)
                            nullClippingPerfomed = true;
                    }
                }
                else if (surfaceEntity != null) // SurfaceEntity
                {
                    SurfaceEntity clippedSurfaceEntity = null;
                    if (surfaceEntityMap.ContainsKey(surfaceEntity))
                    {
                        clippedSurfaceEntity = surfaceEntityMap[surfaceEntity];
                    }

                    IncrementalSurfaceClipper incrementalClipper = surfaceEntity.GetSurfaceClipper();

                    SurfaceEntity clippedSurface = null;
                    // Starts true so that, when there is no usable punch mesh, the 3D Boolean
                    // still runs directly on the source surface. It turns false only when a punch
                    // clip runs and reports no clip, and that also skips the Boolean.
                    bool bClippedSurface = true;
                    // perfom boundaries clipping
                    if (meshPunch != null && meshPunch.HasFacets)
                    {
                        bool bPolObjectIsClosed = false;

                        // Any one of the three tests is enough to treat the source as closed, and
                        // the resulting flag is handed to the clipper's Clip call.
                        if (surfaceEntity.IsClosed)
                            bPolObjectIsClosed = true;
                        else if (surfaceEntity?.Surface?.Polyface != null)
                        {
                            // Even if the user didn't check the 'closed' property Polyface 'IsClosedByEdgePairing' will determine if its safe to perform a true boolean
                            if (surfaceEntity.Surface.Polyface.IsClosedByEdgePairing)
                                bPolObjectIsClosed = true;

                            // Bad values of IsClosedByEdgePairing may also result in not performing a true boolean for a whole cut
                            if (surfaceEntity.Surface.PolyfaceVolume > 0)
                                bPolObjectIsClosed = true;
                        }

                        incrementalClipper.Clip(meshPunch, SurfaceEntityClippingMethod.Internal, bPolObjectIsClosed);
                        if (incrementalClipper.HasClip)
                            clippedSurface = incrementalClipper.GetClippedSurfaceEntity();   // we clipped with boundaries
                        else
                            bClippedSurface = false;
                    }

                    // Only set entries that are meshes whose polyface has facets take part. A set
                    // holding only empty meshes skips the Boolean and leaves clippedSurface as the
                    // punch result, or null.
                    if (bClippedSurface && sufaceEntSet != null && sufaceEntSet.Count != 0)
                    {
                        List<SurfaceEntity> surfaceList = new List<SurfaceEntity>();
                        foreach (SurfaceEntity surface in sufaceEntSet)
                        {
                            // marks this mesh for clipping
                            MeshSurfaceEntity meshSurface = surface as MeshSurfaceEntity;
                            if (meshSurface?.Surface?.Polyface != null &&  meshSurface.Surface.Polyface.HasFacets)
                                surfaceList.Add(meshSurface);
                        }

                        if (surfaceList.Count > 0)
                        {
                            bool lockTaken = false;
                            try
                            {
                                m_criticalSectionClipping.Enter(ref lockTaken);
                                // The Difference subtracts the set meshes from the punch result
                                // when there is one, and otherwise from the source. When a punch
                                // result already exists, its geometry is overwritten in place
                                // instead of being replaced.
                                IncrementalSurfaceClipper incrementalBooleanClipper = (clippedSurface == null) ? surfaceEntity.GetSurfaceClipper() : clippedSurface.GetSurfaceClipper();

                                // Only mesh clippers carry the ForceClosedBooleanMesh option;
                                // other clipper kinds run the Difference without it.
                                if (incrementalBooleanClipper is MeshSurfaceEntity.IncrementalMeshSurfaceClipper)
                                    ((MeshSurfaceEntity.IncrementalMeshSurfaceClipper)incrementalBooleanClipper).ForceClosedBooleanMesh = m_forceClosedBooleanMeshShape;

                                // perfom 3d clipping with surface entities that were created for corridor features
                                incrementalBooleanClipper.Boolean(surfaceList, SurfaceEntityBooleanMethod.Difference);

                                if (clippedSurface == null)
                                    clippedSurface = incrementalBooleanClipper.GetBooleanSurfaceEntity();
                                else
                                {
                                    MeshSurfaceEntity.IncrementalMeshSurfaceClipper incrementalMeshClipper = incrementalBooleanClipper as MeshSurfaceEntity.IncrementalMeshSurfaceClipper;
                                    incrementalMeshClipper.AssignGeometryToSurfaceEntity(clippedSurface);
                                }
                            }
                            finally
                            {
                                if (lockTaken)
                                    m_criticalSectionClipping.Exit();
                            }
                        }
                    }

                    // Any surviving surface counts as SUCCESS without checking a status, unlike
                    // the linear path.
                    if (clippedSurface != null)
                    {
                        MeshSurfaceEntity clippedMeshSurfaceEntity = null;
                        clippingResult = ClippingStatus.SUCCESS;

                        // All results have GeometricSpace none
                        // Ensure all results of this extension have the same GeometricSpace as the corridor
                        clippedSurface.GeometricSpace = geometricSpace;
                        if (clippedSurfaceEntity == null)
                        {
                            // As with linear results, an unnamed surface is still tagged in the
                            // corridor but never becomes an owned target.
                            if (clippedSurface.Name != "")
                                newTargetEntities.Add(clippedSurface);

                            bool lockTaken = false;
                            try
                            {
                                m_criticalSectionClipping.Enter(ref lockTaken);
                                // When the result represents a mesh, it takes that mesh's geometry
                                // aspect before tagging.
                                if (clippedSurface.RepresentationOf != null && clippedSurface.RepresentationOf is MeshSurfaceEntity)
                                    clippedSurface.SetGeometryAspect(clippedSurface.RepresentationOf.GeometryAspect);
                                corridor.AddTagSurfaceEntity(clippedSurface, entityClippedResultType);
                            }
                            finally
                            {
                                if (lockTaken)
                                    m_criticalSectionClipping.Exit();
                            }
                            clippedMeshSurfaceEntity = clippedSurface as MeshSurfaceEntity;
                        }
                        else
                        {
                            (clippedSurfaceEntity as MeshSurfaceEntity).AssignGeometry(clippedSurface.SurfaceElement as MeshElement);
                            // The existing target keeps its identity. Its mesh geometry is
                            // replaced from the new result's SurfaceElement and its source link is
                            // refreshed, while the new result object itself is not kept.
                            clippedSurfaceEntity.SetRepresentionOf(surfaceEntity);
                            clippedMeshSurfaceEntity = clippedSurfaceEntity as MeshSurfaceEntity;
                        }

                        MeshSurfaceEntity meshSurfaceEntity = surfaceEntity;
                        // Stations, description, closed flag and template properties are copied
                        // from the source so that the clipped copy carries the same metadata. This
                        // runs for new and reused targets alike.
                        if (clippedMeshSurfaceEntity != null && meshSurfaceEntity != null)
                        {
                            // By forcing at least one diagonal of quadrilateral bounded cells (such bounding occurrs at boundary intersections, and vertical skew boundaries) encountered, we are guaranteeing great boundaries in such cells.
                            clippedMeshSurfaceEntity.Surface?.Polyface?.MarkDiagonalEdgesInvisible(0.05);

                            clippedMeshSurfaceEntity.StartStation = meshSurfaceEntity.StartStation;
                            clippedMeshSurfaceEntity.EndStation = meshSurfaceEntity.EndStation;
                            clippedMeshSurfaceEntity.Description = meshSurfaceEntity.Description;
                            clippedMeshSurfaceEntity.IsClosed = meshSurfaceEntity.IsClosed;

                            bool lockTaken = false;
                            try
                            {
                                m_criticalSectionClipping.Enter(ref lockTaken);
                                clippedMeshSurfaceEntity.GetTemplateProperties().CopyFrom(meshSurfaceEntity);
                            }
                            finally
                            {
                                if (lockTaken)
                                    m_criticalSectionClipping.Exit();
                            }

                            // Top and bottom sources give the clipped copy their mesh class;
                            // every other clipped mesh takes the component class.
                            if (isTopSurfaceEntity)
                                clippedMeshSurfaceEntity.GeometryClass = topMeshGeomClass;
                            else if (isBottomSurfaceEntity)
                                clippedMeshSurfaceEntity.GeometryClass = bottomMeshGeomClass;
                            else
                                clippedMeshSurfaceEntity.GeometryClass = surfaceGeomClass;
                        }
                    }
                    else
                    {
                        // When nothing survived, the stale target is removed. A NullClipping
                        // status then hides the source as Construction; that status is read from
                        // the boundary clipper, not from the Boolean clipper.
                        if (clippedSurfaceEntity != null)
                            targetsToRemove.Add(clippedSurfaceEntity);

                        if (incrementalClipper.ClippingStatus == IncrementalSurfaceClippingStatus.NullClipping)
                            nullSurfaceClippingPerfomed = true;
                    }
                }
            }

            // On SUCCESS the source is set to Construction, leaving its clipped copy to be
            // displayed. Otherwise the source takes its normal display class, unless clipping ran
            // and left nothing, in which case it is hidden as well.
            if (clippingResult == ClippingStatus.SUCCESS && bClippingEnabled)
            {
                if (linearEntity != null)
                    linearEntity.GeometryClass = GeometryClass.Construction;
                if (surfaceEntity != null)
                    surfaceEntity.GeometryClass = GeometryClass.Construction;
            }
            else
            {
                if (linearEntity != null)
                {
                    if (nullClippingPerfomed)
                        linearEntity.GeometryClass = GeometryClass.Construction;
                    else
                        linearEntity.GeometryClass = (entityClippedResultType == Corridor.LinearEntity3dNullClippedTag) ? nullGeomClass : linearGeomClass;
                }

                if (surfaceEntity != null)
                {
                    if (nullSurfaceClippingPerfomed)
                        surfaceEntity.GeometryClass = GeometryClass.Construction;
                    else if (isTopSurfaceEntity)
                        surfaceEntity.GeometryClass = topMeshGeomClass;
                    else if (isBottomSurfaceEntity)
                        surfaceEntity.GeometryClass = bottomMeshGeomClass;
                    else
                        surfaceEntity.GeometryClass = surfaceGeomClass;
                }
            }
        }

        /// <summary>
        /// Returns Deferred for every instance.
        /// </summary>
        public override EvaluationMode EvaluationMode
        {
            get { return EvaluationMode.Deferred; }
        }

        // assumes that the geometric representations of the corridor have already been rebuilt for clipping
        protected void Clip(CorridorObjectSettings corridorSettings, LinearTemplateObjectSettings linearSettings)
        {
            // Assumption RE Complex Polygon
            // 1. The Complex Polygon is a sandwhich of: Area, a list of Area holes, ..., Area, a list of Area holes.
            // 2. Each item in the list is a Area, IgnoredArea or ClosedLinearPath (abrupt end at where the boundary chains inbetween edges started)
            // 3. An Area or IgnoredArea must be a valid boundary or the clipping code will not function propperly.
            // 4. For this to be clipped without error no wide area as to return a None, SpatialRelationship. This can be epsilon dependent.

            Corridor corridor = CorridorReference;
            // Clips every exported corridor entity when the corridor exists and there is something
            // to clip with: a polygon holding at least one linear entity, or a mesh reference.
            // Otherwise it does nothing and leaves existing targets untouched.
            ComplexPolygon polygon = ComplexPolygonReference;
            MeshSurfaceEntity meshEntity = MeshSurfaceEntityReference;
            if (corridor != null && ((polygon != null && polygon.NumberOfLinearEntities > 0) || meshEntity != null))
            {
                List<GeometricEntity> entityList = new List<GeometricEntity>();
                GeometricSpace geometricSpace = null;

                List<Entity> toRemove = new List<Entity>();

                // Defaults to true. Corridor settings, when present, decide alone, even if linear
                // settings also exist.
                bool bClippingEnabled = true;
                if (corridorSettings != null) // default
                    bClippingEnabled = corridorSettings.EnableClipping;
                else if (linearSettings != null)
                    bClippingEnabled = linearSettings.EnableClipping;

                Dictionary<SurfaceEntity, SurfaceEntity> surfaceEntityMap = new Dictionary<SurfaceEntity, SurfaceEntity>();
                Dictionary<LinearEntity3d, LinearEntity3d> linearEntityMap = new Dictionary<LinearEntity3d, LinearEntity3d>();

                // Each display flag maps to a geometry class: Normal when shown, Construction when
                // turned off. Because the else branch also runs when the corridor flag is on,
                // either settings object turning a flag off gives Construction. Example: corridor
                // settings showing linear features together with linear settings hiding them still
                // gives Construction.
                GeometryClass linearGeomClass = GeometryClass.Normal;
                if (corridorSettings != null && !corridorSettings.LinearFeaturesDisplay)
                    linearGeomClass = GeometryClass.Construction;
                else if (linearSettings != null && !linearSettings.LinearFeaturesDisplay)
                    linearGeomClass = GeometryClass.Construction;

                GeometryClass nullGeomClass = GeometryClass.Normal;
                if (corridorSettings != null && !corridorSettings.IncludeNullPointLinearFeaturesDisplay)
                    nullGeomClass = GeometryClass.Construction;
                else if (linearSettings != null && !linearSettings.IncludeNullPointLinearFeaturesDisplay)
                    nullGeomClass = GeometryClass.Construction;

                GeometryClass surfaceGeomClass = GeometryClass.Normal;
                if (corridorSettings != null && !corridorSettings.ComponentsDisplay)
                    surfaceGeomClass = GeometryClass.Construction;
                else if (linearSettings != null && !linearSettings.ComponentsDisplay)
                    surfaceGeomClass = GeometryClass.Construction;

                GeometryClass topMeshGeomClass = GeometryClass.Normal;
                if (corridorSettings != null && !corridorSettings.TopMeshDisplay)
                    topMeshGeomClass = GeometryClass.Construction;
                else if (linearSettings != null && !linearSettings.TopMeshDisplay)
                    topMeshGeomClass = GeometryClass.Construction;

                GeometryClass bottomMeshGeomClass = GeometryClass.Normal;
                if (corridorSettings != null && !corridorSettings.BottomMeshDisplay)
                    bottomMeshGeomClass = GeometryClass.Construction;
                else if (linearSettings != null && !linearSettings.BottomMeshDisplay)
                    bottomMeshGeomClass = GeometryClass.Construction;

                // Existing targets are indexed by name so that reused ones keep their identity.
                // Entries that are unnamed, or that are neither a surface nor a 3D linear entity,
                // are removed. Names must be unique among these targets, since Dictionary.Add
                // throws on a repeated key. With clipping disabled, every kept target is hidden as
                // Construction.
                IEnumerable<Entity> existingTargetEntities = GetTargetEntities((uint)TargetTag.ClippedEntity);
                Dictionary<string, SurfaceEntity> existingClippedSurfaceEntities = new Dictionary<string, SurfaceEntity>();
                Dictionary<string, LinearEntity3d> existingClippedLinearEntities = new Dictionary<string, LinearEntity3d>();

                foreach (Entity foundEntity in existingTargetEntities)
                {
                    SurfaceEntity surf = foundEntity as SurfaceEntity;
                    LinearEntity3d lin = foundEntity as LinearEntity3d;

                    if (surf != null && surf.Name != "")
                    {
                        // A top clipped surface is hidden when either settings object turns off
                        // the top mesh; both checks run independently.
                        if (!bClippingEnabled)
                            surf.GeometryClass = GeometryClass.Construction;
                        else if (surf.GeometricComponentRelationEmbedding != null && surf.GeometricComponentRelationEmbedding.Type == Corridor.SurfaceEntityTopClippedTag)
                        {
                            if (corridorSettings != null && !corridorSettings.TopMeshDisplay)
                                surf.GeometryClass = GeometryClass.Construction;
                            if (linearSettings != null && !linearSettings.TopMeshDisplay)
                                surf.GeometryClass = GeometryClass.Construction;
                        }

                        existingClippedSurfaceEntities.Add(surf.Name, surf);
                    }
                    else if (lin != null && lin.Name != "")
                    {
                        if (!bClippingEnabled)
                            lin.GeometryClass = GeometryClass.Construction;

                        existingClippedLinearEntities.Add(lin.Name, lin);
                    }
                    else
                        toRemove.Add(foundEntity);
                }

                // Use (Clear To) Remove former target entities
                foreach (var entity in toRemove)
                    RemoveTargetEntity((uint)TargetTag.ClippedEntity, entity);
                toRemove.Clear();

                // Match Clipped Targets to current source entities
                foreach (GeometricEntity sourceEntity in corridor.GetGeometricEntitiesForExport())
                {
                    // The first exported source sets the geometric space that every clipped result
                    // receives.
                    if (geometricSpace == null)
                        geometricSpace = sourceEntity.GeometricSpace;

                    entityList.Add(sourceEntity);
                    // A source whose name matches an existing target is paired with it, and that
                    // name is taken out of the lookup. A later source with the same name therefore
                    // finds no match and gets a new target. Names left unmatched afterward belong
                    // to sources that no longer exist, and their targets are removed below.
                    if (sourceEntity is SurfaceEntity)
                    {
                        if (existingClippedSurfaceEntities.ContainsKey(sourceEntity.Name))
                        {
                            surfaceEntityMap.Add(sourceEntity as SurfaceEntity, existingClippedSurfaceEntities[sourceEntity.Name]);
                            existingClippedSurfaceEntities.Remove(sourceEntity.Name);
                        }
                    }
                    else
                    {
                        if (existingClippedLinearEntities.ContainsKey(sourceEntity.Name))
                        {
                            linearEntityMap.Add(sourceEntity as LinearEntity3d, existingClippedLinearEntities[sourceEntity.Name]);
                            existingClippedLinearEntities.Remove(sourceEntity.Name);
                        }
                    }
                }

                // Remove missmatched former entities
                foreach (var entity in existingClippedSurfaceEntities.Values)
                    RemoveTargetEntity((uint)TargetTag.ClippedEntity, entity);

                foreach (var entity in existingClippedLinearEntities.Values)
                    RemoveTargetEntity((uint)TargetTag.ClippedEntity, entity);


                Stopwatch clippingSw = Stopwatch.StartNew();
                if (Helpers.EnabledMultiThreadedTimingReports)
                    clippingSw = Stopwatch.StartNew();

                // Embeddings are read once here on the calling thread, in the same order as
                // entityList, so index i of both lists describes the same source inside the
                // parallel loop. Entities that are neither linear nor surface get null.
                List<QualifiedRelationEmbedding> preComputedEmbeddings = new List<QualifiedRelationEmbedding>();
                foreach (GeometricEntity gEnt in entityList)
                {
                    LinearEntity3d lin3d = gEnt as LinearEntity3d;
                    SurfaceEntity  surfE = gEnt as SurfaceEntity;
                    if (lin3d != null)
                        preComputedEmbeddings.Add(lin3d.GeometricComponentRelationEmbedding);
                    else if (surfE != null)
                        preComputedEmbeddings.Add(surfE.GeometricComponentRelationEmbedding);
                    else
                        preComputedEmbeddings.Add(null);
                }

                // Extract 2D and 3D clipping headers
                CurveVector intersectionCurveVector = null;      
                PolyfaceHeader meshPunch = null;
                // Without an expanded exterior boundary both outputs stay null, so only the 3D
                // mesh set can drive clipping.
                if (corridor.ExpandedExteriorBoundary3d != null)
                    ComputeOptimalClippingBoundaries(corridor, polygon, out intersectionCurveVector, out meshPunch);

                SurfaceEntityNameSet surfaceEntSet = new SurfaceEntityNameSet();                         
                Get3DClippingSurfaceNameSet(surfaceEntSet); 

                // Perform clipping for each source entity also identified the below (new A.K.A. clipped targets)
                ConcurrentBag<Entity> newTargetEntities = new ConcurrentBag<Entity>();
                ConcurrentBag<Entity> targetsToRemove = new ConcurrentBag<Entity>();
                // The loop runs only when there is a 2D boundary or a 3D mesh to clip against.
                // Otherwise no source changes, and matched targets from earlier evaluations
                // remain.
                if (intersectionCurveVector != null || surfaceEntSet.Count > 0)
                {
                    if (!Helpers.DisabledMultiThreadedCorridorClipping)
                    {
                        // The host is captured on the calling thread, and each worker adopts it
                        // through ThreadHostAdopter for the duration of one entity.
                        DgnHost dgnHost = DgnHost.GetDgnHost();

                        Parallel.For(0, entityList.Count,
                                (entity) =>
                                {
                                    using (new ThreadHostAdopter(dgnHost))
                                    {
                                        ClippingLoop(entityList[entity], preComputedEmbeddings[entity], surfaceEntityMap, linearEntityMap, corridor, linearGeomClass, nullGeomClass,
                                                     surfaceGeomClass, topMeshGeomClass, bottomMeshGeomClass, meshPunch, intersectionCurveVector, surfaceEntSet, geometricSpace,
                                                     newTargetEntities, targetsToRemove, bClippingEnabled);
                                    }
                                });
                    }
                    else
                    {
                        // Same call with the same arguments, run in list order on the calling
                        // thread.
                        for (int entity = 0; entity < entityList.Count; entity++)
                        {
                            ClippingLoop(entityList[entity], preComputedEmbeddings[entity], surfaceEntityMap, linearEntityMap, corridor, linearGeomClass, nullGeomClass, 
                                         surfaceGeomClass, topMeshGeomClass, bottomMeshGeomClass,meshPunch, intersectionCurveVector, surfaceEntSet, geometricSpace,
                                         newTargetEntities, targetsToRemove, bClippingEnabled);
                        }
                    }
                }
                preComputedEmbeddings.Clear();

                #region Clipping (performance) Timing Log File
                // Check to see if we want performance results
                if (Helpers.EnabledMultiThreadedTimingReports)
                {
                    // Appends the elapsed ticks and milliseconds, labelled as single- or
                    // multithreaded, to a text log when timing reports are enabled.
                    clippingSw.Stop();
                    string resultsStr = "-------------------------------------------------" + Environment.NewLine;
                    if (Helpers.DisabledMultiThreadedCorridorClipping)
                        resultsStr += "Single Threaded Code";
                    else
                        resultsStr += "Multithreaded Code";
                    resultsStr += Environment.NewLine + "-------------------------------------------------" + Environment.NewLine;
                    resultsStr += "Corridor Clipping" + Environment.NewLine +
                                  "\tTime elapsed (clock ticks):\t" + clippingSw.ElapsedTicks + Environment.NewLine +
                                  "\tTime elapsed (milliseconds):\t" + clippingSw.ElapsedMilliseconds + Environment.NewLine +
                                  "-------------------------------------------------" + Environment.NewLine;

                    System.IO.File.AppendAllText(@"C:\connect\csThreadTesting.txt", resultsStr);
                }
                #endregion


                // Removals are applied first, and both lists are applied only here, after the
                // loop, so the target list never changes while workers run. Each source
                // contributes to at most one of the two bags.
                foreach (Entity removeEntity in targetsToRemove)
                    RemoveTargetEntity((uint)TargetTag.ClippedEntity, removeEntity);

                foreach (var newEntity in newTargetEntities)
                {
                    // Unnamed entries are skipped here as well, matching the check made in
                    // ClippingLoop.
                    if ((newEntity as GeometricEntity).Name != "")
                        AddMandatoryOwnedTargetEntity((uint)TargetTag.ClippedEntity, newEntity);
                }

                // Runs once, after every AddTag call made during the loop has completed.
                corridor.ExecuteTagSurfaceEntities();
                corridor.ExecuteTagLin3dEntities();
            }
        }

        // A complex polygon is a collection of polygons, each polygon consists of a simple polygon and zero or more butted polygons
        // butted polygons must be inside of the parent simple polygon.
        // Additionally, simple polygons may not overlap with each other
        private void ComputeOptimalClippingBoundaries(Corridor corridor, ComplexPolygon polygon, out CurveVector intersectionCurveVector, out PolyfaceHeader meshPunch)
        {
            // Extract corridor convex hull
            DPoint3d[] points = CorridorConvexHull(corridor).ToArray();
            // Builds the 2D boundary from the corridor's convex hull, an outer loop at z 0,
            // intersected with the polygon's unioned area, then turns that area into a punch mesh.
            // Without a polygon the boundary is null and the punch mesh stays empty, and
            // ClippingLoop treats it as no boundary because it has no facets.
            CurveVector corridorArea = CurveVector.CreateLinear(points.ToList<DPoint3d>(), CurveVector.BoundaryType.Outer);

            // Start by building a boolean pipeline
            intersectionCurveVector = polygon?.UnionedCurveVector;

            // Limit the complex polygon
            if (corridorArea != null && corridorArea.Count > 0 && intersectionCurveVector != null && intersectionCurveVector.Count > 0)
            {
                // Both areas are scaled by 10000 about the origin for the intersection and then
                // scaled back with the inverse, so the result is in the same units as the inputs.
                // Example: a hull corner at (12.5, 4) becomes (125000, 40000) during the
                // intersection. When the intersection is null, the scaled polygon union is kept
                // and still scaled back.
                DTransform3d transform = DTransform3d.FromUniformScaleAndFixedPoint(DPoint3d.Zero, 10000);
                corridorArea.Transform(transform);
                intersectionCurveVector.Transform(transform);

                CurveVector intersection = CurveVector.AreaIntersection(corridorArea, intersectionCurveVector);
                if (intersection != null)
                {
                    intersectionCurveVector = intersection;
                }

                DTransform3d invTransform; transform.TryInvert(out invTransform);
                intersectionCurveVector.Transform(invTransform);
            }

            // meshPunch is always a new header, even when there is no boundary, so ClippingLoop
            // tests HasFacets rather than null.
            meshPunch = PolyfaceHeader.New();
            CopyPolygonsToMesh(intersectionCurveVector, meshPunch);
        }

        /// <summary>
        /// Returns the plan convex hull of the corridor as a closed point loop at z 0. The points
        /// come from every face vertex of the final mesh surfaces and from the stroked plan of the
        /// expanded exterior boundary. The first hull point is repeated at the end to close the
        /// loop, and collinear points are then dropped. Example: corners (0,0), (10,0), (10,10),
        /// (0,10) become the four corners plus a closing (0,0,0). Being an iterator, it runs only
        /// when enumerated.
        /// </summary>
        private static IEnumerable<DPoint3d> CorridorConvexHull(Corridor corridor)
        {
            List<DPoint2d> allVertices2d = new List<DPoint2d>();

            foreach (var surf in corridor.GetFinalSurfaceEntities())
            {
                PolyfaceHeader polyface = ((surf as MeshSurfaceEntity)?.Surface)?.Polyface;
                PolyfaceVisitor meshVisitor = PolyfaceVisitor.Attach(polyface, true);
                meshVisitor.Reset();

                while (meshVisitor.AdvanceToNextFace())
                {
                    // Elevations are dropped, so only X and Y reach the hull and the result is a
                    // plan outline.
                    List<DPoint3d> uniquePoints = new List<DPoint3d>(meshVisitor.Point);
                    for (int i = 0; i < uniquePoints.Count; i++)
                        allVertices2d.Add(new DPoint2d(uniquePoints[i].X, uniquePoints[i].Y));
                }
            }

            if (corridor.ExpandedExteriorBoundary3d != null)
            {
                var vertices = corridor.ExpandedExteriorBoundary3d?.PlanGeometry?.StrokeByChord(Helpers.DefaultCurveStroking)?.GetVertices();
                foreach (DPoint3d vert in vertices)
                    allVertices2d.Add(new DPoint2d(vert.X, vert.Y));
            }

            List<DPoint2d> hull = new List<DPoint2d>(ConvexHull.Calculate(allVertices2d));
            List<DPoint3d> outputPoints = new List<DPoint3d>();

            foreach (var vert2 in hull)
                outputPoints.Add(new DPoint3d(vert2.X, vert2.Y, 0));

            // An empty hull gets no closing point and yields nothing.
            if(outputPoints.Count > 0)
                outputPoints.Add(outputPoints[0]);

            foreach (DPoint3d point in Helper.RemoveColinearPoints2D(outputPoints.ToArray(), 1e-06))
                yield return point;
        }

        /// <summary>
        /// Recursively turns the closed loops of a curve vector into mesh polygons, one polygon per
        /// loop, and returns how many pieces could not be converted. Union and parity regions
        /// recurse into each child, so every hole of a parity region is added as its own polygon
        /// too. A null vector, an open path, or a loop left with fewer than three points after
        /// collinear removal each adds one to the count.
        /// </summary>
        private int CopyPolygonsToMesh(CurveVector cv, PolyfaceHeader mesh)
        {
            int problemCounter = 0;
            if (cv == null)
                problemCounter++;
            else if (cv.IsUnionRegion || cv.IsParityRegion)
            {
                foreach (CurvePrimitive cp in cv)
                {
                    problemCounter += CopyPolygonsToMesh(cp.GetChildCurveVector(), mesh);
                }
            }
            else if (cv.IsClosedPath)
            {
                // AddToChain merges consecutive points closer than POINT_TOLERANCE, so the shared
                // end of one primitive and the start of the next appear only once.
                List<DPoint3d> chain = new List<DPoint3d>();

                foreach (CurvePrimitive cp in cv)
                {
                    IList<DPoint3d> pts = new List<DPoint3d>();
                    if (cp.TryGetLineString(pts))
                    {
                        foreach (DPoint3d pt in pts)
                            AddToChain(chain, pt);
                    }
                    else
                    {
                        // A primitive that is neither a line string nor a line adds one to the
                        // count and is left out, and the loop is still built from the remaining
                        // primitives.
                        DSegment3d line = new DSegment3d();
                        if (cp.TryGetLine(ref line))
                        {
                            AddToChain(chain, line.StartPoint);
                            AddToChain(chain, line.EndPoint);
                        }
                        else
                            problemCounter += 1;
                    }
                }

                // Drops collinear points within CorridorClippingBoundaryTol. Three points is the
                // least that can form a polygon, so shorter chains are counted as problems
                // instead.
                chain = Helper.RemoveColinearPoints2D(chain.ToArray(), Helper.CorridorClippingBoundaryTol);
                if (chain.Count > 2)
                    mesh.AddPolygon(chain, null, null);
                else
                    problemCounter++;
            }
            else
                problemCounter += 1;

            return problemCounter;
        }

        /// <summary>
        /// Appends xyz unless it lies within POINT_TOLERANCE of the last chain point. Example: with
        /// the chain ending at (5,0,0), adding (5,0,0) is skipped, while the first point of an
        /// empty chain is always added. Only the last point is compared, so a closing point equal
        /// to the first point is kept.
        /// </summary>
        private void AddToChain(IList<DPoint3d> chain, DPoint3d xyz)
        {
            if (chain.Count == 0 || chain[chain.Count - 1].Distance(xyz) > ComparisonHelpers.POINT_TOLERANCE)
                chain.Add(xyz);
        }

        /// <summary>
        /// Evaluates with an empty change list, so the deletion branch in Evaluate cannot trigger
        /// and the rule always runs Clip.
        /// </summary>
        internal void ForceEvaluate(IObjectTracker objectSpace)
        {
            IEnumerable<ObjectChangeInfo> changeEvents = new List<ObjectChangeInfo>();
            DependencyCycleInfo info = new DependencyCycleInfo(DependencyCycleInfo.ProcessingMode.ProcessAll);

            Evaluate(objectSpace, changeEvents, info);
        }

        /// <summary>
        /// Uses the change events to choose between deleting the rule and reclipping. The
        /// corridor's base rule is cast to both a corridor rule and a linear template rule, and
        /// whichever cast succeeds with non-null settings supplies them.
        /// </summary>
        protected override RuleEvaluationReport Evaluate(IObjectTracker objectSpace, IEnumerable<ObjectChangeInfo> changeEvents, DependencyCycleInfo info)
        {
            bool bDeleteClippedComponents = false;

            Corridor corridor = CorridorReference;

            CorridorRule baseRule = corridor.BaseRule as CorridorRule;
            LinearTemplateRule baseLinearRule = corridor.BaseRule as LinearTemplateRule;

            CorridorObjectSettings corridorSettings = null;
            if (baseRule != null && baseRule.Settings != null)
                corridorSettings = baseRule.Settings;

            LinearTemplateObjectSettings linearSettings = null;
            if (baseLinearRule != null && baseLinearRule.Settings != null)
                linearSettings = baseLinearRule.Settings;

            // Deletion is chosen only when a relationship of this rule was deleted and both the
            // polygon and the mesh references are now gone. Deleting one of two references leaves
            // the other, and the rule reclips with it.
            foreach (ObjectChangeInfo change in changeEvents)
            {
                if (change.CLRObject == this && change.IsOnRelationship && change.RelationshipChangeInfo.Action == ChangeSetElementState.ChangeSetElementStateDelete &&
                    (ComplexPolygonReference == null && MeshSurfaceEntityReference == null))
                {
                    bDeleteClippedComponents = true;
                    break;
                }
            }

            // Check the rules integrity
            if (bDeleteClippedComponents)
            {
                // Mark the rule for deletion
                objectSpace.MarkForDeletion(this);

                // Perform this with a source by source approach
                var entityList = CorridorReference.GetGeometricEntitiesForExport();
                // Each source gets back the class it would have without clipping, and hidden
                // inside and outside surfaces become Construction. The five classes are recomputed
                // for each source from settings that do not change inside the loop, so they come
                // out the same on every pass.
                foreach (GeometricEntity source in entityList)
                {
                    GeometryClass linearGeomClass = GeometryClass.Normal;
                    if (corridorSettings != null && !corridorSettings.LinearFeaturesDisplay)
                        linearGeomClass = GeometryClass.Construction;
                    else if (linearSettings != null && !linearSettings.LinearFeaturesDisplay)
                        linearGeomClass = GeometryClass.Construction;

                    GeometryClass nullGeomClass = GeometryClass.Normal;
                    if (corridorSettings != null && !corridorSettings.IncludeNullPointLinearFeaturesDisplay)
                        nullGeomClass = GeometryClass.Construction;
                    else if (linearSettings != null && !linearSettings.IncludeNullPointLinearFeaturesDisplay)
                        nullGeomClass = GeometryClass.Construction;

                    GeometryClass surfaceGeomClass = GeometryClass.Normal;
                    if (corridorSettings != null && !corridorSettings.ComponentsDisplay)
                        surfaceGeomClass = GeometryClass.Construction;
                    else if (linearSettings != null && !linearSettings.ComponentsDisplay)
                        surfaceGeomClass = GeometryClass.Construction;

                    GeometryClass topMeshGeomClass = GeometryClass.Normal;
                    if (corridorSettings != null && !corridorSettings.TopMeshDisplay)
                        topMeshGeomClass = GeometryClass.Construction;
                    else if (linearSettings != null && !linearSettings.TopMeshDisplay)
                        topMeshGeomClass = GeometryClass.Construction;

                    GeometryClass bottomMeshGeomClass = GeometryClass.Normal;
                    if (corridorSettings != null && !corridorSettings.BottomMeshDisplay)
                        bottomMeshGeomClass = GeometryClass.Construction;
                    else if (linearSettings != null && !linearSettings.BottomMeshDisplay)
                        bottomMeshGeomClass = GeometryClass.Construction;

                    LinearEntity lE = source as LinearEntity;
                    SurfaceEntity sE = source as SurfaceEntity;

                    if (sE != null)
                    {
                        // Top and hidden top surfaces take the top mesh class and bottom surfaces
                        // take the bottom class. A linear source carrying the null tag takes
                        // nullGeomClass, and every other source takes linearGeomClass.
                        if (sE.GeometricComponentRelationEmbedding.Type == Corridor.HiddenSurfaceEntityTopTag || sE.GeometricComponentRelationEmbedding.Type == Corridor.SurfaceEntityTopTag)
                            source.GeometryClass = topMeshGeomClass;
                        else if (sE.GeometricComponentRelationEmbedding.Type == Corridor.SurfaceEntityBottomTag)
                            source.GeometryClass = bottomMeshGeomClass;    
                        else if (sE.GeometricComponentRelationEmbedding.Type == Corridor.HiddenSurfaceEntityInsideTag || sE.GeometricComponentRelationEmbedding.Type == Corridor.HiddenSurfaceEntityOutsideTag)
                            source.GeometryClass = GeometryClass.Construction;
                        else
                            source.GeometryClass = surfaceGeomClass;
                    }
                    else if (lE != null && lE.GeometricComponentRelationEmbedding.Type == Corridor.LinearEntity3dNullTag)
                        source.GeometryClass = nullGeomClass;
                    else
                        source.GeometryClass = linearGeomClass;

                    // Each restored source is persisted on its own.
                    objectSpace.PersistChanges(source);
                }
            }
            else
                Clip(corridorSettings, linearSettings);

            // Reached on both branches, including after MarkForDeletion.
            objectSpace.PersistChanges(this);

            // The report is Success whichever branch ran.
            RuleEvaluationReport report = new RuleEvaluationReport(RuleProcessingStatus.Success);
            return report;
        }

        /// <summary>
        /// Reports a missing corridor, and separately reports a rule that has neither a polygon nor
        /// a mesh to clip with. Both checks always run, so one call can log two entries.
        /// </summary>
        protected override void CheckIntegrity(ModelIntegrityReport report)
        {
            if (CorridorReference == null)
                report.AddLog(true, this, " : Missing CorridorReference.");
            if (ComplexPolygonReference == null && MeshSurfaceEntityReference == null)
                report.AddLog(true, this, " : Missing ComplexPolygonReference or MeshSurfaceEntityReference.");
        }
    }
}
