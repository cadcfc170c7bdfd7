/*
 * Keeps owned target entities that are clipped copies of the referenced cuttees, which are
 * surfaces and 3D linear entities, cut by the referenced cutter surfaces. Evaluate runs the
 * subclass pre-evaluation hook. If that returns Clean and m_killItself is still false, Boolean
 * rebuilds the clipped results and ConstructTarget lets the subclass build on them. The post hook
 * then runs and the changes are persisted. Boolean matches existing targets to cuttees by name,
 * drops targets whose cuttee is gone, clips every cuttee through BooleanSurface (in parallel
 * unless disabled), and then applies the queued additions and removals on the calling thread.
 */
namespace Bentley.RalmeNo.GeometryModel
{
    using System.Collections.Generic;
    using System.Diagnostics;
    using System.IO;
    using System.Threading.Tasks;

    using Bentley.RalmeNo;
    using Bentley.RalmeNo.Dgn;
    using Bentley.RalmeNo.Model;
    using Bentley.RalmeNo.Objects;
    using Bentley.RalmeNo.Objects.RuleManagement;
    using Bentley.DgnPlatformNET;
    using Bentley.TerrainModelNET;

    /// <summary>
    /// Base for rules with one target slot (tag 1) holding clipped results and one reference slot
    /// (tag 1) holding cutter surfaces; subclasses supply the cuttees, the enable flag, both
    /// evaluation hooks and ConstructTarget.
    /// </summary>
    public abstract class BooleanBySurfaceRule : EnhancedRule, ICheckIntegrityReporter
    {
        protected enum TargetTag
        {
            TargetBooleanEntity = 1,
        }

        protected enum ReferenceTags
        {
            ReferenceBooleanCutter = 1,
        }

        /// <summary>
        /// Set from the constructor argument with "as", so it is null when the tracker passed in is
        /// not an IObjectSpace.
        /// </summary>
        protected IObjectSpace m_activeSpace;
        /// <summary>
        /// Cleared at the start of every Evaluate; if it is true after OnPreEvaluation returns, the
        /// boolean update is skipped for that evaluation.
        /// </summary>
        protected bool m_killItself = false;
        /// <summary>
        /// Set by Boolean when a result mesh is oversized or when a run changes nothing; this class
        /// never clears it.
        /// </summary>
        protected bool m_booleanOpException = false;
        /// <summary>
        /// Copied onto every incremental mesh clipper as ForceClosedBooleanMesh before it clips.
        /// </summary>
        protected bool m_forceClosedBooleanMeshShape = false;
        /// <summary>
        /// Running maximum of sloped area over the mesh cuttees seen by BooleanSurface; nothing
        /// here resets it, so it carries over between runs.
        /// </summary>
        protected double m_originEntityMaxSurfaceArea;
        /// <summary>
        /// Recomputed on every Boolean run by GetCutterSurfaceNameSet; it stays 0.0 when no cutter
        /// is a mesh surface.
        /// </summary>
        protected double m_cutterEntityMaxSurfaceArea;
        /// <summary>
        /// Reset to 0.0 and recomputed over the new result meshes on every Boolean run.
        /// </summary>
        protected double m_booleanEntityMaxSurfaceArea;

        /// <summary>
        /// Locks around the shared add and remove lists used by the parallel workers; Boolean
        /// assigns fresh instances before each run, so this one is null until the first run.
        /// </summary>
        object m_criticalSectionAddLinearTarget;
        object m_criticalSectionRemoveLinearTarget = new object();
        object m_criticalSectionAddMeshTarget = new object();
        object m_criticalSectionRemoveMeshTarget = new object();

        protected BooleanBySurfaceRule()
        {
        }

        /// <summary>
        /// The cutter is optional: a null cutter leaves the reference slot empty, and
        /// CheckIntegrity reports when that slot yields null.
        /// </summary>
        public BooleanBySurfaceRule(CivilModel civilModel, SurfaceEntity booleanCutter, IObjectTracker objectSpace)
            : base(civilModel)
        {
            this.m_activeSpace = objectSpace as IObjectSpace;

            if (booleanCutter != null)
            {
                this.AddNotMandatoryReferenceEntity((uint)ReferenceTags.ReferenceBooleanCutter, booleanCutter);
            }
        }

