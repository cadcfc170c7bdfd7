/*
 * Models a corridor as a geometric component whose 3D linear features and mesh surfaces are
 * attached as embedded elements under string link tags, with raw, clipped and boolean tag
 * variants. An evaluation pass runs StartEvaluation, then SetLinearEntity3d and SetSurfaceEntity
 * once per result, then EndEvaluation. That pass matches results to existing entities by name,
 * updates or creates them, and deletes whatever was not produced again. Tag changes requested
 * while a reference enumeration is open are buffered and applied when the last enumeration closes.
 * Further code builds clipping and boolean-surface rules, orders corridors by dependency, and
 * builds a corridor from plan and profile elements.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;

using Bentley.GeometryNET;

using Bentley.ECObjects.Instance;

using Bentley.RalmeNo;
using Bentley.RalmeNo.Geometry;
using Bentley.RalmeNo.Dgn;
using Bentley.RalmeNo.Formatting;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Model.Feature;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.LinearGeometry.Regression;
using Bentley.RalmeNo.ResourceManager;
using Bentley.RalmeNo.LinearGeometry.ComplexConstructions;
using Bentley.RalmeNo.Solids;
using Bentley.RalmeNo.Geometry.ParametricCell;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Objects.RuleManagement;
using Bentley.RalmeNo.Objects.Data;
using Bentley.RalmeNo.CadSystem.Interfaces;

using Bentley.RalmeNo.ProfileModel;

using Bentley.Exceptions;
using Bentley.RalmeNo.ContentManagementModel;
using Bentley.RalmeNo.GeometryModel.ContentManagement;

using Bentley.Civil.RoadwayDesigner;
using Bentley.Civil.RoadwayDesigner.Interface;
using Bentley.RalmeNo.GeometryModel.Utils;

namespace Bentley.RalmeNo.GeometryModel.RoadwayDesigner
{
    /// <summary>
    /// A Corridor is a feature made up of <see cref="Geometry.LinearEntity3d"/> and <see cref="Geometry.MeshSurfaceEntity"/>, which were created by evaluating a template drive that runs along its base geometry <see cref="Geometry.LinearEntity2dInPlan"/>.
    /// See the <see cref="CorridorRule" /> class for details.
    /// </summary>
    public class Corridor : GeometricComponent
    {
        /// <summary>
        /// Selects the rule the main constructor creates: Corridor gives a CorridorRule and
        /// ApplyTemplate gives a LinearTemplateRule. ApplicationFeatureDefinitionType and
        /// SetSymbologyProxy later branch on which of the two the rule holder contains.
        /// </summary>
        public enum CorridorType
        {
            Corridor = 1,
            ApplyTemplate = 2
        }

        /// <summary>
        /// Stored per corridor and exposed through CoridorSubType. In this class only Culvert is
        /// tested, by IsCulvertType. IsTunnel is decided from hidden inside meshes, not from this
        /// value.
        /// </summary>
        public enum CorridorSubType
        {
            Corridor = 0,
            Culvert = 1,
            TransTunnel = 2
        }

        /// <summary>
        /// Classifies linear results for LinearEntity3dEvaluationBucket.GetTag. Top, Bottom,
        /// TopAndBottom and Null each get their own link tag. Subsurface and every other value
        /// (Boundary, Transverse, Contour, ExpandedBoundary) fall to LinearEntity3dTag.
        /// StartEvaluation seeds its buckets with Subsurface.
        /// </summary>
        public enum CorridorFeatureType
        {
            Subsurface = 0,
            Top = 1,
            Bottom = 2,
            TopAndBottom = 3,
            Boundary = 4,
            Transverse = 5,
            Contour = 6,
            ExpandedBoundary = 7,
            Null = 8
        }

        // **********************************************
        // Corridor tags: used for naming the classes of geometric entities that a corridor is composed of
        // **********************************************
        public static readonly Guid TAG_CorridorOffset = new Guid ("{BB99EC87-C97B-4e7b-B28B-9EC5BEC44AC4}");

        public static readonly Guid TAG_CorridorBackBone = new Guid ("{49694E2F-1FE9-4be8-B096-47FAF7C9E524}");

        /// <summary>
        /// Link-type strings under which components are attached to the corridor. LinearEntity2dTag
        /// marks the plan element referenced by SetBackBoneLinearEntity2dInPlan;
        /// GetEffectiveRawLinearEntities yields that element's active 3D entity.
        /// </summary>
        public static readonly string LinearEntity3dTag = "LinearEntity3d";
        public static readonly string LinearEntity2dTag = "LinearEntity2d";

        public static readonly string SurfaceEntityTag = "SurfaceEntity";
        public static readonly string SurfaceEntityTopTag = "SurfaceEntityTop";
        public static readonly string HiddenSurfaceEntityTopTag = "HiddenSurfaceEntityTop";
        public static readonly string SurfaceEntityBottomTag = "SurfaceEntityBottom";

        /// <summary>
        /// Clipped variants are the tags the GetEffective helpers switch to whenever
        /// ClippingPolygon is set. As a result, the Final enumerators read clipped components in
        /// place of raw ones.
        /// </summary>
        public static readonly string LinearEntity3dClippedTag = "LinearEntity3dClipped";
        public static readonly string SurfaceEntityClippedTag = "SurfaceEntityClipped";
        public static readonly string SurfaceEntityTopClippedTag = "SurfaceEntityTopClipped";
        public static readonly string SurfaceEntityBottomClippedTag = "SurfaceEntityBottomClipped";

        /// <summary>
        /// A TopBottom feature counts as both top and bottom. LinearEntity3dIsTopFeature,
        /// LinearEntity3dIsBottomFeature, GetFinalTopLinearEntities and
        /// GetFinalBottomLinearEntities all include it.
        /// </summary>
        public static readonly string LinearEntity3dTopTag = "LinearEntity3dTop";
        public static readonly string LinearEntity3dBottomTag = "LinearEntity3dBottom";
        public static readonly string LinearEntity3dTopBottomTag = "LinearEntity3dTopBottom";

        public static readonly string LinearEntity3dTopClippedTag = "LinearEntity3dTopClipped";
        public static readonly string LinearEntity3dBottomClippedTag = "LinearEntity3dBottomClipped";
        public static readonly string LinearEntity3dTopBottomClippedTag = "LinearEntity3dTopBottomClipped";

        /// <summary>
        /// Null-tagged features appear in the raw enumerators but not in GetFinalLinearEntities.
        /// They are therefore absent from the deletion and dependency lists, which are built from
        /// the final set.
        /// </summary>
        public static readonly string LinearEntity3dNullTag = "LinearEntity3dNull";
        public static readonly string LinearEntity3dNullClippedTag = "LinearEntity3dNullClipped";

        /// <summary>
        /// Hidden inside and outside meshes are read by IsTunnel and the tunnel mesh accessors, and
        /// they are included in GetRawSurfaceEntities. GetGeometricEntitiesForExport skips them,
        /// and GetFinalSurfaceEntities does not enumerate their tags.
        /// </summary>
        public static readonly string HiddenSurfaceEntityInsideTag = "HiddenSurfaceEntityInside";
        public static readonly string HiddenSurfaceEntityOutsideTag = "HiddenSurfaceEntityOutside";

        /// <summary>
        /// Boolean variants. TagSurfaceEntity and IsValidSurfaceEntityTag accept the three surface
        /// ones. TagLinearEntity3d accepts no boolean linear tag, so tagging a linear entity with
        /// one of them does nothing.
        /// </summary>
        public static readonly string LinearEntity3dBooleanTag = "LinearEntity3dBoolean";
        public static readonly string SurfaceEntityBooleanTag = "SurfaceEntityBoolean";
        public static readonly string SurfaceEntityTopBooleanTag = "SurfaceEntityTopBoolean";
        public static readonly string SurfaceEntityBottomBooleanTag = "SurfaceEntityBottomBoolean";
        public static readonly string LinearEntity3dTopBooleanTag = "LinearEntity3dTopBoolean";
        public static readonly string LinearEntity3dBottomBooleanTag = "LinearEntity3dBottomBoolean";
        public static readonly string LinearEntity3dTopBottomBooleanTag = "LinearEntity3dTopBottomBoolean";
        public static readonly string LinearEntity3dNullBooleanTag = "LinearEntity3dNullBoolean";
        #region
        /// <summary>
        /// Returns whether the passed in string is a valid surface entity tag
        /// </summary>
        /// <param name="tag">IN: string to check if valid </param>
        /// <returns>true if the tag is valid, else false</returns>
        public static bool IsValidSurfaceEntityTag(string tag)
        {
            // Accepts exactly the same twelve surface tags that TagSurfaceEntity will embed, so a
            // tag passing this check is not dropped there. Linear tags and null return false,
            // since string == compares values and null equals none of the constants.
            return
                (tag == SurfaceEntityTag) ||
                (tag == SurfaceEntityTopBooleanTag) ||
                (tag == SurfaceEntityTopClippedTag) ||
                (tag == SurfaceEntityTopTag) ||
                (tag == SurfaceEntityBooleanTag) ||
                (tag == SurfaceEntityBottomBooleanTag) ||
                (tag == SurfaceEntityBottomClippedTag) ||
                (tag == SurfaceEntityBottomTag) ||
                (tag == SurfaceEntityClippedTag) ||
                (tag == HiddenSurfaceEntityTopTag) ||
                (tag == HiddenSurfaceEntityInsideTag) ||
                (tag == HiddenSurfaceEntityOutsideTag);
        }
        #endregion

        // tasks helper class
        private class TagSurfaceList
        {
            /// <summary>
            /// An immutable pair queued by AddTagSurfaceEntity and replayed by
            /// ExecuteTagSurfaceEntities. Keeping the entity together with its tag lets the
            /// embedding be applied later, outside any loop over the collection it changes.
            /// </summary>
            private SurfaceEntity m_surfaceEntity;
            private string m_tag;
            public TagSurfaceList(SurfaceEntity entity, string tag)
            {
                this.m_surfaceEntity = entity;
                this.m_tag = tag;
            }
            public SurfaceEntity SurfaceEntity
            {
                get
                {
                    return m_surfaceEntity;
                }
            }
            public string Tag
            {
                get
                {
                    return m_tag;
                }
            }
        }

        /// <summary>
        /// Pending surface tag requests. ExecuteTagSurfaceEntities applies them in insertion order
        /// and then clears the list, so each request is applied once.
        /// </summary>
        private List<TagSurfaceList> m_tagSurfaceList = new List<TagSurfaceList>();

        private class TagLinEnt3dList
        {
            /// <summary>
            /// Linear counterpart of TagSurfaceList: it holds one entity and tag queued by
            /// AddTagLin3dEntity until ExecuteTagLin3dEntities replays it.
            /// </summary>
            private LinearEntity3d m_linEntEntity;
            private string m_tag;
            public TagLinEnt3dList(LinearEntity3d entity, string tag)
            {
                this.m_linEntEntity = entity;
                this.m_tag = tag;
            }
            public LinearEntity3d LinearEntity3d
            {
                get
                {
                    return m_linEntEntity;
                }
            }
            public string Tag
            {
                get
                {
                    return m_tag;
                }
            }
        }

        /// <summary>
        /// Pending linear tag requests, drained in insertion order by ExecuteTagLin3dEntities,
        /// which then empties the list.
        /// </summary>
        private List<TagLinEnt3dList> m_tagLinEnt3dList = new List<TagLinEnt3dList>();

        /// <summary>
        /// Holds the corridor's rule. BaseRule, CorridorRule and ApplyTemplateRule each read it
        /// with as, so a typed accessor returns null when the held rule is of another type.
        /// </summary>
        IObjectHolder m_corridorRuleHolder = new ObjectHolder();
        IObjectHolder m_corridorSetHolder = new ObjectHolder();
        IObjectHolder m_boundaryHolder = new ObjectHolder();
        /// <summary>
        /// Only stored and returned through BoundarySet within this class.
        /// </summary>
        bool m_bBoundarySet;
        IObjectHolder m_expandedBoundaryHolder = new ObjectHolder();
        /// <summary>
        /// Default offsets are -10 on the left and 10 on the right until MaximumLeftOffset and
        /// MaximumRightOffset are assigned.
        /// </summary>
        double m_maximumLeftOffset = -10;
        double m_maximumRightOffset = 10;
        private string m_xmlFragment = String.Empty;
        /// <summary>
        /// When this holder contains a ComplexPolygon, every GetEffective tag helper except the
        /// hidden top one returns its clipped tag.
        /// </summary>
        private IObjectHolder m_clippingPolygonHolder = new ObjectHolder();
        /// <summary>
        /// Target mesh of the MeshSurfaceByNameEntityRule built in AddClippingPerimeters or
        /// AddBooleanSurfaces. Both methods find that rule again through this entity's
        /// GeometricRule and extend it, rather than creating another one.
        /// </summary>
        private IObjectHolder m_booleanSurfaceEntityHolder = new ObjectHolder();
        CorridorSubType m_corridorSubType;

        System.Collections.IList m_dtmPropertiesLink = new System.Collections.ArrayList();
        private double m_templateHeight;
        private double m_templateLowestProfile;

        /// <summary>
        /// Name-keyed buckets that exist only between StartEvaluation and EndEvaluation.
        /// SetLinearEntity3d and SetSurfaceEntity dereference them directly, so calling either
        /// outside that window throws a NullReferenceException.
        /// </summary>
        [DoNotCopyAttribute]
        Dictionary<string, LinearEntity3dEvaluationBucket> m_linearEntity3dEvaluationBuckets;
        [DoNotCopyAttribute]
        Dictionary<string, SurfaceEntityEvaluationBucket> m_surfaceEntityEvaluationBuckets;

        /// <summary>
        /// Existing components that StartEvaluation could not key by name, either because they are
        /// unnamed or because their name is already used by an earlier entity. EndEvaluation marks
        /// each one for deletion.
        /// </summary>
        List<GeometricEntity> m_orphanedCorridorObjects;
        private class LinearEntity3dEvaluationBucket
        {
            /// <summary>
            /// The existing entity for this name, or null when the bucket was built from a new
            /// result. Together with m_geometry it decides whether Commit updates, deletes or
            /// creates.
            /// </summary>
            LinearEntity3d m_reference;
            Bentley.RalmeNo.LinearGeometry.LinearElement m_geometry;
            string m_featureName;
            CorridorFeatureType m_type = CorridorFeatureType.Top;
            GeometryClass m_geomClass;
            /// <summary>
            /// The bucket owns its own properties instance and fills it through Copy.
            /// SurfaceEntityEvaluationBucket, by contrast, keeps the instance it is given.
            /// </summary>
            TemplatePropertiesLinear3D m_templateProperties = new TemplatePropertiesLinear3D();

            /// <summary>
            /// Result-only bucket. m_reference stays null, so Commit creates a new entity from this
            /// geometry.
            /// </summary>
            public LinearEntity3dEvaluationBucket(Bentley.RalmeNo.LinearGeometry.LinearElement geometry, string featureName, CorridorFeatureType type, GeometryClass geomClass,
                TemplatePropertiesLinear3D templateProperties)
            {
                m_geometry = geometry;
                m_featureName = featureName;
                m_type = type;
                m_geomClass = geomClass;
                m_templateProperties.Copy(templateProperties);
            }

            /// <summary>
            /// Existing-entity bucket created by StartEvaluation. m_geometry stays null until
            /// SetEvaluationResult, so a name that evaluation does not report again is deleted on
            /// Commit.
            /// </summary>
            public LinearEntity3dEvaluationBucket(Bentley.RalmeNo.GeometryModel.LinearEntity3d entity, string featureName, CorridorFeatureType type, GeometryClass geomClass,
                TemplatePropertiesLinear3D templateProperties)
            {
                m_reference = entity;
                m_featureName = featureName;
                m_type = type;
                m_geomClass = geomClass;
                m_templateProperties.Copy(templateProperties);
            }

            /// <summary>
            /// Overwrites every result field, including the Subsurface type seeded by
            /// StartEvaluation, while keeping m_reference. If called twice, the last values win.
            /// </summary>
            public void SetEvaluationResult(Bentley.RalmeNo.LinearGeometry.LinearElement geometry, string featureName, CorridorFeatureType type, GeometryClass geomClass,
                TemplatePropertiesLinear3D templateProperties)
            {
                m_geometry = geometry;
                m_featureName = featureName;
                m_type = type;
                m_geomClass = geomClass;
                m_templateProperties.Copy(templateProperties);
            }

            /// <summary>
            /// Example: type Null gives LinearEntity3dNullTag. Type Contour has no case of its own
            /// and falls to LinearEntity3dTag, the same as Subsurface.
            /// </summary>
            private string GetTag()
            {
                string tag;
                switch (m_type)
                {
                    case CorridorFeatureType.Top:
                        tag = LinearEntity3dTopTag;
                        break;
                    case CorridorFeatureType.Bottom:
                        tag = LinearEntity3dBottomTag;
                        break;
                    case CorridorFeatureType.TopAndBottom:
                        tag = LinearEntity3dTopBottomTag;
                        break;
                    case CorridorFeatureType.Null:
                        tag = LinearEntity3dNullTag;
                        break;
                    case CorridorFeatureType.Subsurface:
                    default:
                        tag = LinearEntity3dTag;
                        break;
                }
                return tag;
            }

            /// <summary>
            /// Writes one bucket into the model. With an existing entity it either deletes it or
            /// updates geometry, class, template properties, tag and settings in place. With none,
            /// it creates a featurized 3D entity under the bucket's key. Object settings are looked
            /// up by feature name first; a failed lookup leaves objectSetting null.
            /// </summary>
            public void Commit(Corridor corridor, string name, IObjectTracker objectSpace)
            {
                ObjectSettings objectSetting = null;
                LinearObjectSettings linearObjectSetting = null;
                // linearObjectSetting is only set when application-specific linear settings exist
                // for the feature. It gates the plan and profile creation further down.
                if (ContentManagementModel.ContentManagementModel.TryGetObjectSettingsByName(objectSpace, corridor.GeometricSpace.GeometricModel.CivilModel, m_featureName, out objectSetting))
                {
                    if (objectSetting != null)
                    {
                        objectSetting.TryGetApplicationObjectSettings(out linearObjectSetting);
                    }
                }

                if (m_reference != null)
                {
                    // An existing entity that evaluation did not report again has no geometry
                    // here. It is marked for deletion and persisted at once, and nothing else is
                    // applied to it.
                    if (m_geometry == null)
                    {
                        objectSpace.MarkForDeletion(m_reference);
                        objectSpace.PersistChanges(m_reference);
                        return;
                    }
                    string tag = this.GetTag();
                    m_reference.GeometryClass = m_geomClass;

                    // Classifications already on the stored entity are carried into the new
                    // properties before CopyFrom. The evaluation result therefore does not
                    // overwrite the entity's existing classifications.
                    LinearEntity3dTemplateProperties templateProperties = LinearEntity3dExension.GetTemplateProperties(m_reference);
                    if (templateProperties != null)
                    {
                        m_templateProperties.Classifications = templateProperties.Classifications;
                    }
                    LinearEntity3dExension.GetTemplateProperties(m_reference).CopyFrom(m_templateProperties);

                    // Geometry is reassigned only when it differs by more than LINEAR_EQUALS_TOL
                    // (1e-9), so an unchanged result leaves the stored geometry untouched. An
                    // entity whose BaseGeometry is null is not assigned here.
                    if (m_reference.BaseGeometry != null && !m_geometry.Equals(m_reference.BaseGeometry, LINEAR_EQUALS_TOL))
                    {
                        m_reference.AssignGeometryNoClone(m_geometry);
                    }

                    // If the feature type changed, for example from Top to TopAndBottom, the
                    // entity is unlinked from its old link type and re-embedded under the new tag.
                    // This keeps the tag-based enumerators grouping it correctly.
                    if (null != m_reference.GeometricComponentRelationEmbedding && m_reference.GeometricComponentRelationEmbedding.Type != tag)
                    {
                        corridor.RemoveByLinkType(m_reference, m_reference.GeometricComponentRelationEmbedding.Type);
                        corridor.AddEmbeddedElement(m_reference, tag);
                    }

                    // Settings are reassigned when the feature name changed: either the entity had
                    // no settings and a name is now given, or its settings carry another name.
                    // Example: settings named A with a result feature B trigger reassignment, to
                    // null if no settings named B were found.
                    if (m_reference.ObjectSettings == null && m_featureName.Length > 0 ||
                        (m_reference.ObjectSettings != null && !m_reference.ObjectSettings.Name.Equals(m_featureName)))
                    {
                        m_reference.ObjectSettings = objectSetting;
                        if (objectSetting != null)
                        {
                            // add the featureDefinition items back to the Entity after ObjectSettings are assigned
                            foreach (Bentley.RalmeNo.ContentManagementModel.ItemTypeInfo itemTypeInfo in objectSetting?.ExtractItemTypeInfo())
                            {
                                m_reference.AddItemType(itemTypeInfo);
                            }
                        }
                    }

                    // to create the linearTemplate customized content
                    if (linearObjectSetting != null && linearObjectSetting.CreateTemplateGeometry &&
                        (m_type == CorridorFeatureType.Top || m_type == CorridorFeatureType.TopAndBottom))
                    {
                        // Only Top or TopAndBottom features whose linear settings request template
                        // geometry reach this step. They are embedded under their tag again and
                        // receive derived plan and profile geometry.
                        corridor.AddEmbeddedElement(m_reference, tag);
                        AssignLinearEntity3dAsPlanAndProfileGeometry(objectSpace, corridor, m_reference);
                    }
                }
                else
                {
                    // New-entity path. A feature factory is primed with the looked-up settings and
                    // their item types. The corridor's featurized factory, named by the bucket
                    // key, then creates the entity from m_geometry.
                    DefaultFeatureFactory featureFactory = new DefaultFeatureFactory();
                    featureFactory.ObjectSettings = objectSetting;
                    featureFactory.SetItemTypesFromInfo(objectSetting?.ExtractItemTypeInfo(), StringLocalizer.Instance);
                    LinearEntity3d entity = corridor.GetFeaturizedLinearEntity3dFactory(name, featureFactory).CreateLinearEntity3d(m_geometry);
                    string tag = this.GetTag();
                    entity.GeometryClass = m_geomClass;
                    LinearEntity3dExension.GetTemplateProperties(entity).CopyFrom(m_templateProperties);
                    corridor.AddEmbeddedElement(entity, tag);
                    // The entity is persisted before the plan and profile rules are attached,
                    // because those rules take it as their source.
                    objectSpace.PersistChanges(entity);
                    // to create the linearTemplate customized content 
                    if (linearObjectSetting != null && linearObjectSetting.CreateTemplateGeometry)
                    {
                        if (m_type == CorridorFeatureType.Top || m_type == CorridorFeatureType.TopAndBottom)
                        {
                            AssignLinearEntity3dAsPlanAndProfileGeometry(objectSpace, corridor, entity);
                        }
                    }
                }
            }

            /// <summary>
            /// Derives a plan element from a 3D feature and gives it a profile taken from the same
            /// feature, so the feature also exists as plan-plus-profile geometry. It returns early
            /// when the entity's parent plan element is already driven by a LinElemByLinEnt3dRule,
            /// so repeated commits do not stack rules.
            /// </summary>
            private void AssignLinearEntity3dAsPlanAndProfileGeometry(IObjectTracker objectSpace, Corridor corridor, LinearEntity3d entity)
            {
                LinElemByLinEnt3dRule linElemByLine3dRule = null;
                // Do not apply the rule if it is already has
                var plansChild = entity.ParentActiveLinearEntity2dInPlan;
                if (plansChild != null)
                {
                    linElemByLine3dRule = plansChild.GeometricRule as LinElemByLinEnt3dRule;
                }

                if (linElemByLine3dRule != null)
                {
                    return;
                }

                // Both rules are added to the corridor and persisted. VirtualGetObjectsToCopy
                // follows these two rule types from the corridor's entities to copy their targets
                // as well.
                linElemByLine3dRule = new LinElemByLinEnt3dRule(corridor.BaseRule.CivilModel, entity, corridor.GetLinearEntity2dInPlanFactory());
                corridor.AddRule(linElemByLine3dRule);
                objectSpace.PersistChanges(linElemByLine3dRule);

                LinearEntity2dInPlan plan = linElemByLine3dRule.TargetLinearEntity as LinearEntity2dInPlan;
                if (plan != null)
                {
                    // The plan takes the 3D entity's class. It needs a long section space before a
                    // profile factory can be obtained from it.
                    plan.GeometryClass = entity.GeometryClass;
                    LongSectionSpace.CreateInstanceWithoutModel(objectSpace, plan);

                    DefaultFeatureFactory defaultFeatureFactory = new DefaultFeatureFactory();
                    defaultFeatureFactory.ObjectSettings = entity.ObjectSettings;
                    ProfileByLinearEntity3dRule rule = new ProfileByLinearEntity3dRule(corridor.BaseRule.CivilModel, entity, plan, plan.LongSectionSpace.GetFeaturizedProfileEntityFactory("ProfileByTemplate", defaultFeatureFactory));
                    corridor.AddRule(rule);
                    objectSpace.PersistChanges(rule);
                    // The profile produced by ProfileByLinearEntity3dRule becomes the plan's
                    // active profile, linked to the 3D entity it came from. The plan element is
                    // persisted last.
                    plan.SetActiveProfileEntityByTemplate(rule.TargetProfileEntity, entity);
                    objectSpace.PersistChanges(linElemByLine3dRule.TargetLinearEntity);
                }
            }
        }

        private class SurfaceEntityEvaluationBucket
        {
            /// <summary>
            /// The existing mesh for this name, or null for a result-only bucket. Together with
            /// m_geometry it selects delete, update or create in Commit.
            /// </summary>
            MeshSurfaceEntity m_reference;
            Bentley.RalmeNo.Geometry.MeshElement m_geometry;
            string m_featureName;
            string m_description;
            string m_startStation;
            string m_endStation;
            /// <summary>
            /// Integer mesh type mapped by GetTagAndSetGeometryClass: 4 is top, 5 bottom, 6 hidden
            /// top, 7 hidden inside, 8 hidden outside, and anything else the plain surface tag.
            /// StartEvaluation derives 4 or 5 from the mesh's current tag and uses 0 otherwise.
            /// </summary>
            int m_type;
            TemplatePropertiesMesh m_templateProperties = new TemplatePropertiesMesh();

            public SurfaceEntityEvaluationBucket(Bentley.RalmeNo.Geometry.MeshElement geometry, string featureName, string description, string startStation,
                string endStation, TemplatePropertiesMesh templateProperties, int type)
            {
                m_geometry = geometry;
                m_featureName = featureName;
                m_description = description;
                m_startStation = startStation;
                m_endStation = endStation;
                m_templateProperties = templateProperties;
                m_type = type;
            }

            public SurfaceEntityEvaluationBucket(MeshSurfaceEntity entity, string featureName, string description, string startStation,
                string endStation, TemplatePropertiesMesh templateProperties, int type)
            {
                m_reference = entity;
                m_featureName = featureName;
                m_description = description;
                m_startStation = startStation;
                m_endStation = endStation;
                m_templateProperties = templateProperties;
                m_type = type;
            }

            /// <summary>
            /// Read by SetSurfaceEntity to find an existing top bucket (type 4 or 6) for a top
            /// result whose name has no bucket.
            /// </summary>
            public int MeshType
            {
                get
                {
                    return m_type;
                }
            }

            public void SetEvaluationResult(Bentley.RalmeNo.Geometry.MeshElement geometry, string featureName, string description, string startStation,
                string endStation, TemplatePropertiesMesh templateProperties, int type)
            {
                m_geometry = geometry;
                m_featureName = featureName;
                m_description = description;
                m_startStation = startStation;
                m_endStation = endStation;
                m_templateProperties = templateProperties;
                m_type = type;
            }

            /// <summary>
            /// Besides choosing the tag, it writes description, stations and template properties
            /// onto the entity and sets its class. Types 6, 7 and 8 become Construction, 4 becomes
            /// Normal, and 5 and the default leave the class as it was. Example: type 7 gives
            /// HiddenSurfaceEntityInsideTag with Construction.
            /// </summary>
            private string GetTagAndSetGeometryClass(MeshSurfaceEntity entity)
            {
                entity.Description = this.m_description;
                entity.StartStation = this.m_startStation;
                entity.EndStation = this.m_endStation;
                MeshSurfaceEntityExension.GetTemplateProperties(entity);
                MeshSurfaceEntityExension.GetTemplateProperties(entity).CopyFrom(m_templateProperties);

                string tag = SurfaceEntityTag;
                switch (m_type)
                {
                    case 7:
                        tag = HiddenSurfaceEntityInsideTag;
                        entity.GeometryClass = GeometryClass.Construction;
                        break;
                    case 8:
                        tag = HiddenSurfaceEntityOutsideTag;
                        entity.GeometryClass = GeometryClass.Construction;
                        break;
                    case 6:
                        tag = HiddenSurfaceEntityTopTag;
                        entity.GeometryClass = GeometryClass.Construction;
                        break;
                    case 4:
                        tag = SurfaceEntityTopTag;
                        entity.GeometryClass = GeometryClass.Normal;
                        break;
                    case 5:
                        tag = SurfaceEntityBottomTag;
                        break;
                    default:
                        tag = SurfaceEntityTag;
                        break;
                }
                return tag;
            }

            /// <summary>
            /// Surface counterpart of the linear Commit, with settings looked up by feature name.
            /// An existing mesh without new geometry is deleted, and one with geometry is updated
            /// in place. With no existing mesh, a featurized mesh is created and embedded under the
            /// mapped tag.
            /// </summary>
            public void Commit(Corridor corridor, string name, IObjectTracker objectSpace)
            {
                ObjectSettings objectSettings = null;
                ContentManagementModel.ContentManagementModel.TryGetObjectSettingsByName(objectSpace, corridor.GeometricSpace.GeometricModel.CivilModel, this.m_featureName, out objectSettings);

                if (m_reference != null)
                {
                    if (m_geometry == null)
                    {
                        objectSpace.MarkForDeletion(m_reference);
                        objectSpace.PersistChanges(m_reference);
                        return;
                    }

                    // Unlike the linear bucket, geometry is assigned on every update, with no
                    // tolerance check.
                    m_reference.AssignGeometry(m_geometry);

                    if (m_reference.ObjectSettings == null && m_featureName.Length > 0 ||
                        (m_reference.ObjectSettings != null && !m_reference.ObjectSettings.Name.Equals(m_featureName)))
                    {
                        m_reference.ObjectSettings = objectSettings;
                        // add the featureDefinition items back to the Entity after ObjectSettings are assigned
                        if (objectSettings != null)
                        {
                            foreach (ItemTypeInfo itemTypeInfo in objectSettings?.ExtractItemTypeInfo())
                            {
                                m_reference.AddItemType(itemTypeInfo);
                            }
                        }
                    }

                    // Refreshes description, stations, properties and class on the existing mesh.
                    // The mesh keeps its current link type.
                    string tag = GetTagAndSetGeometryClass(m_reference);
                    objectSpace.PersistChanges(m_reference);
                }
                else
                {
                    DefaultFeatureFactory featureFactory = new DefaultFeatureFactory();
                    featureFactory.ObjectSettings = objectSettings;
                    featureFactory.CustomProperties = null;
                    featureFactory.SetItemTypesFromInfo(objectSettings?.ExtractItemTypeInfo(), StringLocalizer.Instance);
                    MeshSurfaceEntity entity = corridor.GetFeaturizedMeshSurfaceEntityFactory(name, featureFactory).CreateMeshSurfaceEntity(m_geometry);
                    // Tag and class are set before AddEmbeddedElement, so the new mesh is linked
                    // under the tag that matches its type.
                    string tag = GetTagAndSetGeometryClass(entity);
                    corridor.AddEmbeddedElement(entity, tag);
                    objectSpace.PersistChanges(entity);
                }
            }
        }

        /// <summary>
        /// Tag requests made while a reference enumeration is open. The buffer is created on demand
        /// and discarded by FlushTaggedGeometricEntitiesBuffer.
        /// </summary>
        List<KeyValuePair<GeometricEntity, string>> m_taggedGeometricEntitiesBuffer = new List<KeyValuePair<GeometricEntity, string>>();
        /// <summary>
        /// Number of GetGeometricEntityReferences enumerations currently open on this corridor. A
        /// nonzero value means the link collection is being iterated and must not be changed
        /// directly.
        /// </summary>
        UInt64 m_getGeometricEntityReferenceCount = 0;

        /// <summary>
        /// Incremented by Touch; otherwise only read or assigned through TouchCount.
        /// </summary>
        int m_touchCount = 0;

        private bool m_forceEvaluate;

        protected Corridor()
            : base(false)
        {
            m_getGeometricEntityReferenceCount = 0;
            // The constructors set the buffer to null, so it is only allocated once a tag actually
            // has to be deferred.
            m_taggedGeometricEntitiesBuffer = null;
        }

        internal static Corridor Create()
        {
            return new Corridor();
        }

        protected Corridor(bool assignNewSyncId)
            : base(assignNewSyncId)
        {
            m_getGeometricEntityReferenceCount = 0;
            m_taggedGeometricEntitiesBuffer = null;
        }

        /// <summary>
        /// The new rule receives this corridor and its base linear entity. corSubType defaults to
        /// Corridor.
        /// </summary>
        internal Corridor(GeometricSpace geomSpace, LinearEntity baseReference, CorridorType corridorType,
            CorridorSubType corSubType = CorridorSubType.Corridor)
            : base(geomSpace, true)
        {
            if (corridorType == CorridorType.Corridor)
            {
                m_corridorRuleHolder.ObjectReference = new CorridorRule(
                    geomSpace.GeometricModel.CivilModel, this, baseReference);
            }
            else // Apply Template
            {
                m_corridorRuleHolder.ObjectReference = new LinearTemplateRule(
                    geomSpace.GeometricModel.CivilModel, this, baseReference);
            }
            m_corridorSubType = corSubType;
            m_getGeometricEntityReferenceCount = 0;
            m_taggedGeometricEntitiesBuffer = null;
        }


        /// <summary>
        /// The settings type follows the held rule. A LinearTemplateRule gives
        /// LinearTemplateObjectSettings; anything else, including no rule, gives
        /// CorridorObjectSettings.
        /// </summary>
        public override Type ApplicationFeatureDefinitionType
        {
            get
            {
                // check for LinearTemplateSettings
                if (this.ApplyTemplateRule != null)
                {
                    return typeof(LinearTemplateObjectSettings);
                }
                return typeof(CorridorObjectSettings);
            }
        }

        /// <summary>
        /// Only a base horizontal in the Construction class is offered for deletion with the
        /// corridor. BuildCorridor marks the plan element it passes to AddCorridor as Construction.
        /// </summary>
        public override IEnumerable<Entity> GetAllItemsForDeletion()
        {
            if (this.BaseRule != null)
            {
                LinearEntity baseRef = this.BaseRule.BaseHorizontal;
                if (baseRef != null && baseRef.GeometryClass == GeometryClass.Construction)
                {
                    yield return baseRef;
                }
            }
        }

        /// <summary>
        /// Yields each final linear entity and surface entity, each followed by its own cascade,
        /// and then the construction base horizontal. With a clipping polygon, "final" means the
        /// clipped variants, so raw unclipped components are not listed here.
        /// </summary>
        public override IEnumerable<Entity> GetEntitiesThatWillBeDeletedWithMe()
        {
            foreach (LinearEntity3d entity in this.GetFinalLinearEntities())
            {
                yield return entity;
                foreach (Entity dependant in entity.GetEntitiesThatWillBeDeletedWithMe())
                {
                    yield return dependant;
                }
            }
            foreach (SurfaceEntity entity in this.GetFinalSurfaceEntities())
            {
                yield return entity;
                foreach (Entity dependant in entity.GetEntitiesThatWillBeDeletedWithMe())
                {
                    yield return dependant;
                }
            }
            if (this.BaseRule != null)
            {
                LinearEntity baseRef = this.BaseRule.BaseHorizontal;
                if (baseRef != null && baseRef.GeometryClass == GeometryClass.Construction)
                {
                    yield return baseRef;
                }
            }
        }

        public CorridorSubType CoridorSubType
        {
            get
            {
                return m_corridorSubType;
            }
            set
            {
                m_corridorSubType = value;
            }
        }

        public bool IsCulvertType
        {
            get
            {
                return (this.CoridorSubType == CorridorSubType.Culvert);
            }
        }

        /// <summary>
        /// True as soon as any hidden inside reference points to a SurfaceEntity. The sub type is
        /// not consulted.
        /// </summary>
        public bool IsTunnel
        {
            get
            {
                foreach (GeometricEntityReference geomRef in GetGeometricEntityReferences(HiddenSurfaceEntityInsideTag))
                {
                    if (geomRef.ReferencedGeometricEntity as SurfaceEntity != null)
                    {
                        // found a inside tunnel mesh
                        return true;
                    }
                }
                return false;
            }
        }

        /// <summary>
        /// Returns the first hidden inside reference cast to SurfaceEntity, or null when there is
        /// none.
        /// </summary>
        public SurfaceEntity InsideTunnelMesh
        {
            get
            {
                foreach (GeometricEntityReference geomRef in GetGeometricEntityReferences(HiddenSurfaceEntityInsideTag))
                {
                    return geomRef.ReferencedGeometricEntity as SurfaceEntity;
                }
                return null;
            }
        }

        public SurfaceEntity OutsideTunnelMesh
        {
            get
            {
                foreach (GeometricEntityReference geomRef in GetGeometricEntityReferences(HiddenSurfaceEntityOutsideTag))
                {
                    return geomRef.ReferencedGeometricEntity as SurfaceEntity;
                }
                return null;
            }
        }

        /// <summary>
        /// Reports each dependent of one entity, with the corridor's base rule as the related rule.
        /// </summary>
        private void AddDependents(Entity.AddRelatedEntityDelegate addEntity, Entity entity)
        {
            foreach (Entity dependant in entity.GetDependentsEntities())
            {
                addEntity(dependant, this.BaseRule);
            }
        }

        /// <summary>
        /// Dependents of both boundaries and of every final linear and surface entity are added
        /// before the base class adds its own.
        /// </summary>
        protected override void AddDependentEntitiesInternal(Entity.AddRelatedEntityDelegate addEntity)
        {
            if (this.ExteriorBoundary3d != null)
            {
                AddDependents(addEntity, this.ExteriorBoundary3d);
            }
            if (this.ExpandedExteriorBoundary3d != null)
            {
                AddDependents(addEntity, this.ExpandedExteriorBoundary3d);
            }

            foreach (LinearEntity3d geometrics in this.GetFinalLinearEntities())
            {
                AddDependents(addEntity, geometrics);
            }

            foreach (SurfaceEntity geometrics in this.GetFinalSurfaceEntities())
            {
                AddDependents(addEntity, geometrics);
            }
            base.AddDependentEntitiesInternal(addEntity);
        }

        /// <summary>
        /// The clipping polygon, which AddClippingPerimeters passes to the clipping rule, is added
        /// as a root with no related rule.
        /// </summary>
        protected override void AddRootEntitiesInternal(Entity.AddRelatedEntityDelegate addEntity)
        {
            base.AddRootEntitiesInternal(addEntity);

            if (this.ClippingPolygon != null)
            {
                addEntity(this.ClippingPolygon, null);
            }
        }

        /// <summary>
        /// Reference switching is delegated entirely to the base rule.
        /// </summary>
        protected override void SwitchReferences(EnhancedRule.SwitchReferenceDelegate switchReferencesDelegate)
        {
            this.BaseRule.SwitchReferences(switchReferencesDelegate);
        }

        #region Names

        /// <summary>
        /// Override, for templatePoints and Superelevation points, reads from the template
        /// </summary>
        /// <param name="selectionCriteria"></param>
        /// <returns></returns>
        internal override IEnumerable<NamedEntity> GetNamedGeometricEntities(GeometricEntitySelectionCriteria selectionCriteria)
        {
            // Template-point mode walks every template drop of whichever rule is held. Each linear
            // feature name is yielded at most once, and only when it exists in
            // LinearEntityNameSet. A name is marked as seen even when absent, so it is not looked
            // up a second time.
            if (selectionCriteria.ByTemplatePointNames)
            {
                HashSet<string> names = new HashSet<string>();
                ICollection templateDrops = null;
                if (this.CorridorRule != null)
                {
                    templateDrops = this.CorridorRule.TemplateDrops;
                }
                else if (this.ApplyTemplateRule != null)
                {
                    templateDrops = this.ApplyTemplateRule.TemplateDrops;
                }

                if (templateDrops != null)
                {
                    foreach (CorridorDrop drop in templateDrops)
                    {
                        TemplateDrop templDrop = drop as TemplateDrop;
                        if (templDrop != null)
                        {
                            foreach (string templatePoint in templDrop.Template.LinearFeatures)
                            {
                                if (!names.Contains(templatePoint))
                                {
                                    if (this.LinearEntityNameSet.ExistName(templatePoint))
                                    {
                                        yield return this.LinearEntityNameSet.Get(templatePoint);
                                    }
                                    names.Add(templatePoint);
                                }
                            }
                        }
                    }
                }
            }
            else if (selectionCriteria.SuperelevationPointsOnly)
            {
                // Same walk as the template-point branch, over SuperelevationPoints instead of
                // LinearFeatures.
                HashSet<string> names = new HashSet<string>();
                ICollection templateDrops = null;
                if (this.CorridorRule != null)
                {
                    templateDrops = this.CorridorRule.TemplateDrops;
                }
                else if (this.ApplyTemplateRule != null)
                {
                    templateDrops = this.ApplyTemplateRule.TemplateDrops;
                }
                if (templateDrops != null)
                {
                    foreach (CorridorDrop drop in templateDrops)
                    {
                        TemplateDrop templDrop = drop as TemplateDrop;
                        if (templDrop != null)
                        {
                            foreach (string templatePoint in templDrop.Template.SuperelevationPoints)
                            {
                                if (!names.Contains(templatePoint))
                                {
                                    if (this.LinearEntityNameSet.ExistName(templatePoint))
                                    {
                                        yield return this.LinearEntityNameSet.Get(templatePoint);
                                    }
                                    names.Add(templatePoint);
                                }
                            }
                        }
                    }
                }
            }
            else
            {
                // Default mode returns the base results, replacing a cut plan element with its
                // intervals. Example: a plan element with an interval definition and two intervals
                // yields those two intervals, not itself.
                foreach (NamedEntity namedEntity in BaseGetNamedGeometricEntities(selectionCriteria))
                {
                    LinearEntity2dInPlan linEnt2dInPlan = namedEntity as LinearEntity2dInPlan;
                    // For "cut" linearEntity2d instances only the contributing intervals are returned
                    if (linEnt2dInPlan != null && linEnt2dInPlan.IntervalDefinition != null)
                    {
                        foreach (LinearEntity2d interval in linEnt2dInPlan.Intervals)
                        {
                            yield return interval;
                        }
                    }
                    else
                    {
                        yield return namedEntity;
                    }
                }
            }
        }

        /// <summary>
        /// Returns false if the name of the linear entity is one of the template's linear features
        /// </summary>
        /// <param name="l3d"></param>
        /// <returns></returns>
        public bool NameIsOverridden(LinearEntity3d l3d)
        {
            // Returns false at the first template linear feature whose name equals l3d.Name.
            // Returns true when none matches, including when there is no rule or no drops. The set
            // only prevents comparing a repeated feature name again.
            HashSet<string> names = new HashSet<string>();
            ICollection templateDrops = null;
            if (this.CorridorRule != null)
            {
                templateDrops = this.CorridorRule.TemplateDrops;
            }
            else if (this.ApplyTemplateRule != null)
            {
                templateDrops = this.ApplyTemplateRule.TemplateDrops;
            }

            if (templateDrops != null)
            {
                foreach (CorridorDrop drop in templateDrops)
                {
                    TemplateDrop templDrop = drop as TemplateDrop;
                    if (templDrop != null)
                    {
                        foreach (string templatePoint in templDrop.Template.LinearFeatures)
                        {
                            if (!names.Contains(templatePoint))
                            {
                                if (l3d.Name == templatePoint)
                                {
                                    return false;
                                }
                                names.Add(templatePoint);
                            }
                        }
                    }
                }
            }

            return true;
        }

        /// <summary>
        /// Get all point names form one linear feature
        /// </summary>
        /// <param name="featureName"></param>
        /// <returns></returns>
        internal IEnumerable<string> PointNamesFromFeatureName(string featureName)
        {
            // Gathers the point names for featureName from every template drop into one set.
            // Duplicates collapse, and the yield order is the set's order rather than template
            // order. With no drops, nothing is yielded.
            ICollection templateDrops = null;
            if (this.CorridorRule != null)
            {
                templateDrops = this.CorridorRule.TemplateDrops;
            }
            else if (this.ApplyTemplateRule != null)
            {
                templateDrops = this.ApplyTemplateRule.TemplateDrops;
            }

            if (templateDrops != null)
            {
                HashSet<string> names = new HashSet<string>();
                foreach (CorridorDrop drop in templateDrops)
                {
                    TemplateDrop templDrop = drop as TemplateDrop;

                    if (templDrop?.Template != null)
                    {
                        names.UnionWith(templDrop?.Template.PointNamesFromFeatureName(featureName));
                    }
                }
                foreach (string templatePoint in names)
                {
                    yield return templatePoint;
                }
            }
        }


        /// <summary>
        /// Filters out geometry that isn't going to be supported
        /// </summary>
        /// <returns></returns>
        public IEnumerable<GeometricEntity> GetGeometricEntitiesForExport()
        {
            // Only named 3D linear entities under the raw, unclipped tags are exported.
            foreach (GeometricEntity entityIn in this.GetRawLinearEntities())
            {
                // We only export 3D linear features, the others are a side effect of the complex corridor model
                // and would cause conflict with the raw components
                LinearEntity3d linearEntity = entityIn as LinearEntity3d;

                if (linearEntity == null)
                {
                    continue;
                }
                if (string.IsNullOrEmpty(linearEntity.Name))
                {
                    continue;
                }
                yield return linearEntity;
            }

            // Raw meshes are exported when they are named and are not hidden inside or outside
            // meshes. Hidden top meshes still pass this filter.
            foreach (GeometricEntity entityIn in this.GetRawSurfaceEntities())
            {
                // We only export mesh components, the others are a side effect of the complex corridor model
                // and would cause conflict with the raw components
                MeshSurfaceEntity meshSurface = entityIn as MeshSurfaceEntity;

                if (meshSurface == null)
                {
                    continue;
                }
                if (string.IsNullOrEmpty(meshSurface.Name))
                {
                    continue;
                }
                if (meshSurface.GeometricComponentRelationEmbedding.Type == Corridor.HiddenSurfaceEntityInsideTag ||
                    meshSurface.GeometricComponentRelationEmbedding.Type == Corridor.HiddenSurfaceEntityOutsideTag)
                {
                    //internal meshes, we don't export
                    continue;
                }
                yield return meshSurface;
            }
        }

        /// <summary>
        /// Yields entities only in SpecificOnly mode, and only for a corridor listed among the
        /// specific components. It returns each accepted external entity of the base rule,
        /// expanding cut plan elements into their intervals as GetNamedGeometricEntities does.
        /// </summary>
        public static IEnumerable<NamedEntity> GetNamedCorridorReferenceEntities(Corridor corridor, IObjectTracker objectSpace, GeometricEntitySelectionCriteria selectionCriteria)
        {
            if (selectionCriteria.EntitiesNestedInComponentsCriteria == EntitiesNestedInComponentsCriteria.SpecificOnly &&
                selectionCriteria.IsComponentInSpecificComponentsToInclude(corridor) && corridor.BaseRule != null)
            {
                foreach (GeometricEntity referencedEntity in corridor.BaseRule.ExternalReferencedEntities)
                {
                    if (referencedEntity != null && selectionCriteria.Accept(objectSpace, referencedEntity).Accepted)
                    {
                        LinearEntity2dInPlan linEnt2dInPlan = referencedEntity as LinearEntity2dInPlan;
                        if (linEnt2dInPlan != null && linEnt2dInPlan.IntervalDefinition != null)
                        {
                            foreach (LinearEntity2d interval in linEnt2dInPlan.Intervals)
                            {
                                yield return interval;
                            }
                        }
                        else
                        {
                            yield return referencedEntity;
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Set by ForceProcess before it asks the base rule to evaluate.
        /// </summary>
        public bool ForceEvaluate
        {
            get
            {
                return m_forceEvaluate;
            }
            set
            {
                m_forceEvaluate = value;
            }
        }

        /// <summary>
        /// Inserts newCorridor just before the first corridor whose base rule references it, so a
        /// corridor comes ahead of those that use it; otherwise it is appended. A corridor already
        /// present by reference is left where it is. Example: [A, B] where B references C gives [A,
        /// C, B].
        /// </summary>
        public static void InsertCorridorInOrderOfDependency(List<Corridor> corridorList, Corridor newCorridor)
        {
            foreach (Corridor corridor in corridorList)
            {
                if (ReferenceEquals(corridor, newCorridor))
                {
                    return;
                }
            }

            for (int i = 0; i < corridorList.Count; i++)
            {
                if (corridorList[i].BaseRule.ReferencesCorridor(newCorridor, corridorList))
                {
                    corridorList.Insert(i, newCorridor);
                    return;
                }
            }
            corridorList.Add(newCorridor);
        }

        /// <summary>
        /// Rebuilds the order by inserting each corridor in turn, then refills the same list object
        /// so callers see the sorted result. Example: for [B, A] with B referencing A, B is
        /// inserted first, then A is placed before B, giving [A, B].
        /// </summary>
        internal static void SortCorridorListByDependencyOrder(List<Corridor> corridorList)
        {
            List<Corridor> sortedList = new List<Corridor>();
            foreach (Corridor corridor in corridorList)
            {
                InsertCorridorInOrderOfDependency(sortedList, corridor);
            }
            corridorList.Clear();
            foreach (Corridor corridor in sortedList)
            {
                corridorList.Add(corridor);
            }
        }

        /// <summary>
        /// Wrapper the default branch of GetNamedGeometricEntities uses to reach the base class
        /// result.
        /// </summary>
        private IEnumerable<NamedEntity> BaseGetNamedGeometricEntities(GeometricEntitySelectionCriteria selectionCriteria)
        {
            return base.GetNamedGeometricEntities(selectionCriteria);
        }
        #endregion

        #region Copy Corridors

        /// <summary>
        /// When the base linear entity was copied in the same operation, the rule is pointed at the
        /// copy before the base class swaps everything else. A mapping that contains the source but
        /// returns no Entity raises ArgumentNullException through ThrowingPolicy.
        /// </summary>
        internal override void SwapReferences(ContextMapping contextMappingIn)
        {
            // When we copy a "corridor", the base of the corridor will also get copied. But we don't want the linear entity
            // based on the corridor being copied that's just the base of the corridor, we want the base linear entity that was copied,
            // when copying the base of the corridor. So we correct that here where we can do it in general, i.e. not per derived class.
            if (contextMappingIn.SourceContains(this.BaseRule.ReferenceLinearEntityHolder.ObjectReference))
            {
                Entity refLinEntity = contextMappingIn.GetEquivalent(this.BaseRule.ReferenceLinearEntityHolder.ObjectReference) as Entity;
                if (refLinEntity == null)
                {
                    throw ThrowingPolicy.Apply(new ArgumentNullException("ContextMappinIn.GetEquivalent returns null"));
                }
                this.BaseRule.ReferenceLinearEntityHolder.ObjectReference = refLinEntity;
            }

            base.SwapReferences(contextMappingIn);
        }

        #endregion

        #region Evaluation

        /// <summary>
        /// Begins an evaluation pass. Every named raw 3D linear entity and mesh becomes a bucket
        /// keyed by its name, carrying its current feature name and template properties but no
        /// geometry. Unnamed entities, and later entities repeating a name, go to the orphan list.
        /// Anything not given a result before EndEvaluation is deleted at that point.
        /// </summary>
        internal void StartEvaluation()
        {
            m_linearEntity3dEvaluationBuckets = new Dictionary<string, LinearEntity3dEvaluationBucket>();
            m_surfaceEntityEvaluationBuckets = new Dictionary<string, SurfaceEntityEvaluationBucket>();
            m_orphanedCorridorObjects = new List<GeometricEntity>();

            foreach (GeometricEntity entityIn in this.GetRawLinearEntities())
            {
                LinearEntity3d linearEntity = entityIn as LinearEntity3d;
                if (linearEntity == null)
                {
                    continue;
                }
                if (!string.IsNullOrEmpty(linearEntity.Name))
                {
                    string featureName = string.Empty;
                    if (linearEntity.ObjectSettings != null)
                    {
                        featureName = linearEntity.ObjectSettings.Name;
                    }
                    // Buckets start as Subsurface with Normal class. SetLinearEntity3d replaces
                    // both when evaluation reports this name.
                    LinearEntity3dEvaluationBucket bucket = new LinearEntity3dEvaluationBucket(linearEntity, featureName,
                        CorridorFeatureType.Subsurface, GeometryClass.Normal, LinearEntity3dExension.GetTemplateProperties(linearEntity).GetFrom());
                    // Example: with two raw entities named EOP, the first keeps bucket EOP and the
                    // second is orphaned, then deleted in EndEvaluation.
                    if (!m_linearEntity3dEvaluationBuckets.ContainsKey(linearEntity.Name))
                    {
                        m_linearEntity3dEvaluationBuckets.Add(linearEntity.Name, bucket);
                    }
                    else
                    {
                        m_orphanedCorridorObjects.Add(entityIn);
                    }
                }
                else
                {
                    m_orphanedCorridorObjects.Add(entityIn);
                }
            }
            foreach (GeometricEntity entityIn in this.GetRawSurfaceEntities())
            {
                MeshSurfaceEntity meshSurfaceEntity = entityIn as MeshSurfaceEntity;
                if (meshSurfaceEntity == null)
                {
                    continue;
                }
                if (!string.IsNullOrEmpty(meshSurfaceEntity.Name))
                {
                    string featureName = string.Empty;
                    string description = string.Empty;
                    string startStation = string.Empty;
                    string endStation = string.Empty;

                    if (meshSurfaceEntity.ObjectSettings != null)
                    {
                        featureName = meshSurfaceEntity.ObjectSettings.Name;
                    }
                    if (meshSurfaceEntity.Description != null)
                    {
                        description = meshSurfaceEntity.Description;
                    }
                    if (meshSurfaceEntity.StartStation != null)
                    {
                        startStation = meshSurfaceEntity.StartStation;
                    }
                    if (meshSurfaceEntity.EndStation != null)
                    {
                        endStation = meshSurfaceEntity.EndStation;
                    }
                    // Type 0 is the plain surface. Existing top, top clipped and hidden top meshes
                    // become 4, and bottom ones become 5, which lets SetSurfaceEntity recognise
                    // them as top buckets. Hidden inside and outside meshes stay 0 here.
                    int type = 0;

                    if (meshSurfaceEntity.GeometricComponentRelationEmbedding != null)
                    {
                        if (meshSurfaceEntity.GeometricComponentRelationEmbedding.Type == Corridor.SurfaceEntityTopTag ||
                            meshSurfaceEntity.GeometricComponentRelationEmbedding.Type == Corridor.SurfaceEntityTopClippedTag ||
                            meshSurfaceEntity.GeometricComponentRelationEmbedding.Type == Corridor.HiddenSurfaceEntityTopTag)
                        {
                            type = 4;
                        }
                        else if (meshSurfaceEntity.GeometricComponentRelationEmbedding.Type == Corridor.SurfaceEntityBottomTag ||
                        meshSurfaceEntity.GeometricComponentRelationEmbedding.Type == Corridor.SurfaceEntityBottomClippedTag)
                        {
                            type = 5;
                        }
                    }

                    SurfaceEntityEvaluationBucket bucket = new SurfaceEntityEvaluationBucket(meshSurfaceEntity, featureName, description,
                        startStation, endStation, MeshSurfaceEntityExension.GetTemplateProperties(meshSurfaceEntity).GetFrom(), type);
                    if (!m_surfaceEntityEvaluationBuckets.ContainsKey(meshSurfaceEntity.Name))
                    {
                        m_surfaceEntityEvaluationBuckets.Add(meshSurfaceEntity.Name, bucket);
                    }
                    else
                    {
                        m_orphanedCorridorObjects.Add(entityIn);
                    }
                }
                else
                {
                    m_orphanedCorridorObjects.Add(entityIn);
                }
            }
        }

        /// <summary>
        /// The plan element is referenced under LinearEntity2dTag rather than embedded.
        /// GetEffectiveRawLinearEntities returns its active 3D entity.
        /// </summary>
        internal void SetBackBoneLinearEntity2dInPlan(LinearEntity2dInPlan element)
        {
            AddReferencedElement(element, LinearEntity2dTag);
        }

        /// <summary>
        /// Records one linear evaluation result by name. It updates the bucket from StartEvaluation
        /// when the name exists; otherwise it adds a result-only bucket that Commit will create.
        /// StartEvaluation must have run first.
        /// </summary>
        internal void SetLinearEntity3d(string name, string featureName, CorridorFeatureType type,
            Bentley.RalmeNo.LinearGeometry.LinearElement geometry, GeometryClass geomClass, TemplatePropertiesLinear3D templateProperties)
        {
            LinearEntity3dEvaluationBucket bucket;
            if (m_linearEntity3dEvaluationBuckets.TryGetValue(name, out bucket))
            {
                bucket.SetEvaluationResult(geometry, featureName, type, geomClass, templateProperties);
            }
            else
            {
                m_linearEntity3dEvaluationBuckets.Add(name, new LinearEntity3dEvaluationBucket(geometry, featureName, type, geomClass, templateProperties));
            }
        }

        /// <summary>
        /// Records one mesh result. An exact name match updates that bucket. A top result (type 4
        /// or 6) with an unknown name takes over the first bucket in enumeration order whose type
        /// is 4 or 6, keeping that bucket's key and existing mesh. Otherwise a new bucket is added
        /// under the given name.
        /// </summary>
        internal void SetSurfaceEntity(string name, string featureName, string description, string startStation, string endStation,
             Bentley.Civil.RoadwayDesigner.TemplatePropertiesMesh templateProperties, Bentley.RalmeNo.Geometry.MeshElement holder, int type)
        {
            SurfaceEntityEvaluationBucket bucket = null;
            if (m_surfaceEntityEvaluationBuckets.TryGetValue(name, out bucket))
            {
                bucket.SetEvaluationResult(holder, featureName, description, startStation, endStation, templateProperties, type);
            }
            else if (type == 4 || type == 6) // SetSurfaceEntityTop
            {
                foreach (var item in m_surfaceEntityEvaluationBuckets)
                {
                    SurfaceEntityEvaluationBucket target = item.Value;
                    if (target.MeshType == 4 || target.MeshType == 6) // there's one in the dictionary that we can overwrite
                    {
                        target.SetEvaluationResult(holder, featureName, description, startStation, endStation, templateProperties, type);
                        bucket = target;
                        break;
                    }
                }
            }

            // Example: a type 5 result named X with no bucket X leaves bucket null, so bucket X is
            // added. A type 4 result named Y that finds a type 4 bucket keyed Z updates Z, and the
            // key Y is not stored.
            if (bucket == null)
            {
                m_surfaceEntityEvaluationBuckets.Add(name, new SurfaceEntityEvaluationBucket(holder, featureName, description, startStation, endStation, templateProperties, type));
            }
        }

        /// <summary>
        /// Deletes the orphans first, then commits all linear buckets and then all surface buckets,
        /// each in dictionary enumeration order. Both dictionaries are then dropped, so Set calls
        /// fail until the next StartEvaluation. The orphan list itself is not cleared here.
        /// </summary>
        internal void EndEvaluation(IObjectTracker objectSpace)
        {
            foreach (GeometricEntity entity in m_orphanedCorridorObjects)
            {
                objectSpace.MarkForDeletion(entity);
            }

            foreach (var item in m_linearEntity3dEvaluationBuckets)
            {
                LinearEntity3dEvaluationBucket bucket = item.Value;
                bucket.Commit(this, item.Key, objectSpace);
            }

            foreach (var item in m_surfaceEntityEvaluationBuckets)
            {
                SurfaceEntityEvaluationBucket bucket = item.Value;
                bucket.Commit(this, item.Key, objectSpace);
            }

            m_linearEntity3dEvaluationBuckets = null;
            m_surfaceEntityEvaluationBuckets = null;
        }
        #endregion

        #region accessors

        internal IObjectHolder CorridorRuleHolder
        {
            get
            {
                return m_corridorRuleHolder;
            }
            set
            {
                m_corridorRuleHolder = value;
            }
        }

        /// <summary>
        /// Null when the set holder contains no CorridorSet.
        /// </summary>
        public CorridorSet CorridorSet
        {
            get
            {
                return m_corridorSetHolder.ObjectReference as CorridorSet;
            }
        }

        internal IObjectHolder CorridorSetHolder
        {
            get
            {
                return m_corridorSetHolder;
            }
            set
            {
                m_corridorSetHolder = value;
            }
        }

        public BaseCorridorRule BaseRule
        {
            get
            {
                return m_corridorRuleHolder.ObjectReference as BaseCorridorRule;
            }
        }

        public CorridorRule CorridorRule
        {
            get
            {
                return m_corridorRuleHolder.ObjectReference as CorridorRule;
            }
        }

        /// <summary>
        /// New for ECD
        /// </summary>
        public LinearTemplateRule ApplyTemplateRule
        {
            get
            {
                return m_corridorRuleHolder.ObjectReference as LinearTemplateRule;
            }
        }

        /// <summary>
        /// Lookup order is top clipped, then hidden top, then raw top. It returns the first
        /// reference under the first tag that has any, or null if none do.
        /// </summary>
        public SurfaceEntity TopMeshEntity
        {
            get
            {
                foreach (GeometricEntityReference geomRef in GetGeometricEntityReferences(SurfaceEntityTopClippedTag))
                {
                    return geomRef.ReferencedGeometricEntity as SurfaceEntity;
                }
                foreach (GeometricEntityReference geomRef in GetGeometricEntityReferences(HiddenSurfaceEntityTopTag))
                {
                    return geomRef.ReferencedGeometricEntity as SurfaceEntity;
                }
                foreach (GeometricEntityReference geomRef in GetGeometricEntityReferences(SurfaceEntityTopTag))
                {
                    return geomRef.ReferencedGeometricEntity as SurfaceEntity;
                }
                return null;
            }
        }

        /// <summary>
        /// Prefers the top tag matching the clipping state (the clipped tag when ClippingPolygon is
        /// set), then falls back to TopMeshEntity's lookup order.
        /// </summary>
        public SurfaceEntity VisibleTopMeshEntity
        {
            get
            {
                foreach (GeometricEntityReference geomRef in GetGeometricEntityReferences(GetEffectiveSurfaceEntitiesTopTag()))
                {
                    return geomRef.ReferencedGeometricEntity as SurfaceEntity;
                }
                return this.TopMeshEntity;
            }
        }

        public LinearEntity3d ExteriorBoundary3d
        {
            get
            {
                return m_boundaryHolder.ObjectReference as LinearEntity3d;
            }
            set
            {
                m_boundaryHolder.ObjectReference = value;
            }
        }

        public LinearEntity3d ExpandedExteriorBoundary3d
        {
            get { return m_expandedBoundaryHolder.ObjectReference as LinearEntity3d; }
            set { m_expandedBoundaryHolder.ObjectReference = value; }
        }

        internal IObjectHolder BoundaryHolder
        {
            get
            {
                return m_boundaryHolder;
            }
            set
            {
                m_boundaryHolder = value;
            }
        }

        internal IObjectHolder ExpandedBoundaryHolder
        {
            get
            {
                return m_expandedBoundaryHolder;
            }
            set
            {
                m_expandedBoundaryHolder = value;
            }
        }

        public double MaximumLeftOffset
        {
            get
            {
                return m_maximumLeftOffset;
            }
            set
            {
                m_maximumLeftOffset = value;
            }
        }

        public double MaximumRightOffset
        {
            get
            {
                return m_maximumRightOffset;
            }
            set
            {
                m_maximumRightOffset = value;
            }
        }

        public double TemplateLowestProfile
        {
            get { return m_templateLowestProfile; }
            set { m_templateLowestProfile= value; }
        }

        public double MaximumTemplateHeight
        {
            get
            {
                return m_templateHeight;
            }
            set
            {
                m_templateHeight = value;
            }
        }

        /// <summary>
        /// Setting this changes which tags the Final enumerators read. AddClippingPerimeters
        /// assigns it from a newly created union rule.
        /// </summary>
        public ComplexPolygon ClippingPolygon
        {
            get
            {
                return m_clippingPolygonHolder.ObjectReference as ComplexPolygon;
            }
            set
            {
                m_clippingPolygonHolder.ObjectReference = value;
            }
        }

        /// <summary>
        /// Target of the by-name mesh rule. AddClippingPerimeters and AddBooleanSurfaces reuse that
        /// rule through this entity's GeometricRule.
        /// </summary>
        public MeshSurfaceEntity BooleanSurfaceEntity
        {
            get
            {
                return m_booleanSurfaceEntityHolder.ObjectReference as MeshSurfaceEntity;
            }
            set
            {
                m_booleanSurfaceEntityHolder.ObjectReference = value;
            }
        }

        internal IObjectHolder ClippingPolygonHolder
        {
            get
            {
                return m_clippingPolygonHolder;
            }
            set
            {
                m_clippingPolygonHolder = value;
            }
        }

        internal IObjectHolder BooleanSurfaceEntityHolder
        {
            get
            {
                return m_booleanSurfaceEntityHolder;
            }
            set
            {
                m_booleanSurfaceEntityHolder = value;
            }
        }

        /// <summary>
        /// The length of the corridoor
        /// </summary>
        public double Length
        {
            // Difference between the end and start distances along the range geometry. For
            // example, 120 and 870 give 750.
            get
            {
                double firstDistance = this.StartDistance;
                double secondDistance = this.EndDistance;
                return secondDistance - firstDistance;
            }
        }

        /// <summary>
        /// Picks the template drop with the smallest StartStation and maps its partial horizontal's
        /// start point onto the range geometry. If that point coincides in plan with the range
        /// start, the range start's distance is returned; otherwise the point is projected
        /// perpendicularly. With no drops, the range start is returned.
        /// </summary>
        public double StartDistance
        {
            get
            {
                double currentLenght = 0.0;
                int idx = -1;
                int i = 0;
                bool bFirst = true;
                // Example: stations 50, 20, 20 select index 1, because only a strictly smaller
                // station replaces the current minimum, so the first drop wins a tie.
                foreach (CorridorDrop drop in this.BaseRule.TemplateDropList)
                {
                    if (bFirst)
                    {
                        currentLenght = drop.StartStation;
                        idx = 0;
                        bFirst = false;
                    }
                    else
                    {
                        if (drop.StartStation < currentLenght)
                        {
                            idx = i;
                            currentLenght = drop.StartStation;
                        }
                    }

                    i++;
                }
                if (idx >= 0)
                {
                    DPoint3d pt = (this.BaseRule.TemplateDropList[idx] as CorridorDrop).PartialHorizontal.PlanGeometry.StartPoint.Coordinates;
                    DPoint3d pt2 = this.BaseRule.RangeGeometry.StartPoint.Coordinates;
                    // Equals(double, 0.0) is an exact comparison. Only a plan distance of exactly
                    // zero takes the range start; any other offset is projected onto the range
                    // geometry.
                    if (Equals(BCMath.Distance2d(pt.X, pt.Y, pt2.X, pt2.Y), 0.0)) // on the horizontal
                    {
                        return this.BaseRule.RangeGeometry.StartPoint.DistanceAlong;
                    }
                    else
                    {
                        return this.BaseRule.RangeGeometry.ProjectPointOnPerpendicular(pt).DistanceAlong;
                    }
                }
                return this.BaseRule.RangeGeometry.StartPoint.DistanceAlong;
            }
        }

        /// <summary>
        /// Mirror of StartDistance, using the largest StopStation and the end points of the drop
        /// and the range geometry.
        /// </summary>
        public double EndDistance
        {
            get
            {
                double currentLenght = 0.0;
                int idx = -1;
                int i = 0;
                bool bFirst = true;
                foreach (CorridorDrop drop in this.BaseRule.TemplateDropList)
                {
                    if (bFirst)
                    {
                        currentLenght = drop.StopStation;
                        idx = 0;
                        bFirst = false;
                    }
                    else
                    {
                        // Example: stop stations 300, 500, 500 select index 1, since only a
                        // strictly larger station replaces the current maximum.
                        if (drop.StopStation > currentLenght)
                        {
                            idx = i;
                            currentLenght = drop.StopStation;
                        }
                    }

                    i++;
                }
                if (idx >= 0)
                {
                    DPoint3d pt = (this.BaseRule.TemplateDropList[idx] as CorridorDrop).PartialHorizontal.PlanGeometry.EndPoint.Coordinates;
                    DPoint3d pt2 = this.BaseRule.RangeGeometry.EndPoint.Coordinates;
                    if (Equals(BCMath.Distance2d(pt.X, pt.Y, pt2.X, pt2.Y), 0.0))// on the horizontal
                    {
                        return this.BaseRule.RangeGeometry.EndPoint.DistanceAlong;
                    }
                    else
                    {
                        return this.BaseRule.RangeGeometry.ProjectPointOnPerpendicular(pt).DistanceAlong;
                    }
                }

                return this.BaseRule.RangeGeometry.EndPoint.DistanceAlong;
            }
        }


        /// <summary>
        /// Returns the last hidden inside reference's featurized entity as MeshSurfaceEntity.
        /// InsideTunnelMesh, by contrast, returns the first reference's geometric entity.
        /// </summary>
        public MeshSurfaceEntity InsideMesh
        {
            get
            {
                MeshSurfaceEntity insideMesh = null;
                foreach (GeometricEntityReference geomRef in GetGeometricEntityReferences(HiddenSurfaceEntityInsideTag))
                {
                    insideMesh = geomRef.ReferencedFeaturizedEntity as MeshSurfaceEntity;
                }
                return insideMesh;
            }
        }

        /// <summary>
        /// Returns the last hidden outside reference as MeshSurfaceEntity, or null when there is
        /// none.
        /// </summary>
        public MeshSurfaceEntity OutsideMesh
        {
            get
            {
                MeshSurfaceEntity outsideMesh = null;
                foreach (GeometricEntityReference geomRef in GetGeometricEntityReferences(HiddenSurfaceEntityOutsideTag))
                {
                    outsideMesh = geomRef.ReferencedGeometricEntity as MeshSurfaceEntity;
                }
                return outsideMesh;
            }
        }

        /// <summary>
        /// Writes a mesh as text: face size, point count, one X Y Z line per point, index count,
        /// then the indices. When NumberPerFace is 1, a line ends after each zero index. Otherwise
        /// a line ends after every NumberPerFace indices, so 3 gives one triangle per line.
        /// </summary>
        private void WriteToFile(Bentley.GeometryNET.PolyfaceHeader mesh, string cOutputFileName)
        {
            FileStream fs = new FileStream(cOutputFileName, FileMode.Create);
            StreamWriter outs = new StreamWriter(fs);

            DPoint3dCollection pointCollection = (DPoint3dCollection)mesh.Point;
            Int32Collection pointIndexCollection = (Int32Collection)mesh.PointIndex;

            uint nodesPerFace = mesh.NumberPerFace;
            int NumberPoints = pointCollection.Count;
            int NumberPointIndexes = pointIndexCollection.Count;

            outs.WriteLine("{0}", nodesPerFace);
            outs.WriteLine("{0}", NumberPoints);

            for (int i = 0; i < NumberPoints; i++)
            {
                outs.WriteLine("{0}  {1}  {2}", pointCollection[i].X, pointCollection[i].Y, pointCollection[i].Z);
            }
            outs.WriteLine("{0}", NumberPointIndexes);

            int count = 0;
            for (int i = 0; i < NumberPointIndexes; i++)
            {
                outs.Write("{0}  ", pointIndexCollection[i]);
                count++;
                if (nodesPerFace == 1)
                {
                    if (pointIndexCollection[i] == 0)
                    {
                        outs.WriteLine();
                    }
                }
                else if (count == nodesPerFace)
                {
                    count = 0;
                    outs.WriteLine();
                }
            }

            outs.Flush();

            fs.Close();
        }
        #endregion

        /// <summary>
        /// Collects the corridor, every entity it references, and the targets of plan and profile
        /// rules attached to those entities. It also adds the base rule's objects, both boundaries
        /// and the embedded rules. The copy therefore includes the derived geometry created by
        /// AssignLinearEntity3dAsPlanAndProfileGeometry.
        /// </summary>
        protected override List<object> VirtualGetObjectsToCopy()
        {
            List<object> objects = new List<object>();
            GeometricComponent.AddToResultList(objects, this);

            foreach (GeometricEntity geomEntity in this.GetAllGeometricEntities())
            {
                AddElementToResultList(geomEntity, objects);

                // Need to copy these as the PlanGeometry has these referenced
                foreach (LinElemByLinEnt3dRule rule in geomEntity.GetRuleReferences<LinElemByLinEnt3dRule>())
                {
                    AddElementToResultList(rule.TargetLinearEntity, objects);
                }
                foreach (ProfileByLinearEntity3dRule rule in geomEntity.GetRuleReferences<ProfileByLinearEntity3dRule>())
                {
                    AddElementToResultList(rule.TargetLinearEntity, objects);
                }
            }

            foreach (object geomComponent in this.BaseRule.GetObjectsToCopy())
            {
                GeometricComponent.AddToResultList(objects, geomComponent);
            }

            GeometricComponent.AddToResultList(objects, this.ExteriorBoundary3d);
            GeometricComponent.AddToResultList(objects, this.ExpandedExteriorBoundary3d);
            foreach (EnhancedRule rule in this.EmbeddedRules)
            {
                GeometricComponent.AddToResultList(objects, rule);
            }
            return objects;
        }

        /// <summary>
        /// Top means top, top clipped or hidden top. Boolean tags are not counted.
        /// </summary>
        public static bool SurfaceEntityIsTopMesh(SurfaceEntity surfaceEntity)
        {
            if (surfaceEntity != null && surfaceEntity.GeometricComponentRelationEmbedding != null)
            {
                if (surfaceEntity.GeometricComponentRelationEmbedding.Type == SurfaceEntityTopTag ||
                    surfaceEntity.GeometricComponentRelationEmbedding.Type == SurfaceEntityTopClippedTag ||
                    surfaceEntity.GeometricComponentRelationEmbedding.Type == HiddenSurfaceEntityTopTag)
                {
                    return true;
                }
            }
            return false;
        }

        /// <summary>
        /// Bottom means bottom or bottom clipped. Boolean tags are not counted.
        /// </summary>
        public static bool SurfaceEntityIsBottomMesh(SurfaceEntity surfaceEntity)
        {
            if (surfaceEntity != null)
            {
                if (surfaceEntity.GeometricComponentRelationEmbedding != null)
                {
                    if (surfaceEntity.GeometricComponentRelationEmbedding.Type == SurfaceEntityBottomTag ||
                        surfaceEntity.GeometricComponentRelationEmbedding.Type == SurfaceEntityBottomClippedTag)
                    {
                        return true;
                    }
                }
            }
            return false;
        }

        /// <summary>
        /// TopAndBottom features count as top here and as bottom in LinearEntity3dIsBottomFeature.
        /// </summary>
        public static bool LinearEntity3dIsTopFeature(LinearEntity3d linearEntity3d)
        {
            if (linearEntity3d != null && linearEntity3d.GeometricComponentRelationEmbedding != null)
            {
                if (linearEntity3d.GeometricComponentRelationEmbedding.Type == LinearEntity3dTopTag ||
                    linearEntity3d.GeometricComponentRelationEmbedding.Type == LinearEntity3dTopClippedTag ||
                    linearEntity3d.GeometricComponentRelationEmbedding.Type == LinearEntity3dTopBottomTag ||
                    linearEntity3d.GeometricComponentRelationEmbedding.Type == LinearEntity3dTopBottomClippedTag)
                {
                    return true;
                }
            }
            return false;
        }

        public static bool LinearEntity3dIsBottomFeature(LinearEntity3d linearEntity3d)
        {
            if (linearEntity3d != null && linearEntity3d.GeometricComponentRelationEmbedding != null)
            {
                if (linearEntity3d.GeometricComponentRelationEmbedding.Type == LinearEntity3dBottomTag ||
                    linearEntity3d.GeometricComponentRelationEmbedding.Type == LinearEntity3dBottomClippedTag ||
                    linearEntity3d.GeometricComponentRelationEmbedding.Type == LinearEntity3dTopBottomTag ||
                    linearEntity3d.GeometricComponentRelationEmbedding.Type == LinearEntity3dTopBottomClippedTag)
                {
                    return true;
                }
            }
            return false;
        }


        #region convenience functions

        /// <summary>
        /// Queues a tag request. Nothing changes until ExecuteTagLin3dEntities runs.
        /// </summary>
        public void AddTagLin3dEntity(LinearEntity3d linEntity, string tag)
        {
            m_tagLinEnt3dList.Add(new TagLinEnt3dList(linEntity, tag));
        }

        /// <summary>
        /// When we tag entities as we go, we are potentially modifying currently iterated collections.
        /// So we need to buffer the add, and add it after the iteration is done.
        /// </summary>
        public void ExecuteTagLin3dEntities()
        {
            // Each replay goes through TagLinearEntity3d, which may still defer the embedding if a
            // reference enumeration is open.
            foreach (var item in m_tagLinEnt3dList)
            {
                TagLinearEntity3d(item.LinearEntity3d, item.Tag);
            }
            m_tagLinEnt3dList.Clear();
        }

        /// <summary>
        /// Embeds the entity under one of the ten accepted linear tags (raw and clipped, including
        /// Null). Null entities and other tags, such as the boolean ones, are ignored. While an
        /// enumeration is open, the pair is buffered and embedded once the count drops to zero.
        /// </summary>
        internal void TagLinearEntity3d(LinearEntity3d linearEntity3d, string tag)
        {
            if (linearEntity3d != null)
            {
                if (tag == LinearEntity3dTag ||
                    tag == LinearEntity3dTopTag || tag == LinearEntity3dBottomTag || tag == LinearEntity3dTopBottomTag || tag == LinearEntity3dNullTag ||
                    tag == LinearEntity3dClippedTag ||
                    tag == LinearEntity3dTopClippedTag || tag == LinearEntity3dBottomClippedTag || tag == LinearEntity3dTopBottomClippedTag ||
                    tag == LinearEntity3dNullClippedTag)
                {
                    if (m_getGeometricEntityReferenceCount > 0)
                    {
                        // We are interating contained references right now, so adding now would modify
                        // the iterated collection. So we need to add in a delayed fashion.

                        if (m_taggedGeometricEntitiesBuffer == null)
                        {
                            m_taggedGeometricEntitiesBuffer = new List<KeyValuePair<GeometricEntity, string>>();
                        }
                        m_taggedGeometricEntitiesBuffer.Add(new KeyValuePair<GeometricEntity, string>(linearEntity3d, tag));
                    }
                    else
                    {
                        AddEmbeddedElement(linearEntity3d, tag);
                    }
                }
            }
        }

        /// <summary>
        /// Queues a surface tag request. Nothing changes until ExecuteTagSurfaceEntities runs.
        /// </summary>
        public void AddTagSurfaceEntity(SurfaceEntity surrfaceEntity, string tag)
        {
            m_tagSurfaceList.Add(new TagSurfaceList(surrfaceEntity, tag));
        }

        public void ExecuteTagSurfaceEntities()
        {
            foreach (var item in m_tagSurfaceList)
            {
                TagSurfaceEntity(item.SurfaceEntity, item.Tag);
            }
            m_tagSurfaceList.Clear();
        }

        /// <summary>
        /// Surface counterpart of TagLinearEntity3d. Its accepted tags are exactly those of
        /// IsValidSurfaceEntityTag, and it defers in the same way while an enumeration is open.
        /// </summary>
        public void TagSurfaceEntity(SurfaceEntity surfaceEntity, string tag)
        {
            if (surfaceEntity != null)
            {
                if (tag == SurfaceEntityTag ||
                    tag == SurfaceEntityTopTag ||
                    tag == HiddenSurfaceEntityTopTag ||
                    tag == SurfaceEntityBottomTag ||
                    tag == SurfaceEntityClippedTag ||
                    tag == SurfaceEntityTopClippedTag ||
                    tag == SurfaceEntityBottomClippedTag ||
                    tag == HiddenSurfaceEntityInsideTag ||
                    tag == HiddenSurfaceEntityOutsideTag ||
                    tag == SurfaceEntityBooleanTag ||
                    tag == SurfaceEntityTopBooleanTag ||
                    tag == SurfaceEntityBottomBooleanTag
                    )
                {
                    if (m_getGeometricEntityReferenceCount > 0)
                    {
                        // We are interating contained references right now, so adding now would modify
                        // the iterated collection. So we need to add in a delayed fashion.

                        if (m_taggedGeometricEntitiesBuffer == null)
                        {
                            m_taggedGeometricEntitiesBuffer = new List<KeyValuePair<GeometricEntity, string>>();
                        }
                        m_taggedGeometricEntitiesBuffer.Add(new KeyValuePair<GeometricEntity, string>(surfaceEntity, tag));
                    }
                    else
                    {
                        AddEmbeddedElement(surfaceEntity, tag);
                    }
                }
            }
        }

        /// <summary>
        /// Embeds the buffered pairs in request order, then discards the buffer.
        /// </summary>
        private void FlushTaggedGeometricEntitiesBuffer()
        {
            if (m_taggedGeometricEntitiesBuffer != null)
            {
                foreach (KeyValuePair<GeometricEntity, string> kvp in m_taggedGeometricEntitiesBuffer)
                {
                    AddEmbeddedElement(kvp.Key, kvp.Value);
                }
            }
            m_taggedGeometricEntitiesBuffer = null;
        }

        /// <summary>
        /// Counts open enumerations around the base call. The count rises when enumeration starts
        /// and falls in finally when it completes or the enumerator is disposed, as foreach does
        /// after a break or an exception. The enumeration that brings the count back to zero
        /// flushes the deferred tags.
        /// </summary>
        protected new IEnumerable<GeometricEntityReference> GetGeometricEntityReferences(string linkType)
        {
            m_getGeometricEntityReferenceCount++;
            try
            {
                foreach (GeometricEntityReference linkObject in base.GetGeometricEntityReferences(linkType))
                {
                    yield return linkObject;
                }
            }
            finally
            {
                m_getGeometricEntityReferenceCount--;

                if (m_getGeometricEntityReferenceCount == 0)
                {
                    this.FlushTaggedGeometricEntitiesBuffer();
                }
            }
        }

        /// <summary>
        /// Same counting as the tag-specific overload, applied to references of every link type.
        /// GetAllGeometricEntities uses it.
        /// </summary>
        protected new IEnumerable<GeometricEntityReference> GetGeometricEntityReferences()
        {
            m_getGeometricEntityReferenceCount++;
            try
            {
                foreach (GeometricEntityReference linkObject in base.GetGeometricEntityReferences())
                {
                    yield return linkObject;
                }
            }
            finally
            {
                m_getGeometricEntityReferenceCount--;

                if (m_getGeometricEntityReferenceCount == 0)
                {
                    this.FlushTaggedGeometricEntitiesBuffer();
                }
            }
        }

        /// <summary>
        /// Each of these helpers returns the clipped tag whenever ClippingPolygon is set, whether
        /// or not clipped components exist yet. The Final enumerators then yield only what has been
        /// tagged as clipped.
        /// </summary>
        private string GetEffectiveLinearEntitiesTag()
        {
            if (this.ClippingPolygon != null)
            {
                return LinearEntity3dClippedTag;
            }
            return LinearEntity3dTag;
        }

        private string GetEffectiveTopLinearEntitiesTag()
        {
            if (this.ClippingPolygon != null)
            {
                return LinearEntity3dTopClippedTag;
            }
            return LinearEntity3dTopTag;
        }

        private string GetEffectiveBottomLinearEntitiesTag()
        {
            if (this.ClippingPolygon != null)
            {
                return LinearEntity3dBottomClippedTag;
            }
            return LinearEntity3dBottomTag;
        }

        private string GetEffectiveTopBottomLinearEntitiesTag()
        {
            if (this.ClippingPolygon != null)
            {
                return LinearEntity3dTopBottomClippedTag;
            }
            return LinearEntity3dTopBottomTag;
        }

        private string GetEffectiveNullLinearEntitiesTag()
        {
            if (this.ClippingPolygon != null)
            {
                return LinearEntity3dNullClippedTag;
            }
            return LinearEntity3dNullTag;
        }

        private string GetEffectiveSurfaceEntitiesTag()
        {
            if (this.ClippingPolygon != null)
            {
                return SurfaceEntityClippedTag;
            }
            return SurfaceEntityTag;
        }

        private string GetEffectiveSurfaceEntitiesTopTag()
        {
            if (this.ClippingPolygon != null)
            {
                return SurfaceEntityTopClippedTag;
            }
            return SurfaceEntityTopTag;
        }

        /// <summary>
        /// Hidden top has no clipped variant, so the same tag is used whether or not the corridor
        /// is clipped.
        /// </summary>
        private string GetEffectiveHiddenSurfaceEntitiesTopTag()
        {
            return HiddenSurfaceEntityTopTag;
        }

        private string GetEffectiveSurfaceEntitiesBottomTag()
        {
            if (this.ClippingPolygon != null)
            {
                return SurfaceEntityBottomClippedTag;
            }
            return SurfaceEntityBottomTag;
        }

        /// <summary>
        /// Returns an enumeration of the "final" linear enttiies of the corridor, the surfaceEntities
        /// that are clipped (if present).
        /// </summary>
        /// <returns></returns>
        public IEnumerable<SurfaceEntity> GetFinalSurfaceEntities()
        {
            // Order is general, top, hidden top, then bottom. Hidden inside and outside meshes are
            // not part of the final set.
            string tag = GetEffectiveSurfaceEntitiesTag();
            foreach (GeometricEntityReference linkObject in GetGeometricEntityReferences(tag))
            {
                SurfaceEntity geomEntity = linkObject.ReferencedGeometricEntity as SurfaceEntity;
                if (geomEntity != null)
                {
                    yield return geomEntity;
                }
            }

            tag = GetEffectiveSurfaceEntitiesTopTag();
            foreach (GeometricEntityReference linkObject in GetGeometricEntityReferences(tag))
            {
                SurfaceEntity geomEntity = linkObject.ReferencedGeometricEntity as SurfaceEntity;
                if (geomEntity != null)
                {
                    yield return geomEntity;
                }
            }

            tag = GetEffectiveHiddenSurfaceEntitiesTopTag();
            foreach (GeometricEntityReference linkObject in GetGeometricEntityReferences(tag))
            {
                SurfaceEntity geomEntity = linkObject.ReferencedGeometricEntity as SurfaceEntity;
                if (geomEntity != null)
                {
                    yield return geomEntity;
                }
            }

            tag = GetEffectiveSurfaceEntitiesBottomTag();
            foreach (GeometricEntityReference linkObject in GetGeometricEntityReferences(tag))
            {
                SurfaceEntity geomEntity = linkObject.ReferencedGeometricEntity as SurfaceEntity;
                if (geomEntity != null)
                {
                    yield return geomEntity;
                }
            }
        }

        /// <summary>
        /// Reads the raw tags only, regardless of clipping, including hidden inside and outside
        /// meshes. StartEvaluation and the export filter read from here.
        /// </summary>
        internal IEnumerable<SurfaceEntity> GetRawSurfaceEntities()
        {
            foreach (GeometricEntityReference linkObject in GetGeometricEntityReferences(SurfaceEntityTag))
            {
                SurfaceEntity geomEntity = linkObject.ReferencedGeometricEntity as SurfaceEntity;
                if (geomEntity != null)
                {
                    yield return geomEntity;
                }
            }

            foreach (GeometricEntityReference linkObject in GetGeometricEntityReferences(SurfaceEntityTopTag))
            {
                SurfaceEntity geomEntity = linkObject.ReferencedGeometricEntity as SurfaceEntity;
                if (geomEntity != null)
                {
                    yield return geomEntity;
                }
            }

            foreach (GeometricEntityReference linkObject in GetGeometricEntityReferences(HiddenSurfaceEntityTopTag))
            {
                SurfaceEntity geomEntity = linkObject.ReferencedGeometricEntity as SurfaceEntity;
                if (geomEntity != null)
                {
                    yield return geomEntity;
                }
            }

            foreach (GeometricEntityReference linkObject in GetGeometricEntityReferences(SurfaceEntityBottomTag))
            {
                SurfaceEntity geomEntity = linkObject.ReferencedGeometricEntity as SurfaceEntity;
                if (geomEntity != null)
                {
                    yield return geomEntity;
                }
            }

            foreach (GeometricEntityReference linkObject in GetGeometricEntityReferences(HiddenSurfaceEntityInsideTag))
            {
                SurfaceEntity geomEntity = linkObject.ReferencedGeometricEntity as SurfaceEntity;
                if (geomEntity != null)
                {
                    yield return geomEntity;
                }
            }

            foreach (GeometricEntityReference linkObject in GetGeometricEntityReferences(HiddenSurfaceEntityOutsideTag))
            {
                SurfaceEntity geomEntity = linkObject.ReferencedGeometricEntity as SurfaceEntity;
                if (geomEntity != null)
                {
                    yield return geomEntity;
                }
            }
        }

        /// <summary>
        /// Final linear order is general, top, bottom, then top-bottom. Null-tagged entities are
        /// excluded.
        /// </summary>
        public IEnumerable<LinearEntity3d> GetFinalLinearEntities()
        {
            string tag = GetEffectiveLinearEntitiesTag();
            foreach (GeometricEntityReference linkObject in GetGeometricEntityReferences(tag))
            {
                LinearEntity3d geomEntity = linkObject.ReferencedGeometricEntity as LinearEntity3d;
                if (geomEntity != null)
                {
                    yield return geomEntity;
                }
            }

            tag = GetEffectiveTopLinearEntitiesTag();
            foreach (GeometricEntityReference linkObject in GetGeometricEntityReferences(tag))
            {
                LinearEntity3d geomEntity = linkObject.ReferencedGeometricEntity as LinearEntity3d;
                if (geomEntity != null)
                {
                    yield return geomEntity;
                }
            }

            tag = GetEffectiveBottomLinearEntitiesTag();
            foreach (GeometricEntityReference linkObject in GetGeometricEntityReferences(tag))
            {
                LinearEntity3d geomEntity = linkObject.ReferencedGeometricEntity as LinearEntity3d;
                if (geomEntity != null)
                {
                    yield return geomEntity;
                }
            }

            tag = GetEffectiveTopBottomLinearEntitiesTag();
            foreach (GeometricEntityReference linkObject in GetGeometricEntityReferences(tag))
            {
                LinearEntity3d geomEntity = linkObject.ReferencedGeometricEntity as LinearEntity3d;
                if (geomEntity != null)
                {
                    yield return geomEntity;
                }
            }
        }

        /// <summary>
        /// Reads only the top tag, unlike GetFinalTopLinearEntities, which also adds top-bottom
        /// features.
        /// </summary>
        public IEnumerable<LinearEntity3d> GetFinalOnlyTopLinearEntities()
        {
            string tag = GetEffectiveTopLinearEntitiesTag();
            foreach (GeometricEntityReference linkObject in GetGeometricEntityReferences(tag))
            {
                LinearEntity3d geomEntity = linkObject.ReferencedGeometricEntity as LinearEntity3d;
                if (geomEntity != null)
                {
                    yield return geomEntity;
                }
            }
        }

        public IEnumerable<LinearEntity3d> GetFinalTopLinearEntities()
        {
            string tag = GetEffectiveTopLinearEntitiesTag();
            foreach (GeometricEntityReference linkObject in GetGeometricEntityReferences(tag))
            {
                LinearEntity3d geomEntity = linkObject.ReferencedGeometricEntity as LinearEntity3d;
                if (geomEntity != null)
                {
                    yield return geomEntity;
                }
            }

            tag = GetEffectiveTopBottomLinearEntitiesTag();
            foreach (GeometricEntityReference linkObject in GetGeometricEntityReferences(tag))
            {
                LinearEntity3d geomEntity = linkObject.ReferencedGeometricEntity as LinearEntity3d;
                if (geomEntity != null)
                {
                    yield return geomEntity;
                }
            }
        }

        public IEnumerable<LinearEntity3d> GetFinalBottomLinearEntities()
        {
            string tag = GetEffectiveBottomLinearEntitiesTag();
            foreach (GeometricEntityReference linkObject in GetGeometricEntityReferences(tag))
            {
                LinearEntity3d geomEntity = linkObject.ReferencedGeometricEntity as LinearEntity3d;
                if (geomEntity != null)
                {
                    yield return geomEntity;
                }
            }

            tag = GetEffectiveTopBottomLinearEntitiesTag();
            foreach (GeometricEntityReference linkObject in GetGeometricEntityReferences(tag))
            {
                LinearEntity3d geomEntity = linkObject.ReferencedGeometricEntity as LinearEntity3d;
                if (geomEntity != null)
                {
                    yield return geomEntity;
                }
            }
        }

        /// <summary>
        /// Includes Null-tagged entities. StartEvaluation builds its linear buckets from this set.
        /// </summary>
        internal IEnumerable<LinearEntity3d> GetRawLinearEntities()
        {
            foreach (GeometricEntityReference linkObject in GetGeometricEntityReferences(LinearEntity3dTag))
            {
                LinearEntity3d geomEntity = linkObject.ReferencedGeometricEntity as LinearEntity3d;
                if (geomEntity != null)
                {
                    yield return geomEntity;
                }
            }

            foreach (GeometricEntityReference linkObject in GetGeometricEntityReferences(LinearEntity3dTopTag))
            {
                LinearEntity3d geomEntity = linkObject.ReferencedGeometricEntity as LinearEntity3d;
                if (geomEntity != null)
                {
                    yield return geomEntity;
                }
            }

            foreach (GeometricEntityReference linkObject in GetGeometricEntityReferences(LinearEntity3dBottomTag))
            {
                LinearEntity3d geomEntity = linkObject.ReferencedGeometricEntity as LinearEntity3d;
                if (geomEntity != null)
                {
                    yield return geomEntity;
                }
            }

            foreach (GeometricEntityReference linkObject in GetGeometricEntityReferences(LinearEntity3dTopBottomTag))
            {
                LinearEntity3d geomEntity = linkObject.ReferencedGeometricEntity as LinearEntity3d;
                if (geomEntity != null)
                {
                    yield return geomEntity;
                }
            }

            foreach (GeometricEntityReference linkObject in GetGeometricEntityReferences(LinearEntity3dNullTag))
            {
                LinearEntity3d geomEntity = linkObject.ReferencedGeometricEntity as LinearEntity3d;
                if (geomEntity != null)
                {
                    yield return geomEntity;
                }
            }
        }

        /// <summary>
        /// Keeps only Normal-class raw entities, then adds the active 3D entity of each plan
        /// element referenced under LinearEntity2dTag, whatever that entity's class.
        /// </summary>
        internal IEnumerable<LinearEntity3d> GetEffectiveRawLinearEntities()
        {
            foreach (GeometricEntityReference linkObject in GetGeometricEntityReferences(LinearEntity3dTag))
            {
                LinearEntity3d geomEntity = linkObject.ReferencedGeometricEntity as LinearEntity3d;
                if (geomEntity != null && geomEntity.GeometryClass == GeometryClass.Normal)
                {
                    yield return geomEntity;
                }
            }

            foreach (GeometricEntityReference linkObject in GetGeometricEntityReferences(LinearEntity3dTopTag))
            {
                LinearEntity3d geomEntity = linkObject.ReferencedGeometricEntity as LinearEntity3d;
                if (geomEntity != null && geomEntity.GeometryClass == GeometryClass.Normal)
                {
                    yield return geomEntity;
                }
            }

            foreach (GeometricEntityReference linkObject in GetGeometricEntityReferences(LinearEntity3dBottomTag))
            {
                LinearEntity3d geomEntity = linkObject.ReferencedGeometricEntity as LinearEntity3d;
                if (geomEntity != null && geomEntity.GeometryClass == GeometryClass.Normal)
                {
                    yield return geomEntity;
                }
            }

            foreach (GeometricEntityReference linkObject in GetGeometricEntityReferences(LinearEntity3dTopBottomTag))
            {
                LinearEntity3d geomEntity = linkObject.ReferencedGeometricEntity as LinearEntity3d;
                if (geomEntity != null && geomEntity.GeometryClass == GeometryClass.Normal)
                {
                    yield return geomEntity;
                }
            }

            foreach (GeometricEntityReference linkObject in GetGeometricEntityReferences(LinearEntity3dNullTag))
            {
                LinearEntity3d geomEntity = linkObject.ReferencedGeometricEntity as LinearEntity3d;
                if (geomEntity != null && geomEntity.GeometryClass == GeometryClass.Normal)
                {
                    yield return geomEntity;
                }
            }

            foreach (GeometricEntityReference linkObject in GetGeometricEntityReferences(LinearEntity2dTag))
            {
                LinearEntity3d geomEntity = (linkObject.ReferencedGeometricEntity as LinearEntity2dInPlan).ActiveLinearEntity3d;
                if (geomEntity != null)
                {
                    yield return geomEntity;
                }
            }
        }

        /// <summary>
        /// Every referenced entity under any link type, read through the counting overload.
        /// </summary>
        private IEnumerable<GeometricEntity> GetAllGeometricEntities()
        {
            foreach (GeometricEntityReference geomEntityReference in this.GetGeometricEntityReferences())
            {
                yield return geomEntityReference.ReferencedGeometricEntity;
            }
        }

        #endregion

        #region Touch

        internal int TouchCount
        {
            get { return m_touchCount; }
            set { m_touchCount = value; }
        }

        internal string XmlFragment
        {
            get { return m_xmlFragment; }
            set { m_xmlFragment = value; }
        }

        /// <summary>
        /// Only increments; within this class, the count is otherwise read or assigned through
        /// TouchCount.
        /// </summary>
        internal void Touch()
        {
            m_touchCount++;
        }

        internal IList DTMPropertiesLink
        {
            get
            {
                return m_dtmPropertiesLink;
            }
            set { m_dtmPropertiesLink = value; }
        }

        /// <summary>
        /// was the boundary set?
        /// </summary>
        public bool BoundarySet
        {
            get
            {
                return m_bBoundarySet;
            }
            set
            {
                m_bBoundarySet = value;
            }
        }
        #endregion

        #region new methods for ECD

        /// <summary>
        /// Tolerance for comparing new and stored linear geometry in the linear bucket's Commit.
        /// </summary>
        private static readonly double LINEAR_EQUALS_TOL = 1e-9;

        #endregion

        #region new methods for Corridor Clipping

        /// <summary>
        /// Ensures the clipping chain exists. Perimeters are unioned into the clipping polygon (a
        /// new union rule, or added to the existing one). Meshes are gathered into the boolean mesh
        /// (a new by-name rule, or added to it). Finally a ClipCorridorByComplexPolygonRule is
        /// reused or created and returned. With null or empty lists only that last step runs, as in
        /// ForceClip.
        /// </summary>
        public ClipCorridorByComplexPolygonRule AddClippingPerimeters(IObjectTracker objectSpace, List<LinearEntity> perimeterEntities,
            List<MeshSurfaceEntity> meshSurfaceEntities, List<string> surfaceName = null, List<bool> isReverseList = null)
        {

            ComplexPolygon clippingPolygon = this.ClippingPolygon;
            GeometricModel g3dModel = this.GeometricSpace.GeometricModel;
            if (perimeterEntities != null && perimeterEntities.Count > 0)
            {
                ComplexPolygonByPolygonUnionRule unionRule = null;
                if (clippingPolygon != null)
                {
                    unionRule = clippingPolygon.GeometricRule as ComplexPolygonByPolygonUnionRule;
                }
                // A polygon not produced by a union rule also leads to a new union rule, whose
                // target replaces ClippingPolygon. The corridor is persisted to record the change.
                if (unionRule == null)
                {
                    unionRule = new ComplexPolygonByPolygonUnionRule(g3dModel.CivilModel, g3dModel.PlanSpace, perimeterEntities);
                    objectSpace.PersistChanges(unionRule);
                    clippingPolygon = unionRule.TargetComplexPolygon;
                    this.ClippingPolygon = clippingPolygon;
                    objectSpace.PersistChanges(this);
                }
                else
                {
                    for (int i = 0; i < perimeterEntities.Count; i++)
                    {
                        unionRule.AddPolygonEntity(perimeterEntities[i]);
                    }
                    objectSpace.PersistChanges(unionRule);
                }
            }

            MeshSurfaceEntity meshSurfaceEntity = this.BooleanSurfaceEntity;
            if (meshSurfaceEntities != null && meshSurfaceEntities.Count > 0)
            {
                MeshSurfaceByNameEntityRule meshSurfaceByNameRule = null;
                if (meshSurfaceEntity != null)
                {
                    meshSurfaceByNameRule = meshSurfaceEntity.GeometricRule as MeshSurfaceByNameEntityRule;
                }
                // Same pattern for the boolean mesh. An existing MeshSurfaceByNameEntityRule is
                // extended; otherwise a new one is built from all three lists and its target
                // stored as BooleanSurfaceEntity.
                if (meshSurfaceByNameRule == null)
                {
                    meshSurfaceByNameRule = new MeshSurfaceByNameEntityRule(g3dModel.CivilModel, g3dModel.ThreeDSpace, meshSurfaceEntities, surfaceName, isReverseList);
                    objectSpace.PersistChanges(meshSurfaceByNameRule);
                    meshSurfaceEntity = meshSurfaceByNameRule.TargetMeshSurface;
                    this.BooleanSurfaceEntity = meshSurfaceEntity;
                    objectSpace.PersistChanges(this);
                }
                else
                {
                    // surfaceName and isReverseList run parallel to meshSurfaceEntities. When
                    // given, each is read at index i for every mesh, so each needs at least as
                    // many items.
                    for (int i = 0; i < meshSurfaceEntities.Count; i++)
                    {
                        meshSurfaceByNameRule.AddReferenceEntity(meshSurfaceEntities[i], surfaceName != null ? surfaceName[i] : string.Empty, isReverseList != null ? isReverseList[i] : false);
                    }

                    this.BooleanSurfaceEntity = meshSurfaceByNameRule.TargetMeshSurface;
                    objectSpace.PersistChanges(meshSurfaceByNameRule);
                }
            }

            ClipCorridorByComplexPolygonRule rule = null;

            // Only the first existing clip rule is used. It receives the polygon or the boolean
            // mesh only where its reference is still empty, so an existing reference is never
            // replaced.
            foreach (ClipCorridorByComplexPolygonRule item in this.GetRuleReferences<ClipCorridorByComplexPolygonRule>())
            {
                rule = item;
                if (rule.ComplexPolygonReference == null && this.ClippingPolygon != null)
                {
                    rule.AddReferenceEntity(this.ClippingPolygon);
                }

                if (rule.MeshSurfaceEntityReference == null && this.BooleanSurfaceEntity != null)
                {
                    rule.AddReferenceEntity(this.BooleanSurfaceEntity);
                }
                break;
            }

            // A new rule takes the local polygon and mesh. Either may be null when no perimeters
            // or meshes were ever supplied.
            if (rule == null)
            {
                rule = new ClipCorridorByComplexPolygonRule(g3dModel.CivilModel, this, clippingPolygon, meshSurfaceEntity, objectSpace);
                objectSpace.PersistChanges(rule);
            }

            return rule;
        }

        /// <summary>
        /// Sets ForceEvaluate, then asks the base rule to evaluate.
        /// </summary>
        public void ForceProcess(IObjectSpace objectSpace)
        {
            this.ForceEvaluate = true;
            this.BaseRule.ForceEvaluate(objectSpace);
        }

        #endregion

        #region new methods for Template Editor

        /// <summary>
        /// Replaces the mesh's classification list and always reports success.
        /// </summary>
        public bool ChangeTemplateClassifications(MeshSurfaceEntity meshEntity, List<string> classifications)
        {
            MeshSurfaceEntityExension.GetTemplateProperties(meshEntity).Classifications = classifications;
            return true;
        }

        public bool IsEndCondition(MeshSurfaceEntity meshEntity)
        {
            return MeshSurfaceEntityExension.GetTemplateProperties(meshEntity).IsEndCondition;
        }

        /// <summary>
        /// Calls AddClippingPerimeters with no perimeters or meshes, so only the clip rule is found
        /// or created. That rule is then forced to evaluate.
        /// </summary>
        public void ForceClip(IObjectSpace objectSpace)
        {
            ClipCorridorByComplexPolygonRule rule = this.AddClippingPerimeters(objectSpace, null, null);
            if (rule != null)
            {
                rule.ForceEvaluate(objectSpace);
            }
        }

        #endregion

        #region Corridor Surface boolean

        /// <summary>
        /// Adds one entity to the boolean mesh, creating the by-name rule on first use, and makes
        /// sure one BooleanCorridorBySurfaceRule exists. An existing rule is reused as is. A null
        /// entity does nothing.
        /// </summary>
        public void AddBooleanSurfaces(IObjectTracker objectSpace, Entity booleanEntity, bool breverse, string surfaceName)
        {
            if (booleanEntity == null)
            {
                return;
            }
            GeometricModel g3dModel = this.GeometricSpace.GeometricModel;
            MeshSurfaceByNameEntityRule meshSurfaceByNameRule = null;
            if (this.BooleanSurfaceEntity != null)
            {
                meshSurfaceByNameRule = this.BooleanSurfaceEntity.GeometricRule as MeshSurfaceByNameEntityRule;
            }
            if (meshSurfaceByNameRule == null)
            {
                meshSurfaceByNameRule = new MeshSurfaceByNameEntityRule(g3dModel.CivilModel, g3dModel.ThreeDSpace, booleanEntity, surfaceName, breverse);
                objectSpace.PersistChanges(meshSurfaceByNameRule);
                this.BooleanSurfaceEntity = meshSurfaceByNameRule.TargetMeshSurface;
                objectSpace.PersistChanges(this);
            }
            else
            {
                meshSurfaceByNameRule.AddReferenceEntity(booleanEntity, surfaceName, breverse);
                this.BooleanSurfaceEntity = meshSurfaceByNameRule.TargetMeshSurface;
                objectSpace.PersistChanges(meshSurfaceByNameRule);
            }

            BooleanCorridorBySurfaceRule rule = null;
            foreach (BooleanCorridorBySurfaceRule item in this.GetRuleReferences<BooleanCorridorBySurfaceRule>())
            {
                rule = item;
                break;
            }
            if (rule == null)
            {
                rule = new BooleanCorridorBySurfaceRule(g3dModel.CivilModel, this, this.BooleanSurfaceEntity, objectSpace);
                objectSpace.PersistChanges(rule);
            }
        }

        /// <summary>
        /// Tests which surfaces of another corridor can be subtracted from this one, recording the
        /// name and normal orientation of up to three successes. The first pass only considers side
        /// slopes: names containing "slope" but not "cutslope", in any case, that are neither top
        /// nor bottom meshes. Only if none succeeds does a second pass try every named raw surface.
        /// Returns whether any attempt succeeded.
        /// </summary>
        public bool TryBooleanSurfaces(IObjectTracker objectSpace, Entity booleanEntity, List<SlopeInfo> surfaceInfos, LinearEntity2dInPlan linearEntity,
            ref bool isWholeTopMesh)
        {
            if (booleanEntity == null)
            {
                return false;
            }

            bool top = false;
            GeometricSpace geometricspace = null;
            Corridor corridor = booleanEntity as Corridor;

            GeometricModel g3dModel = this.GeometricSpace.GeometricModel;
            foreach (GeometricEntity ent in corridor.GetRawSurfaceEntities())
            {
                SurfaceEntity surfaceEntity = ent as SurfaceEntity;
                // Example: "Fill Slope Left" qualifies. "CutSlope Right" does not, and neither
                // does a top-tagged mesh named "Slope Top".
                if (surfaceEntity != null && !string.IsNullOrEmpty(surfaceEntity.Name) &&
                surfaceEntity.Name.ToLower().Contains("slope") && !surfaceEntity.Name.ToLower().Contains("cutslope")
                && !Corridor.SurfaceEntityIsTopMesh(surfaceEntity) && !Corridor.SurfaceEntityIsBottomMesh(surfaceEntity))
                {
                    if (geometricspace == null)
                    {
                        geometricspace = ent.GeometricSpace;
                    }
                    // A fresh BooleanCorridorBySurfaceRule is built for each candidate to run
                    // TryBooleanSurface. Every candidate uses the geometric space of the first one
                    // found.
                    BooleanCorridorBySurfaceRule rule = new BooleanCorridorBySurfaceRule(g3dModel.CivilModel, this, surfaceEntity, objectSpace);
                    if (rule.TryBooleanSurface(geometricspace, surfaceEntity))
                    {
                        SlopeInfo info = new SlopeInfo();
                        bool reverse = GetSurfaceNormalIsReverse(surfaceEntity as MeshSurfaceEntity, linearEntity);
                        info.surfName = surfaceEntity.Name;
                        info.isReverse = reverse;
                        surfaceInfos.Add(info);
                    }

                    // Checked after each qualifying candidate, so the loop stops once three
                    // results are collected.
                    if (surfaceInfos.Count > 2)
                    {
                        break;
                    }
                }
            }
            if (surfaceInfos.Count == 0)
            {
                foreach (GeometricEntity ent in corridor.GetRawSurfaceEntities())
                {
                    SurfaceEntity surfaceEntity = ent as SurfaceEntity;
                    if (surfaceEntity != null && !string.IsNullOrEmpty(surfaceEntity.Name))
                    {
                        if (geometricspace == null)
                        {
                            geometricspace = ent.GeometricSpace;
                        }
                        BooleanCorridorBySurfaceRule rule = new BooleanCorridorBySurfaceRule(g3dModel.CivilModel, this, surfaceEntity, objectSpace);
                        bool bRet = rule.TryBooleanSurface(geometricspace, surfaceEntity);
                        // top holds the status of the last surface examined in this pass.
                        // isWholeTopMesh below combines it with the result count.
                        top = surfaceEntity.GeometricComponentRelationEmbedding.Type == Corridor.SurfaceEntityTopTag ||
                          surfaceEntity.GeometricComponentRelationEmbedding.Type == Corridor.HiddenSurfaceEntityTopTag;
                        if (bRet)
                        {
                            SlopeInfo info = new SlopeInfo();
                            bool reverse = GetSurfaceNormalIsReverse(surfaceEntity as MeshSurfaceEntity, linearEntity);
                            info.surfName = surfaceEntity.Name;
                            info.isReverse = reverse;
                            surfaceInfos.Add(info);
                        }
                        if (surfaceInfos.Count > 2)
                        {
                            break;
                        }
                    }
                }
            }

            // A whole top mesh is reported only for a single result with top set. The first pass
            // never sets top, so this can only follow the second pass.
            if (surfaceInfos.Count == 1 & top)
            {
                isWholeTopMesh = true;
            }
            else
            {
                isWholeTopMesh = false;
            }

            if (surfaceInfos.Count > 0)
            {
                return true;
            }

            return false;
        }


        /// <summary>
        /// Same two-pass search as TryBooleanSurfaces, but each candidate is tested with this
        /// corridor's TryBooleanSurface, and successful meshes are also appended to
        /// meshSurfaceEntities. The limit of three counts that list, including any items it already
        /// held.
        /// </summary>
        public bool TryClippingSurfaces(IObjectTracker objectSpace, Entity booleanEntity, List<MeshSurfaceEntity> meshSurfaceEntities,
            List<SlopeInfo> surfaceInfos, LinearEntity2dInPlan linearEntity, ref bool isWholeTopMesh)
        {
            if (booleanEntity == null)
            {
                return false;
            }

            bool top = false;
            GeometricSpace geometricspace = null;
            Corridor corridor = booleanEntity as Corridor;
            GeometricModel g3dModel = this.GeometricSpace.GeometricModel;
            foreach (GeometricEntity ent in corridor.GetRawSurfaceEntities())
            {
                SurfaceEntity surfaceEntity = ent as SurfaceEntity;
                if (surfaceEntity != null && !string.IsNullOrEmpty(surfaceEntity.Name) &&
                surfaceEntity.Name.ToLower().Contains("slope") && !surfaceEntity.Name.ToLower().Contains("cutslope")
                && !Corridor.SurfaceEntityIsTopMesh(surfaceEntity) && !Corridor.SurfaceEntityIsBottomMesh(surfaceEntity))
                {
                    if (geometricspace == null)
                    {
                        geometricspace = ent.GeometricSpace;
                    }
                    if (this.TryBooleanSurface(geometricspace, surfaceEntity))
                    {
                        SlopeInfo info = new SlopeInfo();
                        bool reverse = GetSurfaceNormalIsReverse(surfaceEntity as MeshSurfaceEntity, linearEntity);
                        info.surfName = surfaceEntity.Name;
                        info.isReverse = reverse;
                        surfaceInfos.Add(info);
                        meshSurfaceEntities.Add(surfaceEntity as MeshSurfaceEntity);
                    }
                }

                // In this pass the limit is checked after every raw surface, including those the
                // filter skipped.
                if (meshSurfaceEntities.Count > 2)
                {
                    break;
                }
            }
            if (meshSurfaceEntities.Count == 0)
            {
                foreach (GeometricEntity ent in corridor.GetRawSurfaceEntities())
                {
                    SurfaceEntity surfaceEntity = ent as SurfaceEntity;
                    if (surfaceEntity != null && !string.IsNullOrEmpty(surfaceEntity.Name))
                    {
                        if (geometricspace == null)
                        {
                            geometricspace = ent.GeometricSpace;
                        }
                        // Set before the test, following the same last-examined logic as in
                        // TryBooleanSurfaces.
                        top = surfaceEntity.GeometricComponentRelationEmbedding.Type == Corridor.SurfaceEntityTopTag ||
                          surfaceEntity.GeometricComponentRelationEmbedding.Type == Corridor.HiddenSurfaceEntityTopTag;
                        if (this.TryBooleanSurface(geometricspace, surfaceEntity))
                        {
                            SlopeInfo info = new SlopeInfo();
                            bool reverse = GetSurfaceNormalIsReverse(surfaceEntity as MeshSurfaceEntity, linearEntity);
                            info.surfName = surfaceEntity.Name;
                            info.isReverse = reverse;
                            surfaceInfos.Add(info);
                            meshSurfaceEntities.Add(surfaceEntity as MeshSurfaceEntity);
                        }

                        if (meshSurfaceEntities.Count > 2)
                        {
                            break;
                        }
                    }
                }
            }

            if (meshSurfaceEntities.Count == 1 & top)
            {
                isWholeTopMesh = true;
            }
            else
            {
                isWholeTopMesh = false;
            }

            if (meshSurfaceEntities.Count > 0)
            {
                return true;
            }

            return false;
        }

        /// <summary>
        /// Tests subtracting the given surface from this corridor's mesh named exactly "Outer
        /// Mesh", using that mesh's incremental clipper with the Difference method. Returns true
        /// when the clipper yields a boolean surface entity. Returns false when no mesh of that
        /// name produces a result.
        /// </summary>
        public bool TryBooleanSurface(GeometricSpace geometricSpace, Entity surfaceEntity)
        {


            SurfaceEntity surfaceEntityIn = surfaceEntity as SurfaceEntity;
            ClippingStatus status = ClippingStatus.ERROR;
            List<GeometricEntity> clippedEntities = new List<GeometricEntity>();
            if (surfaceEntity != null)
            {
                // The name set holds only the one input surface, so each Boolean call subtracts
                // just that surface.
                SurfaceEntityNameSet surfaceNames = new SurfaceEntityNameSet();
                surfaceNames.Add(surfaceEntityIn.Name, surfaceEntityIn);
                foreach (GeometricEntity geom in GetRawSurfaceEntities())
                {
                    MeshSurfaceEntity meshEntity = geom as MeshSurfaceEntity;
                    if (surfaceEntityIn != null && meshEntity != null && meshEntity.Name.Equals("Outer Mesh"))
                    {
                        IncrementalSurfaceClipper clipper = meshEntity.GetSurfaceClipper();
                        clipper.Boolean(surfaceNames, SurfaceEntityBooleanMethod.Difference);
                        if (clipper.GetBooleanSurfaceEntity() != null)
                        {
                            status = ClippingStatus.SUCCESS;
                            break;
                        }
                    }
                }
            }

            return status == ClippingStatus.SUCCESS;
        }

        /// <summary>
        /// Decides whether a mesh faces away from a reference line. It intersects the mesh with the
        /// line's 3D geometry and finds the mesh vertex nearest the first hit, plus the normal of a
        /// facet containing that vertex. It reports reversed when the plan angle between that
        /// normal and the vertex-to-hit direction has a negative cosine. Returns false when there
        /// is no 3D geometry or no intersection.
        /// </summary>
        private bool GetSurfaceNormalIsReverse(MeshSurfaceEntity surfaceEntity, LinearEntity2dInPlan linearEntity)
        {
            PolyfaceVisitor visitor = PolyfaceVisitor.Attach(surfaceEntity.Surface.Polyface, true);
            ProfiledElement profile = linearEntity?.ActiveLinearEntity3d?.BaseGeometry?.GetAsProfiledElement();
            if (profile == null) return false;

            LinearPointCollection points = surfaceEntity.Surface.IntersectWith3dLine(profile, Helpers.DefaultCurveStroking);
            if (points == null) return false;

            LinearPoint firstPt = null;
            foreach (LinearPoint pt in points)
            {
                firstPt = pt;
                break;
            }
            if (firstPt == null) return false;

            double area;
            DPoint3d facetCentroid;
            DVector3d normal = new DVector3d();
            DPoint3d centroid = new DPoint3d();
            double? nearPt = null;
            visitor.Reset();
            while (visitor.AdvanceToNextFace())
            {
                visitor.NumberEdgesThisFace();
                List<DPoint3d> visitorpoints = new List<DPoint3d>(visitor.Point);
                foreach (DPoint3d pt in visitorpoints)
                {
                    // Only strictly closer vertices replace the current one, so on a tie the first
                    // vertex found, and its facet, wins.
                    if (nearPt != null && !(nearPt > pt.Distance(firstPt.Coordinates)))
                        continue;

                    nearPt = pt.Distance(firstPt.Coordinates); 
                    centroid = pt;
                    if (!visitor.TryGetFacetCentroidNormalAndArea(out facetCentroid, out normal, out area))
                    {
                        // A facet whose centroid and normal cannot be computed falls back to the Z
                        // axis.
                        normal = DVector3d.UnitZ;
                    }
                }
            }

            normal.NormalizeInPlace();
            DVector3d direction = new DVector3d(centroid , firstPt.Coordinates);
            direction.NormalizeInPlace();
            // Example: normal (1,0,0) and direction (-1,0,0) are 180 degrees apart in plan, with
            // cosine -1, so the mesh is reported reversed. A direction of (0,1,0) gives cosine 0,
            // and the result is false.
            Angle angle = DVector3d.AngleXYBetween(direction, normal);
            if(angle.Cos < 0 )
            {
                return true;
            }
            else
            {
                return false;
            }
        }

        #endregion

        #region Argument Helpers

        /// <summary>
        /// Base context references are created first, then those of the base rule.
        /// </summary>
        internal override void CreateCopyContextReferencesInternal(IObjectSpace objectSpace, CivilModel targetCivilModel, Bentley.RalmeNo.Objects.ContextMapping copiedMapping)
        {
            base.CreateCopyContextReferencesInternal(objectSpace, targetCivilModel, copiedMapping);

            this.BaseRule.CreateCopyContextReferencesInternal(objectSpace, targetCivilModel, copiedMapping);
        }

        /// <summary>
        /// Creates the 3D space of the geometric model if it does not exist yet and persists the model in that case
        /// </summary>
        /// <param name="model">The model to which the corridor would be added to.</param>
        /// <param name="objectSpace">the object space to correctly cast and persist</param>
        /// <returns></returns>
        private static bool CreateThreeDSpaceIfNotExistAndPersist(GeometricModel model, IObjectTracker objectSpace)
        {
            // The model is persisted only when this call actually created the space. The return
            // value tells the caller which happened.
            bool bCreatedThreeDSpace = false;

            if (model.CreateThreeDSpaceIfNotExist())
            {
                objectSpace.PersistChanges(model);
                bCreatedThreeDSpace = true;
            }

            return bCreatedThreeDSpace;
        }

		private static void SetSymbologyProxy(IObjectSpace objectspace, Corridor corridor)
		{
            // Attaches the corridor element template from the CorridorRule settings to the
            // corridor's symbology proxy. Apply-template corridors and corridors without settings
            // are skipped.
            if (corridor != null && corridor.CorridorRule != null && corridor.CorridorRule.Settings != null)
            {
                SymbologyProxy proxy = SymbologyProxyProvider.GetOrAttachObjectsSymbologyProxy(objectspace, corridor);
                proxy.AttachTemplate(corridor.CorridorRule.Settings.CorridorElementTemplatePath);
            }
		}

        /// <summary>
        /// Builds a corridor
        /// </summary>
        /// <param name="objectSpace"></param>
        /// <param name="geometricModel"></param>
        /// <param name="planElement">The element that will be used to compute the vertical plane of the corridor</param>
        /// <param name="profileElement"></param>
        /// <param name="namePrefix"></param>
        /// <param name="corridorName"></param>
        /// <returns></returns>
        public static Corridor BuildCorridor(IObjectSpace objectSpace, GeometricModel geometricModel, LinearEntity2dInPlan planElement,
            ProfileEntity profileElement, bool useActiveDesignProfile,  string namePrefix, string corridorName, IFeatureFactory FeatureFactory)
        {
            // Builds a corridor over the entire plan element. A start-end distance rule derives a
            // construction copy of the plan element from 0 to its length. A profile is projected
            // onto that copy from the plan element itself or from profileElement. The copy is
            // handed to AddCorridor, and the corridor's rule is told which profile was chosen.
            LinearEntity2dInPlan linEnt = planElement;
            ProfileEntity prof = profileElement;
            double start = 0;
            double end = planElement.PlanGeometry.Length;
            //Create necessary elements for corridor
            DistanceAlongEntry offset1 = DistanceAlongEntry.CreateForUI(start);
            DistanceAlongEntry offset2 = DistanceAlongEntry.CreateForUI(end);
            // EntireElement, with 0 and the plan length as the two entries; a plan element 500
            // long gives 0 and 500.
            int distanceIndex = (int)DistanceDefinitionMethod.EntireElement;
            DistanceDefinitionMethod distAbsMethodDefault = DistanceDefinitionMethod.EntireElement;
            DistanceDefinition lineStartEndDefinition = new DistanceDefinition((DistanceDefinitionMethod)distanceIndex, offset1, distAbsMethodDefault, offset2);

            //create plan element for corridor target using base plan as source and source dist abs as 0 to len
            var civilModel = CivilModel.GetCivilModelAndCreateIfDontExist(objectSpace);
            var lineStartEndRule = new LinElemToLinElemStartEndDistanceRule(
                civilModel,
                geometricModel.PlanSpace, planElement,
                lineStartEndDefinition,
                planElement, false, false,true);

            // The 3D space is ensured before the active profile is set from
            // geometricModel.ThreeDSpace below.
            CreateThreeDSpaceIfNotExistAndPersist(GeometricModel.GetGeometricModelAndCreateIfDontExist(objectSpace), objectSpace);
            objectSpace.PersistChanges(lineStartEndRule);
            // Station equations are copied onto the derived plan element after the rule has been
            // persisted.
            lineStartEndRule.CopyStationEquations();
            linEnt = lineStartEndRule.TargetLinearEntity as LinearEntity2dInPlan;

            // The projected profile's factory comes from the long section space, so that space is
            // created when missing.
            if (linEnt.LongSectionSpace == null)
            {
                LongSectionSpace.CreateInstanceWithoutModel(objectSpace, linEnt);
            }

            ProfileByProjectingLinEnt3dRule lineStartEndElevationRule = null;
            //create prof element for target mapped to planElement

            DistanceDefinition distance = new DistanceDefinition((DistanceDefinitionMethod)distanceIndex, offset1, distAbsMethodDefault, offset2);
            BoolEntry boolVal = new BoolEntry(false);

            // With the active design profile, elevations are projected from planElement itself;
            // otherwise they come from profileElement when one is given. With neither, no rule is
            // made and prof stays null.
            if (useActiveDesignProfile)
            {
                lineStartEndElevationRule = new ProfileByProjectingLinEnt3dRule(civilModel, planElement, linEnt, DeltaZEntry.CreateForUI(0), boolVal, distance, linEnt.LongSectionSpace.GetProfileEntityFactory());
            }
            else if (profileElement != null)
            {
                lineStartEndElevationRule = new ProfileByProjectingLinEnt3dRule(civilModel, profileElement, linEnt, DeltaZEntry.CreateForUI(0), boolVal, distance, linEnt.LongSectionSpace.GetProfileEntityFactory());
            }

            if (lineStartEndElevationRule != null)
            {
                prof = lineStartEndElevationRule.TargetProfileEntity;
                prof.GeometryClass = GeometryClass.Construction;
            }

            // The derived plan, its profile and its 3D entity are marked as construction geometry.
            // GetAllItemsForDeletion later offers a construction base horizontal for deletion
            // together with the corridor.
            linEnt.GeometryClass = GeometryClass.Construction;
            // This accessors are only available in 3D model and require the linearelement3d entity to be alread created
            // Only set the profile if we do not reference the active profile.
            if (prof != null)
            {
                // overrideProfile is false. The 3D entity is only created and marked Construction
                // when a profile exists.
                linEnt.SetActiveProfileEntityByFactory(prof, geometricModel.ThreeDSpace.GetFeaturizedLinearEntity3dFactory(), overrideProfile: false);
                if (linEnt.ActiveLinearEntity3d != null)
                {
                    linEnt.ActiveLinearEntity3d.GeometryClass = GeometryClass.Construction;
                }
            }
            objectSpace.PersistChanges(lineStartEndElevationRule);
            objectSpace.PersistChanges(linEnt);

            // Rename and save
            string name;
            // Without a given name, the next free name with namePrefix is taken from the model's
            // component names.
            if (string.IsNullOrEmpty(corridorName))
            {
                name = geometricModel.GeometricComponentNameSet.GetNextAvailableName(namePrefix, "");
            }
            else
            {
                name = corridorName;
            }

            Corridor corridor = null;
            
            // The factory overload of AddCorridor is used only when a feature factory is supplied.
            if(FeatureFactory != null)
            {
                corridor = geometricModel.AddCorridor(name, linEnt, CorridorType.Corridor, FeatureFactory, CorridorSubType.Corridor);
            }
            else
            {
                corridor = geometricModel.AddCorridor(name, linEnt, CorridorType.Corridor, CorridorSubType.Corridor);
            }
            // The rule learns whether to follow the active design profile and receives prof, which
            // may be null, as its vertical.
            corridor.CorridorRule.SetUseActiveDesignProfile(useActiveDesignProfile);
            corridor.CorridorRule.Vertical = prof;

            Corridor.SetSymbologyProxy(objectSpace, corridor);

            objectSpace.PersistChanges(corridor);
            objectSpace.PersistChanges(geometricModel);

            return corridor;
        }
        #endregion
    }
}
