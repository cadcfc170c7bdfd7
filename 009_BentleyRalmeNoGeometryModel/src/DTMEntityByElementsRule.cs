/*
 * Keeps a terrain model (DTM) in step with the civil entities it is built from: linear entities,
 * 3D points, point groups, mesh surfaces, ruled surfaces, corridors and flow model components.
 * Each kind is held in its own list, and each entry carries properties: feature type, DTM feature
 * id or a negative sentinel, user tags, flags and a source user tag. Adding an entity only records
 * it with the "undefined" id; StoreUndefinedFeatures, or ReActivate after loading, later writes
 * its geometry into the DTM and stores the resulting id. OnPreEvaluation turns change events into
 * replacements or deletions of the matching DTM features, and ConstructTarget triangulates the
 * result. Meshes, corridors and flow model components produce many features each, so they are
 * tracked by a user tag rather than by a single feature id.
 */
using System;
using System.Collections;
using System.Collections.Generic;

using Bentley.GeometryNET;
using Bentley.RalmeNo.Geometry.ScalableMesh;
using Bentley.RalmeNo.GeometryModel.RoadwayDesigner;
using Bentley.RalmeNo.Model;
using static Bentley.RalmeNo.Model.EnhancedRule;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Objects.RuleManagement;
using Bentley.RalmeNo.Geometry.ParametricCell;
using Bentley.RalmeNo.Objects.Data;
using Bentley.RalmeNo.TerrainModel.ImportExport;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.TerrainModelNET;



namespace Bentley.RalmeNo.GeometryModel
{
    /// <summary>
    /// DTMEntity that create its TIN from GeometricEntity (LinearEntity or PointEntity)
    /// </summary>
    public class DTMEntityByElementsRule : DTMEntitySourceRule
    {
        #region ElementFlag

        /// <summary>
        /// Bit flags stored as an int under the "EF" key of a linear entry; MultipleFeatures is set
        /// when the entity's points split into more than one segment array and so were added with
        /// AddFeatureWithMultipleSegments.
        /// </summary>
        [Flags]
        private enum ElementFlags
        {
            None = 0,
            MultipleFeatures = 1
        }

        #endregion

        #region Internal Features
        private const string DTM_NULLFEATUREID = "-9898989898";
        #endregion

        #region Specials Point Featureid: NoFeaturePoints, DefinedMesh, DefineCorridor
        //Even if IGeometricEntity can't be added to DTM (no points), we must store this 
        //information into ElementList to propagate changes.
        private const string DTMEntityByElementsRule_NoFeaturePoints = "-1";

        //An undefined featureid has never been assigned to the DTM
        private const string DTMEntityByElementsRule_UndefinedFeatureId = "-2";

        /// <summary>
        /// Written into a mesh entry's feature id property once the mesh has been added to the DTM;
        /// from then on its features are found and deleted through the "MUT" user tag, which is why
        /// OnPreEvaluation and UpdateModifiedFeatures test for this value.
        /// </summary>
        private const string DTMEntityByElementsRule_DefinedMesh = "-3";

        /// <summary>
        /// Corridor counterpart of the mesh sentinel: once set, the corridor's DTM features are
        /// reached through the "CUT" user tag instead of a feature id.
        /// </summary>
        private const string DTMEntityByElementsRule_DefinedCorridor = "-4";

        /// <summary>
        /// Flow model component counterpart of the mesh sentinel; its features are reached through
        /// the "FMCUT" user tag.
        /// </summary>
        private const string DTMEntityByElementsRule_DefinedFlowModel = "-5";
        #endregion

        #region Relationship property names
        /// <summary>
        /// Short keys of the per-entry relationship properties: F holds the feature type as an int,
        /// FID the feature id as a string or a sentinel, TS a time stamp, FK a foreign key string,
        /// MUT/CUT/FMCUT the long user tags, EF the ElementFlags int, SUT the source user tag as a
        /// string and L3D the ProfileType tag as an int.
        /// </summary>
        internal const string DTMEntityByElementsRule_Feature = "F";
        internal const string DTMEntityByElementsRule_TimeStamp = "TS";
        internal const string DTMEntityByElementsRule_DTMFeatureId = "FID";
        internal const string DTMEntityByElementsRule_ForeignKey = "FK";
        internal const string DTMEntityByElementsRule_MeshUserTag = "MUT";
        internal const string DTMEntityByElementsRule_CorridorUserTag = "CUT";
        internal const string DTMEntityByElementsRule_ElementFlags = "EF";
        internal const string DTMEntityByElementsRule_SourceUserTag = "SUT";
        internal const string DTMEntityByElementsRule_Linear3dFromLinearEntity2dInPlanTag = "L3D";
        internal const string DTMEntityByElementsRule_FlowModelComponentUserTag = "FMCUT";

        /// <summary>
        /// Long-form names matching the short keys above, one for each key except L3D and FMCUT.
        /// </summary>
        internal const string DTMEntityByElementsRule_Feature_Old = "Feature";
        internal const string DTMEntityByElementsRule_TimeStamp_Old = "TimeStamp";
        internal const string DTMEntityByElementsRule_DTMFeatureId_Old = "DTMFeatureId";
        internal const string DTMEntityByElementsRule_ForeignKey_Old = "ForeignKey";
        internal const string DTMEntityByElementsRule_MeshUserTag_Old = "MeshUserTag";
        internal const string DTMEntityByElementsRule_CorridorUserTag_Old = "CorridorUserTag";
        internal const string DTMEntityByElementsRule_ElementFlags_Old = "ElementFlags";
        internal const string DTMEntityByElementsRule_SourceUserTag_Old = "SourceUserTag";
        #endregion

        #region Member variables
        /// <summary>
        /// Linear entities of the rule. A LinearEntity3d whose active 2D-in-plan parent exists is
        /// stored as that parent (see GetLinearEntityReference), so one element never holds both a
        /// 2D and a 3D entry.
        /// </summary>
        private IListWithProperties m_elementList = new ArrayListWithProperties();
        /// <summary>
        /// Individual 3D points, each recorded as a GroupSpots entry with its own feature id.
        /// </summary>
        private IListWithProperties m_pointList = new ArrayListWithProperties();
        /// <summary>
        /// Mesh surfaces; after storing, each entry's id is the DefinedMesh sentinel and its
        /// features share the "MUT" user tag.
        /// </summary>
        private IListWithProperties m_meshSurfaceList = new ArrayListWithProperties();
        /// <summary>
        /// Ruled surfaces, filled only by Add(RuledSurfaceEntity) and written to the DTM by
        /// StoreUnDefinedRuleSurfaces as one GraphicBreak feature each.
        /// </summary>
        private IListWithProperties m_ruledSurfaceList = new ArrayListWithProperties();
        /// <summary>
        /// Point groups, each written as a single multi-point feature whose id is kept under "FID".
        /// </summary>
        private IListWithProperties m_pointGroupList = new ArrayListWithProperties();
        /// <summary>
        /// Corridors; once stored, each entry's id is the DefinedCorridor sentinel and its features
        /// share the "CUT" user tag.
        /// </summary>
        private IListWithProperties m_corridorList = new ArrayListWithProperties();
        /// <summary>
        /// Flow model components; once stored, each entry's id is the DefinedFlowModel sentinel and
        /// its features share the "FMCUT" user tag.
        /// </summary>
        private IListWithProperties m_flowModelComponentList = new ArrayListWithProperties();
        /// <summary>
        /// Triangulation parameters, never null after AssignParameters; ConstructTarget applies
        /// them only when the rule has no target DTM entity.
        /// </summary>
        private DTMEntityByElementsRuleParams m_parameters;
        /// <summary>
        /// Private DTM created on first use by InternalDTM when there is no target DTM entity, and
        /// returned by later calls.
        /// </summary>
        private DTM m_internalDTM;
        /// <summary>
        /// Scratch DTM that exists only while AddMeshIntoTerrain handles a boundary-type feature;
        /// MeshFaceCallback checks it to decide whether faces go into this scratch model or
        /// straight into InternalDTM.
        /// </summary>
        private DTM m_temporaryMesh = null;
        /// <summary>
        /// Feature type that MeshFaceCallback applies to each face; AddMeshIntoTerrain sets it
        /// before every GetFaces call, so the callback and this field must stay in step.
        /// </summary>
        private DTMFeatureType m_meshFeatureType = DTMFeatureType.Breakline;

        #endregion

        #region Constructor & Create Method

        //This construction is used by clonables mechanism, don't remove it!
        protected DTMEntityByElementsRule()
        { }

        /// <summary>
        /// Builds an instance with no civil model and no parameters; the caller fills in its state
        /// afterwards.
        /// </summary>
        internal static DTMEntityByElementsRule Create()
        {
            return new DTMEntityByElementsRule();
        }

        /// <summary>
        /// Base constructor (means that the stores will be empty and that the initial triangulation parameter will be used, this constructor
        /// should never be used alone but when assigning it to a new target).
        /// </summary>
        /// <param name="civilModel">Current CivilModel</param>
        /// <param name="parameters">Triangulation parameters used when changes occur</param>
        internal DTMEntityByElementsRule(CivilModel civilModel, DTMEntityByElementsRuleParams parameters)
            : base(civilModel)
        {
            // AssignParameters replaces a null argument with DefaultParameters, so m_parameters is
            // never null after construction.
            AssignParameters(parameters);
        }

        /// <summary>
        /// 
        /// </summary>
        /// <param name="civilModel">Current CivilModel</param>
        /// <param name="factory">factory to create DTM</param>
        /// <param name="parameters">Triangulation parameters used when changes occur</param>
        internal DTMEntityByElementsRule(CivilModel civilModel, IDTMEntityFactory factory, DTMEntityByElementsRuleParams parameters)
            : base(civilModel)
        {
            // Parameters are assigned before CreateDTM builds the target DTM entity through the
            // factory.
            AssignParameters(parameters);
            CreateDTM(factory);
        }

        /// <summary>
        /// This constructor is mainly used by the factory.
        /// It allows the factory to synchronize the rule with an existing (and empty) DTMEntity
        /// </summary>
        /// <param name="civilModel">Current CivilModel</param>
        /// <param name="dtmEntity">Target DTMEntity</param>
        /// <param name="parameters">Triangulation parameters used when changes occur</param>
        internal DTMEntityByElementsRule(CivilModel civilModel, DTMEntity dtmEntity, DTMEntityByElementsRuleParams parameters)
            : base(civilModel, dtmEntity)
        {
            // The target entity is passed to the base constructor and also set with
            // SetTargetDTMEntity, so InternalDTM returns that entity's DTM from the start.
            AssignParameters(parameters);
            SetTargetDTMEntity(dtmEntity);
        }

        //Used to extract ByElementsRule from DTM
        internal DTMEntityByElementsRule(CivilModel civilModel, DTM dtm, IDTMEntityFactory factory, DTMEntityByElementsRuleParams parameters)
            : base(civilModel)
        {
            // The factory creates an empty target first, then the given DTM is assigned to it, so
            // the rule starts from that terrain rather than an empty one.
            AssignParameters(parameters);
            CreateDTM(factory);
            this.TargetDTMEntity.AssignDTM(dtm);
        }


        #endregion

        #region Properties

        /// <summary>
        /// Range reported for features created by this rule; linear, point and point group features
        /// are added under the rule's UserTag.
        /// </summary>
        protected internal override DTMFeatureUserTagRange UserTagRange
        {
            get
            {
                return DTMFeatureUserTagRange.DTMFeaturesFromElementsRule;
            }
        }

        /// <summary>
        /// /!\ This method should never be called 
        /// every ChangeEvents must be processed because of the former state management
        /// </summary>
        public override EvaluationMode EvaluationMode
        {
            // Always by change: OnPreEvaluation has to see each change event in order to update
            // the matching DTM features one by one.
            get
            {
                return EvaluationMode.ByChange;
            }
        }

        #endregion

        #region Public methods

        /// <summary>
        /// Add GeometricEntity to store/update/remove its triangulation into DTM
        /// </summary>
        /// <param name="entity"></param>
        /// <param name="dtmFeatureType">ByElementsRule Element features type</param>
        public void AddEntity(Entity entity, DTMFeatureType dtmFeatureType, out bool threedAdded)
        {
            // The out flag reports whether the call brought 3D data into the rule; the branches
            // below set it, and the CivilObject branch ORs together the flags of its references.
            threedAdded = false;
            LinearEntity linearEntity = entity as LinearEntity;
            PointEntity2dInPlan planPointElement = entity as PointEntity2dInPlan;
            PointEntity3d pointElement3d = entity as PointEntity3d;
            MeshSurfaceEntity meshSurface = entity as MeshSurfaceEntity;
            Corridor corridorSurface = entity as Corridor;
            CivilObject catchUpObj = entity as CivilObject;
            FlowModelComponent fmc = entity as FlowModelComponent;
            PointGroup pointGroup = null;

            // A point that belongs to a point group is turned into its whole group, so the group
            // is added once as a GroupSpots feature instead of point by point.
            if (pointElement3d != null && pointElement3d.IsPointGroupPoint == true)
            {
                pointGroup = pointElement3d.PointGroup;
                pointElement3d = null;
            }
            // A linear entity is skipped when its 3D child or its 2D-in-plan parent is already
            // stored, so the same geometry never becomes two DTM features.
            if (linearEntity != null)
            {
                LinearEntity3d linearEntity3d = linearEntity as LinearEntity3d;
                if (linearEntity3d != null && linearEntity3d.ParentActiveLinearEntity2dInPlan != null && m_elementList.Contains(linearEntity3d.ParentActiveLinearEntity2dInPlan) == true)
                {
                    return;
                }
                LinearEntity2dInPlan linearEntity2dInPlan = linearEntity as LinearEntity2dInPlan;
                if (linearEntity2dInPlan != null && linearEntity2dInPlan.ActiveLinearEntity3d != null && m_elementList.Contains(linearEntity2dInPlan.ActiveLinearEntity3d) == true)
                {
                    return;
                }

                // Add can still return false, because AddLinearInternal maps a 3D child to its
                // parent and checks the list again.
                if (m_elementList.Contains(linearEntity) == false)
                {
                    Add(linearEntity, dtmFeatureType);
                    // The flag is true for a 3D entity or for a 2D-in-plan entity that has an
                    // active 3D profile; a plan-only 2D entity is stored but leaves the flag
                    // false.
                    if (linearEntity3d != null || (linearEntity2dInPlan != null && linearEntity2dInPlan.ActiveLinearEntity3d != null))
                    {
                        threedAdded = true;
                    }
                }
            }
            else if (pointGroup != null)
            {
                // Point groups, single points, meshes, corridors and flow model components always
                // report 3D data; points and point groups ignore dtmFeatureType and are always
                // GroupSpots.
                Add(pointGroup);
                threedAdded = true;
            }
            else if (pointElement3d != null)
            {
                Add(pointElement3d);
                threedAdded = true;
            }
            else if (planPointElement != null)
            {
                Add(planPointElement);
                threedAdded = true;
            }
            else if (meshSurface != null)
            {
                Add(meshSurface, dtmFeatureType);
                threedAdded = true;
            }
            else if (corridorSurface != null)
            {
                Add(corridorSurface, dtmFeatureType);
                threedAdded = true;
            }
            else if (fmc != null)
            {
                Add(fmc, dtmFeatureType);
                threedAdded = true;
            }
            else if (catchUpObj != null)
            {
                // CivilObject is tested last, so any more specific type above wins; here each
                // reference entity is added with the same feature type through a recursive call.
                foreach (GeometricEntity refEntity in catchUpObj.GetReferenceEntities())
                {
                    bool t;
                    AddEntity(refEntity, dtmFeatureType, out t);
                    threedAdded |= t;
                }
            }
        }

        /// <summary>
        /// Routes removal by type. A plain point only has an effect if that point itself is in
        /// m_pointList, and a CivilObject removes each of its reference entities in turn.
        /// </summary>
        public void RemoveEntity(Entity entity)
        {
            LinearEntity linearEntity = entity as LinearEntity;
            PointEntity2dInPlan planPointElement = entity as PointEntity2dInPlan;
            PointEntity3d pointElement3d = entity as PointEntity3d;
            MeshSurfaceEntity meshSurface = entity as MeshSurfaceEntity;
            Corridor corridorSurface = entity as Corridor;
            CivilObject catchUpObj = entity as CivilObject;
            if (linearEntity != null)
            {
                Remove(linearEntity);
            }
            else if (pointElement3d != null)
            {
                Remove(pointElement3d);
            }
            else if (planPointElement != null)
            {
                Remove(planPointElement);
            }
            else if (meshSurface != null)
            {
                Remove(meshSurface);
            }
            else if (corridorSurface != null)
            {
                Remove(corridorSurface);
            }
            else if (catchUpObj != null)
            {
                foreach (GeometricEntity refEntity in catchUpObj.GetReferenceEntities())
                {
                    RemoveEntity(refEntity);
                }
            }
        }


        /// <summary>
        /// For each kind, if the old entity is stored, it is removed (which deletes its DTM
        /// feature) and the new one is added with the same feature type. The new entry starts with
        /// the undefined id and gets its DTM feature on the next store pass.
        /// </summary>
        public void ReplaceReferenceEntity(Entity referencedEntity, Entity newReferenceEntity)
        {
            if (referencedEntity is LinearEntity)
            {
                // Linear entities are first mapped to the entry actually stored (a 3D child maps
                // to its stored 2D parent); null means neither is in the rule.
                referencedEntity = GetLinearEntityReference(referencedEntity as LinearEntity, true);
                if (referencedEntity == null)
                {
                    return;
                }
                if (m_elementList.Contains(referencedEntity))
                {
                    DTMFeatureType featureType = (DTMFeatureType)m_elementList.GetProperty(referencedEntity, DTMEntityByElementsRule_Feature);
                    DTMFeatureId featureID = DTMFeatureId.FromString((string)m_elementList.GetProperty(referencedEntity, DTMEntityByElementsRule_DTMFeatureId));
                    // The profile tag is carried over so the new element reads the same tagged 3D
                    // profile as the old one.
                    int linear3dTag = (int)m_elementList.GetProperty(referencedEntity, DTMEntityByElementsRule_Linear3dFromLinearEntity2dInPlanTag);
                    Remove(referencedEntity as LinearEntity);
                    AddLinearInternal(newReferenceEntity as LinearEntity, featureType, featureID, UserTag, linear3dTag);
                }
            }
            // These checks use plain if rather than else-if, so each one is evaluated against
            // referencedEntity as it stands at that point.
            if (referencedEntity is PointEntity3d)
            {
                if (m_pointList.Contains(referencedEntity))
                {
                    Remove(referencedEntity as PointEntity3d);
                    Add(newReferenceEntity as PointEntity3d);
                }
            }
            if (referencedEntity is PointGroup)
            {
                if (m_pointGroupList.Contains(referencedEntity))
                {
                    Remove(referencedEntity as PointGroup);
                    Add(newReferenceEntity as PointGroup);
                }
            }
            if (referencedEntity is MeshSurfaceEntity)
            {
                if (m_meshSurfaceList.Contains(referencedEntity))
                {
                    DTMFeatureType featureType = (DTMFeatureType)m_meshSurfaceList.GetProperty(referencedEntity, DTMEntityByElementsRule_Feature);
                    Remove(referencedEntity as MeshSurfaceEntity);
                    Add(newReferenceEntity as MeshSurfaceEntity, featureType);
                }
            }
            if (referencedEntity is Corridor)
            {
                if (m_corridorList.Contains(referencedEntity))
                {
                    DTMFeatureType featureType = (DTMFeatureType)m_corridorList.GetProperty(referencedEntity, DTMEntityByElementsRule_Feature);
                    Remove(referencedEntity as Corridor);
                    Add(newReferenceEntity as Corridor, featureType);
                }
            }
        }