        /// <summary>
        /// Cuttees to clip. When this is null, Boolean does nothing and returns false. Boolean
        /// treats any non-surface cuttee as linear, and BooleanSurface ignores entities that are
        /// neither type.
        /// </summary>
        public abstract IEnumerable<GeometricEntity> BooleanCutteeReferences { get; }

        public IEnumerable<Entity> BooleanCutterReferences
        {
            get
            {
                return this.GetReferenceEntities((uint)ReferenceTags.ReferenceBooleanCutter);
            }
        }

        public IEnumerable<Entity> BooleanTargetReferences
        {
            get
            {
                return this.GetTargetEntities((uint)TargetTag.TargetBooleanEntity);
            }
        }

        /// <summary>
        /// When false, BooleanSurface returns without doing anything, so a Boolean run only removes
        /// targets whose cuttee has disappeared.
        /// </summary>
        public abstract bool BooleanEnabled { get; }

        protected abstract TargetEvaluationStatus OnPreEvaluation(Bentley.RalmeNo.Objects.IObjectTracker objectSpace, IEnumerable<Bentley.RalmeNo.Objects.ObjectChangeInfo> changeEvents);
        protected abstract void OnPostEvaluate(Bentley.RalmeNo.Objects.IObjectTracker objectSpace, IEnumerable<Bentley.RalmeNo.Objects.ObjectChangeInfo> changeEvents);

        /// <summary>
        /// Called after each non-null surface clip with that clipper's feature ids; in the parallel
        /// path it can run on worker threads.
        /// </summary>
        protected virtual void SetDTMFeaturedIds(IList<DTMFeatureId> DTMFeaturedIds)
        {

        }

        protected void UpdataTarget()
        {
            // Boolean must come first so that ConstructTarget sees the updated target slot.
            this.Boolean();

            this.ConstructTarget();
        }

        protected abstract void ConstructTarget();

        protected void AddReferenceBooleanCutterReferenceEntity(SurfaceEntity booleanCutter)
        {
            if (booleanCutter != null)
            {
                this.AddNotMandatoryReferenceEntity((uint)ReferenceTags.ReferenceBooleanCutter, booleanCutter);
            }
        }

        /// <summary>
        /// Fills the name set with every SurfaceEntity cutter, keyed by name, and records the
        /// largest mesh cutter area. It must run before clipping, because the same set is passed to
        /// every clipper.
        /// </summary>
        void GetCutterSurfaceNameSet(SurfaceEntityNameSet surfaceEntSet)
        {
            m_cutterEntityMaxSurfaceArea = 0.0;
            if (this.BooleanCutterReferences != null)
            {
                foreach (var ent in this.BooleanCutterReferences)
                {
                    var meshEntity = ent as MeshSurfaceEntity;
                    if (meshEntity != null && meshEntity.Surface.SlopedArea > m_cutterEntityMaxSurfaceArea)
                    {
                        m_cutterEntityMaxSurfaceArea = meshEntity.Surface.SlopedArea;
                    }

                    var surfaceEntity = ent as SurfaceEntity;
                    if (surfaceEntity != null)
                    {
                        surfaceEntSet.Add(surfaceEntity.Name, surfaceEntity);
                    }
                }
            }
        }

