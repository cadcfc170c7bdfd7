/*
 * Fills an EC schema with the geometry model's domain classes and then its relationships.
 * InitializeSchema overrides the base hook and passes the Schema property to Initialize.
 * Initialize runs AddDomainClasses and then AddRelationships. AddDomainClasses calls grouped
 * helpers in a fixed order, and inside them the order of registration matters where the inline
 * comments say one class must exist before another. Classes enter the schema in four ways: the
 * AddClass helper, a direct schema.AddClass call, the static ECClassBinder<T>.Initialize, or a
 * type's static Register method.
 */
namespace Bentley.RalmeNo.GeometryModel.EC
{
    using Bentley.RalmeNo.GeometryModel.ECBinders;
    using Bentley.RalmeNo.GeometryModel.RoadwayDesigner.EC;
    using Bentley.RalmeNo.Model;
    using Bentley.RalmeNo.Objects;
    using Bentley.ECObjects.Schema;

    public partial class SchemaFactory : CivilSchemaBuilder
    {
        /// <summary>
        /// Only forwards to schema.AddClass, so in the methods below, calling AddClass and calling
        /// schema.AddClass directly have the same effect.
        /// </summary>
        private void AddClass(IECSchema schema, ModelLightweightClass cl)
        {
            schema.AddClass(cl);
        }

        /// <summary>
        /// Initialize the items in a subclass of CivilSchema
        /// </summary>
        protected override void InitializeSchema()
        {
            // Schema comes from the base builder. Everything below works on whatever schema is
            // passed in, so the helpers could also fill a different IECSchema.
            Initialize(Schema);
        }

        private void Initialize(IECSchema schema)
        {
            // Every domain class goes in before any relationship is added, so AddRelationships
            // runs against a schema that already holds the classes added here.
            AddDomainClasses(schema);
            AddRelationships(schema);
        }

