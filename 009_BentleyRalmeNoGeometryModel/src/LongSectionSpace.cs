/*
 * LongSectionSpace is a section space that exists either with or without a model, and that flag
 * decides where its geometric entities come from: the base collection when it has a model,
 * otherwise the explicit list. Profile point entities keep their names in a separate name set,
 * reached through an object holder, and AddEntity sends their names there instead of to the base.
 * TransferToLongSectionSpaceWithModel works only inside a deep-copy transaction. It has the nested
 * CopyContext snapshot the entities, gather rules and dependents, map shared model objects,
 * deep-copy them and repoint enhanced rules. Commit then moves the copied entities into the new
 * space and persists them, and the original is marked for deletion.
 */
using Bentley.RalmeNo.Formatting.Rules.Start.Alignment;
using Bentley.RalmeNo.GeometryModel.RoadwayDesigner;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Objects.RuleManagement;
using Bentley.RalmeNo.Schema.ExtensionMethods;
using System;
using System.Collections;
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;
using ProfilePointEntityNameSet = Bentley.RalmeNo.GeometryModel.ProfilePointEntityNameSet;

namespace Bentley.RalmeNo.GeometryModel
{
    public class LongSectionSpace : SectionSpace
    {
        /// <summary>
        /// Holds the inverse of HasModel, so its default of false means a space built by the
        /// parameterless constructor reports HasModel true.
        /// </summary>
        private bool m_hasNoModel;
        /// <summary>
        /// Acts as the entity source only while HasModel is false. It may hold items other than
        /// geometric entities, which GeometricEntitiesInternal skips, and CopyContext clears it
        /// during a transfer.
        /// </summary>
        internal IList ExplicitList
        {
            get
            {
                return m_explicitList;
            }
            set
            {
                m_explicitList = value;
            }
        }

        private IList m_explicitList = new ArrayList();

        /// <summary>
        /// The name set is held indirectly so ProfilePointEntityNameSetHolder can swap the holder.
        /// The ProfilePointEntityNameSet property casts whatever the holder currently references.
        /// </summary>
        [SuppressMessage("Microsoft.Usage", "CA2214:DoNotCallOverridableMethodsInConstructors")]
        private IObjectHolder m_profilePointEntityNameSet = new ObjectHolder();

        /// <summary>
        /// Sets no flag and puts no name set into the holder; only the two-argument constructor
        /// assigns one.
        /// </summary>
        protected LongSectionSpace()
        : base()
        {
        }

        /// <summary>
        /// Unlike CreateInstance and CreateInstanceWithoutModel, this factory does not persist the
        /// new space through an object tracker.
        /// </summary>
        internal static LongSectionSpace Create()
        {
            LongSectionSpace result = new LongSectionSpace();
            return result;
        }

        /// <summary>
        /// Stores the inverse of withModel and gives each new space its own empty profile point
        /// name set.
        /// </summary>
        protected LongSectionSpace(LinearEntity2dInPlan linearDefinition, bool withModel)
            : base(linearDefinition, withModel)
        {
            m_hasNoModel = !withModel;
            m_profilePointEntityNameSet.ObjectReference = ProfilePointEntityNameSet.Create();
        }

        /// <summary>
        /// Intended to be used by SWIG if needed.
        /// </summary>
        public static LongSectionSpace CreateInstanceWithoutModel(IObjectTracker objectTracker, LinearEntity2dInPlan linearDefinition)
        {
            // Passing false makes HasModel false, so GeometricEntities reads from the explicit
            // list until a transfer or AssignModel changes that. The new instance is persisted
            // before it is returned.
            var instance = new LongSectionSpace(linearDefinition, false);
            objectTracker.PersistChanges(instance);
            return instance;
        }

        /// <summary>
        /// Intended to be used by SWIG if needed.
        /// </summary>
        public static LongSectionSpace CreateInstance(IObjectTracker objectTracker, LinearEntity2dInPlan linearDefinition)
        {
            // Same as CreateInstanceWithoutModel except that withModel is true, so the space reads
            // entities from the base collection.
            var instance = new LongSectionSpace(linearDefinition, true);
            objectTracker.PersistChanges(instance);
            return instance;
        }

