/*
 * Describes the abstract classes at the root of the model to a lightweight class layer, plus the
 * concrete EntityExtension class. Each binder builds its ModelLightweightClass on the first read
 * of Class and caches it, passing its base binder's Class where it has one, so reading a derived
 * class also builds the chain of bases. Binders for classes with relationship ends register get
 * and set delegates. Each delegate casts the instance, switches on the relationship class name and
 * direction, and returns or replaces one holder (single end) or one list (many end) on the object.
 * A name and direction pair not matched gives null, or is ignored when setting.
 */
using System.Collections;
using Bentley.ECObjects.Schema;
using Bentley.RalmeNo.Objects;

namespace Bentley.RalmeNo.Model.EC
{
    /// <summary>
    /// Binds the abstract Entity class, the root of the model's classes, and the relationship ends every entity keeps:
    /// its driving rule and extensions (forward), the components and rule interests that refer to it and the rules
    /// that mandatorily reference it (backward).
    /// </summary>
    public class ECEntityBinder
    {
        /// <summary>
        /// Name passed to CreateAbstract for this class.
        /// </summary>
        private const string CLASS_Entity = "Entity";
        /// <summary>
        /// Null until Class is first read.
        /// </summary>
        private static ModelLightweightClass m_class;

        /// <summary>
        /// On first read creates the class abstract for Entity with no base, then registers the
        /// holder and list delegates; later reads return the same instance.
        /// </summary>
        public static ModelLightweightClass Class
        {
            get
            {
                if (m_class == null)
                {
                    m_class = ModelLightweightClass.CreateAbstract<Entity>(CLASS_Entity);
                    m_class.SetObjectHolderDelegates(SetObjectHolder, GetObjectHolder);
                    m_class.SetObjectListDelegates(SetObjectList, GetObjectList);
                }
                return m_class;
            }
        }

        /// <summary>
        /// Returns the holder of a single-valued end: the driving rule when the relationship is
        /// read forward, and the component that embeds the entity when it is read backward. Any
        /// other name or direction gives null.
        /// </summary>
        private static IObjectHolder GetObjectHolder(object instance, DirectedRelationship relation)
        {
            // The cast throws if the instance is not an Entity, so the layer must call this only
            // with entities.
            Entity entity = (Entity)instance;
            // Matching is by relationship class name, so a name not listed falls through to null.
            switch (relation.RelationshipClass.Name)
            {
                // Only the forward direction maps here; a backward read of the same relationship
                // breaks out and returns null.
                case Constants.REL_Entity__EnhancedRule_DrivingRule:
                    if (relation.RelatedDirection == RelatedInstanceDirection.Forward)
                        return entity.DrivingRuleHolder;
                    break;
                // The embedding component is reached backward, from the entity to the component.
                case "Component__Entity_Embedding":
                    if (relation.RelatedDirection == RelatedInstanceDirection.Backward)
                        return entity.EmbeddingComponentHolder;
                    break;
            }
            return null;
        }

        /// <summary>
        /// Stores the holder in the field GetObjectHolder reads for the same name and direction, so
        /// a holder set here is what the getter returns; other pairs are ignored without error.
        /// </summary>
        private static void SetObjectHolder(object instance, DirectedRelationship relation, IObjectHolder holder)
        {
            Entity entity = (Entity)instance;
            switch (relation.RelationshipClass.Name)
            {
                case Constants.REL_Entity__EnhancedRule_DrivingRule:
                    if (relation.RelatedDirection == RelatedInstanceDirection.Forward)
                        entity.DrivingRuleHolder = holder;
                    break;
                case "Component__Entity_Embedding":
                    if (relation.RelatedDirection == RelatedInstanceDirection.Backward)
                        entity.EmbeddingComponentHolder = holder;
                    break;
            }
        }

