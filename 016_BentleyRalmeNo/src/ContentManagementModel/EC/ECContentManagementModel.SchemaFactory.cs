/*
 * Builds the ContentManagement EC schema in memory. The constructor hands the schema name and the
 * static revision to CivilSchemaBuilder. The InitializeSchema override then fills the builder's
 * Schema in two passes: AddDomainClasses registers the domain classes exposed by binder types, and
 * AddRelationships declares relationship classes between them. It tags each relationship, or its
 * Source or Target constraint, with setters from the statically imported ECHelpers. Most
 * relationship endpoints are class objects added in the first pass, while
 * ECImplicitDgnEntityBaseBinder and ECFeaturizedEntityBinder endpoints are used without being
 * added here.
 */
using Bentley.RalmeNo.DomainModel;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Model.EC;
using Bentley.RalmeNo.Objects;
using Bentley.ECObjects.Schema;
using static Bentley.RalmeNo.Objects.ECHelpers;

namespace Bentley.RalmeNo.ContentManagementModel.EC
{
    /// <summary>
    /// Sealed, so the class pass and relationship pass below are the whole definition of this
    /// schema; a new class or relationship is added inside these methods rather than in a subclass.
    /// </summary>
    public sealed class SchemaFactory : CivilSchemaBuilder
    {
        /// <summary>
        /// Internal, so only code in this assembly can create a factory. The revision is a static
        /// field, and C# runs static field initializers before such a field is first read, so it
        /// already holds its value when this base call reads it.
        /// </summary>
        internal SchemaFactory() : base("ContentManagement", CONTENTMANAGEMENT_SCHEMA_REVISION) { }

        /// <summary>
        /// Passes the builder's own Schema property through, so the private helpers below work on
        /// whatever IECSchema instance the base class holds rather than on a field of this class.
        /// </summary>
        protected override void InitializeSchema() => Initialize(Schema);

        /// <summary>
        /// The two passes run in a fixed order. The ECClassBinder&lt;T&gt;.Initialize calls for the
        /// role set base, geometry aspect and application object settings happen in the first pass.
        /// AddRelationships later reads ECClassBinder&lt;T&gt;.Class for those same types as
        /// relationship endpoints.
        /// </summary>
        private void Initialize(IECSchema schema)
        {
            AddDomainClasses(schema);
            AddRelationships(schema);
        }

        /// <summary>
        /// Adds classes one at a time in the listed order. Most go in through schema.AddClass with
        /// a binder's static Class, three through the generic
        /// ECClassBinder&lt;T&gt;.Initialize(schema), and the last step hands the schema to
        /// GeometryAspectReference.Register.
        /// </summary>
        private static void AddDomainClasses(IECSchema schema)
        {
            // Root domain class
            schema.AddClass(ECContentManagementModelBinder.Class);

            // Category comes right after the root class; it is the source of every Category___X
            // reference and of Category__CategoryNameSet in AddRelationships.
            schema.AddClass(ECCategoryBinder.Class);

            // Five name-set classes. Each is the target of a root-class relationship in
            // AddRelationships, and the category name set class is the target of seven embedding
            // relationships there.
            schema.AddClass(ECCategoryNameSetBinder.Class);
            schema.AddClass(ECObjectSettingsNameSetBinder.Class);
            schema.AddClass(ECRoleNameSetBinder.Class);
            schema.AddClass(ECGeometryAspectNameSetBinder.Class);
            schema.AddClass(ECAnnotationGroupNameSetBinder.Class);

            // Annotation group, annotation definition and label definition each have a matching
            // name-set class held by the root class and a Category___X reference from Category.
            // The processing group added last in this block is the source of four
            // AnnotationProcessingGroup__X relationships.
            schema.AddClass(ECAnnotationGroupBinder.Class);
            schema.AddClass(ECAnnotationDefinitionNameSetBinder.Class);
            schema.AddClass(ECAnnotationDefinitionBinder.Class);
            schema.AddClass(ECLabelDefinitionNameSetBinder.Class);
            schema.AddClass(ECLabelDefinitionBinder.Class);
            schema.AddClass(ECAnnotationProcessingGroupBinder.Class);

            // The role set base goes through the generic binder instead of schema.AddClass;
            // AddRelationships reads its class back as ECClassBinder<ECRoleSetBaseBinder>.Class
            // for the RoleSetBase__Role source, so keep this call in the class pass.
            ECClassBinder<ECRoleSetBaseBinder>.Initialize(schema);
            // Role set, role and role-set overrides form a chain in AddRelationships:
            // AnnotationGroup embeds one RoleSet, AnnotationGroupReference embeds one
            // RoleSetOverrides, and RoleSetOverrides references a RoleSet.
            schema.AddClass(ECRoleSetBinder.Class);
            schema.AddClass(ECRoleBinder.Class);
            schema.AddClass(ECRoleSetOverridesBinder.Class);
            // Annotation is both the embedded target of AnnotationProcessingGroup__Annotation and
            // the source of the Annotation__AnnotationDefinition reference.
            schema.AddClass(ECAnnotationBinder.Class);

            // Geometry aspect is generic-bound like the role set base. Category___GeometryAspect,
            // GeometryAspectRule__GeometryAspect, the ApplicationObjectSettings__GeometryAspect
            // relationships and the AddRelationship2 block all read its class as
            // ECClassBinder<ECGeometryAspectBinder>.Class.
            ECClassBinder<ECGeometryAspectBinder>.Initialize(schema);
            // The annotation group reference is embedded by geometry aspects and application
            // object settings through the two-source AddRelationship2 block. In turn it holds an
            // annotation group and embeds role-set overrides.
            schema.AddClass(ECAnnotationGroupReferenceBinder.Class);
            schema.AddClass(ECGeometryAspectRuleBinder.Class);
            // Object settings and its rule: ObjectSettingsRule__ObjectSettings references the
            // settings, FeaturizedEntity__ObjectSettingsRule embeds the rules, and
            // ObjectSettings__ApplicationObjectSettings embeds one application object settings.
            schema.AddClass(ECObjectSettingsBinder.Class);
            schema.AddClass(ECObjectSettingsRuleBinder.Class);

            // Application object settings is generic-bound too. It appears as the second source of
            // GeometryAspect__AnnotationGroupReference and as the source of the
            // ApplicationObjectSettings__GeometryAspect relationships.
            ECClassBinder<ECApplicationObjectSettingsBinder>.Initialize(schema);
            // GeometryAspectReference registers itself through its own static method, last in the
            // class pass and after the geometry aspect class has been initialized above.
            GeometryAspectReference.Register(schema);
        }