        /// <summary>
        /// Each call returns a new factory bound to this space. Points it creates are added unnamed
        /// through the private CreateProfilePointEntity overload.
        /// </summary>
        public IProfilePointEntityFactory GetProfilePointEntityFactory()
        {
            return new ProfilePointEntityFactory(this);
        }

        /// <summary>
        /// Calls the base single-argument AddEntity, so the point joins the space but gets no entry
        /// in the profile point name set.
        /// </summary>
        private ProfilePointEntity CreateProfilePointEntity(Bentley.GeometryNET.DPoint3d profilePoint)
        {
            var element = ProfilePointEntity.Create(profilePoint);
            AddEntity(element);
            return element;
        }

        /// <summary>
        /// Goes through this class's named AddEntity, so the name ends up in
        /// ProfilePointEntityNameSet rather than in the base name sets.
        /// </summary>
        private ProfilePointEntity CreateProfilePointEntity(string name, Bentley.GeometryNET.DPoint3d profilePoint, IFeatureFactory featureFactory)
        {
            var element = ProfilePointEntity.Create(profilePoint);
            AddEntity(name, element, featureFactory);
            return element;
        }

        internal IObjectHolder ProfilePointEntityNameSetHolder
        {
            get
            {
                return m_profilePointEntityNameSet;
            }
            set
            {
                m_profilePointEntityNameSet = value;
            }
        }
        /// <summary>
        /// The explicit cast throws InvalidCastException if the holder references another type, and
        /// it returns null when the holder references nothing.
        /// </summary>
        public ProfilePointEntityNameSet ProfilePointEntityNameSet
        {
            get
            {
                return (ProfilePointEntityNameSet)m_profilePointEntityNameSet.ObjectReference;
            }
        }

        /// <summary>
        /// Declared with new rather than override, so a call made through a SectionSpace reference
        /// reaches the base version and never consults the profile point set. For example, type
        /// ProfilePointEntity with prefix "PP" asks ProfilePointEntityNameSet for the next free
        /// "PP" name; any other type is answered by the base.
        /// </summary>
        public new string GetNextAvailableName(Type type, string namingPrefix)
        {
            if (type == typeof(ProfilePointEntity))
            {
                return ProfilePointEntityNameSet.GetNextAvailableName(namingPrefix, null);
            }

            return base.GetNextAvailableName(type, namingPrefix);
        }

        /// <summary>
        /// Every element is first registered with the space through the base unnamed overload. A
        /// profile point then has its name recorded only in the local name set and returns early,
        /// while every other entity goes on to the base named overload.
        /// </summary>
        protected void AddEntity(string name, GeometricEntity element, IFeatureFactory featureFactory)
        {
            base.AddEntity(element);
            var profilePointEntity = element as ProfilePointEntity;
            if (profilePointEntity != null)
            {
                ProfilePointEntityNameSet.Add(name, profilePointEntity, featureFactory);
                return;
            }
            base.AddEntity(name, element, featureFactory);
        }

        /// <summary>
        /// Returns null before anything is touched unless the current transaction is in DeepCopy
        /// mode. Otherwise it returns the new copy, and the original is left marked for deletion.
        /// </summary>
        public LongSectionSpace TransferToLongSectionSpaceWithModel(IObjectTracker objectTracker)
        {
            if (objectTracker.CurrentTransactionState.Mode != TransactionMode.DeepCopy)
            {
                return null; // Failed to create a LongSectionSpace from a LongSectionSpaceWithoutModel
            }

            // All of the copying happens in the CopyContext constructor, which also empties this
            // space's explicit list. TargetSpace is the copy of this space that the connector
            // recorded.
            LongSectionSpace.CopyContext copyContext = new LongSectionSpace.CopyContext(objectTracker, this);
            LongSectionSpace longSectionSpaceWithModel = copyContext.TargetSpace;
            // The copy is switched to HasModel and persisted before Commit assigns the copied
            // geometric entities to it as their GeometricSpace.
            longSectionSpaceWithModel.HasModel = true;
            objectTracker.PersistChanges(longSectionSpaceWithModel);
            copyContext.Commit();

            // The original is kind of shared between the two logical copies made in the deep copy. The original LongSectionSpaceWithoutModel
            // has to be deleted (but we can't do this in this scope since we're inside the creation of the mapping).

            // Delete the long section without model.
            objectTracker.MarkForDeletion(this);
            // Marking this space for deletion and persisting it comes only after the copy has been
            // committed.
            objectTracker.PersistChanges(this);
            return longSectionSpaceWithModel;
        }

