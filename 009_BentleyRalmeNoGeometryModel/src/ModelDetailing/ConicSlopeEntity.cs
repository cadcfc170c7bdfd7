/*
 * Groups the mesh surfaces and 3D linear entities of a conic slope as embedded elements of one
 * geometric component, each filed under a string tag built from the class name. GetTag and GetType
 * translate between the feature-type enum and those tags. The Add methods embed an entity after an
 * existence check, and the Get methods read entities back by walking the references stored under a
 * tag. A rule object, kept in one shared holder, supplies the mesh name prefix and is copied along
 * with the embedded entities.
 */
using Bentley.RalmeNo.Geometry.ParametricCell;
using Bentley.RalmeNo.Geometry.ParametricCell.Representations;
using Bentley.RalmeNo.GeometryModel.Schemas;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Objects.Data;
using Bentley.GeometryNET;
using Bentley.GeometryNET.Structs;
using Bentley.Logging;
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;

namespace Bentley.RalmeNo.GeometryModel.ModelDetailing
{
    /// <summary>
    /// ConicSlope Entity
    /// </summary>
    public class ConicSlopeEntity : GeometricComponent
    {
        #region PrivateFields
        /// <summary>
        /// Prefix for most tag constants below, so those tags read as this text plus a suffix, e.g.
        /// className + ".MeshSurfaceBottom".
        /// </summary>
        private const String className = "Bentley.RalmeNo.GeometryModel.ConicSlopeComponent";

        /// <summary>
        /// Plain counters bumped by Touch and TouchForPersistenceOnly; they are read or reset only
        /// through the internal properties further down.
        /// </summary>
        private int m_touchCount;
        private int m_touchForPersistenceOnlyCount;

        public const String REL_ConicSlopeEntity__CreatingRuleEntity = "REL_ConicSlopeEntity__CreatingRuleEntity";
        #endregion

        #region Fields
        public String m_namePrefix = "ConicSlopeName";
        public String m_description = "ConicSlope Description";
        /// <summary>
        /// Filled by AddSurfaceEntityByTag and AddLinearEntityByTag alongside the embedding; the
        /// lookups in this class read from the embedded references, not from these lists.
        /// </summary>
        private List<MeshSurfaceEntity> m_meshSurfaceEntityList = new List<MeshSurfaceEntity>();
        private List<LinearEntity3d> m_linearEntityList = new List<LinearEntity3d>();
        /// <summary>
        /// Single holder shared by RuleHolder, CreateRuleHolder, SetRule and Rule, so replacing it
        /// through either property changes what Rule returns.
        /// </summary>
        private IObjectHolder m_ruleHolder = new ObjectHolder();
        #endregion

        #region EnameratorConst

        public enum ConicSlopeFeatureType
        {
            MeshSurface,
            FrustumTop,
            Bottom,
            TopAndBottom,
            BaseSide,
            SideSide,
            InterSide,
            BaseLine,
            AngleLine,
            Null
        };

        public enum Parallel
        {
            Syntropy,
            Reverse,
        };
        #endregion

        #region Tags

        public static readonly String TAG_MeshSurfaceEntity = "Bentley.RalmeNo.GeometryModel.ConicSlopeComponent.MeshSurfaceEntity";
        public static readonly String TAG_LinearEntity3d = "Bentley.RalmeNo.GeometryModel.ConicSlopeComponent.LinearEntity3d";

        public static readonly string TAG_MeshSurfaceFrustumTop = className + ".MeshSurfaceFrustumTop";
        public static readonly string TAG_MeshSurfaceBottom = className + ".MeshSurfaceBottom";
        public static readonly string TAG_MeshSurfaceBaseSide = className + ".MeshSurfaceBaseSide";
        public static readonly string TAG_MeshSurfaceSideSide = className + ".MeshSurfaceSideSide";
        public static readonly string TAG_MeshSurfaceInterSide = className + ".MeshSurfaceInterSide";

