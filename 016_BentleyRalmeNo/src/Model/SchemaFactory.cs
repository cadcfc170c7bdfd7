/*
 * Builds the "Base" EC schema, revision 54.0, in three steps that must run in this order. First it
 * adds four lightweight struct classes for bool, string, file-system and integer entries and tags
 * the matching .NET entry types with their EC classes. Next it adds the entity, rule, component
 * and model classes. Last it creates the relationship classes between them and sets constraint
 * flags on each relationship or on one of its ends. The struct properties are served by static
 * getter and setter callbacks at the end of the class. Each callback finds the entry object behind
 * the property's container and uses an EntryPropertyData tag to decide which field to read or
 * write.
 */
using System;
using System.ComponentModel;
using System.Text;
using System.Xml.Serialization;

using Bentley.RalmeNo.DomainModel;
using static Bentley.RalmeNo.DomainModel.DomainSchemaBuilder;

using Bentley.RalmeNo.Model.EC;

using Bentley.RalmeNo.Objects;

using Bentley.ECObjects;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Lightweight;
using Bentley.ECObjects.Schema;
using Bentley.ECObjects.Standards;

namespace Bentley.RalmeNo.Model
    {
    /// <summary>
    /// Schema builder for the base schema; all of its work happens in the static Initialize,
    /// reached through the InitializeSchema override.
    /// </summary>
    public class SchemaFactory : CivilSchemaBuilder
        {
        /// <summary>
        /// Passes the schema name and the static revision to the base builder. Static fields are
        /// initialized before any instance exists, so declaring BASE_SCHEMA_REVISION at the end of
        /// the class is harmless.
        /// </summary>
        internal SchemaFactory() :
            base("Base", BASE_SCHEMA_REVISION)
            {
            }

        #region ECSchemaFactory

        /// <summary>
        /// Hands the schema object held by the base builder to the static Initialize, so the schema
        /// contents are defined in one place.
        /// </summary>
        protected override void InitializeSchema()
            {
            SchemaFactory.Initialize (Schema);
            }

        /// <summary>
        /// Fills the given schema in a fixed order. Struct classes are added before their names are
        /// looked up with GetClass, and every class is registered before any relationship names it
        /// as a source or target.
        /// </summary>
        static void Initialize (IECSchema schema)
            {
			// Attaches a DisplayOptions custom attribute, built with true, to the schema itself
			// before any class is added.
			schema.SetCustomAttribute(new DisplayOptions(true).CreatePopulatedCustomAttributeInstance());
            #region ECSchemaLightweightInitialization

            // One type object per primitive kind, each pairing a static getter with a static
            // setter. These objects are shared by every property of that kind. The IsFrozen
            // property of all three entry kinds therefore goes through GetBool and SetBool.
            var boolType = new LightweightBooleanType (SchemaFactory.GetBool, SchemaFactory.SetBool);
            var stringType = new LightweightStringType (SchemaFactory.GetString, SchemaFactory.SetString);
            var intType = new LightweightInt32Type (SchemaFactory.GetInt, SchemaFactory.SetInt);

            // Each struct class is named after the .NET entry type's Name, so the GetClass lookups
            // further down find it by the same string. The third argument of each property is the
            // EntryPropertyData tag that the callbacks switch on.
            var BoolEntry = new Bentley.ECObjects.Lightweight.LightweightClass(typeof (Bentley.RalmeNo.Objects.BoolEntry).Name,  isStruct: true)
                {
                new LightweightProperty ("Value", boolType, EntryPropertyData.BoolTypeValue),
                new LightweightProperty ("IsFrozen", boolType, EntryPropertyData.IsFrozen),
                };
                
            // Same layout as the bool entry. Value uses the string callbacks, while IsFrozen still
            // uses the bool ones.
            var StringEntry = new Bentley.ECObjects.Lightweight.LightweightClass(typeof (Bentley.RalmeNo.Objects.StringEntry).Name,  isStruct: true)
                {
                new LightweightProperty ("Value", stringType, EntryPropertyData.StringTypeValue),
                new LightweightProperty ("IsFrozen", boolType, EntryPropertyData.IsFrozen),
                };
                
            // Lists no properties of its own. Instead, the StringEntry class built just above is
            // passed as its second argument.
            var FileSystemEntry = new Bentley.ECObjects.Lightweight.LightweightClass(typeof (Bentley.RalmeNo.Objects.FileSystemEntry).Name,  StringEntry,  isStruct: true);
                
            // Same layout as the other entries. Value is tagged IntegerTypeValue, so only GetInt
            // and SetInt can read or write it.
            var IntegerEntry = new Bentley.ECObjects.Lightweight.LightweightClass(typeof (Bentley.RalmeNo.Objects.IntegerEntry).Name,  isStruct: true)
                {
                new LightweightProperty ("Value", intType, EntryPropertyData.IntegerTypeValue),
                new LightweightProperty ("IsFrozen", boolType, EntryPropertyData.IsFrozen),
                };

            // A single serializer instance, named by the string given here, is applied to all four
            // struct classes, so they share one custom serialization.
            var structSerializer = new Bentley.ECObjects.Standards.CustomStructSerializer ("cipValueStruct");
            structSerializer.ApplyTo(BoolEntry);
            structSerializer.ApplyTo(StringEntry);
            structSerializer.ApplyTo(FileSystemEntry);
            structSerializer.ApplyTo(IntegerEntry);

            // The classes must be in the schema before the GetClass calls below, because those
            // calls look the classes up by the .NET type name.
            schema.AddClass (BoolEntry);
            schema.AddClass(StringEntry);
            schema.AddClass(FileSystemEntry);
            schema.AddClass(IntegerEntry);

            // Adds an EntryClassAttribute at run time to each .NET entry type, carrying the EC
            // class just added. Code that inspects the type through TypeDescriptor can then reach
            // its schema class. The attribute is registered for the whole process, not just for
            // this schema object.
            TypeDescriptor.AddAttributes (typeof (Bentley.RalmeNo.Objects.BoolEntry), new EntryClassAttribute(schema.GetClass (typeof (Bentley.RalmeNo.Objects.BoolEntry).Name)));
            TypeDescriptor.AddAttributes (typeof (Bentley.RalmeNo.Objects.StringEntry), new EntryClassAttribute (schema.GetClass (typeof (Bentley.RalmeNo.Objects.StringEntry).Name)));
            TypeDescriptor.AddAttributes (typeof (Bentley.RalmeNo.Objects.FileSystemEntry), new EntryClassAttribute (schema.GetClass (typeof (Bentley.RalmeNo.Objects.FileSystemEntry).Name)));
            TypeDescriptor.AddAttributes (typeof (Bentley.RalmeNo.Objects.IntegerEntry), new EntryClassAttribute (schema.GetClass (typeof (Bentley.RalmeNo.Objects.IntegerEntry).Name)));

            // Two registration styles alternate from here on. Generic binders receive the schema
            // through Initialize, while other binders expose a Class that is added directly. The
            // relationship section later reads ECClassBinder<...>.Class for many of these, so this
            // block has to come first.
            ECClassBinder<ECEntityBinder>.Initialize(schema);
            schema.AddClass(ECEntityExtensionBinder.Class);
            schema.AddClass(ECImplicitDgnEntityBaseBinder.Class);
            schema.AddClass(ECElementTemplateBinder.Class);
            schema.AddClass(ECDimensionStyleBinder.Class);
            schema.AddClass(ECDgnTextStyleBinder.Class);
            schema.AddClass(ECRootFileBinder.Class);
            schema.AddClass (ECNamedEntityBinder.Class);
            ECClassBinder<ECNamedEntityReferencedBinder>.Initialize(schema);
            ECClassBinder<ECNamedEntityEmbeddedBinder>.Initialize(schema);
            ECClassBinder<ECFeaturizedEntityBinder>.Initialize(schema);
            schema.AddClass (ECNamedEntitySetBinder.Class);
            ECClassBinder<ECNamedEntitySetReferencingBinder>.Initialize(schema);
            ECClassBinder<ECEnhancedRuleBinder>.Initialize(schema);
            ECClassBinder<ECRuleInterestBinder>.Initialize(schema);
            schema.AddClass (ECTimeStampedRuleInterestBinder.Class);
            // Called right after the time-stamped interest class is added, so that class is
            // already in the schema when Register runs.
            TimeStampedInterest.Register(schema);

            // Further types register themselves through their own static Register methods, which
            // receive the same schema.
            Entry.Register(schema);
            BaseDoubleEntry.Register(schema);
            schema.AddClass (ECFeatureNameSetBinder.Class);
            ECClassBinder<ECComponentBinder>.Initialize(schema);
            // Four separate registrations with the same schema, one call per relation kind.
            QualifiedRelation.Register(schema);
            QualifiedRelationEmbedding.Register(schema);
            QualifiedRelationHolding.Register(schema);
            QualifiedRelationReferencing.Register(schema);
            schema.AddClass(ECParameterBinder.Class);
            ECClassBinder<ECNamedEntitySetEmbeddingBinder>.Initialize(schema);
            schema.AddClass(ECObjectStatusBinder.Class);
            schema.AddClass (ECObjectStatusCategoryBinder.Class);
            schema.AddClass(ECCivilModelBinder.Class);
            schema.AddClass (ECRuleAssociatorBaseBinder.Class);
            ECClassBinder<ECDataSetModelBinder>.Initialize(schema);

            #endregion ECSchemaLightweightInitialization

            #region ECSchemaRelationshipInitialization

            // AddRelationship takes the relationship name, strength, source class, source
            // cardinality, target classes and target cardinality, and returns the relationship.
            // The helper calls that follow set flags either on the whole relationship or on its
            // Source or Target constraint. Here a named set references a named entity, with no
            // change propagation in either direction and no persist propagation from the source.
            var NamedEntitySetReferencing__NamedEntityReferenced = ECHelpers.AddRelationship (schema, "NamedEntitySetReferencing__NamedEntityReferenced", StrengthType.Referencing, ECClassBinder<ECNamedEntitySetReferencingBinder>.Class, Cardinality.ZeroOrMany, new IECClass[] { ECClassBinder<ECNamedEntityReferencedBinder>.Class }, Cardinality.ZeroOrOne);

            ECHelpers.SetRelationshipConstraintNoPersistChangePropagation (NamedEntitySetReferencing__NamedEntityReferenced.Source);
            ECHelpers.SetRelationshipTargetIsNamed (NamedEntitySetReferencing__NamedEntityReferenced);
            ECHelpers.SetRelationshipConstraintCanReferenceNative (NamedEntitySetReferencing__NamedEntityReferenced);
            ECHelpers.SetRelationshipConstraintNoReferenceModificationPropagation (NamedEntitySetReferencing__NamedEntityReferenced.Target);
            ECHelpers.SetRelationshipConstraintNoReferenceModificationPropagation (NamedEntitySetReferencing__NamedEntityReferenced.Source);
            ECHelpers.SetRelationshipConstraintSingleEndAndTraversable (NamedEntitySetReferencing__NamedEntityReferenced);

            // Embedding relationship from any entity to its extension. The extension target is
            // mandatory and must live in the same element as the entity.
            var Entity__EntityExtension = Bentley.RalmeNo.Objects.ECHelpers.AddRelationship (schema, "Entity__EntityExtension", StrengthType.Embedding, ECClassBinder<ECEntityBinder>.Class, Cardinality.ZeroOrManyGraphicHierarchy, new IECClass[] { ECEntityExtensionBinder.Class }, Cardinality.ZeroOrOne);

            ECHelpers.SetRelationshipConstraintSingleEndAndTraversable (Entity__EntityExtension);
            ECHelpers.SetRelationshipConstraintSameElement (Entity__EntityExtension);
            ECHelpers.SetRelationshipConstraintIsMandatory (Entity__EntityExtension.Target);

            // The embedded named entity must sit in the same model as the set that embeds it.
            // Persisted changes propagate only when a new child is added.
            var NamedEntitySetEmbedding__NamedEntityEmbedded = ECHelpers.AddRelationship (schema, "NamedEntitySetEmbedding__NamedEntityEmbedded", StrengthType.Embedding, ECClassBinder<ECNamedEntitySetEmbeddingBinder>.Class, Cardinality.ZeroOrMany, new IECClass[] { ECClassBinder<ECNamedEntityEmbeddedBinder>.Class }, Cardinality.ZeroOrOne);

            ECHelpers.SetRelationshipConstraintIsMandatory (NamedEntitySetEmbedding__NamedEntityEmbedded.Target);
            ECHelpers.SetRelationshipTargetIsNamed (NamedEntitySetEmbedding__NamedEntityEmbedded);
            ECHelpers.SetRelationshipConstraintSameModel (NamedEntitySetEmbedding__NamedEntityEmbedded);
            ECHelpers.SetRelationshipConstraintPersistChangesPropagationOnNewChildOnly (NamedEntitySetEmbedding__NamedEntityEmbedded);
            ECHelpers.SetRelationshipConstraintNoReferenceModificationPropagation (NamedEntitySetEmbedding__NamedEntityEmbedded.Target);
            ECHelpers.SetRelationshipConstraintNoReferenceModificationPropagation (NamedEntitySetEmbedding__NamedEntityEmbedded.Source);
            ECHelpers.SetRelationshipConstraintSingleEndAndTraversable (NamedEntitySetEmbedding__NamedEntityEmbedded);

            // Rule-to-entity reference where the rule end is mandatory and the entity end is a
            // dependency that may stay unresolved or lie in another model. Deep copy is reversed
            // from the default on the rule end.
            var Rule__Entity_MandatoryReference = ECHelpers.AddRelationship (schema, "Rule__Entity_MandatoryReference", StrengthType.Referencing, ECClassBinder<ECEnhancedRuleBinder>.Class, Cardinality.One, new IECClass[] { ECClassBinder<ECEntityBinder>.Class }, Cardinality.ZeroOrMany);

            ECHelpers.SetRelationshipConstraintReverseDefaultDeepCopyProcessing (Rule__Entity_MandatoryReference.Source);
            ECHelpers.SetRelationshipTargetHasProperties (Rule__Entity_MandatoryReference);
            ECHelpers.SetRelationshipConstraintIsMandatory (Rule__Entity_MandatoryReference.Source);
            ECHelpers.SetRelationshipConstraintNoPersistChangePropagation (Rule__Entity_MandatoryReference.Target);
            ECHelpers.SetRelationshipConstraintIsDependency (Rule__Entity_MandatoryReference.Target);
            ECHelpers.SetRelationshipConstraintCanBeUnresolved (Rule__Entity_MandatoryReference.Target);
            ECHelpers.SetRelationshipConstraintNoReferenceModificationPropagation (Rule__Entity_MandatoryReference.Target);
            ECHelpers.SetRelationshipConstraintCanReferenceAnotherModel (Rule__Entity_MandatoryReference, true);

            // Same flags as the mandatory reference above, plus one more: the entity end is also
            // marked as a dependency target.
            var Rule__Entity_MandatoryTarget = ECHelpers.AddRelationship (schema, "Rule__Entity_MandatoryTarget", StrengthType.Referencing, ECClassBinder<ECEnhancedRuleBinder>.Class, Cardinality.One, new IECClass[] { ECClassBinder<ECEntityBinder>.Class }, Cardinality.ZeroOrMany);

            ECHelpers.SetRelationshipConstraintReverseDefaultDeepCopyProcessing (Rule__Entity_MandatoryTarget.Source);
            ECHelpers.SetRelationshipTargetHasProperties (Rule__Entity_MandatoryTarget);
            ECHelpers.SetRelationshipConstraintIsMandatory (Rule__Entity_MandatoryTarget.Source);
            ECHelpers.SetRelationshipConstraintNoPersistChangePropagation (Rule__Entity_MandatoryTarget.Target);
            ECHelpers.SetRelationshipConstraintIsDependencyTarget (Rule__Entity_MandatoryTarget.Target);
            ECHelpers.SetRelationshipConstraintIsDependency (Rule__Entity_MandatoryTarget.Target);
            ECHelpers.SetRelationshipConstraintCanBeUnresolved (Rule__Entity_MandatoryTarget.Target);
            ECHelpers.SetRelationshipConstraintNoReferenceModificationPropagation (Rule__Entity_MandatoryTarget.Target);
            ECHelpers.SetRelationshipConstraintCanReferenceAnotherModel (Rule__Entity_MandatoryTarget, true);

            // A rule embedded in an entity as its driving rule. Its changes are not propagated to
            // the parent, and changing it forces a reference relationship change.
            var Entity__EnhancedRule_DrivingRule = ECHelpers.AddRelationship (schema, "Entity__EnhancedRule_DrivingRule", StrengthType.Embedding, ECClassBinder<ECEntityBinder>.Class, Cardinality.ZeroOrManyGraphicHierarchy, new IECClass[] { ECClassBinder<ECEnhancedRuleBinder>.Class }, Cardinality.ZeroOrManyNative);

            ECHelpers.SetRelationshipConstraintNoChangePropagationToParent (Entity__EnhancedRule_DrivingRule.Target);
            ECHelpers.SetRelationshipConstraintReverseDefaultDeepCopyProcessing (Entity__EnhancedRule_DrivingRule.Source);
            ECHelpers.SetRelationshipConstraintForceReferenceRelationshipChange (Entity__EnhancedRule_DrivingRule.Target);

            // Same entity-end flags as the mandatory target relationship, including the dependency
            // target mark, but the rule end is not flagged as mandatory.
            var Rule__Entity_Entry = ECHelpers.AddRelationship (schema, "Rule__Entity_Entry", StrengthType.Referencing, ECClassBinder<ECEnhancedRuleBinder>.Class, Cardinality.One, new IECClass[] { ECClassBinder<ECEntityBinder>.Class }, Cardinality.ZeroOrMany);

            ECHelpers.SetRelationshipConstraintReverseDefaultDeepCopyProcessing (Rule__Entity_Entry.Source);
            ECHelpers.SetRelationshipTargetHasProperties (Rule__Entity_Entry);
            ECHelpers.SetRelationshipConstraintNoPersistChangePropagation (Rule__Entity_Entry.Target);
            ECHelpers.SetRelationshipConstraintIsDependency (Rule__Entity_Entry.Target);
            ECHelpers.SetRelationshipConstraintIsDependencyTarget (Rule__Entity_Entry.Target);
            ECHelpers.SetRelationshipConstraintCanBeUnresolved (Rule__Entity_Entry.Target);
            ECHelpers.SetRelationshipConstraintNoReferenceModificationPropagation (Rule__Entity_Entry.Target);
            ECHelpers.SetRelationshipConstraintCanReferenceAnotherModel (Rule__Entity_Entry, true);

            // Holding relationship with exactly one on each side. Here the mandatory flag sits on
            // the entity end, unlike the rule-end flag of the referencing variants, and deep copy
            // keeps its default.
            var Rule__Entity_HeldEntry = ECHelpers.AddRelationship (schema, "Rule__Entity_HeldEntry", StrengthType.Holding, ECClassBinder<ECEnhancedRuleBinder>.Class, Cardinality.One, new IECClass[] { ECClassBinder<ECEntityBinder>.Class }, Cardinality.One);

            ECHelpers.SetRelationshipConstraintIsMandatory (Rule__Entity_HeldEntry.Target);
            ECHelpers.SetRelationshipTargetHasProperties (Rule__Entity_HeldEntry);
            ECHelpers.SetRelationshipConstraintNoPersistChangePropagation (Rule__Entity_HeldEntry.Target);
            ECHelpers.SetRelationshipConstraintIsDependency (Rule__Entity_HeldEntry.Target);
            ECHelpers.SetRelationshipConstraintCanBeUnresolved (Rule__Entity_HeldEntry.Target);
            ECHelpers.SetRelationshipConstraintNoReferenceModificationPropagation (Rule__Entity_HeldEntry.Target);
            ECHelpers.SetRelationshipConstraintCanReferenceAnotherModel (Rule__Entity_HeldEntry, true);

            // Embedding with the rule as parent. Persisted changes do not propagate from either
            // end, and changes do not propagate from the entity up to the rule.
            var Rule__Entity_EmbeddingTarget = ECHelpers.AddRelationship (schema, "Rule__Entity_EmbeddingTarget", StrengthType.Embedding, ECClassBinder<ECEnhancedRuleBinder>.Class, Cardinality.ZeroOrManyGraphicHierarchy, new IECClass[] { ECClassBinder<ECEntityBinder>.Class }, Cardinality.ZeroOrOne);

            ECHelpers.SetRelationshipConstraintIsMandatory (Rule__Entity_EmbeddingTarget.Target);
            ECHelpers.SetRelationshipConstraintNoPersistChangePropagation (Rule__Entity_EmbeddingTarget.Source);
            ECHelpers.SetRelationshipConstraintNoPersistChangePropagation (Rule__Entity_EmbeddingTarget.Target);
            ECHelpers.SetRelationshipConstraintNoChangePropagationToParent (Rule__Entity_EmbeddingTarget.Target);

            // The only relationship in this method given false for referencing another model. The
            // rule and its model must therefore be in the same model.
            var EnhancedRule__CivilModel = ECHelpers.AddRelationship (schema, "EnhancedRule__CivilModel", StrengthType.Referencing, ECClassBinder<ECEnhancedRuleBinder>.Class, Cardinality.One, new IECClass[] { ECCivilModelBinder.Class }, Cardinality.ZeroOrMany);

            ECHelpers.SetRelationshipConstraintNoPersistChangePropagation (EnhancedRule__CivilModel.Target);
            ECHelpers.SetRelationshipConstraintNoPersistChangePropagation (EnhancedRule__CivilModel.Source);
            ECHelpers.SetRelationshipConstraintCanReferenceAnotherModel(EnhancedRule__CivilModel, false);

            // The mandatory reference without the mandatory flag on the rule end. All entity-end
            // flags are the same.
            var Rule__Entity_NotMandatoryReference = ECHelpers.AddRelationship (schema, "Rule__Entity_NotMandatoryReference", StrengthType.Referencing, ECClassBinder<ECEnhancedRuleBinder>.Class, Cardinality.One, new IECClass[] { ECClassBinder<ECEntityBinder>.Class }, Cardinality.ZeroOrMany);

            ECHelpers.SetRelationshipConstraintReverseDefaultDeepCopyProcessing (Rule__Entity_NotMandatoryReference.Source);
            ECHelpers.SetRelationshipTargetHasProperties (Rule__Entity_NotMandatoryReference);
            ECHelpers.SetRelationshipConstraintNoPersistChangePropagation (Rule__Entity_NotMandatoryReference.Target);
            ECHelpers.SetRelationshipConstraintIsDependency (Rule__Entity_NotMandatoryReference.Target);
            ECHelpers.SetRelationshipConstraintCanBeUnresolved(Rule__Entity_NotMandatoryReference.Target);
            ECHelpers.SetRelationshipConstraintNoReferenceModificationPropagation(Rule__Entity_NotMandatoryReference.Target);
            ECHelpers.SetRelationshipConstraintCanReferenceAnotherModel(Rule__Entity_NotMandatoryReference, true);

            // Adds ordering of the referenced entities to the not-mandatory reference. Unlike the
            // neighbouring rule references, the no-persist-propagation flag is set on the rule end
            // here, not on the entity end.
            var Rule__Entity_OrderedNotMandatoryReferences = ECHelpers.AddRelationship (schema, "Rule__Entity_OrderedNotMandatoryReferences", StrengthType.Referencing, ECClassBinder<ECEnhancedRuleBinder>.Class, Cardinality.One, new IECClass[] { ECClassBinder<ECEntityBinder>.Class }, Cardinality.ZeroOrMany);

            ECHelpers.SetRelationshipConstraintReverseDefaultDeepCopyProcessing (Rule__Entity_OrderedNotMandatoryReferences.Source);
            ECHelpers.SetRelationshipTargetHasProperties (Rule__Entity_OrderedNotMandatoryReferences);
            ECHelpers.SetRelationshipConstraintIsOrdered (Rule__Entity_OrderedNotMandatoryReferences.Target);
            ECHelpers.SetRelationshipConstraintNoPersistChangePropagation (Rule__Entity_OrderedNotMandatoryReferences.Source);
            ECHelpers.SetRelationshipConstraintIsDependency (Rule__Entity_OrderedNotMandatoryReferences.Target);
            ECHelpers.SetRelationshipConstraintCanBeUnresolved(Rule__Entity_OrderedNotMandatoryReferences.Target);
            ECHelpers.SetRelationshipConstraintNoReferenceModificationPropagation(Rule__Entity_OrderedNotMandatoryReferences.Target);
            ECHelpers.SetRelationshipConstraintCanReferenceAnotherModel(Rule__Entity_OrderedNotMandatoryReferences, true);

            // The not-mandatory reference plus the dependency target mark on the entity end.
            var Rule__Entity_NotMandatoryTarget = ECHelpers.AddRelationship (schema, "Rule__Entity_NotMandatoryTarget", StrengthType.Referencing, ECClassBinder<ECEnhancedRuleBinder>.Class, Cardinality.One, new IECClass[] { ECClassBinder<ECEntityBinder>.Class }, Cardinality.ZeroOrMany);

            ECHelpers.SetRelationshipConstraintReverseDefaultDeepCopyProcessing (Rule__Entity_NotMandatoryTarget.Source);
            ECHelpers.SetRelationshipTargetHasProperties (Rule__Entity_NotMandatoryTarget);
            ECHelpers.SetRelationshipConstraintNoPersistChangePropagation (Rule__Entity_NotMandatoryTarget.Target);
            ECHelpers.SetRelationshipConstraintIsDependencyTarget (Rule__Entity_NotMandatoryTarget.Target);
            ECHelpers.SetRelationshipConstraintIsDependency (Rule__Entity_NotMandatoryTarget.Target);
            ECHelpers.SetRelationshipConstraintCanBeUnresolved (Rule__Entity_NotMandatoryTarget.Target);
            ECHelpers.SetRelationshipConstraintNoReferenceModificationPropagation (Rule__Entity_NotMandatoryTarget.Target);
            ECHelpers.SetRelationshipConstraintCanReferenceAnotherModel(Rule__Entity_NotMandatoryTarget, true);

            // Entity reference held by a rule interest rather than a rule. The interest end is
            // mandatory and the entity end may be unresolved or lie in another model.
            var RuleInterest__Entity_Referencing = ECHelpers.AddRelationship (schema, "RuleInterest__Entity_Referencing", StrengthType.Referencing, ECClassBinder<ECRuleInterestBinder>.Class, Cardinality.One, new IECClass[] { ECClassBinder<ECEntityBinder>.Class }, Cardinality.ZeroOrManyNative);

            ECHelpers.SetRelationshipConstraintIsMandatory (RuleInterest__Entity_Referencing.Source);
            ECHelpers.SetRelationshipConstraintNoPersistChangePropagation (RuleInterest__Entity_Referencing.Target);
            ECHelpers.SetRelationshipConstraintNoReferenceModificationPropagation (RuleInterest__Entity_Referencing.Target);
            ECHelpers.SetRelationshipConstraintCanReferenceAnotherModel(RuleInterest__Entity_Referencing, true);
            ECHelpers.SetRelationshipConstraintIsDependency (RuleInterest__Entity_Referencing.Target);
            ECHelpers.SetRelationshipConstraintReverseDefaultDeepCopyProcessing (RuleInterest__Entity_Referencing.Source);
            ECHelpers.SetRelationshipConstraintCanBeUnresolved(RuleInterest__Entity_Referencing.Target);

            // The schema records the name given as the string argument, not the local variable's
            // name. The rule embeds a rule interest in the same element, and the interest end is
            // mandatory.
            var RuleInterest__Entity_MandatoryReferenceForExternal = ECHelpers.AddRelationship (schema, "Rule__RuleInterest_NotMandatoryReferenceForExternal", StrengthType.Embedding, ECClassBinder<ECEnhancedRuleBinder>.Class, Cardinality.ZeroOrManyNative, new IECClass[] { ECClassBinder<ECRuleInterestBinder>.Class }, Cardinality.ZeroOrOne);

            ECHelpers.SetRelationshipConstraintIsMandatory (RuleInterest__Entity_MandatoryReferenceForExternal.Target);
            ECHelpers.SetRelationshipConstraintSameElement (RuleInterest__Entity_MandatoryReferenceForExternal);
            ECHelpers.SetRelationshipConstraintNoPersistChangePropagation (RuleInterest__Entity_MandatoryReferenceForExternal.Source);
            ECHelpers.SetRelationshipConstraintNoPersistChangePropagation (RuleInterest__Entity_MandatoryReferenceForExternal.Target);
            ECHelpers.SetRelationshipConstraintIsDependency (RuleInterest__Entity_MandatoryReferenceForExternal.Target);
            // Uses the reference-can-have-unresolved helper rather than the can-be-unresolved
            // helper used by the referencing rule relationships above.
            ECHelpers.SetRelationshipConstraintReferenceCanHaveUnresolved (RuleInterest__Entity_MandatoryReferenceForExternal.Target);

            // Ordered counterpart of the relationship above: the same embedding of an interest in
            // the rule's element, with the interest end ordered as well. Again, the schema name
            // comes from the string, not the variable.
            var Rule__Entity_OrderedNotMandatoryReferencesForExternal = ECHelpers.AddRelationship (schema, "Rule__RuleInterest_OrderedNotMandatoryReferencesForExternal", StrengthType.Embedding, ECClassBinder<ECEnhancedRuleBinder>.Class, Cardinality.ZeroOrManyNative, new IECClass[] { ECClassBinder<ECRuleInterestBinder>.Class }, Cardinality.ZeroOrOne);

            ECHelpers.SetRelationshipConstraintIsMandatory (Rule__Entity_OrderedNotMandatoryReferencesForExternal.Target);
            ECHelpers.SetRelationshipConstraintSameElement (Rule__Entity_OrderedNotMandatoryReferencesForExternal);
            ECHelpers.SetRelationshipConstraintIsOrdered (Rule__Entity_OrderedNotMandatoryReferencesForExternal.Target);
            ECHelpers.SetRelationshipConstraintNoPersistChangePropagation (Rule__Entity_OrderedNotMandatoryReferencesForExternal.Target);
            ECHelpers.SetRelationshipConstraintNoPersistChangePropagation (Rule__Entity_OrderedNotMandatoryReferencesForExternal.Source);
            ECHelpers.SetRelationshipConstraintIsDependency (Rule__Entity_OrderedNotMandatoryReferencesForExternal.Target);
            ECHelpers.SetRelationshipConstraintReferenceCanHaveUnresolved (Rule__Entity_OrderedNotMandatoryReferencesForExternal.Target);

            // Self-relationship between featurized entities, one to zero-or-many. Only the source
            // end is marked as a presentation dependency.
            var FeaturizedEntityIsRepresentationOfRelationship = ECHelpers.AddRelationship (schema, "FeaturizedEntity__FeaturizedEntity_IsRepresentationOf", StrengthType.Referencing, ECClassBinder<ECFeaturizedEntityBinder>.Class, Cardinality.One, new IECClass[] { ECClassBinder<ECFeaturizedEntityBinder>.Class }, Cardinality.ZeroOrMany);

            ECHelpers.SetRelationshipConstraintNoPersistChangePropagation (FeaturizedEntityIsRepresentationOfRelationship.Target);
            ECHelpers.SetRelationshipConstraintCanReferenceAnotherModel(FeaturizedEntityIsRepresentationOfRelationship, true);
            ECHelpers.SetRelationshipConstraintIsDependencyPresentation(FeaturizedEntityIsRepresentationOfRelationship.Source);

            // Creates the status category to status reference and, in the same expression, records
            // its earlier single-underscore class name, so the name under which it was formerly
            // stored still maps to it.
            ECHelpers.SetPreviousClassName (ECHelpers.AddRelationship (schema, "ObjectStatusCategory__ObjectStatus", StrengthType.Referencing, ECClassBinder<ECObjectStatusCategoryBinder>.Class, Cardinality.ZeroOrMany, new IECClass[] { ECClassBinder<ECObjectStatusBinder>.Class }, Cardinality.ZeroOrOne), "ObjectStatusCategory_ObjectStatus", "Bentley_Civil__Model_Base.02.01");

            // The first of three Component-to-Entity relationships, differing in strength. The
            // embedded entity is explicitly not mandatory, and the component end is flagged as a
            // graphic hierarchy.
            var Component__Entity_Embedding = ECHelpers.AddRelationship (schema, "Component__Entity_Embedding", StrengthType.Embedding, ECClassBinder<ECComponentBinder>.Class, Cardinality.ZeroOrMany, new IECClass[] { ECClassBinder<ECEntityBinder>.Class }, Cardinality.ZeroOrOne);

            ECHelpers.SetRelationshipTargetHasProperties(Component__Entity_Embedding);
            ECHelpers.SetRelationshipConstraintGraphicHierarchy(Component__Entity_Embedding.Source);
            ECHelpers.SetRelationshipConstraintIsNotMandatory(Component__Entity_Embedding.Target);
            ECHelpers.SetRelationshipConstraintNoReferenceModificationPropagation(Component__Entity_Embedding.Target);
            ECHelpers.SetRelationshipConstraintIsDependencyHierarchy(Component__Entity_Embedding.Target);

            // Holding variant with the cardinalities reversed compared with embedding: zero or one
            // component, zero or many entities. The held entity is mandatory.
            var Component__Entity_Holding = ECHelpers.AddRelationship(schema, "Component__Entity_Holding", StrengthType.Holding, ECClassBinder<ECComponentBinder>.Class, Cardinality.ZeroOrOne, new IECClass[] { ECClassBinder<ECEntityBinder>.Class }, Cardinality.ZeroOrMany);

            ECHelpers.SetRelationshipTargetHasProperties(Component__Entity_Holding);
            ECHelpers.SetRelationshipConstraintIsMandatory(Component__Entity_Holding.Target);
            ECHelpers.SetRelationshipConstraintGraphicHierarchy(Component__Entity_Holding.Source);
            ECHelpers.SetRelationshipConstraintNoReferenceModificationPropagation(Component__Entity_Holding.Target);
            ECHelpers.SetRelationshipConstraintIsDependencyHierarchy(Component__Entity_Holding.Target);

            // Referencing variant: the entity may be in another model, and changes to the
            // reference are not propagated to the entity end.
            var Component__Entity_Referencing = ECHelpers.AddRelationship(schema, "Component__Entity_Referencing", StrengthType.Referencing, ECClassBinder<ECComponentBinder>.Class, Cardinality.ZeroOrMany, new IECClass[] { ECClassBinder<ECEntityBinder>.Class }, Cardinality.ZeroOrOne);

            ECHelpers.SetRelationshipTargetHasProperties(Component__Entity_Referencing);
            ECHelpers.SetRelationshipConstraintCanReferenceAnotherModel(Component__Entity_Referencing, true);
            ECHelpers.SetRelationshipConstraintNoReferenceModificationPropagation(Component__Entity_Referencing.Target);

            // One of three identical embeddings of a status category in a model, differing only in
            // the name and the earlier name passed to SetPreviousClassName. Each category must be
            // in the same model.
            var CivilModel__ObjectStatusCategory_Error = ECHelpers.AddRelationship (schema, "CivilModel__ObjectStatusCategory_Error", StrengthType.Embedding, ECClassBinder<ECCivilModelBinder>.Class, Cardinality.ZeroOrManyGraphicHierarchy, new IECClass[] { ECClassBinder<ECObjectStatusCategoryBinder>.Class }, Cardinality.ZeroOrManyGraphicHierarchy);

            ECHelpers.SetRelationshipConstraintIsMandatory (CivilModel__ObjectStatusCategory_Error.Target);
            ECHelpers.SetRelationshipConstraintSameModel (CivilModel__ObjectStatusCategory_Error);
            ECHelpers.SetPreviousClassName(CivilModel__ObjectStatusCategory_Error, "CivilModel_ErrorObjectStatusCategory", "Bentley_Civil__Model_Base.02.01");

            var CivilModel__ObjectStatusCategory_Warning = ECHelpers.AddRelationship (schema, "CivilModel__ObjectStatusCategory_Warning", StrengthType.Embedding, ECClassBinder<ECCivilModelBinder>.Class, Cardinality.ZeroOrManyGraphicHierarchy, new IECClass[] { ECClassBinder<ECObjectStatusCategoryBinder>.Class }, Cardinality.ZeroOrManyGraphicHierarchy);

            ECHelpers.SetRelationshipConstraintIsMandatory (CivilModel__ObjectStatusCategory_Warning.Target);
            ECHelpers.SetRelationshipConstraintSameModel (CivilModel__ObjectStatusCategory_Warning);
            ECHelpers.SetPreviousClassName (CivilModel__ObjectStatusCategory_Warning, "CivilModel_WarningObjectStatusCategory", "Bentley_Civil__Model_Base.02.01");

            var CivilModel__ObjectStatusCategory_Information = ECHelpers.AddRelationship (schema, "CivilModel__ObjectStatusCategory_Information", StrengthType.Embedding, ECClassBinder<ECCivilModelBinder>.Class, Cardinality.ZeroOrManyGraphicHierarchy, new IECClass[] { ECClassBinder<ECObjectStatusCategoryBinder>.Class }, Cardinality.ZeroOrManyGraphicHierarchy);

            ECHelpers.SetRelationshipConstraintIsMandatory (CivilModel__ObjectStatusCategory_Information.Target);
            ECHelpers.SetRelationshipConstraintSameModel (CivilModel__ObjectStatusCategory_Information); 
            ECHelpers.SetPreviousClassName(CivilModel__ObjectStatusCategory_Information, "CivilModel_InformationObjectStatusCategory", "Bentley_Civil__Model_Base.02.01");

            // The schema name is "CivilModel__DataSetModel", whatever the variable is called. Its
            // earlier name is recorded the same way as for the status categories.
            var DataSetModelList__DataSetModel = ECHelpers.AddRelationship (schema, "CivilModel__DataSetModel", StrengthType.Embedding, ECClassBinder<ECCivilModelBinder>.Class, Cardinality.ZeroOrManyGraphicHierarchy, new IECClass[] { ECClassBinder<ECDataSetModelBinder>.Class }, Cardinality.ZeroOrOne);

            ECHelpers.SetRelationshipConstraintIsMandatory (DataSetModelList__DataSetModel.Target);
            ECHelpers.SetRelationshipConstraintSameModel (DataSetModelList__DataSetModel);
            ECHelpers.SetRelationshipConstraintNoChangePropagationToParent (DataSetModelList__DataSetModel.Target);
            ECHelpers.SetPreviousClassName(DataSetModelList__DataSetModel, "CivilModel_DataSetModelList", "Bentley_Civil__Model_Base.02.01");

            // Holding relationship in which each rule has exactly one component on the target
            // side. The rule may be in another model, and its changes do not propagate to the
            // component.
            var Component__EnhancedRule = ECHelpers.AddRelationship (schema, "Component__EnhancedRule", StrengthType.Holding, ECClassBinder<ECComponentBinder>.Class, Cardinality.ZeroOrMany, new IECClass[] { ECClassBinder<ECEnhancedRuleBinder>.Class }, Cardinality.One);

            ECHelpers.SetRelationshipConstraintCanReferenceAnotherModel (Component__EnhancedRule, true);
            ECHelpers.SetRelationshipConstraintNoChangePropagationToParent(Component__EnhancedRule.Target);
            ECHelpers.SetRelationshipConstraintNoReferenceModificationPropagation(Component__EnhancedRule.Target);

            // The root-file relationships use AddImplicitRelationship and are flagged as able to
            // reference native objects. Each template or style has at most one root file.
            ECHelpers.SetRelationshipConstraintCanReferenceNative(ECHelpers.AddImplicitRelationship(schema, "RootFile__ElementTemplate", StrengthType.Referencing, ECClassBinder<ECRootFileBinder>.Class,
		        Cardinality.ZeroOrMany, new IECClass[] { ECClassBinder<ECElementTemplateBinder>.Class }, Cardinality.ZeroOrOne));

            ECHelpers.SetRelationshipConstraintCanReferenceNative(ECHelpers.AddImplicitRelationship(schema, "RootFile__DimensionStyle", StrengthType.Referencing, ECClassBinder<ECRootFileBinder>.Class,
                Cardinality.ZeroOrMany, new IECClass[] { ECClassBinder<ECDimensionStyleBinder>.Class }, Cardinality.ZeroOrOne));

            ECHelpers.SetRelationshipConstraintCanReferenceNative(ECHelpers.AddImplicitRelationship(schema, "RootFile__DgnTextStyle", StrengthType.Referencing, ECClassBinder<ECRootFileBinder>.Class,
                Cardinality.ZeroOrMany, new IECClass[] { ECClassBinder<ECDgnTextStyleBinder>.Class }, Cardinality.ZeroOrOne));

            // Many-to-many between models and root files, with the root file end mandatory.
            var CivilModelRootFileRelationship = ECHelpers.AddImplicitRelationship(schema, "CivilModel__RootFile", StrengthType.Referencing, ECClassBinder<ECCivilModelBinder>.Class,
                Cardinality.ZeroOrMany, new IECClass[] { ECClassBinder<ECRootFileBinder>.Class }, Cardinality.ZeroOrMany);
            ECHelpers.SetRelationshipConstraintCanReferenceNative(CivilModelRootFileRelationship);
            ECHelpers.SetRelationshipConstraintIsMandatory(CivilModelRootFileRelationship.Target);

            #endregion ECSchemaRelationshipInitialization
            }

        #endregion ECSchemaFactory

        #region +ECLightweightTypeCallbackAPI...

        /// <summary>
        /// Tags that connect each struct property to its callback. A value is passed with every
        /// LightweightProperty, and the callbacks cast propertyData back to this type, so
        /// propertyData must be a boxed EntryPropertyData or the cast throws.
        /// </summary>
        enum EntryPropertyData
            {
            /// <summary>
            /// The value tags are checked only by the getter and setter of the matching type.
            /// </summary>
            BoolTypeValue,
            /// <summary>
            /// Shared by the IsFrozen properties of all three entry kinds, but no callback here has
            /// a case for it.
            /// </summary>
            IsFrozen,
            StringTypeValue,
            IntegerTypeValue,
            }

        /// <summary>
        /// Reads a bool from the entry behind the property's container, not from instanceData. A
        /// struct value container supplies the entry through NativeValue, and a lightweight
        /// instance supplies it through InstanceData. Only the BoolTypeValue tag is served, so an
        /// IsFrozen read ends at the final return false.
        /// </summary>
        static bool GetBool (Object instanceData, Object propertyData, Int32 arrayIndex, IECPropertyValue propertyValue)
            {
            // The as-cast yields null for any other container type, which sends control to the
            // instance branch.
            var lvs = propertyValue.Container as LightweightStructValue;
            if (null != lvs)
            {
                // Unboxing cast: it works only for a boxed EntryPropertyData and throws
                // InvalidCastException for any other boxed type.
                var propertyType = (EntryPropertyData)propertyData;

                switch (propertyType)
                    {
                    case EntryPropertyData.BoolTypeValue:
                        {
                        var value = lvs.NativeValue as Bentley.RalmeNo.Objects.BoolEntry;
                        if (null != value)
                            {
                            return value.Value;
                            }
                        break;
                        }
                    }
            }
            else
            {
                // The instance branch checks the tag inline rather than through a switch, with the
                // same single case.
                var li = propertyValue.Container as LightweightInstance;
                if ((null != li) && ((EntryPropertyData)propertyData == EntryPropertyData.BoolTypeValue))
                {
                    var boolEntry = li.InstanceData as Bentley.RalmeNo.Objects.BoolEntry;
                    if (null != boolEntry)
                    {
                        return boolEntry.Value;
                    }
                }
            }

            // Default for every miss: wrong container, wrong tag or wrong entry type. A stored
            // false and a missing entry therefore look the same.
            return false;
            }

        /// <summary>
        /// Writes only through a struct value container, unlike the getter, so a write to a
        /// lightweight instance container is dropped silently.
        /// </summary>
        static void SetBool (Object instanceData, Object propertyData, Int32 arrayIndex, IECPropertyValue propertyValue, Boolean value)
            {
            LightweightStructValue lvs = propertyValue.Container as LightweightStructValue;
            // No exception is raised for other containers; the write simply does nothing.
            if (null == lvs)
                return;

            var lv = lvs.NativeValue as Bentley.RalmeNo.Objects.BoolEntry;
            var propertyType = (EntryPropertyData)propertyData;

            // The tag must be BoolTypeValue and NativeValue must be a BoolEntry. Otherwise,
            // including for IsFrozen, the value is discarded.
            if (propertyType == EntryPropertyData.BoolTypeValue && null != lv)
                {
                lv.Value = value;
                }
            }

        /// <summary>
        /// String counterpart of GetBool, with the same two container paths and the StringTypeValue
        /// tag as its only case.
        /// </summary>
        static string GetString (Object instanceData, Object propertyData, Int32 arrayIndex, IECPropertyValue propertyValue)
            {
            // A struct container reads the StringEntry from NativeValue, and any other container
            // falls to the instance branch.
            var lvs = propertyValue.Container as LightweightStructValue;
            if (null != lvs)
            {
                var propertyType = (EntryPropertyData)propertyData;

                switch (propertyType)
                {
                    case EntryPropertyData.StringTypeValue:
                        {
                            var value = lvs.NativeValue as Bentley.RalmeNo.Objects.StringEntry;
                            if (null != value)
                            {
                                return value.Value;
                            }
                            break;
                        }
                }
            }
            else
            {
                var li = propertyValue.Container as LightweightInstance;
                if ((null != li) && ((EntryPropertyData)propertyData == EntryPropertyData.StringTypeValue))
                {
                    var strEntry = li.InstanceData as Bentley.RalmeNo.Objects.StringEntry;
                    if (null != strEntry)
                    {
                        return strEntry.Value;
                    }
                }
            }
            // Null here means no matching container, tag or entry. A stored null Value gives the
            // same result.
            return null;
            }

        /// <summary>
        /// Like SetBool: only struct containers holding a StringEntry are written, and all other
        /// calls return without effect.
        /// </summary>
        static void SetString (Object instanceData, Object propertyData, Int32 arrayIndex, IECPropertyValue propertyValue, String value)
            {
            LightweightStructValue lvs = propertyValue.Container as LightweightStructValue;
            if (null == lvs)
                return;

            var lv = lvs.NativeValue as Bentley.RalmeNo.Objects.StringEntry;
            var propertyType = (EntryPropertyData)propertyData;

            // A null value is written as is; no check is made here.
            if (propertyType == EntryPropertyData.StringTypeValue && null != lv)
                {
                lv.Value = value;
                }
            }

        /// <summary>
        /// Integer counterpart of GetBool, served only for the IntegerTypeValue tag.
        /// </summary>
        static int GetInt (Object instanceData, Object propertyData, Int32 arrayIndex, IECPropertyValue propertyValue)
            {
            var lvs = propertyValue.Container as LightweightStructValue;
            if (null != lvs)
            {
                var propertyType = (EntryPropertyData)propertyData;

                switch (propertyType)
                {
                    case EntryPropertyData.IntegerTypeValue:
                        {
                            var value = lvs.NativeValue as Bentley.RalmeNo.Objects.IntegerEntry;
                            if (null != value)
                            {
                                return value.Value;
                            }
                            break;
                        }
                }
            }
            else
            {
                var li = propertyValue.Container as LightweightInstance;
                if ((null != li) && ((EntryPropertyData)propertyData == EntryPropertyData.IntegerTypeValue))
                {
                    var intEntry = li.InstanceData as Bentley.RalmeNo.Objects.IntegerEntry;
                    if (null != intEntry)
                    {
                        return intEntry.Value;
                    }
                }
            }
            // Zero is returned for every miss, so it cannot be told apart from a stored Value of
            // 0.
            return 0;
            }

        /// <summary>
        /// Like the other setters, it writes only through a struct value container whose
        /// NativeValue is an IntegerEntry.
        /// </summary>
        static void SetInt (Object instanceData, Object propertyData, Int32 arrayIndex, IECPropertyValue propertyValue, int value)
            {
            LightweightStructValue lvs = propertyValue.Container as LightweightStructValue;
            if (null == lvs)
                return;

            var lv = lvs.NativeValue as Bentley.RalmeNo.Objects.IntegerEntry;
            var propertyType = (EntryPropertyData)propertyData;

            // Any other tag, including IsFrozen, leaves the entry unchanged.
            if (EntryPropertyData.IntegerTypeValue == propertyType && null != lv)
                {
                lv.Value = value;
                }
            }
            #endregion +ECLightweightTypeCallbackAPI…

        /// <summary>
        /// Revision passed by the constructor as the schema version. It is static, so every
        /// instance uses the same value.
        /// </summary>
        static SchemaRevision BASE_SCHEMA_REVISION = new SchemaRevision (54, 0);
    }
}