        public override GeometricSpaceType GeometricSpaceType
        {
            get
            {
                return GeometricSpaceType.LongSectionSpace;
            }
        }

        /// <summary>
        /// Throws on a null entity and does not copy it. The same instance is added under the given
        /// name and returned, and because it is not a profile point its name goes to the base name
        /// sets.
        /// </summary>
        public ProfileEntity CreateNamedProfileEntityFromProfileEntity(string name, ProfileEntity profileEntity, IFeatureFactory featureFactory)
        {
            if (profileEntity == null)
            {
                throw new ArgumentNullException("profileEntity");
            }

            AddEntity(name, profileEntity, featureFactory);
            return profileEntity;
        }

        /// <summary>
        /// Throws on a null entity. Because the argument is a ProfilePointEntity, AddEntity records
        /// the name in ProfilePointEntityNameSet, and the same instance is returned.
        /// </summary>
        public ProfilePointEntity CreateNamedProfilePointEntityFromProfileEntity(string name, ProfilePointEntity profilePointEntity, IFeatureFactory featureFactory)
        {
            if (profilePointEntity == null)
            {
                throw new ArgumentNullException("profilePointEntity");
            }

            AddEntity(name, profilePointEntity, featureFactory);
            return profilePointEntity;
        }

        /// <summary>
        /// Hands each entity that GeometricEntities yields to addEntity, together with this space.
        /// Which collection those entities come from therefore depends on HasModel at call time.
        /// </summary>
        protected override void AddDependentEntitiesInternal(Entity.AddRelatedEntityDelegate addEntity)
        {
            foreach (Entity i in GeometricEntities)
            {
                addEntity(i, this);
            }
        }

        [SuppressMessage("Microsoft.Maintainability", "CA1502:AvoidExcessiveComplexity")]
        [SuppressMessage("Microsoft.Usage", "CA1806:DoNotIgnoreMethodResults", MessageId = "System.Guid.ToString")]
        internal ProfileEntity AssignProfileOfComponents(ProfileElement profile)
        {
            // Delegates to the profile entity factory returned by GetProfileEntityFactory.
            return GetProfileEntityFactory().CreateProfileEntity(profile);
        }

        protected override bool WantsDTMProfile
        {
            get
            {
                // A DTM profile is wanted only when the space has a model.
                return HasModel;
            }
        }

        public ProfileEntity DTMRuleTargetProfileEntity
        {
            get
            {
                // Null when no DTM rule is set; otherwise that rule's target profile entity.
                var drtoASRule = DTMRule;
                return drtoASRule == null ? null : drtoASRule.TargetProfileEntity;
            }
        }

        /// <summary>
        /// As an iterator, this reads m_explicitList only when enumerated, not when the property is
        /// read. Changing the list during enumeration makes the ArrayList enumerator throw
        /// InvalidOperationException.
        /// </summary>
        private IEnumerable<GeometricEntity> GeometricEntitiesInternal
        {
            get
            {
                // Any list item that is not a GeometricEntity is skipped.
                foreach (object element in m_explicitList)
                {
                    var geometricEntity = element as GeometricEntity;
                    if (geometricEntity != null)
                    {
                        yield return geometricEntity;
                    }
                }
            }
        }

