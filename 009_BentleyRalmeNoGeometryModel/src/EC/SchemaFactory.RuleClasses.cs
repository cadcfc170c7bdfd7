/*
 * Registers the EC classes of the geometry model's rule binders with a schema, as one part of the
 * partial SchemaFactory, which derives from CivilSchemaBuilder. A single private method receives
 * the schema and feeds it one class after another, mostly by passing each binder's static Class
 * member to schema.AddClass. Two entries take other routes: one binder registers itself through a
 * Register call on the schema, and one goes through the builder's own AddClass helper with the
 * schema passed in as an argument. The method keeps no state and returns nothing, so its whole
 * effect comes from the calls it makes on or with the schema.
 */
using Bentley.RalmeNo.Model;
using Bentley.ECObjects.Schema;

using static Bentley.RalmeNo.Model.CivilSchemaBuilder;
using Bentley.RalmeNo.Common;

namespace Bentley.RalmeNo.GeometryModel.EC
    {
    public partial class SchemaFactory : CivilSchemaBuilder
        {
#pragma warning disable IDE1006
        /// <summary>
        /// Takes the schema to fill and makes one registration call per binder, in the order
        /// written. It reads no field of the factory, so it depends only on the IECSchema it is
        /// given. Each plain entry reads a binder type's static Class member and passes that value
        /// on, so no binder object is created here.
        /// </summary>
        private void AddRuleClasses (IECSchema schema)
            {
            // Names that start with ECBase are added in the same way as the rest. Nothing in this
            // method treats a base binder differently or checks where it sits relative to the
            // binders whose names build on it.
            schema.AddClass (ECBaseDTMEntityDeltaRuleBinder.Class);
            schema.AddClass (ECBaseDTMEntityVolumeRuleBinder.Class);
            schema.AddClass (ECBasePnt2dHorizontalRuleBinder.Class);
            schema.AddClass (ECBaseTwoConstraintsRuleBinder.Class);
            schema.AddClass (ECBaseLinEnt3dRuleBinder.Class);
            schema.AddClass (ECBaseLinEnt3dByPlanProfileRuleBinder.Class);
            schema.AddClass (ECBaseEqualSpacedPointRuleBinder.Class);
            // ECPnt3dVerticalRuleBinder sits among the ECBase entries although its name has no
            // Base in it. Within this method, its position only sets when its AddClass call runs.
            schema.AddClass (ECPnt3dVerticalRuleBinder.Class);
            schema.AddClass (ECBaseProfileEntityRuleBinder.Class);
            schema.AddClass (ECBaseProfileByRangeOffsetRuleBinder.Class);
            schema.AddClass (ECBaseProfileByPointsRangeOffsetRuleBinder.Class);
            schema.AddClass (ECBaseProfileByPnt3dSlopeRuleBinder.Class);
            schema.AddClass (ECBaseProfileByProjectingFeaturizedEntityRuleBinder.Class);
            schema.AddClass (ECBaseProfileByProjectingLineEnt3dRuleBinder.Class);
            schema.AddClass (ECBaseStartAndEndLinElemRefHorizontalRuleBinder.Class);
            // These LinElem binders are named after what they are built from, such as another
            // LinElem with a variable offset or with start and end distances, or a LinEnt3d. Each
            // is still a separate class and needs its own call.
            schema.AddClass (ECLinElemToLinElemVariableOffsetRuleBinder.Class);
            schema.AddClass (ECLinElemToLinElemStartEndDistanceRuleBinder.Class);
            schema.AddClass (ECLinElemByLinEnt3dRuleBinder.Class);
            schema.AddClass (ECPnt2dToLinElemPositionOffsetRuleBinder.Class);
            schema.AddClass (ECPnt2dToPnt2dIdentityRuleBinder.Class);
            schema.AddClass (ECPnt2dToPnt2dCoordinateTransitionRuleBinder.Class);
            schema.AddClass (ECPnt2dToPnt2dDirectionDistanceRuleBinder.Class);
            schema.AddClass (ECPnt3dToPnt2dIdentityRuleBinder.Class);
            schema.AddClass (ECPointEntity2dElevationByEntityOffsetRuleBinder.Class);
            schema.AddClass (ECPnt3dToLinEntity3dRuleBinder.Class);
            // From here the names turn to DTM entities. The grouping only helps reading, because
            // each call stands alone and takes nothing from the calls before it.
            schema.AddClass (ECDTMEntityRuleBinder.Class);
            schema.AddClass (ECDTMEntitySourceRuleBinder.Class);
            schema.AddClass (ECDTMEntityByClippedDTMEntityRuleBinder.Class);
            schema.AddClass (ECDTMEntityByDeltaDTMRuleBinder.Class);
            schema.AddClass (ECDTMEntityByDeltaPlaneRuleBinder.Class);
            // The complex DTM binder and its RuleEntryBinder are added one after the other. The
            // same pairing of a complex binder and its entry binder appears again for complex
            // profiles further down.
            schema.AddClass (ECComplexDTMEntityByDTMEntitiesRuleBinder.Class);
            schema.AddClass (ECComplexDTMToDTMEntityRuleEntryBinder.Class);
            schema.AddClass (ECDTMEntityByElementsRuleBinder.Class);
            // The LinEnt3d binders that follow are named after what they take from a DTM entity:
            // trace, trace slope, catchment, pond, watershed and hull. The volume, range and
            // corridor boundary variants come a few lines later.
            schema.AddClass (ECLinEnt3dByDTMEntityTraceRuleBinder.Class);
            schema.AddClass (ECLinEnt3dByDTMEntityTraceSlopeRuleBinder.Class);
            schema.AddClass (ECDTMEntityVolumeByDTMEntitiesRuleBinder.Class);
            schema.AddClass (ECDTMEntityVolumeByPlaneRuleBinder.Class);
            schema.AddClass (ECLinEnt3dByDTMEntityCatchmentRuleBinder.Class);
            schema.AddClass (ECLinEnt3dByDTMEntityPondRuleBinder.Class);
            schema.AddClass (ECLinEnt3dByDTMEntityWatershedRuleBinder.Class);
            schema.AddClass (ECLinEnt3dByDTMEntityHullRuleBinder.Class);
            schema.AddClass (ECLinEnt3dByCorridorBoundaryRuleBinder.Class);
            schema.AddClass (ECLinEnt3dByLinEnt3dRangeRuleBinder.Class);
            schema.AddClass (ECLinEnt3dByVolumeRuleBinder.Class);
            schema.AddClass (ECPnt3dToDTMEntityOffsetRuleBinder.Class);
            // The parameter binders start here: slope, direction, distance, offset, distance-along
            // and angle, then variants whose names say what each value is measured from or to,
            // such as a PointElement2d together with a LinearEntity2d.
            schema.AddClass (ECSlopeParameterRuleBinder.Class);
            schema.AddClass (ECDirectionParameterRuleBinder.Class);
            schema.AddClass (ECDistanceParameterRuleBinder.Class);
            schema.AddClass (ECOffsetParameterRuleBinder.Class);
            schema.AddClass (ECDistanceAlongParameterRuleBinder.Class);
            schema.AddClass (ECDistanceParameterRuleBinder.Class);
            schema.AddClass (ECDistanceParameterToPointEntity2dRuleBinder.Class);
            schema.AddClass (ECDistanceParameterToPointElement2dLinearEntity2dPositionRuleBinder.Class);
            schema.AddClass (ECDistanceParameterToPointElement2dLinearEntity2dOffsetRuleBinder.Class);
            schema.AddClass (ECOffsetParameterByPointElement2dAndLinearEntity2dRuleBinder.Class);
            schema.AddClass (ECOffsetParameterByLinearEntity2dRuleBinder.Class);
            schema.AddClass (ECDistanceAlongParameterByPointElement2dAndLinearEntity2dRuleBinder.Class);
            schema.AddClass (ECDirectionParameterFromLinearEntity2dRuleBinder.Class);
            schema.AddClass (ECDirectionParameterToPointEntity2dRuleBinder.Class);
            schema.AddClass (ECAngleParameterRuleBinder.Class);
            schema.AddClass (ECSlopeParameterFromProfileEntityRuleBinder.Class);
            // Profile line binders follow, one for each way of fixing a line in profile, such as
            // by origin and through point, by origin and grade, by constant elevation, or from, to
            // or between elements.
            schema.AddClass (ECProfileLineRuleBinder.Class);
            schema.AddClass (ECProfileLineByOriginThroughPointRuleBinder.Class);
            schema.AddClass (ECProfileLineByOriginGradeRuleBinder.Class);
            schema.AddClass (ECProfileLineBy2LinElemConstraintRuleBinder.Class);
            schema.AddClass (ECProfileLineByConstantElevationRuleBinder.Class);
            schema.AddClass (ECProfileLineSegmentRuleBinder.Class);
            schema.AddClass (ECProfileByElementRuleBinder.Class);
            schema.AddClass (ECProfileLineFromElementRuleBinder.Class);
            schema.AddClass (ECProfileLineToElementRuleBinder.Class);
            schema.AddClass (ECProfileTransitionRuleBinder.Class);
            schema.AddClass (ECProfileLineBetweenElementsRuleBinder.Class);
            schema.AddClass (ECProfileLineByTangentLinEnt3dRuleBinder.Class);
            schema.AddClass (ECProfileCurveFromElementRuleBinder.Class);
            schema.AddClass (ECProfileCurveToElementRuleBinder.Class);
            schema.AddClass (ECProfileCurveBetweenElementsRuleBinder.Class);
            schema.AddClass (ECProfileElemToProfileElemVariableOffsetRuleBinder.Class);
            schema.AddClass (ECProfileReverseTransitionRuleBinder.Class);
            schema.AddClass (ECProfileBy2LinearEnt3dTransitionRuleBinder.Class);
            // The profile curve binders are listed after their base binder: two- and three-point
            // variants, VPI, start and end slope, high/low point, VC parameter and element-based
            // forms.
            schema.AddClass (ECProfileCurveBaseRuleBinder.Class);
            schema.AddClass (ECProfileCurve2ThroughPointsRuleBinder.Class);
            schema.AddClass (ECProfileCurve2ThroughPointsVPIRuleBinder.Class);
            schema.AddClass (ECProfileCurve2ThroughPointsStartSlopeRuleBinder.Class);
            schema.AddClass (ECProfileCurve2ThroughPointsEndSlopeRuleBinder.Class);
            schema.AddClass (ECProfileCurve3ThroughPointsRuleBinder.Class);
            schema.AddClass (ECProfileCurve2ThroughPointsElementRuleBinder.Class);
            schema.AddClass (ECProfileCurveHighLowPointRuleBinder.Class);
            schema.AddClass (ECProfileCurve2ThroughPointsVCParameterRuleBinder.Class);
            schema.AddClass (ECProfileCurve2ElementsRuleBinder.Class);
            schema.AddClass (ECProfileCurveVCParameter2ElementsRuleBinder.Class);
            schema.AddClass (ECProfileCurveVCParameterElementRuleBinder.Class);
            schema.AddClass (ECProfileCurveThroughPoint2ElementsRuleBinder.Class);
            schema.AddClass (ECProfileCurveRuleBinder.Class);
            // Unlike its neighbours, the complex-profile rule is not added by reading a Class
            // member. Its Binder is asked to Register itself against the schema, so which classes
            // that adds, and how many, is decided inside that call rather than in this list.
            ComplexProfileToProfilesRule.Binder.Register (schema);
            // The entry binder for complex profiles is still added directly, right after that
            // Register call, so the pair stays together as it does for complex DTMs.
            schema.AddClass (ECComplexProfileToProfilesRuleEntryBinder.Class);
            schema.AddClass (ECProfileCircularArcThroughPointsRadiusRuleBinder.Class);
            schema.AddClass (ECProfileCircularArcRadiusElementRuleBinder.Class);
            schema.AddClass (ECProfileCircularArcRadius2ElementsRuleBinder.Class);
            // These binders build a LinEnt3d from a linear point collection, from plan and
            // profile, or from a range of plan and profile. The profile binders that follow work
            // in the other direction and build profiles from DTMs, best fit, projection or point
            // collections.
            schema.AddClass (ECLinEnt3dByLinearPointCollectionEntityRuleBinder.Class);
            schema.AddClass (ECLinEnt3dByPlanProfileRuleBinder.Class);
            schema.AddClass (ECLinEnt3dByPlanProfileRangeRuleBinder.Class);
            schema.AddClass (ECProfileByDTMOffsetRuleBinder.Class);
            schema.AddClass (ECBestFitProfileRuleBinder.Class);
            schema.AddClass (ECProfileByProjectingLinEnt3dSlopeRuleBinder.Class);
            schema.AddClass (ECProfileByProjectingLinEnt3dSimpleSlopeRuleBinder.Class);
            schema.AddClass (ECProfileByProjectingLinEnt3dComplexSlopeRuleBinder.Class);
            schema.AddClass (ECProfileByProjectingLinEnt3dRuleBinder.Class);
            schema.AddClass (ECLinEnt3dBySlopeDTMRuleBinder.Class);
            schema.AddClass (ECProfileByLinearPointCollectionEntityRuleBinder.Class);
            schema.AddClass (ECProjectExtendedProfileRuleBinder.Class);
            schema.AddClass (ECProfileByPnt3dSlopeRuleBinder.Class);
            schema.AddClass (ECProfileByLinearEntity3dRuleBinder.Class);
            schema.AddClass (ECPnt2dToLinElemPositionRuleBinder.Class);
            schema.AddClass (ECPnt2dToLinElemIntersectRuleBinder.Class);
            // Circle binders are listed in one run, one per way of fixing a circle. Examples are
            // two through points plus a radius, length or sweep, three through points, a centre
            // with a radius, sweep or through point, or one or two elements.
            schema.AddClass (ECCircleRuleBinder.Class);
            schema.AddClass (ECCircleBy2ThroughPointsRuleBinder.Class);
            schema.AddClass (ECCircleBy2ThroughPointsRadiusRuleBinder.Class);
            schema.AddClass (ECCircleBy2ThroughPointsLengthRuleBinder.Class);
            schema.AddClass (ECCircleBy2ThroughPointsSweepRuleBinder.Class);
            schema.AddClass (ECCircleByStartPointSweepLengthThroughPointRuleBinder.Class);
            schema.AddClass (ECCircleBy3ThroughPointsRuleBinder.Class);
            schema.AddClass (ECCircleByCenterRadiusRuleBinder.Class);
            schema.AddClass (ECCircleByCenterSweepLengthRuleBinder.Class);
            schema.AddClass (ECCircleByCenterThroughPointRuleBinder.Class);
            schema.AddClass (ECCircleBy2ThroughPointsEndTangentDirectionRuleBinder.Class);
            schema.AddClass (ECCircleBy2ThroughPointsStartTangentDirectionRuleBinder.Class);
            schema.AddClass (ECCircleByThroughPointRadiusDirectionRuleBinder.Class);
            schema.AddClass (ECCircleByThroughPointSweepLengthDirectionRuleBinder.Class);
            schema.AddClass (ECCircleByThroughPointRadiusElementRuleBinder.Class);
            schema.AddClass (ECCircleBy2ThroughPointsElementRuleBinder.Class);
            schema.AddClass (ECCircleBy2ElementsRuleBinder.Class);
            schema.AddClass (ECCircleByRadius2ElementsRuleBinder.Class);
            schema.AddClass (ECCircleByThroughPoint2ElementsRuleBinder.Class);
            schema.AddClass (ECCircularArcRuleBinder.Class);
            // The line binders run from the base ECLineRuleBinder through origin and direction,
            // origin and through point, and segment, followed by binders that join elements with
            // transitions, fillets, arcs, lines, spirals and chamfers.
            schema.AddClass (ECLineRuleBinder.Class);
            schema.AddClass (ECLineByOriginDirectionRuleBinder.Class);
            schema.AddClass (ECLineByOriginThroughPointRuleBinder.Class);
            schema.AddClass (ECLineSegmentRuleBinder.Class);
            schema.AddClass (ECBackAndAheadElementsRuleBinder.Class);
            schema.AddClass (ECTransitionRuleBinder.Class);
            schema.AddClass (ECComplexTransitionRuleBinder.Class);
            schema.AddClass (ECFilletRuleBinder.Class);
            schema.AddClass (ECBulletArcRuleBinder.Class);
            schema.AddClass (ECArcBetweenElementsRuleBinder.Class);
            schema.AddClass (ECArcBetweenElementArcRuleBinder.Class);
            schema.AddClass (ECLineBetweenElementsRuleBinder.Class);
            schema.AddClass (ECBackElementRuleBinder.Class);
            schema.AddClass (ECArcByElementRuleBinder.Class);
            schema.AddClass (ECArcToElementRuleBinder.Class);
            schema.AddClass (ECArcFromElementRuleBinder.Class);
            schema.AddClass (ECReverseTransitionRuleBinder.Class);
            schema.AddClass (ECLineBetweenElementsRuleBinder.Class);
            schema.AddClass (ECSpiralFromElementRuleBinder.Class);
            schema.AddClass (ECLineToElementRuleBinder.Class);
            schema.AddClass (ECLineFromElementRuleBinder.Class);
            schema.AddClass (ECSpiralBetweenElementsRuleBinder.Class);
            schema.AddClass (ECChamferRuleBinder.Class);
            schema.AddClass (ECBestFitHorizontalRuleBinder.Class);
            // The profile point binders come after their base binder. Each fixes a point by a
            // station together with an elevation, delta elevation, slope or profile offset, or by
            // intersection, projection or plan position.
            schema.AddClass (ECBaseProfilePointEntityRuleBinder.Class);
            schema.AddClass (ECProfilePointbyStationElevationRuleBinder.Class);
            schema.AddClass (ECProfilePointbyStationDeltaElevationRuleBinder.Class);
            schema.AddClass (ECProfilePointbyStationSlopeRuleBinder.Class);
            schema.AddClass (ECProfilePointbyStationProfileOffsetRuleBinder.Class);
            schema.AddClass (ECProfilePointbyIntersectionRuleBinder.Class);
            schema.AddClass (ECProfilePointByPointProjectionRuleBinder.Class);
            schema.AddClass (ECProfilePointByPlanDefinitionPositionRuleBinder.Class);
            // The TwoConstraints binders differ only in what the point is held to: one or two
            // LinElems, one or two Pnt2ds, or one of each. Every combination has its own class and
            // its own line here.
            schema.AddClass (ECLineBy2LinElemConstraintRuleBinder.Class);
            schema.AddClass (ECPnt2dToOneLinElemTwoConstraintsRuleBinder.Class);
            schema.AddClass (ECPnt2dToOnePnt2dTwoConstraintsRuleBinder.Class);
            schema.AddClass (ECPnt2dToTwoLinElemTwoConstraintsRuleBinder.Class);
            schema.AddClass (ECPnt2dToTwoPnt2dTwoConstraintsRuleBinder.Class);
            schema.AddClass (ECPnt2dToOneLinElemOnePnt2dTwoConstraintsRuleBinder.Class);
            schema.AddClass (ECPnt2dToLinElemFromPnt2dAndAngleRuleBinder.Class);
            // The associator binders are named X To Y for each pair of entity kinds. A new pairing
            // would need its own line to be added by this method.
            schema.AddClass (ECPnt2dToLinElemAssociatorRuleBinder.Class);
            schema.AddClass (ECPnt2dToPnt2dAssociatorRuleBinder.Class);
            schema.AddClass (ECPnt3dToPnt3dAssociatorRuleBinder.Class);
            schema.AddClass (ECLinEntityToLinEntityAssociatorRuleBinder.Class);
            schema.AddClass (ECProfileEntityToProfileEntityAssociatorRuleBinder.Class);
            schema.AddClass (ECPnt3dToDTMEntityAssociatorRuleBinder.Class);
            schema.AddClass (ECDTMEntityToDTMEntityAssociatorRuleBinder.Class);
            schema.AddClass (ECProfileEntityToDTMEntityAssociatorRuleBinder.Class);
            // The monitor base binder is added first, followed by the distance and slope monitors.
            schema.AddClass (ECMonitorRuleBaseBinder.Class);
            schema.AddClass (ECDistanceMonitorRuleBinder.Class);
            schema.AddClass (ECSlopeMonitorRuleBinder.Class);
            // These add the ruled surface entity binder and one rule that builds a ruled surface
            // by projecting a LinEnt3d with a slope.
            schema.AddClass (ECRuledSurfaceEntityBinder.Class);
            schema.AddClass (ECRuledSurfaceByProjectingLinEnt3dSlopeRuleBinder.Class);
            // The DTM mesh, pond and slope-trace binders are added here, each component binder
            // next to the rule it belongs to, followed by the user tag binder.
            schema.AddClass (ECDTMMeshComponentBinder.Class);
            schema.AddClass (ECDTMMeshByDTMEntityTemplateRuleBinder.Class);
            schema.AddClass (ECDTMPondRuleBinder.Class);
            schema.AddClass (ECDTMSlopeTraceRuleBinder.Class);
            schema.AddClass (ECDTMSlopeTraceComponentBinder.Class);
            schema.AddClass (ECDTMUserTagBinder.Class);
            // The source binders for DTM entities run from here. The list then continues past the
            // commented-out entry with the pond analysis component and two more source binders.
            schema.AddClass (ECDTMEntitySourceBinder.Class);
            schema.AddClass (ECDTMEntityGraphicFilterSourceBinder.Class);
            schema.AddClass (ECDTMEntitySurveySourceBinder.Class);
            schema.AddClass (ECDTMEntityInterpolationSourceBinder.Class);
            schema.AddClass (ECDTMEntityImportSourceBinder.Class);
            // The coordinate system and import filter binders are added in this block as well, in
            // the same call form as the surrounding rule binders.
            schema.AddClass (ECDTMGeographicCoordinateSystemBinder.Class);
            schema.AddClass (ECDTMImportFilterBinder.Class);
            // RaldaNix is a hidden name that no file declares: the class it registers is unknown, so it is not added.
            // schema.AddClass (RaldaNix.Class);
            schema.AddClass (ECDTMPondAnalysisComponentBinder.Class);
            // Registration picks up again after the skipped entry. The calls here do not depend on
            // it.
            schema.AddClass (ECDTMEntityBySelectedElementsSourceBinder.Class);
            schema.AddClass (ECDTMEntityEditorSourceBinder.Class);
            // These are equal-spaced point binders, with one variant named for spacing along an
            // element, followed by the circle placement and flow model binders.
            schema.AddClass (ECEqualSpacePointRuleBinder.Class);
            schema.AddClass (ECEqualSpacePointAlongElementRuleBinder.Class);
            schema.AddClass (ECPlaceCircleRuleBinder.Class);
            schema.AddClass (ECFlowModelFromDTMAnalysisRuleBinder.Class);
            // Unlike its neighbours, this entry goes through the unqualified AddClass helper of
            // CivilSchemaBuilder, which is reachable here through inheritance and the using static
            // directive. The schema is passed as an argument instead of the method being called on
            // the schema.
            AddClass (schema, ECPnt2dRelativeRotationRuleBinder.Class);
            schema.AddClass (ECPolygonRuleBinder.Class);
            // A nested binder class is reached through its outer type's name and is registered
            // with its own call, just like a top-level one.
            schema.AddClass (ECPolygonRuleBinder.ECVertexDefinitionBinder.Class);
            // The PI definition binder nested in ECProfileByPIRuleBinder is added before its outer
            // binder, which only comes at the end of the list. This method therefore does not keep
            // outer types ahead of the types nested in them.
            schema.AddClass (ECProfileByPIRuleBinder.ECPIDefinitionBinder.Class);
            schema.AddClass (ECSuperBaseProfileEntityRuleBinder.Class);
            schema.AddClass (ECProfileEntityRuleWithContextBinder.Class);
            // Last entry. Because the method is a flat list, any new binder type has to be given
            // its own line here for this method to add it to the schema.
            schema.AddClass (ECProfileByPIRuleBinder.Class);
            }
#pragma warning restore IDE1006
        }

    }
