/*
 * Registers the geometry model's relationship classes on an IECSchema passed in by the caller.
 * Each AddRelationship call names one or more source classes, one or more target classes, a
 * strength and a cardinality for each end. The returned relationship, or its Source or Target
 * constraint, is then tagged through a chain of SetRelationshipConstraint… and
 * SetPreviousClassName calls. ECDTMEntityByElementsRuleBinder.AddRelations and
 * ECBaseConstrainedPointOwnerRuleBinder.AddRelations add more relationships to the same schema
 * partway through. The method keeps no fields, so everything it builds ends up in the schema
 * argument.
 */
using Bentley.RalmeNo.ContentManagementModel.EC;
using Bentley.RalmeNo.GeometryModel.RoadwayDesigner.EC;
using Bentley.RalmeNo.GeometryModel.SuperElevation.EC;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using Bentley.ECObjects.Schema;

namespace Bentley.RalmeNo.GeometryModel.EC
{
    public partial class SchemaFactory : CivilSchemaBuilder
    {
        /// <summary>
        /// Builds every relationship in one linear pass over the schema, grouped by the #region
        /// blocks. Most calls put ZeroN on the source end, and most Embedding targets are then
        /// marked mandatory and scoped with SameElement or SameModel. Calls that deviate from that
        /// pattern are noted where they occur. A relationship can only be registered once its
        /// binder classes' static Class values are available, because each call reads them
        /// directly.
        /// </summary>
        private void AddGeometricModelRuleRelationships(IECSchema schema)
        { 
            #region GeometricModelRule

            // Uses an IECClass array so that two source classes share one relationship: the
            // geometric model binder and the generic ECClassBinder form for geometric components.
            // On this relationship the scope call is SameElement, while the corridor relationships
            // below use SameModel.
            var relationship2 = schema.AddRelationship(@"GeometricContainer__FeaturizedEntityNameSet", StrengthType.Embedding,
                new IECClass[] { ECGeometricModelBinder.Class, ECClassBinder<ECGeometricComponentBinder>.Class }, Cardinality.ZeroN,
                ECFeaturizedEntityNameSetBinder.Class, Cardinality.ZeroN);
            relationship2.Target.SetRelationshipConstraintIsMandatory();
            relationship2.SetRelationshipConstraintSameElement();
            // add RuleManagement schema relationship
            ECDTMEntityByElementsRuleBinder.AddRelations(schema);

            #region ECCorridor

            // This relationship and the corridor-set one after it follow the same three-step
            // tagging. The target is marked mandatory, the relationship is scoped to the same
            // model, and the target gets NoChangePropagationToParent. Relationships in this method
            // that lack that last call are tagged only mandatory and same model or same element.
            var relationship = schema.AddRelationship(@"SectionSpace__ProfileByDTMOffsetRule_DefaultDTM", StrengthType.Embedding,
                ECSectionSpaceBinder.Class, Cardinality.ZeroN, ECProfileByDTMOffsetRuleBinder.Class, Cardinality.ZeroN);
            relationship.Target.SetRelationshipConstraintIsMandatory();
            relationship.SetRelationshipConstraintSameModel();
            relationship.Target.SetRelationshipConstraintNoChangePropagationToParent();

            var relationship3 = schema.AddRelationship(@"GeometricModel__CorridorSet", StrengthType.Embedding,
                ECGeometricModelBinder.Class, Cardinality.ZeroN, ECCorridorSetBinder.Class,
                Cardinality.ZeroN);
            relationship3.Target.SetRelationshipConstraintIsMandatory();
            relationship3.SetRelationshipConstraintSameModel();
            relationship3.Target.SetRelationshipConstraintNoChangePropagationToParent();


            // Only the Target constraint is needed, so .Target is read straight off
            // AddRelationship and the relationship object itself is not kept. Unlike the Embedding
            // relationships around it, this one is Referencing and gets no SameModel or
            // SameElement scope call.
            var deriveTarget = schema.AddRelationship(@"VariableSlopeDefinitionEntity__BaseProfileEntityRule", StrengthType.Referencing,
                ECVariableSlopeDefinitionEntityBinder.Class, Cardinality.ZeroN, ECBaseProfileEntityRuleBinder.Class, Cardinality.ZeroN).Target;
            deriveTarget.SetRelationshipConstraintIsMandatory();


            // Uses the same chained .Target pattern as the relationship above. Both of these
            // relationships are Embedding and receive only the mandatory flag, with no scope call.
            var byLateralSlopeDeriveTarget = schema.AddRelationship(@"ProfileByProjectingLinEnt3dSlopeRule__VariableSlopeDefinitionEntity",
                StrengthType.Embedding, ECProfileByProjectingLinEnt3dSlopeRuleBinder.Class, Cardinality.ZeroN, ECVariableSlopeDefinitionEntityBinder.Class, Cardinality.ZeroN).Target;
            byLateralSlopeDeriveTarget.SetRelationshipConstraintIsMandatory();
            var distanceAlongSlopeDeriveTarget = schema.AddRelationship(@"DistanceAlongSlopeEntity__DistanceAlongSlopeEntityRule",
                StrengthType.Embedding, ECDistanceAlongSlopeEntityBinder.Class, Cardinality.ZeroN, ECDistanceAlongSlopeEntityRuleBinder.Class, Cardinality.ZeroN).Target;
            distanceAlongSlopeDeriveTarget.SetRelationshipConstraintIsMandatory();

            // The target end allows ZeroOne rather than ZeroN and is tagged ordered as well as
            // mandatory. The same ZeroOne-plus-ordered combination recurs below for corridor
            // drops, key stations, secondary alignments, parametric constraints, point controls,
            // curve widening, collection points and super elevation transitions.
            var relationship4 = schema.AddRelationship(@"VariableSlopeDefinitionEntity__DistanceAlongSlopeEntity",
                StrengthType.Embedding, ECVariableSlopeDefinitionEntityBinder.Class, Cardinality.ZeroN, ECDistanceAlongSlopeEntityBinder.Class, Cardinality.ZeroOne);
            relationship4.Target.SetRelationshipConstraintIsMandatory();
            relationship4.Target.SetRelationshipConstraintIsOrdered();


            // Registers the opposite direction of the relationship above as a Referencing one,
            // with the cardinalities swapped: ZeroOne on the distance-along-slope source and ZeroN
            // on the variable slope target. The return value is discarded, so this relationship
            // carries no extra constraint flags.
            schema.AddRelationship(@"DistanceAlongSlopeEntity__VariableSlopeDefinitionEntity",
                StrengthType.Referencing, ECDistanceAlongSlopeEntityBinder.Class, Cardinality.ZeroOne, ECVariableSlopeDefinitionEntityBinder.Class, Cardinality.ZeroN);

            // Registers one of a pair of rule-to-rule Embedding relationships, circular arc to
            // circle and line segment to line, that are tagged identically. In each, the target is
            // mandatory and the relationship is scoped to the same element.
            var relationship7 = schema.AddRelationship(@"CircularArcRule__CircleRule", StrengthType.Embedding,
                ECCircularArcRuleBinder.Class, Cardinality.ZeroN, ECCircleRuleBinder.Class, Cardinality.ZeroN);
            relationship7.Target.SetRelationshipConstraintIsMandatory();
            relationship7.SetRelationshipConstraintSameElement();

            var relationship8 = schema.AddRelationship(@"LineSegmentRule__LineRule", StrengthType.Embedding,
                ECLineSegmentRuleBinder.Class, Cardinality.ZeroN, ECLineRuleBinder.Class, Cardinality.ZeroN);
            relationship8.Target.SetRelationshipConstraintIsMandatory();
            relationship8.SetRelationshipConstraintSameElement();

            // The back-side transition relationship lists six source rule classes in an implicitly
            // typed array, whereas the ahead-side one further down lists only two.
            // SetPreviousClassName is given an earlier relationship name and a schema name string.
            // None of these four interval-marker relationships receives a mandatory or scope flag.
            var relationship16 = schema.AddRelationship(@"TransitionRule__IntervalMarkerDefinitionRuleInterest_Back", StrengthType.Embedding,
                new[] { ECBackAndAheadElementsRuleBinder.Class, ECBackElementRuleBinder.Class, ECArcBetweenElementsRuleBinder.Class, ECLineBetweenElementsRuleBinder.Class,
                    ECProfileByElementRuleBinder.Class, ECProfileTransitionRuleBinder.Class }, Cardinality.ZeroN,
                ECIntervalMarkerDefinitionRuleInterestBinder.Class, Cardinality.ZeroN);
            relationship16.SetPreviousClassName(@"TransitionRule__BackElementIntervalMarkerDefinition", @"Bentley_Civil__Model_Geometry.02.01");

            var relationship17 = schema.AddRelationship(@"ReverseTransitionRule__IntervalMarkerDefinitionRuleInterest_Back", StrengthType.Embedding,
                ECBackAndAheadElementsRuleBinder.Class, Cardinality.ZeroN, ECIntervalMarkerDefinitionRuleInterestBinder.Class, Cardinality.ZeroN);
            relationship17.SetPreviousClassName(@"ReverseTransitionRule__IntervalMarkerDefinitionRuleInterest_Back", @"Bentley_Civil__Model_Geometry.02.01");

            // The ahead-side counterpart of the back-side relationship uses only the
            // back-and-ahead and profile transition rules as sources. Its previous name differs
            // from its current name in the same way as the back-side pair above.
            var relationship18 = schema.AddRelationship(@"TransitionRule__IntervalMarkerDefinitionRuleInterest_Ahead", StrengthType.Embedding,
                new[] { ECBackAndAheadElementsRuleBinder.Class, ECProfileTransitionRuleBinder.Class }, Cardinality.ZeroN,
                ECIntervalMarkerDefinitionRuleInterestBinder.Class, Cardinality.ZeroN);
            relationship18.SetPreviousClassName(@"TransitionRule__AheadElementIntervalMarkerDefinition", @"Bentley_Civil__Model_Geometry.02.01");

            var relationship19 = schema.AddRelationship(@"ReverseTransitionRule__IntervalMarkerDefinitionRuleInterest_Ahead", StrengthType.Embedding,
                ECBackAndAheadElementsRuleBinder.Class, Cardinality.ZeroN, ECIntervalMarkerDefinitionRuleInterestBinder.Class, Cardinality.ZeroN);
            relationship19.SetPreviousClassName(@"ReverseTransitionRule__AheadElementIntervalMarkerDefinition", @"Bentley_Civil__Model_Geometry.02.01");

            // Constrained point
            var relationship22 = schema.AddRelationship(@"ConstrainedPointEntity2d__ConstrainedPointEntity2dRule", StrengthType.Referencing,
                ECConstrainedPointEntity2dBinder.Class, Cardinality.ZeroN, ECConstrainedPointEntity2dRuleBinder.Class, Cardinality.ZeroN);
            relationship22.Target.SetRelationshipConstraintIsMandatory();
            relationship22.Source.SetRelationshipConstraintIsMandatory(); // Ensures a change on the rule propagates to the point so the point can handle unresolved rule state reliably for Point Delete.
            relationship22.SetRelationshipConstraintSameElement();
            relationship22.Target.SetRelationshipConstraintReverseDefaultDeepCopyProcessing();
            // The two source flags here mark the point end of the relationship. The same
            // IsDependencyTarget call appears on the source of the corridor, DTM mesh and flow
            // model rule relationships further down.
            relationship22.Source.SetRelationshipConstraintIsDependencyTarget();
            relationship22.Source.SetRelationshipConstraintIsChangeSubstitute();

            // add RuleManagement schema relationship
            ECBaseConstrainedPointOwnerRuleBinder.AddRelations(schema);

         
            // This is the only Holding relationship in the method. The source end allows at most
            // one interval marker interest per point entity, and the target is tagged both
            // mandatory and as a dependency.
            var relationship23 = schema.AddRelationship(@"IntervalMarkerDefinitionRuleInterest__PointEntity2d_Holding", StrengthType.Holding,
                ECIntervalMarkerDefinitionRuleInterestBinder.Class, Cardinality.ZeroOne, ECPointEntity2dBinder.Class, Cardinality.ZeroN);
            relationship23.Target.SetRelationshipConstraintIsMandatory();
            relationship23.Target.SetRelationshipConstraintIsDependency();

            // Registers another pair of same-element Embedding relationships for profile rules,
            // line segment to line and curve to curve base. They mirror the circular arc and line
            // segment pairs earlier in this method.
            var relationship24 = schema.AddRelationship(@"ProfileLineSegmentRule__ProfileLineRule", StrengthType.Embedding,
                ECProfileLineSegmentRuleBinder.Class, Cardinality.ZeroN, ECProfileLineRuleBinder.Class, Cardinality.ZeroN);
            relationship24.Target.SetRelationshipConstraintIsMandatory();
            relationship24.SetRelationshipConstraintSameElement();

            var relationship25 = schema.AddRelationship(@"ProfileCurveRule__ProfileCurveBaseRule", StrengthType.Embedding,
                ECProfileCurveRuleBinder.Class, Cardinality.ZeroN, ECProfileCurveBaseRuleBinder.Class, Cardinality.ZeroN);
            relationship25.Target.SetRelationshipConstraintIsMandatory();
            relationship25.SetRelationshipConstraintSameElement();

            // Although this relationship is Referencing, both ends are marked mandatory and it is
            // scoped to the same model. The other Referencing relationships that mark both ends
            // are the constrained point, key station and super elevation relationships.
            var relationship26 = schema.AddRelationship(@"BaseCorridorElement__BaseCorridorElementRule", StrengthType.Referencing,
                ECBaseCorridorElementBinder.Class, Cardinality.ZeroN, ECBaseCorridorElementRuleBinder.Class, Cardinality.ZeroN);
            relationship26.Target.SetRelationshipConstraintIsMandatory();
            relationship26.Source.SetRelationshipConstraintIsMandatory();
            relationship26.SetRelationshipConstraintSameModel();

            // The target side is an array of two rule classes, the start/end distance rule and the
            // range rule, so one relationship covers both. The target gets
            // NoChangePropagationToParent before the mandatory flag. In other relationships those
            // two calls come in the opposite order.
            var relationship30 = schema.AddRelationship(@"BaseCorridorElement__LinElemToLinElemStartEndDistanceRule_Partial", StrengthType.Embedding,
                ECBaseCorridorElementBinder.Class, Cardinality.ZeroN, new IECClass[] { ECLinElemToLinElemStartEndDistanceRuleBinder.Class, ECLinEnt3dByLinEnt3dRangeRuleBinder.Class }, Cardinality.ZeroN);
            relationship30.Target.SetRelationshipConstraintNoChangePropagationToParent();
            relationship30.Target.SetRelationshipConstraintIsMandatory();
            relationship30.SetRelationshipConstraintSameModel();

            // Only the Source constraint is tagged here, and the target rule end is left without a
            // mandatory flag. The source is marked both as a dependency target and as a
            // dependency, which is the only place in this method where both are set on the same
            // end.
            var relationship36 = schema.AddRelationship(@"Corridor__BaseCorridorRule", StrengthType.Referencing,
                ECCorridorBinder.Class, Cardinality.ZeroN, ECBaseCorridorRuleBinder.Class, Cardinality.ZeroN);

            relationship36.Source.SetRelationshipConstraintIsMandatory();
            relationship36.SetRelationshipConstraintSameElement();

            relationship36.Source.SetRelationshipConstraintIsDependencyTarget();
            relationship36.Source.SetRelationshipConstraintIsDependency();

            // SameElementBackward is called only here. The relationship points from the
            // controlling rule to the corridor, the reverse of the Corridor__BaseCorridorRule
            // direction above.
            var relationship37 = schema.AddRelationship(@"CorridorControlingRule__Corridor", StrengthType.Referencing,
                ECCorridorControlingRuleBinder.Class, Cardinality.ZeroN, ECCorridorBinder.Class, Cardinality.ZeroN);

            relationship37.Source.SetRelationshipConstraintIsMandatory();
            relationship37.SetRelationshipConstraintSameElementBackward();

            // Both ends are mandatory and the relationship is scoped to the same element. As on
            // Corridor__BaseCorridorRule, the source is tagged as a dependency target.
            var relationship38 = schema.AddRelationship(@"DTMMeshComponent__DTMMeshByDTMEntityTemplateRule", StrengthType.Embedding,
                ECDTMMeshComponentBinder.Class, Cardinality.ZeroN, ECDTMMeshByDTMEntityTemplateRuleBinder.Class, Cardinality.ZeroN);

            relationship38.Target.SetRelationshipConstraintIsMandatory();
            relationship38.Source.SetRelationshipConstraintIsMandatory();
            relationship38.SetRelationshipConstraintSameElement();

            relationship38.Source.SetRelationshipConstraintIsDependencyTarget();

            // The source end is ZeroOne and mandatory. The relationship may reference another
            // model, which is enabled by passing true, and the target gets
            // NoReferenceModificationPropagation. The same pair of cross-model calls is used for
            // the vertical profile reference further down.
            var relationship39 = schema.AddRelationship(@"BaseCorridorRule__LinearEntity_Reference", StrengthType.Referencing,
                ECBaseCorridorRuleBinder.Class, Cardinality.ZeroOne, ECLinearEntityBinder.Class, Cardinality.ZeroN);
            relationship39.Source.SetRelationshipConstraintIsMandatory();
            relationship39.Target.SetRelationshipConstraintCanBeUnresolved(); // real LinearEntity will be set as reference on them (when will be available)
            relationship39.SetRelationshipConstraintCanReferenceAnotherModel(true);
            relationship39.Target.SetRelationshipConstraintNoReferenceModificationPropagation();


            // Corridor__Boundary and Corridor__ExpandedBoundary have identical classes, strength
            // and cardinalities and differ only by name. Code that resolves them has to use the
            // relationship name to tell them apart.
            var relationship41 = schema.AddRelationship(@"Corridor__Boundary", StrengthType.Embedding,
                ECCorridorBinder.Class, Cardinality.ZeroN, ECLinearEntity3dBinder.Class, Cardinality.ZeroN);
            relationship41.Target.SetRelationshipConstraintIsMandatory();
            var relationship42a = schema.AddRelationship(@"Corridor__ExpandedBoundary", StrengthType.Embedding,
                ECCorridorBinder.Class, Cardinality.ZeroN, ECLinearEntity3dBinder.Class, Cardinality.ZeroN);
            relationship42a.Target.SetRelationshipConstraintIsMandatory();

            // Registers the clipping polygon and boolean mesh surface relationships, which are
            // tagged like the boundary pair. Each has a corridor source and a mandatory target,
            // with no scope call.
            var relationship42 = schema.AddRelationship(@"Corridor__ComplexPolygon_Clipping", StrengthType.Embedding,
                ECCorridorBinder.Class, Cardinality.ZeroN, ECComplexPolygonBinder.Class, Cardinality.ZeroN);
            relationship42.Target.SetRelationshipConstraintIsMandatory();

            var relationship43 = schema.AddRelationship(@"Corridor__MeshSurface__Boolean", StrengthType.Embedding,
                ECCorridorBinder.Class, Cardinality.ZeroN, ECMeshSurfaceEntityBinder.Class, Cardinality.ZeroN);
            relationship43.Target.SetRelationshipConstraintIsMandatory();

            // Drops are attached to the base corridor rule with an ordered, mandatory, ZeroOne
            // target and a same-model scope. Key stations, secondary alignments, parametric
            // constraints, point controls and curve widening are attached the same way below.
            var relationship46 = schema.AddRelationship(@"BaseCorridorRule__CorridorDrop", StrengthType.Embedding,
                ECBaseCorridorRuleBinder.Class, Cardinality.ZeroN, ECCorridorDropBinder.Class, Cardinality.ZeroOne);
            relationship46.Target.SetRelationshipConstraintIsMandatory();
            relationship46.Target.SetRelationshipConstraintIsOrdered();
            relationship46.SetRelationshipConstraintSameModel();

            var relationship57 = schema.AddRelationship(@"CorridorRule__KeyStation", StrengthType.Embedding,
                ECCorridorRuleBinder.Class, Cardinality.ZeroN, ECKeyStationBinder.Class, Cardinality.ZeroOne);
            relationship57.Target.SetRelationshipConstraintIsMandatory();
            relationship57.Target.SetRelationshipConstraintIsOrdered();
            relationship57.SetRelationshipConstraintSameModel();

            // The vertical profile reference is the only Referencing relationship off the base
            // corridor rule that has no mandatory flag on either end. It only enables cross-model
            // references and suppresses reference-modification propagation on the target.
            var baseCorridorRuleProfileEntity = schema.AddRelationship(@"BaseCorridorRule__ProfileEntity_Vertical", StrengthType.Referencing,
                ECBaseCorridorRuleBinder.Class, Cardinality.ZeroOne, ECProfileEntityBinder.Class, Cardinality.ZeroN);

            baseCorridorRuleProfileEntity.SetRelationshipConstraintCanReferenceAnotherModel(true);
            baseCorridorRuleProfileEntity.Target.SetRelationshipConstraintNoReferenceModificationPropagation();


            // Registers the XML fragment and target alias name set children of the base corridor
            // rule. Both are Embedding with a mandatory target, scoped to the same model, and
            // neither is ordered.
            var relationship59 = schema.AddRelationship(@"BaseCorridorRule__ECXMLFragment_TargetAliases", StrengthType.Embedding,
                ECBaseCorridorRuleBinder.Class, Cardinality.ZeroN, ECXMLFragmentBinder.Class, Cardinality.ZeroN);
            relationship59.Target.SetRelationshipConstraintIsMandatory();
            relationship59.SetRelationshipConstraintSameModel();

            var relationship60 = schema.AddRelationship(@"BaseCorridorRule__TargetAliasNameSet", StrengthType.Embedding,
                ECBaseCorridorRuleBinder.Class, Cardinality.ZeroN, ECTargetAliasNameSetBinder.Class, Cardinality.ZeroN);
            relationship60.Target.SetRelationshipConstraintIsMandatory();
            relationship60.SetRelationshipConstraintSameModel();

            // The alias may point to any of five geometric classes listed in the array, with
            // ZeroOne on both ends. Besides allowing another model, the target suppresses both
            // persist-change and reference-modification propagation and is ordered, a combination
            // used nowhere else in the method.
            var relationship61 = schema.AddRelationship(@"TargetAlias__GeometricEntity_Alias", StrengthType.Referencing,
                ECTargetAliasBinder.Class, Cardinality.ZeroOne,
                new IECClass[] { ECProfileEntityBinder.Class, ECLinearEntity2dInPlanBinder.Class,
                    ECCorridorBinder.Class, ECLinearEntity3dBinder.Class, ECClassBinder<ECSurfaceEntityBinder>.Class  },
                Cardinality.ZeroOne);
            relationship61.SetRelationshipConstraintCanReferenceAnotherModel(true);
            relationship61.Target.SetRelationshipConstraintNoPersistChangePropagation();
            relationship61.Target.SetRelationshipConstraintNoReferenceModificationPropagation();
            relationship61.Target.SetRelationshipConstraintIsOrdered();

            // End condition exceptions are a ZeroOne mandatory child of the corridor rule scoped
            // to the same model. Unlike the neighbouring ZeroOne children, this target is not
            // marked ordered.
            var relationship62 = schema.AddRelationship(@"CorridorRule__EndConditionExceptions", StrengthType.Embedding,
                ECCorridorRuleBinder.Class, Cardinality.ZeroN, ECEndConditionExceptionsBinder.Class, Cardinality.ZeroOne);
            relationship62.Target.SetRelationshipConstraintIsMandatory();
            relationship62.SetRelationshipConstraintSameModel();

            // Both ends are mandatory and the scope is SameElement, so the key station and its
            // rule are tagged like the super elevation entity–rule pairs, except that those use
            // SameModel.
            var relationship64 = schema.AddRelationship(@"KeyStation__KeyStationRule", StrengthType.Embedding,
                ECKeyStationBinder.Class, Cardinality.ZeroN, ECKeyStationRuleBinder.Class, Cardinality.ZeroN);
            relationship64.Source.SetRelationshipConstraintIsMandatory();
            relationship64.Target.SetRelationshipConstraintIsMandatory();
            relationship64.SetRelationshipConstraintSameElement();

            // Starts a run of template drop relationships, each Embedding with a mandatory target
            // and a same-model scope. The variable offset rule and civil object targets also get
            // NoChangePropagationToParent, while the template target does not.
            var relationship70 = schema.AddRelationship(@"TemplateDrop__Template", StrengthType.Embedding,
                ECTemplateDropBinder.Class, Cardinality.ZeroN, ECTemplateBinder.Class, Cardinality.ZeroN);
            relationship70.Target.SetRelationshipConstraintIsMandatory();
            relationship70.SetRelationshipConstraintSameModel();

            var relationship71 = schema.AddRelationship(@"TemplateDrop__LinElemToLinElemVariableOffsetRule", StrengthType.Embedding,
                ECTemplateDropBinder.Class, Cardinality.ZeroN, ECLinElemToLinElemVariableOffsetRuleBinder.Class, Cardinality.ZeroOne);
            relationship71.Target.SetRelationshipConstraintIsMandatory();

            relationship71.Target.SetRelationshipConstraintNoChangePropagationToParent();
            relationship71.SetRelationshipConstraintSameModel();

            var relationship72 = schema.AddRelationship(@"TemplateDrop__CivilObject", StrengthType.Embedding,
                ECTemplateDropBinder.Class, Cardinality.ZeroN, ECCivilObjectBinder.Class, Cardinality.ZeroN);
            relationship72.Target.SetRelationshipConstraintIsMandatory();
            relationship72.Target.SetRelationshipConstraintNoChangePropagationToParent();
            relationship72.SetRelationshipConstraintSameModel();

            // Transition__Template_Start and Transition__Template_Stop share the same classes and
            // flags and differ only by name. The XML fragment relationship that follows uses the
            // same tagging.
            var relationship73 = schema.AddRelationship(@"Transition__Template_Start", StrengthType.Embedding,
                ECTransitionBinder.Class, Cardinality.ZeroN, ECTemplateBinder.Class, Cardinality.ZeroN);
            relationship73.Target.SetRelationshipConstraintIsMandatory();
            relationship73.SetRelationshipConstraintSameModel();

            var relationship74 = schema.AddRelationship(@"Transition__Template_Stop", StrengthType.Embedding,
                ECTransitionBinder.Class, Cardinality.ZeroN, ECTemplateBinder.Class, Cardinality.ZeroN);
            relationship74.Target.SetRelationshipConstraintIsMandatory();
            relationship74.SetRelationshipConstraintSameModel();

            var relationship75 = schema.AddRelationship(@"Transition__XMLFragment", StrengthType.Embedding,
                ECTransitionBinder.Class, Cardinality.ZeroN, ECXMLFragmentBinder.Class, Cardinality.ZeroN);
            relationship75.Target.SetRelationshipConstraintIsMandatory();
            relationship75.SetRelationshipConstraintSameModel();

            var relationship79 = schema.AddRelationship(@"CorridorRule__SecondaryAlignment", StrengthType.Embedding,
                ECCorridorRuleBinder.Class, Cardinality.ZeroN, ECSecondaryAlignmentBinder.Class, Cardinality.ZeroOne);
            relationship79.Target.SetRelationshipConstraintIsMandatory();
            relationship79.Target.SetRelationshipConstraintIsOrdered();
            relationship79.SetRelationshipConstraintSameModel();

            var relationship80 = schema.AddRelationship(@"BaseCorridorRule__ParametricConstraint", StrengthType.Embedding,
                ECBaseCorridorRuleBinder.Class, Cardinality.ZeroN, ECParametricConstraintBinder.Class, Cardinality.ZeroOne);
            relationship80.Target.SetRelationshipConstraintIsMandatory();
            relationship80.Target.SetRelationshipConstraintIsOrdered();
            relationship80.SetRelationshipConstraintSameModel();

            var relationship82 = schema.AddRelationship(@"BaseCorridorRule__PointControl", StrengthType.Embedding,
                ECBaseCorridorRuleBinder.Class, Cardinality.ZeroN, ECPointControlBinder.Class, Cardinality.ZeroOne);
            relationship82.Target.SetRelationshipConstraintIsMandatory();
            relationship82.Target.SetRelationshipConstraintIsOrdered();
            relationship82.SetRelationshipConstraintSameModel();

            // The base 3D linear entity rule child combines a mandatory target,
            // NoChangePropagationToParent and a same-model scope. This is the same trio used for
            // the section space and corridor set relationships at the top of the method.
            var relationship83 = schema.AddRelationship(@"BaseCorridorRule__BaseLinEnt3dRule", StrengthType.Embedding,
                ECBaseCorridorRuleBinder.Class, Cardinality.ZeroN, ECBaseLinEnt3dRuleBinder.Class, Cardinality.ZeroN);
            relationship83.Target.SetRelationshipConstraintIsMandatory();
            relationship83.Target.SetRelationshipConstraintNoChangePropagationToParent();
            relationship83.SetRelationshipConstraintSameModel();

            // This relationship is registered with no constraint calls, because the return value
            // is not kept.
            schema.AddRelationship(@"CivilCell__Boundary", StrengthType.Embedding,
                ECCivilCellBinder.Class, Cardinality.ZeroN, ECLinearEntity3dBinder.Class, Cardinality.ZeroN);

            var relationship88 = schema.AddRelationship(@"CorridorRule__CurveWidening", StrengthType.Embedding,
            ECCorridorRuleBinder.Class, Cardinality.ZeroN, ECCurveWideningBinder.Class, Cardinality.ZeroOne);
            relationship88.Target.SetRelationshipConstraintIsMandatory();
            relationship88.Target.SetRelationshipConstraintIsOrdered();
            relationship88.SetRelationshipConstraintSameModel();

            // Collection points are a ZeroOne, ordered, mandatory child of the collection entity
            // without a scope call. The Referencing link to linear entities that follows uses the
            // generic ECClassBinder form for the 2D linear entity class and gets no flags.
            var LPCEPointsRelation = schema.AddRelationship(@"LinearPointCollectionEntity__LinearPointCollectionEntityPoints", StrengthType.Embedding,
                ECLinearPointCollectionEntityBinder.Class, Cardinality.ZeroN, ECLinearPointCollectionEntityPointBinder.Class, Cardinality.ZeroOne);
            LPCEPointsRelation.Target.SetRelationshipConstraintIsMandatory();
            LPCEPointsRelation.Target.SetRelationshipConstraintIsOrdered();
            schema.AddRelationship(@"LinearPointCollectionEntity__LinearEntity", StrengthType.Referencing,
                ECLinearPointCollectionEntityBinder.Class, Cardinality.ZeroN, ECClassBinder<ECLinearEntity2dBinder>.Class, Cardinality.ZeroN);

            // The From and To relationships have identical classes and cardinalities, so the name
            // alone tells which collection is which edge of the ruled surface. Each one tags its
            // target mandatory inline, off the chained .Target.
            schema.AddRelationship(@"RuledSurface__FromLinearPointCollectionEntity", StrengthType.Embedding,
                ECRuledSurfaceEntityBinder.Class, Cardinality.ZeroN, ECLinearPointCollectionEntityBinder.Class, Cardinality.ZeroN).Target.SetRelationshipConstraintIsMandatory();
            schema.AddRelationship(@"RuledSurface__ToLinearPointCollectionEntity", StrengthType.Embedding,
                ECRuledSurfaceEntityBinder.Class, Cardinality.ZeroN, ECLinearPointCollectionEntityBinder.Class, Cardinality.ZeroN).Target.SetRelationshipConstraintIsMandatory();

            // Point group members are Embedding with a ZeroOne target. The relationship also
            // allows native references and references into another model, the only Embedding
            // relationship besides the flow model point entity that sets both.
            var pointGroupPointsRelation = schema.AddRelationship(@"PointGroup__PointEntities", StrengthType.Embedding,
                ECPointGroupBinder.Class, Cardinality.ZeroN, ECPointEntity3dBinder.Class, Cardinality.ZeroOne);
            pointGroupPointsRelation.Target.SetRelationshipConstraintIsMandatory();
            pointGroupPointsRelation.SetRelationshipConstraintCanReferenceNative();
            pointGroupPointsRelation.SetRelationshipConstraintCanReferenceAnotherModel(true);

            // The super elevation section name set hangs off the geometric model with the same
            // flags as the featurized name set at the top: a mandatory target and a same-element
            // scope.
            var relationship99 = schema.AddRelationship(@"GeometricModel__SuperElevationSectionNameSet", StrengthType.Embedding,
                ECGeometricModelBinder.Class, Cardinality.ZeroN, ECSuperElevationSectionNamedEntitySetBinder.Class, Cardinality.ZeroN);
            relationship99.Target.SetRelationshipConstraintIsMandatory();
            relationship99.SetRelationshipConstraintSameElement();

            // The section entity and its rule have both ends mandatory and a same-model scope. The
            // lane entity and rule relationship that follows is tagged identically.
            var relationship100 = schema.AddRelationship(@"SuperElevationSection__SuperElevationSectionRule", StrengthType.Embedding,
                ECSuperElevationSectionNamedEntityBinder.Class, Cardinality.ZeroN, ECSuperElevationSectionNamedEntityRuleBinder.Class, Cardinality.ZeroN);
            relationship100.Target.SetRelationshipConstraintIsMandatory();
            relationship100.Source.SetRelationshipConstraintIsMandatory();
            relationship100.SetRelationshipConstraintSameModel();

            var relationship101 = schema.AddRelationship(@"SuperElevationLaneEntity__SuperElevationLaneEntityRule", StrengthType.Embedding,
               ECSuperElevationLaneEntityBinder.Class, Cardinality.ZeroN, ECSuperElevationLaneEntityRuleBinder.Class, Cardinality.ZeroN);
            relationship101.Target.SetRelationshipConstraintIsMandatory();
            relationship101.Source.SetRelationshipConstraintIsMandatory();
            relationship101.SetRelationshipConstraintSameModel();

            // The target is passed as a single-element IECClass array, whereas the
            // corridor-element version above lists two classes. The relationship is scoped to the
            // same element rather than the same model.
            var relationship102 = schema.AddRelationship(@"SuperElevationSectionRule__LinElemToLinElemStartEndDistanceRule_Partial", StrengthType.Embedding,
                ECSuperElevationSectionNamedEntityRuleBinder.Class, Cardinality.ZeroN, new IECClass[] { ECLinElemToLinElemStartEndDistanceRuleBinder.Class }, Cardinality.ZeroN);
            relationship102.Target.SetRelationshipConstraintIsMandatory();
            relationship102.SetRelationshipConstraintSameElement();

            var relationship103 = schema.AddRelationship(@"SuperElevationSectionRule__SuperElevationNameSet", StrengthType.Embedding,
                ECSuperElevationSectionNamedEntityRuleBinder.Class, Cardinality.ZeroN, ECSuperElevationNamedEntitySetBinder.Class, Cardinality.ZeroN);
            relationship103.Target.SetRelationshipConstraintIsMandatory();
            relationship103.SetRelationshipConstraintSameElement();

            // Super elevation
            var relationship106 = schema.AddRelationship(@"SuperElevation__SuperElevationRule", StrengthType.Embedding,
                ECSuperElevationNamedEntityBinder.Class, Cardinality.ZeroN, ECSuperElevationNamedEntityRuleBinder.Class, Cardinality.ZeroN);
            relationship106.Target.SetRelationshipConstraintIsMandatory();
            relationship106.Source.SetRelationshipConstraintIsMandatory();
            relationship106.SetRelationshipConstraintSameModel();
            var relationship107 = schema.AddRelationship(@"SuperElevationRule__SuperElevationTransition", StrengthType.Embedding,
                ECSuperElevationNamedEntityRuleBinder.Class, Cardinality.ZeroN, ECSuperElevationTransitionEntityBinder.Class, Cardinality.ZeroOne);
            relationship107.Target.SetRelationshipConstraintIsMandatory();
            relationship107.Target.SetRelationshipConstraintIsOrdered();
            var relationship108 = schema.AddRelationship(@"SuperElevationTransition__SuperElevationTransitionRule", StrengthType.Embedding,
                ECSuperElevationTransitionEntityBinder.Class, Cardinality.ZeroN, ECSuperElevationTransitionEntityRuleBinder.Class, Cardinality.ZeroN);
            relationship108.Target.SetRelationshipConstraintIsMandatory();
            relationship108.Source.SetRelationshipConstraintIsMandatory();
            relationship108.SetRelationshipConstraintSameModel();

            // ECComplexPolygon
            schema.AddRelationship(@"ComplexPolygon__LinearEntity", StrengthType.Embedding,
                ECComplexPolygonBinder.Class, Cardinality.ZeroOne, ECLinearEntityBinder.Class, Cardinality.ZeroOne).Target.SetRelationshipConstraintIsMandatory();
            #endregion
            #region Renamed classes
            // Both relationships in this region are Referencing, with a ZeroOne source and the
            // generic geometry aspect class as target. Each records its previous name with a
            // content-management schema name string, unlike the geometry schema string used for
            // the transition relationships.
            schema.AddRelationship(@"DTMSlopeTraceComponent__GeometryAspect", StrengthType.Referencing,
                ECDTMSlopeTraceComponentBinder.Class, Cardinality.ZeroOne,
            ECClassBinder<ECGeometryAspectBinder>.Class, Cardinality.ZeroN).SetPreviousClassName(@"DTMSlopeTraceComponent__FeatureDefinition", @"Bentley_Civil__Model_ContentManagement.03.01");

            schema.AddRelationship(@"DTMPondAnalysisComponent__GeometryAspect", StrengthType.Referencing,
                ECDTMPondAnalysisComponentBinder.Class, Cardinality.ZeroOne,
            ECClassBinder<ECGeometryAspectBinder>.Class, Cardinality.ZeroN).SetPreviousClassName(@"DTMPondAnalysisComponent__FeatureDefinition", @"Bentley_Civil__Model_ContentManagement.03.01");
            #endregion

            #region DTMEntity

            // Create the ECRelationship for the DTMEntity's User Tag
            var relationship41_2 = schema.AddRelationship(@"DTMEntity__DTMUserTag", StrengthType.Embedding,
                        ECDTMEntityBinder.Class, Cardinality.ZeroN, ECDTMUserTagBinder.Class, Cardinality.ZeroOne);
            relationship41_2.SetRelationshipConstraintSameModel();
            relationship41_2.Target.SetRelationshipConstraintIsMandatory();

            // Create the ECRelationship for the source information
            var relationship42_2 = schema.AddRelationship(@"DTMEntity__DTMEntitySource", StrengthType.Embedding,
                        ECDTMEntityBinder.Class, Cardinality.ZeroN, ECDTMEntitySourceBinder.Class, Cardinality.ZeroOne);
            relationship42_2.Target.SetRelationshipConstraintIsMandatory();
            relationship42_2.SetRelationshipConstraintSameModel();

            // The object status binder is reached through the qualified Model.EC name, and only
            // NoChangePropagationToParent is applied to its target.
            schema.AddRelationship(@"DTMEntitySource__ObjectStatus", StrengthType.Embedding,
                        ECDTMEntitySourceBinder.Class, Cardinality.ZeroN, Model.EC.ECObjectStatusBinder.Class, Cardinality.ZeroOne).Target.SetRelationshipConstraintNoChangePropagationToParent();
            // Create the ECRelationship for the DTMEntityGraphicFilterSource, DTMFilter
            var relationship7006 = schema.AddRelationship(@"DTMEntityGraphicFilterSource__DTMFilter", StrengthType.Referencing,
            ECDTMEntityGraphicFilterSourceBinder.Class, Cardinality.ZeroOne, TMGraphicalFiltersModel.EC.ECDTMFilterBinder.Class, Cardinality.ZeroN);

            //Create the ECRelationship for the DTMEntityGraphicFilterSource, DTMFilterGroup
            var relationship7007 = schema.AddRelationship(@"DTMEntityGraphicFilterSource__DTMFilterGroup", StrengthType.Referencing,
            ECDTMEntityGraphicFilterSourceBinder.Class, Cardinality.ZeroOne, TMGraphicalFiltersModel.EC.ECDTMFilterGroupBinder.Class, Cardinality.ZeroN);

            // Create the ECRelationship for the DTMEntityInterpolationSource, PointFilter
            var relationship7008 = schema.AddRelationship(@"DTMEntityInterpolationSource__PointFilter", StrengthType.Referencing,
            ECDTMEntityInterpolationSourceBinder.Class, Cardinality.ZeroOne, TMGraphicalFiltersModel.EC.ECDTMFilterBinder.Class, Cardinality.ZeroN);

            // Create the ECRelationship for the DTMEntityInterpolationSource, PointFilterGroup
            var relationship7009 = schema.AddRelationship(@"DTMEntityInterpolationSource__PointFilterGroup", StrengthType.Referencing,
            ECDTMEntityInterpolationSourceBinder.Class, Cardinality.ZeroOne, TMGraphicalFiltersModel.EC.ECDTMFilterGroupBinder.Class, Cardinality.ZeroN);

            // Create the ECRelationship for the DTM geographic coordinate system
            var relationship706 = schema.AddRelationship(@"DTMEntityImportSource__DTMGeographicCoordinateSystem", StrengthType.Embedding,
                        ECDTMEntityImportSourceBinder.Class, Cardinality.ZeroN, ECDTMGeographicCoordinateSystemBinder.Class, Cardinality.ZeroN);
            relationship706.Target.SetRelationshipConstraintIsMandatory();
            relationship706.SetRelationshipConstraintSameModel();

            // Create the ECRelationship for the DTM import filter
            var relationship7012 = schema.AddRelationship(@"DTMEntityImportSource__DTMImportFilter", StrengthType.Embedding,
                        ECDTMEntityImportSourceBinder.Class, Cardinality.ZeroN, ECDTMImportFilterBinder.Class, Cardinality.ZeroN);
            relationship7012.Target.SetRelationshipConstraintIsMandatory();
            relationship7012.SetRelationshipConstraintSameModel();

            // Create the ECRelationship for the DTM void island
            var relationship7013 = schema.AddRelationship(@"DTMEntity__DTMEntity_VoidIsland", StrengthType.Embedding,
                ECDTMEntityBinder.Class, Cardinality.ZeroN, ECDTMEntityBinder.Class, Cardinality.ZeroN);
            relationship7013.Target.SetRelationshipConstraintIsMandatory();
            relationship7013.SetRelationshipConstraintSameModel();
            relationship7013.Target.SetRelationshipConstraintNoChangePropagationToParent();

            // Create the ECRelationship for the DTMEntityGraphicFilterSource, DTMEntityByElementsRule  
            schema.AddRelationship(@"DTMEntityGraphicFilterSource__DTMEntityByElementsRule", StrengthType.Referencing,
            ECDTMEntityGraphicFilterSourceBinder.Class, Cardinality.ZeroOne, ECDTMEntityByElementsRuleBinder.Class, Cardinality.ZeroN);
            #endregion

            #region EqualSpaceAlongElement

            // The circle and equal-spaced point rules are embedded in their owning rule with a
            // mandatory target and a same-element scope, like the arc and line rule pairs near the
            // top of the method.
            var relationShip200 = schema.AddRelationship(@"PlaceCircleRule__CircleRule", StrengthType.Embedding,
                ECPlaceCircleRuleBinder.Class, Cardinality.ZeroN, ECCircleRuleBinder.Class, Cardinality.ZeroN);
            relationShip200.Target.SetRelationshipConstraintIsMandatory();
            relationShip200.SetRelationshipConstraintSameElement();

            var relationship201 = schema.AddRelationship(@"EqualSpacePointAlongElementRule__BaseEqualSpacedPointRule", StrengthType.Embedding,
                ECEqualSpacePointAlongElementRuleBinder.Class, Cardinality.ZeroN, ECBaseEqualSpacedPointRuleBinder.Class, Cardinality.ZeroN);

            relationship201.Target.SetRelationshipConstraintIsMandatory();
            relationship201.SetRelationshipConstraintSameElement();

            #endregion

            #region CloudAnalysis

            // Create the ECRelationship for FlowModelComponent , FlowModelFromDTMRule

            var relationship250 = schema.AddRelationship(@"FlowModelComponent__FlowModelFromDTMRule", StrengthType.Embedding,
                ECFlowModelComponentBinder.Class, Cardinality.ZeroN, ECFlowModelFromDTMAnalysisRuleBinder.Class, Cardinality.ZeroN);

            // Both ends of the flow model component–rule relationship are mandatory and it is
            // scoped to the same element. As for the DTM mesh component, the source is tagged as a
            // dependency target.
            relationship250.Target.SetRelationshipConstraintIsMandatory();
            relationship250.Source.SetRelationshipConstraintIsMandatory();
            relationship250.SetRelationshipConstraintSameElement();
            relationship250.Source.SetRelationshipConstraintIsDependencyTarget();

            // Create the ECRelationship for FlowModelFromDTMRule, PointEntity
            var relationship251 = schema.AddRelationship(@"FlowModelFromDTMRule__PointEntity", StrengthType.Embedding,
                ECFlowModelFromDTMAnalysisRuleBinder.Class, Cardinality.ZeroN, ECClassBinder<ECPointEntityBinder>.Class, Cardinality.ZeroOne);
            // Although the point entity relationship is Embedding, it allows native references and
            // references into another model. Its target, a ZeroOne generic point entity class, is
            // marked as a dependency, and persist-change propagation is suppressed on it.
            relationship251.SetRelationshipConstraintCanReferenceNative();

            relationship251.Target.SetRelationshipConstraintNoPersistChangePropagation();
            relationship251.Target.SetRelationshipConstraintIsDependency();
            relationship251.SetRelationshipConstraintCanReferenceAnotherModel(true);

            #endregion

            #endregion
        }
    }
}