        internal override IEnumerable<GeometricEntity> GeometricEntities
        {
            get
            {
                // Chooses the entity source by the flag, so the same space reports different
                // entities before and after HasModel changes.
                return HasModel ? base.GeometricEntities : GeometricEntitiesInternal;
            }
        }

        public bool HasModel
        {
            get
            {
                // HasModel and HasNoModel share m_hasNoModel and are always opposite; outside the
                // assembly, HasModel can only be read.
                return !HasNoModel;
            }
            internal set
            {
                HasNoModel = !value;
            }
        }

        internal bool HasNoModel
        {
            get
            {
                return m_hasNoModel;
            }
            set
            {
                m_hasNoModel = value;
            }
        }

        // Only here for backwards compatibility and to not infect the SWIG space with an enum just to deal with in/out stuff.
        public void AssignModel(IObjectTracker objectTracker)
        {
            // Only clears the no-model flag, so GeometricEntities switches to the base collection
            // from then on; the tracker argument is not touched here.
            m_hasNoModel = false;
        }

        /// <summary>
        /// Lets callers create profile points without access to the space's private methods. As a
        /// nested class, it can call LongSectionSpace's private CreateProfilePointEntity.
        /// </summary>
        private class ProfilePointEntityFactory : IProfilePointEntityFactory
        {
            private LongSectionSpace m_sectionSpace;

            public ProfilePointEntityFactory(LongSectionSpace sectionSpace)
            {
                m_sectionSpace = sectionSpace;
            }

            public ProfilePointEntity CreateProfilePointEntity(Bentley.GeometryNET.DPoint3d pointElement)
            {
                return m_sectionSpace.CreateProfilePointEntity(pointElement);
            }
        }

        /// <summary>
        /// Does all of its copying in the constructor and keeps the results in its fields. Commit
        /// must run afterwards to attach and persist the copies, and TargetSpace is meaningful only
        /// once construction has finished.
        /// </summary>
        private class CopyContext
        {
            /// <summary>
            /// All of these are set in the constructor. The connector maps each source object to
            /// its copy, m_copiedObject is what DeepCopy returned and is what Commit walks, and
            /// m_rootEntities is a snapshot of the space's entities.
            /// </summary>
            private CopyConnector m_copyConnector;
            private ICollection<object> m_copiedObject;
            private IObjectTracker m_objectTracker;
            private List<GeometricEntity> m_rootEntities;
            private LongSectionSpace m_sectionToCopy;

            [SuppressMessage("Microsoft.Usage", "CA1806:DoNotIgnoreMethodResults", MessageId = "System.Guid.ToString")]
            private KeyedCollection<object> CreateInitialCopyList(List<GeometricEntity> rootEntities)
            {
                // Holds each root with the rules that affect it, and the space itself is added
                // last so that it is copied too. TargetSpace later finds the space's copy through
                // the connector.
                KeyedCollection<object> result = new KeyedCollection<object>();

                foreach (GeometricEntity i in rootEntities)
                {
                    AddEntityToCopyList(i, result);
                }

                ((ICollection<object>)result).Add(m_sectionToCopy);

                return result;
            }

            private static void AddEntityToCopyList(Entity entity, ICollection<object> copyList)
            {
                // Contains checks keep each object in the list once. An entity that is already
                // present still has its affecting rules checked and added.
                if (!copyList.Contains(entity))
                {
                    copyList.Add(entity);
                }

                foreach (IRule rule in entity.AllAffectingRules)
                {
                    if (!copyList.Contains(rule))
                    {
                        copyList.Add(rule);
                    }
                }
            }

            private static void AddDependentsToList(ICollection<object> copyList, ICollection<Entity> dependentList)
            {
                // Feeds each dependent, with the rules that affect it, through the same
                // duplicate-checked add as the roots.
                foreach (Entity dependent in dependentList)
                {
                    AddEntityToCopyList(dependent, copyList);
                }
            }