        /// <summary>
        /// Returns the list of a many-valued end: extensions when read forward; when read backward,
        /// the components that refer to or hold the entity, the rule interests that refer to it and
        /// the rules that mandatorily reference it. For example, Component__Entity_Holding read
        /// forward gives null, and read backward gives HoldingComponentsList.
        /// </summary>
        private static IList GetObjectList(object instance, DirectedRelationship relation)
        {
            Entity entity = (Entity)instance;
            // The direction is worked out once, and each case picks its side with a conditional.
            bool forward = relation.RelatedDirection == RelatedInstanceDirection.Forward;
            switch (relation.RelationshipClass.Name)
            {
                case "Entity__EntityExtension":
                    return forward ? entity.EntityExtensionsList : null;
                case "Component__Entity_Referencing":
                    return forward ? null : entity.ReferencingComponentsList;
                case "Component__Entity_Holding":
                    return forward ? null : entity.HoldingComponentsList;
                case "RuleInterest__Entity_Referencing":
                    return forward ? null : entity.ReferencingRuleInterestList;
                case "Rule__Entity_MandatoryReference":
                    return forward ? null : entity.MandatoryImpactingRuleList;
            }
            return null;
        }

        /// <summary>
        /// Replaces the list field by the same mapping GetObjectList uses; a list given for the
        /// other direction, such as Entity__EntityExtension read backward, is dropped.
        /// </summary>
        private static void SetObjectList(object instance, DirectedRelationship relation, IList list)
        {
            Entity entity = (Entity)instance;
            bool forward = relation.RelatedDirection == RelatedInstanceDirection.Forward;
            switch (relation.RelationshipClass.Name)
            {
                case "Entity__EntityExtension":
                    if (forward) entity.EntityExtensionsList = list;
                    break;
                case "Component__Entity_Referencing":
                    if (!forward) entity.ReferencingComponentsList = list;
                    break;
                case "Component__Entity_Holding":
                    if (!forward) entity.HoldingComponentsList = list;
                    break;
                case "RuleInterest__Entity_Referencing":
                    if (!forward) entity.ReferencingRuleInterestList = list;
                    break;
                case "Rule__Entity_MandatoryReference":
                    if (!forward) entity.MandatoryImpactingRuleList = list;
                    break;
            }
        }
    }

    /// <summary>Binds the abstract NamedEntity class (an entity with a name in a name set).</summary>
    public class ECNamedEntityBinder
    {
        private const string CLASS_NamedEntity = "NamedEntity";
        private static ModelLightweightClass m_class;

        /// <summary>
        /// Builds NamedEntity with Entity's class as its base and registers no delegates of its
        /// own.
        /// </summary>
        public static ModelLightweightClass Class
        {
            get
            {
                // Reading ECEntityBinder.Class here builds the base first if it does not exist
                // yet.
                if (m_class == null)
                    m_class = ModelLightweightClass.CreateAbstract<NamedEntity>(CLASS_NamedEntity, ECEntityBinder.Class);
                return m_class;
            }
        }
    }

    /// <summary>Binds the abstract NamedEntityReferenced class (a named entity its name set refers to).</summary>
    public class ECNamedEntityReferencedBinder
    {
        private const string CLASS_NamedEntityReferenced = "NamedEntityReferenced";
        private static ModelLightweightClass m_class;

        public static ModelLightweightClass Class
        {
            get
            {
                if (m_class == null)
                {
                    // Its base is NamedEntity, which makes the chain NamedEntityReferenced,
                    // NamedEntity, Entity.
                    m_class = ModelLightweightClass.CreateAbstract<NamedEntityReferenced>(CLASS_NamedEntityReferenced, ECNamedEntityBinder.Class);
                    m_class.SetObjectHolderDelegates(SetObjectHolder, GetObjectHolder);
                }
                return m_class;
            }
        }

