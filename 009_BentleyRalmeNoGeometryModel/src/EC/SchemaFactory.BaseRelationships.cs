/*
 * Registers the relationship classes that tie the geometry model's EC classes (spaces, entities,
 * name sets, rules, stationing, cant, speed and key-station data) onto the schema passed to
 * AddGeometricModelBaseRelationships. Each block calls schema.AddImplicitRelationship or
 * schema.AddRelationship with a class name, a strength, source classes with a cardinality and
 * target classes with a cardinality. It then calls constraint setters on the returned
 * IECRelationshipClass or on its Source and Target ends. The schema keeps every class; the locals
 * exist only so several setters can be applied. The two LinearEntity2d interval relationships are
 * passed into the IntervalDefinitionRule relationship, so they must be created before it.
 */
using Bentley.ECObjects.Schema;

using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Dgn;
using Bentley.RalmeNo.CadSystem.Interfaces;
using Bentley.UOR;
using Bentley.RalmeNo.Geometry.EC;
using Bentley.RalmeNo.GeometryModel.SuperElevation.EC;
using Bentley.RalmeNo.GeometryModel.IR.EC;
using Bentley.RalmeNo.GeometryModel.Rail.EC;
using Bentley.RalmeNo.GeometryModel.RoadwayDesigner.EC;