            private ContextMapping GetCopyConnector(IObjectTracker targetObjectSpace, ICollection<object> copyList)
            {
                // This method fills in objects that are required to exist in the context of deep copy but not necessarily copied

                // - We assume that before this method objects that were copied (and their dependents) are in copyList

                // In this case, GeoMod and ModInfoDM are kind of in a unique situation (since they are the source instances for the whole operation not part
                // of moving into another stack/objectSpace).  They need to (1) map to themselves for interdependencies/context-sharing (2) exist in the
                // target model as copies too of course.
                var result = new ContextMapping();

                // Both models are read from the same linear definition, so every pair added below
                // maps an object to itself. This keeps these shared objects as they are in the
                // copy rather than duplicating them.
                var sourceGeoModel = m_sectionToCopy.LinearDefinition.GeometricSpace.GeometricModel;
                var destinationGeoModel = m_sectionToCopy.LinearDefinition.GeometricSpace.GeometricModel;

                // Source
                var sourceCivilModel = sourceGeoModel.CivilModel;
                var sourceCivilModelWarningsCategory = sourceGeoModel.CivilModel.WarningsCategory;
                var sourceCivilModelErrorsCategory = sourceGeoModel.CivilModel.ErrorsCategory;
                var sourceCivilModelInformationCategory = sourceGeoModel.CivilModel.InformationCategory;
                var sourcePlanSpace = sourceGeoModel.PlanSpace;
                var sourceThreeDSpace = sourceGeoModel.ThreeDSpace;
                // When the 3D space is null, the default DTM entity is taken as null instead of
                // being read through it.
                var sourceDefaultDtmEntity = sourceThreeDSpace == null ? null : sourceThreeDSpace.DefaultDTMEntity;
                var sourceLinearNameSet = sourceGeoModel.LinearEntityNameSet;
                var sourcePointNameSet = sourceGeoModel.PointEntityNameSet;
                var sourceSurfaceNameSet = sourceGeoModel.SurfaceEntityNameSet;
                var sourceCorridorSet = sourceGeoModel.CorridorSet;

                // Destination
                var destinationCivilModel = destinationGeoModel.CivilModel;
                var destinationCivilModelWarningsCategory = destinationGeoModel.CivilModel.WarningsCategory;
                var destinationCivilModelErrorsCategory = destinationGeoModel.CivilModel.ErrorsCategory;
                var destinationCivilModelInformationCategory = destinationGeoModel.CivilModel.InformationCategory;
                var destinationPlanSpace = destinationGeoModel.PlanSpace;
                var destinationThreeDSpace = destinationGeoModel.ThreeDSpace;
                var destinationDefaultDtmEntity = destinationThreeDSpace == null ? null : destinationThreeDSpace.DefaultDTMEntity;
                var destinationLinearNameSet = destinationGeoModel.LinearEntityNameSet;
                var destinationPointNameSet = destinationGeoModel.PointEntityNameSet;
                var destinationSurfaceNameSet = destinationGeoModel.SurfaceEntityNameSet;
                var destinationCorridorSet = destinationGeoModel.CorridorSet;

                // Ensure that the target of the deep copy has a geomod (as opposed to only having the VM).
                if (sourceThreeDSpace != null)
                {
                    // The 3D space is created if it does not exist before it is mapped. The
                    // default DTM entity is mapped only when both sides have one.
                    destinationGeoModel.CreateThreeDSpaceIfNotExist();
                    result.Add(sourceThreeDSpace, destinationGeoModel.ThreeDSpace);
                    if (sourceDefaultDtmEntity != null && destinationDefaultDtmEntity != null)
                    {
                        result.Add(sourceDefaultDtmEntity, destinationDefaultDtmEntity);
                    }
                }

                result.Add(sourceCivilModel, destinationCivilModel);
                result.Add(sourceCivilModelWarningsCategory, destinationCivilModelWarningsCategory);
                result.Add(sourceCivilModelErrorsCategory, destinationCivilModelErrorsCategory);
                result.Add(sourceCivilModelInformationCategory, destinationCivilModelInformationCategory);
                result.Add(sourceGeoModel, destinationGeoModel);
                result.Add(sourcePlanSpace, destinationPlanSpace);
                result.Add(sourceLinearNameSet, destinationLinearNameSet);
                result.Add(sourcePointNameSet, destinationPointNameSet);
                result.Add(sourceSurfaceNameSet, destinationSurfaceNameSet);
                result.Add(sourceGeoModel.GeometricComponentNameSet, destinationGeoModel.GeometricComponentNameSet);
                result.Add(sourceCorridorSet, destinationCorridorSet);

                // The content management model is fetched or created in the target object space.
                // It receives the object settings and geometry aspects imported below.
                Bentley.RalmeNo.ContentManagementModel.ContentManagementModel destinationContentManagementModel =
                    destinationCivilModel.GetOrCreateDataSetModel<Bentley.RalmeNo.ContentManagementModel.ContentManagementModel>(
                        targetObjectSpace,
                        Bentley.RalmeNo.ContentManagementModel.ContentManagementModel.GetFactory(),
                        true
                    );

                foreach (object name in copyList)
                {
                    FeaturizedEntity sourceFeaturizedEntity = name as FeaturizedEntity;
                    if (sourceFeaturizedEntity != null)
                    {
                        // For now we copy over all of the object settings and geometry aspects

                        // Note: IVA transfer would be different
                        if (sourceFeaturizedEntity.ObjectSettings != null && result.GetEquivalent(sourceFeaturizedEntity.ObjectSettings) == null)
                        {
                            Bentley.RalmeNo.ContentManagementModel.ObjectSettings destinationObjectSettings =
                                Bentley.RalmeNo.ContentManagementModel.ContentManagementModel.AddObjectSettingsFromLibrary(
                                    targetObjectSpace,
                                    destinationContentManagementModel,
                                    targetObjectSpace,
                                    sourceFeaturizedEntity.ObjectSettings
                                );

                            result.Add(sourceFeaturizedEntity.ObjectSettings, destinationObjectSettings);
                        }

                        // Geometry aspects follow the same rule: each distinct aspect is imported
                        // once and then mapped.
                        if (sourceFeaturizedEntity.GeometryAspect != null && result.GetEquivalent(sourceFeaturizedEntity.GeometryAspect) == null)
                        {
                            Bentley.RalmeNo.ContentManagementModel.GeometryAspect destinationGeometryAspect =
                                Bentley.RalmeNo.ContentManagementModel.ContentManagementModel.AddGeometryAspectFromLibrary(
                                    targetObjectSpace,
                                    destinationContentManagementModel,
                                    sourceFeaturizedEntity.GeometryAspect
                                );

                            result.Add(sourceFeaturizedEntity.GeometryAspect, destinationGeometryAspect);
                        }

                        // Note: NamedEntity and NamedEntitySet are currently probably always null/empty for this copying.
                        NamedEntity sourceNamedEntity = sourceFeaturizedEntity;
                        // A named entity whose name set is neither already mapped nor itself being
                        // copied gets its set mapped by type, to the destination linear, point or
                        // surface set. A name set of any other type stays unmapped.
                        if (sourceNamedEntity != null && sourceNamedEntity.IsNamed && !result.SourceContains(sourceNamedEntity.NamedEntitySet))
                        {
                            // We need to import NameSets here that aren't copied but are required
                            if (!copyList.Contains(sourceNamedEntity.NamedEntitySet))
                            {
                                LinearEntityNameSet linearEntityNameSet = sourceNamedEntity.NamedEntitySet as LinearEntityNameSet;
                                if (linearEntityNameSet != null)
                                {
                                    result.Add(linearEntityNameSet, destinationLinearNameSet);
                                }

                                PointEntityNameSet pointEntityNameSet = sourceNamedEntity.NamedEntitySet as PointEntityNameSet;
                                if (pointEntityNameSet != null)
                                {
                                    result.Add(pointEntityNameSet, destinationPointNameSet);
                                }

                                SurfaceEntityNameSet surfaceEntityNameSet = sourceNamedEntity.NamedEntitySet as SurfaceEntityNameSet;
                                if (surfaceEntityNameSet != null)
                                {
                                    result.Add(surfaceEntityNameSet, destinationSurfaceNameSet);
                                }
                            }
                        }
                    }
                }

                return result;
            }

