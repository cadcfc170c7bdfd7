/*
 * Builds the lightweight model classes for the content-management types. Each binder creates its
 * class on the first read of Class and caches it in a static field, giving the class name, its
 * base class and a factory for empty instances. Binders whose types take part in relationships
 * also register holder or list delegates. These take an instance and a directed relationship and
 * hand back or replace the matching field of that instance. They return null, or change nothing,
 * for any other relationship or for the reverse direction.
 */
using System.Collections;
using Bentley.ECObjects.Schema;
using Bentley.RalmeNo.Model.EC;
using Bentley.RalmeNo.Objects;

namespace Bentley.RalmeNo.ContentManagementModel.EC
{
    /// <summary>Binds the ObjectSettingsNameSet class (the model's ObjectSettings entries by name).</summary>
    public class ECObjectSettingsNameSetBinder
    {
        private const string CLASS_ObjectSettingsNameSet = "ObjectSettingsNameSet";
        /// <summary>
        /// Null until Class is first read; after that, every read returns the same instance.
        /// </summary>
        private static ModelLightweightClass m_class;

        public static ModelLightweightClass Class
        {
            get
            {
                // Name sets derive from the named-entity-set-embedding class, and the lambda makes
                // empty instances through each type's Create.
                if (m_class == null)
                    m_class = ModelLightweightClass.Create<ObjectSettingsNameSet>(CLASS_ObjectSettingsNameSet, ECClassBinder<ECNamedEntitySetEmbeddingBinder>.Class, () => ObjectSettingsNameSet.Create());
                return m_class;
            }
        }
    }

    /// <summary>Binds the RoleNameSet class (the model's Role entries by name).</summary>
    public class ECRoleNameSetBinder
    {
        private const string CLASS_RoleNameSet = "RoleNameSet";
        private static ModelLightweightClass m_class;

        public static ModelLightweightClass Class
        {
            get
            {
                // Same lazy pattern as the object-settings binder, with its own cache field, so
                // each name set gets a separate class.
                if (m_class == null)
                    m_class = ModelLightweightClass.Create<RoleNameSet>(CLASS_RoleNameSet, ECClassBinder<ECNamedEntitySetEmbeddingBinder>.Class, () => RoleNameSet.Create());
                return m_class;
            }
        }
    }

    /// <summary>Binds the AnnotationGroupNameSet class (the model's AnnotationGroup entries by name).</summary>
    public class ECAnnotationGroupNameSetBinder
    {
        private const string CLASS_AnnotationGroupNameSet = "AnnotationGroupNameSet";
        private static ModelLightweightClass m_class;

        public static ModelLightweightClass Class
        {
            get
            {
                if (m_class == null)
                    m_class = ModelLightweightClass.Create<AnnotationGroupNameSet>(CLASS_AnnotationGroupNameSet, ECClassBinder<ECNamedEntitySetEmbeddingBinder>.Class, () => AnnotationGroupNameSet.Create());
                return m_class;
            }
        }
    }

    /// <summary>Binds the AnnotationDefinitionNameSet class (the model's AnnotationDefinition entries by name).</summary>
    public class ECAnnotationDefinitionNameSetBinder
    {
        private const string CLASS_AnnotationDefinitionNameSet = "AnnotationDefinitionNameSet";
        private static ModelLightweightClass m_class;

        public static ModelLightweightClass Class
        {
            get
            {
                if (m_class == null)
                    m_class = ModelLightweightClass.Create<AnnotationDefinitionNameSet>(CLASS_AnnotationDefinitionNameSet, ECClassBinder<ECNamedEntitySetEmbeddingBinder>.Class, () => AnnotationDefinitionNameSet.Create());
                return m_class;
            }
        }
    }

    /// <summary>Binds the LabelDefinitionNameSet class (the model's LabelDefinition entries by name).</summary>
    public class ECLabelDefinitionNameSetBinder
    {
        private const string CLASS_LabelDefinitionNameSet = "LabelDefinitionNameSet";
        private static ModelLightweightClass m_class;

        public static ModelLightweightClass Class
        {
            get
            {
                // Like the other name-set binders, this one registers no delegates, so these sets
                // bind no relationships here.
                if (m_class == null)
                    m_class = ModelLightweightClass.Create<LabelDefinitionNameSet>(CLASS_LabelDefinitionNameSet, ECClassBinder<ECNamedEntitySetEmbeddingBinder>.Class, () => LabelDefinitionNameSet.Create());
                return m_class;
            }
        }
    }

    /// <summary>Binds the AnnotationDefinition class and its parent category (Category___AnnotationDefinition).</summary>
    public class ECAnnotationDefinitionBinder
    {
        private const string CLASS_AnnotationDefinition = "AnnotationDefinition";
        /// <summary>
        /// Cached after the first read of Class, so SetObjectHolderDelegates runs only once for
        /// this class.
        /// </summary>
        private static ModelLightweightClass m_class;