        /// <summary>
        /// The statements are ordered so that each ECClassBinder&lt;T&gt;.Initialize call and each
        /// base binder comes before the classes that the inline comments say depend on it. Moving a
        /// line can break that order even where no comment marks it.
        /// </summary>
        private void AddBaseGeometricClasses(IECSchema schema)
        {
            AddClass(schema, ECGeometricModelBinder.Class);
            AddClass(schema, ECGeometricSpaceBinder.Class);

            // The component binder is set up through the generic ECClassBinder<T>.Initialize, not
            // through a Class property. The name-set classes that follow, including the component
            // name set, come after it.
            ECClassBinder<ECGeometricComponentBinder>.Initialize(schema);

            AddClass(schema, ECGeometricEntityNameSetBinder.Class);
            AddClass(schema, ECPointEntityNameSetBinder.Class);
            AddClass(schema, ECLinearEntityNameSetBinder.Class);
            AddClass(schema, ECSurfaceEntityNameSetBinder.Class);
            AddClass(schema, ECSolidEntityNameSetBinder.Class);
            AddClass(schema, ECCellEntityNameSetBinder.Class);
            AddClass(schema, ECGeometricComponentNameSetBinder.Class);

            // Two-dimensional spaces and imported entities go in here. The three-dimensional and
            // section spaces follow as a separate group.
            AddClass(schema, ECGeometricSpaceBinder.Class);
            AddClass(schema, ECTwoDSpaceBinder.Class);
            AddClass(schema, ECPlanSpaceBinder.Class);
            AddClass(schema, ECImportedEntitiesBinder.Class);
            AddClass(schema, ECImportedEntityBinder.Class);

            AddClass(schema, ECThreeDSpaceBinder.Class);
            AddClass(schema, ECSectionSpaceBinder.Class);
            AddClass(schema, ECDynamicCrossSectionSpaceBinder.Class);
            AddClass(schema, ECCrossSectionDrawingSpaceBinder.Class);
            AddClass(schema, ECLongSectionSpaceBinder.Class);
            AddClass(schema, ECAttachedLongSectionSpaceBinder.Class);
            AddClass(schema, ECSectionSpaceBinder.Class);
            AddClass(schema, ECLinearEntity2dInSectionNameSetBinder.Class);

            AddClass(schema, ECProfileEntityNameSetBinder.Class);
            AddClass(schema, ECProfilePointEntityNameSetBinder.Class);

            // The generic geometric entity binder is initialized ahead of the linear, point and
            // featurized entity classes in this group.
            ECClassBinder<ECGeometricEntityBinder>.Initialize(schema);
            AddClass(schema, ECLinearEntityBinder.Class);
            AddClass(schema, ECPointFeaturizedEntityBinder.Class);
            // ECPointEntity must be initialized before ECPointCollection
            ECClassBinder<ECPointEntityBinder>.Initialize(schema);
            AddClass(schema, ECPointOrderedListBinder.Class);
            AddClass(schema, ECPointListWithPropertiesBinder.Class);

            // Initialize ECLinearEntity2dBinder before constructing LinearEntity2dInPlan as the TaggedLinearReference uses
            // the class binder.
            ECClassBinder<ECLinearEntity2dBinder>.Initialize(schema);
            AddClass(schema, ECLinearEntity2dInPlanBinder.Class);
            // This call depends on both preceding lines: ECLinearEntity2dBinder must already be
            // initialized, and LinearEntity2dInPlan must already be in the schema.
            LinearEntity2dInPlan.TaggedLinear3dReference.Register(schema);

            AddClass(schema, ECPointEntity2dBinder.Class);
            AddClass(schema, ECPointEntity2dInPlanBinder.Class);
            AddClass(schema, ECLinearEntity2dInPlanShadowBinder.Class);
            AddClass(schema, ECLinearEntity2dInSectionBinder.Class);

            // Anythng that might reference a ConstrainedPoint2d must be initializ ed after ConstrainedPoint2d
            AddClass(schema, ECConstrainedPointEntity2dBinder.Class);

            // The rule binders start here, after the constrained point class, in line with the
            // preceding comment.
            AddClass(schema, ECGeometricEntityReferencingRuleBinder.Class);
            AddClass(schema, ECConstrainedPointEntity2dRuleBinder.Class);
            AddClass(schema, ECBaseConstrainedPointOwnerRuleBinder.Class);

            // Anythng that might reference a Active3d must be initialized after ECActive3d
            ECClassBinder<ECActive3dRuleBinder>.Initialize(schema);
            // Every Active3d and Linear3d rule class, together with the 3d linear and point
            // entities, is added after ECActive3dRuleBinder, as the comment above requires.
            AddClass(schema, ECActive3dByExisting3dRuleBinder.Class);
            AddClass(schema, ECLinear3dByPlanProfileRuleBinder.Class);
            AddClass(schema, ECActive3dByPlanProfileRuleBinder.Class);
            AddClass(schema, ECTaggedLinear3dByPlanProfileRuleBinder.Class);
            AddClass(schema, ECLinearEntity3dBinder.Class);
            AddClass(schema, ECActive3dByPlanElevationRuleBinder.Class);
            AddClass(schema, ECActive3dsByPlanElevationRuleBinder.Class);
            AddClass(schema, ECPointEntity3dBinder.Class);

            // The surface entity binder is initialized first. The DTM, solid, mesh, scalable mesh,
            // polygon and cell classes that follow are added after it.
            ECClassBinder<ECSurfaceEntityBinder>.Initialize(schema);
            AddClass(schema, ECDTMEntityBinder.Class);
            AddClass(schema, ECSolidEntityBinder.Class);
            AddClass(schema, ECGenericGraphicEntityBinder.Class);
            // The graphic container binder is initialized just before the slave graphic class that
            // follows it.
            ECClassBinder<ECGraphicContainerBinder>.Initialize(schema);
            AddClass(schema, ECSlaveGraphicBinder.Class);
            AddClass(schema, ECMeshSurfaceEntityBinder.Class);
            AddClass(schema, ECScalableMeshEntityBinder.Class);
            AddClass(schema, ECComplexPolygonBinder.Class);
            AddClass(schema, ECCellEntityBinder.Class);
            AddClass(schema, ECParametricCellEntityBinder.Class);

            AddClass(schema, ECProfileEntityBinder.Class);
            AddClass(schema, ECProfilePointEntityBinder.Class);

            // The station equation classes come in entity-then-rule pairs, plus the stationing
            // entity and the variable slope and distance-along-slope classes.
            AddClass(schema, ECStationEquationBinder.Class);
            AddClass(schema, ECStationingEntityBinder.Class);
            AddClass(schema, ECInternalStationEquationBinder.Class);
            AddClass(schema, ECStationEquationRuleBinder.Class);
            AddClass(schema, ECInternalStationEquationRuleBinder.Class);
            AddClass(schema, ECSingleInternalStationEquationRuleBinder.Class);
            AddClass(schema, ECVariableSlopeDefinitionEntityBinder.Class);
            AddClass(schema, ECDistanceAlongSlopeEntityBinder.Class);
            AddClass(schema, ECDistanceAlongSlopeEntityRuleBinder.Class);

            AddClass(schema, ECSuperElevationSpaceBinder.Class);

            AddClass(schema, ECLinearAssociatedSpaceBinder.Class);

            AddClass(schema, ECCivilCellBinder.Class);
            AddClass(schema, ECCivilObjectBinder.Class);

            AddClass(schema, ECGraphicObjectBinder.Class);

            // The name is written out in full because the SuperElevation.EC namespace is not among
            // the using directives of this file.
            schema.AddClass(Bentley.RalmeNo.GeometryModel.SuperElevation.EC.ECSuperElevationLaneEntityBinder.Class);
            schema.AddClass(ECGeometricObjectStatusBinder.Class);

            schema.AddClass(ECLinearPointCollectionEntityPointBinder.Class);
            schema.AddClass(ECLinearPointCollectionEntityBinder.Class);

            schema.AddClass(ECIntervalMarkerDefinitionRuleInterestBinder.Class);

            schema.AddClass(ECIntervalDefinitionRuleBinder.Class);
            schema.AddClass(ECIntervalDefinitionBinder.Class);
            // The marker binder is nested inside ECIntervalDefinitionBinder and is added right
            // after its outer binder.
            schema.AddClass(ECIntervalDefinitionBinder.ECIntervalMarkerBinder.Class);

            schema.AddClass(ECBaseGeometricRuleBinder.Class);
            schema.AddClass(ECBaseEntity2dRuleBinder.Class);

            schema.AddClass(ECBaseLinearEntity2dRuleBinder.Class);
            schema.AddClass(ECBaseLinElemHorizontalRuleBinder.Class);
            schema.AddClass(ECComplexLinElemToLinearEntity2dRuleBinder.Class);
            schema.AddClass(ECComplexRuleEntryBinder.Class);
            schema.AddClass(ECComplexLinElemToLinearEntity2dRuleEntryBinder.Class);

            schema.AddClass(ECPointGroupBinder.Class);

            schema.AddClass(ECStationingEntityToLinearEntity2dInPlanRuleBinder.Class);

            schema.AddClass(ECFlowModelComponentBinder.Class);
            // Flow line entities register through their own static method. The call sits between
            // the flow model component class and the flow-from-DTM rule.
            FlowLineEntity.Register(schema);
            schema.AddClass(ECFlowModelFromDTMAnalysisRuleBinder.Class);
            schema.AddClass(ECStationPointBinder.Class);

            AddClass(schema, ECThreeDCutViewBinder.Class);
            AddClass(schema, ECPondObjectBinder.Class);

            // The cant table base binder is the last item initialized in the base geometric group.
            ECClassBinder<ECCantTableBaseBinder>.Initialize(schema);
        }