namespace Bentley.RalmeNo.GeometryModel.EC
  {
  public partial class SchemaFactory : CivilSchemaBuilder
    {

    /// <summary>
    /// Adds every relationship to the schema it is given, one block after another, and returns
    /// nothing, so callers reach the new classes only through that schema. Nothing here checks for
    /// names already present, so a second call on the same schema would ask it to add every name
    /// again. Most blocks depend only on binder classes; the exception is the interval-rule block,
    /// which reads two relationships created earlier in this method.
    /// </summary>
    private void AddGeometricModelBaseRelationships (IECSchema schema)
      {
      // Embedding relationship from a geometric space to four target classes at once: geometric
      // entities, geometric components, graphic containers and superelevation lane entities. The
      // first cardinality is paired with the source class and the second, One, with the target
      // list. It is built through AddImplicitRelationship, unlike the explicit long-section
      // variant registered further down.
      IECRelationshipClass crClGSpaceToGeomEntity = schema.AddImplicitRelationship ("GeometricSpace__GeometricEntity", StrengthType.Embedding, ECGeometricSpaceBinder.Class,
      Cardinality.OneToMany, new IECClass[] { ECClassBinder<ECGeometricEntityBinder>.Class, ECClassBinder<ECGeometricComponentBinder>.Class, ECClassBinder<ECGraphicContainerBinder>.Class, ECSuperElevationLaneEntityBinder.Class }, Cardinality.One);
      // Both ends opt out of persist change propagation, the target is made mandatory and the
      // source opts out of reference-modification propagation. The same four calls, in the same
      // order, follow each of the three ThreeDSpace relationships below, so a change to this set
      // usually belongs in all four blocks.
      crClGSpaceToGeomEntity.Source.SetRelationshipConstraintNoPersistChangePropagation ();
      crClGSpaceToGeomEntity.Target.SetRelationshipConstraintNoPersistChangePropagation ();
      // Only the Target end receives the mandatory call here; the Source end is left without one.
      crClGSpaceToGeomEntity.Target.SetRelationshipConstraintIsMandatory ();
      crClGSpaceToGeomEntity.Source.SetRelationshipConstraintNoReferenceModificationPropagation ();

      // The three ThreeDSpace relationships share their shape and differ only in name and single
      // target class: DTM entity, mesh surface entity and scalable mesh entity. Each uses
      // AddImplicitRelationship, Embedding strength and the OneToMany/One cardinality pair.
      IECRelationshipClass rClThreeDSpaceDTMEntity = schema.AddImplicitRelationship ("ThreeDSpace__DTMEntity", StrengthType.Embedding, ECThreeDSpaceBinder.Class,
      Cardinality.OneToMany, new IECClass[] { ECDTMEntityBinder.Class }, Cardinality.One);
      rClThreeDSpaceDTMEntity.Source.SetRelationshipConstraintNoPersistChangePropagation ();
      rClThreeDSpaceDTMEntity.Target.SetRelationshipConstraintNoPersistChangePropagation ();
      rClThreeDSpaceDTMEntity.Target.SetRelationshipConstraintIsMandatory ();
      rClThreeDSpaceDTMEntity.Source.SetRelationshipConstraintNoReferenceModificationPropagation ();

      // Same shape as the DTM entity block, with the mesh surface entity binder as the only
      // target.
      IECRelationshipClass rClThreeDSpaceMesh = schema.AddImplicitRelationship ("ThreeDSpace__MeshSurfaceEntity", StrengthType.Embedding, ECThreeDSpaceBinder.Class,
      Cardinality.OneToMany, new IECClass[] { ECMeshSurfaceEntityBinder.Class }, Cardinality.One);
      rClThreeDSpaceMesh.Source.SetRelationshipConstraintNoPersistChangePropagation ();
      rClThreeDSpaceMesh.Target.SetRelationshipConstraintNoPersistChangePropagation ();
      rClThreeDSpaceMesh.Target.SetRelationshipConstraintIsMandatory ();
      rClThreeDSpaceMesh.Source.SetRelationshipConstraintNoReferenceModificationPropagation ();

      // Same shape again, with the scalable mesh entity binder as the only target.
      IECRelationshipClass rClThreeDSpaceScalableMeshEntity = schema.AddImplicitRelationship ("ThreeDSpace__ScalableMeshEntity", StrengthType.Embedding, ECThreeDSpaceBinder.Class,
      Cardinality.OneToMany, new IECClass[] { ECScalableMeshEntityBinder.Class }, Cardinality.One);
      rClThreeDSpaceScalableMeshEntity.Source.SetRelationshipConstraintNoPersistChangePropagation ();
      rClThreeDSpaceScalableMeshEntity.Target.SetRelationshipConstraintNoPersistChangePropagation ();
      rClThreeDSpaceScalableMeshEntity.Target.SetRelationshipConstraintIsMandatory ();
      rClThreeDSpaceScalableMeshEntity.Source.SetRelationshipConstraintNoReferenceModificationPropagation ();

      // Explicit counterpart built with AddRelationship. Its source is the long-section space
      // rather than the general geometric space, and its target list holds only the geometric
      // entity class. The four constraint calls match the implicit GeometricSpace__GeometricEntity
      // block.
      IECRelationshipClass rClLongSectionSpaceToEntity = schema.AddRelationship ("GeometricSpace__GeometricEntity_Explicit", StrengthType.Embedding, ECLongSectionSpaceBinder.Class,
      Cardinality.OneToMany, new IECClass[] { ECClassBinder<ECGeometricEntityBinder>.Class }, Cardinality.One);
      rClLongSectionSpaceToEntity.Source.SetRelationshipConstraintNoPersistChangePropagation ();
      rClLongSectionSpaceToEntity.Target.SetRelationshipConstraintNoPersistChangePropagation ();
      rClLongSectionSpaceToEntity.Target.SetRelationshipConstraintIsMandatory ();
      rClLongSectionSpaceToEntity.Source.SetRelationshipConstraintNoReferenceModificationPropagation ();

      // Links geometric spaces to their object-status class. Unlike the entity blocks above, it
      // only disables persist change propagation on both ends and makes no mandatory or
      // reference-modification call.
      IECRelationshipClass rClGSpaceToGeoObjectStatus = schema.AddRelationship ("GeometricSpace__GeometricObjectStatus", StrengthType.Embedding, ECGeometricSpaceBinder.Class,
      Cardinality.OneToMany, new IECClass[] { ECGeometricObjectStatusBinder.Class }, Cardinality.One);
      rClGSpaceToGeoObjectStatus.Source.SetRelationshipConstraintNoPersistChangePropagation ();
      rClGSpaceToGeoObjectStatus.Target.SetRelationshipConstraintNoPersistChangePropagation ();

      // The plan-space relationship is configured inline on the value AddRelationship returns, so
      // no variable holds it; only its Target end gets NoChangePropagationToParent. All three
      // model-to-space links here use Referencing strength with OneToMany on both sides.
      schema.AddRelationship ("GeometricModel__PlanSpace", StrengthType.Referencing, ECGeometricModelBinder.Class, Cardinality.OneToMany, new IECClass[] { ECPlanSpaceBinder.Class }, Cardinality.OneToMany).Target.SetRelationshipConstraintNoChangePropagationToParent ();
      // Here the same-file constraint is set on the relationship class itself rather than on one
      // of its ends, and no mandatory call is made.
      schema.AddRelationship ("GeometricModel__DynamicCrossSectionSpace", StrengthType.Referencing, ECGeometricModelBinder.Class, Cardinality.OneToMany, new IECClass[] { ECDynamicCrossSectionSpaceBinder.Class }, Cardinality.OneToMany).SetRelationshipConstraintSameFile ();
      // The ThreeDSpace link needs three settings, so it is kept in a variable. The target is made
      // mandatory, references into another model are allowed with true, and the same-file rule is
      // applied to the whole relationship.
      IECRelationshipClass rClGeoModelToThreeDSpace = schema.AddRelationship ("GeometricModel__ThreeDSpace", StrengthType.Referencing, ECGeometricModelBinder.Class, Cardinality.OneToMany, new IECClass[] { ECThreeDSpaceBinder.Class }, Cardinality.OneToMany);
      rClGeoModelToThreeDSpace.Target.SetRelationshipConstraintIsMandatory ();
      rClGeoModelToThreeDSpace.SetRelationshipConstraintCanReferenceAnotherModel (true);
      rClGeoModelToThreeDSpace.SetRelationshipConstraintSameFile ();

      // Holding-strength link from a ThreeDSpace to a surface entity, with ZeroToOne paired with
      // the source. The target is the surface entity class reached through ECClassBinder, not the
      // DTM entity binder used above. References into another model are enabled directly on the
      // returned class.
      schema.AddRelationship ("ThreeDSpace__DTMEntity_Default", StrengthType.Holding, ECThreeDSpaceBinder.Class, Cardinality.ZeroToOne, new IECClass[] { ECClassBinder<ECSurfaceEntityBinder>.Class }, Cardinality.OneToMany).SetRelationshipConstraintCanReferenceAnotherModel (true);

      // Self-relationship in which one geometric model embeds another, ZeroToOne on both sides.
      // Its Target end is marked as dependent on reference attachment; this is the only call to
      // that setter in this method.
      schema.AddImplicitRelationship ("GeometricModel__GeometricModel_Reference", StrengthType.Embedding, ECGeometricModelBinder.Class, Cardinality.ZeroToOne, new IECClass[] { ECGeometricModelBinder.Class }, Cardinality.ZeroToOne).Target.SetRelationshipConstraintIsDependentOnReferenceAttachment ();

      // Uses the overload that takes several source classes and one target class, so either a
      // geometric model or a geometric component can hold the point entity name set. The same two
      // sources appear in each GeometricContainer name-set relationship that follows.
      IECRelationshipClass rClGCPointEntityNameSetRelationship = schema.AddRelationship ("GeometricContainer__PointEntityNameSet",
      StrengthType.Referencing, new IECClass[] { ECGeometricModelBinder.Class, ECClassBinder<ECGeometricComponentBinder>.Class }, Cardinality.OneToMany, ECPointEntityNameSetBinder.Class, Cardinality.OneToMany);
      // Name-set targets are mandatory and must sit in the same element as their container. Each
      // GeometricContainer name-set block repeats this pair of calls.
      rClGCPointEntityNameSetRelationship.Target.SetRelationshipConstraintIsMandatory ();
      rClGCPointEntityNameSetRelationship.SetRelationshipConstraintSameElement ();
      // Passes this relationship, the name string and the schema string to
      // ECHelpers.SetPreviousClassName. Only some name-set blocks make this call, and each passes
      // its own strings.
      ECHelpers.SetPreviousClassName (rClGCPointEntityNameSetRelationship, "PlanSpace__PointEntity2dNameSet", "Bentley_Civil__Model_Geometry.02.01");

      IECRelationshipClass rcGCLinearEntityNameSetRelationship = schema.AddRelationship ("GeometricContainer__LinearEntityNameSet",
      StrengthType.Referencing, new IECClass[] { ECGeometricModelBinder.Class, ECClassBinder<ECGeometricComponentBinder>.Class }, Cardinality.OneToMany, ECLinearEntityNameSetBinder.Class, Cardinality.OneToMany);
      rcGCLinearEntityNameSetRelationship.Target.SetRelationshipConstraintIsMandatory ();
      rcGCLinearEntityNameSetRelationship.SetRelationshipConstraintSameElement ();
      // Same helper call, with the linear-entity name set's own name string and the same schema
      // string as the point-entity block.
      ECHelpers.SetPreviousClassName (rcGCLinearEntityNameSetRelationship, "PlanSpace__LinearEntity2dInPlanNameSet", "Bentley_Civil__Model_Geometry.02.01");

      // The surface, solid and cell name sets repeat the container pattern without a
      // SetPreviousClassName call.
      IECRelationshipClass ClGCSurfaceEntityNameSetRelationship = schema.AddRelationship ("GeometricContainer__SurfaceEntityNameSet",
     StrengthType.Referencing, new IECClass[] { ECGeometricModelBinder.Class, ECClassBinder<ECGeometricComponentBinder>.Class }, Cardinality.OneToMany, ECSurfaceEntityNameSetBinder.Class, Cardinality.OneToMany);
      ClGCSurfaceEntityNameSetRelationship.Target.SetRelationshipConstraintIsMandatory ();
      ClGCSurfaceEntityNameSetRelationship.SetRelationshipConstraintSameElement ();

      IECRelationshipClass rClGCSolidEntityNameSetRelationship = schema.AddRelationship ("GeometricContainer__SolidEntityNameSet",
     StrengthType.Referencing, new IECClass[] { ECGeometricModelBinder.Class, ECClassBinder<ECGeometricComponentBinder>.Class }, Cardinality.OneToMany, ECSolidEntityNameSetBinder.Class, Cardinality.OneToMany);
      rClGCSolidEntityNameSetRelationship.Target.SetRelationshipConstraintIsMandatory ();
      rClGCSolidEntityNameSetRelationship.SetRelationshipConstraintSameElement ();

      IECRelationshipClass rcGCCellEntityNameSetRelationship = schema.AddRelationship ("GeometricContainer__CellEntityNameSet",
      StrengthType.Referencing, new IECClass[] { ECGeometricModelBinder.Class, ECClassBinder<ECGeometricComponentBinder>.Class }, Cardinality.OneToMany, ECCellEntityNameSetBinder.Class, Cardinality.OneToMany);
      rcGCCellEntityNameSetRelationship.Target.SetRelationshipConstraintIsMandatory ();
      rcGCCellEntityNameSetRelationship.SetRelationshipConstraintSameElement ();

      // The geometric-component name set uses the same container sources, mandatory target and
      // same-element rule.
      IECRelationshipClass rcGCGeometricComponentNameSetRelationship = schema.AddRelationship ("GeometricContainer__GeometricComponentNameSet",
      StrengthType.Referencing, new IECClass[] { ECGeometricModelBinder.Class, ECClassBinder<ECGeometricComponentBinder>.Class }, Cardinality.OneToMany, ECGeometricComponentNameSetBinder.Class, Cardinality.OneToMany);
      rcGCGeometricComponentNameSetRelationship.Target.SetRelationshipConstraintIsMandatory ();
      rcGCGeometricComponentNameSetRelationship.SetRelationshipConstraintSameElement ();
      // This relationship is passed to ECHelpers with a schema string that differs from the one
      // used by the point and linear name-set blocks.
      ECHelpers.SetPreviousClassName (rcGCGeometricComponentNameSetRelationship, "IRModel__RoundaboutNameSet", "Bentley_Civil__Model_IR.02.01");

      // Plan space refers to its imported-entities collection. Besides the mandatory target, it is
      // held to both the same model and the same element; this is the only block here that sets
      // both.
      IECRelationshipClass rClPlRModelImportEntities = schema.AddRelationship ("PlanSpace__ImportedEntities", StrengthType.Referencing,
      ECPlanSpaceBinder.Class, Cardinality.OneToMany, new IECClass[] { ECImportedEntitiesBinder.Class }, Cardinality.OneToMany);
      rClPlRModelImportEntities.Target.SetRelationshipConstraintIsMandatory ();
      rClPlRModelImportEntities.SetRelationshipConstraintSameModel ();
      rClPlRModelImportEntities.SetRelationshipConstraintSameElement ();

      // An imported-entities collection refers to imported-entity records, with ZeroToMany paired
      // with the target. The target is mandatory and does not propagate persist changes, and the
      // relationship must stay within one model.
      IECRelationshipClass rClImportEntitiesEntityRelationship = schema.AddRelationship ("ImportedEntities__ImportedEntity", StrengthType.Referencing,
      ECImportedEntitiesBinder.Class, Cardinality.OneToMany, new IECClass[] { ECImportedEntityBinder.Class }, Cardinality.ZeroToMany);
      rClImportEntitiesEntityRelationship.Target.SetRelationshipConstraintIsMandatory ();
      rClImportEntitiesEntityRelationship.Target.SetRelationshipConstraintNoPersistChangePropagation ();
      rClImportEntitiesEntityRelationship.SetRelationshipConstraintSameModel ();
      // Passes a name string spelled with a single underscore, together with a schema string, to
      // ECHelpers.SetPreviousClassName.
      ECHelpers.SetPreviousClassName (rClImportEntitiesEntityRelationship, "ImportedEntities_ImportEntity", "Bentley_Civil__Model_Geometry.02.01");

      // Each imported entity embeds a model entity reached through ECClassBinder with the Model.EC
      // entity binder. Here it is the Source end that is mandatory, not the target as in most
      // blocks above.
      IECRelationshipClass rClImportedEntityEntityRelationship = schema.AddRelationship ("ImportedEntity__Entity", StrengthType.Embedding,
    ECImportedEntityBinder.Class, Cardinality.OneToMany, new IECClass[] { ECClassBinder<Model.EC.ECEntityBinder>.Class }, Cardinality.OneToMany);
      rClImportedEntityEntityRelationship.Source.SetRelationshipConstraintIsMandatory ();

      // Object status for geometric entities. The target is the Model.EC object-status binder, not
      // the geometric object-status class used for spaces above. Only persist change propagation
      // is turned off on both ends.
      IECRelationshipClass rClGeoEntityToObjectStatus = schema.AddRelationship ("GeometricEntity__ObjectStatus", StrengthType.Embedding,
      ECClassBinder<ECGeometricEntityBinder>.Class, Cardinality.OneToMany, new IECClass[] { Model.EC.ECObjectStatusBinder.Class }, Cardinality.OneToMany);
      rClGeoEntityToObjectStatus.Source.SetRelationshipConstraintNoPersistChangePropagation ();
      rClGeoEntityToObjectStatus.Target.SetRelationshipConstraintNoPersistChangePropagation ();

      // Links a 2D linear entity to its interval definition. The target stops change propagation
      // to its parent, must share the element and is mandatory.
      IECRelationshipClass rClLinearEntity2dIntervalDefinition = schema.AddRelationship ("LinearEntity2d__IntervalDefinition", StrengthType.Referencing,
      ECClassBinder<ECLinearEntity2dBinder>.Class, Cardinality.OneToMany, new IECClass[] { ECIntervalDefinitionBinder.Class }, Cardinality.OneToMany);
      rClLinearEntity2dIntervalDefinition.Target.SetRelationshipConstraintNoChangePropagationToParent ();
      rClLinearEntity2dIntervalDefinition.SetRelationshipConstraintSameElement ();
      rClLinearEntity2dIntervalDefinition.Target.SetRelationshipConstraintIsMandatory ();

      // Joins a complex linear-element rule entry to a profile entity. No same-element or
      // same-model rule is set; only the target's no-propagation-to-parent and mandatory flags are
      // set.
      IECRelationshipClass rClLinearEntity2dProfile = schema.AddRelationship ("ComplexLinElemToLinearEntity2dRuleEntry__ProfileEntity", StrengthType.Referencing,
      ECComplexLinElemToLinearEntity2dRuleEntryBinder.Class, Cardinality.OneToMany, new IECClass[] { ECProfileEntityBinder.Class }, Cardinality.OneToMany);
      rClLinearEntity2dProfile.Target.SetRelationshipConstraintNoChangePropagationToParent ();
      rClLinearEntity2dProfile.Target.SetRelationshipConstraintIsMandatory ();

      // Holding self-relationship from a 2D linear entity to zero or more 2D linear entities. The
      // target is ordered, mandatory and a selected propagation dependency target. The
      // IntervalDefinitionRule block below passes this variable to
      // SetRelationshipConstraintIsSelectedDependencyTarget, so this block must run first.
      IECRelationshipClass rClLinear2dIntervalRelationship = schema.AddRelationship ("LinearEntity2d__LinearEntity2d_Interval", StrengthType.Holding,
      ECClassBinder<ECLinearEntity2dBinder>.Class, Cardinality.OneToMany, new IECClass[] { ECClassBinder<ECLinearEntity2dBinder>.Class }, Cardinality.ZeroToMany);
      rClLinear2dIntervalRelationship.Target.SetRelationshipConstraintIsOrdered ();
      rClLinear2dIntervalRelationship.Target.SetRelationshipConstraintIsMandatory ();
      rClLinear2dIntervalRelationship.Target.SetRelationshipConstraintIsSelectedPropagationDependencyTarget ();

      // Second holding self-relationship, the interval pool. It differs from the interval
      // relationship by stopping change propagation to the parent where that one is ordered. It
      // too is handed to the rule relationship below, so it must stay above that block.
      IECRelationshipClass rClLinear2dIntervalPoolRelationship = schema.AddRelationship ("LinearEntity2d__LinearEntity2d_IntervalPool", StrengthType.Holding,
      ECClassBinder<ECLinearEntity2dBinder>.Class, Cardinality.OneToMany, new IECClass[] { ECClassBinder<ECLinearEntity2dBinder>.Class }, Cardinality.ZeroToMany);
      rClLinear2dIntervalPoolRelationship.Target.SetRelationshipConstraintNoChangePropagationToParent ();
      rClLinear2dIntervalPoolRelationship.Target.SetRelationshipConstraintIsMandatory ();
      rClLinear2dIntervalPoolRelationship.Target.SetRelationshipConstraintIsSelectedPropagationDependencyTarget ();

      // Ties a 2D linear entity to its interval definition rule. The target stops propagation to
      // the parent, must share the element and is mandatory, and the Source end is made a
      // dependency.
      IECRelationshipClass rClLinear2dRuleIntervalRelationship = schema.AddRelationship ("LinearEntity2d__IntervalDefinitionRule", StrengthType.Referencing,
      ECClassBinder<ECLinearEntity2dBinder>.Class, Cardinality.OneToMany, new IECClass[] { ECIntervalDefinitionRuleBinder.Class }, Cardinality.OneToMany);
      rClLinear2dRuleIntervalRelationship.Target.SetRelationshipConstraintNoChangePropagationToParent ();
      rClLinear2dRuleIntervalRelationship.SetRelationshipConstraintSameElement ();
      rClLinear2dRuleIntervalRelationship.Target.SetRelationshipConstraintIsMandatory ();
      rClLinear2dRuleIntervalRelationship.Source.SetRelationshipConstraintIsDependency ();
      // Registers the source end as a selected dependency target of the interval relationship and
      // then of the interval-pool relationship, both in the Backward direction. Each call reads a
      // variable from an earlier block, so moving this block above them would not compile.
      rClLinear2dRuleIntervalRelationship.Source.SetRelationshipConstraintIsSelectedDependencyTarget (rClLinear2dIntervalRelationship, Bentley.ECObjects.Schema.RelatedInstanceDirection.Backward);
      rClLinear2dRuleIntervalRelationship.Source.SetRelationshipConstraintIsSelectedDependencyTarget (rClLinear2dIntervalPoolRelationship, Bentley.ECObjects.Schema.RelatedInstanceDirection.Backward);

      // Implicit embedding from an interval definition to the 2D linear entities that form its
      // intervals, with ZeroToMany paired with the target. Only the Target end is marked as a
      // dependency.
      IECRelationshipClass rClIntervalDefinitionInterval = schema.AddImplicitRelationship ("IntervalDefinition__LinearEntity2d_Intervals", StrengthType.Embedding,
      ECIntervalDefinitionBinder.Class, Cardinality.OneToMany, new IECClass[] { ECClassBinder<ECLinearEntity2dBinder>.Class }, Cardinality.ZeroToMany);
      rClIntervalDefinitionInterval.Target.SetRelationshipConstraintIsDependency ();

      // Section space refers to its name set of 2D linear entities in section, with a mandatory
      // target and the same-element rule. The profile-entity and long-section profile-point name
      // sets below use the same two calls.
      IECRelationshipClass rClSectionSpaceToList2dSection = schema.AddRelationship ("SectionSpace__LinearEntity2dInSectionNameSet", StrengthType.Referencing,
      ECSectionSpaceBinder.Class, Cardinality.OneToMany, new IECClass[] { ECLinearEntity2dInSectionNameSetBinder.Class }, Cardinality.OneToMany);
      rClSectionSpaceToList2dSection.Target.SetRelationshipConstraintIsMandatory ();
      rClSectionSpaceToList2dSection.SetRelationshipConstraintSameElement ();

      IECRelationshipClass rClSectionSpaceToProfileEntitySection = schema.AddRelationship ("SectionSpace__ProfileEntity2dInSectionNameSet", StrengthType.Referencing,
      ECSectionSpaceBinder.Class, Cardinality.OneToMany, new IECClass[] { ECProfileEntityNameSetBinder.Class }, Cardinality.OneToMany);
      rClSectionSpaceToProfileEntitySection.Target.SetRelationshipConstraintIsMandatory ();
      rClSectionSpaceToProfileEntitySection.SetRelationshipConstraintSameElement ();

      // The source here is the long-section space binder, not the section space binder used by the
      // two blocks above.
      IECRelationshipClass rClLSectionSpaceToProfilePointEntitySection = schema.AddRelationship ("LongSectionSpace__ProfilePointEntityInSectionNameSet", StrengthType.Referencing,
      ECLongSectionSpaceBinder.Class, Cardinality.OneToMany, new IECClass[] { ECProfilePointEntityNameSetBinder.Class }, Cardinality.OneToMany);
      rClLSectionSpaceToProfilePointEntitySection.Target.SetRelationshipConstraintIsMandatory ();
      rClLSectionSpaceToProfilePointEntitySection.SetRelationshipConstraintSameElement ();

      // The section space is defined by a plan 2D linear entity, with ZeroToOne paired with the
      // source. The source end is mandatory, native references are allowed, the target is a
      // dependency and the same-file rule is applied backward. The superelevation and
      // linear-associated spaces below use exactly these four calls.
      IECRelationshipClass rClLinear2dToLinear2dInPlan = schema.AddRelationship ("SectionSpace__LinearEntity2dInPlan_IsDefinedBy", StrengthType.Embedding,
      ECSectionSpaceBinder.Class, Cardinality.ZeroToOne, new IECClass[] { ECLinearEntity2dInPlanBinder.Class }, Cardinality.OneToMany);
      rClLinear2dToLinear2dInPlan.Source.SetRelationshipConstraintIsMandatory ();
      rClLinear2dToLinear2dInPlan.SetRelationshipConstraintCanReferenceNative ();
      rClLinear2dToLinear2dInPlan.Target.SetRelationshipConstraintIsDependency ();
      rClLinear2dToLinear2dInPlan.SetRelationshipConstraintSameFileBackward ();

      // Implicit embedding from an attached long-section space to a long-section space. The source
      // is mandatory and reverses default deep-copy processing, and references into another model
      // are allowed. The attached linear-associated space block further down repeats this set of
      // calls.
      IECRelationshipClass rClGeometricSpaceLongSectionSpace = schema.AddImplicitRelationship ("AttachedSectionSpace__SectionSpace", StrengthType.Embedding,
      ECAttachedLongSectionSpaceBinder.Class, Cardinality.ZeroToOne, new IECClass[] { ECLongSectionSpaceBinder.Class }, Cardinality.OneToMany);
      rClGeometricSpaceLongSectionSpace.Source.SetRelationshipConstraintIsMandatory ();
      rClGeometricSpaceLongSectionSpace.Source.SetRelationshipConstraintReverseDefaultDeepCopyProcessing ();
      rClGeometricSpaceLongSectionSpace.SetRelationshipConstraintCanReferenceAnotherModel (true);

      // Superelevation-space form of the IsDefinedBy link, with the same four constraint calls as
      // the section space block.
      IECRelationshipClass rClLinear2dSESpaceToInPlan = schema.AddRelationship ("SuperElevationSpace__LinearEntity2dInPlan_IsDefinedBy", StrengthType.Embedding,
      ECSuperElevationSpaceBinder.Class, Cardinality.ZeroToOne, new IECClass[] { ECLinearEntity2dInPlanBinder.Class }, Cardinality.OneToMany);
      rClLinear2dSESpaceToInPlan.Source.SetRelationshipConstraintIsMandatory ();
      rClLinear2dSESpaceToInPlan.SetRelationshipConstraintCanReferenceNative ();
      rClLinear2dSESpaceToInPlan.Target.SetRelationshipConstraintIsDependency ();
      rClLinear2dSESpaceToInPlan.SetRelationshipConstraintSameFileBackward ();

      // Linear-associated-space form of the IsDefinedBy link, again with the same four constraint
      // calls.
      IECRelationshipClass rClLinear2dalignSpaceRelationship = schema.AddRelationship ("LinearAssociatedSpace__LinearEntity2dInPlan_IsDefinedBy", StrengthType.Embedding,
      ECLinearAssociatedSpaceBinder.Class, Cardinality.ZeroToOne, new IECClass[] { ECLinearEntity2dInPlanBinder.Class }, Cardinality.OneToMany);
      rClLinear2dalignSpaceRelationship.Source.SetRelationshipConstraintIsMandatory ();
      rClLinear2dalignSpaceRelationship.SetRelationshipConstraintCanReferenceNative ();
      rClLinear2dalignSpaceRelationship.Target.SetRelationshipConstraintIsDependency ();
      rClLinear2dalignSpaceRelationship.SetRelationshipConstraintSameFileBackward ();

      // Self-relationship on the linear-associated space binder. It mirrors the attached
      // long-section space block: mandatory source, reversed default deep copy and cross-model
      // references allowed.
      IECRelationshipClass rClLinearAssociatedSpaceLinearAssociatedSpaceRelationship = schema.AddRelationship ("AttachedLinearAssociatedSpace__LinearAssociatedSpace", StrengthType.Embedding,
      ECLinearAssociatedSpaceBinder.Class, Cardinality.ZeroToOne, new IECClass[] { ECLinearAssociatedSpaceBinder.Class }, Cardinality.OneToMany);
      rClLinearAssociatedSpaceLinearAssociatedSpaceRelationship.Source.SetRelationshipConstraintIsMandatory ();
      rClLinearAssociatedSpaceLinearAssociatedSpaceRelationship.Source.SetRelationshipConstraintReverseDefaultDeepCopyProcessing ();
      rClLinearAssociatedSpaceLinearAssociatedSpaceRelationship.SetRelationshipConstraintCanReferenceAnotherModel (true);

      // Superelevation space to its lane-entity name set, with the name-set pair of a mandatory
      // target and the same-element rule.
      IECRelationshipClass rClSuperElevationSLaneEntityNameSet = schema.AddRelationship ("SuperElevationSpace__SuperElevationLaneEntityNameSet", StrengthType.Referencing,
      ECSuperElevationSpaceBinder.Class, Cardinality.OneToMany, new IECClass[] { ECSuperElevationLaneEntityNameSetBinder.Class }, Cardinality.OneToMany);
      rClSuperElevationSLaneEntityNameSet.Target.SetRelationshipConstraintIsMandatory ();
      rClSuperElevationSLaneEntityNameSet.SetRelationshipConstraintSameElement ();

      // The cross-section drawing space is tied to a plan 2D linear entity like the spaces above.
      // However, it allows references into another model with true instead of native references,
      // and it marks no dependency. It keeps the mandatory source and the backward same-file rule.
      IECRelationshipClass rClDynamicCrossSectionDrawingSpaceLinear2dInPlanRelationship = schema.AddRelationship ("CrossSectionDrawingSpace__LinearEntity2dInPlan", StrengthType.Embedding,
      ECCrossSectionDrawingSpaceBinder.Class, Cardinality.ZeroToOne, new IECClass[] { ECLinearEntity2dInPlanBinder.Class }, Cardinality.OneToMany);
      rClDynamicCrossSectionDrawingSpaceLinear2dInPlanRelationship.Source.SetRelationshipConstraintIsMandatory ();
      rClDynamicCrossSectionDrawingSpaceLinear2dInPlanRelationship.SetRelationshipConstraintCanReferenceAnotherModel (true);
      rClDynamicCrossSectionDrawingSpaceLinear2dInPlanRelationship.SetRelationshipConstraintSameFileBackward ();

      // Plan shadow entities refer to an interval marker rule interest, with ZeroToOne paired with
      // the target. The returned class is not configured further.
      schema.AddRelationship ("LinearEntity2dInPlanShadow__IntervalMarkerDefinitionRuleInterest", StrengthType.Referencing,
      ECLinearEntity2dInPlanShadowBinder.Class, Cardinality.OneToMany, new IECClass[] { ECIntervalMarkerDefinitionRuleInterestBinder.Class }, Cardinality.ZeroToOne);

      // The shadow embeds a plan 2D linear entity. The source is mandatory and reverses default
      // deep-copy processing, and references into another model are allowed. The target is made a
      // change substitute, the only call to that setter in this method.
      IECRelationshipClass eesLinear2dInPlanShadowRelationship = schema.AddRelationship ("ShadowEntity__GeometricEntity", StrengthType.Embedding,
      ECLinearEntity2dInPlanShadowBinder.Class, Cardinality.ZeroToOne, new IECClass[] { ECLinearEntity2dInPlanBinder.Class }, Cardinality.OneToMany);
      eesLinear2dInPlanShadowRelationship.Source.SetRelationshipConstraintIsMandatory ();
      eesLinear2dInPlanShadowRelationship.Source.SetRelationshipConstraintReverseDefaultDeepCopyProcessing ();
      eesLinear2dInPlanShadowRelationship.Target.SetRelationshipConstraintIsChangeSubstitute ();
      eesLinear2dInPlanShadowRelationship.SetRelationshipConstraintCanReferenceAnotherModel (true);

      // Cross-section drawing space to a geometric model, with a mandatory source.
      // CanReferenceAnotherModel is called with false here, the only false argument passed to it
      // in this method.
      IECRelationshipClass rClDynamicCrossSectionDrawingSpaceCrossSectionModelRelationship = schema.AddRelationship ("CrossSectionDrawingSpace__GeoemtricModel", StrengthType.Embedding,
      ECCrossSectionDrawingSpaceBinder.Class, Cardinality.ZeroToOne, new IECClass[] { ECGeometricModelBinder.Class }, Cardinality.OneToMany);
      rClDynamicCrossSectionDrawingSpaceCrossSectionModelRelationship.Source.SetRelationshipConstraintIsMandatory ();
      rClDynamicCrossSectionDrawingSpaceCrossSectionModelRelationship.SetRelationshipConstraintCanReferenceAnotherModel (false);

      // An ordered point list holds zero or more plan points. The target is ordered and mandatory,
      // and the source is marked as a graphic hierarchy. The point-list-with-properties block
      // repeats this shape for the generic 2D point binder.
      IECRelationshipClass rClPointOrderedListPoint2dInPlan = schema.AddRelationship ("PointOrderedList__PointEntity2dInPlan", StrengthType.Holding,
      ECPointOrderedListBinder.Class, Cardinality.OneToMany, new IECClass[] { ECPointEntity2dInPlanBinder.Class }, Cardinality.ZeroToMany);
      rClPointOrderedListPoint2dInPlan.Target.SetRelationshipConstraintIsOrdered ();
      rClPointOrderedListPoint2dInPlan.Target.SetRelationshipConstraintIsMandatory ();
      rClPointOrderedListPoint2dInPlan.Source.SetRelationshipConstraintGraphicHierarchy ();

      IECRelationshipClass rcPointListPoint2d = schema.AddRelationship ("PointListWithProperties__PointEntity2d", StrengthType.Holding,
    ECPointListWithPropertiesBinder.Class, Cardinality.OneToMany, new IECClass[] { ECPointEntity2dBinder.Class }, Cardinality.ZeroToMany);
      rcPointListPoint2d.Target.SetRelationshipConstraintIsOrdered ();
      rcPointListPoint2d.Target.SetRelationshipConstraintIsMandatory ();
      rcPointListPoint2d.Source.SetRelationshipConstraintGraphicHierarchy ();

      // Nesting self-relationship between geometric components, Referencing strength, with
      // ZeroToOne paired with the target. The source is a graphic hierarchy and the target does
      // not propagate reference modifications.
      IECRelationshipClass rClGraphComponentToGraphComponentRelationship = schema.AddRelationship ("GeometricComponent__GeometricComponent_Nesting", StrengthType.Referencing,
      ECClassBinder<ECGeometricComponentBinder>.Class, Cardinality.OneToMany, new IECClass[] { ECClassBinder<ECGeometricComponentBinder>.Class }, Cardinality.ZeroToOne);
      rClGraphComponentToGraphComponentRelationship.Source.SetRelationshipConstraintGraphicHierarchy ();
      rClGraphComponentToGraphComponentRelationship.Target.SetRelationshipConstraintNoReferenceModificationPropagation ();

      // A plan 2D linear entity refers to its stationing entity within the same model. The target
      // is mandatory and does not propagate changes to its parent.
      IECRelationshipClass rClLinearEntity2dInPlanRelationship = schema.AddRelationship ("LinearEntity2dInPlan__StationingEntity", StrengthType.Referencing,
      ECLinearEntity2dInPlanBinder.Class, Cardinality.OneToMany, new IECClass[] { ECStationingEntityBinder.Class }, Cardinality.OneToMany);
      rClLinearEntity2dInPlanRelationship.Target.SetRelationshipConstraintIsMandatory ();
      rClLinearEntity2dInPlanRelationship.Target.SetRelationshipConstraintNoChangePropagationToParent ();
      rClLinearEntity2dInPlanRelationship.SetRelationshipConstraintSameModel ();

      // Active 3D linear entity of a plan element, with a mandatory target that may live in
      // another model.
      IECRelationshipClass rClLinearEntity2dInPlanRpoperty3dLinearRelationship = schema.AddRelationship ("LinearEntity2dInPlan__LinearEntity3d_Active", StrengthType.Referencing,
      ECLinearEntity2dInPlanBinder.Class, Cardinality.OneToMany, new IECClass[] { ECLinearEntity3dBinder.Class }, Cardinality.OneToMany);
      rClLinearEntity2dInPlanRpoperty3dLinearRelationship.Target.SetRelationshipConstraintIsMandatory ();
      rClLinearEntity2dInPlanRpoperty3dLinearRelationship.SetRelationshipConstraintCanReferenceAnotherModel (true);

      // Embeds the active-3D rule of a plan element; the target list accepts either the
      // existing-3D rule binder or the plan-profile rule binder. The source end is marked both a
      // dependency target and a dependency and reverses default deep-copy processing. The target
      // is mandatory and must share the element.
      IECRelationshipClass rClLinearEntity2dInPlanActive3dRuleRelationship = schema.AddRelationship ("LinearEntity2dInPlan__Active3dByPlanProfileRule", StrengthType.Embedding,
      ECLinearEntity2dInPlanBinder.Class, Cardinality.OneToMany, new IECClass[] { ECActive3dByExisting3dRuleBinder.Class, ECActive3dByPlanProfileRuleBinder.Class }, Cardinality.OneToMany);
      rClLinearEntity2dInPlanActive3dRuleRelationship.Source.SetRelationshipConstraintReverseDefaultDeepCopyProcessing ();
      rClLinearEntity2dInPlanActive3dRuleRelationship.Target.SetRelationshipConstraintIsMandatory ();
      rClLinearEntity2dInPlanActive3dRuleRelationship.SetRelationshipConstraintSameElement ();
      rClLinearEntity2dInPlanActive3dRuleRelationship.Source.SetRelationshipConstraintIsDependencyTarget ();
      rClLinearEntity2dInPlanActive3dRuleRelationship.Source.SetRelationshipConstraintIsDependency ();

      // Tagged 3D rule of a plan element, with ZeroToOne paired with the target, a mandatory
      // target and the same-element rule.
      IECRelationshipClass rClTarggedLinear3dRuleRelationship = schema.AddRelationship ("LinearEntity2dInPlan__TaggedLinearEntity3dByPlanProfileRule", StrengthType.Embedding,
      ECLinearEntity2dInPlanBinder.Class, Cardinality.OneToMany, new IECClass[] { ECTaggedLinear3dByPlanProfileRuleBinder.Class }, Cardinality.ZeroToOne);
      rClTarggedLinear3dRuleRelationship.Target.SetRelationshipConstraintIsMandatory ();
      rClTarggedLinear3dRuleRelationship.SetRelationshipConstraintSameElement ();

      // Tagged 3D linear entity of a plan element, with a mandatory target and references into
      // another model allowed. SetRelationshipTargetHasProperties is called only on this
      // relationship in this method.
      IECRelationshipClass rClTarggedLinear3dRelationship = schema.AddRelationship ("LinearEntity2dInPlan__TaggedLinearEntity3d", StrengthType.Embedding,
      ECLinearEntity2dInPlanBinder.Class, Cardinality.OneToMany, new IECClass[] { ECLinearEntity3dBinder.Class }, Cardinality.ZeroToOne);
      rClTarggedLinear3dRelationship.Target.SetRelationshipConstraintIsMandatory ();
      rClTarggedLinear3dRelationship.SetRelationshipTargetHasProperties ();
      rClTarggedLinear3dRelationship.SetRelationshipConstraintCanReferenceAnotherModel (true);

      // The generic active-3D rule class, reached through ECClassBinder, embeds a profile entity.
      // Only the target is marked as a dependency.
      IECRelationshipClass rClActive3d2dRelationship = schema.AddRelationship ("Active3dByPlanProfileRule__ProfileEntity", StrengthType.Embedding,
      ECClassBinder<ECActive3dRuleBinder>.Class, Cardinality.OneToMany, new IECClass[] { ECProfileEntityBinder.Class }, Cardinality.OneToMany);
      rClActive3d2dRelationship.Target.SetRelationshipConstraintIsDependency ();

      // Plan point to active 3D point, the point counterpart of the linear active-3D link. Unlike
      // that link, it also makes the source mandatory and the target a dependency target.
      IECRelationshipClass rClPoint2dInPlanPoint3dPRoperty = schema.AddRelationship ("PointEntity2dInPlan__PointEntity3d_Active", StrengthType.Referencing,
      ECPointEntity2dInPlanBinder.Class, Cardinality.OneToMany, new IECClass[] { ECPointEntity3dBinder.Class }, Cardinality.OneToMany);
      rClPoint2dInPlanPoint3dPRoperty.Target.SetRelationshipConstraintIsMandatory ();
      rClPoint2dInPlanPoint3dPRoperty.Source.SetRelationshipConstraintIsMandatory ();
      rClPoint2dInPlanPoint3dPRoperty.Target.SetRelationshipConstraintIsDependencyTarget ();
      rClPoint2dInPlanPoint3dPRoperty.SetRelationshipConstraintCanReferenceAnotherModel (true);

      // A plan point embeds its plan-elevation rule. The target is mandatory and must share the
      // element; the source is a dependency and reverses default deep-copy processing. The ordered
      // point list's rule below uses the same four calls.
      IECRelationshipClass rClPoint2dInPlanActive3dRuleRelationship = schema.AddRelationship ("PointEntity2dInPlan__Active3dByPlanElevationRule", StrengthType.Embedding,
      ECPointEntity2dInPlanBinder.Class, Cardinality.OneToMany, new IECClass[] { ECActive3dByPlanElevationRuleBinder.Class }, Cardinality.OneToMany);
      rClPoint2dInPlanActive3dRuleRelationship.Target.SetRelationshipConstraintIsMandatory ();
      rClPoint2dInPlanActive3dRuleRelationship.SetRelationshipConstraintSameElement ();
      rClPoint2dInPlanActive3dRuleRelationship.Source.SetRelationshipConstraintIsDependency ();
      rClPoint2dInPlanActive3dRuleRelationship.Source.SetRelationshipConstraintReverseDefaultDeepCopyProcessing ();

      // Point list refers to its active point group; only the mandatory target is set, chained on
      // the returned class.
      schema.AddRelationship ("PointOrderedList__PointGroup_Active", StrengthType.Referencing, ECPointOrderedListBinder.Class, Cardinality.OneToMany,
      new IECClass[] { ECPointGroupBinder.Class }, Cardinality.OneToMany).Target.SetRelationshipConstraintIsMandatory ();

      // An ordered point list embeds its plural active-3Ds-by-plan-elevation rule, with the same
      // four calls as the single plan point's rule.
      IECRelationshipClass rcPointOrderedList3dsTo3d = schema.AddRelationship ("PointOrderedList__Active3dsByPlanElevationRule",
      StrengthType.Embedding, ECPointOrderedListBinder.Class, Cardinality.OneToMany, new IECClass[] { ECActive3dsByPlanElevationRuleBinder.Class }, Cardinality.OneToMany);
      rcPointOrderedList3dsTo3d.Target.SetRelationshipConstraintIsMandatory ();
      rcPointOrderedList3dsTo3d.SetRelationshipConstraintSameElement ();
      rcPointOrderedList3dsTo3d.Source.SetRelationshipConstraintIsDependency ();
      rcPointOrderedList3dsTo3d.Source.SetRelationshipConstraintReverseDefaultDeepCopyProcessing ();

      // A stationing entity embeds its rule that links it to a plan 2D linear entity. The
      // relationship stays within one model, the target is mandatory and the source is a
      // dependency target.
      IECRelationshipClass rcStationingEntityStationingEntityToLinearEntityRule = schema.AddRelationship ("StationingEntity__StationingEntityToLinearEntity2dInPlanRule", StrengthType.Embedding,
      ECStationingEntityBinder.Class, Cardinality.OneToMany, new IECClass[] { ECStationingEntityToLinearEntity2dInPlanRuleBinder.Class }, Cardinality.OneToMany);
      rcStationingEntityStationingEntityToLinearEntityRule.Target.SetRelationshipConstraintIsMandatory ();
      rcStationingEntityStationingEntityToLinearEntityRule.SetRelationshipConstraintSameModel ();
      rcStationingEntityStationingEntityToLinearEntityRule.Source.SetRelationshipConstraintIsDependencyTarget ();

      // A station equation refers to its rule. The target is mandatory, the relationship stays
      // within one model and the source is a dependency.
      IECRelationshipClass rcStationingEquation_StationEquationRule = schema.AddRelationship ("StationingEquation__StationEquationRule", StrengthType.Referencing,
      ECStationEquationBinder.Class, Cardinality.OneToMany, new IECClass[] { ECStationEquationRuleBinder.Class }, Cardinality.OneToMany);

      rcStationingEquation_StationEquationRule.Target.SetRelationshipConstraintIsMandatory ();
      rcStationingEquation_StationEquationRule.SetRelationshipConstraintSameModel ();
      rcStationingEquation_StationEquationRule.Source.SetRelationshipConstraintIsDependency ();
      // Passes a name string beginning with REL_ and a further schema string to
      // ECHelpers.SetPreviousClassName.
      ECHelpers.SetPreviousClassName (rcStationingEquation_StationEquationRule, "REL_StationingEquation__StationEquationRule", "Bentley_Civil__Model_Geometry.03.01");

      // A stationing entity refers to zero or more station equations, kept in order and within the
      // same model.
      IECRelationshipClass rcStationingEntityToStationingEquation = schema.AddRelationship ("StationingEntity__StationEquation", StrengthType.Referencing,
      ECStationingEntityBinder.Class, Cardinality.OneToMany, new IECClass[] { ECStationEquationBinder.Class }, Cardinality.ZeroToMany);
      rcStationingEntityToStationingEquation.Target.SetRelationshipConstraintIsMandatory ();
      rcStationingEntityToStationingEquation.Target.SetRelationshipConstraintIsOrdered ();
      rcStationingEntityToStationingEquation.SetRelationshipConstraintSameModel ();

      // Opposite direction to the block above: a station equation embeds a stationing entity, with
      // ZeroToOne paired with the source. The only call that follows is the ECHelpers name call;
      // no constraint setter is applied.
      IECRelationshipClass rcStationingEquationToStationingEntity = schema.AddRelationship ("StationEquation__StationingEntity", StrengthType.Embedding,
      ECStationEquationBinder.Class, Cardinality.ZeroToOne, new IECClass[] { ECStationingEntityBinder.Class }, Cardinality.OneToMany);
      ECHelpers.SetPreviousClassName (rcStationingEquationToStationingEntity, "StationingEquationEntity__StationEntity", "Bentley_Civil__Model_Geometry.02.01");

      // A corridor set refers to zero or more corridors. Only the mandatory target is set, with no
      // same-model or same-element rule.
      IECRelationshipClass rClLRunwayCorridorSetCorridor = schema.AddRelationship ("CorridorSet__Corridor", StrengthType.Referencing,
      ECCorridorSetBinder.Class, Cardinality.OneToMany, new IECClass[] { ECCorridorBinder.Class }, Cardinality.ZeroToMany);
      rClLRunwayCorridorSetCorridor.Target.SetRelationshipConstraintIsMandatory ();

      // Geometric model to cant-entity name set, with the mandatory-target and same-element pair
      // used by the name-set blocks.
      IECRelationshipClass rClGeometricModelCantEntityNameSet = schema.AddRelationship ("GeometricModel__CantEntityNameSet", StrengthType.Referencing, ECGeometricModelBinder.Class, Cardinality.OneToMany, new IECClass[] { ECCantEntityNameSetBinder.Class }, Cardinality.OneToMany);
      rClGeometricModelCantEntityNameSet.Target.SetRelationshipConstraintIsMandatory ();
      rClGeometricModelCantEntityNameSet.SetRelationshipConstraintSameElement ();

      // Geometric model to sight-visibility section name set, configured the same way as the cant
      // name set.
      IECRelationshipClass rClGeometricModelSightVisibilitySectionNameSet = schema.AddRelationship ("GeometricModel__SightVisibilitySectionNameSet", StrengthType.Referencing, ECGeometricModelBinder.Class, Cardinality.OneToMany, new IECClass[] { ECSightVisibilitySectionNameSetBinder.Class }, Cardinality.OneToMany);
      rClGeometricModelSightVisibilitySectionNameSet.Target.SetRelationshipConstraintIsMandatory ();
      rClGeometricModelSightVisibilitySectionNameSet.SetRelationshipConstraintSameElement ();

      // The sight-visibility section named entity embeds six references, each with ZeroToOne
      // paired with the source and a mandatory source end. This first one, to a geometric space,
      // must be in the same model, checked backward. The five that follow allow another model
      // instead.
      IECRelationshipClass rClSightVisibilitySectionNamedEntity_GeometricSpace = schema.AddRelationship ("SightVisibilitySectionNamedEntity__GeometricSpace", StrengthType.Embedding, ECSightVisibilitySectionNamedEntityBinder.Class, Cardinality.ZeroToOne, new IECClass[] { ECGeometricSpaceBinder.Class }, Cardinality.OneToMany);
      rClSightVisibilitySectionNamedEntity_GeometricSpace.Source.SetRelationshipConstraintIsMandatory ();
      rClSightVisibilitySectionNamedEntity_GeometricSpace.SetRelationshipConstraintSameModelBackward ();

      // The SurfacerReference and DesignSurfaceReference relationships share the same surface
      // entity target class through ECClassBinder, so only their names tell them apart.
      IECRelationshipClass rClSightVisibilitySectionNamedEntity_SurfacerReference = schema.AddRelationship ("SightVisibilitySectionNamedEntity__SurfacerReference", StrengthType.Embedding, ECSightVisibilitySectionNamedEntityBinder.Class, Cardinality.ZeroToOne, new IECClass[] { ECClassBinder<ECSurfaceEntityBinder>.Class }, Cardinality.OneToMany);
      rClSightVisibilitySectionNamedEntity_SurfacerReference.Source.SetRelationshipConstraintIsMandatory ();
      rClSightVisibilitySectionNamedEntity_SurfacerReference.SetRelationshipConstraintCanReferenceAnotherModel (true);

      IECRelationshipClass rClSightVisibilitySectionNamedEntity_DesignSurfaceReference = schema.AddRelationship ("SightVisibilitySectionNamedEntity__DesignSurfaceReference", StrengthType.Embedding, ECSightVisibilitySectionNamedEntityBinder.Class, Cardinality.ZeroToOne, new IECClass[] { ECClassBinder<ECSurfaceEntityBinder>.Class }, Cardinality.OneToMany);
      rClSightVisibilitySectionNamedEntity_DesignSurfaceReference.Source.SetRelationshipConstraintIsMandatory ();
      rClSightVisibilitySectionNamedEntity_DesignSurfaceReference.SetRelationshipConstraintCanReferenceAnotherModel (true);

      // The centerline, eye-position and object-position references all target the plan 2D linear
      // entity binder. Again only the relationship name separates the three.
      IECRelationshipClass rClSightVisibilitySectionNamedEntity_CenterlineReferenceLinearEntity2dInPlan = schema.AddRelationship ("SightVisibilitySectionNamedEntity__CenterlineReferenceLinearEntity2dInPlan", StrengthType.Embedding, ECSightVisibilitySectionNamedEntityBinder.Class, Cardinality.ZeroToOne, new IECClass[] { ECLinearEntity2dInPlanBinder.Class }, Cardinality.OneToMany);
      rClSightVisibilitySectionNamedEntity_CenterlineReferenceLinearEntity2dInPlan.Source.SetRelationshipConstraintIsMandatory ();
      rClSightVisibilitySectionNamedEntity_CenterlineReferenceLinearEntity2dInPlan.SetRelationshipConstraintCanReferenceAnotherModel (true);

      IECRelationshipClass rClSightVisibilitySectionNamedEntity_EyePositionReferenceLinearEntity2dInPlan = schema.AddRelationship ("SightVisibilitySectionNamedEntity__EyePositionReferenceLinearEntity2dInPlan", StrengthType.Embedding, ECSightVisibilitySectionNamedEntityBinder.Class, Cardinality.ZeroToOne, new IECClass[] { ECLinearEntity2dInPlanBinder.Class }, Cardinality.OneToMany);
      rClSightVisibilitySectionNamedEntity_EyePositionReferenceLinearEntity2dInPlan.Source.SetRelationshipConstraintIsMandatory ();
      rClSightVisibilitySectionNamedEntity_EyePositionReferenceLinearEntity2dInPlan.SetRelationshipConstraintCanReferenceAnotherModel (true);

      IECRelationshipClass rClSightVisibilitySectionNamedEntity_ObjectPositionReferenceLinearEntity2dInPlan = schema.AddRelationship ("SightVisibilitySectionNamedEntity__ObjectPositionReferenceLinearEntity2dInPlan", StrengthType.Embedding, ECSightVisibilitySectionNamedEntityBinder.Class, Cardinality.ZeroToOne, new IECClass[] { ECLinearEntity2dInPlanBinder.Class }, Cardinality.OneToMany);
      rClSightVisibilitySectionNamedEntity_ObjectPositionReferenceLinearEntity2dInPlan.Source.SetRelationshipConstraintIsMandatory ();
      rClSightVisibilitySectionNamedEntity_ObjectPositionReferenceLinearEntity2dInPlan.SetRelationshipConstraintCanReferenceAnotherModel (true);

      // A cant entity refers to its partial start/end distance rule, with a mandatory target and
      // the same-element rule.
      IECRelationshipClass rClCantLinElemToLinElemStartEndRelState = schema.AddRelationship ("CantEntity__LinElemToLinElemStartEndDistanceRule_Partial", StrengthType.Referencing, ECCantEntityBinder.Class, Cardinality.OneToMany, new IECClass[] { ECLinElemToLinElemStartEndDistanceRuleBinder.Class }, Cardinality.OneToMany);

      rClCantLinElemToLinElemStartEndRelState.Target.SetRelationshipConstraintIsMandatory ();
      rClCantLinElemToLinElemStartEndRelState.SetRelationshipConstraintSameElement ();

      // A cant entity refers to zero or more cant station points in the same model.
      IECRelationshipClass rClCantCantStationPoint = schema.AddRelationship ("CantEntity__CantStationPoint", StrengthType.Referencing, ECCantEntityBinder.Class, Cardinality.OneToMany, new IECClass[] { ECCantStationPointBinder.Class }, Cardinality.ZeroToMany);

      rClCantCantStationPoint.Target.SetRelationshipConstraintIsMandatory ();
      rClCantCantStationPoint.SetRelationshipConstraintSameModel ();

      // Each cant station point embeds a constrained 2D point. Only the target is made mandatory,
      // with no model or element rule.
      IECRelationshipClass rClCantStationPointConstrainedPoint = schema.AddRelationship ("CantStationPoint__ConstrainedPoint", StrengthType.Embedding, ECCantStationPointBinder.Class, Cardinality.OneToMany, new IECClass[] { ECConstrainedPointEntity2dBinder.Class }, Cardinality.OneToMany);

      rClCantStationPointConstrainedPoint.Target.SetRelationshipConstraintIsMandatory ();

      // Existing left-rail link, with ZeroToOne paired with the source. The target is explicitly
      // set not mandatory and does not propagate changes to its parent. IsNotMandatory is used
      // only by this block and the right-rail block.
      IECRelationshipClass rClCantLeft = schema.AddRelationship ("CantEntity__ExistingLeftRail", StrengthType.Embedding, ECCantEntityBinder.Class, Cardinality.ZeroToOne, new IECClass[] { ECLinearEntity3dBinder.Class }, Cardinality.OneToMany);

      rClCantLeft.Target.SetRelationshipConstraintIsNotMandatory ();
      rClCantLeft.Target.SetRelationshipConstraintNoChangePropagationToParent ();

      // The right-rail link repeats the left-rail block with its own relationship name.
      IECRelationshipClass rClCantRight = schema.AddRelationship ("CantEntity__ExistingRightRail", StrengthType.Embedding, ECCantEntityBinder.Class, Cardinality.ZeroToOne, new IECClass[] { ECLinearEntity3dBinder.Class }, Cardinality.OneToMany);

      rClCantRight.Target.SetRelationshipConstraintIsNotMandatory ();
      rClCantRight.Target.SetRelationshipConstraintNoChangePropagationToParent ();

      // A speed table refers to zero or more speed sections in the same model.
      IECRelationshipClass rClSpeedTableSpeedSection = schema.AddRelationship ("SpeedTable__SpeedSection", StrengthType.Referencing, ECSpeedTableBinder.Class, Cardinality.OneToMany, new IECClass[] { ECSpeedSectionBinder.Class }, Cardinality.ZeroToMany);

      rClSpeedTableSpeedSection.Target.SetRelationshipConstraintIsMandatory ();
      rClSpeedTableSpeedSection.SetRelationshipConstraintSameModel ();

      // A speed section refers to station points within the same element, with a mandatory target.
      IECRelationshipClass rClSpeedSectionStationPoint = schema.AddRelationship ("SpeedSection__StationPoint", StrengthType.Referencing, ECSpeedSectionBinder.Class, Cardinality.OneToMany, new IECClass[] { ECStationPointBinder.Class }, Cardinality.OneToMany);

      rClSpeedSectionStationPoint.Target.SetRelationshipConstraintIsMandatory ();
      rClSpeedSectionStationPoint.SetRelationshipConstraintSameElement ();

      // A station point embeds a constrained 2D point, with only the mandatory target set, as in
      // the cant station point block.
      IECRelationshipClass rClStationPointConstrainedPoint = schema.AddRelationship ("StationPoint__ConstrainedPoint", StrengthType.Embedding, ECStationPointBinder.Class, Cardinality.OneToMany, new IECClass[] { ECConstrainedPointEntity2dBinder.Class }, Cardinality.OneToMany);

      rClStationPointConstrainedPoint.Target.SetRelationshipConstraintIsMandatory ();

      // A speed section refers to zero or more design speeds, kept in order and within the same
      // model.
      IECRelationshipClass rClSpeedSectionDesignSpeed = schema.AddRelationship ("SpeedSection__DesignSpeed", StrengthType.Referencing, ECSpeedSectionBinder.Class, Cardinality.OneToMany, new IECClass[] { ECDesignSpeedBinder.Class }, Cardinality.ZeroToMany);

      rClSpeedSectionDesignSpeed.Target.SetRelationshipConstraintIsMandatory ();
      rClSpeedSectionDesignSpeed.Target.SetRelationshipConstraintIsOrdered ();
      rClSpeedSectionDesignSpeed.SetRelationshipConstraintSameModel ();

      // A speed table refers to zero or more speed columns, ordered, mandatory and within the same
      // model.
      IECRelationshipClass rClSpeedTableSpeedColumn = schema.AddRelationship ("SpeedTable__SpeedColumn", StrengthType.Referencing, ECSpeedTableBinder.Class, Cardinality.OneToMany, new IECClass[] { ECSpeedColumnBinder.Class }, Cardinality.ZeroToMany);

      rClSpeedTableSpeedColumn.Target.SetRelationshipConstraintIsMandatory ();
      rClSpeedTableSpeedColumn.Target.SetRelationshipConstraintIsOrdered ();
      rClSpeedTableSpeedColumn.SetRelationshipConstraintSameModel ();

      // The source class is the three-D cut view binder, with ZeroToOne paired with it. The source
      // is mandatory and the same-model rule is checked backward, as for the sight-visibility
      // geometric space link.
      IECRelationshipClass rClUnfoldedClipViewGeometricSpace = schema.AddRelationship ("UnfoldedClipView__GeometricSpace", StrengthType.Embedding, ECThreeDCutViewBinder.Class, Cardinality.ZeroToOne, new IECClass[] { ECGeometricSpaceBinder.Class }, Cardinality.OneToMany);
      rClUnfoldedClipViewGeometricSpace.Source.SetRelationshipConstraintIsMandatory ();
      rClUnfoldedClipViewGeometricSpace.SetRelationshipConstraintSameModelBackward ();

      // A speed table refers to zero or more speed limits in the same model.
      IECRelationshipClass rClSpeedTableSpeedLimit = schema.AddRelationship ("SpeedTable__SpeedLimit", StrengthType.Referencing, ECSpeedTableBinder.Class, Cardinality.OneToMany, new IECClass[] { ECSpeedLimitBinder.Class }, Cardinality.ZeroToMany);
      rClSpeedTableSpeedLimit.Target.SetRelationshipConstraintIsMandatory ();
      rClSpeedTableSpeedLimit.SetRelationshipConstraintSameModel ();

      // The start and end station points of a speed limit are two separate relationships to the
      // same station point class. Each is mandatory and within the same element, so a speed limit
      // reaches each one through its own relationship name.
      IECRelationshipClass rClSpeedLimitStartStationPoint = schema.AddRelationship ("SpeedLimit__StartStationPoint", StrengthType.Referencing, ECSpeedLimitBinder.Class, Cardinality.OneToMany, new IECClass[] { ECStationPointBinder.Class }, Cardinality.OneToMany);

      rClSpeedLimitStartStationPoint.Target.SetRelationshipConstraintIsMandatory ();
      rClSpeedLimitStartStationPoint.SetRelationshipConstraintSameElement ();

      IECRelationshipClass rClSpeedLimitEndStationPoint = schema.AddRelationship ("SpeedLimit__EndStationPoint", StrengthType.Referencing, ECSpeedLimitBinder.Class, Cardinality.OneToMany, new IECClass[] { ECStationPointBinder.Class }, Cardinality.OneToMany);

      rClSpeedLimitEndStationPoint.Target.SetRelationshipConstraintIsMandatory ();
      rClSpeedLimitEndStationPoint.SetRelationshipConstraintSameElement ();

      // A slave graphic embeds its master model entity, with ZeroToOne paired with the source. The
      // target is a dependency without persist change propagation, the source is mandatory and
      // references into another model are allowed.
      IECRelationshipClass rClSlaveGraphicEntity = schema.AddRelationship ("SlaveGraphic__Entity_Master", StrengthType.Embedding, ECSlaveGraphicBinder.Class, Cardinality.ZeroToOne, new IECClass[] { ECClassBinder<Model.EC.ECEntityBinder>.Class }, Cardinality.OneToMany);
      rClSlaveGraphicEntity.Target.SetRelationshipConstraintIsDependency ();
      rClSlaveGraphicEntity.Source.SetRelationshipConstraintIsMandatory ();
      rClSlaveGraphicEntity.Target.SetRelationshipConstraintNoPersistChangePropagation ();
      rClSlaveGraphicEntity.SetRelationshipConstraintCanReferenceAnotherModel (true);

      // A key-station list name set embeds plan 2D linear entities, with only the target made
      // mandatory.
      IECRelationshipClass rClKeyStationListNameSetLinearEntity2dInPlan = schema.AddRelationship ("KeyStationListNameSet__LinearEntity2dInPlan", StrengthType.Embedding, ECKeyStationListNameSetBinder.Class, Cardinality.OneToMany, new IECClass[] { ECLinearEntity2dInPlanBinder.Class }, Cardinality.OneToMany);
      rClKeyStationListNameSetLinearEntity2dInPlan.Target.SetRelationshipConstraintIsMandatory ();

      // A key-station list refers to zero or more key-station points in the same model, with a
      // mandatory target.
      IECRelationshipClass rClKeyStationListToKeyStationPoint = schema.AddRelationship ("KeyStationList__KeyStationPoint", StrengthType.Referencing, ECKeyStationListBinder.Class, Cardinality.OneToMany, new IECClass[] { ECKeyStationPointBinder.Class }, Cardinality.ZeroToMany);

      rClKeyStationListToKeyStationPoint.Target.SetRelationshipConstraintIsMandatory ();
      rClKeyStationListToKeyStationPoint.SetRelationshipConstraintSameModel ();
    }
    }
  }