        /// <summary>
        /// Each block calls AddRelationship with the schema, a relationship name, a strength, one
        /// source class, a Cardinality, an array of target classes and a second Cardinality, and
        /// usually keeps the result. It then applies ECHelpers setters either to the whole
        /// relationship or to its Source or Target constraint. The setters and the side they go on
        /// vary from block to block, so a new relationship should copy the block whose strength and
        /// endpoints match, not simply the nearest one.
        /// </summary>
        private static void AddRelationships(IECSchema schema)
        {
            // The six ContentManagementModel__Category...NameSet blocks share one shape: an
            // Embedding from the root class to the category name set class with Many in both
            // cardinality slots, then IsMandatory on Target and SameModel on the relationship.
            // Only the relationship name differs among the six.
            var categoryNameSetsRelationship = AddRelationship(schema, "ContentManagementModel__CategoryNameSet",
                                                               StrengthType.Embedding,
                                                               ECContentManagementModelBinder.Class,
                                                               Cardinality.Many,
                                                               new IECClass[] { ECCategoryNameSetBinder.Class },
                                                               Cardinality.Many);
            // IsMandatory goes on the Target constraint here, the name-set side. For the
            // referencing blocks further down, the same setter is applied to Source instead.
            SetRelationshipConstraintIsMandatory(categoryNameSetsRelationship.Target);
            // SameModel takes the relationship object rather than one of its constraints, unlike
            // IsMandatory on the line above.
            SetRelationshipConstraintSameModel(categoryNameSetsRelationship);

            var categoryObjectSettingsNameSetsRelationship = AddRelationship(schema, "ContentManagementModel__CategoryObjectSettingsNameSet",
                                                               StrengthType.Embedding,
                                                               ECContentManagementModelBinder.Class,
                                                               Cardinality.Many,
                                                               new IECClass[] { ECCategoryNameSetBinder.Class },
                                                               Cardinality.Many);
            SetRelationshipConstraintIsMandatory(categoryObjectSettingsNameSetsRelationship.Target);
            SetRelationshipConstraintSameModel(categoryObjectSettingsNameSetsRelationship);

            var categoryAnnotationDefinitionNameSetsRelationship = AddRelationship(schema, "ContentManagementModel__CategoryAnnotationDefinitionNameSet",
                                                               StrengthType.Embedding,
                                                               ECContentManagementModelBinder.Class,
                                                               Cardinality.Many,
                                                               new IECClass[] { ECCategoryNameSetBinder.Class },
                                                               Cardinality.Many);
            SetRelationshipConstraintIsMandatory(categoryAnnotationDefinitionNameSetsRelationship.Target);
            SetRelationshipConstraintSameModel(categoryAnnotationDefinitionNameSetsRelationship);

            var categoryAnnotationGroupNameSetsRelationship = AddRelationship(schema, "ContentManagementModel__CategoryAnnotationGroupNameSet",
                                                               StrengthType.Embedding,
                                                               ECContentManagementModelBinder.Class,
                                                               Cardinality.Many,
                                                               new IECClass[] { ECCategoryNameSetBinder.Class },
                                                               Cardinality.Many);
            SetRelationshipConstraintIsMandatory(categoryAnnotationGroupNameSetsRelationship.Target);
            SetRelationshipConstraintSameModel(categoryAnnotationGroupNameSetsRelationship);

            var categoryRoleNameSetsRelationship = AddRelationship(schema, "ContentManagementModel__CategoryRoleNameSet",
                                                               StrengthType.Embedding,
                                                               ECContentManagementModelBinder.Class,
                                                               Cardinality.Many,
                                                               new IECClass[] { ECCategoryNameSetBinder.Class },
                                                               Cardinality.Many);
            SetRelationshipConstraintIsMandatory(categoryRoleNameSetsRelationship.Target);
            SetRelationshipConstraintSameModel(categoryRoleNameSetsRelationship);

            var categoryLabelDefinitionNameSetsRelationship = AddRelationship(schema, "ContentManagementModel__CategoryLabelDefinitionNameSet",
                                                               StrengthType.Embedding,
                                                               ECContentManagementModelBinder.Class,
                                                               Cardinality.Many,
                                                               new IECClass[] { ECCategoryNameSetBinder.Class },
                                                               Cardinality.Many);
            SetRelationshipConstraintIsMandatory(categoryLabelDefinitionNameSetsRelationship.Target);
            SetRelationshipConstraintSameModel(categoryLabelDefinitionNameSetsRelationship);

            // Same Embedding shape and setters as the six root blocks, but with Category as the
            // source instead of the root class.
            var categoryCategoryNameSetsRelationship = AddRelationship(schema, "Category__CategoryNameSet",
                                                                       StrengthType.Embedding,
                                                                       ECCategoryBinder.Class,
                                                                       Cardinality.Many,
                                                                       new IECClass[] { ECCategoryNameSetBinder.Class },
                                                                       Cardinality.Many);
            SetRelationshipConstraintIsMandatory(categoryCategoryNameSetsRelationship.Target);
            SetRelationshipConstraintSameModel(categoryCategoryNameSetsRelationship);

            // First of six Category___X Referencing blocks, for object settings, geometry aspect,
            // annotation group, role, annotation definition and label definition. Each has Many
            // after the Category source and One after the target, and sets only
            // NoPersistChangePropagation on Target; none of them sets SameModel or IsMandatory.
            var categoryObjectSettingsRelationship = AddRelationship(schema, "Category___ObjectSettings",
                                                                     StrengthType.Referencing,
                                                                     ECCategoryBinder.Class,
                                                                     Cardinality.Many,
                                                                     new IECClass[] { ECObjectSettingsBinder.Class },
                                                                     Cardinality.One);
            // NoPersistChangePropagation is applied to the Target constraint, the referenced
            // object settings side, not to the relationship as a whole.
            SetRelationshipConstraintNoPersistChangePropagation(categoryObjectSettingsRelationship.Target);

            // The remaining root-to-name-set blocks use Holding instead of Embedding, each
            // targeting its own name-set class. They take the same IsMandatory-on-Target and
            // SameModel pair as the category name set embeddings.
            var objectSettingsNameSetsRelationship = AddRelationship(schema, "ContentManagementModel__ObjectSettingsNameSet",
                                                                     StrengthType.Holding,
                                                                     ECContentManagementModelBinder.Class,
                                                                     Cardinality.Many,
                                                                     new IECClass[] { ECObjectSettingsNameSetBinder.Class },
                                                                     Cardinality.Many);
            SetRelationshipConstraintIsMandatory(objectSettingsNameSetsRelationship.Target);
            SetRelationshipConstraintSameModel(objectSettingsNameSetsRelationship);

            var roleNameSetsRelationship = AddRelationship(schema, "ContentManagementModel__RoleNameSet",
                                                                     StrengthType.Holding,
                                                                     ECContentManagementModelBinder.Class,
                                                                     Cardinality.Many,
                                                                     new IECClass[] { ECRoleNameSetBinder.Class },
                                                                     Cardinality.Many);
            SetRelationshipConstraintIsMandatory(roleNameSetsRelationship.Target);
            SetRelationshipConstraintSameModel(roleNameSetsRelationship);

            // The geometry aspect target is read through the generic binder that AddDomainClasses
            // initialized with this same schema.
            var categoryGeometryAspectRelationship = AddRelationship(schema, "Category___GeometryAspect",
                                                                     StrengthType.Referencing,
                                                                     ECCategoryBinder.Class,
                                                                     Cardinality.Many,
                                                                     new IECClass[] { ECClassBinder<ECGeometryAspectBinder>.Class },
                                                                     Cardinality.One);
            SetRelationshipConstraintNoPersistChangePropagation(categoryGeometryAspectRelationship.Target);

            var geometryAspectNameSetsRelationship = AddRelationship(schema, "ContentManagementModel__GeometryAspectNameSet",
                                                                     StrengthType.Holding,
                                                                     ECContentManagementModelBinder.Class,
                                                                     Cardinality.Many,
                                                                     new IECClass[] { ECGeometryAspectNameSetBinder.Class },
                                                                     Cardinality.Many);
            SetRelationshipConstraintIsMandatory(geometryAspectNameSetsRelationship.Target);
            SetRelationshipConstraintSameModel(geometryAspectNameSetsRelationship);
            // Besides the usual Holding setters, this block calls SetPreviousClassName with a
            // class-name literal that differs from the current relationship name, plus a
            // schema-name literal. The same schema-name literal is repeated in two later
            // SetPreviousClassName calls, so a change to one is worth checking against the others.
            SetPreviousClassName(geometryAspectNameSetsRelationship,
                                 "ContentManagementModel__FeatureDefinitionNameSet", "Bentley_Civil__Model_ContentManagement.03.01");

            // Same Referencing shape and single NoPersistChangePropagation setter as
            // Category___ObjectSettings, here for the annotation group class.
            var categoryAnnotationGroupRelationship = AddRelationship(schema, "Category___AnnotationGroup",
                                                                      StrengthType.Referencing,
                                                                      ECCategoryBinder.Class,
                                                                      Cardinality.Many,
                                                                      new IECClass[] { ECAnnotationGroupBinder.Class },
                                                                      Cardinality.One);
            SetRelationshipConstraintNoPersistChangePropagation(categoryAnnotationGroupRelationship.Target);

            var categoryRoleRelationship = AddRelationship(schema, "Category___Role",
                                                           StrengthType.Referencing,
                                                           ECCategoryBinder.Class,
                                                           Cardinality.Many,
                                                           new IECClass[] { ECRoleBinder.Class },
                                                           Cardinality.One);
            SetRelationshipConstraintNoPersistChangePropagation(categoryRoleRelationship.Target);

            // Holding name-set block for annotation groups, with the same two setters as the other
            // Holding name-set blocks.
            var annotationGroupNameSetsRelationship = AddRelationship(schema, "ContentManagementModel__AnnotationGroupNameSet",
                                                                      StrengthType.Holding,
                                                                      ECContentManagementModelBinder.Class,
                                                                      Cardinality.Many,
                                                                      new IECClass[] { ECAnnotationGroupNameSetBinder.Class },
                                                                      Cardinality.Many);
            SetRelationshipConstraintIsMandatory(annotationGroupNameSetsRelationship.Target);
            SetRelationshipConstraintSameModel(annotationGroupNameSetsRelationship);

            var categoryAnnotationDefinitionRelationship = AddRelationship(schema, "Category___AnnotationDefinition",
                                                                      StrengthType.Referencing,
                                                                      ECCategoryBinder.Class,
                                                                      Cardinality.Many,
                                                                      new IECClass[] { ECAnnotationDefinitionBinder.Class },
                                                                      Cardinality.One);
            SetRelationshipConstraintNoPersistChangePropagation(categoryAnnotationDefinitionRelationship.Target);


            // Holding name-set block for annotation definitions; it matches the annotation group
            // block except for the name and target class.
            var annotationDefinitionNameSetsRelationship = AddRelationship(schema, "ContentManagementModel__AnnotationDefinitionNameSet",
                                                                           StrengthType.Holding,
                                                                           ECContentManagementModelBinder.Class,
                                                                           Cardinality.Many,
                                                                           new IECClass[] { ECAnnotationDefinitionNameSetBinder.Class },
                                                                           Cardinality.Many);
            SetRelationshipConstraintIsMandatory(annotationDefinitionNameSetsRelationship.Target);
            SetRelationshipConstraintSameModel(annotationDefinitionNameSetsRelationship);

            var categoryLabelDefinitionRelationship = AddRelationship(schema, "Category___LabelDefinition",
                                                                           StrengthType.Referencing,
                                                                           ECCategoryBinder.Class,
                                                                           Cardinality.Many,
                                                                           new IECClass[] { ECLabelDefinitionBinder.Class },
                                                                           Cardinality.One);
            SetRelationshipConstraintNoPersistChangePropagation(categoryLabelDefinitionRelationship.Target);

            // Written on one line, but it follows the argument order and setter pair of the other
            // Holding name-set blocks.
            var labelDefinitionNameSetsRelationship = AddRelationship(schema, "ContentManagementModel__LabelDefinitionNameSet", StrengthType.Holding, ECContentManagementModelBinder.Class, Cardinality.Many, new IECClass[] { ECLabelDefinitionNameSetBinder.Class }, Cardinality.Many);
            SetRelationshipConstraintIsMandatory(labelDefinitionNameSetsRelationship.Target);
            SetRelationshipConstraintSameModel(labelDefinitionNameSetsRelationship);

            // The three LabelDefinition__X blocks reference ECImplicitDgnEntityBaseBinder.Class,
            // which AddDomainClasses does not add. Their cardinality slots are One after the
            // source and Many after the target, the reverse of the Category___X blocks, and all
            // three apply the same five setters in the same order.
            var labelDefinitionElementTemplatesRelationship = AddRelationship(schema, "LabelDefinition__ElementTemplate", StrengthType.Referencing, ECLabelDefinitionBinder.Class, Cardinality.One, new IECClass[] { ECImplicitDgnEntityBaseBinder.Class }, Cardinality.Many);
            // CanReferenceAnotherModel takes an explicit true and the relationship itself. The
            // next two setters act on the Target constraint, and the last two on the relationship
            // again.
            SetRelationshipConstraintCanReferenceAnotherModel(labelDefinitionElementTemplatesRelationship, true);
            SetRelationshipConstraintForceReferenceRelationshipChange(labelDefinitionElementTemplatesRelationship.Target);
            SetRelationshipConstraintIsDependencyPresentation(labelDefinitionElementTemplatesRelationship.Target);
            SetRelationshipConstraintCanReferenceNative(labelDefinitionElementTemplatesRelationship);
            SetRelationshipConstraintSameFileBackward(labelDefinitionElementTemplatesRelationship);

            // Same endpoints, cardinalities and five setters as the element-template block; only
            // the relationship name differs.
            var labelDefinitionDimensionStyleRelationship = AddRelationship(schema, "LabelDefinition__DimensionStyle", StrengthType.Referencing, ECLabelDefinitionBinder.Class, Cardinality.One, new IECClass[] { ECImplicitDgnEntityBaseBinder.Class }, Cardinality.Many);
            SetRelationshipConstraintCanReferenceAnotherModel(labelDefinitionDimensionStyleRelationship, true);
            SetRelationshipConstraintForceReferenceRelationshipChange(labelDefinitionDimensionStyleRelationship.Target);
            SetRelationshipConstraintIsDependencyPresentation(labelDefinitionDimensionStyleRelationship.Target);
            SetRelationshipConstraintCanReferenceNative(labelDefinitionDimensionStyleRelationship);
            SetRelationshipConstraintSameFileBackward(labelDefinitionDimensionStyleRelationship);

            // A third copy of that shape, for the text style relationship name.
            var labelDefinitionDgnTextStyleRelationship = AddRelationship(schema, "LabelDefinition__DgnTextStyle", StrengthType.Referencing, ECLabelDefinitionBinder.Class, Cardinality.One, new IECClass[] { ECImplicitDgnEntityBaseBinder.Class }, Cardinality.Many);
            SetRelationshipConstraintCanReferenceAnotherModel(labelDefinitionDgnTextStyleRelationship, true);
            SetRelationshipConstraintForceReferenceRelationshipChange(labelDefinitionDgnTextStyleRelationship.Target);
            SetRelationshipConstraintIsDependencyPresentation(labelDefinitionDgnTextStyleRelationship.Target);
            SetRelationshipConstraintCanReferenceNative(labelDefinitionDgnTextStyleRelationship);
            SetRelationshipConstraintSameFileBackward(labelDefinitionDgnTextStyleRelationship);

            // The processing-group references have One after the source and Many after the target,
            // and each passes true to CanReferenceAnotherModel. This FeaturizedEntity block is the
            // only one of them that also adds IsDependency on Target and IsMandatory on Source.
            var annotationProcessingGroupFeaturizedEntityRelationship = AddRelationship(schema, "AnnotationProcessingGroup__FeaturizedEntity",
                                                                                        StrengthType.Referencing,
                                                                                        ECAnnotationProcessingGroupBinder.Class,
                                                                                        Cardinality.One,
                                                                                        new IECClass[] { ECClassBinder<ECFeaturizedEntityBinder>.Class },
                                                                                        Cardinality.Many);
            SetRelationshipConstraintCanReferenceAnotherModel(annotationProcessingGroupFeaturizedEntityRelationship, true);
            SetRelationshipConstraintIsDependency(annotationProcessingGroupFeaturizedEntityRelationship.Target);
            // IsMandatory is placed on the Source here, the processing group side, while in the
            // name-set blocks it is on Target.
            SetRelationshipConstraintIsMandatory(annotationProcessingGroupFeaturizedEntityRelationship.Source);

            // The role and annotation group references from the processing group set only
            // CanReferenceAnotherModel, with no dependency or mandatory flag.
            var annotationProcessingGroupRoleRelationship = AddRelationship(schema, "AnnotationProcessingGroup__Role",
                                                                                        StrengthType.Referencing,
                                                                                        ECAnnotationProcessingGroupBinder.Class,
                                                                                        Cardinality.One,
                                                                                        new IECClass[] { ECRoleBinder.Class },
                                                                                        Cardinality.Many);
            SetRelationshipConstraintCanReferenceAnotherModel(annotationProcessingGroupRoleRelationship, true);

            var annotationProcessingGroupAnnotationGroupRelationship = AddRelationship(schema, "AnnotationProcessingGroup__AnnotationGroup",
                                                                                        StrengthType.Referencing,
                                                                                        ECAnnotationProcessingGroupBinder.Class,
                                                                                        Cardinality.One,
                                                                                        new IECClass[] { ECAnnotationGroupBinder.Class },
                                                                                        Cardinality.Many);
            SetRelationshipConstraintCanReferenceAnotherModel(annotationProcessingGroupAnnotationGroupRelationship, true);

            // Unlike the other processing-group relationships this one is an Embedding, with Many
            // after the source and One after the target. Its Target gets both IsDependency and
            // IsMandatory.
            var annotationProcessingGroupAnnotationRelationship = AddRelationship(schema, "AnnotationProcessingGroup__Annotation",
                                                                                  StrengthType.Embedding,
                                                                                  ECAnnotationProcessingGroupBinder.Class,
                                                                                  Cardinality.Many,
                                                                                  new IECClass[] { ECAnnotationBinder.Class },
                                                                                  Cardinality.One);
            SetRelationshipConstraintIsDependency(annotationProcessingGroupAnnotationRelationship.Target);
            SetRelationshipConstraintIsMandatory(annotationProcessingGroupAnnotationRelationship.Target);

            // Annotation to definition is a reference that may cross models and marks the
            // definition side as a dependency. Unlike the processing-group to featurized-entity
            // block, it sets no IsMandatory.
            var annotationAnnotationDefinitionRelationship = AddRelationship(schema, "Annotation__AnnotationDefinition",
                                                                            StrengthType.Referencing,
                                                                            ECAnnotationBinder.Class,
                                                                            Cardinality.One,
                                                                            new IECClass[] { ECAnnotationDefinitionBinder.Class },
                                                                            Cardinality.Many);
            SetRelationshipConstraintCanReferenceAnotherModel(annotationAnnotationDefinitionRelationship, true);
            SetRelationshipConstraintIsDependency(annotationAnnotationDefinitionRelationship.Target);
        
            // AnnotationGroup embeds its role set with One after the target. The Target is made
            // both mandatory and ordered, and this is the only block in the method that calls
            // SetRelationshipConstraintIsOrdered.
            var annotationGroupRoleSetRelationship = AddRelationship(schema, "AnnotationGroup__RoleSet",
                                                                     StrengthType.Embedding,
                                                                     ECAnnotationGroupBinder.Class,
                                                                     Cardinality.Many,
                                                                     new IECClass[] { ECRoleSetBinder.Class },
                                                                     Cardinality.One);
            SetRelationshipConstraintIsMandatory(annotationGroupRoleSetRelationship.Target);
            SetRelationshipConstraintIsOrdered(annotationGroupRoleSetRelationship.Target);
            // Built inline without a variable: only the Source constraint of the returned
            // relationship is used, to mark it mandatory. Adding another setter later would
            // require storing the result first.
            SetRelationshipConstraintIsMandatory(AddRelationship(schema, "RoleSet__AnnotationDefinition",
                                                                     StrengthType.Referencing,
                                                                     ECRoleSetBinder.Class,
                                                                     Cardinality.One,
                                                                     new IECClass[] { ECAnnotationDefinitionBinder.Class },
                                                                     Cardinality.Many).Source);

            // AddRelationship2 is called with the explicit ECHelpers prefix and takes its
            // arguments in a different order: an array of source classes comes before the single
            // target class. Both generic-bound classes are sources, and only the Target gets
            // IsMandatory.
            SetRelationshipConstraintIsMandatory(ECHelpers.AddRelationship2(schema, "GeometryAspect__AnnotationGroupReference", StrengthType.Embedding,
                                                                 new IECClass[]{ ECClassBinder<ECGeometryAspectBinder>.Class,
                                                                                 ECClassBinder<ECApplicationObjectSettingsBinder>.Class }, Cardinality.Many, ECAnnotationGroupReferenceBinder.Class, Cardinality.One).Target);

            // Holding from the reference to the annotation group. Source is mandatory, and Target
            // gets NoReferenceModificationPropagation, a setter used elsewhere only on the
            // ApplicationObjectSettings__GeometryAspect blocks.
            var annotationGroupReferenceAnnotationGroupRelationship = AddRelationship(schema, "AnnotationGroupReference__AnnotationGroup",
                                                                                      StrengthType.Holding,
                                                                                      ECAnnotationGroupReferenceBinder.Class,
                                                                                      Cardinality.One,
                                                                                      new IECClass[] { ECAnnotationGroupBinder.Class },
                                                                                      Cardinality.Many);
            // Mandatory is placed on the Source constraint, the annotation group reference side,
            // not on the held annotation group.
            SetRelationshipConstraintIsMandatory(annotationGroupReferenceAnnotationGroupRelationship.Source);
            SetRelationshipConstraintNoReferenceModificationPropagation(annotationGroupReferenceAnnotationGroupRelationship.Target);

            // Two more inline relationships: AnnotationGroupReference embeds RoleSetOverrides with
            // the Target mandatory, and RoleSetOverrides references a RoleSet with the Source
            // mandatory.
            SetRelationshipConstraintIsMandatory(AddRelationship(schema, "AnnotationGroupReference__RoleSetOverrides",
                                                                 StrengthType.Embedding,
                                                                 ECAnnotationGroupReferenceBinder.Class,
                                                                 Cardinality.Many,
                                                                 new IECClass[] { ECRoleSetOverridesBinder.Class },
                                                                 Cardinality.One).Target);
            SetRelationshipConstraintIsMandatory(AddRelationship(schema, "RoleSetOverrides__RoleSet",
                                                                 StrengthType.Referencing,
                                                                 ECRoleSetOverridesBinder.Class,
                                                                 Cardinality.One,
                                                                 new IECClass[] { ECRoleSetBinder.Class },
                                                                 Cardinality.Many).Source);

            // The return value is discarded, so RoleSetBase__Role gets no setters at all. It has
            // One in both cardinality slots and uses the generic-bound role set base class as its
            // source.
            AddRelationship(schema, "RoleSetBase__Role",
                            StrengthType.Referencing,
                            ECClassBinder<ECRoleSetBaseBinder>.Class,
                            Cardinality.One,
                            new IECClass[] { ECRoleBinder.Class },
                            Cardinality.One);

            // One in both cardinality slots. Target gets NoReferenceModificationPropagation and
            // Source gets NoPersistChangePropagation, while SetRelationshipTargetIsNamed takes the
            // whole relationship.
            var applicationObjectSettingsGeometryAspectRelationships = AddRelationship(schema, "ApplicationObjectSettings__GeometryAspect",
                                                                                       StrengthType.Referencing,
                                                                                       ECClassBinder<ECApplicationObjectSettingsBinder>.Class,
                                                                                       Cardinality.One,
                                                                                       new IECClass[] { ECClassBinder<ECGeometryAspectBinder>.Class },
                                                                                       Cardinality.One);
            SetRelationshipConstraintNoReferenceModificationPropagation(applicationObjectSettingsGeometryAspectRelationships.Target);
            SetRelationshipConstraintNoPersistChangePropagation(applicationObjectSettingsGeometryAspectRelationships.Source);
            SetRelationshipTargetIsNamed(applicationObjectSettingsGeometryAspectRelationships);

            // The _V2 block keeps the endpoints, cardinalities and propagation setters of the
            // block above and adds ForceReferenceRelationshipChange on Target. It calls
            // SetRelationshipTargetHasProperties where the block above calls
            // SetRelationshipTargetIsNamed.
            var applicationObjectSettingsGeometryAspect1Relationships = AddRelationship(schema, "ApplicationObjectSettings__GeometryAspect_V2",
                                                                                        StrengthType.Referencing,
                                                                                        ECClassBinder<ECApplicationObjectSettingsBinder>.Class,
                                                                                        Cardinality.One,
                                                                                        new IECClass[] { ECClassBinder<ECGeometryAspectBinder>.Class },
                                                                                        Cardinality.One);
            SetRelationshipConstraintNoReferenceModificationPropagation(applicationObjectSettingsGeometryAspect1Relationships.Target);
            SetRelationshipConstraintForceReferenceRelationshipChange(applicationObjectSettingsGeometryAspect1Relationships.Target);
            SetRelationshipConstraintNoPersistChangePropagation(applicationObjectSettingsGeometryAspect1Relationships.Source);
            SetRelationshipTargetHasProperties(applicationObjectSettingsGeometryAspect1Relationships);

            var applicationObjectSettingsGeometryAspect2Relationships = AddRelationship(schema, "ApplicationObjectSettings__GeometryAspect_V2",
                                                                                        StrengthType.Referencing,
                                                                                        ECClassBinder<ECApplicationObjectSettingsBinder>.Class,
                                                                                        Cardinality.One,
                                                                                        new IECClass[] { ECClassBinder<ECGeometryAspectBinder>.Class },
                                                                                        Cardinality.One);
            SetRelationshipConstraintNoReferenceModificationPropagation(applicationObjectSettingsGeometryAspect2Relationships.Target);
            SetRelationshipConstraintForceReferenceRelationshipChange(applicationObjectSettingsGeometryAspect2Relationships.Target);
            SetRelationshipConstraintNoPersistChangePropagation(applicationObjectSettingsGeometryAspect2Relationships.Source);
            SetRelationshipTargetHasProperties(applicationObjectSettingsGeometryAspect2Relationships);
            
            // ObjectSettingsRule references object settings with One after the source and Many
            // after the target. SetPreviousClassName is called first, before the constraint
            // setters.
            var objectSettingsRuleObjectSettingsRelationship = AddRelationship(schema, "ObjectSettingsRule__ObjectSettings",
                                                                               StrengthType.Referencing,
                                                                               ECObjectSettingsRuleBinder.Class,
                                                                               Cardinality.One,
                                                                               new IECClass[] { ECObjectSettingsBinder.Class },
                                                                               Cardinality.Many);
            SetPreviousClassName(objectSettingsRuleObjectSettingsRelationship, 
                                 "FeatureDefinitionRule__FeatureDefinition",
                                 "Bentley_Civil__Model_ContentManagement.03.01");
            // The two setters on the Target constraint, the object settings side, are followed by
            // two on the Source, the rule side.
            SetRelationshipConstraintForceReferenceRelationshipChange(objectSettingsRuleObjectSettingsRelationship.Target);
            SetRelationshipConstraintIsDependencyPresentation(objectSettingsRuleObjectSettingsRelationship.Target);
            // The Source carries both NoChangePropagationToParent and IsMandatory.
            // GeometryAspectRule__GeometryAspect below repeats the same four setters with the same
            // Source/Target split.
            SetRelationshipConstraintNoChangePropagationToParent(objectSettingsRuleObjectSettingsRelationship.Source);
            SetRelationshipConstraintIsMandatory(objectSettingsRuleObjectSettingsRelationship.Source);

            // ObjectSettings embeds one application object settings, with Many after the source
            // and One after the target. Target is mandatory and SameModel is set on the
            // relationship.
            var objectSettingsApplicationObjectSettingsRelationship = AddRelationship(schema, "ObjectSettings__ApplicationObjectSettings",
                                                                                      StrengthType.Embedding,
                                                                                      ECObjectSettingsBinder.Class,
                                                                                      Cardinality.Many,
                                                                                      new IECClass[] { ECClassBinder<ECApplicationObjectSettingsBinder>.Class },
                                                                                      Cardinality.One);
            SetRelationshipConstraintIsMandatory(objectSettingsApplicationObjectSettingsRelationship.Target);
            SetRelationshipConstraintSameModel(objectSettingsApplicationObjectSettingsRelationship);

            // Same four setters as ObjectSettingsRule__ObjectSettings, but with Holding strength
            // instead of Referencing. The source is the geometry aspect rule class, and the target
            // is the generic-bound geometry aspect.
            var objectSettingsGeometryAspectRuleObjectSettingsRelationship = AddRelationship(schema, "GeometryAspectRule__GeometryAspect",
                                                                                             StrengthType.Holding,
                                                                                             ECGeometryAspectRuleBinder.Class,
                                                                                             Cardinality.One,
                                                                                             new IECClass[] { ECClassBinder<ECGeometryAspectBinder>.Class },
                                                                                             Cardinality.Many);
            SetRelationshipConstraintForceReferenceRelationshipChange(objectSettingsGeometryAspectRuleObjectSettingsRelationship.Target);
            SetRelationshipConstraintIsDependencyPresentation(objectSettingsGeometryAspectRuleObjectSettingsRelationship.Target);
            SetRelationshipConstraintNoChangePropagationToParent(objectSettingsGeometryAspectRuleObjectSettingsRelationship.Source);
            SetRelationshipConstraintIsMandatory(objectSettingsGeometryAspectRuleObjectSettingsRelationship.Source);

            // FeaturizedEntity embeds geometry aspect rules with Many in both slots. SameElement
            // goes on the relationship and Target is mandatory with forced reference change, while
            // IsDependencyPresentation sits on the Source, the reverse side from the
            // rule-to-aspect block above.
            var impliedFeaturizedEntityObjectSettingsRulesRelationship = AddRelationship(schema, "FeaturizedEntity__GeometryAspectRule",
                                                                                         StrengthType.Embedding,
                                                                                         ECClassBinder<ECFeaturizedEntityBinder>.Class,
                                                                                         Cardinality.Many,
                                                                                         new IECClass[] { ECGeometryAspectRuleBinder.Class },
                                                                                         Cardinality.Many);
            SetRelationshipConstraintForceReferenceRelationshipChange(impliedFeaturizedEntityObjectSettingsRulesRelationship.Target);
            SetRelationshipConstraintSameElement(impliedFeaturizedEntityObjectSettingsRulesRelationship);
            SetRelationshipConstraintIsMandatory(impliedFeaturizedEntityObjectSettingsRulesRelationship.Target);
            SetRelationshipConstraintIsDependencyPresentation(impliedFeaturizedEntityObjectSettingsRulesRelationship.Source);

            // Same setters as the block above, applied to object settings rules, plus a
            // SetPreviousClassName call that reuses the shared schema-name literal.
            var impliedFeatureFeatureDefinitionRulesRelationship = AddRelationship(schema, "FeaturizedEntity__ObjectSettingsRule",
                                                                                   StrengthType.Embedding,
                                                                                   ECClassBinder<ECFeaturizedEntityBinder>.Class,
                                                                                   Cardinality.Many,
                                                                                   new IECClass[] { ECObjectSettingsRuleBinder.Class },
                                                                                   Cardinality.Many);
            SetPreviousClassName(impliedFeatureFeatureDefinitionRulesRelationship,
                                 "FeaturizedEntity__FeatureDefinitionRule",
                                 "Bentley_Civil__Model_ContentManagement.03.01");
            SetRelationshipConstraintForceReferenceRelationshipChange(impliedFeatureFeatureDefinitionRulesRelationship.Target);
            SetRelationshipConstraintSameElement(impliedFeatureFeatureDefinitionRulesRelationship);
            SetRelationshipConstraintIsMandatory(impliedFeatureFeatureDefinitionRulesRelationship.Target);
            SetRelationshipConstraintIsDependencyPresentation(impliedFeatureFeatureDefinitionRulesRelationship.Source);
        }

        /// <summary>
        /// Static and not readonly. It is read in the base constructor call each time a factory is
        /// created, and its two numbers are passed to SchemaRevision as given.
        /// </summary>
        private static SchemaRevision CONTENTMANAGEMENT_SCHEMA_REVISION = new SchemaRevision(54, 1);
    }
}