        //intend to be protected. 
        public bool Boolean()
        {
            // Returns true when any target was added or removed, and false when there are no
            // cuttees. The work happens in five steps: index the old targets by name, pair them
            // with cuttees, remove the unpaired ones, clip every cuttee, then apply the queued
            // changes.
            if (this.BooleanCutteeReferences != null)
            {
                List<Entity> newTargetEntities = new List<Entity>();
                List<Entity> targetsToRemove = new List<Entity>();

                List<GeometricEntity> entities = new List<GeometricEntity>();
                GeometricSpace entSpace = null;
                Dictionary<SurfaceEntity, SurfaceEntity> entityMap = new Dictionary<SurfaceEntity, SurfaceEntity>();
                Dictionary<LinearEntity3d, LinearEntity3d> centerEntityMap = new Dictionary<LinearEntity3d, LinearEntity3d>(); ;
                Dictionary<string, SurfaceEntity> surfaceOldMap = new Dictionary<string, SurfaceEntity>();
                Dictionary<string, LinearEntity3d> centerLineEntityOldMap = new Dictionary<string, LinearEntity3d>();

                // Old targets are split into surface and linear maps keyed by name; Dictionary.Add
                // throws if two old targets of one kind share a name.
                foreach (var oldEnt in this.GetTargetEntities((uint)TargetTag.TargetBooleanEntity))
                {
                    SurfaceEntity surfEnt = oldEnt as SurfaceEntity;
                    LinearEntity3d centerLineEnt = oldEnt as LinearEntity3d;
                    if (surfEnt != null)
                    {
                        surfaceOldMap.Add(surfEnt.Name, surfEnt);

                    }
                    else if (centerLineEnt != null)
                    {
                        centerLineEntityOldMap.Add(centerLineEnt.Name, centerLineEnt);
                    }
                }

                // Example: old targets A and B with cuttees A and C. A is paired and taken out of
                // the map, B is left over and removed below, and C has no pair, so its result is
                // added as new. The geometric space of the first cuttee is used for every new
                // result.
                foreach (var ent in this.BooleanCutteeReferences)
                {
                    if (entSpace == null)
                        entSpace = ent.GeometricSpace;

                    entities.Add(ent);
                    if (ent is SurfaceEntity)
                    {
                        if (surfaceOldMap.ContainsKey(ent.Name))
                        {
                            entityMap.Add(ent as SurfaceEntity, surfaceOldMap[ent.Name]);
                            surfaceOldMap.Remove(ent.Name);
                        }
                    }
                    else
                    {
                        if (centerLineEntityOldMap.ContainsKey(ent.Name))
                        {
                            centerEntityMap.Add(ent as LinearEntity3d, centerLineEntityOldMap[ent.Name]);
                            centerLineEntityOldMap.Remove(ent.Name);
                        }
                    }
                }

                foreach (var toRemove in surfaceOldMap.Values)
                {
                    this.RemoveTargetEntity((uint)TargetTag.TargetBooleanEntity, toRemove);
                }
                foreach (var toRemove in centerLineEntityOldMap.Values)
                {
                    this.RemoveTargetEntity((uint)TargetTag.TargetBooleanEntity, toRemove);
                }

                // Restarted when timing reports are enabled, so the measured time covers the
                // cutter set and the clipping loop.
                Stopwatch swParallel = Stopwatch.StartNew();
                if (Helpers.EnabledMultiThreadedTimingReports) swParallel = Stopwatch.StartNew();

                // New lock objects are made on the calling thread before any worker starts, so all
                // workers in this run share the same instances.
                m_criticalSectionAddLinearTarget = new object();
                m_criticalSectionRemoveLinearTarget = new object();

                m_criticalSectionAddMeshTarget = new object();
                m_criticalSectionRemoveMeshTarget = new object();

                SurfaceEntityNameSet surfaceEntSet = new SurfaceEntityNameSet();
                GetCutterSurfaceNameSet(surfaceEntSet);

                // Workers only read the maps and the name set. They append to the shared lists
                // under locks, and each wraps its work in a ThreadHostAdopter for the host
                // captured on the calling thread.
                if (!Helpers.DisabledMultiThreadedCorridorClipping)
                {
                    DgnHost dgnHost = DgnHost.GetDgnHost();

                    Parallel.ForEach(entities, entity =>
                    {
                        using (ThreadHostAdopter adoptHost = new ThreadHostAdopter(dgnHost))
                        {
                            BooleanSurface(entity, entityMap, centerEntityMap,
                                    surfaceEntSet, entSpace, newTargetEntities, targetsToRemove);
                        }
                    });
                }
                else
                {
                    foreach (var entity in entities)
                    {

                        BooleanSurface(entity, entityMap, centerEntityMap,
                                surfaceEntSet, entSpace, newTargetEntities, targetsToRemove);
                    }
                }

                // Builds a report saying whether the threaded or single-threaded path ran, with
                // the elapsed ticks and milliseconds, and appends it to a text file.
                if (Helpers.EnabledMultiThreadedTimingReports)
                {
                    swParallel.Stop();
                    string timing = "-------------------------------------------------" + System.Environment.NewLine;
                    if (Helpers.DisabledMultiThreadedCorridorClipping) timing += "Single Threaded Code";
                    else timing += "Multithreaded Code";
                    timing += System.Environment.NewLine +
                    "-------------------------------------------------" + System.Environment.NewLine +
                    "Corridor Clipping" + System.Environment.NewLine +
                    "\tTime elapsed (clock ticks):\t" + swParallel.ElapsedTicks + System.Environment.NewLine +
                    "\tTime elapsed (milliseconds):\t" + swParallel.ElapsedMilliseconds + System.Environment.NewLine +
                    "-------------------------------------------------" + System.Environment.NewLine;
                    File.AppendAllText(@"C:\connect\csThreadTesting.txt", timing);
                }
                // Removals are applied here on the calling thread, after the loop, so the target
                // slot is never changed from a worker.
                foreach (var toRemove in targetsToRemove)
                {
                    this.RemoveTargetEntity((uint)TargetTag.TargetBooleanEntity, toRemove);
                }

                m_booleanEntityMaxSurfaceArea = 0.0;
                foreach (var newEnt in newTargetEntities)
                {
                    // The running maximum is reset for each call. A mesh whose own area exceeds
                    // both the largest original and a non-zero largest cutter is skipped.
                    if (newEnt is MeshSurfaceEntity)
                    {
                        if (newEnt is MeshSurfaceEntity meshEnt)
                        {
                            if(meshEnt?.Surface != null && meshEnt.Surface.SlopedArea > m_booleanEntityMaxSurfaceArea)
                            {
                                m_booleanEntityMaxSurfaceArea = meshEnt.Surface.SlopedArea;
                            }
                            // Example: origin max 50, cutter max 40, result area 60 means the mesh
                            // is flagged and not added. With cutter max 0 no result is ever
                            // skipped.
                            if(meshEnt?.Surface != null && meshEnt.Surface.SlopedArea > m_originEntityMaxSurfaceArea && meshEnt.Surface.SlopedArea > m_cutterEntityMaxSurfaceArea && (m_cutterEntityMaxSurfaceArea != 0))
                            {
                                m_booleanOpException = true;
                                continue;
                            }
                        }
                    }

                    this.AddMandatoryOwnedTargetEntity((uint)TargetTag.TargetBooleanEntity, newEnt);
                }
                // Only adds and removals count as a change; targets updated in place inside
                // BooleanSurface do not set it.
                bool changed = (targetsToRemove.Count != 0 || newTargetEntities.Count != 0);

                //There is a case that no change but corridor clipping happened e.g. The cutting surface did not change but the corridor did.
                //then no difference cutter will try to apply but currently it will cause an hang.
                if(!changed)
                {
                    m_booleanOpException = true;
                }

                targetsToRemove.Clear();
                newTargetEntities.Clear();
                return changed;
            }
            return false;
        }