            [SuppressMessage("Microsoft.Usage", "CA1806:DoNotIgnoreMethodResults", MessageId = "System.Guid.ToString")]
            [SuppressMessage("Microsoft.Usage", "CA1801:ReviewUnusedParameters", MessageId = "rootEntities")]
            [SuppressMessage("Microsoft.Usage", "CA1801:ReviewUnusedParameters", MessageId = "copyList")]
            private static ICollection<GeometricEntity> GetContextElements(ICollection<GeometricEntity> entitiesToCopy, ICollection<object> copyList)
            {
                // In some cases we copy instances that are context for the instances we are copying.  And not the incestor of any reference elements.
                ICollection<GeometricEntity> result = new KeyedCollection<GeometricEntity>();
                foreach (GeometricEntity i in entitiesToCopy)
                {
                    BaseGeometricRule geomRule = i.GeometricRule;
                    if (geomRule != null)
                    {
                        foreach (GeometricEntity reference in geomRule.ReferencedGeometricEntities)
                        {
                            if (!result.Contains(reference) && !entitiesToCopy.Contains(reference) && !copyList.Contains(reference))
                            {
                                result.Add(reference);
                            }
                        }
                    }
                }

                return result;
            }

            /// <summary>
            /// Builds the final mapping. It starts from the shared model objects and then maps the
            /// context entities, the linear definition and any active 3D rule each to itself, so
            /// the copies can reference them without copying them.
            /// </summary>
            private CopyConnector GetCopyConnector(IObjectTracker targetObjectSpace, List<GeometricEntity> rootEntities, ICollection<object> copyList)
            {
                // Get objects that essentially are copied as is like the GeometricModel.
                var result = GetCopyConnector(targetObjectSpace, copyList);

                // Add anything not in the copyList that will be needed during the copy
                foreach (GeometricEntity context in GetContextElements(rootEntities, copyList))
                {
                    result.Add(context, context);
                }

                // Linear definition doesn't have to be copied but must be available as context in the new object space.
                if (!copyList.Contains(m_sectionToCopy.LinearDefinition) && !result.SourceContains(m_sectionToCopy.LinearDefinition))
                {
                    result.Add(m_sectionToCopy.LinearDefinition, m_sectionToCopy.LinearDefinition);
                }

                // Maintain the reference to any 3D rule.
                if (m_sectionToCopy.LinearDefinition.CurrentActive3dRule != null)
                {
                    result.Add(m_sectionToCopy.LinearDefinition.CurrentActive3dRule, m_sectionToCopy.LinearDefinition.CurrentActive3dRule);
                }

                return new CopyConnector(result);
            }