        /// <summary>
        /// Wraps base.InternalReferencedEntities so the iterator below can read it without using
        /// the base keyword inside an iterator block, which C# flags as unverifiable code.
        /// </summary>
        private IEnumerable<Entity> BaseInternalReferencedEntities
        {
            get { return base.InternalReferencedEntities; }
        }

        /// <summary>
        /// Yields the base references, then the linear, point, mesh, point group and corridor lists
        /// in that order, lazily, so it reflects the lists at the moment it is enumerated.
        /// </summary>
        protected override IEnumerable<Entity> InternalReferencedEntities
        {
            get
            {
                foreach (Entity entity in BaseInternalReferencedEntities)
                {
                    yield return entity;
                }
                foreach (LinearEntity element in m_elementList)
                {
                    yield return element;
                }
                foreach (PointEntity3d point3d in m_pointList)
                {
                    yield return point3d;
                }
                foreach (MeshSurfaceEntity surface in m_meshSurfaceList)
                {
                    yield return surface;
                }
                foreach (PointGroup pointGroup in m_pointGroupList)
                {
                    yield return pointGroup;
                }
                foreach (Corridor corridor in m_corridorList)
                {
                    yield return corridor;
                }
            }
        }

        /// <summary>
        /// Moves an entry from entity to newEntity together with its relationship info, so feature
        /// id, type, tags and flags survive the swap. Does nothing if entity is absent, and the new
        /// entry goes wherever Add puts it rather than keeping the old position.
        /// </summary>
        private static void ReplaceEntityInList(IListWithProperties list, Entity entity, Entity newEntity)
        {
            if (list.Contains(entity))
            {
                ModelRelationshipInfo info = list.GetModelRelationshipFromObject(entity);

                list.Remove(entity);
                list.Add(newEntity);
                list.SetProperties(newEntity, info);
            }
        }

        /// <summary>
        /// The linear entities are copied into a separate list first, so that each replacer's
        /// Replace, which edits m_elementList, never runs while that list is being enumerated here.
        /// </summary>
        public override void SwitchReferences(SwitchReferenceDelegate switchReferencesDelegate)
        {
            base.SwitchReferences(switchReferencesDelegate);
            //Switch all linear elements
            List<LinearEntity> linears = new List<LinearEntity>();
            foreach (LinearEntity entity in m_elementList)
            {
                linears.Add(entity);
            }
            //Make the replacement.
            foreach (LinearEntity entity in linears)
            {
                switchReferencesDelegate.Invoke(new LinearReferenceReplacer(this, entity));
            }
        }

        /// <summary>
        /// This method uses a delegate called by SwitchReferences
        /// </summary>
        class LinearReferenceReplacer : ReferenceReplacer
        {
            private DTMEntityByElementsRule m_thisRule;
            private readonly LinearEntity m_entity;

            public LinearReferenceReplacer(DTMEntityByElementsRule thisRule, LinearEntity entity)
            {
                this.m_entity = entity;
                this.m_thisRule = thisRule;
            }

            public override void Replace(Entity newEntity)
            {
                DTMEntityByElementsRule.ReplaceEntityInList(m_thisRule.m_elementList, m_entity, newEntity);
            }

            public override Entity EntityToReplace
            {
                get { return m_entity; }
            }
        }

        /// <summary>
        /// Swaps the entity in every list that holds it; lists that do not contain it are left
        /// untouched by ReplaceEntityInList.
        /// </summary>
        protected override void ReplaceReferenceEntityInternal(Entity referencedEntity, Entity newReferenceEntity)
        {
            base.ReplaceReferenceEntityInternal(referencedEntity, newReferenceEntity);
            ReplaceEntityInList(m_elementList, referencedEntity, newReferenceEntity);
            ReplaceEntityInList(m_pointList, referencedEntity, newReferenceEntity);
            ReplaceEntityInList(m_meshSurfaceList, referencedEntity, newReferenceEntity);
            ReplaceEntityInList(m_pointGroupList, referencedEntity, newReferenceEntity);
            ReplaceEntityInList(m_corridorList, referencedEntity, newReferenceEntity);
        }

        #region Add methods

        /// <summary>
        /// Profile tag 0 means the active 3D geometry: GetEntityBaseGeometry reads
        /// ActiveLinearEntity3dValidBaseGeometry when the tag is 0.
        /// </summary>
        public bool Add(LinearEntity element, DTMFeatureType featureType)
        {
            return AddLinearInternal(element, featureType, default(DTMFeatureId), UserTag, 0);
        }

        /// <summary>
        /// The ProfileType is stored as an int under "L3D", so later point extraction reads that
        /// tagged 3D profile instead of the active one.
        /// </summary>
        public bool AddLinearEntity2dInPlanForTaggedLinear3d(LinearEntity2dInPlan element, DTMFeatureType featureType, ProfileType tag)
        {
            return AddLinearInternal(element, featureType, default(DTMFeatureId), UserTag, (int)tag);
        }

        /// <summary>
        /// Same as Add but records a caller-supplied source user tag, which RemoveBySourceUserTag
        /// and DeleteElementsFromSource later match on.
        /// </summary>
        public bool AddWithSourceUserTag(LinearEntity element, DTMFeatureType featureType, long sourceUserTag)
        {
            return AddLinearInternal(element, featureType, default(DTMFeatureId), sourceUserTag, 0);
        }

        /// <summary>
        /// Only records the entry; the DTM is not touched here, and the id property always starts
        /// as the undefined sentinel until a store pass writes the feature. Returns true only when
        /// a new entry was added.
        /// </summary>
        private bool AddLinearInternal(LinearEntity element, DTMFeatureType featureType, DTMFeatureId featureId, long sourceUserTag, int linear3dTag)
        {
            // With existing=false, a 3D child that has a 2D parent is replaced by that parent,
            // even if the parent is not stored yet.
            element = GetLinearEntityReference(element, false);
            if (element == null)
            {
                return false;
            }
            LinearEntity3d linearEntity3d = element as LinearEntity3d;
            if (linearEntity3d != null && linearEntity3d.ParentActiveLinearEntity2dInPlan != null && m_elementList.Contains(linearEntity3d.ParentActiveLinearEntity2dInPlan) == true)
            {
                return false;
            }
            LinearEntity2dInPlan linearEntity2dInPlan = element as LinearEntity2dInPlan;
            if (linearEntity2dInPlan != null && linearEntity2dInPlan.ActiveLinearEntity3d != null && m_elementList.Contains(linearEntity2dInPlan.ActiveLinearEntity3d) == true)
            {
                return false;
            }

            // A second add of the same element returns false and keeps the first entry's
            // properties.
            if (m_elementList.Contains(element) == false)
            {
                ModelRelationshipInfo modelInfo = new ModelRelationshipInfo();

                modelInfo.AddProperty(DTMEntityByElementsRule_Feature, (int)featureType);
                modelInfo.AddProperty(DTMEntityByElementsRule_DTMFeatureId, DTMEntityByElementsRule_UndefinedFeatureId);
                modelInfo.AddProperty(DTMEntityByElementsRule_SourceUserTag, sourceUserTag.ToString());
                modelInfo.AddProperty(DTMEntityByElementsRule_ElementFlags, Convert.ToInt32(DTMEntityByElementsRule.ElementFlags.None));
                modelInfo.AddProperty(DTMEntityByElementsRule_Linear3dFromLinearEntity2dInPlanTag, linear3dTag);
                m_elementList.AddAndSetProperties(element, modelInfo);

                return true;
            }
            return false;
        }

        public void AddByID(LinearEntity element, DTMFeatureId featureId, DTMFeatureType featureType)
        {
            AddByID(element, featureId, featureType, -1);
        }

        /// <summary>
        /// Records an element whose DTM feature already exists under featureId, so no store pass
        /// will add it again. The feature type is adjusted with the same closed/open rule as
        /// StoreLinearElement.
        /// </summary>
        public void AddByID(LinearEntity element, DTMFeatureId featureId, DTMFeatureType featureType, long sourceUserTag)
        {
            element = GetLinearEntityReference(element, false);
            if (element == null)
            {
                return;
            }
            List<DPoint3d[]> elemPoints = GetEntityPoints(element, featureType);
            // More than one point array means the geometry has gaps and was (or will be) a
            // multi-segment feature.
            bool hasFeaturePoints = elemPoints.Count > 1;
            // A Hull that has several segments, or whose first segment is not closed, is recorded
            // as HullLine, because only a closed single ring can be a hull.
            if (featureType == DTMFeatureType.Hull)
            {
                // Check if we have an open line, then we need a hull line, otherwise it's a hull.
                DPoint3d[] points = elemPoints[0];
                if (elemPoints.Count > 1 || !DTMEntityErrorFactory.IsElementClosed(points))
                {
                    featureType = DTMFeatureType.HullLine;
                }
            }

            //For cloning sake we should let some info here.
            ModelRelationshipInfo modelInfo = new ModelRelationshipInfo();
            modelInfo.AddProperty(DTMEntityByElementsRule_Feature, (int)featureType);
            modelInfo.AddProperty(DTMEntityByElementsRule_DTMFeatureId, featureId.ToString());
            modelInfo.AddProperty(DTMEntityByElementsRule_SourceUserTag, sourceUserTag.ToString());

            if (hasFeaturePoints)
            {
                modelInfo.AddProperty(DTMEntityByElementsRule_ElementFlags, Convert.ToInt32(DTMEntityByElementsRule.ElementFlags.MultipleFeatures));
            }
            else
            {
                modelInfo.AddProperty(DTMEntityByElementsRule_ElementFlags, Convert.ToInt32(DTMEntityByElementsRule.ElementFlags.None));
            }
            m_elementList.AddAndSetProperties(element, modelInfo);

        }

        /// <summary>
        /// Add new ruled surface 
        /// </summary>
        /// <param name="ruledSurface"></param>
        public void Add(RuledSurfaceEntity ruledSurface)
        {
            if (ruledSurface == null)
            {
                return;
            }

            ModelRelationshipInfo modelInfo = new ModelRelationshipInfo();

            modelInfo.AddProperty(DTMEntityByElementsRule_Feature, (int)DTMFeatureType.GraphicBreak);
            modelInfo.AddProperty(DTMEntityByElementsRule_DTMFeatureId, DTMEntityByElementsRule_UndefinedFeatureId);
            modelInfo.AddProperty(DTMEntityByElementsRule_ElementFlags, Convert.ToInt32(DTMEntityByElementsRule.ElementFlags.None));
            modelInfo.AddProperty(DTMEntityByElementsRule_SourceUserTag, UserTag.ToString());

            m_ruledSurfaceList.AddAndSetProperties(ruledSurface, modelInfo);
        }

        public void Add(IEnumerable<MeshSurfaceEntity> meshSurfaceEntities, DTMFeatureType featureType)
        {
            foreach (MeshSurfaceEntity meshSurfaceEntity in meshSurfaceEntities)
            {
                Add(meshSurfaceEntity, featureType);
            }
        }

        /// <summary>
        /// Add a mesh surface and initialize it
        /// </summary>
        /// <param name="meshSurfaceEntity"></param>
        /// <param name="featureType"></param>
        public void Add(MeshSurfaceEntity meshSurfaceEntity, DTMFeatureType featureType)
        {
            ModelRelationshipInfo modelInfo = new ModelRelationshipInfo();
            modelInfo.AddProperty(DTMEntityByElementsRule_Feature, (int)featureType);
            modelInfo.AddProperty(DTMEntityByElementsRule_MeshUserTag, 60000000L);
            modelInfo.AddProperty(DTMEntityByElementsRule_DTMFeatureId, DTMEntityByElementsRule_UndefinedFeatureId);
            modelInfo.AddProperty(DTMEntityByElementsRule_ElementFlags, Convert.ToInt32(DTMEntityByElementsRule.ElementFlags.None));
            m_meshSurfaceList.AddAndSetProperties(meshSurfaceEntity, modelInfo);
        }

        public void Add(IEnumerable<Bentley.RalmeNo.GeometryModel.RoadwayDesigner.Corridor> corridors, DTMFeatureType featureType)
        {
            foreach (Bentley.RalmeNo.GeometryModel.RoadwayDesigner.Corridor corridor in corridors)
            {
                Add(corridor, featureType);
            }
        }

        /// <summary>
        /// Add a corridor and initialize it
        /// </summary>
        /// <param name="corridor"></param>
        /// <param name="featureType"></param>
        public void Add(Bentley.RalmeNo.GeometryModel.RoadwayDesigner.Corridor corridor, DTMFeatureType featureType)
        {
            ModelRelationshipInfo modelInfo = new ModelRelationshipInfo();
            modelInfo.AddProperty(DTMEntityByElementsRule_Feature, (int)featureType);
            modelInfo.AddProperty(DTMEntityByElementsRule_CorridorUserTag, 110000000L);
            modelInfo.AddProperty(DTMEntityByElementsRule_DTMFeatureId, DTMEntityByElementsRule_UndefinedFeatureId);
            modelInfo.AddProperty(DTMEntityByElementsRule_ElementFlags, Convert.ToInt32(DTMEntityByElementsRule.ElementFlags.None));
            m_corridorList.AddAndSetProperties(corridor, modelInfo);
        }

        /// <summary>
        /// The starting tag is replaced by one from GetNextUserTag when
        /// StoreUnDefinedFlowModelComponent writes the component.
        /// </summary>
        public void Add(FlowModelComponent fmc, DTMFeatureType featureType)
        {
            ModelRelationshipInfo modelInfo = new ModelRelationshipInfo();
            modelInfo.AddProperty(DTMEntityByElementsRule_Feature, (int)featureType);
            modelInfo.AddProperty(DTMEntityByElementsRule_FlowModelComponentUserTag, 140000000L);
            modelInfo.AddProperty(DTMEntityByElementsRule_DTMFeatureId, DTMEntityByElementsRule_UndefinedFeatureId);
            modelInfo.AddProperty(DTMEntityByElementsRule_ElementFlags, Convert.ToInt32(DTMEntityByElementsRule.ElementFlags.None));
            m_flowModelComponentList.AddAndSetProperties(fmc, modelInfo);
        }


        /// <summary>
        /// Call back use by scalable mesh on mesh item selection
        /// </summary>
        /// <param name="facePoints"></param>
        /// <param name="visible"></param>
        /// <param name="param">User tag of the mesh</param>
        private void MeshFaceCallback(DPoint3d[] facePoints, bool visible, object param)
        {
            long userTag = (long)param;

            double tolerancePoint, toleranceLine;
            DTMEdgeOption edgeOption;
            double maxslperpendicularLenght;
            this.InternalDTM.GetTriangulationParameters(out tolerancePoint, out toleranceLine, out edgeOption, out maxslperpendicularLenght);
            List<DPoint3d> points = new List<DPoint3d>(facePoints);
            // Consecutive points closer in XY than the DTM point tolerance are merged; a face that
            // collapses to a single point is skipped. For example, a triangle whose three corners
            // all lie within tolerance of each other adds nothing.
            RemoveDuplicatesPoints(points, tolerancePoint);
            if (points.Count > 1)
            {
                facePoints = points.ToArray();
                // Direct mode: spot types become point features and every other type becomes a
                // linear feature of m_meshFeatureType in the main DTM.
                if (m_temporaryMesh == null)
                {
                    if (m_meshFeatureType == DTMFeatureType.RandomSpots || m_meshFeatureType == DTMFeatureType.GroupSpots)
                    {
                        this.InternalDTM.AddPointFeature(facePoints, userTag);
                    }
                    else
                    {
                        this.InternalDTM.AddLinearFeature(facePoints, m_meshFeatureType, userTag);
                    }
                }
                else
                {
                    // Boundary mode: each face goes into the scratch DTM as a breakline so its
                    // outline can be computed later. For BreakVoid and HullLine the face is also
                    // copied into the main DTM as a breakline, so the mesh's interior shape is
                    // kept there too.
                    m_temporaryMesh.AddLinearFeature(facePoints, DTMFeatureType.Breakline, userTag);
                    if (m_meshFeatureType == DTMFeatureType.BreakVoid || m_meshFeatureType == DTMFeatureType.HullLine)
                    {
                        this.InternalDTM.AddLinearFeature(facePoints, DTMFeatureType.Breakline, userTag);
                    }
                }
            }
        }
        #endregion

        #region PointGroup

        /// <summary>
        ///  Add a PointGroup
        /// </summary>
        /// <param name="pointGroupEntity"></param>
        public void Add(PointGroup pointGroupEntity)
        {
            // Uses the rule's own UserTag as source tag.
            AddPointGroupInternal(pointGroupEntity, this.UserTag);
        }

        /// <summary>
        ///  Add a PointGroup
        /// </summary>
        /// <param name="pointGroupEntity"></param>
        /// <param name="sourceUserTag">User tag of the associated DTM Element source. long.MinValue must be used to specified no DTM Element object</param>
        public void AddWithSourceUserTag(PointGroup pointGroupEntity, long sourceUserTag)
        {
            AddPointGroupInternal(pointGroupEntity, sourceUserTag);
        }

        /// <summary>
        /// Add a PointGroup as a group spots feature type
        /// </summary>
        /// <param name="pointGroupEntity"></param>
        /// <param name="sourceUserTag">User tag of the associated DTM Element source. long.MinValue must be used to specified no DTM Element object</param>
        private void AddPointGroupInternal(PointGroup pointGroupEntity, long sourceUserTag)
        {
            if (!m_pointGroupList.Contains(pointGroupEntity))
            {
                //For cloning sake we should let some info here.
                ModelRelationshipInfo modelInfo = new ModelRelationshipInfo();
                modelInfo.AddProperty(DTMEntityByElementsRule_Feature, (int)DTMFeatureType.GroupSpots);
                modelInfo.AddProperty(DTMEntityByElementsRule_DTMFeatureId, DTMEntityByElementsRule_UndefinedFeatureId);
                modelInfo.AddProperty(DTMEntityByElementsRule_SourceUserTag, sourceUserTag.ToString());
                modelInfo.AddProperty(DTMEntityByElementsRule_ElementFlags, Convert.ToInt32(DTMEntityByElementsRule.ElementFlags.None));
                m_pointGroupList.AddAndSetProperties(pointGroupEntity, modelInfo);
            }
        }

        /// <summary>
        /// Source tag -1 marks an entry that did not come from an import source.
        /// </summary>
        public void AddByID(PointGroup pointGroupEntity, DTMFeatureId featureID)
        {
            AddByID(pointGroupEntity, featureID, -1);
        }

        /// <summary>
        /// Add a PointGroup by FeatureId as a group spots feature type
        /// </summary>
        /// <param name="pointGroupEntity"></param>
        /// <param name="featureID"></param>
        /// <param name="sourceUserTag">User tag of the associated DTM Element source. long.MinValue must be used to specified no DTM Element object</param>
        public void AddByID(PointGroup pointGroupEntity, DTMFeatureId featureID, long sourceUserTag)
        {
            ModelRelationshipInfo modelInfo = new ModelRelationshipInfo();

            modelInfo.AddProperty(DTMEntityByElementsRule_Feature, (int)DTMFeatureType.GroupSpots);
            modelInfo.AddProperty(DTMEntityByElementsRule_DTMFeatureId, featureID.ToString());
            modelInfo.AddProperty(DTMEntityByElementsRule_ElementFlags, Convert.ToInt32(DTMEntityByElementsRule.ElementFlags.None));
            modelInfo.AddProperty(DTMEntityByElementsRule_SourceUserTag, sourceUserTag.ToString());
            m_pointGroupList.AddAndSetProperties(pointGroupEntity, modelInfo);
        }