        public static ModelLightweightClass Class
        {
            get
            {
                if (m_class == null)
                {
                    // Definitions derive from the named-entity-embedded class, and the factory is
                    // the type's Create method group rather than a lambda.
                    m_class = ModelLightweightClass.Create<AnnotationDefinition>(CLASS_AnnotationDefinition, ECNamedEntityEmbeddedBinder.Class, AnnotationDefinition.Create);
                    // The setter comes first, then the getter; together they expose the parent
                    // category holder for Category__AnnotationDefinition.
                    m_class.SetObjectHolderDelegates(SetObjectHolder, GetObjectHolder);
                }
                return m_class;
            }
        }

        private static IObjectHolder GetObjectHolder(object instance, DirectedRelationship relation)
        {
            // Only the forward direction of Category__AnnotationDefinition maps to the parent
            // holder; any other relationship gets null, as this class keeps no holder for it.
            if (relation.RelationshipClass.Name == Constants.REL_Category__AnnotationDefinition && relation.RelatedDirection == RelatedInstanceDirection.Forward)
                return ((AnnotationDefinition)instance).ParentCategoryHolder;
            return null;
        }

        private static void SetObjectHolder(object instance, DirectedRelationship relation, IObjectHolder holder)
        {
            // Replacing the field means the definition reads its parent category from the supplied
            // holder from then on; other relationships leave it untouched.
            if (relation.RelationshipClass.Name == Constants.REL_Category__AnnotationDefinition && relation.RelatedDirection == RelatedInstanceDirection.Forward)
                ((AnnotationDefinition)instance).ParentCategoryHolder = holder;
        }
    }

    /// <summary>Binds the LabelDefinition class and its parent category (Category___LabelDefinition).</summary>
    public class ECLabelDefinitionBinder
    {
        private const string CLASS_LabelDefinition = "LabelDefinition";
        private static ModelLightweightClass m_class;

        public static ModelLightweightClass Class
        {
            get
            {
                if (m_class == null)
                {
                    // Labels follow the definition binder's shape, with their own relationship
                    // name.
                    m_class = ModelLightweightClass.Create<LabelDefinition>(CLASS_LabelDefinition, ECNamedEntityEmbeddedBinder.Class, LabelDefinition.Create);
                    m_class.SetObjectHolderDelegates(SetObjectHolder, GetObjectHolder);
                }
                return m_class;
            }
        }

        private static IObjectHolder GetObjectHolder(object instance, DirectedRelationship relation)
        {
            // Forward Category__LabelDefinition gives the parent holder; any other relationship,
            // or the reverse direction, gives null.
            if (relation.RelationshipClass.Name == Constants.REL_Category__LabelDefinition && relation.RelatedDirection == RelatedInstanceDirection.Forward)
                return ((LabelDefinition)instance).ParentCategoryHolder;
            return null;
        }

        private static void SetObjectHolder(object instance, DirectedRelationship relation, IObjectHolder holder)
        {
            // A holder for any other relationship is dropped, so the label keeps its current
            // parent holder.
            if (relation.RelationshipClass.Name == Constants.REL_Category__LabelDefinition && relation.RelatedDirection == RelatedInstanceDirection.Forward)
                ((LabelDefinition)instance).ParentCategoryHolder = holder;
        }
    }

    /// <summary>Binds the AnnotationGroup class: its parent category and its role sets (AnnotationGroup__RoleSet).</summary>
    public class ECAnnotationGroupBinder
    {
        private const string CLASS_AnnotationGroup = "AnnotationGroup";
        /// <summary>
        /// Cached so the holder and list delegates are each registered once.
        /// </summary>
        private static ModelLightweightClass m_class;

        public static ModelLightweightClass Class
        {
            get
            {
                if (m_class == null)
                {
                    m_class = ModelLightweightClass.Create<AnnotationGroup>(CLASS_AnnotationGroup, ECNamedEntityEmbeddedBinder.Class, AnnotationGroup.Create);
                    m_class.SetObjectHolderDelegates(SetObjectHolder, GetObjectHolder);
                    // Groups also register list delegates, for their role sets.
                    m_class.SetObjectListDelegates(SetObjectList, GetObjectList);
                }
                return m_class;
            }
        }

        private static IObjectHolder GetObjectHolder(object instance, DirectedRelationship relation)
        {
            // The parent category comes only through forward Category__AnnotationGroup; other
            // relationships give null.
            if (relation.RelationshipClass.Name == Constants.REL_Category__AnnotationGroup && relation.RelatedDirection == RelatedInstanceDirection.Forward)
                return ((AnnotationGroup)instance).ParentCategoryHolder;
            return null;
        }

