using Bentley.ECObjects.Schema;
using Bentley.ECObjects.Instance;

using Bentley.Civil;
using Bentley.RalmeNo.Model;
using Bentley.GeometryNET;
using Bentley.Civil.Alignment;
using Bentley.RalmeNo.Model.EC;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Geometry;
using Bentley.RalmeNo.Geometry.Services;
using Bentley.RalmeNo.Objects.Data;
using Bentley.RalmeNo.Dgn.CadInterop;
using Bentley.RalmeNo.GeometryModel.Extension;
using Bentley.RalmeNo.GeometryModel.EC;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.ContentManagementModel.EC;

namespace Bentley.RalmeNo.GeometryModel.ContentManagement.EC
  {
  /// <summary>
  /// A factory class for building the geometry content management ECSchema in memory.
  /// </summary>
  /// <remarks>
  /// This class encapsulates the knowledge required to construct 
  /// an in-memory ECSchema for the geometry object model.
  /// </remarks>
  public sealed class SchemaFactory : CivilSchemaBuilder
    {
    internal SchemaFactory () : base ("Geometry_ContentManagement", GEOMETRYCONTENTMANAGEMENT_SCHEMA_REVISION)
      {
      }

    protected override void InitializeSchema ()
      {
      Initialize (this.Schema);
      }

    private void Initialize (IECSchema schema)
      {
      AddDomainClasses (schema);
      AddRelationships (schema);
      }

    private static void AddDomainClasses (IECSchema schema)
      {
      ECClassBinder<ECGeometricGeometryAspectBinder>.Initialize (schema);
      schema.AddClass (ECPointGeometryAspectBinder.Class);
      schema.AddClass (ECLinearGeometryAspectBinder.Class);
      schema.AddClass (ECSurfaceGeometryAspectBinder.Class);
      schema.AddClass (ECSolidGeometryAspectBinder.Class);
      schema.AddClass (ECProfileGeometryAspectBinder.Class);
      schema.AddClass (ECLinearApplicationObjectSettingsBinder.Class);
      schema.AddClass (ECAlignmentObjectSettingsBinder.Class);
      schema.AddClass (ECCorridorObjectSettingsBinder.Class);
      schema.AddClass (ECLinearObjectSettingsBinder.Class);
      schema.AddClass (ECMeshObjectSettingsBinder.Class);
      schema.AddClass (ECPointObjectSettingsBinder.Class);
      schema.AddClass (ECSolidObjectSettingsBinder.Class);
      schema.AddClass (ECSuperElevationObjectSettingsBinder.Class);
      schema.AddClass (ECTerrainObjectSettingsBinder.Class);
      schema.AddClass (ECLinearTemplateObjectSettingsBinder.Class);
      schema.AddClass (ECSurfaceTemplateObjectSettingsBinder.Class);
      schema.AddClass (ECSlopeTraceObjectSettingsBinder.Class);
      schema.AddClass (ECCantObjectSettingsBinder.Class);
      schema.AddClass (ECAquaplaningObjectSettingsBinder.Class);
      schema.AddClass (ECSightVisibilitySectionObjectSettingsBinder.Class);
      }

    private static void AddRelationships (IECSchema schema)
      {
      // Add GeometricGeometryAspect__DefaultElementTemplate
      // Distinguishing characteristic;
      // can reference another model. There are no instances in the referenced model, but it does contain a definition for the other constraint.
      IECRelationshipClass geometricAspectBaseInMemory = ECHelpers.AddRelationship (schema, "GeometricGeometryAspect__DefaultElementTemplate", StrengthType.Referencing, ECClassBinder<ECGeometricGeometryAspectBinder>.Class, Cardinality.OptionalToMany, new IECClass[] { ECImplicitDgnEntityBaseBinder.Class }, Cardinality.OptionalToOne);
      ECHelpers.SetRelationshipConstraintCanReferenceAnotherModel (geometricAspectBaseInMemory, true);
      ECHelpers.SetRelationshipConstraintForceReferenceRelationshipChange (geometricAspectBaseInMemory.Target);
      ECHelpers.SetRelationshipConstraintIsDependencyPresentation (geometricAspectBaseInMemory.Target);
      ECHelpers.SetRelationshipConstraintCanReferenceNative (geometricAspectBaseInMemory);
      ECHelpers.SetRelationshipConstraintSameFileBackward (geometricAspectBaseInMemory);

      // Add GeometricGeometryAspect__PlanElementTemplate
      // Distinguishing characteristic;
      // can reference another model. There are no instances in the referenced model, but it does contain a definition for the other constraint.
      IECRelationshipClass geometricAspectPlanInMemory = ECHelpers.AddRelationship(schema, "GeometricGeometryAspect__PlanElementTemplate", StrengthType.Referencing, ECClassBinder<ECGeometricGeometryAspectBinder>.Class, Cardinality.OptionalToMany, new IECClass[] { ECImplicitDgnEntityBaseBinder.Class }, Cardinality.OptionalToOne);
      ECHelpers.SetRelationshipConstraintCanReferenceAnotherModel (geometricAspectPlanInMemory, true);
      ECHelpers.SetRelationshipConstraintForceReferenceRelationshipChange (geometricAspectPlanInMemory.Target);
      ECHelpers.SetRelationshipConstraintIsDependencyPresentation (geometricAspectPlanInMemory.Target);
      ECHelpers.SetRelationshipConstraintCanReferenceNative (geometricAspectPlanInMemory);
      ECHelpers.SetRelationshipConstraintSameFileBackward (geometricAspectPlanInMemory);

      // Add GeometricGeometryAspect__SchematicElementTemplate
      // Distinguishing characteristic;
      // can reference another model. There are no instances in the referenced model, but it does contain a definition for the other constraint.
      IECRelationshipClass geometricAspectSchematicInMemory = ECHelpers.AddRelationship(schema, "GeometricGeometryAspect__SchematicElementTemplate", StrengthType.Referencing, ECClassBinder<ECGeometricGeometryAspectBinder>.Class, Cardinality.OptionalToMany, new IECClass[] { ECImplicitDgnEntityBaseBinder.Class }, Cardinality.OptionalToOne);
      ECHelpers.SetRelationshipConstraintCanReferenceAnotherModel (geometricAspectSchematicInMemory, true);
      ECHelpers.SetRelationshipConstraintForceReferenceRelationshipChange (geometricAspectSchematicInMemory.Target);
      ECHelpers.SetRelationshipConstraintIsDependencyPresentation (geometricAspectSchematicInMemory.Target);
      ECHelpers.SetRelationshipConstraintCanReferenceNative (geometricAspectSchematicInMemory);
      ECHelpers.SetRelationshipConstraintSameFileBackward (geometricAspectSchematicInMemory);

      // Add GeometricGeometryAspect__ProfileElementTemplate
      // Distinguishing characteristic;
      // can reference another model. There are no instances in the referenced model, but it does contain a definition for the other constraint.
      IECRelationshipClass geometricAspectProfileInMemory = ECHelpers.AddRelationship(schema, "GeometricGeometryAspect__ProfileElementTemplate", StrengthType.Referencing, ECClassBinder<ECGeometricGeometryAspectBinder>.Class, Cardinality.OptionalToMany, new IECClass[] { ECImplicitDgnEntityBaseBinder.Class }, Cardinality.OptionalToOne);
      ECHelpers.SetRelationshipConstraintCanReferenceAnotherModel (geometricAspectProfileInMemory, true);
      ECHelpers.SetRelationshipConstraintForceReferenceRelationshipChange (geometricAspectProfileInMemory.Target);
      ECHelpers.SetRelationshipConstraintIsDependencyPresentation (geometricAspectProfileInMemory.Target);
      ECHelpers.SetRelationshipConstraintCanReferenceNative (geometricAspectProfileInMemory);
      ECHelpers.SetRelationshipConstraintSameFileBackward (geometricAspectProfileInMemory);

      // Add GeometricGeometryAspect__CrossSectionElementTemplate
      // Distinguishing characteristic;
      // can reference another model. There are no instances in the referenced model, but it does contain a definition for the other constraint.
      IECRelationshipClass geometricAspectCrossSectionInMemory = ECHelpers.AddRelationship(schema, "GeometricGeometryAspect__CrossSectionElementTemplate", StrengthType.Referencing, ECClassBinder<ECGeometricGeometryAspectBinder>.Class, Cardinality.OptionalToMany, new IECClass[] { ECImplicitDgnEntityBaseBinder.Class }, Cardinality.OptionalToOne);
      ECHelpers.SetRelationshipConstraintCanReferenceAnotherModel (geometricAspectCrossSectionInMemory, true);
      ECHelpers.SetRelationshipConstraintForceReferenceRelationshipChange (geometricAspectCrossSectionInMemory.Target);
      ECHelpers.SetRelationshipConstraintIsDependencyPresentation (geometricAspectCrossSectionInMemory.Target);
      ECHelpers.SetRelationshipConstraintCanReferenceNative (geometricAspectCrossSectionInMemory);
      ECHelpers.SetRelationshipConstraintSameFileBackward (geometricAspectCrossSectionInMemory);

      // Add GeometricGeometryAspect__ThreeDElementTemplate
      // Distinguishing characteristic;
      // can reference another model. There are no instances in the referenced model, but it does contain a definition for the other constraint.
      IECRelationshipClass geometricAspecThreeDInMemory = ECHelpers.AddRelationship(schema, "GeometricGeometryAspect__ThreeDElementTemplate", StrengthType.Referencing, ECClassBinder<ECGeometricGeometryAspectBinder>.Class, Cardinality.OptionalToMany, new IECClass[] { ECImplicitDgnEntityBaseBinder.Class }, Cardinality.OptionalToOne);
      ECHelpers.SetRelationshipConstraintCanReferenceAnotherModel (geometricAspecThreeDInMemory, true);
      ECHelpers.SetRelationshipConstraintForceReferenceRelationshipChange (geometricAspecThreeDInMemory.Target);
      ECHelpers.SetRelationshipConstraintIsDependencyPresentation (geometricAspecThreeDInMemory.Target);
      ECHelpers.SetRelationshipConstraintCanReferenceNative (geometricAspecThreeDInMemory);
      ECHelpers.SetRelationshipConstraintSameFileBackward (geometricAspecThreeDInMemory);

      // Add LinearGeometryAspect__PlanArcElementTemplate
      // Distinguishing characteristic;
      // can reference another model. There are no instances in the referenced model, but it does contain a definition for the other constraint.
      IECRelationshipClass linearAspecPlanArcInMemory = ECHelpers.AddRelationship(schema, "LinearGeometryAspect__PlanArcElementTemplate", StrengthType.Referencing, ECLinearGeometryAspectBinder.Class, Cardinality.OptionalToMany, new IECClass[] { ECImplicitDgnEntityBaseBinder.Class }, Cardinality.OptionalToOne);
      ECHelpers.SetRelationshipConstraintCanReferenceAnotherModel (linearAspecPlanArcInMemory, true);
      ECHelpers.SetRelationshipConstraintForceReferenceRelationshipChange (linearAspecPlanArcInMemory.Target);
      ECHelpers.SetRelationshipConstraintIsDependencyPresentation (linearAspecPlanArcInMemory.Target);
      ECHelpers.SetRelationshipConstraintCanReferenceNative (linearAspecPlanArcInMemory);
      ECHelpers.SetRelationshipConstraintSameFileBackward (linearAspecPlanArcInMemory);

      // Add LinearGeometryAspect__PlanSpiralElementTemplate
      // Distinguishing characteristic;
      // can reference another model. There are no instances in the referenced model, but it does contain a definition for the other constraint.
      IECRelationshipClass linearAspectPlanSpiralInMemory = ECHelpers.AddRelationship(schema, "LinearGeometryAspect__PlanSpiralElementTemplate", StrengthType.Referencing, ECLinearGeometryAspectBinder.Class, Cardinality.OptionalToMany, new IECClass[] { ECImplicitDgnEntityBaseBinder.Class }, Cardinality.OptionalToOne);
      ECHelpers.SetRelationshipConstraintCanReferenceAnotherModel (linearAspectPlanSpiralInMemory, true);
      ECHelpers.SetRelationshipConstraintForceReferenceRelationshipChange (linearAspectPlanSpiralInMemory.Target);
      ECHelpers.SetRelationshipConstraintIsDependencyPresentation (linearAspectPlanSpiralInMemory.Target);
      ECHelpers.SetRelationshipConstraintCanReferenceNative (linearAspectPlanSpiralInMemory);
      ECHelpers.SetRelationshipConstraintSameFileBackward (linearAspectPlanSpiralInMemory);

      // Add LinearGeometryAspect__ProfileIntersectionElementTemplate
      // Distinguishing characteristic;
      // can reference another model. There are no instances in the referenced model, but it does contain a definition for the other constraint.
      IECRelationshipClass linearAspectProfileIntersectionInMemory = ECHelpers.AddRelationship(schema, "LinearGeometryAspect__ProfileIntersectionElementTemplate", StrengthType.Referencing, ECLinearGeometryAspectBinder.Class, Cardinality.OptionalToMany, new IECClass[] { ECImplicitDgnEntityBaseBinder.Class }, Cardinality.OptionalToOne);
      ECHelpers.SetRelationshipConstraintCanReferenceAnotherModel (linearAspectProfileIntersectionInMemory, true);
      ECHelpers.SetRelationshipConstraintForceReferenceRelationshipChange (linearAspectProfileIntersectionInMemory.Target);
      ECHelpers.SetRelationshipConstraintIsDependencyPresentation (linearAspectProfileIntersectionInMemory.Target);
      ECHelpers.SetRelationshipConstraintCanReferenceNative (linearAspectProfileIntersectionInMemory);
      ECHelpers.SetRelationshipConstraintSameFileBackward (linearAspectProfileIntersectionInMemory);

      // Add ProfileGeometryAspect__ProfileCurveElementTemplate
      // Distinguishing characteristic;
      // can reference another model. There are no instances in the referenced model, but it does contain a definition for the other constraint.
      IECRelationshipClass profileGeometryAspectProfileCurveInMemory = ECHelpers.AddRelationship(schema, "ProfileGeometryAspect__ProfileCurveElementTemplate", StrengthType.Referencing, ECProfileGeometryAspectBinder.Class, Cardinality.OptionalToMany, new IECClass[] { ECImplicitDgnEntityBaseBinder.Class }, Cardinality.OptionalToOne);
      ECHelpers.SetRelationshipConstraintCanReferenceAnotherModel (profileGeometryAspectProfileCurveInMemory, true);
      ECHelpers.SetRelationshipConstraintForceReferenceRelationshipChange (profileGeometryAspectProfileCurveInMemory.Target);
      ECHelpers.SetRelationshipConstraintIsDependencyPresentation (profileGeometryAspectProfileCurveInMemory.Target);
      ECHelpers.SetRelationshipConstraintCanReferenceNative (profileGeometryAspectProfileCurveInMemory);
      ECHelpers.SetRelationshipConstraintSameFileBackward (profileGeometryAspectProfileCurveInMemory);

      // Add ProfileGeometryAspect__ProfileProjectionElementTemplate
      // Distinguishing characteristic;
      // can reference another model. There are no instances in the referenced model, but it does contain a definition for the other constraint.
      IECRelationshipClass profileGeometryAspectProfileProjectionInMemory = ECHelpers.AddRelationship(schema, "ProfileGeometryAspect__ProfileProjectionElementTemplate", StrengthType.Referencing, ECProfileGeometryAspectBinder.Class, Cardinality.OptionalToMany, new IECClass[] { ECImplicitDgnEntityBaseBinder.Class }, Cardinality.OptionalToOne);
      ECHelpers.SetRelationshipConstraintCanReferenceAnotherModel (profileGeometryAspectProfileProjectionInMemory, true);
      ECHelpers.SetRelationshipConstraintForceReferenceRelationshipChange (profileGeometryAspectProfileProjectionInMemory.Target);
      ECHelpers.SetRelationshipConstraintIsDependencyPresentation (profileGeometryAspectProfileProjectionInMemory.Target);
      ECHelpers.SetRelationshipConstraintCanReferenceNative (profileGeometryAspectProfileProjectionInMemory);
      ECHelpers.SetRelationshipConstraintSameFileBackward (profileGeometryAspectProfileProjectionInMemory);

      // Add ProfileGeometryAspect__ProfileIntersectionElementTemplate
      // Distinguishing characteristic;
      // can reference another model. There are no instances in the referenced model, but it does contain a definition for the other constraint.
      IECRelationshipClass profileGeometryAspectProfileIntersectionInMemory = ECHelpers.AddRelationship(schema, "ProfileGeometryAspect__ProfileIntersectionElementTemplate", StrengthType.Referencing, ECProfileGeometryAspectBinder.Class, Cardinality.OptionalToMany, new IECClass[] { ECImplicitDgnEntityBaseBinder.Class }, Cardinality.OptionalToOne);
      ECHelpers.SetRelationshipConstraintCanReferenceAnotherModel (profileGeometryAspectProfileIntersectionInMemory, true);
      ECHelpers.SetRelationshipConstraintForceReferenceRelationshipChange (profileGeometryAspectProfileIntersectionInMemory.Target);
      ECHelpers.SetRelationshipConstraintIsDependencyPresentation (profileGeometryAspectProfileIntersectionInMemory.Target);
      ECHelpers.SetRelationshipConstraintCanReferenceNative (profileGeometryAspectProfileIntersectionInMemory);
      ECHelpers.SetRelationshipConstraintSameFileBackward (profileGeometryAspectProfileIntersectionInMemory);

      // Add SurfaceTemplateObjectSettings__TopMeshObjectSettings
      IECRelationshipClass surfaceObjectSettingsTopMeshInMemory = ECHelpers.AddRelationship (schema, "SurfaceTemplateObjectSettings__TopMeshObjectSettings", StrengthType.Referencing, ECSurfaceTemplateObjectSettingsBinder.Class, Cardinality.OptionalToMany, new IECClass[] { ECObjectSettingsBinder.Class }, Cardinality.OptionalToOne);
      // Don't set ReferenceRelationshipChange since the object settings may not be defined in the separate content management file
      ECHelpers.SetRelationshipConstraintNoReferenceModificationPropagation (surfaceObjectSettingsTopMeshInMemory.Source);

      // Add SurfaceTemplateObjectSettings__BottomMeshObjectSettings
      IECRelationshipClass surfaceObjectSettingsBottomMeshInMemory = ECHelpers.AddRelationship (schema, "SurfaceTemplateObjectSettings__BottomMeshObjectSettings", StrengthType.Referencing, ECSurfaceTemplateObjectSettingsBinder.Class, Cardinality.OptionalToMany, new IECClass[] { ECObjectSettingsBinder.Class }, Cardinality.OptionalToOne);
      // Don't set ReferenceRelationshipChange since the object settings may not be defined in the separate content management file
      ECHelpers.SetRelationshipConstraintNoReferenceModificationPropagation (surfaceObjectSettingsBottomMeshInMemory.Source);


      // Add SurfaceTemplateObjectSettings__MajorContoursObjectSettings
      IECRelationshipClass surfaceTemplateObjectSettingsMajorContoursInMemory = ECHelpers.AddRelationship (schema, "SurfaceTemplateObjectSettings__MajorContoursObjectSettings", StrengthType.Referencing, ECSurfaceTemplateObjectSettingsBinder.Class, Cardinality.OptionalToMany, new IECClass[] { ECObjectSettingsBinder.Class }, Cardinality.OptionalToOne);
      // Don't set ReferenceRelationshipChange since the object settings may not be defined in the separate content management file
      ECHelpers.SetRelationshipConstraintNoReferenceModificationPropagation (surfaceTemplateObjectSettingsMajorContoursInMemory.Source);


      // Add SolidGeometryAspect__TopElementTemplateHolder
      // Distinguishing characteristic;
      // can reference another model. There are no instances in the referenced model, but it does contain a definition for the other constraint.
      IECRelationshipClass solidAspectAnchorTopElementTemplateInMemory = ECHelpers.AddRelationship(schema, "SolidGeometryAspect__TopElementTemplateHolder", StrengthType.Referencing, ECSolidGeometryAspectBinder.Class, Cardinality.OptionalToMany, new IECClass[] { ECImplicitDgnEntityBaseBinder.Class }, Cardinality.OptionalToOne);
      ECHelpers.SetRelationshipConstraintCanReferenceAnotherModel(solidAspectAnchorTopElementTemplateInMemory, true);
      ECHelpers.SetRelationshipConstraintForceReferenceRelationshipChange(solidAspectAnchorTopElementTemplateInMemory.Target);
      ECHelpers.SetRelationshipConstraintIsDependencyPresentation(solidAspectAnchorTopElementTemplateInMemory.Target);
      ECHelpers.SetRelationshipConstraintCanReferenceNative(solidAspectAnchorTopElementTemplateInMemory);
      ECHelpers.SetRelationshipConstraintSameFileBackward(solidAspectAnchorTopElementTemplateInMemory);

      // Add SolidGeometryAspect__BottomElementTemplateHolder
      // Distinguishing characteristic;
      // can reference another model. There are no instances in the referenced model, but it does contain a definition for the other constraint.
      IECRelationshipClass solidAspectAnchorBottomElementTemplateInMemory = ECHelpers.AddRelationship(schema, "SolidGeometryAspect__BottomElementTemplateHolder", StrengthType.Referencing, ECSolidGeometryAspectBinder.Class, Cardinality.OptionalToMany, new IECClass[] { ECImplicitDgnEntityBaseBinder.Class }, Cardinality.OptionalToOne);
      ECHelpers.SetRelationshipConstraintCanReferenceAnotherModel(solidAspectAnchorBottomElementTemplateInMemory, true);
      ECHelpers.SetRelationshipConstraintForceReferenceRelationshipChange(solidAspectAnchorBottomElementTemplateInMemory.Target);
      ECHelpers.SetRelationshipConstraintIsDependencyPresentation(solidAspectAnchorBottomElementTemplateInMemory.Target);
      ECHelpers.SetRelationshipConstraintCanReferenceNative(solidAspectAnchorBottomElementTemplateInMemory);
      ECHelpers.SetRelationshipConstraintSameFileBackward(solidAspectAnchorBottomElementTemplateInMemory);

      // Add SolidGeometryAspect__SideElementTemplateHolder1
      // Distinguishing characteristic;
      // can reference another model. There are no instances in the referenced model, but it does contain a definition for the other constraint.
      IECRelationshipClass solidAspectAnchorSideElementTemplate1InMemory = ECHelpers.AddRelationship(schema, "SolidGeometryAspect__SideElementTemplateHolder1", StrengthType.Referencing, ECSolidGeometryAspectBinder.Class, Cardinality.OptionalToMany, new IECClass[] { ECImplicitDgnEntityBaseBinder.Class }, Cardinality.OptionalToOne);
      ECHelpers.SetRelationshipConstraintCanReferenceAnotherModel(solidAspectAnchorSideElementTemplate1InMemory, true);
      ECHelpers.SetRelationshipConstraintForceReferenceRelationshipChange(solidAspectAnchorSideElementTemplate1InMemory.Target);
      ECHelpers.SetRelationshipConstraintIsDependencyPresentation(solidAspectAnchorSideElementTemplate1InMemory.Target);
      ECHelpers.SetRelationshipConstraintCanReferenceNative(solidAspectAnchorSideElementTemplate1InMemory);
      ECHelpers.SetRelationshipConstraintSameFileBackward(solidAspectAnchorSideElementTemplate1InMemory);

      // Add SolidGeometryAspect__SideElementTemplateHolder2
      // Distinguishing characteristic;
      // can reference another model. There are no instances in the referenced model, but it does contain a definition for the other constraint.
      IECRelationshipClass solidAspectAnchorSideElementTemplate2InMemory = ECHelpers.AddRelationship(schema, "SolidGeometryAspect__SideElementTemplateHolder2", StrengthType.Referencing, ECSolidGeometryAspectBinder.Class, Cardinality.OptionalToMany, new IECClass[] { ECImplicitDgnEntityBaseBinder.Class }, Cardinality.OptionalToOne);
      ECHelpers.SetRelationshipConstraintCanReferenceAnotherModel(solidAspectAnchorSideElementTemplate2InMemory, true);
      ECHelpers.SetRelationshipConstraintForceReferenceRelationshipChange(solidAspectAnchorSideElementTemplate2InMemory.Target);
      ECHelpers.SetRelationshipConstraintIsDependencyPresentation(solidAspectAnchorSideElementTemplate2InMemory.Target);
      ECHelpers.SetRelationshipConstraintCanReferenceNative(solidAspectAnchorSideElementTemplate2InMemory);
      ECHelpers.SetRelationshipConstraintSameFileBackward(solidAspectAnchorSideElementTemplate2InMemory);

      // Add SolidGeometryAspect__SideElementTemplateHolder3
      // Distinguishing characteristic;
      // can reference another model. There are no instances in the referenced model, but it does contain a definition for the other constraint.
      IECRelationshipClass solidAspectAnchorSideElementTemplate3InMemory = ECHelpers.AddRelationship(schema, "SolidGeometryAspect__SideElementTemplateHolder3", StrengthType.Referencing, ECSolidGeometryAspectBinder.Class, Cardinality.OptionalToMany, new IECClass[] { ECImplicitDgnEntityBaseBinder.Class }, Cardinality.OptionalToOne);
      ECHelpers.SetRelationshipConstraintCanReferenceAnotherModel(solidAspectAnchorSideElementTemplate3InMemory, true);
      ECHelpers.SetRelationshipConstraintForceReferenceRelationshipChange(solidAspectAnchorSideElementTemplate3InMemory.Target);
      ECHelpers.SetRelationshipConstraintIsDependencyPresentation(solidAspectAnchorSideElementTemplate3InMemory.Target);
      ECHelpers.SetRelationshipConstraintCanReferenceNative(solidAspectAnchorSideElementTemplate3InMemory);
      ECHelpers.SetRelationshipConstraintSameFileBackward(solidAspectAnchorSideElementTemplate3InMemory);

      // Add SolidGeometryAspect__SideElementTemplateHolder4
      // Distinguishing characteristic;
      // can reference another model. There are no instances in the referenced model, but it does contain a definition for the other constraint.
      IECRelationshipClass solidAspectAnchorSideElementTemplate4InMemory = ECHelpers.AddRelationship(schema, "SolidGeometryAspect__SideElementTemplateHolder4", StrengthType.Referencing, ECSolidGeometryAspectBinder.Class, Cardinality.OptionalToMany, new IECClass[] { ECImplicitDgnEntityBaseBinder.Class }, Cardinality.OptionalToOne);
      ECHelpers.SetRelationshipConstraintCanReferenceAnotherModel(solidAspectAnchorSideElementTemplate4InMemory, true);
      ECHelpers.SetRelationshipConstraintForceReferenceRelationshipChange(solidAspectAnchorSideElementTemplate4InMemory.Target);
      ECHelpers.SetRelationshipConstraintIsDependencyPresentation(solidAspectAnchorSideElementTemplate4InMemory.Target);
      ECHelpers.SetRelationshipConstraintCanReferenceNative(solidAspectAnchorSideElementTemplate4InMemory);
      ECHelpers.SetRelationshipConstraintSameFileBackward(solidAspectAnchorSideElementTemplate4InMemory);

      // Add SurfaceTemplateObjectSettings__MinorContoursObjectSettings
      IECRelationshipClass surfaceTemplateObjectSettingsMinorContoursInMemory = ECHelpers.AddRelationship(schema, "SurfaceTemplateObjectSettings__MinorContoursObjectSettings", StrengthType.Referencing, ECSurfaceTemplateObjectSettingsBinder.Class, Cardinality.OptionalToMany, new IECClass[] { ECObjectSettingsBinder.Class }, Cardinality.OptionalToOne);
      // Don't set ReferenceRelationshipChange since the object settings may not be defined in the separate content management file
      ECHelpers.SetRelationshipConstraintNoReferenceModificationPropagation (surfaceTemplateObjectSettingsMinorContoursInMemory.Source);
      // Add LinearTemplateObjectSettings__TopMeshObjectSettings
      IECRelationshipClass linearObjectSettingsTopMeshInMemory = ECHelpers.AddRelationship (schema, "LinearTemplateObjectSettings__TopMeshObjectSettings", StrengthType.Referencing, ECLinearTemplateObjectSettingsBinder.Class, Cardinality.OptionalToMany, new IECClass[] { ECObjectSettingsBinder.Class }, Cardinality.OptionalToOne);
      // Don't set ReferenceRelationshipChange since the object settings may not be defined in the separate content management file
      ECHelpers.SetRelationshipConstraintNoReferenceModificationPropagation (linearObjectSettingsTopMeshInMemory.Source);

      // Add LinearTemplateObjectSettings__BottomMeshObjectSettings
      IECRelationshipClass LinearObjectSettingsBottomMeshInMemory = ECHelpers.AddRelationship (schema, "LinearTemplateObjectSettings__BottomMeshObjectSettings", StrengthType.Referencing, ECLinearTemplateObjectSettingsBinder.Class, Cardinality.OptionalToMany, new IECClass[] { ECObjectSettingsBinder.Class }, Cardinality.OptionalToOne);
      // Don't set ReferenceRelationshipChange since the object settings may not be defined in the separate content management file
      ECHelpers.SetRelationshipConstraintNoReferenceModificationPropagation (LinearObjectSettingsBottomMeshInMemory.Source);


      // Add LinearTemplateObjectSettings__MajorContoursObjectSettings
      IECRelationshipClass LinearTemplateObjectSettingsMajorContoursInMemory = ECHelpers.AddRelationship (schema, "LinearTemplateObjectSettings__MajorContoursObjectSettings", StrengthType.Referencing, ECLinearTemplateObjectSettingsBinder.Class, Cardinality.OptionalToMany, new IECClass[] { ECObjectSettingsBinder.Class }, Cardinality.OptionalToOne);
      // Don't set ReferenceRelationshipChange since the object settings may not be defined in the separate content management file
      ECHelpers.SetRelationshipConstraintNoReferenceModificationPropagation (LinearTemplateObjectSettingsMajorContoursInMemory.Source);

      // Add LinearTemplateObjectSettings__MinorContoursObjectSettings
      IECRelationshipClass LinearTemplateObjectSettingsMinorContoursInMemory = ECHelpers.AddRelationship (schema, "LinearTemplateObjectSettings__MinorContoursObjectSettings", StrengthType.Referencing, ECLinearTemplateObjectSettingsBinder.Class, Cardinality.OptionalToMany, new IECClass[] { ECObjectSettingsBinder.Class }, Cardinality.OptionalToOne);
      // Don't set ReferenceRelationshipChange since the object settings may not be defined in the separate content management file
      ECHelpers.SetRelationshipConstraintNoReferenceModificationPropagation (LinearTemplateObjectSettingsMinorContoursInMemory.Source);


      // Add LinearTemplateObjectSettings__CorridorElementTemplate
      // Distinguishing characteristic;
      // can reference another model. There are no instances in the referenced model, but it does contain a definition for the other constraint.
      IECRelationshipClass templateAnchorCorridorElementTemplateInMemory = ECHelpers.AddRelationship(schema, "LinearTemplateObjectSettings__CorridorElementTemplate", 
        StrengthType.Referencing, ECLinearTemplateObjectSettingsBinder.Class, Cardinality.OptionalToMany, new IECClass[] { ECImplicitDgnEntityBaseBinder.Class }, Cardinality.OptionalToOne);
      ECHelpers.SetRelationshipConstraintCanReferenceAnotherModel (templateAnchorCorridorElementTemplateInMemory, true);
      ECHelpers.SetRelationshipConstraintForceReferenceRelationshipChange (templateAnchorCorridorElementTemplateInMemory.Target);
      ECHelpers.SetRelationshipConstraintIsDependencyPresentation (templateAnchorCorridorElementTemplateInMemory.Target);
      ECHelpers.SetRelationshipConstraintCanReferenceNative (templateAnchorCorridorElementTemplateInMemory);
      ECHelpers.SetRelationshipConstraintSameFileBackward (templateAnchorCorridorElementTemplateInMemory);

      // Add LinearTemplateObjectSettings__TemplateDropElementTemplate
      // Distinguishing characteristic;
      // can reference another model. There are no instances in the referenced model, but it does contain a definition for the other constraint.
      IECRelationshipClass templateAnchorElementTemplateTemplateDropInMemory = ECHelpers.AddRelationship (schema, "LinearTemplateObjectSettings__TemplateDropElementTemplate", 
        StrengthType.Referencing, ECLinearTemplateObjectSettingsBinder.Class, Cardinality.OptionalToMany, new IECClass[] { ECImplicitDgnEntityBaseBinder.Class }, Cardinality.OptionalToOne);
      ECHelpers.SetRelationshipConstraintCanReferenceAnotherModel (templateAnchorElementTemplateTemplateDropInMemory, true);
      ECHelpers.SetRelationshipConstraintForceReferenceRelationshipChange (templateAnchorElementTemplateTemplateDropInMemory.Target);
      ECHelpers.SetRelationshipConstraintIsDependencyPresentation (templateAnchorElementTemplateTemplateDropInMemory.Target);
      ECHelpers.SetRelationshipConstraintCanReferenceNative (templateAnchorElementTemplateTemplateDropInMemory);
      ECHelpers.SetRelationshipConstraintSameFileBackward (templateAnchorElementTemplateTemplateDropInMemory);

      // Add LinearTemplateObjectSettings__PointControlElementTemplate
      // Distinguishing characteristic;
      // can reference another model. There are no instances in the referenced model, but it does contain a definition for the other constraint.
      IECRelationshipClass templateAnchorElementTemplatePointControlInMemory = ECHelpers.AddRelationship(schema, "LinearTemplateObjectSettings__PointControlElementTemplate", 
        StrengthType.Referencing, ECLinearTemplateObjectSettingsBinder.Class, Cardinality.OptionalToMany, new IECClass[] { ECImplicitDgnEntityBaseBinder.Class }, Cardinality.OptionalToOne);
      ECHelpers.SetRelationshipConstraintCanReferenceAnotherModel (templateAnchorElementTemplatePointControlInMemory, true);
      ECHelpers.SetRelationshipConstraintForceReferenceRelationshipChange (templateAnchorElementTemplatePointControlInMemory.Target);
      ECHelpers.SetRelationshipConstraintIsDependencyPresentation (templateAnchorElementTemplatePointControlInMemory.Target);
      ECHelpers.SetRelationshipConstraintCanReferenceNative (templateAnchorElementTemplatePointControlInMemory);
      ECHelpers.SetRelationshipConstraintSameFileBackward (templateAnchorElementTemplatePointControlInMemory);

      // Add CorridorObjectSettings__TopMeshObjectSettings
      IECRelationshipClass corridorObjectSettingsTopMeshInMemory = ECHelpers.AddRelationship (schema, "CorridorObjectSettings__TopMeshObjectSettings", StrengthType.Referencing, ECCorridorObjectSettingsBinder.Class, Cardinality.OptionalToMany, new IECClass[] { ECObjectSettingsBinder.Class }, Cardinality.OptionalToOne);
      // Don't set ReferenceRelationshipChange since the object settings may not be defined in the separate content management file
      ECHelpers.SetRelationshipConstraintNoReferenceModificationPropagation (corridorObjectSettingsTopMeshInMemory.Source);

      // Add CorridorObjectSettings__BottomMeshObjectSettings
      IECRelationshipClass corridorObjectSettingsBottomMeshInMemory = ECHelpers.AddRelationship (schema, "CorridorObjectSettings__BottomMeshObjectSettings", StrengthType.Referencing, ECCorridorObjectSettingsBinder.Class, Cardinality.OptionalToMany, new IECClass[] { ECObjectSettingsBinder.Class }, Cardinality.OptionalToOne);
      // Don't set ReferenceRelationshipChange since the object settings may not be defined in the separate content management file
      ECHelpers.SetRelationshipConstraintNoReferenceModificationPropagation (corridorObjectSettingsBottomMeshInMemory.Source);


      // Add CorridorObjectSettings__MajorContoursObjectSettings
      IECRelationshipClass corridorObjectSettingsMajorContoursInMemory = ECHelpers.AddRelationship (schema, "CorridorObjectSettings__MajorContoursObjectSettings", StrengthType.Referencing, ECCorridorObjectSettingsBinder.Class, Cardinality.OptionalToMany, new IECClass[] { ECObjectSettingsBinder.Class }, Cardinality.OptionalToOne);
      // Don't set ReferenceRelationshipChange since the object settings may not be defined in the separate content management file
      ECHelpers.SetRelationshipConstraintNoReferenceModificationPropagation (corridorObjectSettingsMajorContoursInMemory.Source);

      // Add CorridorObjectSettings__MinorContoursObjectSettings
      IECRelationshipClass corridorObjectSettingsMinorContoursInMemory = ECHelpers.AddRelationship (schema, "CorridorObjectSettings__MinorContoursObjectSettings", StrengthType.Referencing, ECCorridorObjectSettingsBinder.Class, Cardinality.OptionalToMany, new IECClass[] { ECObjectSettingsBinder.Class }, Cardinality.OptionalToOne);
      // Don't set ReferenceRelationshipChange since the object settings may not be defined in the separate content management file
      ECHelpers.SetRelationshipConstraintNoReferenceModificationPropagation (corridorObjectSettingsMinorContoursInMemory.Source);

      // Add CorridorObjectSettings__CorridorElementTemplate
      // Distinguishing characteristic;
      // can reference another model. There are no instances in the referenced model, but it does contain a definition for the other constraint.
      IECRelationshipClass corridorAnchorCorridorElementTemplateInMemory = ECHelpers.AddRelationship(schema, "CorridorObjectSettings__CorridorElementTemplate", 
        StrengthType.Referencing, ECCorridorObjectSettingsBinder.Class, Cardinality.OptionalToMany, new IECClass[] { ECImplicitDgnEntityBaseBinder.Class }, Cardinality.OptionalToOne);
      ECHelpers.SetRelationshipConstraintCanReferenceAnotherModel (corridorAnchorCorridorElementTemplateInMemory, true);
      ECHelpers.SetRelationshipConstraintForceReferenceRelationshipChange (corridorAnchorCorridorElementTemplateInMemory.Target);
      ECHelpers.SetRelationshipConstraintIsDependencyPresentation (corridorAnchorCorridorElementTemplateInMemory.Target);
      ECHelpers.SetRelationshipConstraintCanReferenceNative (corridorAnchorCorridorElementTemplateInMemory);
      ECHelpers.SetRelationshipConstraintSameFileBackward (corridorAnchorCorridorElementTemplateInMemory);

      // Add CorridorObjectSettings__TemplateDropElementTemplate
      // Distinguishing characteristic;
      // can reference another model. There are no instances in the referenced model, but it does contain a definition for the other constraint.
      IECRelationshipClass corridorAnchorElementTemplateTemplateDropInMemory = ECHelpers.AddRelationship (schema, "CorridorObjectSettings__TemplateDropElementTemplate", 
        StrengthType.Referencing, ECCorridorObjectSettingsBinder.Class, Cardinality.OptionalToMany, new IECClass[] { ECImplicitDgnEntityBaseBinder.Class }, Cardinality.OptionalToOne);
      ECHelpers.SetRelationshipConstraintCanReferenceAnotherModel (corridorAnchorElementTemplateTemplateDropInMemory, true);
      ECHelpers.SetRelationshipConstraintForceReferenceRelationshipChange (corridorAnchorElementTemplateTemplateDropInMemory.Target);
      ECHelpers.SetRelationshipConstraintIsDependencyPresentation (corridorAnchorElementTemplateTemplateDropInMemory.Target);
      ECHelpers.SetRelationshipConstraintCanReferenceNative (corridorAnchorElementTemplateTemplateDropInMemory);
      ECHelpers.SetRelationshipConstraintSameFileBackward (corridorAnchorElementTemplateTemplateDropInMemory);

      // Add CorridorObjectSettings__SingleStationDropElementTemplate
      // Distinguishing characteristic;
      // can reference another model. There are no instances in the referenced model, but it does contain a definition for the other constraint.
      IECRelationshipClass corridorAnchorElementTemplateSingleStationDropInMemory = ECHelpers.AddRelationship (schema, "CorridorObjectSettings__SingleStationDropElementTemplate", 
        StrengthType.Referencing, ECCorridorObjectSettingsBinder.Class, Cardinality.OptionalToMany, new IECClass[] { ECImplicitDgnEntityBaseBinder.Class }, Cardinality.OptionalToOne);
      ECHelpers.SetRelationshipConstraintCanReferenceAnotherModel (corridorAnchorElementTemplateSingleStationDropInMemory, true);
      ECHelpers.SetRelationshipConstraintForceReferenceRelationshipChange (corridorAnchorElementTemplateSingleStationDropInMemory.Target);
      ECHelpers.SetRelationshipConstraintIsDependencyPresentation (corridorAnchorElementTemplateSingleStationDropInMemory.Target);
      ECHelpers.SetRelationshipConstraintCanReferenceNative (corridorAnchorElementTemplateSingleStationDropInMemory);
      ECHelpers.SetRelationshipConstraintSameFileBackward (corridorAnchorElementTemplateSingleStationDropInMemory);

      // Add CorridorObjectSettings__TransitionElementTemplate
      // Distinguishing characteristic;
      // can reference another model. There are no instances in the referenced model, but it does contain a definition for the other constraint.
      IECRelationshipClass corridorAnchorElementTemplateTransitionInMemory = ECHelpers.AddRelationship (schema, "CorridorObjectSettings__TransitionElementTemplate", 
        StrengthType.Referencing, ECCorridorObjectSettingsBinder.Class, Cardinality.OptionalToMany, new IECClass[] { ECImplicitDgnEntityBaseBinder.Class }, Cardinality.OptionalToOne);
      ECHelpers.SetRelationshipConstraintCanReferenceAnotherModel (corridorAnchorElementTemplateTransitionInMemory, true);
      ECHelpers.SetRelationshipConstraintForceReferenceRelationshipChange (corridorAnchorElementTemplateTransitionInMemory.Target);
      ECHelpers.SetRelationshipConstraintIsDependencyPresentation (corridorAnchorElementTemplateTransitionInMemory.Target);
      ECHelpers.SetRelationshipConstraintCanReferenceNative (corridorAnchorElementTemplateTransitionInMemory);
      ECHelpers.SetRelationshipConstraintSameFileBackward (corridorAnchorElementTemplateTransitionInMemory);

      // Add CorridorObjectSettings__PointControlElementTemplate
      // Distinguishing characteristic;
      // can reference another model. There are no instances in the referenced model, but it does contain a definition for the other constraint.
      IECRelationshipClass corridorAnchorElementTemplatePointControlInMemory = ECHelpers.AddRelationship(schema, "CorridorObjectSettings__PointControlElementTemplate", 
        StrengthType.Referencing, ECCorridorObjectSettingsBinder.Class, Cardinality.OptionalToMany, new IECClass[] { ECImplicitDgnEntityBaseBinder.Class }, Cardinality.OptionalToOne);
      ECHelpers.SetRelationshipConstraintCanReferenceAnotherModel (corridorAnchorElementTemplatePointControlInMemory, true);
      ECHelpers.SetRelationshipConstraintForceReferenceRelationshipChange (corridorAnchorElementTemplatePointControlInMemory.Target);
      ECHelpers.SetRelationshipConstraintIsDependencyPresentation (corridorAnchorElementTemplatePointControlInMemory.Target);
      ECHelpers.SetRelationshipConstraintCanReferenceNative (corridorAnchorElementTemplatePointControlInMemory);
      ECHelpers.SetRelationshipConstraintSameFileBackward (corridorAnchorElementTemplatePointControlInMemory);

      // Add CorridorObjectSettings__KeyStationElementTemplate
      // Distinguishing characteristic;
      // can reference another model. There are no instances in the referenced model, but it does contain a definition for the other constraint.
      IECRelationshipClass corridorAnchorElementTemplateKeyStationInMemory = ECHelpers.AddRelationship(schema, "CorridorObjectSettings__KeyStationElementTemplate", 
        StrengthType.Referencing, ECCorridorObjectSettingsBinder.Class, Cardinality.OptionalToMany, new IECClass[] { ECImplicitDgnEntityBaseBinder.Class }, Cardinality.OptionalToOne);
      ECHelpers.SetRelationshipConstraintCanReferenceAnotherModel (corridorAnchorElementTemplateKeyStationInMemory, true);
      ECHelpers.SetRelationshipConstraintForceReferenceRelationshipChange (corridorAnchorElementTemplateKeyStationInMemory.Target);
      ECHelpers.SetRelationshipConstraintIsDependencyPresentation (corridorAnchorElementTemplateKeyStationInMemory.Target);
      ECHelpers.SetRelationshipConstraintCanReferenceNative (corridorAnchorElementTemplateKeyStationInMemory);
      ECHelpers.SetRelationshipConstraintSameFileBackward (corridorAnchorElementTemplateKeyStationInMemory);

      // Add CorridorObjectSettings__EndConditionExceptionElementTemplate
      // Distinguishing characteristic;
      // can reference another model. There are no instances in the referenced model, but it does contain a definition for the other constraint.
      IECRelationshipClass corridorAnchorElementTemplateEndConditionExceptionInMemory = ECHelpers.AddRelationship(schema, "CorridorObjectSettings__EndConditionExceptionElementTemplate", 
        StrengthType.Referencing, ECCorridorObjectSettingsBinder.Class, Cardinality.OptionalToMany, new IECClass[] { ECImplicitDgnEntityBaseBinder.Class }, Cardinality.OptionalToOne);
      ECHelpers.SetRelationshipConstraintCanReferenceAnotherModel (corridorAnchorElementTemplateEndConditionExceptionInMemory, true);
      ECHelpers.SetRelationshipConstraintForceReferenceRelationshipChange (corridorAnchorElementTemplateEndConditionExceptionInMemory.Target);
      ECHelpers.SetRelationshipConstraintIsDependencyPresentation (corridorAnchorElementTemplateEndConditionExceptionInMemory.Target);
      ECHelpers.SetRelationshipConstraintCanReferenceNative (corridorAnchorElementTemplateEndConditionExceptionInMemory);
      ECHelpers.SetRelationshipConstraintSameFileBackward (corridorAnchorElementTemplateEndConditionExceptionInMemory);

      // Add CorridorObjectSettings__SecondaryAlignmentElementTemplate
      // Distinguishing characteristic;
      // can reference another model. There are no instances in the referenced model, but it does contain a definition for the other constraint.
      IECRelationshipClass corridorAnchorElementTemplateSecondaryAlignmentInMemory = ECHelpers.AddRelationship(schema, "CorridorObjectSettings__SecondaryAlignmentElementTemplate", 
        StrengthType.Referencing, ECCorridorObjectSettingsBinder.Class, Cardinality.OptionalToMany, new IECClass[] { ECImplicitDgnEntityBaseBinder.Class }, Cardinality.OptionalToOne);
      ECHelpers.SetRelationshipConstraintCanReferenceAnotherModel (corridorAnchorElementTemplateSecondaryAlignmentInMemory, true);
      ECHelpers.SetRelationshipConstraintForceReferenceRelationshipChange (corridorAnchorElementTemplateSecondaryAlignmentInMemory.Target);
      ECHelpers.SetRelationshipConstraintIsDependencyPresentation (corridorAnchorElementTemplateSecondaryAlignmentInMemory.Target);
      ECHelpers.SetRelationshipConstraintCanReferenceNative (corridorAnchorElementTemplateSecondaryAlignmentInMemory);
      ECHelpers.SetRelationshipConstraintSameFileBackward (corridorAnchorElementTemplateSecondaryAlignmentInMemory);

      // Add SuperElevationObjectSettings__LeftSideElementTemplate
      // Distinguishing characteristic;
      // can reference another model. There are no instances in the referenced model, but it does contain a definition for the other constraint.
      IECRelationshipClass superElevationElementTemplateLeftSideInMemory = ECHelpers.AddRelationship(schema, "SuperElevationObjectSettings__LeftSideElementTemplate", 
        StrengthType.Referencing, ECSuperElevationObjectSettingsBinder.Class, Cardinality.OptionalToMany, new IECClass[] { ECImplicitDgnEntityBaseBinder.Class }, Cardinality.OptionalToOne);
      ECHelpers.SetRelationshipConstraintCanReferenceAnotherModel (superElevationElementTemplateLeftSideInMemory, true);
      ECHelpers.SetRelationshipConstraintForceReferenceRelationshipChange (superElevationElementTemplateLeftSideInMemory.Target);
      ECHelpers.SetRelationshipConstraintIsDependencyPresentation (superElevationElementTemplateLeftSideInMemory.Target);
      ECHelpers.SetRelationshipConstraintCanReferenceNative (superElevationElementTemplateLeftSideInMemory);
      ECHelpers.SetRelationshipConstraintSameFileBackward (superElevationElementTemplateLeftSideInMemory);

      // Add SuperElevationObjectSettings__RightSideElementTemplate
      // Distinguishing characteristic;
      // can reference another model. There are no instances in the referenced model, but it does contain a definition for the other constraint.
      IECRelationshipClass superElevationElementTemplateRightSideInMemory = ECHelpers.AddRelationship(schema, "SuperElevationObjectSettings__RightSideElementTemplate", 
        StrengthType.Referencing, ECSuperElevationObjectSettingsBinder.Class, Cardinality.OptionalToMany, new IECClass[] { ECImplicitDgnEntityBaseBinder.Class }, Cardinality.OptionalToOne);
      ECHelpers.SetRelationshipConstraintCanReferenceAnotherModel (superElevationElementTemplateRightSideInMemory, true);
      ECHelpers.SetRelationshipConstraintForceReferenceRelationshipChange (superElevationElementTemplateRightSideInMemory.Target);
      ECHelpers.SetRelationshipConstraintIsDependencyPresentation (superElevationElementTemplateRightSideInMemory.Target);
      ECHelpers.SetRelationshipConstraintCanReferenceNative (superElevationElementTemplateRightSideInMemory);
      ECHelpers.SetRelationshipConstraintSameFileBackward (superElevationElementTemplateRightSideInMemory);



      // Add MeshObjectSettings__ReplacedGeometryAspect
      IECRelationshipClass meshObjectSettingsInMemory = ECHelpers.AddRelationship (schema, "MeshObjectSettings__ReplacedGeometryAspect", StrengthType.Referencing, ECMeshObjectSettingsBinder.Class, Cardinality.OptionalToMany, new IECClass[] { ECClassBinder<ECGeometryAspectBinder>.Class }, Cardinality.OptionalToOne);
      // Don't set ReferenceRelationshipChange since the object settings may not be defined in the separate content management file
      ECHelpers.SetRelationshipConstraintNoReferenceModificationPropagation (meshObjectSettingsInMemory.Source);

      // Add MeshObjectSettings__NotReplacedGeometryAspect
      IECRelationshipClass meshObjectSettingsNotReplacedAspectInMemory = ECHelpers.AddRelationship(schema, "MeshObjectSettings__NotReplacedGeometryAspect", StrengthType.Referencing, ECMeshObjectSettingsBinder.Class, Cardinality.OptionalToMany, new IECClass[] { ECClassBinder<ECGeometryAspectBinder>.Class }, Cardinality.OptionalToOne);
      // Don't set ReferenceRelationshipChange since the object settings may not be defined in the separate content management file
      ECHelpers.SetRelationshipConstraintNoReferenceModificationPropagation (meshObjectSettingsNotReplacedAspectInMemory.Source);
      }

    private static SchemaRevision GEOMETRYCONTENTMANAGEMENT_SCHEMA_REVISION = new SchemaRevision(55, 4);
    }
  }