        /// <summary>
        /// Source tags are stored with ToString, so they are compared here as strings; for example
        /// the tag 42 matches only the stored text "42".
        /// </summary>
        private void RemoveBySourceUserTag(IListWithProperties list, string sourceUserTagString)
        {
            // In reverse order,  as we may call Remove during the iteration. 
            for (int i = list.Count - 1; i >= 0; i--)
            {
                Entity element = list[i] as Entity;
                if (element != null)
                {
                    object storedSourceUserTag = list.GetProperty(element, DTMEntityByElementsRule_SourceUserTag);
                    if (storedSourceUserTag != null && (string)storedSourceUserTag == sourceUserTagString)
                    {
                        // The matching feature is deleted from the DTM by its stored id before the
                        // entry leaves the list, and the target is marked dirty.
                        DTMFeatureId featureId = DTMFeatureId.FromString((string)list.GetProperty(element, DTMEntityByElementsRule_DTMFeatureId));
                        this.InternalDTM.DeleteFeatureById(featureId);
                        MakeTargetDirty();
                        list.Remove(element);
                    }
                }
            }
        }

        /// <summary>
        /// Remove all elements belonging to an DTM Element source
        /// </summary>
        /// <param name="sourceUserTag"></param>
        public void RemoveBySourceUserTag(long sourceUserTag, IObjectTracker objectSpace)
        {
            (objectSpace as IObjectSpace).StartBulkMode();
            // Only the linear, point and point group lists are searched; the calls run between
            // StartBulkMode and PersistBulk so the changes are persisted together.
            string sourceUserTagString = sourceUserTag.ToString();

            RemoveBySourceUserTag(m_elementList, sourceUserTagString);
            RemoveBySourceUserTag(m_pointList, sourceUserTagString);
            RemoveBySourceUserTag(m_pointGroupList, sourceUserTagString);
            (objectSpace as IObjectSpace).PersistBulk();
        }

        #endregion

        #region Remove method

        #region LinearEntity
        /// <summary>
        /// Removes each element in turn; elements that are not stored are ignored.
        /// </summary>
        public void Remove(IEnumerable<LinearEntity> elements)
        {
            foreach (LinearEntity element in elements)
            {
                Remove(element);
            }
        }

        /// <summary>
        /// The element is mapped with existing=true, so a 3D child resolves to its stored 2D parent
        /// and anything not in the rule comes back null.
        /// </summary>
        public void Remove(LinearEntity element)
        {
            element = GetLinearEntityReference(element, true);
            if (element == null)
            {
                return;
            }
            if (m_elementList.Contains(element))
            {
                // The feature is deleted from the DTM, the target is marked dirty, and only then
                // is the entry removed from the list.
                DTMFeatureId featureId = DTMFeatureId.FromString((string)m_elementList.GetProperty(element, DTMEntityByElementsRule_DTMFeatureId));

                //Process remove, any object that has been inside
                this.InternalDTM.DeleteFeatureById(featureId);
                MakeTargetDirty();

                //Remove from store only if not exception
                m_elementList.Remove(element);
            }
        }

        /// <summary>
        /// Gets the linear entity from the sub-entity (LinearEntity3d of a LinearEntity2dInPlan in general)
        /// </summary>
        /// <param name="element"></param>
        /// <param name="existing"></param>
        /// <returns>Returns null if the reference shouldn't be used anymore (it has not been stored previously in the triangulation)</returns>
        private LinearEntity GetLinearEntityReference(LinearEntity element, bool existing)
        {
            if (existing)
            {
                LinearEntity3d linearEntity3d = element as LinearEntity3d;
                if (linearEntity3d != null)
                {
                    if (linearEntity3d.ParentActiveLinearEntity2dInPlan != null)
                    {
                        if (m_elementList.Contains(linearEntity3d.ParentActiveLinearEntity2dInPlan))
                        {
                            return linearEntity3d.ParentActiveLinearEntity2dInPlan;
                        }
                        else
                        {
                            return null;
                        }
                    }
                    else
                    {
                        if (!m_elementList.Contains(linearEntity3d))
                        {
                            return null;
                        }
                    }
                }
                else if (!m_elementList.Contains(element))
                {
                    return null;
                }
            }
            else
            {
                LinearEntity3d linearEntity3d = element as LinearEntity3d;
                if (linearEntity3d != null && linearEntity3d.ParentActiveLinearEntity2dInPlan != null)
                {
                    return linearEntity3d.ParentActiveLinearEntity2dInPlan;
                }
            }
            return element;
        }

        #endregion

        #region MeshSurfaceEntity

        public void Remove(IEnumerable<MeshSurfaceEntity> elements)
        {
            foreach (MeshSurfaceEntity element in elements)
            {
                Remove(element);
            }
        }

        /// <summary>
        /// Remove a mesh
        /// </summary>
        /// <param name="element"></param>
        public void Remove(MeshSurfaceEntity element)
        {
            if (m_meshSurfaceList.Contains(element))
            {
                long userTag = (long)m_meshSurfaceList.GetProperty(element, DTMEntityByElementsRule_MeshUserTag);

                //Process remove, any object that has been inside
                this.InternalDTM.DeleteFeaturesByUserTag(userTag);
                m_meshSurfaceList.Remove(element);
                MakeTargetDirty();
            }
        }

        #endregion

        #region Corridor

        public void Remove(IEnumerable<Corridor> corridors)
        {
            foreach (Corridor corridor in corridors)
            {
                Remove(corridor);
            }
        }

        /// <summary>
        /// Remove a corridor
        /// </summary>
        /// <param name="corridor"></param>
        public void Remove(Corridor corridor)
        {
            if (m_corridorList.Contains(corridor))
            {
                long userTag = (long)m_corridorList.GetProperty(corridor, DTMEntityByElementsRule_CorridorUserTag);

                //Process remove, any object that has been inside
                this.InternalDTM.DeleteFeaturesByUserTag(userTag);
                m_corridorList.Remove(corridor);
                MakeTargetDirty();
            }
        }

        #endregion

        #region FlowModelComponent

        /// <summary>
        /// Deletes all features under the component's user tag, then drops the entry and marks the
        /// target dirty.
        /// </summary>
        public void Remove(FlowModelComponent fmc)
        {
            if (m_flowModelComponentList.Contains(fmc))
            {
                long userTag = (long)m_flowModelComponentList.GetProperty(fmc, DTMEntityByElementsRule_FlowModelComponentUserTag);
                //Process remove, any object that has been inside
                this.InternalDTM.DeleteFeaturesByUserTag(userTag);
                m_flowModelComponentList.Remove(fmc);
                MakeTargetDirty();
            }
        }


        #endregion

        #region PointEntity
        /// <summary>
        /// Deletes the point's feature by its stored id; points not in m_pointList are ignored.
        /// </summary>
        public void Remove(PointEntity3d pointElement3d)
        {
            if (m_pointList.Contains(pointElement3d))
            {
                DTMFeatureId featureId = DTMFeatureId.FromString((string)m_pointList.GetProperty(pointElement3d, DTMEntityByElementsRule_DTMFeatureId));

                //Process remove, any object that has been inside
                this.InternalDTM.DeleteFeatureById(featureId);

                //Remove from store only if not exception
                MakeTargetDirty();
                m_pointList.Remove(pointElement3d);
            }
        }

        /// <summary>
        /// A plan point is represented by its active 3D point; if there is no active 3D point,
        /// nothing is removed.
        /// </summary>
        public void Remove(PointEntity2dInPlan pointInPlan)
        {
            if (pointInPlan.ActivePointEntity3d != null)
            {
                Remove(pointInPlan.ActivePointEntity3d);
            }
        }

        public void Remove(IEnumerable<PointEntity3d> points)
        {
            foreach (PointEntity3d pointElement3d in points)
            {
                Remove(pointElement3d);
            }
        }

        public void Remove(IEnumerable<PointEntity2dInPlan> planPoints)
        {
            foreach (PointEntity2dInPlan pointInPlan in planPoints)
            {
                if (pointInPlan.ActivePointEntity3d != null)
                {
                    Remove(pointInPlan.ActivePointEntity3d);
                }
            }
        }

        #endregion

        #region PointGroup

        public void Remove(PointGroup pointGroupEntity)
        {
            if (m_pointGroupList.Contains(pointGroupEntity))
            {
                DTMFeatureId featureId = DTMFeatureId.FromString((string)m_pointGroupList.GetProperty(pointGroupEntity, DTMEntityByElementsRule_DTMFeatureId));

                //Process remove, any object that has been inside
                this.InternalDTM.DeleteFeatureById(featureId);

                MakeTargetDirty();
                m_pointGroupList.Remove(pointGroupEntity);
            }
        }
        #endregion
        #endregion

        #region Add methods 2

        #region PointEntity
        public void Add(PointEntity3d pointElement3d)
        {
            AddPointInternal(pointElement3d, this.UserTag);
        }

        /// <summary>
        /// A plan point without an active 3D point is not added at all.
        /// </summary>
        public void Add(PointEntity2dInPlan pointInPlan)
        {
            if (pointInPlan.ActivePointEntity3d != null)
            {
                AddPointInternal(pointInPlan.ActivePointEntity3d, this.UserTag);
            }
        }

        public void AddWithSourceUserTag(PointEntity3d pointElement3d, long sourceUserTag)
        {
            AddPointInternal(pointElement3d, sourceUserTag);
        }

        /// <summary>
        /// Records a point once as GroupSpots with the undefined id; its DTM feature is added later
        /// by StoreUnDefinedPoint.
        /// </summary>
        private void AddPointInternal(PointEntity3d pointElement3d, long sourceUserTag)
        {
            if (!m_pointList.Contains(pointElement3d))
            {
                //For cloning sake we should let some info here.
                ModelRelationshipInfo modelInfo = new ModelRelationshipInfo();
                modelInfo.AddProperty(DTMEntityByElementsRule_Feature, (int)DTMFeatureType.GroupSpots);
                modelInfo.AddProperty(DTMEntityByElementsRule_SourceUserTag, sourceUserTag.ToString());
                modelInfo.AddProperty(DTMEntityByElementsRule_DTMFeatureId, DTMEntityByElementsRule_UndefinedFeatureId);
                modelInfo.AddProperty(DTMEntityByElementsRule_ElementFlags, Convert.ToInt32(DTMEntityByElementsRule.ElementFlags.None));
                m_pointList.AddAndSetProperties(pointElement3d, modelInfo);
            }
        }

        public void Add(IEnumerable<PointEntity3d> points)
        {
            foreach (PointEntity3d pointElement3d in points)
            {
                AddPointInternal(pointElement3d, this.UserTag);
            }
        }

        public void Add(IEnumerable<PointEntity2dInPlan> planPoints)
        {
            foreach (PointEntity2dInPlan pointInPlan in planPoints)
            {
                if (pointInPlan.ActivePointEntity3d != null)
                {
                    AddPointInternal(pointInPlan.ActivePointEntity3d, this.UserTag);
                }
            }
        }

        /// <summary>
        /// Source tag -1 marks an entry that did not come from an import source.
        /// </summary>
        public void AddByID(PointEntity3d pointElement3d, DTMFeatureId featureID)
        {
            AddByID(pointElement3d, featureID, -1);
        }

        /// <summary>
        /// Records a point whose DTM feature already exists under featureID; there is no presence
        /// check here.
        /// </summary>
        public void AddByID(PointEntity3d pointElement3d, DTMFeatureId featureID, long sourceUserTag)
        {
            ModelRelationshipInfo modelInfo = new ModelRelationshipInfo();

            modelInfo.AddProperty(DTMEntityByElementsRule_Feature, (int)DTMFeatureType.GroupSpots);
            modelInfo.AddProperty(DTMEntityByElementsRule_DTMFeatureId, featureID.ToString());
            modelInfo.AddProperty(DTMEntityByElementsRule_ElementFlags, Convert.ToInt32(DTMEntityByElementsRule.ElementFlags.None));
            modelInfo.AddProperty(DTMEntityByElementsRule_SourceUserTag, sourceUserTag.ToString());
            m_pointList.AddAndSetProperties(pointElement3d, modelInfo);
        }
        #endregion
        #endregion

        #region Reference
        /// <summary>
        /// Does the DTM contains a reference to this GeometricEntity
        /// </summary>
        /// <param name="entity"></param>
        /// <returns></returns>
        public bool ReferencesEntity(Entity entity)
        {
            bool hasReference = false;
            if (entity is LinearEntity)
            {
                entity = GetLinearEntityReference(entity as LinearEntity, true);
                return entity != null;
            }
            else if (entity is MeshSurfaceEntity)
            {
                hasReference = m_meshSurfaceList.Contains(entity);
            }
            else if (entity is Corridor)
            {
                hasReference = m_corridorList.Contains(entity);
            }
            else if (entity is PointGroup)
            {
                hasReference = m_pointGroupList.Contains(entity);
            }
            else if (entity is PointEntity3d)
            {
                hasReference = m_pointList.Contains(entity);
            }
            else if (entity is CivilObject)
            {
                foreach (GeometricEntity refElement in ((CivilObject)entity).GetReferenceEntities())
                {
                    hasReference = ReferencesEntity(refElement);
                    if (hasReference)
                    {
                        break;
                    }
                }
            }
            return hasReference;
        }

        #endregion



        #region Foreign key implementation

        /// <summary>
        /// Get the ForeignKey associated to the referenced element
        /// Method used by DTMModelCreationObserver when loading DTM from an DGN.
        /// </summary>
        /// <param name="entity"></param>
        /// <returns></returns>
        public String GetForeignKeyByElement(GeometricEntity entity)
        {
            string foreignKey = null;
            if (entity is LinearEntity)
            {
                foreignKey = m_elementList.GetProperty(entity, DTMEntityByElementsRule_ForeignKey) as string;
            }
            else if (entity is PointEntity)
            {
                foreignKey = m_pointList.GetProperty(entity, DTMEntityByElementsRule_ForeignKey) as string;
            }
            else if (entity is PointGroup)
            {
                foreignKey = m_pointGroupList.GetProperty(entity, DTMEntityByElementsRule_ForeignKey) as string;
            }
            else if (entity is MeshSurfaceEntity)
            {
                foreignKey = m_meshSurfaceList.GetProperty(entity, DTMEntityByElementsRule_ForeignKey) as string;
            }
            return foreignKey;
        }
        /// <summary>
        /// Set the Foreignkey for an referenced element
        /// Method used by DTMModelCreationObserver when loading DTM from an DGN.
        /// </summary>
        /// <param name="entity"></param>
        /// <param name="foreignKey"></param>
        public void SetForeignKeyByElement(GeometricEntity entity, string foreignKey)
        {
            if (entity is LinearEntity)
            {
                m_elementList.SetProperty(entity, DTMEntityByElementsRule_ForeignKey, foreignKey);
            }
            else if (entity is PointEntity)
            {
                m_pointList.SetProperty(entity, DTMEntityByElementsRule_ForeignKey, foreignKey);
            }
            else if (entity is PointGroup)
            {
                m_pointGroupList.SetProperty(entity, DTMEntityByElementsRule_ForeignKey, foreignKey);
            }
            else if (entity is MeshSurfaceEntity)
            {
                m_meshSurfaceList.SetProperty(entity, DTMEntityByElementsRule_ForeignKey, foreignKey);
            }
        }

        #endregion

        #region Group Methods

        /// <summary>
        /// Gets the DTM Feature type of an element in a Dtm Entity By Element Rule. 
        /// This method is used typically by the profile model to determine if a feature is a DTM Feature or not.
        /// </summary>
        /// <param name="element">The element for which the feature type needs to be determined</param>
        /// <returns>The DTM feature type</returns>
        public DTMFeatureType GetDTMFeatureType(Entity element)
        {
            IListWithProperties properyTable = null;
            if (element is LinearEntity)
            {
                element = GetLinearEntityReference(element as LinearEntity, true);
                if (element == null)
                {
                    return DTMFeatureType.Breakline;
                }
                properyTable = m_elementList;
            }
            else if (element is MeshSurfaceEntity)
            {
                properyTable = m_meshSurfaceList;
            }
            else if (element is Corridor)
            {
                properyTable = m_corridorList;
            }
            else if (element is PointGroup)
            {
                return DTMFeatureType.GroupSpots;
            }
            else if (element is PointEntity3d)
            {
                return DTMFeatureType.GroupSpots;
            }
            else if (element is CivilObject)
            { //For breaklines, they need that sort of treatment
                IList refCollection = ((CivilObject)element).GetReferenceEntities();
                if (refCollection.Count > 0)
                {
                    if (refCollection[0] is LinearEntity)
                    {
                        properyTable = m_elementList;
                    }
                    else if (refCollection[0] is PointEntity3d)
                    {
                        properyTable = m_pointList;
                    }
                    element = refCollection[0] as Entity;
                }
            }
            return (DTMFeatureType)properyTable.GetProperty(element, DTMEntityByElementsRule_Feature);
        }

        /// <summary>
        /// Changes the DTM feature type for the specified Element. This operation is typically used by the profile mode
        /// and the breakline
        /// </summary>
        /// <param name="element">The element for which the feature type is to be changed</param>
        /// <param name="type">The new DTM feature type</param>
        /// <returns>If the opeartion is success</returns>
        public bool SetDTMFeatureType(Entity element, DTMFeatureType type)
        {
            long userTagEntity = -1;
            DTMFeatureType oldtype = DTMFeatureType.Breakline;
            if (element is LinearEntity)
            {
                element = GetLinearEntityReference(element as LinearEntity, true);
                if (element == null)
                {
                    return false;
                }
                oldtype = (DTMFeatureType)m_elementList.GetProperty(element, DTMEntityByElementsRule_Feature);
                if (type != oldtype)
                {
                    string featureIDX = (string)m_elementList.GetProperty(element, DTMEntityByElementsRule_DTMFeatureId);
                    this.InternalDTM.DeleteFeatureById(DTMFeatureId.FromString(featureIDX));
                    m_elementList.SetProperty(element, DTMEntityByElementsRule_Feature, (int)type);
                    // StoreLinearElement may still replace the new type with its line variant: for
                    // example, a Hull that is set on an open polyline is stored as HullLine.
                    this.StoreLinearElement(element as LinearEntity);
                }
            }
            else if (element is MeshSurfaceEntity)
            {
                userTagEntity = (long)m_meshSurfaceList.GetProperty(element, DTMEntityByElementsRule_MeshUserTag);
                oldtype = (DTMFeatureType)m_meshSurfaceList.GetProperty(element, DTMEntityByElementsRule_Feature);
                if (type != oldtype)
                {
                    this.InternalDTM.DeleteFeaturesByUserTag(userTagEntity);
                    m_meshSurfaceList.SetProperty(element, DTMEntityByElementsRule_Feature, (int)type);
                    AddMeshIntoTerrain(element as MeshSurfaceEntity, type, userTagEntity);
                }
            }
            else if (element is Corridor)
            {
                userTagEntity = (long)m_corridorList.GetProperty(element, DTMEntityByElementsRule_CorridorUserTag);
                oldtype = (DTMFeatureType)m_corridorList.GetProperty(element, DTMEntityByElementsRule_Feature);
                if (type != oldtype)
                {
                    this.InternalDTM.DeleteFeaturesByUserTag(userTagEntity);
                    m_corridorList.SetProperty(element, DTMEntityByElementsRule_Feature, (int)type);
                    AddCorridorIntoTerrain(element as Corridor, type, userTagEntity);
                }
            }
            else if (element is FlowModelComponent)
            {
                userTagEntity = (long)m_flowModelComponentList.GetProperty(element, DTMEntityByElementsRule_FlowModelComponentUserTag);
                oldtype = (DTMFeatureType)m_flowModelComponentList.GetProperty(element, DTMEntityByElementsRule_Feature);
                if (type != oldtype)
                {
                    this.InternalDTM.DeleteFeaturesByUserTag(userTagEntity);
                    m_flowModelComponentList.SetProperty(element, DTMEntityByElementsRule_Feature, (int)type);
                    AddFlowModelComponentIntoTerrain(element as FlowModelComponent, type, userTagEntity);
                }
            }
            else if (element is CivilObject)
            {  //For breaklines, they need that sort of treatment
                // Every linear reference of the civil object is retyped and re-stored; references
                // that are not stored are skipped.
                IList refCollection = ((CivilObject)element).GetReferenceEntities();
                if (refCollection.Count > 0)
                {
                    foreach (object reference in refCollection)
                    {
                        if (reference is LinearEntity)
                        {
                            LinearEntity linearEntity = GetLinearEntityReference(reference as LinearEntity, true);
                            if (linearEntity != null)
                            {
                                oldtype = (DTMFeatureType)m_elementList.GetProperty(linearEntity, DTMEntityByElementsRule_Feature);
                                if (type != oldtype)
                                {
                                    String featureIDX = (String)m_elementList.GetProperty(linearEntity, DTMEntityByElementsRule_DTMFeatureId);
                                    this.InternalDTM.DeleteFeatureById(DTMFeatureId.FromString(featureIDX));
                                    m_elementList.SetProperty(linearEntity, DTMEntityByElementsRule_Feature, (int)type);
                                    this.StoreLinearElement(linearEntity);
                                }
                            }
                        }
                    }
                }
            }
            return true;
        }