        public static readonly string TAG_LinearEntity3dBase = className + ".BaseLinearEntity3d";
        public static readonly string TAG_LinearEntity3dAngle = className + ".AngleLinearEntity3d";
        #endregion

        #region Constructors
        /// <summary>
        /// Constructor
        /// </summary>
        public ConicSlopeEntity()
            : base(false)
        {
        }

        public ConicSlopeEntity(bool assignNewSyncId)
            : base(assignNewSyncId)
        {
        }

        public static ConicSlopeEntity CreatePesistance()
        {
            return new ConicSlopeEntity(true);// each new ConicSlope entity will need a unique ID to persist into DB
        }

        public static ConicSlopeEntity Create()
        {
            return new ConicSlopeEntity();// GetObjects like this will pass false, so they will keep the reterieved SyncId from the DB
        }

        internal ConicSlopeEntity(GeometricSpace geomSpace) : base(geomSpace, true)
        {
        }

        /// <summary>
        /// Maps a feature type to its tag. MeshSurface, TopAndBottom, Null and any other unmatched
        /// value fall to the default branch and get the angle-line tag. Example: GetTag(BaseSide,
        /// -1) returns className + ".MeshSurfaceBaseSide".
        /// </summary>
        public String GetTag(ConicSlopeFeatureType type, int index)
        {
            String tag;

            switch (type)
            {
                case ConicSlopeFeatureType.FrustumTop:
                    tag = TAG_MeshSurfaceFrustumTop;
                    break;
                case ConicSlopeFeatureType.Bottom:
                    tag = TAG_MeshSurfaceBottom;
                    break;
                case ConicSlopeFeatureType.BaseSide:
                    tag = TAG_MeshSurfaceBaseSide;
                    break;
                case ConicSlopeFeatureType.SideSide:
                    tag = TAG_MeshSurfaceSideSide;
                    break;
                case ConicSlopeFeatureType.InterSide:
                    // index reaches only this branch; every other case ignores it.
                    tag = String.Format(TAG_MeshSurfaceInterSide, index);
                    break;
                case ConicSlopeFeatureType.BaseLine:
                    tag = TAG_LinearEntity3dBase;
                    break;
                case ConicSlopeFeatureType.AngleLine:
                    tag = TAG_LinearEntity3dAngle;
                    break;
                default:
                    tag = TAG_LinearEntity3dAngle;
                    break;
            }

            return tag;
        }

        /// <summary>
        /// Tests the tag against each known tag in sequence, and a later match overwrites an
        /// earlier one. A tag that matches nothing yields Bottom. A null tag throws on the first
        /// Equals call.
        /// </summary>
        public ConicSlopeFeatureType GetType(String tag)
        {
            ConicSlopeFeatureType tp = ConicSlopeFeatureType.Bottom;
            if (tag.Equals(TAG_MeshSurfaceFrustumTop))
            {
                tp = ConicSlopeFeatureType.FrustumTop;
            }
            if (tag.Equals(TAG_MeshSurfaceBottom))
            {
                tp = ConicSlopeFeatureType.Bottom;
            }
            if (tag.Equals(TAG_MeshSurfaceBaseSide))
            {
                tp = ConicSlopeFeatureType.BaseSide;
            }
            if (tag.Equals(TAG_MeshSurfaceSideSide))
            {
                tp = ConicSlopeFeatureType.SideSide;
            }
            // Uses Contains rather than Equals, so any tag that includes the inter-side tag text
            // maps to InterSide.
            if (tag.Contains(TAG_MeshSurfaceInterSide))
            {
                tp = ConicSlopeFeatureType.InterSide;
            }

            if (tag.Equals(TAG_LinearEntity3dBase))
            {
                tp = ConicSlopeFeatureType.BaseLine;
            }
            if (tag.Equals(TAG_LinearEntity3dAngle))
            {
                tp = ConicSlopeFeatureType.AngleLine;
            }
            return tp;
        }