        private static void SetObjectHolder(object instance, DirectedRelationship relation, IObjectHolder holder)
        {
            if (relation.RelationshipClass.Name == Constants.REL_Category__AnnotationGroup && relation.RelatedDirection == RelatedInstanceDirection.Forward)
                ((AnnotationGroup)instance).ParentCategoryHolder = holder;
        }

        private static IList GetObjectList(object instance, DirectedRelationship relation)
        {
            // The forward AnnotationGroup__RoleSet relationship maps to RoleSetsList; anything
            // else gives null.
            if (relation.RelationshipClass.Name == Constants.REL_AnnotationGroup__RoleSet && relation.RelatedDirection == RelatedInstanceDirection.Forward)
                return ((AnnotationGroup)instance).RoleSetsList;
            return null;
        }

        private static void SetObjectList(object instance, DirectedRelationship relation, IList list)
        {
            // Swapping the list makes the group keep its role sets in the list the caller
            // supplies.
            if (relation.RelationshipClass.Name == Constants.REL_AnnotationGroup__RoleSet && relation.RelatedDirection == RelatedInstanceDirection.Forward)
                ((AnnotationGroup)instance).RoleSetsList = list;
        }
    }

    /// <summary>Binds the AnnotationProcessingGroup class: its group, roles, entities and annotations.</summary>
    public class ECAnnotationProcessingGroupBinder
    {
        private const string CLASS_AnnotationProcessingGroup = "AnnotationProcessingGroup";
        private static ModelLightweightClass m_class;

        public static ModelLightweightClass Class
        {
            get
            {
                if (m_class == null)
                {
                    // Processing groups derive from the plain entity class, matching
                    // AnnotationProcessingGroup's Entity base.
                    m_class = ModelLightweightClass.Create<AnnotationProcessingGroup>(CLASS_AnnotationProcessingGroup, ECEntityBinder.Class, AnnotationProcessingGroup.Create);
                    m_class.SetObjectHolderDelegates(SetObjectHolder, GetObjectHolder);
                    m_class.SetObjectListDelegates(SetObjectList, GetObjectList);
                }
                return m_class;
            }
        }

        private static IObjectHolder GetObjectHolder(object instance, DirectedRelationship relation)
        {
            // Only the forward link to the annotation group uses a holder; the three collections
            // go through the list delegates.
            if (relation.RelationshipClass.Name == Constants.REL_AnnotationProcessingGroup__AnnotationGroup && relation.RelatedDirection == RelatedInstanceDirection.Forward)
                return ((AnnotationProcessingGroup)instance).AnnotationGroupHolder;
            return null;
        }

        private static void SetObjectHolder(object instance, DirectedRelationship relation, IObjectHolder holder)
        {
            if (relation.RelationshipClass.Name == Constants.REL_AnnotationProcessingGroup__AnnotationGroup && relation.RelatedDirection == RelatedInstanceDirection.Forward)
                ((AnnotationProcessingGroup)instance).AnnotationGroupHolder = holder;
        }

        private static IList GetObjectList(object instance, DirectedRelationship relation)
        {
            // The cast expects an AnnotationProcessingGroup; any other type throws an
            // InvalidCastException.
            AnnotationProcessingGroup group = (AnnotationProcessingGroup)instance;
            // Reverse directions are rejected before the switch, so every list relationship here
            // is forward-only.
            if (relation.RelatedDirection != RelatedInstanceDirection.Forward)
                return null;
            // Names are compared with switch cases, so the Constants values must be compile-time
            // constants; an unknown name falls through to null.
            switch (relation.RelationshipClass.Name)
            {
                case Constants.REL_AnnotationProcessingGroup__FeaturizedEntity:
                    return group.FeaturizedEntitiesList;
                case Constants.REL_AnnotationProcessingGroup__Role:
                    return group.RolesList;
                case Constants.REL_AnnotationProcessingGroup__Annotation:
                    return group.AnnotationsList;
            }
            return null;
        }

        private static void SetObjectList(object instance, DirectedRelationship relation, IList list)
        {
            AnnotationProcessingGroup group = (AnnotationProcessingGroup)instance;
            // As in the getter, a reverse direction changes nothing.
            if (relation.RelatedDirection != RelatedInstanceDirection.Forward)
                return;
            // An unknown relationship name matches no case, and the supplied list is not stored.
            switch (relation.RelationshipClass.Name)
            {
                case Constants.REL_AnnotationProcessingGroup__FeaturizedEntity:
                    // After this, FeaturizedEntities enumerates the supplied list, casting its
                    // items to FeaturizedEntity.
                    group.FeaturizedEntitiesList = list;
                    break;
                case Constants.REL_AnnotationProcessingGroup__Role:
                    group.RolesList = list;
                    break;
                case Constants.REL_AnnotationProcessingGroup__Annotation:
                    group.AnnotationsList = list;
                    break;
            }
        }
    }
}