        /// <summary>
        /// Gets the linear entity with the specified Feature Id in a DTM Entity By Element Rule
        /// </summary>
        /// <param name="featureId">The Feature Id of the linear entity</param>
        /// <returns>The linear entity, or null</returns>
        public LinearEntity GetLinearEntityByFeatureId(DTMFeatureId featureId, DTMFeatureType featureType)
        {
            string featureIdString = featureId.ToString();

            foreach (object item in m_elementList)
            {
                string str = m_elementList.GetProperty(item, DTMEntityByElementsRule_DTMFeatureId) as string;

                if (str != null && str == featureIdString &&
                    (DTMFeatureType)m_elementList.GetProperty(item, DTMEntityByElementsRule_Feature) == featureType)
                {
                    return item as LinearEntity;
                }
            }
            return null;
        }

        /// <summary>
        /// Linear scan of the point list by id string; returns the first match, or null.
        /// </summary>
        public PointEntity GetPointEntityByFeatureID(DTMFeatureId featureId)
        {
            string featureIdString = featureId.ToString();

            foreach (object item in m_pointList)
            {
                string str = m_pointList.GetProperty(item, DTMEntityByElementsRule_DTMFeatureId) as string;

                if (str != null && str == featureIdString)
                {
                    return item as PointEntity;
                }
            }
            return null;
        }


        /// <summary>
        /// Linear scan of the point group list by id string; returns the first match, or null.
        /// </summary>
        public PointGroup GetPointGroupByFeatureID(DTMFeatureId featureId)
        {
            string featureIdString = featureId.ToString();

            foreach (object item in m_pointGroupList)
            {
                string str = m_pointGroupList.GetProperty(item, DTMEntityByElementsRule_DTMFeatureId) as string;

                if (str != null && str == featureIdString)
                {
                    return item as PointGroup;
                }
            }
            return null;
        }


        #endregion


        #endregion

        #region Properties
        /// <summary>
        /// Gets the elements of the rule. Each linear entity is used to initialize
        /// the triangulation with the following feature index:
        /// 3d_polyline = RANDOM_
        /// polygon = POLYGON_
        /// 3d_line = LINE3D_
        /// line = LINE_
        /// </summary>
        public IEnumerable<LinearEntity> Elements
        {
            // Yields lazily from the live list, so callers should not add or remove elements while
            // enumerating.
            get
            {
                foreach (LinearEntity LinearEntity in m_elementList)
                {
                    yield return LinearEntity;
                }
            }
        }

        /// <summary>
        /// Gets the points of the rule. Each point is used to initialize
        /// the triangulation
        /// </summary>
        public IEnumerable<PointEntity3d> Points
        {
            get
            {
                foreach (PointEntity3d point3d in m_pointList)
                {
                    yield return point3d;
                }
            }
        }

        /// <summary>
        /// Gets the pointGroup from the CIF model, used to add DPoint3d to the DTM.
        /// </summary>
        public IEnumerable<PointGroup> PointGroups
        {
            get
            {
                foreach (PointGroup pointGroup in m_pointGroupList)
                {
                    yield return pointGroup;
                }
            }
        }

        /// <summary>
        /// Gets the MeshSurfaces from the CIF Model, used to add Mesh surface to the DTM 
        /// </summary>
        public IEnumerable<MeshSurfaceEntity> Meshes
        {
            get
            {
                foreach (MeshSurfaceEntity meshSurface in m_meshSurfaceList)
                {
                    yield return meshSurface;
                }
            }
        }

        //I should use some underlying roadwaydesigner model to control the access to corridor objects
        //instead of using directly RoadwayDesigner entity.
        public IEnumerable<Bentley.RalmeNo.GeometryModel.RoadwayDesigner.Corridor> Corridors
        {
            get
            {
                foreach (Bentley.RalmeNo.GeometryModel.RoadwayDesigner.Corridor corridor in m_corridorList)
                {
                    yield return corridor;
                }
            }
        }
        /// <summary>
        /// Gets the interrest on LinearEntity2D.
        /// </summary>
        /// <param name="entity"></param>
        /// <returns></returns>
        protected override GeometricEntityReferencingRule.Linear2dReferenceInterest GetLinear2dReferenceInterest(LinearEntity2d entity)
        {
            return GeometricEntityReferencingRule.Linear2dReferenceInterest.Active3dGeometry;
        }
        #endregion

        #region Triangulation

        /// <summary>
        /// Only entries still marked undefined are written; entries marked with the no-points
        /// sentinel are not retried here.
        /// </summary>
        private void StoreUnDefinedPointGroups()
        {
            foreach (Object entity in this.m_pointGroupList)
            {
                if ((string)m_pointGroupList.GetProperty(entity, DTMEntityByElementsRule_DTMFeatureId) == DTMEntityByElementsRule_UndefinedFeatureId)
                {
                    PointGroup store = entity as PointGroup;
                    this.StoreUnDefinedPointGroup(store);
                }
            }
        }

        /// <summary>
        /// Writes all the group's coordinates as one point feature under the rule's UserTag and
        /// stores the returned id as a string.
        /// </summary>
        private DTMFeatureId StoreUnDefinedPointGroup(PointGroup pointGroupEntity)
        {
            DPoint3d[] points = ToPointArray(pointGroupEntity);
            DTMFeatureId featureId = InternalDTM.AddPointFeature(points, this.UserTag);

            m_pointGroupList.SetProperty(pointGroupEntity, DTMEntityByElementsRule_DTMFeatureId, featureId.ToString());
            return featureId;
        }

        /// <summary>
        /// Writes each mesh that is still undefined.
        /// </summary>
        private void StoreUnDefinedMeshes()
        {
            foreach (Object entity in this.m_meshSurfaceList)
            {
                if ((string)m_meshSurfaceList.GetProperty(entity, DTMEntityByElementsRule_DTMFeatureId) == DTMEntityByElementsRule_UndefinedFeatureId)
                {
                    MeshSurfaceEntity store = entity as MeshSurfaceEntity;
                    this.StoreUndefinedMesh(store);
                }
            }
        }

        /// <summary>
        /// Allocates a fresh user tag from the mesh range and writes the mesh under it. Returns 0
        /// on failure, which UpdateModifiedFeatures reads as "nothing to record" because it only
        /// keeps tags greater than zero.
        /// </summary>
        private long StoreUndefinedMesh(MeshSurfaceEntity meshSurfaceEntity)
        {
            DTMFeatureType type = (DTMFeatureType)m_meshSurfaceList.GetProperty(meshSurfaceEntity, DTMEntityByElementsRule_Feature);
            long userTag = this.TargetDTMEntity.GetNextUserTag(DTMFeatureUserTagRange.DTMMeshSurfaceEntity);
            if (AddMeshIntoTerrain(meshSurfaceEntity, type, userTag))
            {
                MakeTargetDirty();
                return userTag;
            }
            return 0;
        }

        /// <summary>
        /// Boundary-type features (Hole, DrapeHull, DrapeVoid, Island, Hull, Void, BreakVoid) first
        /// collect the faces in a scratch DTM and add only the outline; any other type adds the
        /// faces straight into the DTM. On success the entry's id becomes the DefinedMesh sentinel
        /// and its user tag is saved; on a DTMException an error status with ID 1900 is added and
        /// false is returned before those properties change.
        /// </summary>
        private bool AddMeshIntoTerrain(MeshSurfaceEntity meshSurfaceEntity, DTMFeatureType featureType, long userTag)
        {
            //Remove all same error ids, when reprocessing
            RemoveObjectStatus(1900);
            //	associate user tag with dtm feature  
            switch (featureType)
            {
                case DTMFeatureType.Hole:
                case DTMFeatureType.DrapeHull:
                case DTMFeatureType.DrapeVoid:
                case DTMFeatureType.Island:
                case DTMFeatureType.Hull:
                case DTMFeatureType.Void:
                case DTMFeatureType.BreakVoid:
                    {
                        // A mesh hull cannot be used as a closed hull feature, so Hull and
                        // DrapeHull are added as HullLine; for example, a Hull mesh becomes one
                        // HullLine feature along its outline.
                        if (featureType == DTMFeatureType.Hull || featureType == DTMFeatureType.DrapeHull)
                        {
                            featureType = DTMFeatureType.HullLine;
                        }

                        // Setting the scratch DTM before calling GetFaces is what switches
                        // MeshFaceCallback to boundary mode.
                        m_temporaryMesh = new DTM();
                        m_meshFeatureType = featureType;

                        double tolerancePoint, toleranceLine;
                        DTMEdgeOption edgeOption;
                        double maxslperpendicularLenght;
                        this.InternalDTM.GetTriangulationParameters(out tolerancePoint, out toleranceLine, out edgeOption, out maxslperpendicularLenght);
                        // The scratch DTM copies the main point and line tolerances but uses
                        // BreaklinesAndTriangles and 0.001 for its last parameter, independent of
                        // the main DTM's settings.
                        m_temporaryMesh.SetTriangulationParameters(tolerancePoint, toleranceLine, DTMEdgeOption.BreaklinesAndTriangles, 0.001);
                        try
                        {

                            meshSurfaceEntity.GetFaces(new MeshSurfaceEntity.MeshFaceDelegate(MeshFaceCallback), userTag);
                            m_temporaryMesh.Triangulate();
                            // After triangulating, hull lines that do not come from features are
                            // removed so that GetBoundary returns the outline of the face
                            // breaklines.
                            m_temporaryMesh.RemoveNoneFeatureHullLines();
                            DPoint3d[] boundary = m_temporaryMesh.GetBoundary();
                            // A boundary with fewer than three points cannot enclose an area, so
                            // it is not added.
                            if (boundary != null && boundary.Length >= 3)
                            {
                                InternalDTM.AddLinearFeature(boundary, featureType, userTag);
                            }
                            // The scratch DTM is disposed and cleared so later callbacks go back
                            // to direct mode.
                            m_temporaryMesh.Dispose();
                            m_temporaryMesh = null;
                        }
                        catch (DTMException de)
                        {
                            string message = de.Message;
                            AddObjectStatusMessage("DTM", ObjectStatusCategory.ObjectStatusCategoryType.Error, 1900,
                                "Terrain Element",
                                StringLocalizer.Instance.GetLocalizedString("MeshAdditionToTerrainFailed"),
                                StringLocalizer.Instance.GetLocalizedString("MeshAdditionToTerrainFailed") + " - " + message);
                            return false;
                        }
                    }
                    break;
                default:
                    {
                        // Clearing the scratch DTM puts MeshFaceCallback in direct mode, so every
                        // face goes straight into InternalDTM under the mesh user tag.
                        m_temporaryMesh = null;
                        m_meshFeatureType = featureType;
                        try
                        {

                            meshSurfaceEntity.GetFaces(new MeshSurfaceEntity.MeshFaceDelegate(MeshFaceCallback), userTag);
                        }
                        catch (DTMException de)
                        {
                            string message = de.Message;
                            AddObjectStatusMessage("DTM", ObjectStatusCategory.ObjectStatusCategoryType.Error, 1900,
                                "Terrain Element",
                                StringLocalizer.Instance.GetLocalizedString("MeshAdditionToTerrainFailed"),
                                StringLocalizer.Instance.GetLocalizedString("MeshAdditionToTerrainFailed") + " - " + message);
                            return false;
                        }
                    }
                    break;
            }
            this.m_meshSurfaceList.SetProperty(meshSurfaceEntity, DTMEntityByElementsRule_DTMFeatureId, DTMEntityByElementsRule_DefinedMesh);
            this.m_meshSurfaceList.SetProperty(meshSurfaceEntity, DTMEntityByElementsRule_MeshUserTag, userTag);
            return true;
        }

        /// <summary>
        /// Boundary-type features add only an outline, taken from a triangulation of the corridor's
        /// final lines when its range starts and ends at the same XY point, and from
        /// ExteriorBoundary3d otherwise. Any other type adds every final line, or a point feature
        /// for a single-point segment. Success stores the DefinedCorridor sentinel and the user
        /// tag; a DTMException adds status 2000 and returns false.
        /// </summary>
        private bool AddCorridorIntoTerrain(Corridor corridor, DTMFeatureType featureType, long userTag)
        {
            //Remove all same error ids, when reprocessing
            RemoveObjectStatus(2000);

            switch (featureType)
            {
                case DTMFeatureType.Hole:
                case DTMFeatureType.DrapeHull:
                case DTMFeatureType.DrapeVoid:
                case DTMFeatureType.Island:
                case DTMFeatureType.Hull:
                case DTMFeatureType.Void:
                case DTMFeatureType.BreakVoid:
                    {
                        if (featureType == DTMFeatureType.Hull || featureType == DTMFeatureType.DrapeHull)
                        {
                            featureType = DTMFeatureType.HullLine;
                        }

                        DPoint3d start = corridor.BaseRule.RangeGeometry.StartPoint.Coordinates;
                        DPoint3d end = corridor.BaseRule.RangeGeometry.EndPoint.Coordinates;

                        // Start and end within 0.01 in XY mark a closed corridor, whose outline is
                        // found by triangulating all of its final lines.
                        if (start.IsWithinToleranceXY(end, 0.01))
                        {
                            //create a mesh with all the profiles and then add the boundary.
                            try
                            {
                                DTM meshTemporary = new DTM();
                                //we should triangulate the prefered DTM so that the new DTM 
                                //will have the same behaviors that the preferred one. Additions of point
                                //from CetModelElements to the prefered DTM will be controlled by the rule.
                                double tolerancePoint, toleranceLine;
                                DTMEdgeOption edgeOption;
                                double maxslperpendicularLenght;
                                this.InternalDTM.GetTriangulationParameters(out tolerancePoint, out toleranceLine, out edgeOption, out maxslperpendicularLenght);
                                // Unlike the mesh scratch DTM, this one copies all four
                                // triangulation parameters of the main DTM.
                                meshTemporary.SetTriangulationParameters(tolerancePoint, toleranceLine, edgeOption, maxslperpendicularLenght);

                                foreach (LinearEntity3d headLine in corridor.GetFinalLinearEntities())
                                {
                                    List<DPoint3d[]> elementPoints = GetEntityPoints(headLine, DTMFeatureType.Breakline);
                                    if (elementPoints != null)
                                    {
                                        foreach (DPoint3d[] points in elementPoints)
                                        {
                                            if (points.Length == 1)
                                            {
                                                // Single-point segments go into the scratch DTM as
                                                // points with no user tag, since only the boundary
                                                // is kept from it.
                                                meshTemporary.AddPointFeature(new DPoint3d(points[0].X, points[0].Y, points[0].Z));
                                            }
                                            else if (points.Length > 1)
                                            {
                                                meshTemporary.AddLinearFeature(points, featureType);
                                            }
                                        }
                                    }
                                }
                                meshTemporary.Triangulate();
                                meshTemporary.RemoveNoneFeatureHullLines();
                                DPoint3d[] boundary = meshTemporary.GetBoundary();
                                // The resulting outline is added with the corridor's user tag when
                                // it has at least three points.
                                if (boundary != null && boundary.Length >= 3)
                                {
                                    this.InternalDTM.AddLinearFeature(boundary, featureType, userTag);
                                }
                                meshTemporary.Dispose();
                                meshTemporary = null;
                            }
                            catch (DTMException de)
                            {
                                String message = de.Message;
                                AddObjectStatusMessage("DTM", ObjectStatusCategory.ObjectStatusCategoryType.Error, 2000,
                                    "Terrain Element",
                                    StringLocalizer.Instance.GetLocalizedString("AddingCorridorToTerrainFailed"),
                                    StringLocalizer.Instance.GetLocalizedString("AddingCorridorToTerrainFailed") + " - " + message);
                                return false;
                            }
                        }
                        else
                        {
                            try
                            {
                                //Add the points of the exterior boundary
                                LinearEntity3d exteriorBoundary = corridor.ExteriorBoundary3d;
                                if (exteriorBoundary != null)
                                {
                                    List<DPoint3d[]> elementPoints = GetEntityPoints(exteriorBoundary, DTMFeatureType.Hull);
                                    // The exterior boundary is used only when it gives exactly one
                                    // point array; a boundary with gaps adds nothing and the
                                    // method still succeeds.
                                    if (elementPoints != null && elementPoints.Count == 1)
                                    {
                                        this.InternalDTM.AddLinearFeature(elementPoints[0], featureType, userTag);
                                    }
                                }
                            }
                            catch (DTMException de)
                            {
                                String message = de.Message;
                                AddObjectStatusMessage("DTM", ObjectStatusCategory.ObjectStatusCategoryType.Error, 2000,
                                        "Terrain Element",
                                        StringLocalizer.Instance.GetLocalizedString("AddingCorridorToTerrainFailed"),
                                        StringLocalizer.Instance.GetLocalizedString("AddingCorridorToTerrainFailed") + " - " + message);
                                return false;
                            }
                        }
                        break;
                    }
                default:
                    {
                        //Add headlines as features into DTM
                        try
                        {
                            foreach (LinearEntity3d headLine in corridor.GetFinalLinearEntities())
                            {
                                List<DPoint3d[]> elementPoints = GetEntityPoints(headLine, DTMFeatureType.Breakline);
                                if (elementPoints != null)
                                {
                                    foreach (DPoint3d[] points in elementPoints)
                                    {
                                        if (points.Length == 1)
                                        {
                                            this.InternalDTM.AddPointFeature(new DPoint3d(points[0].X, points[0].Y, points[0].Z), userTag);
                                        }
                                        else if (points.Length > 1)
                                        {
                                            this.InternalDTM.AddLinearFeature(points, featureType, userTag);
                                        }
                                    }
                                }
                            }
                        }
                        catch (DTMException de)
                        {
                            String message = de.Message;
                            AddObjectStatusMessage("DTM", ObjectStatusCategory.ObjectStatusCategoryType.Error, 2000,
                                    "Terrain Element",
                                    StringLocalizer.Instance.GetLocalizedString("AddingCorridorToTerrainFailed"),
                                    StringLocalizer.Instance.GetLocalizedString("AddingCorridorToTerrainFailed") + " - " + message);
                            return false;
                        }
                    }
                    break;
            }
            this.m_corridorList.SetProperty(corridor, DTMEntityByElementsRule_DTMFeatureId, DTMEntityByElementsRule_DefinedCorridor);
            this.m_corridorList.SetProperty(corridor, DTMEntityByElementsRule_CorridorUserTag, userTag);
            return true;
        }