        /// <summary>
        /// Records the entity in the local list, then embeds it under the generic mesh-surface tag
        /// through AddMeshSurfaceEntity.
        /// </summary>
        public void AddSurfaceEntityByTag(MeshSurfaceEntity entity, ConicSlopeFeatureType tag, int index)
        {  //my addition is supposed to be temporary for model detailing's sake
            m_meshSurfaceEntityList.Add(entity);
            AddMeshSurfaceEntity(entity, tag, index);
        }

        /// <summary>
        /// With an empty or null keyName nothing is removed and true is returned. Otherwise the key
        /// is dropped from the name set when that set exists. The element is removed from the
        /// embedded collection only when it is non-null, and the result of that removal is
        /// returned.
        /// </summary>
        protected bool RemoveSurfaceEmbeddedElement(SurfaceEntity element, String keyName)
        {
            bool returnValue =  true;
            if (!String.IsNullOrEmpty(keyName))
            {
                if (SurfaceEntityNameSet != null)
                    SurfaceEntityNameSet.Remove(keyName);

                if (element != null)
                    returnValue = base.RemoveEmbedded(element);
            }
            return returnValue;
           
        }

        /// <summary>
        /// If the entity is already embedded, it is first removed under the mesh-surface key. The
        /// second EntityExists call then re-checks and embeds it afresh, and marks it as a
        /// representation of this component. tag and index do not affect where it is stored.
        /// </summary>
        internal void AddMeshSurfaceEntity(MeshSurfaceEntity entity, ConicSlopeFeatureType tag, int index)
        {
            if (EntityExists(entity))
            {
                RemoveSurfaceEmbeddedElement(entity, TAG_MeshSurfaceEntity);
            }
            if (!EntityExists(entity))
            {
                AddEmbeddedElement(entity, TAG_MeshSurfaceEntity);
                entity.SetRepresentionOf(this);
            }
        }

        /// <summary>
        /// Passes -1 as the index because only InterSide uses it. BaseLine and AngleLine resolve to
        /// their own tags, and the other values resolve to the angle-line tag.
        /// </summary>
        public void AddLinearEntityByTag(LinearEntity3d entity, ConicSlopeFeatureType tag)
        {  //my addition is supposed to be temporary for model detailing's sake
            m_linearEntityList.Add(entity);
            AddLinear3dEntity(entity, GetTag(tag,-1));
        }

        /// <summary>
        /// Embeds under whatever tag the caller gives, but skips the entity when EntityExists finds
        /// it under the mesh-surface or generic linear tag.
        /// </summary>
        internal void AddLinear3dEntity(LinearEntity3d entity, String tag)
        {
            if (!EntityExists(entity))
            {
                AddEmbeddedElement(entity, tag);
            }
        }

        internal void ClearAllMeshSurfaces()
        {
            // Drops every reference stored under the generic mesh-surface tag. Entities filed
            // under the feature-specific tags stay.
            RemoveGeometricEntityReferences(TAG_MeshSurfaceEntity);
        }

        /// <summary>
        /// Collects, in reference order, the entities stored under the generic linear tag. Each one
        /// is cast directly, so a reference of another type throws.
        /// </summary>
        internal IList<LinearEntity3d> GetLinear3dEntities()
        {
            IList<LinearEntity3d> surfaces = new List<LinearEntity3d>();
            foreach (GeometricEntityReference geomEntityRef in GetGeometricEntityReferences(TAG_LinearEntity3d))
            {
                LinearEntity3d surf = (LinearEntity3d)geomEntityRef.ReferencedGeometricEntity;
                surfaces.Add(surf);
            }
            return surfaces;
        }

        /// <summary>
        /// Same walk as GetLinear3dEntities, but over the generic mesh-surface tag.
        /// </summary>
        internal IList<MeshSurfaceEntity> GetMeshSurfaceEntities()
        {
            IList<MeshSurfaceEntity> surfaces = new List<MeshSurfaceEntity>();

            foreach (GeometricEntityReference geomEntityRef in GetGeometricEntityReferences(TAG_MeshSurfaceEntity))
            {
                MeshSurfaceEntity surf = (MeshSurfaceEntity)geomEntityRef.ReferencedGeometricEntity;
                surfaces.Add(surf);
            }

            return surfaces;
        }