        /// <summary>
        /// Clips one cuttee. It either updates its paired target in place or queues a new entity or
        /// a removal into the shared lists under the matching lock. It can run concurrently for
        /// different cuttees.
        /// </summary>
        void BooleanSurface(Entity entity, Dictionary<SurfaceEntity, SurfaceEntity> entityMap,
            Dictionary<LinearEntity3d, LinearEntity3d> centerEntityMap, SurfaceEntityNameSet sufaceEntSet,
            GeometricSpace entSpace, List<Entity> newTargetEntities, List<Entity> targetsToRemove)
        {
            var centrol = entity as LinearEntity3d;
            var surface = entity as SurfaceEntity;
            if (this.BooleanEnabled)
            {
                if (centrol!=null)
                {
                    LinearEntity3d linearTarget = null;
                    if (centerEntityMap.ContainsKey(centrol))
                    {
                        linearTarget = centerEntityMap[centrol];
		    }

                    // Linear cuttees are clipped with the Internal method. A null result or null
                    // ClippedElement means no clipped geometry, which queues removal of the paired
                    // target.
                    var linearClipper = centrol.GetLinearClipper;
                    linearClipper.Boolean(sufaceEntSet, LinearEntityClippingMethod.Internal);
                    var linearRslt = linearClipper.GetBooleanResult();
                    if (linearRslt != null && linearRslt.ClippedElement != null)
                    {
                        var status = linearRslt.Status;
                        if (linearTarget == null)//new
                        {
                            // The clipped element is wrapped in a new entity in the shared space
                            // and marked as representing the cuttee.
                            var newEnt = new LinearEntity3d(linearRslt.ClippedElement);
                            newEnt.GeometricSpace = entSpace;
                            newEnt.SetRepresentionOf(centrol);
                            if (null != newEnt)
                            {
                                //in case of the centrol is not applied to rule, it will has no boolean result but has geometry.
                                //Therefore, the boolean target will not know the instance.
                                lock (m_criticalSectionAddLinearTarget)
                                {
                                    newTargetEntities.Add(newEnt);
                                }
                            }
                        }
                        else
                        {
                            // The paired target gets the new geometry directly; the shared lists
                            // are untouched, so no lock is taken.
                            linearTarget.AssignGeometry(linearRslt.ClippedElement);
                            linearTarget.SetRepresentionOf(centrol);
                        }
                    }
                    else // old
                    {
                        if (linearTarget != null)
                        {
                            lock (m_criticalSectionRemoveLinearTarget)
                            {
                                targetsToRemove.Add(linearTarget);
                            }
                        }
                    }
                }
                else if (surface != null)
                {
                    //in case of the meshSurface is not applied to rule, it will has no boolean result but has geometry.
                    //That is why mesh surface drive rule need to record its size. 
                        if (surface is MeshSurfaceEntity meshSurface)
                        {
                        // The origin maximum is raised before clipping, from the cuttee's own
                        // area, and Boolean compares result meshes against it.
                        if (meshSurface?.Surface != null && meshSurface.Surface.SlopedArea > m_originEntityMaxSurfaceArea)
                        {
                            m_originEntityMaxSurfaceArea = meshSurface.Surface.SlopedArea;
                        }
                    }
                    SurfaceEntity entityTarget = null;
                    if (entityMap.ContainsKey(surface))
                    {
                        entityTarget = entityMap[surface];
                    }

                    var surfaceClipper = surface.GetSurfaceClipper();
                    var meshSurfaceClipper = surfaceClipper as MeshSurfaceEntity.IncrementalMeshSurfaceClipper;

                    if (meshSurfaceClipper!=null)
                    {
                        meshSurfaceClipper.ForceClosedBooleanMesh = m_forceClosedBooleanMeshShape;
                    }

                    // Surfaces use the Difference method against the same cutter set as the linear
                    // cuttees.
                    surfaceClipper.Boolean(sufaceEntSet, SurfaceEntityBooleanMethod.Difference);

                    var booleanSurfaceEntityResult = surfaceClipper.GetBooleanSurfaceEntity();

                    // A null result means nothing is left after the difference, so a paired target
                    // is queued for removal.
                    if (booleanSurfaceEntityResult != null)
                    {
                        var newSurfaceName = surface.Name;
                        var booleanSurfaceName = booleanSurfaceEntityResult.Name;
                        booleanSurfaceEntityResult.GeometricSpace = entSpace;

                        if (entityTarget == null)
                        {
                            lock (m_criticalSectionAddMeshTarget)
                            {
                                newTargetEntities.Add(booleanSurfaceEntityResult);
                            }
                        }
                        else
                        {
                            // With a paired target, the result is copied into that existing entity
                            // and the new result entity is not kept.
                            surfaceClipper.AssignBooleanResultToSurfaceEntity(entityTarget);
                        }

                        SetDTMFeaturedIds(surfaceClipper.DTMFeaturedIds);
                    }
                    else
                    {
                        if (entityTarget != null)
                        {
                            lock (m_criticalSectionRemoveMeshTarget)
                            {
                                targetsToRemove.Add(entityTarget);
                            }
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Always reports Accepted. The post hook and PersistChanges run even when pre-evaluation
        /// is not Clean or the update was skipped.
        /// </summary>
        protected override RuleEvaluationReport Evaluate(
            IObjectTracker objectSpace,
            IEnumerable<ObjectChangeInfo> changeEvents, DependencyCycleInfo info)
        {
            m_killItself = false;
            if (this.OnPreEvaluation(objectSpace, changeEvents) == TargetEvaluationStatus.Clean)
            {
                if (!m_killItself)
                {
                    UpdataTarget();
                }
            }

            this.OnPostEvaluate(objectSpace, changeEvents);

            objectSpace.PersistChanges(this);

            return new RuleEvaluationReport(RuleProcessingStatus.Accepted);
        }

        protected override void CheckIntegrity(ModelIntegrityReport report)
        {
            if (this.BooleanCutterReferences == null)
            {
                report.AddLog(true, this, " : Missing BooleanCutterReference.");
            }
        }
    }
}