        /// <summary>
        /// Gives the name-set holder only for the backward read of the referencing relationship.
        /// The cast is to NamedEntity because the holder field is kept there.
        /// </summary>
        private static IObjectHolder GetObjectHolder(object instance, DirectedRelationship relation)
        {
            if (relation.RelationshipClass.Name == "NamedEntitySetReferencing__NamedEntityReferenced" && relation.RelatedDirection == RelatedInstanceDirection.Backward)
                return ((NamedEntity)instance).NamedEntitySetHolder;
            return null;
        }

        /// <summary>
        /// Sets the same NamedEntitySetHolder field the getter reads, under the same single
        /// condition.
        /// </summary>
        private static void SetObjectHolder(object instance, DirectedRelationship relation, IObjectHolder holder)
        {
            if (relation.RelationshipClass.Name == "NamedEntitySetReferencing__NamedEntityReferenced" && relation.RelatedDirection == RelatedInstanceDirection.Backward)
                ((NamedEntity)instance).NamedEntitySetHolder = holder;
        }
    }

    /// <summary>Binds the abstract NamedEntityEmbedded class (a named entity embedded in its name set).</summary>
    public class ECNamedEntityEmbeddedBinder
    {
        private const string CLASS_NamedEntityEmbedded = "NamedEntityEmbedded";
        private static ModelLightweightClass m_class;

        public static ModelLightweightClass Class
        {
            get
            {
                if (m_class == null)
                {
                    m_class = ModelLightweightClass.CreateAbstract<NamedEntityEmbedded>(CLASS_NamedEntityEmbedded, ECNamedEntityBinder.Class);
                    m_class.SetObjectHolderDelegates(SetObjectHolder, GetObjectHolder);
                }
                return m_class;
            }
        }

        /// <summary>
        /// Uses the same NamedEntitySetHolder field as the referenced binder, but under the
        /// embedding relationship. Each binder answers only its own relationship name, so one field
        /// serves both kinds.
        /// </summary>
        private static IObjectHolder GetObjectHolder(object instance, DirectedRelationship relation)
        {
            if (relation.RelationshipClass.Name == "NamedEntitySetEmbedding__NamedEntityEmbedded" && relation.RelatedDirection == RelatedInstanceDirection.Backward)
                return ((NamedEntity)instance).NamedEntitySetHolder;
            return null;
        }

        private static void SetObjectHolder(object instance, DirectedRelationship relation, IObjectHolder holder)
        {
            if (relation.RelationshipClass.Name == "NamedEntitySetEmbedding__NamedEntityEmbedded" && relation.RelatedDirection == RelatedInstanceDirection.Backward)
                ((NamedEntity)instance).NamedEntitySetHolder = holder;
        }
    }

    /// <summary>
    /// Binds the abstract FeaturizedEntity class: its geometry aspect and object settings rules, what it represents
    /// and what represents it, and its annotation processing groups.
    /// </summary>
    public partial class ECFeaturizedEntityBinder
    {
        private const string CLASS_FeaturizedEntity = "FeaturizedEntity";
        /// <summary>
        /// A named constant because holder and list delegates both use it: read forward it gives
        /// the entity this one represents, read backward the list of entities that represent it.
        /// </summary>
        private const string REL_IsRepresentationOf = "FeaturizedEntity__FeaturizedEntity_IsRepresentationOf";
        private static ModelLightweightClass m_class;

        public static ModelLightweightClass Class
        {
            get
            {
                if (m_class == null)
                {
                    // Based on NamedEntityReferenced, so a featurized entity's class chain runs
                    // through NamedEntity to Entity.
                    m_class = ModelLightweightClass.CreateAbstract<FeaturizedEntity>(CLASS_FeaturizedEntity, ECNamedEntityReferencedBinder.Class);
                    m_class.SetObjectHolderDelegates(SetObjectHolder, GetObjectHolder);
                    m_class.SetObjectListDelegates(SetObjectList, GetObjectList);
                }
                return m_class;
            }
        }