        /// <summary>
        /// Returns the first entity under tagName whose name passes the check below, or null when
        /// none does or the tag has no references.
        /// </summary>
        private MeshSurfaceEntity GetMeshSurfaceEntityByTag(String tagName)
        {
            MeshSurfaceEntity entity;
            foreach (GeometricEntityReference geomEntityRef in GetGeometricEntityReferences(tagName))
            {
                entity = (MeshSurfaceEntity)geomEntityRef.ReferencedGeometricEntity;
                if (entity.Name != null && (entity.Name.Contains(MeshNamePrefix) || ! String.IsNullOrEmpty(entity.Name) || entity.Name == "Mesh"))
                {
                    return entity;
                }
            }
            return null;
        }

        internal void AddLinear3d(LinearEntity3d entity) //my addition is supposed to be temporary for model detailing's sake
        {
            if (!EntityExists(entity))
            {
                AddEmbeddedElement(entity, TAG_LinearEntity3d);
            }
        }

        internal void ClearAllLinear3dEntities()
        {
            RemoveGeometricEntityReferences(TAG_LinearEntity3d);
        }

        /// <summary>
        /// Reference identity check limited to two tags: the generic mesh-surface tag and the
        /// generic linear tag. Entities stored under feature-specific tags such as the base or
        /// angle line are not found here.
        /// </summary>
        private bool EntityExists(GeometricEntity geometricEntity)
        {
            foreach (GeometricEntityReference geomEntityRef in GetGeometricEntityReferences(TAG_MeshSurfaceEntity))
            {
                if (ReferenceEquals((MeshSurfaceEntity)geomEntityRef.ReferencedGeometricEntity, geometricEntity))
                {
                    return true;
                }
            }

            foreach (GeometricEntityReference geomEntityRef in GetGeometricEntityReferences(TAG_LinearEntity3d))
            {
                if (ReferenceEquals((LinearEntity)geomEntityRef.ReferencedGeometricEntity, geometricEntity))
                {
                    return true;
                }
            }

            return false;
        }

        /// <summary>
        /// Yields named linear entities first, then named mesh surfaces. Entities with a null or
        /// empty name are skipped.
        /// </summary>
        public IEnumerable<GeometricEntity> GetGeometricEntitiesForExport()
        {
            foreach (LinearEntity3d entity in GetRawLinearEntities())
            {
                if (entity is LinearEntity3d && !string.IsNullOrEmpty(entity.Name))
                { 
                    yield return entity;
                }
            }
            foreach (SurfaceEntity entity in GetRawSurfaceEntities())
            {
                if (entity is MeshSurfaceEntity && !string.IsNullOrEmpty(entity.Name))
                {
                    yield return entity;
                }
            }

        }

        /// <summary>
        /// Walks four feature tags in fixed order: Bottom, BaseSide, SideSide, then InterSide. It
        /// yields only references that hold a SurfaceEntity.
        /// </summary>
        internal IEnumerable<SurfaceEntity> GetRawSurfaceEntities()
        {
            foreach (GeometricEntityReference geomEntityRef in GetGeometricEntityReferences(TAG_MeshSurfaceBottom))
            {
                if (geomEntityRef.ReferencedGeometricEntity is SurfaceEntity)
                    yield return (SurfaceEntity)geomEntityRef.ReferencedGeometricEntity;
            }
            foreach (GeometricEntityReference geomEntityRef in GetGeometricEntityReferences(TAG_MeshSurfaceBaseSide))
            {
                if (geomEntityRef.ReferencedGeometricEntity is SurfaceEntity)
                    yield return (SurfaceEntity)geomEntityRef.ReferencedGeometricEntity;
            }
            foreach (GeometricEntityReference geomEntityRef in GetGeometricEntityReferences(TAG_MeshSurfaceSideSide))
            {
                if (geomEntityRef.ReferencedGeometricEntity is SurfaceEntity)
                    yield return (SurfaceEntity)geomEntityRef.ReferencedGeometricEntity;
            }
            foreach (GeometricEntityReference geomEntityRef in GetGeometricEntityReferences(TAG_MeshSurfaceInterSide))
            {
                if (geomEntityRef.ReferencedGeometricEntity is SurfaceEntity)
                    yield return (SurfaceEntity)geomEntityRef.ReferencedGeometricEntity;
            }
        }