        /// <summary>
        /// Adds one class per parameter kind, for example slope, distance, station or delta Z.
        /// After those come rule binders for just three of them: volume, station and double.
        /// </summary>
        private void AddParameterClasses(IECSchema schema)
        {
            AddClass(schema, ECSlopeParameterBinder.Class);
            AddClass(schema, ECDistanceParameterBinder.Class);
            AddClass(schema, ECDirectionParameterBinder.Class);
            AddClass(schema, ECAngleParameterBinder.Class);
            AddClass(schema, ECVolumeParameterBinder.Class);
            AddClass(schema, ECStationParameterBinder.Class);
            AddClass(schema, ECDoubleParameterBinder.Class);
            AddClass(schema, ECSignedDistanceParameterBinder.Class);
            AddClass(schema, ECOffsetParameterBinder.Class);
            AddClass(schema, ECDistanceAlongParameterBinder.Class);
            AddClass(schema, ECVelocityParameterBinder.Class);
            AddClass(schema, ECRatioParameterBinder.Class);
            AddClass(schema, ECRadiusParameterBinder.Class);
            AddClass(schema, ECVerticalCurveParameterBinder.Class);
            AddClass(schema, ECAreaParameterBinder.Class);
            AddClass(schema, ECDeltaZParameterBinder.Class);

            // Rule classes exist only for the volume, station and double parameters, and they are
            // added after all the parameter classes.
            schema.AddClass(ECVolumeParameterRuleBinder.Class);
            schema.AddClass(ECStationParameterRuleBinder.Class);
            schema.AddClass(ECDoubleParameterRuleBinder.Class);
        }