        /// <summary>
        /// Adds each final line of the component under the given user tag, using a point feature
        /// for a single-point segment, then stores the DefinedFlowModel sentinel and the tag. It
        /// has no catch block, so it returns true unless an exception escapes.
        /// </summary>
        private bool AddFlowModelComponentIntoTerrain(FlowModelComponent fmc, DTMFeatureType featureType, long userTag)
        {
            foreach (LinearEntity3d linearEntity in fmc.GetFinalLinearEntities())
            {
                List<DPoint3d[]> elementPoints = GetEntityPoints(linearEntity, DTMFeatureType.Breakline);
                if (elementPoints != null)
                {
                    foreach (DPoint3d[] points in elementPoints)
                    {
                        if (points.Length == 1)
                        {
                            this.InternalDTM.AddPointFeature(new DPoint3d(points[0].X, points[0].Y, points[0].Z), userTag);
                        }
                        else if (points.Length > 1)
                        {
                            this.InternalDTM.AddLinearFeature(points, featureType, userTag);
                        }
                    }
                }
            }

            this.m_flowModelComponentList.SetProperty(fmc, DTMEntityByElementsRule_DTMFeatureId, DTMEntityByElementsRule_DefinedFlowModel);
            this.m_flowModelComponentList.SetProperty(fmc, DTMEntityByElementsRule_FlowModelComponentUserTag, userTag);
            return true;
        }

        /// <summary>
        /// Writes each point that is still undefined.
        /// </summary>
        private void StoreUnDefinedPoints()
        {
            foreach (Object entity in this.m_pointList)
            {
                if ((string)m_pointList.GetProperty(entity, DTMEntityByElementsRule_DTMFeatureId) == DTMEntityByElementsRule_UndefinedFeatureId)
                {
                    PointEntity3d store = entity as PointEntity3d;
                    this.StoreUnDefinedPoint(store);
                }
            }
        }


        /// <summary>
        /// Adds the point under the rule's UserTag, stores the new id as a string and marks the
        /// target dirty.
        /// </summary>
        private DTMFeatureId StoreUnDefinedPoint(PointEntity3d pointElement3d)
        {
            DPoint3d baseGeometry = pointElement3d.Coordinates;

            DTMFeatureId featureId = InternalDTM.AddPointFeature(baseGeometry, this.UserTag);

            m_pointList.SetProperty(pointElement3d, DTMEntityByElementsRule_DTMFeatureId, featureId.ToString());
            MakeTargetDirty();

            return featureId;
        }

        /// <summary>
        /// Builds one GraphicBreak feature per undefined ruled surface by walking its two point
        /// collections together: each pass adds one "from" point, two "to" points, then a second
        /// "from" point. With from A0,A1 and to B0,B1 the feature is A0,B0,B1,A1.
        /// </summary>
        private void StoreUnDefinedRuleSurfaces()
        {
            foreach (Object entity in this.m_ruledSurfaceList)
            {
                if ((string)m_ruledSurfaceList.GetProperty(entity, DTMEntityByElementsRule_DTMFeatureId) == DTMEntityByElementsRule_UndefinedFeatureId)
                {
                    RuledSurfaceEntity store = entity as RuledSurfaceEntity;
                    LinearPointCollection collection1 = store.FromPointCollectionEntity.PointCollection;
                    LinearPointCollection collection2 = store.ToPointCollectionEntity.PointCollection;
                    IEnumerator enumerator1 = collection1.GetEnumerator();
                    IEnumerator enumerator2 = collection2.GetEnumerator();
                    List<DPoint3d> points = new List<DPoint3d>();
                    while (enumerator1.MoveNext())
                    {
                        points.Add((enumerator1.Current as LinearPoint).Coordinates);
                        enumerator2.MoveNext();
                        points.Add((enumerator2.Current as LinearPoint).Coordinates);
                        enumerator2.MoveNext();
                        points.Add((enumerator2.Current as LinearPoint).Coordinates);
                        enumerator1.MoveNext();
                        points.Add((enumerator1.Current as LinearPoint).Coordinates);
                    }
                    //Now add points to the DTM feature.
                    DTMFeatureId featureId = InternalDTM.AddLinearFeature(points.ToArray(), DTMFeatureType.GraphicBreak, UserTag);

                    m_ruledSurfaceList.SetProperty(store, DTMEntityByElementsRule_DTMFeatureId, featureId.ToString());
                    MakeTargetDirty();
                }
            }
        }

        /// <summary>
        /// Writes each linear entity that is still undefined.
        /// </summary>
        private void StoreUnDefinedLinearElements()
        {
            foreach (Object entity in this.m_elementList)
            {
                if ((string)m_elementList.GetProperty(entity, DTMEntityByElementsRule_DTMFeatureId) == DTMEntityByElementsRule_UndefinedFeatureId)
                {
                    LinearEntity store = entity as LinearEntity;
                    this.StoreLinearElement(store);
                }
            }
        }

        /// <summary>
        /// Reads the stored type, extracts the points for the stored profile tag, turns
        /// closed-shape types into their line variants when the geometry is open or has gaps, and
        /// then adds a point, a linear or a multi-segment feature. The final type, the id and the
        /// flags are written back to the entry, so later reads see, for example, HullLine rather
        /// than Hull. Returns the new id, or NullId when there are no points or the add fails.
        /// </summary>
        private DTMFeatureId StoreLinearElement(LinearEntity linearEntity)
        {
            DTMFeatureType dtmFeatureType = (DTMFeatureType)m_elementList.GetProperty(linearEntity, DTMEntityByElementsRule_Feature);
            List<DPoint3d[]> elementPoints = GetReferencedEntityPoints(linearEntity);
            // More than one point array means the geometry has gaps, which rules out every
            // closed-shape type.
            bool hasFeaturePoints = elementPoints != null && elementPoints.Count > 1;

            //Closed or not?
            if (elementPoints != null && elementPoints.Count > 0)
            {
                DPoint3d[] points = elementPoints[0];
                if (dtmFeatureType == DTMFeatureType.Hull)
                {
                    // Check if we have an open line, then we need a hull line, otherwise it's a hull.
                    if (hasFeaturePoints || !DTMEntityErrorFactory.IsElementClosed(points))
                    {
                        dtmFeatureType = DTMFeatureType.HullLine;
                    }
                }
                else if (dtmFeatureType == DTMFeatureType.Void)
                {
                    if (hasFeaturePoints || !DTMEntityErrorFactory.IsElementClosed(points))
                    {
                        dtmFeatureType = DTMFeatureType.VoidLine;
                    }
                }
                else if (dtmFeatureType == DTMFeatureType.DrapeVoid)
                {
                    if (hasFeaturePoints || !DTMEntityErrorFactory.IsElementClosed(points))
                    {
                        dtmFeatureType = DTMFeatureType.VoidLine;
                    }
                }
                else if (dtmFeatureType == DTMFeatureType.Island)
                {
                    if (hasFeaturePoints || !DTMEntityErrorFactory.IsElementClosed(points))
                    {
                        dtmFeatureType = DTMFeatureType.IslandLine;
                    }
                }
                else if (dtmFeatureType == DTMFeatureType.DrapeHull)
                {
                    if (hasFeaturePoints || !DTMEntityErrorFactory.IsElementClosed(points))
                    {
                        dtmFeatureType = DTMFeatureType.HullLine;
                    }
                }
            }
            // GraphicBreak is always stored as SoftBreakline for linear entities.
            if (dtmFeatureType == DTMFeatureType.GraphicBreak)
            {
                dtmFeatureType = DTMFeatureType.SoftBreakline;
            }
            try
            {
                // With no points the entry keeps a record marked with the no-points sentinel, so a
                // later change to the entity can still add it.
                if (elementPoints == null || elementPoints.Count == 0)
                {
                    m_elementList.SetProperty(linearEntity, DTMEntityByElementsRule_DTMFeatureId, DTMEntityByElementsRule_NoFeaturePoints);
                    m_elementList.SetProperty(linearEntity, DTMEntityByElementsRule_Feature, (int)dtmFeatureType);
                    m_elementList.SetProperty(linearEntity, DTMEntityByElementsRule_ElementFlags, Convert.ToInt32(ElementFlags.None));
                    return DTMFeatureId.NullId;

                }

                if (elementPoints != null)
                {
                    DTM dtm = this.InternalDTM;
                    DTMFeatureId featureid;
                    long userTagX = UserTag;
                    // A single array holding one point, as GetElementPoints returns for a
                    // zero-length element, becomes a point feature.
                    if (elementPoints.Count == 1)
                    {
                        DPoint3d[] points = elementPoints[0];
                        if (points.Length == 1)
                        {
                            featureid = dtm.AddPointFeature(points[0], userTagX);
                        }
                        else
                        {
                            featureid = dtm.AddLinearFeature(points, dtmFeatureType, userTagX);
                        }
                    }
                    else if (elementPoints.Count > 1)
                    {
                        featureid = dtm.AddFeatureWithMultipleSegments(elementPoints, dtmFeatureType, userTagX);
                    }
                    else
                    {
                        featureid = DTMFeatureId.NullId;
                    }
                    MakeTargetDirty();
                    m_elementList.SetProperty(linearEntity, DTMEntityByElementsRule_DTMFeatureId, featureid.ToString());
                    m_elementList.SetProperty(linearEntity, DTMEntityByElementsRule_Feature, (int)dtmFeatureType);

                    if (hasFeaturePoints)
                    {
                        m_elementList.SetProperty(linearEntity, DTMEntityByElementsRule_ElementFlags, Convert.ToInt32(ElementFlags.MultipleFeatures));
                    }
                    else
                    {
                        m_elementList.SetProperty(linearEntity, DTMEntityByElementsRule_ElementFlags, Convert.ToInt32(ElementFlags.None));
                    }
                    return featureid;
                }
            }
            catch (Exception exc)
            {
                // The warning is placed at the middle vertex of the first array: for 5 points
                // Floor(2.5) = 2, the third vertex.
                DPoint3d[] pts = elementPoints[0];
                int middle = (int)Math.Floor(pts.Length * 0.5);
                DPoint3d p = new DPoint3d(pts[middle].X, pts[middle].Y, pts[middle].Z);
                // The exception text is upper-cased and stripped of spaces before the comparison,
                // so only that specific message produces status 1300, marked clearable; any other
                // failure produces 1400. The entry's properties are not changed, so an undefined
                // element stays undefined.
                if (exc.Message.ToUpper().Replace(" ", "") == "HULLFEATUREALREADYEXISTSINDTM")
                {
                    ObjectStatus status =
                        AddGeometricObjectStatusMessage("DTM", ObjectStatusCategory.ObjectStatusCategoryType.Warning,
                            1300, TargetDTMEntity.Name,
                            StringLocalizer.Instance.GetLocalizedString("MultipleBoundaryDetected"),
                            StringLocalizer.Instance.GetLocalizedString("MultipleBoundaryDetectedDescr"),
                            p, TargetDTMEntity.GeometricSpace);
                    status.IsClearable = true;
                }
                else
                {
                    AddGeometricObjectStatusMessage("DTM", ObjectStatusCategory.ObjectStatusCategoryType.Warning, 1400,
                        TargetDTMEntity.Name,
                        StringLocalizer.Instance.GetLocalizedString("UnSpecifiedErrorAddingFeature"),
                        StringLocalizer.Instance.GetLocalizedString("UnSpecifiedErrorAddingFeatureDescr"),
                        p, TargetDTMEntity.GeometricSpace);
                }
            }
            return DTMFeatureId.NullId;
        }

        /// <summary>
        /// Writes each corridor that is still undefined.
        /// </summary>
        private void StoreUnDefinedCorridors()
        {
            foreach (Object entity in this.m_corridorList)
            {
                if ((string)m_corridorList.GetProperty(entity, DTMEntityByElementsRule_DTMFeatureId) == DTMEntityByElementsRule_UndefinedFeatureId)
                {
                    Corridor store = (Corridor)entity;
                    this.StoreUndefinedCorridor(store);
                }
            }
        }

        /// <summary>
        /// This method is used when one Corridor is not yet stored inside the DTM.
        /// </summary>
        /// <param name="corridor"></param>
        /// <returns></returns>
        private long StoreUndefinedCorridor(Corridor corridor)
        {
            DTMFeatureType type = (DTMFeatureType)m_corridorList.GetProperty(corridor, DTMEntityByElementsRule_Feature);
            long userTag = this.TargetDTMEntity.GetNextUserTag(DTMFeatureUserTagRange.DTMFeaturesFromCorridor);

            if (AddCorridorIntoTerrain(corridor, type, userTag))
            {
                MakeTargetDirty();
                return userTag;
            }
            return 0;
        }

        /// <summary>
        /// Writes each flow model component that is still undefined.
        /// </summary>
        private void StoreUnDefinedFlowModelComponent()
        {
            foreach (Object entity in this.m_flowModelComponentList)
            {
                if ((string)m_flowModelComponentList.GetProperty(entity, DTMEntityByElementsRule_DTMFeatureId) == DTMEntityByElementsRule_UndefinedFeatureId)
                {
                    FlowModelComponent store = (FlowModelComponent)entity;
                    this.StoreUnDefinedFlowModelComponent(store);
                }
            }
        }

        /// <summary>
        /// Allocates a fresh tag from the flow model range, writes the component and marks the
        /// target dirty; returns 0 only if the add reports failure.
        /// </summary>
        private long StoreUnDefinedFlowModelComponent(FlowModelComponent flowModelComponent)
        {
            DTMFeatureType type = (DTMFeatureType)m_flowModelComponentList.GetProperty(flowModelComponent, DTMEntityByElementsRule_Feature);
            long userTag = this.TargetDTMEntity.GetNextUserTag(DTMFeatureUserTagRange.DTMFeaturesFromFlowModelComponent);

            if (AddFlowModelComponentIntoTerrain(flowModelComponent, type, userTag))
            {
                MakeTargetDirty();
                return userTag;
            }
            return 0;
        }

        /// <summary>
        /// Each pass only picks entries whose id is still the undefined sentinel and replaces it on
        /// success, so running this again does not add the same entity twice.
        /// </summary>
        private void StoreUndefinedFeatures()
        {

            //Undefined PointGroup
            StoreUnDefinedPointGroups();
            //Undefined mesh
            StoreUnDefinedMeshes();

            //Undefined points
            StoreUnDefinedPoints();

            //Undefined rule surface
            StoreUnDefinedRuleSurfaces();

            //Undefined LinearEntity
            StoreUnDefinedLinearElements();

            //Undefined corridor
            StoreUnDefinedCorridors();

            //Undefined FlowModelComponent
            StoreUnDefinedFlowModelComponent();

        }

        /// <summary>
        /// The removal of a relationship to a point group counts as an impact even where the base
        /// rule would not; every other change is left to the base decision.
        /// </summary>
        protected override bool HasImpact(ObjectChangeInfo changeInfo)
        {
            if (changeInfo.CLRObject is PointGroup && changeInfo.Action == Bentley.EC.Persistence.ChangeSetElementState.Deleted && changeInfo.IsOnRelationship)
            {
                return true;
            }
            return base.HasImpact(changeInfo);
        }

        /// <summary>
        /// Modify the target dtm to reflect new state of elements
        /// </summary>
        protected override TargetEvaluationStatus OnPreEvaluation(IObjectTracker objectSpace,
            IEnumerable<ObjectChangeInfo> changeEvents)
        {
            GeometricModel geoModel = CivilModel.GetDataSetModel<GeometricModel>();
            if (geoModel.CreateThreeDSpaceIfNotExist())
            {
                objectSpace.PersistChanges(geoModel);
            }
            ThreeDSpace geometricSpace = geoModel.ThreeDSpace;

            bool apply = false;
            bool storeUndefined = false;
            HashSet<object> doneObjects = new HashSet<object>();
            foreach (ObjectChangeInfo changeInfo in changeEvents)
            {
                if (changeInfo.Action == Bentley.EC.Persistence.ChangeSetElementState.Deleted)
                {
                    object changedObject = changeInfo.CLRObject;
                    if (!doneObjects.Contains(changedObject))
                    {
                        doneObjects.Add(changedObject);

                        LinearEntity3d linearEntity3d = changedObject as LinearEntity3d;
                        LinearEntity2dInPlan linearEntity2dInPlan = changedObject as LinearEntity2dInPlan;
                        PointEntity3d pnt3d = changedObject as PointEntity3d;
                        PointGroup pointGroup = changedObject as PointGroup;
                        MeshSurfaceEntity meshSurfaceEntity = changedObject as MeshSurfaceEntity;
                        DTMEntity dtmEntity = changedObject as DTMEntity;
                        Corridor corridor = changedObject as Corridor;
                        FlowModelComponent flowModelComponent = changedObject as FlowModelComponent;
                        DTMEntityByElementsRule thisRule = changedObject as DTMEntityByElementsRule;
                        if (linearEntity3d != null || linearEntity2dInPlan != null)
                        {
                            apply = true;
                            // ChangeLinearEntity deletes the feature when the entity is no longer
                            // valid or has no points, and otherwise replaces its geometry.
                            ChangeLinearEntity(objectSpace, changedObject as LinearEntity, geometricSpace);
                            doneObjects.Add(changedObject);
                        }
                        else if (pointGroup != null)
                        {
                            apply = true;
                            ChangePointGroup(pointGroup, geometricSpace);
                        }
                        else if (pnt3d != null)
                        {
                            apply = true;
                            ChangePointEntity(pnt3d, geometricSpace);
                        }
                        else if (meshSurfaceEntity != null)
                        {
                            apply = true;
                            ChangeMeshSurfaceEntity(meshSurfaceEntity, geometricSpace);
                        }
                        else if (corridor != null)
                        {
                            apply = true;
                            ChangeCorridor(corridor, geometricSpace);
                        }
                        else if (flowModelComponent != null)
                        {
                            ChangeFlowModelComponent(flowModelComponent, geometricSpace);
                            apply = true;
                        }
                        else if (changeInfo.IsOnRelationship && changeInfo.RelationshipChangeInfo.TargetIsDeleted)
                        {
                            // The relationship info still holds the properties of the removed
                            // entry, so its stored id says how its features are to be removed.
                            ModelRelationshipInfo modelRelationshipInfo = changeInfo.RelationshipChangeInfo.ModelRelationshipInfo;
                            if (modelRelationshipInfo != null)
                            {
                                DTM dtm = this.InternalDTM;
                                string idStr = (string)modelRelationshipInfo.GetProperty(DTMEntityByElementsRule_DTMFeatureId);
                                // The three sentinels lead to deletion by the saved user tag; any
                                // other non-null id is deleted as a single feature.
                                if (idStr == DTMEntityByElementsRule_DefinedCorridor)
                                {
                                    long userTag = (long)modelRelationshipInfo.GetProperty(DTMEntityByElementsRule_CorridorUserTag);
                                    dtm.DeleteFeaturesByUserTag(userTag);
                                }
                                else if (idStr == DTMEntityByElementsRule_DefinedMesh)
                                {
                                    long userTag = (long)modelRelationshipInfo.GetProperty(DTMEntityByElementsRule_MeshUserTag);
                                    dtm.DeleteFeaturesByUserTag(userTag);
                                }
                                else if (idStr == DTMEntityByElementsRule_DefinedFlowModel)
                                {
                                    long userTag = (long)modelRelationshipInfo.GetProperty(DTMEntityByElementsRule_FlowModelComponentUserTag);
                                    dtm.DeleteFeaturesByUserTag(userTag);
                                }
                                else if (idStr != null)
                                {
                                    DTMFeatureId featureId = DTMFeatureId.FromString(idStr);
                                    dtm.DeleteFeatureById(featureId);
                                }
                                apply = true;
                            }
                        }
                        else if (thisRule != null)
                        {
                            if (changeInfo.IsOnRelationship && changeInfo.RelationshipChangeInfo.Action == Bentley.EC.Persistence.ChangeSetElementState.Added)
                            {
                                // We should store possibly undefined features when the rule has been pasted
                                storeUndefined = true;
                            }
                        }
                        else if (dtmEntity != null)
                        {
                            // A change on a DTM entity alone is enough to accept re-evaluation.
                            apply = true;
                        }
                    }
                }
            }
            if (storeUndefined)
            {
                this.StoreUndefinedFeatures();
            }
            if (apply)
            {
                return TargetEvaluationStatus.Accepted;
            }
            return TargetEvaluationStatus.Rejected;
        }


