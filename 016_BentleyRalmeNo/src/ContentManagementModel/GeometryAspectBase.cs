/*
 * Provides the abstract base of geometry aspects and the empty aspect. Derived classes supply the
 * domain class, the per-entity drawing and the template setters. The base keeps three pieces of
 * shared state: a replaceable holder for the parent category, an untyped list of rules that tie
 * the aspect to featurized entities, and an untyped list of annotation group references keyed by
 * tag. The internal Apply, attach and detach entry points forward to protected hooks. Adding a
 * group always drops earlier references with the same tag first. CopyFrom and SyncFrom copy the
 * display flag and the groups, resolving each group by name in the target model. SyncFrom then
 * runs a hook and persists the aspect.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;

namespace Bentley.RalmeNo.ContentManagementModel
{
    /// <summary>
    /// A geometry aspect: how entities of one domain class (its DomainClass) are drawn, by templates and annotation
    /// groups. Featurized entities get it through a GeometryAspectRule, which applies it when the entity changes. It
    /// keeps its annotation groups by tag, each with the role overrides of the group's definitions, and its parent
    /// category.
    /// </summary>
    public abstract class GeometryAspect : NamedEntityEmbedded, ICategorized, IAnnotationHost, ISyncronizable
    {
        private IObjectHolder m_parentCategoryHolder = new ObjectHolder();
        /// <summary>
        /// Holds GeometryAspectRule items or nulls. FeaturizedEntities casts each element to
        /// GeometryAspectRule in its foreach.
        /// </summary>
        private IList m_geometryAspectRulesList = new ArrayList();
        /// <summary>
        /// Holds AnnotationGroupReference items or nulls, because AnnotationGroupReferences casts
        /// every element. AddAnnotationGroupInternal keeps one stored reference per tag.
        /// </summary>
        private IList m_annotationGroupReferenceList = new ArrayList();

        protected GeometryAspect()
        {
        }

        #region Domain

        /// <summary>The domain class of the entities the aspect draws.</summary>
        public abstract Type DomainClass { get; }

        /// <summary>Whether entities of the given type are drawn by this aspect (the type is the domain class or derives from it).</summary>
        public bool DoesTypeMatchDomainClass(Type type)
        {
            // Type.IsSubclassOf is false for the type itself, hence the equality test. With a null
            // DomainClass, as in NullGeometryAspect, every type fails to match.
            Type domainClass = DomainClass;
            return type != null && domainClass != null && (type == domainClass || type.IsSubclassOf(domainClass));
        }

        #endregion

        #region Category

        internal IObjectHolder ParentCategoryHolder { get { return m_parentCategoryHolder; } set { m_parentCategoryHolder = value; } }

        /// <summary>
        /// Null when the holder is null or holds something other than a Category.
        /// </summary>
        public Category ParentCategory { get { return m_parentCategoryHolder == null ? null : m_parentCategoryHolder.ObjectReference as Category; } }

        #endregion

        #region Application to entities

        internal IList GeometryAspectRulesList { get { return m_geometryAspectRulesList; } set { m_geometryAspectRulesList = value; } }

        /// <summary>The entities the aspect is applied to.</summary>
        public IEnumerable<FeaturizedEntity> FeaturizedEntities
        {
            get
            {
                // This is a lazy iterator that reads the list on each enumeration. It skips null
                // rules and rules with no entity.
                foreach (GeometryAspectRule rule in m_geometryAspectRulesList)
                    if (rule != null && rule.FeaturizedEntity != null)
                        yield return rule.FeaturizedEntity;
            }
        }

        internal void Apply(IObjectTracker objectSpace, FeaturizedEntity entity, ObjectChangeInfo changeInfo, DependencyCycleInfo info)
        {
            ApplyGeometryAspectToObject(objectSpace, entity, changeInfo, info);
        }

        internal void HandleAttachmentOfEntity(IObjectTracker objectSpace, FeaturizedEntity entity, DependencyCycleInfo info)
        {
            // Passes DomainClass along, which is null for NullGeometryAspect.
            OnAssignedToEntity(objectSpace, DomainClass, entity, info);
        }

        internal void HandleDetachmentOfEntity(IObjectTracker objectSpace, FeaturizedEntity entity, DependencyCycleInfo info)
        {
            OnUnassignedToEntity(objectSpace, entity, info);
        }

        protected abstract void ApplyGeometryAspectToObject(IObjectTracker objectSpace, FeaturizedEntity entity, ObjectChangeInfo changeInfo, DependencyCycleInfo info);

        /// <summary>
        /// The attach and detach hooks do nothing unless a subclass overrides them.
        /// </summary>
        protected virtual void OnAssignedToEntity(IObjectTracker objectSpace, Type domainClass, FeaturizedEntity entity, DependencyCycleInfo info)
        {
        }

        protected virtual void OnUnassignedToEntity(IObjectTracker objectSpace, FeaturizedEntity entity, DependencyCycleInfo info)
        {
        }

        #endregion

        #region Templates

        public abstract void SetDefaultTemplatePath(CivilModel model, string value);

        public abstract void SetDefaultTemplate(CivilModel model, ElementTemplate value);

        public abstract void SetThreeDTemplatePath(CivilModel model, string value);

        public abstract void SetThreeDTemplate(CivilModel model, ElementTemplate value);

        #endregion

        #region Annotation groups

        internal IList AnnotationGroupReferenceList { get { return m_annotationGroupReferenceList; } set { m_annotationGroupReferenceList = value; } }

        public IEnumerable<AnnotationGroupReference> AnnotationGroupReferences
        {
            // This is a lazy query over the live list, so removing items while enumerating it
            // makes the ArrayList enumerator throw.
            get { return m_annotationGroupReferenceList.Cast<AnnotationGroupReference>().Where(r => r != null); }
        }

        public AnnotationGroupReference GetAnnotationGroupReference(string tag)
        {
            // Tags are compared with string ==, which is ordinal. A null tag matches references
            // whose Tag is null. Returns null when no reference has the tag.
            return AnnotationGroupReferences.FirstOrDefault(r => r.Tag == tag);
        }

        public AnnotationGroup GetAnnotationGroup(string tag)
        {
            AnnotationGroupReference reference = GetAnnotationGroupReference(tag);
            return reference == null ? null : reference.AnnotationGroup;
        }

        public bool RemoveAnnotationGroup(string tag)
        {
            // ToList collects the matches first, because removing items during the lazy query
            // would break its enumeration. Every reference with the tag is removed, and the method
            // returns true when at least one was.
            List<AnnotationGroupReference> found = AnnotationGroupReferences.Where(r => r.Tag == tag).ToList();
            foreach (AnnotationGroupReference reference in found)
                m_annotationGroupReferenceList.Remove(reference);
            return found.Count > 0;
        }

        protected AnnotationGroupReference AddAnnotationGroupInternal(string tag, AnnotationGroup annotationGroup)
        {
            // Removing first keeps tags unique. With a null group the old reference is still
            // removed, but the new one is neither stored nor linked to this aspect. So
            // AddAnnotationGroup("A", null) clears tag "A".
            RemoveAnnotationGroup(tag);
            AnnotationGroupReference reference = new AnnotationGroupReference(tag, annotationGroup);
            if (annotationGroup != null)
            {
                reference.Holder.ObjectReference = this;
                m_annotationGroupReferenceList.Add(reference);
            }
            return reference;
        }

        public void AddAnnotationGroup(string tag, AnnotationGroup annotationGroup)
        {
            // Calls GetOrCreateRoleOverride for each definition of the group, giving the new
            // reference its default overrides.
            AnnotationGroupReference reference = AddAnnotationGroupInternal(tag, annotationGroup);
            if (annotationGroup != null)
                foreach (AnnotationDefinition definition in annotationGroup.AnnotationDefinitions)
                    reference.GetOrCreateRoleOverride(definition);
        }

        public void AddAnnotationGroup(string tag, AnnotationGroup annotationGroup, IEnumerable<OverrideData> dataEnumerable)
        {
            // Takes the overrides from the caller's data instead of the defaults. This is skipped
            // for a null group, whose reference was not stored.
            AnnotationGroupReference reference = AddAnnotationGroupInternal(tag, annotationGroup);
            if (annotationGroup != null)
                reference.ApplyOverrides(dataEnumerable);
        }

        public virtual bool TryGetAnnotationTargetType(string tag, out SchemaNameClassNamePair targetType)
        {
            // The base aspect names no annotation target type for any tag. Subclasses may override
            // this.
            targetType = null;
            return false;
        }

        public IEnumerable<RoleSetOverrides> GetRoleSetOverrides(string tag)
        {
            AnnotationGroupReference reference = GetAnnotationGroupReference(tag);
            // Returns an empty sequence, never null, when no reference has the tag.
            return reference == null ? Enumerable.Empty<RoleSetOverrides>() : reference.RoleSetOverrides;
        }

        public bool TryGetRoleOverride(AnnotationGroup grp, AnnotationDefinition annotationDefinition, out RoleSetOverrides roleOverride)
        {
            // Several references may hold the same group under different tags. The first one that
            // holds grp and has an override for the definition wins.
            foreach (AnnotationGroupReference reference in AnnotationGroupReferences)
                if (reference.AnnotationGroup == grp && reference.TryGetRoleOverride(annotationDefinition, out roleOverride))
                    return true;
            roleOverride = null;
            return false;
        }

        #endregion

        #region Copy and synchronisation

        /// <summary>Copies the source aspect's display flag and annotation groups (the target model's groups of the same names).</summary>
        public virtual void CopyFrom(ContentManagementModel targetModel, GeometryAspect geometryAspect)
        {
            // A null source leaves this aspect unchanged.
            if (geometryAspect == null)
                return;
            IsDisplayable = geometryAspect.IsDisplayable;
            foreach (AnnotationGroupReference source in geometryAspect.AnnotationGroupReferences)
            {
                // Groups are looked up by name in the target model. References whose group the
                // target model lacks are skipped, and references already here under other tags are
                // kept. For example, if the source has tags A and B and only A's group exists in
                // the target, only A is copied.
                AnnotationGroup group = source.AnnotationGroup == null ? null : targetModel.GetAnnotationGroup(source.AnnotationGroup.Name);
                if (group != null)
                    AddAnnotationGroupInternal(source.Tag, group).CopyOverridesFrom(targetModel, source);
            }
        }

        private bool m_isDisplayable = true;

        /// <summary>Gets a value indicating whether entities drawn by this aspect are displayed.</summary>
        public bool IsDisplayable { get { return m_isDisplayable; } set { m_isDisplayable = value; } }

        /// <summary>
        /// Runs after the base copy and before the aspect is persisted.
        /// </summary>
        public virtual void OnSyncFrom(IObjectTracker targetObjectSpace, DataSetModel targetModel, IObjectTracker libraryObjectSpace, Entity sourceEntity, Action<INamedEntity> presentationSync)
        {
        }

        public void SyncFrom(IObjectTracker targetObjectSpace, DataSetModel targetModel, IObjectTracker libraryObjectSpace, Entity sourceEntity, Action<INamedEntity> presentationSync)
        {
            GeometryAspect source = sourceEntity as GeometryAspect;
            // A source that is not a GeometryAspect returns before the hook runs and before
            // anything is persisted.
            if (source == null)
                return;
            ContentManagementModel model = targetModel as ContentManagementModel;
            // When the target model is not a ContentManagementModel, nothing is copied, but the
            // hook and PersistChanges still run.
            if (model != null)
                CopyFrom(model, source);
            OnSyncFrom(targetObjectSpace, targetModel, libraryObjectSpace, sourceEntity, presentationSync);
            targetObjectSpace.PersistChanges(this);
        }

        #endregion
    }

    /// <summary>
    /// The aspect that stands for "no geometry aspect": assigning it clears an entity's aspect. It draws nothing and
    /// has no domain class.
    /// </summary>
    public sealed class NullGeometryAspect : GeometryAspect
    {
        /// <summary>
        /// Created on the first read of Instance and reused by every later read.
        /// </summary>
        private static NullGeometryAspect s_instance;

        /// <summary>
        /// The constructor is private, so Instance is the only way to obtain this aspect.
        /// </summary>
        private NullGeometryAspect()
        {
        }

        public static NullGeometryAspect Instance
        {
            get
            {
                if (s_instance == null)
                    s_instance = new NullGeometryAspect();
                return s_instance;
            }
        }

        /// <summary>
        /// A null domain class makes DoesTypeMatchDomainClass false for every type.
        /// </summary>
        public override Type DomainClass { get { return null; } }

        /// <summary>
        /// Applying the empty aspect changes nothing on the entity.
        /// </summary>
        protected override void ApplyGeometryAspectToObject(IObjectTracker objectSpace, FeaturizedEntity entity, ObjectChangeInfo changeInfo, DependencyCycleInfo info)
        {
        }

        public override void SetDefaultTemplatePath(CivilModel model, string value)
        {
        }

        public override void SetDefaultTemplate(CivilModel model, ElementTemplate value)
        {
        }

        public override void SetThreeDTemplatePath(CivilModel model, string value)
        {
        }

        public override void SetThreeDTemplate(CivilModel model, ElementTemplate value)
        {
        }
    }
}