        /// <summary>
        /// Each entry type registers itself through a static Register method that takes the schema.
        /// The list mostly mirrors the parameter kinds, but it also holds PointEntry and
        /// NaturalRatioEntry, which have no parameter counterpart.
        /// </summary>
        private void AddEntryClasses(IECSchema schema)
        {
            DistanceEntry.Register(schema);
            DirectionEntry.Register(schema);
            AngleEntry.Register(schema);
            SlopeEntry.Register(schema);
            VolumeEntry.Register(schema);
            PointEntry.Register(schema);
            StationEntry.Register(schema);
            DoubleEntry.Register(schema);
            SignedDistanceEntry.Register(schema);
            OffsetEntry.Register(schema);
            DistanceAlongEntry.Register(schema);
            VelocityEntry.Register(schema);
            RatioEntry.Register(schema);
            NaturalRatioEntry.Register(schema);
            RadiusEntry.Register(schema);
            VerticalCurveParameterEntry.Register(schema);
            AreaEntry.Register(schema);
            DeltaZEntry.Register(schema);
        }

        /// <summary>
        /// The groups run in a fixed sequence: base geometry, parameters, entries, speed tables,
        /// superelevation, rail and sight visibility, then corridors, rules, roadway designer and
        /// key station lists. Base geometry comes first.
        /// </summary>
        private void AddDomainClasses(IECSchema schema)
        {
            AddBaseGeometricClasses(schema);
            AddParameterClasses(schema);
            AddEntryClasses(schema);
            AddSpeedTableClasses(schema);
            AddSuperElevationClasses(schema);
            AddRailClasses(schema);
            AddSightVisibilityClasses(schema);

            // The corridor and corridor set classes go in after the sight visibility classes and
            // before the rule and roadway designer groups.
            schema.AddClass(Bentley.RalmeNo.GeometryModel.RoadwayDesigner.EC.ECCorridorBinder.Class);
            schema.AddClass(Bentley.RalmeNo.GeometryModel.RoadwayDesigner.EC.ECCorridorSetBinder.Class);

            AddRuleClasses(schema);
            AddRoadwayDesignerClasses(schema);

            // Key station list classes are the last domain classes added before Initialize moves
            // on to the relationships.
            AddKeyStationListClasses(schema);
        }
    }
}