        /// <summary>
        /// The base geometry is chosen by feature type and profile tag, then converted to point
        /// arrays, which may be null when there is no geometry.
        /// </summary>
        private static List<DPoint3d[]> GetEntityPoints(LinearEntity refLinearEntity, DTMFeatureType featureType, bool closePoints, ProfileType tag)
        {
            Bentley.RalmeNo.LinearGeometry.LinearElement baseGeometry = GetEntityBaseGeometry(refLinearEntity, featureType, (int)tag);

            return GetElementPoints(baseGeometry, closePoints);
        }

        /// <summary>
        /// Uses the active profile and does not close the points.
        /// </summary>
        internal static List<DPoint3d[]> GetEntityPoints(LinearEntity refLinearEntity, DTMFeatureType featureType)
        {
            return GetEntityPoints(refLinearEntity, featureType, false, ProfileType.Active);
        }
        /// <summary>
        /// Uses the active profile; closePoints adds the first point again at the end.
        /// </summary>
        internal static List<DPoint3d[]> GetEntityPoints(LinearEntity refLinearEntity, DTMFeatureType featureType, bool closePoints)
        {
            return GetEntityPoints(refLinearEntity, featureType, closePoints, ProfileType.Active);
        }

        /// <summary>
        /// Reads the stored profile tag; entries without an "L3D" property fall back to 0, the
        /// active profile.
        /// </summary>
        private List<DPoint3d[]> GetReferencedEntityPoints(LinearEntity refLinearEntity)
        {
            DTMFeatureType featureType = (DTMFeatureType)m_elementList.GetProperty(refLinearEntity, DTMEntityByElementsRule_Feature);
            int tagInt = 0;
            object tagObj = m_elementList.GetProperty(refLinearEntity, DTMEntityByElementsRule_Linear3dFromLinearEntity2dInPlanTag);
            if (tagObj != null)
            {
                tagInt = (int)tagObj;
            }
            return GetEntityPoints(refLinearEntity, featureType, false, (ProfileType)tagInt);
        }

        /// <summary>
        /// Rebuilds one stored linear entity's feature after a change. Entities that are not stored
        /// or have no id are ignored. Invalid state or no points deletes the feature and marks the
        /// entry with the no-points sentinel. Otherwise the flags are updated, hull rules are
        /// checked, and the geometry replaces the feature in place or, if that fails, is added as a
        /// new feature whose id is stored.
        /// </summary>
        private void ChangeLinearEntity(IObjectTracker objectSpace, LinearEntity refLinearEntity, GeometricSpace geoSpace)
        {
            if (!m_elementList.Contains(refLinearEntity))
            {
                return;
            }

            string idStr = m_elementList.GetProperty(refLinearEntity, DTMEntityByElementsRule_DTMFeatureId) as string;
            if (idStr == null)
            {
                return;
            }

            DTMFeatureId featureId = DTMFeatureId.FromString(idStr);
            string foreignKey = m_elementList.GetProperty(refLinearEntity, DTMEntityByElementsRule_ForeignKey) as String;
            DTMFeatureType featureType = (DTMFeatureType)m_elementList.GetProperty(refLinearEntity, DTMEntityByElementsRule_Feature);
            ElementFlags elementFlags = ElementFlags.None;
            if (m_elementList.GetProperty(refLinearEntity, DTMEntityByElementsRule_ElementFlags) != null)
            {
                elementFlags = (ElementFlags)m_elementList.GetProperty(refLinearEntity, DTMEntityByElementsRule_ElementFlags);
            }

            DTM dtm = this.InternalDTM;
            List<DPoint3d[]> elementPoints = GetReferencedEntityPoints(refLinearEntity);
            // More than one array means the geometry has gaps, so it must be written as a
            // multi-segment feature.
            bool hasFeaturePoints = elementPoints != null && elementPoints.Count > 1;
            if ((elementPoints == null || (elementPoints.Count == 0)) ||
                (refLinearEntity.State != State.Valid)) 
            {
                //Something went wrong remove this object
                //Cross checking required
                this.InternalDTM.DeleteFeatureById(DTMFeatureId.FromString(idStr));
                m_elementList.SetProperty(refLinearEntity, DTMEntityByElementsRule_DTMFeatureId, DTMEntityByElementsRule_NoFeaturePoints);
                m_elementList.SetProperty(refLinearEntity, DTMEntityByElementsRule_ElementFlags, Convert.ToInt32(DTMEntityByElementsRule.ElementFlags.None));

                dtm.DeleteFeatureById(DTMFeatureId.FromString(idStr));
                return;
            }

            if (elementPoints != null)
            {
                m_elementList.SetProperty(refLinearEntity, DTMEntityByElementsRule_Feature, (int)featureType);

                if (hasFeaturePoints)
                {
                    // Only the MultipleFeatures bit is set or cleared; other bits in the stored
                    // flags are kept.
                    elementFlags |= ElementFlags.MultipleFeatures;
                }
                else
                {
                    elementFlags &= ~ElementFlags.MultipleFeatures;
                }
                m_elementList.SetProperty(refLinearEntity, DTMEntityByElementsRule_ElementFlags, Convert.ToInt32(elementFlags));
                if (foreignKey != null)
                {
                    m_elementList.SetProperty(refLinearEntity, DTMEntityByElementsRule_ForeignKey, foreignKey);
                }
                bool addFeature = true;
                // CheckHullState may change featureType to HullLine and returns false when the
                // feature must not be added yet.
                if (featureType == DTMFeatureType.Hull || featureType == DTMFeatureType.HullLine)
                {
                    addFeature = CheckHullState(dtm, refLinearEntity, elementPoints, featureId, ref featureType, objectSpace, geoSpace);
                }
                if (hasFeaturePoints == false)
                {
                    if (addFeature)
                    {
                        DPoint3d[] points = elementPoints[0];
                        // Try to replace the feature points
                        if (!dtm.TryReplaceFeaturePoints(featureId, points))
                        {
                            // Try adding the feature if it does not exist.
                            DTMFeatureId featureID = InternalDTM.AddLinearFeature(points, featureType, this.UserTag);
                            m_elementList.SetProperty(refLinearEntity, DTMEntityByElementsRule_DTMFeatureId, featureID.ToString());
                        }
                    }
                }
                else
                {
                    // Try to replace the feature with its (new) segments.
                    if (addFeature)
                    {
                        // Same in-place replace for multi-segment geometry, falling back to a new
                        // multi-segment feature with its id stored.
                        if (!dtm.TryReplaceFeatureWithMultipleSegments(elementPoints, featureId))
                        {
                            DTMFeatureId featureID = dtm.AddFeatureWithMultipleSegments(elementPoints, featureType, this.UserTag);
                            m_elementList.SetProperty(refLinearEntity, DTMEntityByElementsRule_DTMFeatureId, featureID.ToString());
                        }
                    }
                }
                MakeTargetDirty();
            }
        }

        /// <summary>
        /// A multi-segment Hull clears any hull status (1500 or 1600), becomes HullLine and has its
        /// old feature deleted, so the caller re-adds it. A single closed HullLine or a single open
        /// Hull gets a warning at its first point (1500 or 1600), and the method returns false so
        /// the caller adds nothing. If the same warning already exists, only its location is moved.
        /// A valid single-segment hull clears either warning.
        /// </summary>
        private bool CheckHullState(DTM dtm, LinearEntity entity, List<DPoint3d[]> elementPoints, DTMFeatureId featureID, 
            ref DTMFeatureType featureType, IObjectTracker objectSpace, GeometricSpace geoSpace)
        {
            // A hull made of several segments is replaced by a hull line.
            if (elementPoints.Count > 1 && featureType == DTMFeatureType.Hull)
            {
                if (entity.ObjectStatus != null)
                {
                    if (entity.ObjectStatus.ErrorID == 1500 || entity.ObjectStatus.ErrorID == 1600)
                    {
                        objectSpace.MarkForDeletion(entity.ObjectStatus);
                        entity.ObjectStatus = null;
                    }
                }
                // change to show element type as hull line.
                featureType = DTMFeatureType.HullLine;
                // we need to delete the hull feature and add it back as a hull line.
                dtm.DeleteFeatureById(featureID);
            }
            // Feature with one element (could be open)
            else if (elementPoints.Count == 1)
            {
                DPoint3d[] points = elementPoints[0];
                // For example, a closed ring typed HullLine takes the 1500 path, and an open
                // polyline typed Hull takes the 1600 path.
                bool isClosed = DTMEntityErrorFactory.IsElementClosed(points);
                // Closed Hull line with single point on first element
                if (isClosed && featureType == DTMFeatureType.HullLine)
                {
                    if (entity.ObjectStatus != null && entity.ObjectStatus.ErrorID == 1500)
                    {
                        ((GeometricObjectStatus)entity.ObjectStatus).SpriteLocation = points[0];
                        return false;
                    }

                    // Any other existing status on the entity is marked for deletion and replaced
                    // by the new warning.
                    if (entity.ObjectStatus != null)
                    {
                        objectSpace.MarkForDeletion(entity.ObjectStatus);
                        entity.ObjectStatus = null;
                    }
                    ObjectStatus status = AddGeometricObjectStatus("DTM", ObjectStatusCategory.ObjectStatusCategoryType.Warning, 1500,
                        TargetDTMEntity.Name,
                        StringLocalizer.Instance.GetLocalizedString("ClosedHullLineFound"),
                        StringLocalizer.Instance.GetLocalizedString("ClosedHullLineFoundDescr"),
                        points[0], geoSpace);
                    status.IsClearable = true;
                    status.ErrorID = 1500;
                    entity.ObjectStatus = status;
                    return false;
                }
                // Open Hull with single point on first element
                else if (!isClosed && featureType == DTMFeatureType.Hull)
                {
                    if (entity.ObjectStatus != null && entity.ObjectStatus.ErrorID == 1600)
                    {
                        ((GeometricObjectStatus)entity.ObjectStatus).SpriteLocation = points[0];
                        return false;
                    }

                    if (entity.ObjectStatus != null)
                    {
                        objectSpace.MarkForDeletion(entity.ObjectStatus);
                        entity.ObjectStatus = null;
                    }
                    ObjectStatus status = AddGeometricObjectStatus("DTM", ObjectStatusCategory.ObjectStatusCategoryType.Warning, 1600,
                        TargetDTMEntity.Name,
                        StringLocalizer.Instance.GetLocalizedString("OpenHullFound"),
                        StringLocalizer.Instance.GetLocalizedString("OpenHullFoundDescr"),
                        points[0], geoSpace);
                    status.IsClearable = true;
                    status.ErrorID = 1600;
                    entity.ObjectStatus = status;
                    return false;
                }
                // Valid hull or hull line on first element - clear hull errors.
                else if ((!isClosed && featureType == DTMFeatureType.HullLine) || (isClosed && featureType == DTMFeatureType.Hull))
                {
                    if (entity.ObjectStatus != null)
                    {
                        if (entity.ObjectStatus.ErrorID == 1500 || entity.ObjectStatus.ErrorID == 1600)
                        {
                            objectSpace.MarkForDeletion(entity.ObjectStatus);
                            entity.ObjectStatus = null;
                        }
                    }
                }
            }
            return true;
        }

        /// <summary>
        /// Resets the entry's type to GroupSpots, replaces the point in place or, if no feature has
        /// the stored id, adds a new one and stores its id, then marks the target dirty.
        /// </summary>
        private void ChangePointEntity(PointEntity3d refPointEntity3d, GeometricSpace geoSpace)
        {
            string idString = m_pointList.GetProperty(refPointEntity3d, DTMEntityByElementsRule_DTMFeatureId) as string;
            string foreignKey = m_pointList.GetProperty(refPointEntity3d, DTMEntityByElementsRule_ForeignKey) as String;
            DPoint3d baseGeometry = refPointEntity3d.Coordinates;

            m_pointList.SetProperty(refPointEntity3d, DTMEntityByElementsRule_Feature, (int)DTMFeatureType.GroupSpots);
            if (foreignKey != null)
            {
                m_pointList.SetProperty(refPointEntity3d, DTMEntityByElementsRule_ForeignKey, foreignKey);
            }
            if (!InternalDTM.TryReplaceFeaturePoints(DTMFeatureId.FromString(idString), new DPoint3d[] { baseGeometry }))
            {
                DTMFeatureId featureId = InternalDTM.AddPointFeature(baseGeometry, this.UserTag);
                m_pointList.SetProperty(refPointEntity3d, DTMEntityByElementsRule_DTMFeatureId, featureId.ToString());
            }
            MakeTargetDirty();
        }

        /// <summary>
        /// Replaces the group's feature points in place or adds a new feature. An empty group is
        /// marked with the no-points sentinel and its old feature deleted, so re-adding points
        /// later creates a new feature.
        /// </summary>
        private void ChangePointGroup(PointGroup refPointGroup, GeometricSpace geoSpace)
        {
            DPoint3d[] points = ToPointArray(refPointGroup);
            // ToPointArray returns null when Coordinates yields nothing; if PointList still has
            // items at that moment the group is left unchanged.
            if (points == null && refPointGroup.PointList.Count > 0)
            {
                return;
            }
            string idString = m_pointGroupList.GetProperty(refPointGroup, DTMEntityByElementsRule_DTMFeatureId) as string;
            string foreignKey = m_pointGroupList.GetProperty(refPointGroup, DTMEntityByElementsRule_ForeignKey) as String;
            DTMFeatureId.FromString(idString);

            m_pointGroupList.SetProperty(refPointGroup, DTMEntityByElementsRule_Feature, (int)DTMFeatureType.GroupSpots);
            if (foreignKey != null)
            {
                m_pointGroupList.SetProperty(refPointGroup, DTMEntityByElementsRule_ForeignKey, foreignKey);
            }
            if (points != null && points.Length != 0)
            {
                if (!InternalDTM.TryReplaceFeaturePoints(DTMFeatureId.FromString(idString), points))
                {
                    DTMFeatureId featureId = InternalDTM.AddPointFeature(points, this.UserTag);
                    m_pointGroupList.SetProperty(refPointGroup, DTMEntityByElementsRule_DTMFeatureId, featureId.ToString());
                }
            }
            else
            {
                //No more points we have to remove all features
                m_pointGroupList.SetProperty(refPointGroup, DTMEntityByElementsRule_DTMFeatureId, DTMEntityByElementsRule_NoFeaturePoints);
                this.InternalDTM.DeleteFeatureById(DTMFeatureId.FromString(idString));
            }
            MakeTargetDirty();
        }


        //This method is intended to be used when the readonly DTM is open,  
        //so that the last modified flag of each objects is inconsistent with the DTM.
        //It also works when the DTM is already writable.
        public void ReActivate(IObjectTracker objectSpace)
        {
            ThreeDSpace geometricSpace = CivilModel.GetDataSetModel<GeometricModel>().ThreeDSpace;
            RuleFeatures ruleFeatures = new RuleFeatures();
            double ruleLastModified = this.LastModified;

            //Sensitive check for features, secondly for user tags for Meshes/Corridors
            UpdateModifiedFeatures(m_elementList, ruleFeatures, ruleLastModified, objectSpace, geometricSpace);
            UpdateModifiedFeatures(m_pointList, ruleFeatures, ruleLastModified, objectSpace, geometricSpace);
            UpdateModifiedFeatures(m_pointGroupList, ruleFeatures, ruleLastModified, objectSpace, geometricSpace);

            DTM modifiedDTM = null;
            modifiedDTM = RemoveDeletedFeatures(ruleFeatures);

            // A fresh RuleFeatures keeps the first pass's leftover ids out of the user-tag pass.
            ruleFeatures = new RuleFeatures();
            UpdateModifiedFeatures(m_meshSurfaceList, ruleFeatures, ruleLastModified, objectSpace, geometricSpace);
            UpdateModifiedFeatures(m_corridorList, ruleFeatures, ruleLastModified, objectSpace, geometricSpace);
            modifiedDTM = RemoveDeletedMeshesAndCorridors(modifiedDTM, ruleFeatures);

            //Now store the modified DTM to the target and persist it
            if (modifiedDTM != null)
            {
                this.TargetDTMEntity.AssignDTM(modifiedDTM);
                objectSpace.PersistChanges(this.TargetDTMEntity);
            }
        }