            [SuppressMessage("Microsoft.Usage", "CA1801:ReviewUnusedParameters", MessageId = "source")]
            [SuppressMessage("Microsoft.Usage", "CA1801:ReviewUnusedParameters", MessageId = "rule")]
            private static bool AcceptDependentEntity(Bentley.RalmeNo.Model.Entity source, Bentley.RalmeNo.Model.Entity dependent, IRule rule)
            {
                // Accepts every dependent, so the dependency analysis brings in all dependents of
                // the roots.
                return true;
            }

            [SuppressMessage("Microsoft.Usage", "CA1801:ReviewUnusedParameters", MessageId = "type")]
            [SuppressMessage("Microsoft.Usage", "CA1801:ReviewUnusedParameters", MessageId = "objectTracker")]
            private object CreateInstance(IObjectTracker objectTracker, Type type)
            {
                // Used by DeepCopy to construct each copy. It throws when the tracker has no class
                // registered for the type; otherwise it creates a new instance with a fresh sync
                // id.
                TypedLightweightClass targetClass = objectTracker.GetECClass(type);
                if (targetClass == null)
                {
                    throw new Exception("Type not registered with ObjectSpace/Classmapper.");
                }
                else
                {
                    return targetClass.CreateClrInstanceAndAssignNewSyncId();
                }
            }