        /// <summary>
        /// All three holders exist only in the forward direction; a backward read of any of them
        /// gives null.
        /// </summary>
        private static IObjectHolder GetObjectHolder(object instance, DirectedRelationship relation)
        {
            FeaturizedEntity entity = (FeaturizedEntity)instance;
            bool forward = relation.RelatedDirection == RelatedInstanceDirection.Forward;
            switch (relation.RelationshipClass.Name)
            {
                case "FeaturizedEntity__GeometryAspectRule":
                    return forward ? entity.GeometryAspectRuleHolder : null;
                case "FeaturizedEntity__ObjectSettingsRule":
                    return forward ? entity.ObjectSettingsRuleHolder : null;
                case REL_IsRepresentationOf:
                    return forward ? entity.RepresentationOfHolder : null;
            }
            return null;
        }

        /// <summary>
        /// A backward direction returns at once, so none of the three holders can be set from the
        /// backward side.
        /// </summary>
        private static void SetObjectHolder(object instance, DirectedRelationship relation, IObjectHolder holder)
        {
            FeaturizedEntity entity = (FeaturizedEntity)instance;
            if (relation.RelatedDirection != RelatedInstanceDirection.Forward)
                return;
            switch (relation.RelationshipClass.Name)
            {
                case "FeaturizedEntity__GeometryAspectRule":
                    entity.GeometryAspectRuleHolder = holder;
                    break;
                case "FeaturizedEntity__ObjectSettingsRule":
                    entity.ObjectSettingsRuleHolder = holder;
                    break;
                case REL_IsRepresentationOf:
                    entity.RepresentationOfHolder = holder;
                    break;
            }
        }

        /// <summary>
        /// Lists exist only in the backward direction: the entities that represent this one and the
        /// annotation processing groups that take it; forward reads give null.
        /// </summary>
        private static IList GetObjectList(object instance, DirectedRelationship relation)
        {
            FeaturizedEntity entity = (FeaturizedEntity)instance;
            if (relation.RelatedDirection != RelatedInstanceDirection.Backward)
                return null;
            switch (relation.RelationshipClass.Name)
            {
                case REL_IsRepresentationOf:
                    return entity.RepresentationList;
                case "AnnotationProcessingGroup__FeaturizedEntity":
                    return entity.AnnotationProcessingGroupList;
            }
            return null;
        }

        /// <summary>
        /// Mirrors GetObjectList: only backward lists are stored, and other names are ignored.
        /// </summary>
        private static void SetObjectList(object instance, DirectedRelationship relation, IList list)
        {
            FeaturizedEntity entity = (FeaturizedEntity)instance;
            if (relation.RelatedDirection != RelatedInstanceDirection.Backward)
                return;
            switch (relation.RelationshipClass.Name)
            {
                case REL_IsRepresentationOf:
                    entity.RepresentationList = list;
                    break;
                case "AnnotationProcessingGroup__FeaturizedEntity":
                    entity.AnnotationProcessingGroupList = list;
                    break;
            }
        }
    }

    /// <summary>Binds the abstract EnhancedRule class, the base of the model's rules (the object space sets and reads a rule's instance id through it).</summary>
    public class ECEnhancedRuleBinder
    {
        private const string CLASS_EnhancedRule = "EnhancedRule";
        private static ModelLightweightClass m_class;

        public static ModelLightweightClass Class
        {
            get
            {
                if (m_class == null)
                {
                    // The instance id delegates let the layer write an id into a rule through
                    // SetInstanceId and read it back through InstanceId; both lambdas cast, so
                    // they take only EnhancedRule instances.
                    m_class = ModelLightweightClass.CreateAbstract<EnhancedRule>(CLASS_EnhancedRule);
                    m_class.SetInstanceIdDelegates((instance, instanceId) => ((EnhancedRule)instance).SetInstanceId(instanceId), instance => ((EnhancedRule)instance).InstanceId);
                }
                return m_class;
            }
        }
    }

