/*
 * Keeps a terrain DTM in step with a tunnel corridor whose "Outer Mesh" surfaces act as boolean
 * cutters. The DTM entity is a driven target, and m_dtmFeaturedIds holds feature ids that are
 * deleted from it. OnPreEvaluation removes those features from the live DTM. ConstructTarget then
 * copies the boolean result geometry into the DTM entity and builds a separate mesh target from a
 * clone. m_killItself carries a self-deletion request from OnPreEvaluation into OnPostEvaluate.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Bentley.RalmeNo.Objects.Rule;
using Bentley.RalmeNo.Objects;
using static Bentley.RalmeNo.Model.EnhancedRule;
using Bentley.RalmeNo.TerrainModel;
using Bentley.TerrainModelNET;
using Bentley.EC.Persistence;
using Bentley.RalmeNo.Repository;
using Bentley.RalmeNo.Objects.Data;
using Bentley.RalmeNo.GeometryModel.RoadwayDesigner;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Geometry;

namespace Bentley.RalmeNo.GeometryModel
    {
    public class BooleanDTMEntityByTunnelRule : BooleanBySurfaceRule
        {
        enum TargetTags : uint
            {
            TargetDTMEntity = 10,
            TargetDTMsurface = 11,            
            }

        /// <summary>
        /// Ids of features to delete from the DTM. SetDTMFeaturedIds replaces the list object
        /// itself, so the caller's list is shared and is emptied by RemoveHoleFromDTM.
        /// </summary>
        private IList<DTMFeatureId> m_dtmFeaturedIds = new List<DTMFeatureId>();  

        protected BooleanDTMEntityByTunnelRule() { }

        internal static BooleanDTMEntityByTunnelRule Create() { return new BooleanDTMEntityByTunnelRule(); }

        /// <summary>
        /// The base gets a null cutter, so the cutters come only from tunnel meshes named exactly
        /// "Outer Mesh". UpdataTarget runs only after both the target DTM and the cutters are
        /// registered.
        /// </summary>
        public BooleanDTMEntityByTunnelRule(CivilModel civilModel, DTMEntity dtmEntity, Corridor tunnel, IObjectTracker objectSpace)
            : base(civilModel, null, objectSpace)
            {
            if (null != dtmEntity)
                AddDrivenTargetEntity((uint)TargetTags.TargetDTMEntity, dtmEntity);

            if (null != tunnel)
                {
                foreach (SurfaceEntity surface in tunnel.GetRawSurfaceEntities())
                    {
                    MeshSurfaceEntity meshSurfaceEntity = surface as MeshSurfaceEntity;
                    if (null != meshSurfaceEntity && meshSurfaceEntity.Name.Equals("Outer Mesh"))
                        this.AddReferenceBooleanCutterReferenceEntity(meshSurfaceEntity);
                    }
                }

            UpdataTarget();           
            }

        public IList<DTMFeatureId> DTMFeaturedIds
            {
            get { return m_dtmFeaturedIds; }
            }
        public SurfaceEntity TargetDTMSurface
            {
            get { return GetTargetEntity<SurfaceEntity>((uint)TargetTags.TargetDTMsurface); }
            }

        public DTMEntity TargetDTMEntity
            {
            get { return GetTargetEntity<DTMEntity>((uint)TargetTags.TargetDTMEntity); }
            }

        /// <summary>
        /// Adds the Outer Mesh cutters of another tunnel on top of the existing ones; nothing is
        /// removed and no evaluation is started here.
        /// </summary>
        public void UpdataTunnel(Corridor tunnel)
            {            
            if (null != tunnel)
                {
                foreach (SurfaceEntity surface in tunnel.GetRawSurfaceEntities())
                    {
                    MeshSurfaceEntity meshSurfaceEntity = surface as MeshSurfaceEntity;
                    if (null != meshSurfaceEntity && meshSurfaceEntity.Name.Equals("Outer Mesh"))
                        this.AddReferenceBooleanCutterReferenceEntity(meshSurfaceEntity);
                    }
                }
            }

        /// <summary>
        /// Edits the live DTM: it switches to data state so features can be deleted, deletes each
        /// recorded id and retriangulates. It then clears the id list, which leaves
        /// ConstructDTMSurface nothing to delete from its clone until SetDTMFeaturedIds supplies
        /// new ids.
        /// </summary>
        private void RemoveHoleFromDTM()
            {
            DTM dtm = this.TargetDTMEntity.DTM;

            dtm.ConvertToDataState();
            foreach (DTMFeatureId feature in m_dtmFeaturedIds)
                dtm.DeleteFeatureById(feature);
            dtm.Triangulate();

            m_dtmFeaturedIds.Clear();
            }

        private void ConstructDTMSurface()
            {
            // The deletions are applied to a clone, so the DTM entity keeps its features and only
            // the mesh target reflects them.
            DTM dtm = this.TargetDTMEntity.DTM.Clone();

            dtm.ConvertToDataState();
            foreach (DTMFeatureId feature in m_dtmFeaturedIds)
                dtm.DeleteFeatureById(feature);            
            dtm.Triangulate();

            MeshElement meshElement = new MeshElement(Bentley.RalmeNo.TerrainModel.CivilDTM.CreatePolyface(dtm));
            // An existing mesh target is reused; otherwise a new InternalConstruction mesh is
            // created in the DTM's ThreeDSpace and registered as a mandatory target under
            // TargetDTMsurface.
            if (null != this.TargetDTMSurface)
                (this.TargetDTMSurface as MeshSurfaceEntity).AssignGeometry(meshElement);
            else
                {
                MeshSurfaceEntity entity = (this.TargetDTMEntity.GeometricSpace as ThreeDSpace).GetMeshSurfaceEntityFactory().CreateMeshSurfaceEntity(meshElement);

                entity.GeometryClass = GeometryClass.InternalConstruction;
                AddMandatoryTargetEntity((uint)TargetTags.TargetDTMsurface, entity);
                }
            }
        protected override void SetDTMFeaturedIds(IList<DTMFeatureId> DTMFeaturedIds)
            {
            m_dtmFeaturedIds = DTMFeaturedIds;
            }


        public override IEnumerable<GeometricEntity> BooleanCutteeReferences
            {
            // The target DTM is the single cuttee; a null target yields a one-element list holding
            // null.
            get { return new List<SurfaceEntity>() { this.TargetDTMEntity }; }
            }

        public override bool BooleanEnabled
            {
            get { return true; }
            }

        protected override void OnPostEvaluate(IObjectTracker objectSpace, IEnumerable<ObjectChangeInfo> changeEvents)
            {
            if (m_killItself) 
                objectSpace.MarkForDeletion(this);
            }

        protected override TargetEvaluationStatus OnPreEvaluation(IObjectTracker objectSpace, IEnumerable<ObjectChangeInfo> changeEvents)
            {
            // The self-deletion test here needs BooleanCutterReferences to be null, not merely
            // empty, and it returns before the DTM is touched.
            foreach (ObjectChangeInfo changeEvent in changeEvents)
                {
                if (changeEvent.CLRObject == this && changeEvent.IsOnRelationship
                    && changeEvent.RelationshipChangeInfo.Action == ChangeSetElementState.Deleted &&
                    null == this.BooleanCutterReferences)
                    {
                    m_killItself = true;                    
                    return TargetEvaluationStatus.Accepted;
                    }
                }

            
            if (null != this.TargetDTMEntity)
                {                
                // Example: events on [dtm, dtm] give one distinct object equal to the target, so
                // evaluation is Rejected; events on [dtm, outer mesh] give two distinct objects,
                // so the features are removed and evaluation is accepted.
                bool preIsDTM = false;
                List<object> CLRObjectList = new List<object>();
                foreach (ObjectChangeInfo changeEvent in changeEvents)
                    {
                    if (!CLRObjectList.Contains(changeEvent.CLRObject))
                        CLRObjectList.Add(changeEvent.CLRObject);

                    if (this.TargetDTMEntity == changeEvent.CLRObject)
                        preIsDTM = true;
                    }

                if (preIsDTM && CLRObjectList.Count == 1)
                    return TargetEvaluationStatus.Rejected;

                RemoveHoleFromDTM();// Boolean: Update DTM
                }

            return TargetEvaluationStatus.Accepted;
            }

        protected override void ConstructTarget()
            {
            // Each boolean result's Surface is assigned to the target DTM and the result is set to
            // InternalConstruction, so with several results the last assignment stands. The mesh
            // target is then rebuilt from the updated DTM.
            if ( null != TargetDTMEntity && null != BooleanTargetReferences)
                {
                foreach (Entity entity in BooleanTargetReferences)
                    {
                    DTMEntity DTMEntity = entity as DTMEntity;
                    TargetDTMEntity.AssignGeometry(DTMEntity.Surface);
                    DTMEntity.GeometryClass = GeometryClass.InternalConstruction;
                    }
                ConstructDTMSurface();
                }
            }
        }
    }