        /// <summary>
        /// Yields base-line entities before angle-line entities, filtering out references that are
        /// not LinearEntity3d.
        /// </summary>
        internal IEnumerable<LinearEntity3d> GetRawLinearEntities()
        {
            foreach (GeometricEntityReference geomEntityRef in GetGeometricEntityReferences(TAG_LinearEntity3dBase))
            {
                if (geomEntityRef.ReferencedGeometricEntity is LinearEntity3d)
                    yield return (LinearEntity3d)geomEntityRef.ReferencedGeometricEntity;
            }
            foreach (GeometricEntityReference geomEntityRef in GetGeometricEntityReferences(TAG_LinearEntity3dAngle))
            {
                if (geomEntityRef.ReferencedGeometricEntity is LinearEntity3d)
                    yield return (LinearEntity3d)geomEntityRef.ReferencedGeometricEntity;
            }
        }

        /// <summary>
        /// Yields every referenced entity regardless of tag, with no type filter.
        /// </summary>
        private IEnumerable<GeometricEntity> GetAllGeometricEntities()
        {
            foreach (GeometricEntityReference geomEntityRef in GetGeometricEntityReferences())
            {
                yield return geomEntityRef.ReferencedGeometricEntity;
            }
        }

        #endregion

        #region Copy/Persistence
        /// <summary>
        /// Order of the list is mesh surfaces, generic linear entities, all embedded elements, then
        /// the rule last. An entity found in more than one source is handed to
        /// AddElementToResultList once per source.
        /// </summary>
        protected override List<object> VirtualGetObjectsToCopy()
        {
            List<object> objsToCopy = new List<object>();

            //Do this for any referenced GeometricEntities first and then for the GeometricEntity itself.
            //This will ensure that any rule-based propagation stops if the GeometricEntity is
            //being copied (for example, if the GeometricEntity is not being copied, then this may
            //be a link scenario where we have to move to a new element).
            foreach (MeshSurfaceEntity meshSurface in GetMeshSurfaceEntities())
            {
                AddElementToResultList(meshSurface, objsToCopy);
            }

            foreach (LinearEntity3d meshSurface in GetLinear3dEntities())
            {
                AddElementToResultList(meshSurface, objsToCopy);
            }

            foreach (GeometricEntity embeddedElement in GetEmbeddedElements())
            {
                AddElementToResultList(embeddedElement, objsToCopy);
            }

            // Rule is added as is; when the holder has no ConicSlopeRule this adds null.
            objsToCopy.Add(Rule);

            return objsToCopy;
        }
        #endregion

        #region properties
        /// <summary>
        /// Ties the component to mesh object settings, the same type CSlopeObjectSettings looks up.
        /// </summary>
        public override System.Type ApplicationFeatureDefinitionType
        {
            get { return typeof(ContentManagement.MeshObjectSettings); }
        }


        /// <summary>
        /// Null when there are no mesh settings, or when their surface aspect is not a
        /// SurfaceGeometryAspect.
        /// </summary>
        public virtual ContentManagement.SurfaceGeometryAspect CSlopeSurfaceGeometryAspect
        {
            get
            {
                ContentManagement.MeshObjectSettings set = CSlopeObjectSettings;
                return set == null ? null : set.SurfaceGeometryAspect as ContentManagement.SurfaceGeometryAspect;
            }
        }