        /// <summary>
        /// Records what the DTM should contain and refreshes stale entries. A non-negative id is
        /// added to KnownFeatures; the three Defined sentinels add their user tag to KnownUserTags
        /// instead. An entity modified after the rule, or still undefined, is re-stored or
        /// re-changed according to its kind.
        /// </summary>
        private void UpdateModifiedFeatures(IListWithProperties featureList, RuleFeatures ruleFeatures, double ruleLastModified, IObjectTracker objectSpace, GeometricSpace space)
        {
            foreach (Object entity in featureList)
            {
                string idStr = (string)featureList.GetProperty(entity, DTMEntityByElementsRule_DTMFeatureId);
                // Ids are stored as strings, so sentinels parse to negative numbers: for example
                // "-3" gives -3 and takes the mesh branch below.
                long featureId = Convert.ToInt64(idStr);
                if (featureId >= 0)
                {
                    if (ruleFeatures.KnownFeatures.IndexOfKey(featureId) == -1)
                    {
                        ruleFeatures.KnownFeatures.Add(featureId, true);
                    }
                }
                else
                {
                    if (idStr == DTMEntityByElementsRule_DefinedMesh)
                    {
                        long userTag = (long)featureList.GetProperty(entity, DTMEntityByElementsRule_MeshUserTag);
                        ruleFeatures.KnownUserTags.Add(userTag, true);
                    }
                    else if (idStr == DTMEntityByElementsRule_DefinedCorridor)
                    {
                        long userTag = (long)featureList.GetProperty(entity, DTMEntityByElementsRule_CorridorUserTag);
                        ruleFeatures.KnownUserTags.Add(userTag, true);
                    }
                    else if (idStr == DTMEntityByElementsRule_DefinedFlowModel)
                    {
                        long userTag = (long)featureList.GetProperty(entity, DTMEntityByElementsRule_FlowModelComponentUserTag);
                        ruleFeatures.KnownUserTags.Add(userTag, true);
                    }
                }
                // LastModified is compared against the rule's own value, so only entities edited
                // since the rule was last saved are rebuilt, plus those never written.
                if (((entity as Entity).LastModified > ruleLastModified) || idStr == DTMEntityByElementsRule_UndefinedFeatureId)
                {
                    LinearEntity3d linearEntity3d = entity as LinearEntity3d;
                    LinearEntity2dInPlan linearEntity2dInPlan = entity as LinearEntity2dInPlan;
                    if (linearEntity3d != null || linearEntity2dInPlan != null)
                    {
                        if (idStr == DTMEntityByElementsRule_UndefinedFeatureId)
                        {
                            DTMFeatureId idExists = StoreLinearElement(entity as LinearEntity);
                            if (!idExists.IsNullId)
                            {
                                // The id of a newly stored feature is recorded as known, so the
                                // deletion pass that follows does not treat it as unknown and
                                // remove it.
                                ruleFeatures.KnownFeatures.Add(idExists.Id, true);
                            }
                        }
                        else
                        {
                            ChangeLinearEntity(objectSpace, entity as LinearEntity, space);
                        }
                    }
                    else
                    {
                        PointGroup pointGroup = entity as PointGroup;
                        if (pointGroup != null)
                        {
                            if (idStr == DTMEntityByElementsRule_UndefinedFeatureId)
                            {
                                DTMFeatureId idExists = StoreUnDefinedPointGroup(pointGroup);
                                if (!idExists.IsNullId)
                                {
                                    ruleFeatures.KnownFeatures.Add(idExists.Id, true);
                                }
                            }
                            else
                            {
                                ChangePointGroup(pointGroup, space);
                            }
                        }
                        else
                        {
                            PointEntity3d pointEntity3d = entity as PointEntity3d;
                            if (pointEntity3d != null)
                            {
                                if (idStr == DTMEntityByElementsRule_UndefinedFeatureId)
                                {
                                    DTMFeatureId idExists = StoreUnDefinedPoint(pointEntity3d);
                                    if (!idExists.IsNullId)
                                    {
                                        ruleFeatures.KnownFeatures.Add(idExists.Id, true);
                                    }
                                }
                                else
                                {
                                    ChangePointEntity(pointEntity3d, space);
                                }
                            }
                            else
                            {
                                MeshSurfaceEntity meshSurface = entity as MeshSurfaceEntity;
                                if (meshSurface != null)
                                {
                                    if (idStr == DTMEntityByElementsRule_UndefinedFeatureId)
                                    {
                                        long userTag = StoreUndefinedMesh(meshSurface);
                                        // Only tags greater than zero are recorded, because the
                                        // store methods return 0 on failure.
                                        if (userTag > 0)
                                        {
                                            ruleFeatures.KnownUserTags.Add(userTag, true);
                                        }
                                    }
                                    else
                                    {
                                        ChangeMeshSurfaceEntity(meshSurface, space);
                                    }
                                }
                                else
                                {
                                    Corridor corridor = entity as Corridor;
                                    if (corridor != null)
                                    {
                                        if (idStr == DTMEntityByElementsRule_UndefinedFeatureId)
                                        {
                                            long userTag = StoreUndefinedCorridor(corridor);
                                            if (userTag > 0)
                                            {
                                                ruleFeatures.KnownUserTags.Add(userTag, true);
                                            }
                                        }
                                        else
                                        {
                                            ChangeCorridor(corridor, space);
                                        }
                                    }
                                    else
                                    {
                                        FlowModelComponent flowModelComponent = entity as FlowModelComponent;
                                        if (flowModelComponent != null)
                                        {
                                            if (idStr == DTMEntityByElementsRule_UndefinedFeatureId)
                                            {
                                                long userTag = StoreUnDefinedFlowModelComponent(flowModelComponent);
                                                if (userTag > 0)
                                                {
                                                    ruleFeatures.KnownUserTags.Add(userTag, true);
                                                }
                                            }
                                            else
                                            {
                                                ChangeFlowModelComponent(flowModelComponent, space);
                                            }
                                        }
                                    }
                                }
                            }
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Lists the DTM features under the rule's UserTag, sorts them into known and unknown, and
        /// bulk-deletes the unknown ones in the same DTM, which is then returned.
        /// </summary>
        private DTM RemoveDeletedFeatures(RuleFeatures ruleFeatures)
        {
            DTM modifiedDTM = this.InternalDTM;
            using (DTMFeatureEnumerator enumerator = new DTMFeatureEnumerator(modifiedDTM))
            {
                enumerator.UserTagRange = new DTMUserTagRange(this.UserTag);
                foreach (DTMFeatureInfo featureInfo in enumerator)
                {
                    UserTagBrowsingHandler(featureInfo, ruleFeatures);
                }
            }
            DeleteAllUnknownFeatures(modifiedDTM, ruleFeatures);
            return modifiedDTM;
        }

        /// <summary>
        /// A known id is removed from KnownFeatures so each known id is matched once; any other id
        /// is added to UnknowFeatures.
        /// </summary>
        private bool UserTagBrowsingHandler(DTMFeatureInfo featureInfo, object arg)
        {
            RuleFeatures ruleFeatures = arg as RuleFeatures;
            if (featureInfo.DtmFeatureId.IsNullId == false)
            {
                long featureIdLong = featureInfo.DtmFeatureId.Id;
                if (ruleFeatures.KnownFeatures.IndexOfKey(featureIdLong) != -1)
                {
                    ruleFeatures.KnownFeatures.Remove(featureIdLong);
                }
                else
                {
                    ruleFeatures.UnknowFeatures.Add(featureIdLong, true);
                }
            }
            return true;
        }

        /// <summary>
        /// Scans the mesh tag range and then the corridor tag range, marking each feature whose tag
        /// is not in KnownUserTags for deletion, then deletes them all in one call.
        /// </summary>
        private DTM RemoveDeletedMeshesAndCorridors(DTM modifiedDTM, RuleFeatures ruleFeatures)
        {
            long startRange = 60000000L;
            long endRange = 70000000L;
            // The upper bound is reduced by one so the range is 60000000 to 69999999 and stops
            // before 70000000; the corridor range below is built the same way, 110000000 to
            // 119999999.
            endRange--;
            using (DTMFeatureEnumerator enumerator = new DTMFeatureEnumerator(modifiedDTM))
            {
                // Enumerate to remove all deleted meshes
                enumerator.UserTagRange = new DTMUserTagRange(startRange, endRange);
                foreach (DTMFeatureInfo featureInfo in enumerator)
                {
                    UserTagBrowsingHandler2(featureInfo, ruleFeatures);
                }
            }
            startRange = 110000000L;
            endRange = 120000000L;
            endRange--;
            using (DTMFeatureEnumerator enumerator = new DTMFeatureEnumerator(modifiedDTM))
            {
                // Enumerate to remove all deleted corridors
                enumerator.UserTagRange = new DTMUserTagRange(startRange, endRange);
                foreach (DTMFeatureInfo featureInfo in enumerator)
                {
                    UserTagBrowsingHandler2(featureInfo, ruleFeatures);
                }
            }

            DeleteAllUnknownFeatures(modifiedDTM, ruleFeatures);
            return modifiedDTM;
        }

        /// <summary>
        /// Converts each unknown id key to a string and back to a DTMFeatureId, then deletes them
        /// all with one bulk call; nothing is done when the set is empty.
        /// </summary>
        private void DeleteAllUnknownFeatures(DTM dtm, RuleFeatures ruleFeatures)
        {
            //Finally delete those one not identify has being know feature
            //When working within a DVM we might encounter this problem, when a mesh
            //for exmaple has been destroyed in the user workspace, in the parent 
            //workspace the mesh is still defined, in that case we should remove all
            //surplus
            if (ruleFeatures.UnknowFeatures.Count > 0)
            {
                DTMFeatureId[] unKnownFeatureIds = new DTMFeatureId[ruleFeatures.UnknowFeatures.Count];
                for (int i = 0; i < unKnownFeatureIds.Length; i++)
                {
                    unKnownFeatureIds[i] = DTMFeatureId.FromString(ruleFeatures.UnknowFeatures.Keys[i].ToString());
                }
                dtm.BulkDeleteFeaturesByFeatureId(unKnownFeatureIds);
            }
        }

        /// <summary>
        /// A feature whose user tag is not known has its id added to UnknowFeatures once, however
        /// many times it is seen.
        /// </summary>
        private bool UserTagBrowsingHandler2(DTMFeatureInfo featureInfo, object arg)
        {
            RuleFeatures ruleFeatures = arg as RuleFeatures;
            if (featureInfo.DtmFeatureId.IsNullId == false)
            {
                long userTag = featureInfo.DtmUserTag;
                if (ruleFeatures.KnownUserTags.IndexOfKey(userTag) == -1)
                {
                    long featureIdLong = featureInfo.DtmFeatureId.Id;
                    if (ruleFeatures.UnknowFeatures.IndexOfKey(featureIdLong) == -1)
                    {
                        ruleFeatures.UnknowFeatures.Add(featureIdLong, true);
                    }
                }
            }
            return true;
        }

        /// <summary>
        /// Deletes every feature under the mesh's user tag and re-adds the mesh with the same tag
        /// and stored type; the target is marked dirty even if the add fails.
        /// </summary>
        private void ChangeMeshSurfaceEntity(MeshSurfaceEntity meshSurfaceEntity, GeometricSpace geoSpace)
        {
            if (!m_meshSurfaceList.Contains(meshSurfaceEntity))
            {
                return;
            }

            long userTagEntity = (long)m_meshSurfaceList.GetProperty(meshSurfaceEntity, DTMEntityByElementsRule_MeshUserTag);
            string foreignKey = m_meshSurfaceList.GetProperty(meshSurfaceEntity, DTMEntityByElementsRule_ForeignKey) as String;
            DTMFeatureType type = (DTMFeatureType)m_meshSurfaceList.GetProperty(meshSurfaceEntity, DTMEntityByElementsRule_Feature);
            if (foreignKey != null)
            {
                m_meshSurfaceList.SetProperty(meshSurfaceEntity, DTMEntityByElementsRule_ForeignKey, foreignKey);
            }
            this.InternalDTM.DeleteFeaturesByUserTag(userTagEntity);

            AddMeshIntoTerrain(meshSurfaceEntity, type, userTagEntity);
            MakeTargetDirty();
        }

        /// <summary>
        /// Rebuilds a corridor by deleting all features under its user tag and adding it again with
        /// the same tag and type.
        /// </summary>
        private void ChangeCorridor(Corridor corridor, GeometricSpace geoSpace)
        {
            long userTagEntity = (long)m_corridorList.GetProperty(corridor, DTMEntityByElementsRule_CorridorUserTag);
            string foreignKey = m_corridorList.GetProperty(corridor, DTMEntityByElementsRule_ForeignKey) as String;
            DTMFeatureType type = (DTMFeatureType)m_corridorList.GetProperty(corridor, DTMEntityByElementsRule_Feature);
            if (foreignKey != null)
            {
                m_corridorList.SetProperty(corridor, DTMEntityByElementsRule_ForeignKey, foreignKey);
            }
            this.InternalDTM.DeleteFeaturesByUserTag(userTagEntity);

            AddCorridorIntoTerrain(corridor, type, userTagEntity);
            MakeTargetDirty();
        }

        /// <summary>
        /// Rebuilds a flow model component by deleting all features under its user tag and adding
        /// it again with the same tag and type.
        /// </summary>
        private void ChangeFlowModelComponent(FlowModelComponent fmc, GeometricSpace geoSpace)
        {
            long userTagEntity = (long)m_flowModelComponentList.GetProperty(fmc, DTMEntityByElementsRule_FlowModelComponentUserTag);
            string foreignKey = m_flowModelComponentList.GetProperty(fmc, DTMEntityByElementsRule_ForeignKey) as String;
            DTMFeatureType type = (DTMFeatureType)m_flowModelComponentList.GetProperty(fmc, DTMEntityByElementsRule_Feature);
            if (foreignKey != null)
            {
                m_flowModelComponentList.SetProperty(fmc, DTMEntityByElementsRule_ForeignKey, foreignKey);
            }
            this.InternalDTM.DeleteFeaturesByUserTag(userTagEntity);

            AddFlowModelComponentIntoTerrain(fmc, type, userTagEntity);
            MakeTargetDirty();
        }

        #endregion

        #region Private methods

        /// <summary>
        /// Fills an array sized by NumberOfPoints from the Coordinates sequence; returns null when
        /// that sequence yields no point.
        /// </summary>
        private DPoint3d[] ToPointArray(PointGroup pointGroup)
        {
            bool hasPoints = false;
            DPoint3d[] points = new DPoint3d[pointGroup.NumberOfPoints];
            int index = 0;
            foreach (DPoint3d point in pointGroup.Coordinates)
            {
                hasPoints = true;
                points[index] = point;
                index++;
            }
            if (hasPoints)
            {
                return points;
            }
            return null;
        }
        #endregion

        #region Internal methods
        /// <summary>
        /// Exposes each list to the rest of the assembly; a setter swaps the whole store, including
        /// the properties of every entry.
        /// </summary>
        internal IListWithProperties ElementList { get { return m_elementList; } set { m_elementList = value; } }
        internal IListWithProperties PointList { get { return m_pointList; } set { m_pointList = value; } }
        internal IListWithProperties PointGroupList { get { return m_pointGroupList; } set { m_pointGroupList = value; } }
        internal IListWithProperties RuledSurfaceList { get { return m_ruledSurfaceList; } set { m_ruledSurfaceList = value; } }
        internal IListWithProperties MeshSurfaceList { get { return m_meshSurfaceList; } set { m_meshSurfaceList = value; } }
        internal IListWithProperties CorridorList { get { return m_corridorList; } set { m_corridorList = value; } }
        internal IListWithProperties FlowModelComponentList { get { return m_flowModelComponentList; } set { m_flowModelComponentList = value; } }

        /// <summary>
        /// Returns the target DTM entity's DTM when there is a target, so every add and delete in
        /// this class writes there. Without a target, it uses a private DTM created on first use
        /// and kept for later calls.
        /// </summary>
        internal DTM InternalDTM
        {
            get
            {
                if (this.TargetDTMEntity != null)
                {
                    return this.TargetDTMEntity.DTM;
                }
                else if (m_internalDTM != null)
                {
                    return m_internalDTM;
                }
                else
                {
                    m_internalDTM = new DTM();
                    return m_internalDTM;
                }
            }
        }

        /// <summary>
        /// A null argument is replaced by DefaultParameters.
        /// </summary>
        private void AssignParameters(DTMEntityByElementsRuleParams parameters)
        {
            m_parameters = parameters;
            if (m_parameters == null)
            {
                m_parameters = DTMEntityByElementsRuleParams.DefaultParameters;
            }
        }

        /// <summary>
        /// Fix a problem when setting a corridor breakline by removing point dupplicates.
        /// </summary>
        /// <param name="points"></param>
        private static void RemoveDuplicatesPoints(List<DPoint3d> points, double tolerance = 0.0)
        {
            for (int index = 1; index < points.Count; index++)
            {
                DPoint3d point = points[index - 1];
                if (points[index].IsWithinToleranceXY(point, tolerance))
                {
                    points.RemoveAt(index);
                    index--;
                }
            }
        }

        /// <summary>
        /// Apply filtering to points if required
        /// </summary>
        private static DPoint3d[] FilterPointArray(DPoint3d[] points)
        {
            if (Helpers.DtmLineStringFilterTolerance > 0.0)
            {
                Bentley.RalmeNo.TerrainModel.CivilDTM.FilterLinePoints(ref points, Helpers.DtmLineStringFilterTolerance, Helpers.DtmLineStringFilterMaxGap);
            }
            return points;
        }

        /// <summary>
        /// Convenient methods to get the points array of a LinearEntity
        /// </summary>
        /// <param name="baseGeometry"></param>
        /// <returns>Null if there is no base geometry</returns>
        internal static List<DPoint3d[]> GetElementPoints(LinearElement baseGeometry, bool closeElement)
        {
            if (baseGeometry == null)
            {
                return null;
            }

            List<DPoint3d[]> allElemPts = new List<DPoint3d[]>();
            if (baseGeometry.Length == 0.0)
            {
                DPoint3d[] pts = new DPoint3d[] { baseGeometry.StartPoint.Coordinates };
                allElemPts.Add(pts);
                return allElemPts;
            }

            LineString3d geomElem = baseGeometry as LineString3d;
            if (geomElem != null)
            {
                List<DPoint3d> list = new List<DPoint3d>();
                list.AddRange(geomElem.GetVertices());

                if (closeElement)
                {
                    list.Add(list[0]);
                }
                allElemPts.Add(FilterPointArray(list.ToArray()));
                return allElemPts;
            }

            LineString geomElem2 = baseGeometry as LineString;
            if (geomElem2 != null)
            {
                List<DPoint3d> list = new List<DPoint3d>();
                list.AddRange(geomElem2.GetVertices());

                if (closeElement)
                {
                    list.Add(list[0]);
                }
                allElemPts.Add(FilterPointArray(list.ToArray()));
                return allElemPts;
            }


            Line3d geomElem1 = baseGeometry as Line3d;
            if (geomElem1 != null)
            {
                DPoint3d[] xpts = new DPoint3d[2];
                xpts[0] = geomElem1.StartPoint.Coordinates;
                xpts[1] = geomElem1.EndPoint.Coordinates;
                allElemPts.Add(xpts);
                return allElemPts;
            }

            Bentley.RalmeNo.LinearGeometry.ILinearComplex linearComplex = baseGeometry as Bentley.RalmeNo.LinearGeometry.ILinearComplex;
            if (linearComplex != null)
            {
                List<Bentley.RalmeNo.LinearGeometry.LinearElement> xelements = new List<Bentley.RalmeNo.LinearGeometry.LinearElement>();
                List<DPoint3d[]> xelementPoints = new List<DPoint3d[]>();
                // A closed complex is handled as closed, and in the loop below that makes every
                // sub-part simply appended, without the gap test.
                closeElement = closeElement || (linearComplex is Bentley.RalmeNo.LinearGeometry.ClosedLinearComplex);
                GetComplexGeometry(linearComplex, xelements, xelementPoints);
                var pts = new List<DPoint3d>();

                // For an open complex with sub-parts [P0,P1], [P1,P2] and [P5,P6], the shared P1
                // is merged and the gap before P5 starts a new array, giving [P0,P1,P2] and
                // [P5,P6].
                for (int i = 0; i < xelementPoints.Count; i++)
                {
                    DPoint3d[] elemPoints = xelementPoints[i];
                    if (i == 0 || closeElement)
                    {
                        pts.AddRange(elemPoints);
                        continue;
                    }

                    DPoint3d prevElemEnd = pts[pts.Count - 1];
                    DPoint3d elemStart = elemPoints[0];
                    // Ends within 0.0001 in XY count as joined, so the duplicate end point is
                    // dropped before the next part is appended.
                    if (prevElemEnd.IsWithinToleranceXY(elemStart, 0.0001))
                    {
                        pts.RemoveAt(pts.Count - 1);
                        pts.AddRange(elemPoints);
                        continue;
                    }

                    allElemPts.Add(pts.ToArray());
                    pts.Clear();
                    pts.AddRange(elemPoints);
                }

                if (pts.Count != 0)
                {
                    allElemPts.Add(pts.ToArray());
                }

                // Closing and duplicate removal apply only when the complex ends up as one array.
                if (allElemPts.Count == 1)
                {
                    pts = new List<DPoint3d>();
                    pts.AddRange(allElemPts[0]);
                    if (pts.Count > 0)
                    {
                        DPoint3d firstPoint = pts[0];
                        bool endSnapped = false;
                        if (linearComplex is Bentley.RalmeNo.LinearGeometry.ClosedLinearComplex)
                        {
                            // For a closed complex the last point is snapped onto the first when
                            // it is within 1e-7, so the ring closes exactly and no extra point is
                            // added.
                            if (pts[pts.Count - 1].IsWithinTolerance(firstPoint, 0.0000001))
                            {
                                pts[pts.Count - 1] = firstPoint;
                                endSnapped = true;
                            }
                        }

                        // Otherwise, when closing was asked for, the first point is appended
                        // again.
                        if (!endSnapped && closeElement)
                        {
                            pts.Add(firstPoint);
                        }
                        // Fix a problem when setting a corridor breakline
                        RemoveDuplicatesPoints(pts);
                        allElemPts[0] = pts.ToArray();
                    }
                }
                return allElemPts;
            }

            Bentley.RalmeNo.LinearGeometry.LinearElement elem = baseGeometry;

            // Curves other than lines are approximated by chords with a 0.001 tolerance.
            double stroking = 0.001;
            Bentley.RalmeNo.LinearGeometry.LinearPointCollection stroked = elem.StrokeByChord(stroking);
            List<DPoint3d> triPoints = new List<DPoint3d>();
            triPoints.AddRange(stroked.GetVertices());

            //Copy start point if we want to close the element
            if (closeElement)
            {
                triPoints.Add(triPoints[0]);
            }
            // Fix a problem when setting a corridor breakline
            RemoveDuplicatesPoints(triPoints);
            allElemPts.Add(triPoints.ToArray());
            return allElemPts;
        }

        /// <summary>
        /// Recursively flattens a complex into its leaf sub-elements, in order, with the points of
        /// each; nested complexes are expanded in place and curves are stroked at 0.001. Always
        /// returns true.
        /// </summary>
        private static bool GetComplexGeometry(Bentley.RalmeNo.LinearGeometry.ILinearComplex originalComplex, List<Bentley.RalmeNo.LinearGeometry.LinearElement> elements, List<DPoint3d[]> elementPoints)
        {
            // Enumerate the elements and store their points.
            foreach (Bentley.RalmeNo.LinearGeometry.LinearElement subElement in originalComplex.GetSubLinearElements())
            {
                Bentley.RalmeNo.LinearGeometry.LineString geomElem2 = subElement as Bentley.RalmeNo.LinearGeometry.LineString;
                if (geomElem2 != null)
                {
                    elements.Add(geomElem2);
                    elementPoints.Add(geomElem2.GetVertices());
                    continue;
                }

                Bentley.RalmeNo.LinearGeometry.LineString3d geomElem = subElement as Bentley.RalmeNo.LinearGeometry.LineString3d;
                if (geomElem != null)
                {
                    elements.Add(geomElem);
                    elementPoints.Add(geomElem.GetVertices());
                    continue;
                }

                Bentley.RalmeNo.LinearGeometry.Line3d geomElem1 = subElement as Bentley.RalmeNo.LinearGeometry.Line3d;
                if (geomElem1 != null)
                {
                    elements.Add(geomElem1);
                    elementPoints.Add(new DPoint3d[]
                        {
                        geomElem1.StartPoint.Coordinates, geomElem1.EndPoint.Coordinates
                        });
                    continue;
                }

                Bentley.RalmeNo.LinearGeometry.LinearComplex geomElem3 = subElement as Bentley.RalmeNo.LinearGeometry.LinearComplex;
                if (geomElem3 != null)
                {
                    //Recursive call
                    GetComplexGeometry(geomElem3, elements, elementPoints);
                    continue;
                }

                double stroking = 0.001;
                var tpts = subElement.StrokeByChord(stroking).GetVertices();
                elements.Add(subElement);
                elementPoints.Add(tpts);
            }
            return true;
        }

        /// <summary>
        /// Convenient methods to get the points array of a LinearEntity
        /// </summary>
        /// <param name="baseGeometry"></param>
        /// <returns>Null if there is no base geometry</returns>
        public static List<DPoint3d[]> GetElementPoints(Bentley.RalmeNo.LinearGeometry.LinearElement baseGeometry)
        {
            return GetElementPoints(baseGeometry, false);
        }

        /// <summary>
        /// Writes every still-undefined entity into the DTM and then triangulates;
        /// CreateRuledTerrain calls it after adding its entities.
        /// </summary>
        public void ForceTriangulation()
        {
            StoreUndefinedFeatures();
            ConstructTarget();
        }

        /// <summary>
        /// The stored parameters are applied only when there is no target DTM entity, because only
        /// then is InternalDTM the private DTM. Triangulation runs only when there are more than
        /// two vertices. Any exception is swallowed, and the DTM is returned whether or not
        /// triangulation ran.
        /// </summary>
        protected override DTM ConstructTarget()
        {
            try
            {
                // set the parameters as the first thing before populating the dtm (need to do this before initialization)
                if ((this.TargetDTMEntity == null) && (m_parameters != null))
                {
                    InternalDTM.SetTriangulationParameters(m_parameters.PointTolerance.Value,
                        m_parameters.LineTolance.Value,
                        m_parameters.EdgeTrimmingOption.Value,
                        m_parameters.MaxSide.Value);
                }

                if (this.InternalDTM.VerticesCount > 2)
                {
                    TriangulateDTM(this.InternalDTM);

                }
            }
            catch
            {
                //Do nothing for the moment
            }
            return InternalDTM;
        }

        #endregion

        #region Do Not use

        /// <summary>
        /// Uses profile tag 0, the active 3D geometry.
        /// </summary>
        internal static Bentley.RalmeNo.LinearGeometry.LinearElement GetEntityBaseGeometry(LinearEntity element, DTMFeatureType featureType)
        {
            return GetEntityBaseGeometry(element, featureType, 0);
        }

        /// <summary>
        /// A 3D entity returns its own geometry. A 2D-in-plan entity returns its plan geometry for
        /// DrapeVoid and DrapeHull, its active valid 3D geometry for tag 0, and otherwise the
        /// geometry of the 3D profile of that tag, or null when there is no such profile.
        /// </summary>
        private static Bentley.RalmeNo.LinearGeometry.LinearElement GetEntityBaseGeometry(LinearEntity element, DTMFeatureType featureType, int linear3dTag)
        {
            LinearEntity3d linearEntity3d = element as LinearEntity3d;
            if (linearEntity3d != null)
            {
                return linearEntity3d.BaseGeometry;
            }

            LinearEntity2dInPlan linearEntity2dInPlan = element as LinearEntity2dInPlan;

            if (featureType == DTMFeatureType.DrapeVoid ||
                featureType == DTMFeatureType.DrapeHull)
            {
                return linearEntity2dInPlan.BaseGeometry;
            }

            if (linear3dTag == 0)
            {
                return (element as LinearEntity2dInPlan).ActiveLinearEntity3dValidBaseGeometry;
            }
            else
            {
                ProfileType type = (ProfileType)linear3dTag;
                LinearEntity3d entity = (element as LinearEntity2dInPlan).GetTaggedLinearEntity3d(type);
                if (entity != null)
                {
                    return entity.BaseGeometry;
                }
            }

            return null;
        }


        #endregion
        #region Synchronization
        /// <summary>
        /// This service can have many ReferenceEntities as targets
        /// </summary>
        protected override bool CanHaveManyInterests
        {
            get
            {
                return true;
            }
        }
        /// <summary>
        /// List of targeted entities
        /// </summary>
        protected override IEnumerable<Entity> SynchronizableInterest
        {
            get
            {
                foreach (Entity element in base.SynchronizableInterest)
                {
                    yield return element;
                }
                foreach (LinearEntity element in m_elementList)
                {
                    yield return element;
                }
                foreach (PointEntity3d point in m_pointList)
                {
                    yield return point;
                }
                foreach (PointGroup pointGroup in m_pointGroupList)
                {
                    yield return pointGroup;
                }
                foreach (MeshSurfaceEntity meshSurfaceEntity in m_meshSurfaceList)
                {
                    yield return meshSurfaceEntity;
                }
                foreach (Corridor corridor in m_corridorList)
                {
                    yield return corridor;
                }
            }
        }

        
        /// <summary>
        /// Yields the linear entities, points, meshes and point groups, in that order.
        /// </summary>
        protected override IEnumerable<GeometricEntity> GetReferencedGeometricEntities()
        {
            foreach (GeometricEntity entity in this.Elements)
            {
                yield return entity;
            }
            foreach (GeometricEntity entity in this.Points)
            {
                yield return entity;
            }
            foreach (GeometricEntity entity in this.MeshSurfaceList)
            {
                yield return entity;
            }
            foreach (GeometricEntity pntGroup in this.PointGroups)
            {
                yield return pntGroup;
            }
        }
        #endregion Synchronization

        #region ISourceDTMEntityRule

        #region Rule Manager
        public override string SourceName
        {
            get { return "ByElementsSource"; }
        }

        public override string IconName
        {
            get
            {
                return "Civil_DTM_CreateFromElements";
            }
        }

        /// <summary>
        /// Builds the report helper for this rule.
        /// </summary>
        protected override DTMEntityReportHelper GetDTMEntityReportHelper()
        {
            return new DTMEntityByElementsReportHelper(this);
        }
        #endregion Rule Manager
        #region Interaction with DTMEntity

        /// <summary>
        /// Deletes the boundary feature first; if that throws, false is returned and the lists are
        /// untouched. Otherwise the first linear entry whose stored id matches is dropped from the
        /// rule, and true is returned even if no entry matched.
        /// </summary>
        public bool DeleteBoundary(DTMFeatureId boundaryFeatureId)
        {
            try
            {
                this.InternalDTM.DeleteFeatureById(boundaryFeatureId);
                MakeTargetDirty();
            }
            catch
            {
                return false;
            }
            LinearEntity boundaryLinearEntity = null;
            foreach (LinearEntity element in this.m_elementList)
            {
                string elementIdAsString = (string)m_elementList.GetProperty(element, DTMEntityByElementsRule_DTMFeatureId);
                string boundaryIdAsString = boundaryFeatureId.ToString();
                if (elementIdAsString == boundaryIdAsString)
                {
                    boundaryLinearEntity = element;
                    break;
                }
            }
            if (boundaryLinearEntity != null)
            {
                this.m_elementList.Remove(boundaryLinearEntity);
            }
            return true;
        }

        #endregion Interaction with DTMEntity
        #region Additional members of the DTMEntityByElementsRule class

        /// <summary>
        /// Remove element from the rule, not the dtm
        /// </summary>
        /// <param name="importSourceUserTag"></param>
        /// <param name="objectSpace"></param>
        internal void DeleteElementsFromSource(long importSourceUserTag, IObjectSpace objectSpace)
        {
            objectSpace.StartBulkMode();
            for (int index = m_pointList.Count; index > 0; index--)
            {
                PointEntity3d point3d = (PointEntity3d)m_pointList[index - 1];
                Object storedSourceUserTag = m_pointList.GetProperty(point3d, DTMEntityByElementsRule_SourceUserTag);
                if (storedSourceUserTag != null && Convert.ToInt64(storedSourceUserTag) == importSourceUserTag)
                {
                    objectSpace.MarkForDeletion(point3d);
                    objectSpace.PersistChanges(point3d);
                }
            }

            for (int index = m_pointGroupList.Count; index > 0; index--)
            {
                PointGroup pointGroup = (PointGroup)m_pointGroupList[index - 1];
                Object storedSourceUserTag = m_pointGroupList.GetProperty(pointGroup, DTMEntityByElementsRule_SourceUserTag);
                if (storedSourceUserTag != null && Convert.ToInt64(storedSourceUserTag) == importSourceUserTag)
                {
                    objectSpace.MarkForDeletion(pointGroup);
                    objectSpace.PersistChanges(pointGroup);
                }
            }

            for (int index = m_elementList.Count; index > 0; index--)
            {
                LinearEntity element = (LinearEntity)m_elementList[index - 1];
                Object storedSourceUserTag = m_elementList.GetProperty(element, DTMEntityByElementsRule_SourceUserTag);
                if (storedSourceUserTag != null && Convert.ToInt64(storedSourceUserTag) == importSourceUserTag)
                {
                    objectSpace.MarkForDeletion(element);
                    objectSpace.PersistChanges(element);
                }
            }
            objectSpace.PersistBulk();
        }

        /// <summary>
        /// Collects the named entries of the linear, point and point group lists first, then the
        /// unnamed ones; returns null rather than an empty list when nothing was found.
        /// </summary>
        public IEnumerable<DTMExportFeatureInfo> GetExportFeatureInfo()
        {
            List<DTMExportFeatureInfo> featureInfo = new List<DTMExportFeatureInfo>();
            AddListItemsToExportFeatureInfo(featureInfo, this.m_elementList, "Element", true);
            AddListItemsToExportFeatureInfo(featureInfo, this.m_pointList, "Point", true);
            AddListItemsToExportFeatureInfo(featureInfo, this.m_pointGroupList, "PointGroup", true);

            AddListItemsToExportFeatureInfo(featureInfo, this.m_elementList, "Element", false);
            AddListItemsToExportFeatureInfo(featureInfo, this.m_pointList, "Point", false);
            AddListItemsToExportFeatureInfo(featureInfo, this.m_pointGroupList, "PointGroup", false);

            return featureInfo.Count > 0 ? featureInfo : null;
        }

        /// <summary>
        /// Called twice per list: once for named elements only and once for unnamed ones. Unnamed
        /// elements get seedName plus a counter starting at 1 for each call, so two unnamed
        /// elements become "Element1" and "Element2". The stored id string is parsed, so an entry
        /// still undefined is exported with the value -2.
        /// </summary>
        private void AddListItemsToExportFeatureInfo(List<DTMExportFeatureInfo> featureInfo, IListWithProperties elementList, string seedName, bool onlyAddElementsWithNames)
        {
            int unnamedElementCount = 1;
            foreach (GeometricEntity element in elementList)
            {
                if (element != null)
                {
                    string elementName = element.Name;
                    if ((!string.IsNullOrEmpty(elementName) && onlyAddElementsWithNames == true) || (string.IsNullOrEmpty(elementName) && onlyAddElementsWithNames == false))
                    {
                        if (string.IsNullOrEmpty(elementName))
                        {
                            elementName = seedName + unnamedElementCount;
                            unnamedElementCount++;
                        }

                        DTMExportFeatureInfo featureInfoItem = new DTMExportFeatureInfo();
                        string elementId = elementList.GetProperty(element, DTMEntityByElementsRule_DTMFeatureId) as string;
                        featureInfoItem.DTMFeatureID = Convert.ToInt64(elementId);
                        featureInfoItem.FeatureName = elementName;
                        if (element.ObjectSettings != null)
                        {
                            featureInfoItem.FeatureDefinition = ContentManagementModel.ContentManagementModel.GetShortName(element.ObjectSettings.Name);
                        }
                        else
                        {
                            featureInfoItem.FeatureDefinition = string.Empty;
                        }
                        featureInfo.Add(featureInfoItem);
                    }
                }
            }
        }

        #endregion Additional members of the DTMEntityByElementsRule class

        #region Allow Manual Edit

        /// <summary>
        /// DTMEntityByElementsRule should not allow manual edit if there are any elements in the list
        /// </summary>
        public override bool AllowManualEdit
        {
            // Only the linear list is counted; points, groups, meshes and corridors do not block
            // manual editing.
            get
            {
                return m_elementList.Count == 0;
            }
        }

        #endregion

        #region Static methods
        /// <summary>
        /// Without an existing rule, creates one on the given DTM entity, copying that DTM's four
        /// triangulation parameters into the rule parameters, and persists it. Each object key is
        /// then loaded and added with the given feature type, progress is reported per key, and the
        /// 3D flags are ORed together. Finally ForceTriangulation writes and triangulates
        /// everything. A key that does not load as an Entity passes null to AddEntity, which adds
        /// nothing.
        /// </summary>
        public static DTMEntityByElementsRule CreateRuledTerrain(DTMEntity existingDTMEntity,
            DTMEntityByElementsRule currentRule, IList<ObjectKey> objectKeyList, DTMFeatureType featureType,
            CivilModel civModel, IObjectTracker objectSpace, ProgressController controller, out bool threedElementsAdded)
        {
            //will be persisted later
            if (currentRule == null)
            {
                double tolerancePoint, toleranceLine;
                DTMEdgeOption edgeOption;
                double maxslperpendicularLenght;
                existingDTMEntity.DTM.GetTriangulationParameters(out tolerancePoint, out toleranceLine, out edgeOption, out maxslperpendicularLenght);
                DTMEntityByElementsRuleParams currentParams =
                    DTMEntityByElementsRuleParams.DefaultParameters;
                currentParams.PointTolerance.Value = tolerancePoint;
                currentParams.LineTolance.Value = toleranceLine;
                currentParams.EdgeTrimmingOption.Value = edgeOption;
                currentParams.MaxSide.Value = maxslperpendicularLenght;
                currentRule = new DTMEntityByElementsRule(civModel,
                    existingDTMEntity, currentParams);
                objectSpace.PersistChanges(currentRule);
            }

            threedElementsAdded = false;
            if (controller != null)
            {
                controller.SetMaxProgressValue(objectKeyList.Count);
                controller.SetProgressStatus(
                    StringLocalizer.Instance.GetLocalizedString("AddingElementNofN"));
            }

            int c = 0;
            foreach (var key in objectKeyList)
            {
                c++;
                if (controller != null)
                {
                    controller.SetProgressValue(c);
                }
                Entity element = objectSpace.GetObject(key) as Entity;
                bool added;
                currentRule.AddEntity(element, featureType, out added);
                threedElementsAdded |= added;
            }

            if (controller != null)
            {
                controller.SetProgressStatus(
                        StringLocalizer.Instance.GetLocalizedString("Triangulating"));
            }
            currentRule.ForceTriangulation();

            return currentRule;
        }
        #endregion Static methods

        #region RuleFeatures

        /// <summary>
        /// Known and unknown features and user tags gathered while re-activating the rule
        /// </summary>
        private class RuleFeatures
        {
            private readonly SortedList<long, bool> m_unknownFeatures = new SortedList<long, bool>();
            private readonly SortedList<long, bool> m_knownFeatures = new SortedList<long, bool>();
            private readonly SortedList<long, bool> m_knownUserTags = new SortedList<long, bool>();
            private readonly SortedList<long, bool> m_unknownUserTags = new SortedList<long, bool>();

            public RuleFeatures()
            {
            }

            public SortedList<long, bool> KnownFeatures
            {
                get { return m_knownFeatures; }
            }

            public SortedList<long, bool> UnknowFeatures
            {
                get { return m_unknownFeatures; }
            }

            public SortedList<long, bool> KnownUserTags
            {
                get { return m_knownUserTags; }
            }

            public SortedList<long, bool> UnknowUserTags
            {
                get { return m_unknownUserTags; }
            }
        }

        #endregion
        #endregion
    }


}