            public void Commit()
            {
                // If the constructor did not produce a set of copies, there is nothing to commit.
                if (m_copiedObject == null)
                {
                    return;
                }

                // A first pass moves each copied geometric entity into the target space and
                // persists it. Only after that does the second pass persist every other copied
                // object.
                foreach (object deepCopy in m_copiedObject)
                {
                    GeometricEntity geomEntity = deepCopy as GeometricEntity;
                    if (geomEntity != null)
                    {
                        geomEntity.GeometricSpace = TargetSpace;
                        m_objectTracker.PersistChanges(geomEntity);
                    }
                }

                foreach (object deepCopy in m_copiedObject)
                {
                    if (!(deepCopy is GeometricEntity))
                    {
                        m_objectTracker.PersistChanges(deepCopy);
                    }
                }
            }

            [SuppressMessage("Microsoft.Usage", "CA1806:DoNotIgnoreMethodResults", MessageId = "System.Guid.ToString")]
            public CopyContext(IObjectTracker objectTracker, LongSectionSpace spaceToCopy)
            {
                // The steps must run in this order. Root entities are snapshotted first because,
                // without a model, GeometricEntities reads the explicit list, and clearing that
                // list first would leave no roots to copy.
                m_sectionToCopy = spaceToCopy;
                m_objectTracker = objectTracker;

                m_rootEntities = new List<GeometricEntity>();
                foreach (GeometricEntity i in spaceToCopy.GeometricEntities)
                {
                    // m_rootEntities is a separate List, so clearing the explicit list afterwards
                    // does not empty it.
                    m_rootEntities.Add(i);
                }

                // Clear up anything that is in the ExplicitList.  Getting this copied that way is subtle. (This includes both rules and entities
                // because this is a long section space without the model.  Since we'd never evaluate some of these rules, they are presumably left over
                // from creation stuff - especially if they are bogus rules because the model isn't present anyway.
                spaceToCopy.m_explicitList.Clear();

                KeyedCollection<object> initialCopyList = CreateInitialCopyList(m_rootEntities);

                // Dependents are gathered from the snapshot roots and merged into the copy list
                // before the connector is built. The connector's context checks rely on the list
                // being complete.
                ICollection<Entity> dependents = DependencyAnalyzer.GetDependentsFromRootListForCopyElement(m_rootEntities, AcceptDependentEntity);

                AddDependentsToList(initialCopyList, dependents);

                m_copyConnector = GetCopyConnector(
                    m_objectTracker,
                    m_rootEntities,
                    initialCopyList
                );

                // Copies every object in the list, using the connector for objects that map to
                // existing ones and CreateInstance to build new ones. The result is kept for
                // Commit.
                m_copiedObject = ObjectImplementationHelper.DeepCopy(
                    m_objectTracker,
                    initialCopyList,
                    m_copyConnector,
                    CreateInstance,
                    null
                );

                // Now we hack the rules so that they are correct.
                foreach (object copiedObject in initialCopyList)
                {
                    Entity referenceEntity = copiedObject as Entity;
                    if (referenceEntity != null)
                    {
                        // Now replace the references on the EnhancedRules.  Because we don't have AS references anymore, we just replace this reference.
                        IEnumerable<EnhancedRule> rules = referenceEntity.GetRuleReferences<EnhancedRule>();
                        foreach (EnhancedRule referenceEntityEnhancedRule in rules)
                        {
                            referenceEntityEnhancedRule.ReplaceReferenceEntity(referenceEntity,
                                m_copyConnector.GetCopy(referenceEntity) as Entity);
                        }
                    }
                }
            }

            public LongSectionSpace TargetSpace
            {
                get
                {
                    // Returns the copy of the source space recorded by the connector, or null if
                    // there is none or it is not a LongSectionSpace.
                    return m_copyConnector.GetCopy(m_sectionToCopy) as LongSectionSpace;
                }
            }
        }
    }
}