    /// <summary>Binds the abstract RuleInterest class (an interest of a rule in an entity).</summary>
    public class ECRuleInterestBinder
    {
        private const string CLASS_RuleInterest = "RuleInterest";
        private static ModelLightweightClass m_class;

        public static ModelLightweightClass Class
        {
            get
            {
                if (m_class == null)
                {
                    // Created with no base class, like Entity; only holder delegates are
                    // registered.
                    m_class = ModelLightweightClass.CreateAbstract<RuleInterest>(CLASS_RuleInterest);
                    m_class.SetObjectHolderDelegates(SetObjectHolder, GetObjectHolder);
                }
                return m_class;
            }
        }

        /// <summary>
        /// Forward gives the referenced entity. Backward gives the rule that has this interest as a
        /// not-mandatory reference for external use, or as an ordered one, each kept in its own
        /// holder.
        /// </summary>
        private static IObjectHolder GetObjectHolder(object instance, DirectedRelationship relation)
        {
            RuleInterest interest = (RuleInterest)instance;
            bool forward = relation.RelatedDirection == RelatedInstanceDirection.Forward;
            switch (relation.RelationshipClass.Name)
            {
                case "RuleInterest__Entity_Referencing":
                    return forward ? interest.ReferencedObjectHolder : null;
                case "Rule__RuleInterest_NotMandatoryReferenceForExternal":
                    return forward ? null : interest.RuleNotMandatoryReferenceForExternalHolder;
                case "Rule__RuleInterest_OrderedNotMandatoryReferencesForExternal":
                    return forward ? null : interest.RuleOrderedNotMandatoryReferenceForExternalHolder;
            }
            return null;
        }

        /// <summary>
        /// Stores each holder only for the direction its getter reads; a holder given for the other
        /// direction is dropped.
        /// </summary>
        private static void SetObjectHolder(object instance, DirectedRelationship relation, IObjectHolder holder)
        {
            RuleInterest interest = (RuleInterest)instance;
            bool forward = relation.RelatedDirection == RelatedInstanceDirection.Forward;
            switch (relation.RelationshipClass.Name)
            {
                case "RuleInterest__Entity_Referencing":
                    if (forward) interest.ReferencedObjectHolder = holder;
                    break;
                case "Rule__RuleInterest_NotMandatoryReferenceForExternal":
                    if (!forward) interest.RuleNotMandatoryReferenceForExternalHolder = holder;
                    break;
                case "Rule__RuleInterest_OrderedNotMandatoryReferencesForExternal":
                    if (!forward) interest.RuleOrderedNotMandatoryReferenceForExternalHolder = holder;
                    break;
            }
        }
    }

    /// <summary>Binds the EntityExtension class (the XML extensions an entity embeds).</summary>
    public class ECEntityExtensionBinder
    {
        private const string CLASS_EntityExtension = "EntityExtension";
        private static ModelLightweightClass m_class;

        public static ModelLightweightClass Class
        {
            get
            {
                // Create rather than CreateAbstract, with EntityExtension.Create passed as the
                // factory; it is the only concrete class these binders describe, so the layer can
                // make new instances of it.
                if (m_class == null)
                    m_class = ModelLightweightClass.Create<EntityExtension>(CLASS_EntityExtension, EntityExtension.Create);
                return m_class;
            }
        }
    }

    /// <summary>Binds the abstract FeatureNameSet class (a referencing name set of features).</summary>
    public class ECFeatureNameSetBinder
    {
        private const string CLASS_FeatureNameSet = "FeatureNameSet";
        private static ModelLightweightClass m_class;

        public static ModelLightweightClass Class
        {
            get
            {
                // Its base is the referencing name-set binder's class, and it registers no
                // delegates of its own.
                if (m_class == null)
                    m_class = ModelLightweightClass.CreateAbstract<FeatureNameSet>(CLASS_FeatureNameSet, ECNamedEntitySetReferencingBinder.Class);
                return m_class;
            }
        }
    }
}