        /// <summary>
        /// Null both when ObjectSettings is missing and when it holds no MeshObjectSettings entry.
        /// </summary>
        public virtual ContentManagement.MeshObjectSettings CSlopeObjectSettings
        {
            get
            {
                ContentManagement.MeshObjectSettings set;

                if (ObjectSettings != null && this.ObjectSettings.TryGetApplicationObjectSettings<ContentManagement.MeshObjectSettings>(out set))
                    return set;
                else
                    return null;
            }
        }

        /// <summary>
        /// Leaves the current geometry aspect unchanged when no surface aspect can be resolved from
        /// the settings.
        /// </summary>
        protected override void SetGeometryAspectToFeaturizedEntitySubElements()
        {
            var csSurfAspect = CSlopeSurfaceGeometryAspect;
            if (csSurfAspect != null)
                SetGeometryAspect(csSurfAspect);
        }

        public void Touch()
        {
            m_touchCount++;
        }

        internal void TouchForPersistenceOnly()
        {
            m_touchForPersistenceOnlyCount++;
        }

        internal int TouchCount
        {
            get { return m_touchCount; }
            set { m_touchCount = value; }
        }
        internal int TouchForPersistenceOnlyCount
        {
            get { return m_touchForPersistenceOnlyCount; }
            set { m_touchForPersistenceOnlyCount = value; }
        }

        /// <summary>
        /// Reads the shared holder with an as cast, so a rule set through SetRule that is not a
        /// ConicSlopeRule reads back as null.
        /// </summary>
        public ConicSlopeRule Rule
        {
            get { return RuleHolder.ObjectReference as ConicSlopeRule; }
        }

        /// <summary>
        /// Looks under the generic mesh-surface tag first and runs the lookup a second time to
        /// return its result. Only when that finds nothing does it try references stored under the
        /// literal tag "Mesh".
        /// </summary>
        public MeshSurfaceEntity MeshSurfEntity 
        {
            get 
            {
                if (GetMeshSurfaceEntityByTag(TAG_MeshSurfaceEntity) != null)
                    return GetMeshSurfaceEntityByTag(TAG_MeshSurfaceEntity);
                else
                    return GetMeshSurfaceEntityByTag("Mesh");
            }
        }

        /// <summary>
        /// While a ConicSlopeRule is attached, the rule's name wins and the setter's value is
        /// stored but not returned. Example: setting "Slope" with a rule named "CS1" still reads
        /// back "CS1".
        /// </summary>
        public String MeshNamePrefix
        {
            get
            {
                if (Rule != null)
                    return Rule.ConicSlopeName;
                else
                    return m_namePrefix;
            }
            set
            {
                m_namePrefix = value;
            }
        }

        internal IObjectHolder RuleHolder
        {
            get { return m_ruleHolder; }
            set { m_ruleHolder = value; }
        }
        internal IObjectHolder CreateRuleHolder
        {
            get { return m_ruleHolder; }
            set { m_ruleHolder = value; }
        }

        public void SetRule(EnhancedRule rule)
        {
            m_ruleHolder.ObjectReference = rule;
        }

        /// <summary>
        /// A null entity changes nothing and returns false. Otherwise the entity is embedded under
        /// the generic mesh-surface tag, replacing any earlier embedding of the same object.
        /// </summary>
        public bool SetMeshSurfaceEntity(MeshSurfaceEntity entity)
        {
            if (entity != null)
            {
                AddMeshSurfaceEntity(entity, ConicSlopeFeatureType.MeshSurface, -1);
                return true;
            }
            else
             return false;
        }

        /// <summary>
        /// Unlike GetRawSurfaceEntities and GetRawLinearEntities, this returns all embedded
        /// elements with no tag or type filtering.
        /// </summary>
        public IEnumerable<GeometricEntity> GetRawEntities()
        {
            return GetEmbeddedElements();
        }

        #endregion

    }

    
}
