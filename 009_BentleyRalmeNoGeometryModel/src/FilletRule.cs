using Bentley.RalmeNo.Geometry;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.LinearGeometry.ComplexConstructions;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using Bentley.GeometryNET;
using System;
using System.Collections.Generic;
using Helper = Bentley.RalmeNo.Geometry.Helper;

namespace Bentley.RalmeNo.GeometryModel
    {
    /// <summary>
    /// Complex Fillet Rule class that builds complex fillet (simple curve or infinite curve)
    /// as part of alignment created by user-defined fillet-parameters </summary>
    public class FilletRule : ComplexTransitionRule, IGeometryTagProvider, IIntersectionSelectorPointRule
        {
        private bool m_intersectionSelectorPointForced = false;

        /// <summary>
        /// tag values
        /// </summary>
        public static class Tags
            {
            private static GeometryTag s_backTaper = null;

            public static GeometryTag BackTaper
                {
                get { return GeometryTag.InitializeTag(ref s_backTaper, TAG_BackTaper, CurveSetComponent.BackTaper); }
                }

            private static GeometryTag s_backTransition = null;

            public static GeometryTag BackTransition
                {
                get { return GeometryTag.InitializeTag(ref s_backTransition, TAG_BackTransition, CurveSetComponent.BackTransition); }
                }

            private static GeometryTag s_backTransitionAheadSpiral = null;

            public static GeometryTag BackTransitionAheadSpiral
                {
                get { return GeometryTag.InitializeTag(ref s_backTransitionAheadSpiral, TAG_BackTransitionAheadSpiral, CurveSetComponent.BackTransitionAheadSpiral); }
                }

            private static GeometryTag s_backTransitionTangentLine = null;

            public static GeometryTag BackTransitionTangentLine
                {
                get { return GeometryTag.InitializeTag(ref s_backTransitionTangentLine, TAG_BackTransitionTangentLine, CurveSetComponent.BackTransitionTangentLine); }
                }

            private static GeometryTag s_curve = null;

            public static GeometryTag Curve
                {
                get { return GeometryTag.InitializeTag(ref s_curve, TAG_Curve, CurveSetComponent.Curve); }
                }

            private static GeometryTag s_aheadTransition = null;

            public static GeometryTag AheadTransition
                {
                get { return GeometryTag.InitializeTag(ref s_aheadTransition, TAG_AheadTransition, CurveSetComponent.AheadTransition); }
                }

            private static GeometryTag s_aheadTransitionBackSpiral = null;

            public static GeometryTag AheadTransitionBackSpiral
                {
                get { return GeometryTag.InitializeTag(ref s_aheadTransitionBackSpiral, TAG_AheadTransitionBackSpiral, CurveSetComponent.AheadTransitionBackSpiral); }
                }

            private static GeometryTag s_aheadTransitionTangentLine = null;

            public static GeometryTag AheadTransitionTangentLine
                {
                get { return GeometryTag.InitializeTag(ref s_aheadTransitionTangentLine, TAG_AheadTransitionTangentLine, CurveSetComponent.AheadTransitionTangentLine); }
                }

            private static GeometryTag s_aheadTaper = null;

            public static GeometryTag AheadTaper
                {
                get { return GeometryTag.InitializeTag(ref s_aheadTaper, TAG_AheadTaper, CurveSetComponent.AheadTaper); }
                }
            }

        /// <summary>
        /// Logger class
        /// </summary>
        internal class Logger
            {
            public static Bentley.Logging.ILogger Log
                {
                get { return FilletRule.Logger.s_logger; }
                }
            static Bentley.Logging.ILogger s_logger = Bentley.ECSystem.Logging.LoggerManager.CreateLogger("Bentley.RalmeNo.GeometryModel.FilletRule");
            }

        /// <summary>
        /// XML TAG for target Back Taper
        /// </summary>
        private const string TAG_BackTaper = "FilletBackTaper";

        /// <summary>
        /// XML TAG for target Back Transition
        /// </summary>
        private const string TAG_BackTransition = "FilletBackTransition";

        /// <summary>
        /// XML TAG for target Back Transition Spiral
        /// </summary>
        private const string TAG_BackTransitionAheadSpiral = "FilletBackTransitionAheadSpiral";

        /// <summary>
        /// XML TAG for target Back Transition Tangent Line
        /// </summary>
        private const string TAG_BackTransitionTangentLine = "FilletBackTransitionAheadSpiralTangent";

        /// <summary>
        /// XML TAG for target Curve
        /// </summary>
        private const string TAG_Curve = "FilletCurve";

        /// <summary>
        /// XML TAG for target Ahead Transition
        /// </summary>
        private const string TAG_AheadTransition = "FilletAheadTransition";

        /// <summary>
        /// XML TAG for target Ahead Transition Back Spiral
        /// </summary>
        private const string TAG_AheadTransitionBackSpiral = "FilletAheadTransitionBackSpiral";

        /// <summary>
        /// XML TAG for target Ahead Transition Tangent Line
        /// </summary>
        private const string TAG_AheadTransitionTangentLine = "FilletAheadTransitionAheadSpiralTangent";

        /// <summary>
        /// XML TAG for target Ahead Taper
        /// </summary>
        private const string TAG_AheadTaper = "FilletAheadTaper";

        /// <summary>
        /// Constructor.
        /// </summary>
        protected FilletRule()
            {
            BackExtendType = ExtendType.PreserveGeometry;
            AheadExtendType = ExtendType.PreserveGeometry;
            }

        /// <summary>
        /// Creates a new Fillet Rule.
        /// </summary>
        internal static FilletRule Create()
            {
            return new FilletRule();
            }

        /// <summary>
        /// Fillet Rule constructor by  backElementReference and aheadElementReference (Use CAD geometry for creating new instance)
        /// </summary>
        /// <param name="civilModel">Civil Model object used by fillet in geometry creation</param>
        /// <param name="type">Type of fillet creation (Simple/Loop/Standard/Advanced)</param>
        /// <param name="radius">Radius entry of the fillet</param>
        /// <param name="backElementReference">Base Geometry (backElement)</param>
        /// <param name="backOffset">Back Offset entry of the fillet</param>
        /// <param name="backTaperDefinition">Back Taper entry of the fillet</param>
        /// <param name="backTransitionDefinition">Back Transition entry of the fillet</param>
        /// <param name="backRadiusRatio">Back NaturalRatioEntry of backTransition</param>
        /// <param name="aheadElementReference">Base Target Geometry (aheadElement)</param>
        /// <param name="aheadOffset">Ahead Offset entry of the fillet</param>
        /// <param name="aheadTaperDefinition">Ahead Taper entry of the fillet</param>
        /// <param name="aheadTransitionDefinition">Ahead Transition entry of the fillet</param>
        /// <param name="aheadRadiusRatio">Ahead NaturalRatioEntry of aheadTransition</param>
        /// <param name="sector">Fillet Sector</param>
        /// <param name="truncateOption">Transition truncate option indicating how geometry will be trimmed or extended</param>
        /// <returns>Fillet Rule</returns>
        public FilletRule(CivilModel civilModel,
             OptionEntry<FilletMethod> type,
             RadiusEntry radius,
             LinearEntity2d backElementReference, OffsetEntry backOffset,
             TaperDefinition backTaperDefinition, TransitionDefinition backTransitionDefinition, NaturalRatioEntry backRadiusRatio,
             LinearEntity2d aheadElementReference, OffsetEntry aheadOffset,
             TaperDefinition aheadTaperDefinition, TransitionDefinition aheadTransitionDefinition, NaturalRatioEntry aheadRadiusRatio,
             OptionEntry<TransitionSector> sector, OptionEntry<TransitionExtendOrTrimElementOption> truncateOption,
             ILinearEntity2dFactory factory, IConstrainedPointEntity2dFactory constrainedPointEntity2dFactory)
            : base(civilModel, type, radius,
                 backElementReference, backOffset,
                 backTaperDefinition, backTransitionDefinition, backRadiusRatio,
                 aheadElementReference, aheadOffset,
                 aheadTaperDefinition, aheadTransitionDefinition, aheadRadiusRatio,
                 sector, truncateOption, constrainedPointEntity2dFactory)
            {
            BackExtendType = ExtendType.PreserveGeometry;
            AheadExtendType = ExtendType.PreserveGeometry;

            CreateGeometry(factory, false);
            }

        /// <summary>
        /// Fillet Rule constructor by  backElementReference and aheadElementReference (Use CAD geometry for creating new instance)
        /// </summary>
        /// <param name="civilModel">Civil Model object used by fillet in geometry creation</param>
        /// <param name="type">Type of fillet creation (Simple/Loop/Standard/Advanced)</param>
        /// <param name="radius">Radius entry of the fillet</param>
        /// <param name="backElementReference">Base Geometry (backElement)</param>
        /// <param name="backOffset">Back Offset entry of the fillet</param>
        /// <param name="backTaperDefinition">Back Taper entry of the fillet</param>
        /// <param name="backTransitionDefinition">Back Transition entry of the fillet</param>
        /// <param name="aheadElementReference">Base Target Geometry (aheadElement)</param>
        /// <param name="aheadOffset">Ahead Offset entry of the fillet</param>
        /// <param name="aheadTaperDefinition">Ahead Taper entry of the fillet</param>
        /// <param name="aheadTransitionDefinition">Ahead Transition entry of the fillet</param>
        /// <param name="aheadRadiusRatio">Ahead NaturalRatioEntry of aheadTransition</param>
        /// <param name="sector">Fillet Sector</param>
        /// <param name="truncateOption">Transition truncate option indicating how geometry will be trimmed or extended</param>
        /// <returns>Fillet Rule</returns>
        public FilletRule(CivilModel civilModel,
             OptionEntry<FilletMethod> type,
             RadiusEntry radius,
             LinearEntity2d backElementReference, OffsetEntry backOffset,
             TaperDefinition backTaperDefinition, TransitionDefinition backTransitionDefinition,
             LinearEntity2d aheadElementReference, OffsetEntry aheadOffset,
             TaperDefinition aheadTaperDefinition, TransitionDefinition aheadTransitionDefinition, NaturalRatioEntry aheadRadiusRatio,
             OptionEntry<TransitionSector> sector, OptionEntry<TransitionExtendOrTrimElementOption> truncateOption,
             ILinearEntity2dFactory factory, IConstrainedPointEntity2dFactory constrainedPointEntity2dFactory)
            : base(civilModel, type, radius,
                 backElementReference, backOffset,
                 backTaperDefinition, backTransitionDefinition, null,
                 aheadElementReference, aheadOffset,
                 aheadTaperDefinition, aheadTransitionDefinition, aheadRadiusRatio,
                 sector, truncateOption, constrainedPointEntity2dFactory)
            {
            BackExtendType = ExtendType.PreserveGeometry;
            AheadExtendType = ExtendType.PreserveGeometry;

            CreateGeometry(factory, false);
            }

        /// <summary>
        /// Fillet Rule constructor by base template geometry elements (Use only 1 geometry per ILinearEntity2d for 1 dimension from CAD)
        /// </summary>
        /// <param name="civilModel">Civil Model object used by fillet in geometry creation</param>
        /// <param name="type">Type of fillet creation (Simple/Loop/Standard/Advanced)</param>
        /// <param name="radius">Radius entry of the fillet</param>
        /// <param name="backElementReference">Base Geometry (backElement)</param>
        /// <param name="backOffset">Back Offset entry of the fillet</param>
        /// <param name="backTaperDefinition">Back Taper entry of the fillet</param>
        /// <param name="backTransitionDefinition">Back Transition entry of the fillet</param>
        /// <param name="aheadElementReference">Base Target Geometry (aheadElement)</param>
        /// <param name="aheadOffset">Ahead Offset entry of the fillet</param>
        /// <param name="aheadTaperDefinition">Ahead Taper entry of the fillet</param>
        /// <param name="aheadTransitionDefinition">Ahead Transition entry of the fillet</param>
        /// <param name="aheadRadiusRatio">Ahead NaturalRatioEntry of aheadTransition</param>
        /// <param name="sector">Fillet Sector</param>
        /// <param name="truncateOption">Transition truncate option indicating how geometry will be trimmed or extended</param>
        /// <param name="templateEl">Template Linear geometry 2D</param>
        /// <returns>Fillet Rule</returns>
        public FilletRule(CivilModel civilModel,
             OptionEntry<FilletMethod> type,
             RadiusEntry radius,
             LinearEntity2d backElementReference, OffsetEntry backOffset,
             TaperDefinition backTaperDefinition, TransitionDefinition backTransitionDefinition,
             LinearEntity2d aheadElementReference, OffsetEntry aheadOffset,
             TaperDefinition aheadTaperDefinition, TransitionDefinition aheadTransitionDefinition, NaturalRatioEntry aheadRadiusRatio,
             OptionEntry<TransitionSector> sector, OptionEntry<TransitionExtendOrTrimElementOption> truncateOption, LinearEntity2d templateEl,
              IConstrainedPointEntity2dFactory constrainedPointEntity2dFactory)
            : base(civilModel, type, radius,
                 backElementReference, backOffset,
                 backTaperDefinition, backTransitionDefinition, null,
                 aheadElementReference, aheadOffset,
                 aheadTaperDefinition, aheadTransitionDefinition, aheadRadiusRatio,
                 sector, truncateOption, constrainedPointEntity2dFactory)
            {
            BackExtendType = ExtendType.PreserveGeometry;
            AheadExtendType = ExtendType.PreserveGeometry;

            CreateGeometry(templateEl, false);
            }

        /// <summary>
        /// Fillet Rule constructor by SelectionPoint
        /// </summary>
        /// <param name="civilModel">Civil Model object used by fillet in geometry creation</param>
        /// <param name="type">Type of fillet creation (Simple/Loop/Standard/Advanced)</param>
        /// <param name="radius">Radius entry of the fillet</param>
        /// <param name="intersectionSelectionPoint">SelectionPoint (centerLine intersection selection DPoint3d)</param>
        /// <param name="backElementReference">Base Geometry (backElement)</param>
        /// <param name="backOffset">Back Offset entry of the fillet</param>
        /// <param name="backTaperDefinition">Back Taper entry of the fillet</param>
        /// <param name="backTransitionDefinition">Back Transition entry of the fillet</param>
        /// <param name="aheadElementReference">Base Target Geometry (aheadElement)</param>
        /// <param name="aheadOffset">Ahead Offset entry of the fillet</param>
        /// <param name="aheadTaperDefinition">Ahead Taper entry of the fillet</param>
        /// <param name="aheadTransitionDefinition">Ahead Transition entry of the fillet</param>
        /// <param name="sector">Fillet Sector</param>
        /// <param name="truncateOption">Transition truncate option indicating how geometry will be trimmed or extended</param>
        /// <returns>Fillet Rule</returns>
        public FilletRule(CivilModel civilModel,
             OptionEntry<FilletMethod> type,
             RadiusEntry radius,
             DPoint3d intersectionSelectionPoint,
             LinearEntity2d backElementReference, OffsetEntry backOffset,
             TaperDefinition backTaperDefinition, TransitionDefinition backTransitionDefinition,
             LinearEntity2d aheadElementReference, OffsetEntry aheadOffset,
             TaperDefinition aheadTaperDefinition, TransitionDefinition aheadTransitionDefinition,
             OptionEntry<TransitionSector> sector, OptionEntry<TransitionExtendOrTrimElementOption> truncateOption,
             ILinearEntity2dFactory factory, IConstrainedPointEntity2dFactory constrainedPointEntity2dFactory)
            : base(civilModel, type, radius,
                 backElementReference, backOffset,
                 backTaperDefinition, backTransitionDefinition,
                 aheadElementReference, aheadOffset,
                 aheadTaperDefinition, aheadTransitionDefinition,
                 sector, truncateOption, constrainedPointEntity2dFactory)
            {
            BackExtendType = ExtendType.PreserveGeometry;
            AheadExtendType = ExtendType.PreserveGeometry;

            SetIntersectionSelectorPoint(intersectionSelectionPoint);
            CreateGeometry(factory, false);
            }

        /// <summary>
        /// Fillet Rule constructor by point and template elements
        /// </summary>
        /// <param name="civilModel">Civil Model object used by fillet in geometry creation</param>
        /// <param name="type">Type of fillet creation (Simple/Loop/Standard/Advanced)</param>
        /// <param name="radius">Radius entry of the fillet</param>
        /// <param name="intersectionSelectionPoint">SelectionPoint (centerLine intersection selection DPoint3d)</param>
        /// <param name="backElementReference">Base Geometry (backElement)</param>
        /// <param name="backOffset">Back Offset entry of the fillet</param>
        /// <param name="backTaperDefinition">Back Taper entry of the fillet</param>
        /// <param name="backTransitionDefinition">Back Transition entry of the fillet</param>
        /// <param name="aheadElementReference">Base Target Geometry (aheadElement)</param>
        /// <param name="aheadOffset">Ahead Offset entry of the fillet</param>
        /// <param name="aheadTaperDefinition">Ahead Taper entry of the fillet</param>
        /// <param name="aheadTransitionDefinition">Ahead Transition entry of the fillet</param>
        /// <param name="sector">Fillet Sector</param>
        /// <param name="truncateOption">Transition truncate option indicating how geometry will be trimmed or extended</param>
        /// <param name="templateElement">Template Linear geometry 2D</param>
        /// <returns>Fillet Rule</returns>
        public FilletRule(CivilModel civilModel,
             OptionEntry<FilletMethod> type,
             RadiusEntry radius,
             DPoint3d intersectionSelectionPoint,
             LinearEntity2d backElementReference, OffsetEntry backOffset,
             TaperDefinition backTaperDefinition, TransitionDefinition backTransitionDefinition,
             LinearEntity2d aheadElementReference, OffsetEntry aheadOffset,
             TaperDefinition aheadTaperDefinition, TransitionDefinition aheadTransitionDefinition,
             OptionEntry<TransitionSector> sector, OptionEntry<TransitionExtendOrTrimElementOption> truncateOption, LinearEntity2d templateElement,
             IConstrainedPointEntity2dFactory constrainedPointEntity2dFactory)
            : base(civilModel, type, radius,
                 backElementReference, backOffset,
                 backTaperDefinition, backTransitionDefinition,
                 aheadElementReference, aheadOffset,
                 aheadTaperDefinition, aheadTransitionDefinition,
                 sector, truncateOption, constrainedPointEntity2dFactory)
            {
            BackExtendType = ExtendType.PreserveGeometry;
            AheadExtendType = ExtendType.PreserveGeometry;

            SetIntersectionSelectorPoint(intersectionSelectionPoint);
            CreateGeometry(templateElement, false);
            }

        /// <summary>
        /// Fillet Rule constructor by  backElementReference and aheadElementReference (Use CAD geometry for creating new instance)
        /// </summary>
        /// <param name="civilModel">Civil Model object used by fillet in geometry creation</param>
        /// <param name="type">Type of fillet creation (Simple/Loop/Standard/Advanced)</param>
        /// <param name="radius">Radius entry of the fillet</param>
        /// <param name="backElementReference">Base Geometry (backElement)</param>
        /// <param name="backOffset">Back Offset entry of the fillet</param>
        /// <param name="backTaperDefinition">Back Taper entry of the fillet</param>
        /// <param name="backTransitionDefinition">Back Transition entry of the fillet</param>
        /// <param name="backRadiusRatio">Back NaturalRatioEntry of backTransition</param>
        /// <param name="aheadElementReference">Base Target Geometry (aheadElement)</param>
        /// <param name="aheadOffset">Ahead Offset entry of the fillet</param>
        /// <param name="aheadTaperDefinition">Ahead Taper entry of the fillet</param>
        /// <param name="aheadTransitionDefinition">Ahead Transition entry of the fillet</param>
        /// <param name="sector">Fillet Sector</param>
        /// <param name="truncateOption">Transition truncate option indicating how geometry will be trimmed or extended</param>
        /// <returns>Fillet Rule</returns>
        public FilletRule(CivilModel civilModel,
             OptionEntry<FilletMethod> type,
             RadiusEntry radius,
             LinearEntity2d backElementReference, OffsetEntry backOffset,
             TaperDefinition backTaperDefinition, TransitionDefinition backTransitionDefinition, NaturalRatioEntry backRadiusRatio,
             LinearEntity2d aheadElementReference, OffsetEntry aheadOffset,
             TaperDefinition aheadTaperDefinition, TransitionDefinition aheadTransitionDefinition,
             OptionEntry<TransitionSector> sector, OptionEntry<TransitionExtendOrTrimElementOption> truncateOption,
             ILinearEntity2dFactory factory, IConstrainedPointEntity2dFactory constrainedPointEntity2dFactory)
            : base(civilModel, type, radius,
                 backElementReference, backOffset,
                 backTaperDefinition, backTransitionDefinition, backRadiusRatio,
                 aheadElementReference, aheadOffset,
                 aheadTaperDefinition, aheadTransitionDefinition, null,
                 sector, truncateOption, constrainedPointEntity2dFactory)
            {
            BackExtendType = ExtendType.PreserveGeometry;
            AheadExtendType = ExtendType.PreserveGeometry;

            CreateGeometry(factory, false);
            }

        /// <summary>
        /// Fillet Rule constructor by  backElementReference and aheadElementReference (Use CAD geometry for creating new instance)
        /// </summary>
        /// <param name="civilModel">Civil Model object used by fillet in geometry creation</param>
        /// <param name="type">Type of fillet creation (Simple/Loop/Standard/Advanced)</param>
        /// <param name="radius">Radius entry of the fillet</param>
        /// <param name="backElementReference">Base Geometry (backElement)</param>
        /// <param name="backOffset">Back Offset entry of the fillet</param>
        /// <param name="backTaperDefinition">Back Taper entry of the fillet</param>
        /// <param name="backTransitionDefinition">Back Transition entry of the fillet</param>
        /// <param name="aheadElementReference">Base Target Geometry (aheadElement)</param>
        /// <param name="aheadOffset">Ahead Offset entry of the fillet</param>
        /// <param name="aheadTaperDefinition">Ahead Taper entry of the fillet</param>
        /// <param name="aheadTransitionDefinition">Ahead Transition entry of the fillet</param>
        /// <param name="sector">Fillet Sector</param>
        /// <param name="truncateOption">Transition truncate option indicating how geometry will be trimmed or extended</param>
        /// <returns>Fillet Rule</returns>
        public FilletRule(CivilModel civilModel,
             OptionEntry<FilletMethod> type,
             RadiusEntry radius,
             LinearEntity2d backElementReference, OffsetEntry backOffset,
             TaperDefinition backTaperDefinition, TransitionDefinition backTransitionDefinition,
             LinearEntity2d aheadElementReference, OffsetEntry aheadOffset,
             TaperDefinition aheadTaperDefinition, TransitionDefinition aheadTransitionDefinition,
             OptionEntry<TransitionSector> sector, OptionEntry<TransitionExtendOrTrimElementOption> truncateOption,
             ILinearEntity2dFactory factory, IConstrainedPointEntity2dFactory constrainedPointEntity2dFactory)
            : base(civilModel, type, radius,
                 backElementReference, backOffset,
                 backTaperDefinition, backTransitionDefinition,
                 aheadElementReference, aheadOffset,
                 aheadTaperDefinition, aheadTransitionDefinition,
                 sector, truncateOption, constrainedPointEntity2dFactory)
            {
            BackExtendType = ExtendType.PreserveGeometry;
            AheadExtendType = ExtendType.PreserveGeometry;

            CreateGeometry(factory, false);
            }

        /// <summary>
        /// Constructor Fillet Rule constructor by point(to pass through) 
        /// </summary>
        /// <param name="civilModel">Civil Model object used by fillet in geometry creation</param>
        /// <param name="type">Type of fillet creation (Simple/Loop/Standard/Advanced)</param>
        /// <param name="thruPoint">Fillet through point entity</param>
        /// <param name="backElementReference">Base Geometry (backElement)</param>
        /// <param name="backOffset">Back Offset entry of the fillet</param>
        /// <param name="backTaperDefinition">Back Taper entry of the fillet</param>
        /// <param name="backTransitionDefinition">Back Transition entry of the fillet</param>
        /// <param name="backRadiusRatio">Back NaturalRatioEntry of backTransition</param>
        /// <param name="aheadElementReference">Base Target Geometry (aheadElement)</param>
        /// <param name="aheadOffset">Ahead Offset entry of the fillet</param>
        /// <param name="aheadTaperDefinition">Ahead Taper entry of the fillet</param>
        /// <param name="aheadTransitionDefinition">Ahead Transition entry of the fillet</param>
        /// <param name="aheadRadiusRatio">Ahead NaturalRatioEntry of aheadTransition</param>
        /// <param name="sector">Fillet Sector</param>
        /// <param name="truncateOption">Transition truncate option indicating how geometry will be trimmed or extended</param>
        /// <returns>Fillet Rule</returns>
        public FilletRule(CivilModel civilModel,
             OptionEntry<FilletMethod> type,
             PointEntry thruPoint,
             LinearEntity2d backElementReference, OffsetEntry backOffset,
             TaperDefinition backTaperDefinition, TransitionDefinition backTransitionDefinition, NaturalRatioEntry backRadiusRatio,
             LinearEntity2d aheadElementReference, OffsetEntry aheadOffset,
             TaperDefinition aheadTaperDefinition, TransitionDefinition aheadTransitionDefinition, NaturalRatioEntry aheadRadiusRatio,
             OptionEntry<TransitionSector> sector, OptionEntry<TransitionExtendOrTrimElementOption> truncateOption,
             ILinearEntity2dFactory factory, IConstrainedPointEntity2dFactory constrainedPointEntity2dFactory)
            : base(civilModel, type, thruPoint,
                 backElementReference, backOffset,
                 backTaperDefinition, backTransitionDefinition, backRadiusRatio,
                 aheadElementReference, aheadOffset,
                 aheadTaperDefinition, aheadTransitionDefinition, aheadRadiusRatio,
                 sector, truncateOption, constrainedPointEntity2dFactory)
            {
            BackExtendType = ExtendType.PreserveGeometry;
            AheadExtendType = ExtendType.PreserveGeometry;

            CreateGeometry(factory, false);
            }

        /// <summary>
        /// Constructor Fillet Rule constructor by point(to pass through) 
        /// </summary>
        /// <param name="civilModel">Civil Model object used by fillet in geometry creation</param>
        /// <param name="type">Type of fillet creation (Simple/Loop/Standard/Advanced)</param>
        /// <param name="thruPoint">Fillet through point entity</param>
        /// <param name="backElementReference">Base Geometry (backElement)</param>
        /// <param name="backOffset">Back Offset entry of the fillet</param>
        /// <param name="backTaperDefinition">Back Taper entry of the fillet</param>
        /// <param name="backTransitionDefinition">Back Transition entry of the fillet</param>
        /// <param name="aheadElementReference">Base Target Geometry (aheadElement)</param>
        /// <param name="aheadOffset">Ahead Offset entry of the fillet</param>
        /// <param name="aheadTaperDefinition">Ahead Taper entry of the fillet</param>
        /// <param name="aheadTransitionDefinition">Ahead Transition entry of the fillet</param>
        /// <param name="aheadRadiusRatio">Ahead NaturalRatioEntry of aheadTransition</param>
        /// <param name="sector">Fillet Sector</param>
        /// <param name="truncateOption">Transition truncate option indicating how geometry will be trimmed or extended</param>
        /// <returns>Fillet Rule</returns>
        public FilletRule(CivilModel civilModel,
             OptionEntry<FilletMethod> type,
             PointEntry thruPoint,
             LinearEntity2d backElementReference, OffsetEntry backOffset,
             TaperDefinition backTaperDefinition, TransitionDefinition backTransitionDefinition,
             LinearEntity2d aheadElementReference, OffsetEntry aheadOffset,
             TaperDefinition aheadTaperDefinition, TransitionDefinition aheadTransitionDefinition, NaturalRatioEntry aheadRadiusRatio,
             OptionEntry<TransitionSector> sector, OptionEntry<TransitionExtendOrTrimElementOption> truncateOption,
             ILinearEntity2dFactory factory, IConstrainedPointEntity2dFactory constrainedPointEntity2dFactory)
            : base(civilModel, type, thruPoint,
                 backElementReference, backOffset,
                 backTaperDefinition, backTransitionDefinition, null,
                 aheadElementReference, aheadOffset,
                 aheadTaperDefinition, aheadTransitionDefinition, aheadRadiusRatio,
                 sector, truncateOption, constrainedPointEntity2dFactory)
            {
            BackExtendType = ExtendType.PreserveGeometry;
            AheadExtendType = ExtendType.PreserveGeometry;

            CreateGeometry(factory, false);
            }

        /// <summary>
        /// Constructor Fillet Rule constructor by point(to pass through) 
        /// </summary>
        /// <param name="civilModel">Civil Model object used by fillet in geometry creation</param>
        /// <param name="type">Type of fillet creation (Simple/Loop/Standard/Advanced)</param>
        /// <param name="thruPoint">Fillet through point entity</param>
        /// <param name="backElementReference">Base Geometry (backElement)</param>
        /// <param name="backOffset">Back Offset entry of the fillet</param>
        /// <param name="backTaperDefinition">Back Taper entry of the fillet</param>
        /// <param name="backTransitionDefinition">Back Transition entry of the fillet</param>
        /// <param name="backRadiusRatio">Back NaturalRatioEntry of backTransition</param>
        /// <param name="aheadElementReference">Base Target Geometry (aheadElement)</param>
        /// <param name="aheadOffset">Ahead Offset entry of the fillet</param>
        /// <param name="aheadTaperDefinition">Ahead Taper entry of the fillet</param>
        /// <param name="aheadTransitionDefinition">Ahead Transition entry of the fillet</param>
        /// <param name="sector">Fillet Sector</param>
        /// <param name="truncateOption">Transition truncate option indicating how geometry will be trimmed or extended</param>
        /// <returns>Fillet Rule</returns>
        public FilletRule(CivilModel civilModel,
             OptionEntry<FilletMethod> type,
             PointEntry thruPoint,
             LinearEntity2d backElementReference, OffsetEntry backOffset,
             TaperDefinition backTaperDefinition, TransitionDefinition backTransitionDefinition, NaturalRatioEntry backRadiusRatio,
             LinearEntity2d aheadElementReference, OffsetEntry aheadOffset,
             TaperDefinition aheadTaperDefinition, TransitionDefinition aheadTransitionDefinition,
             OptionEntry<TransitionSector> sector, OptionEntry<TransitionExtendOrTrimElementOption> truncateOption,
             ILinearEntity2dFactory factory, IConstrainedPointEntity2dFactory constrainedPointEntity2dFactory)
            : base(civilModel, type, thruPoint,
                 backElementReference, backOffset,
                 backTaperDefinition, backTransitionDefinition, backRadiusRatio,
                 aheadElementReference, aheadOffset,
                 aheadTaperDefinition, aheadTransitionDefinition, null,
                 sector, truncateOption, constrainedPointEntity2dFactory)
            {
            BackExtendType = ExtendType.PreserveGeometry;
            AheadExtendType = ExtendType.PreserveGeometry;

            CreateGeometry(factory, false);
            }

        /// <summary>
        /// Constructor Fillet Rule constructor by point(to pass through) 
        /// </summary>
        /// <param name="civilModel">Civil Model object used by fillet in geometry creation</param>
        /// <param name="type">Type of fillet creation (Simple/Loop/Standard/Advanced)</param>
        /// <param name="thruPoint">Fillet through point entity</param>
        /// <param name="backElementReference">Base Geometry (backElement)</param>
        /// <param name="backOffset">Back Offset entry of the fillet</param>
        /// <param name="backTaperDefinition">Back Taper entry of the fillet</param>
        /// <param name="backTransitionDefinition">Back Transition entry of the fillet</param>
        /// <param name="aheadElementReference">Base Target Geometry (aheadElement)</param>
        /// <param name="aheadOffset">Ahead Offset entry of the fillet</param>
        /// <param name="aheadTaperDefinition">Ahead Taper entry of the fillet</param>
        /// <param name="aheadTransitionDefinition">Ahead Transition entry of the fillet</param>
        /// <param name="sector">Fillet Sector</param>
        /// <param name="truncateOption">Transition truncate option indicating how geometry will be trimmed or extended</param>
        /// <returns>Fillet Rule</returns>
        public FilletRule(CivilModel civilModel,
             OptionEntry<FilletMethod> type,
             PointEntry thruPoint,
             LinearEntity2d backElementReference, OffsetEntry backOffset,
             TaperDefinition backTaperDefinition, TransitionDefinition backTransitionDefinition,
             LinearEntity2d aheadElementReference, OffsetEntry aheadOffset,
             TaperDefinition aheadTaperDefinition, TransitionDefinition aheadTransitionDefinition,
             OptionEntry<TransitionSector> sector, OptionEntry<TransitionExtendOrTrimElementOption> truncateOption,
             ILinearEntity2dFactory factory, IConstrainedPointEntity2dFactory constrainedPointEntity2dFactory)
            : base(civilModel, type, thruPoint,
                 backElementReference, backOffset,
                 backTaperDefinition, backTransitionDefinition,
                 aheadElementReference, aheadOffset,
                 aheadTaperDefinition, aheadTransitionDefinition,
                 sector, truncateOption, constrainedPointEntity2dFactory)
            {
            BackExtendType = ExtendType.PreserveGeometry;
            AheadExtendType = ExtendType.PreserveGeometry;

            CreateGeometry(factory, false);
            }

        /// <summary>
        /// Fillet Rule constructor by point(to pass through) 
        /// </summary>
        /// <param name="civilModel">Civil Model object used by fillet in geometry creation</param>
        /// <param name="type">Type of fillet creation (Simple/Loop/Standard/Advanced)</param>
        /// <param name="thruPoint">Fillet through point entity</param>
        /// <param name="backElementReference">Base Geometry (backElement)</param>
        /// <param name="backOffset">Back Offset entry of the fillet</param>
        /// <param name="backTaperDefinition">Back Taper entry of the fillet</param>
        /// <param name="backTransitionDefinition">Back Transition entry of the fillet</param>
        /// <param name="aheadElementReference">Base Target Geometry (aheadElement)</param>
        /// <param name="aheadOffset">Ahead Offset entry of the fillet</param>
        /// <param name="aheadTaperDefinition">Ahead Taper entry of the fillet</param>
        /// <param name="aheadTransitionDefinition">Ahead Transition entry of the fillet</param>
        /// <param name="sector">Fillet Sector</param>
        /// <param name="truncateOption">Transition truncate option indicating how geometry will be trimmed or extended</param>
        /// <param name="templateElement">Template Linear geometry 2D</param>
        /// <returns>Fillet Rule</returns>
        public FilletRule(CivilModel civilModel,
             OptionEntry<FilletMethod> type,
             PointEntry thruPoint,
             LinearEntity2d backElementReference, OffsetEntry backOffset,
             TaperDefinition backTaperDefinition, TransitionDefinition backTransitionDefinition,
             LinearEntity2d aheadElementReference, OffsetEntry aheadOffset,
             TaperDefinition aheadTaperDefinition, TransitionDefinition aheadTransitionDefinition,
             OptionEntry<TransitionSector> sector, OptionEntry<TransitionExtendOrTrimElementOption> truncateOption, LinearEntity2d templateElement,
             IConstrainedPointEntity2dFactory constrainedPointEntity2dFactory)
            : base(civilModel, type, thruPoint,
                 backElementReference, backOffset,
                 backTaperDefinition, backTransitionDefinition,
                 aheadElementReference, aheadOffset,
                 aheadTaperDefinition, aheadTransitionDefinition,
                 sector, truncateOption, constrainedPointEntity2dFactory)
            {
            BackExtendType = ExtendType.PreserveGeometry;
            AheadExtendType = ExtendType.PreserveGeometry;

            CreateGeometry(templateElement, false);
            }

        /// <summary>
        /// Sets Near Point entry for Intersection Selector Point
        /// </summary>
        /// <param name="nearPoint">Intersection Selector Point entry</param>
        public void SetIntersectionSelectorPoint(DPoint3d nearPoint)
            {
            m_intersectionSelectorPoint = nearPoint;
            m_intersectionSelectorPointForced = true;
            }

        private DPoint3d m_intersectionSelectorPoint = Helper.UndefinedPoint;

        /// <summary>
        /// Gets Point Entity of Fillet by coordinate of intersection selection point
        /// </summary>
        internal DPoint3d IntersectionSelectorPoint
            {
            get { return m_intersectionSelectorPoint; }
            }

        /// <summary>
        /// Sets the intersection selector point X entity's DoubleValueProperty
        /// </summary>
        /// <param name="value">X Entity value</param>
        internal void SetIntersectionSelectorPointX(double value)
            {
            m_intersectionSelectorPoint.X = value;
            }

        /// <summary>
        /// Sets the intersection selector point Y entity's DoubleValueProperty
        /// </summary>
        /// <param name="value">Y Entity value</param>
        internal void SetIntersectionSelectorPointY(double value)
            {
            m_intersectionSelectorPoint.Y = value;
            }

        /// <summary>
        /// Gets the sector.
        /// </summary>
        public TransitionSector GetSector()
            {
            if (TransitionSector.Value == LinearGeometry.ComplexConstructions.TransitionSector.UseNearPoint)
                {
                IFilletConstructor fCons = GetGeometryConstructor();
                if (Radius != null)
                    {
                    if (StartSectorPoint != null && EndSectorPoint != null)
                        {
                        LinearElement line = new Bentley.RalmeNo.LinearGeometry.Line(StartSectorPoint.PointElement.Coordinates, EndSectorPoint.PointElement.Coordinates);
                        DPoint3d midPoint = line.GetPointAtDistanceOffset(line.Length / 2.0, 0).Coordinates;
                        return fCons.GetNearPointSector(FilletType.Value == FilletMethod.Loop, midPoint);
                        }
                    else
                        {
                        fCons.NearPoint = CalculateNewIntersectionSelectorPoint(m_intersectionSelectorPoint);
                        return fCons.GetNearPointSector(FilletType.Value == FilletMethod.Loop, fCons.NearPoint);
                        }
                    }
                }
            return TransitionSector.Value;
            }

        internal override bool IsInfiniteRadiusAtStart
            {
            get { return true; }
            }

        internal override bool IsInfiniteRadiusAtEnd
            {
            get { return true; }
            }

        private LinearElement CalculateThroughPointSolution(IFilletConstructor complexConstruct, DPoint3d thruPoint)
            {
            LinearPoint backLp = BackElement.BaseGeometry.ProjectPointOnPerpendicular(thruPoint);
            LinearPoint aheadLp = AheadElement.BaseGeometry.ProjectPointOnPerpendicular(thruPoint);
            if (Bentley.RalmeNo.LinearGeometry.ComparisonHelpers.DistancesNearEqual(backLp.Offset, 0))
                {
                LinearElement backGeometry = Bentley.RalmeNo.LinearGeometry.Line.Create4(backLp.Coordinates, backLp.TangentDirection);
                return GetGeometryConstructor(backGeometry, AheadElement.BaseIntervalExtendedGeometry).GetStartPointSolution(FilletType.Value == FilletMethod.Loop, TransitionSector.Value, thruPoint);
                }
            else if (Bentley.RalmeNo.LinearGeometry.ComparisonHelpers.DistancesNearEqual(aheadLp.Offset, 0))
                {
                LinearElement aheadGeometry = Bentley.RalmeNo.LinearGeometry.Line.Create4(aheadLp.Coordinates, aheadLp.TangentDirection);
                LinearElement ret = GetGeometryConstructor(aheadGeometry, BackElement.BaseIntervalExtendedGeometry).GetStartPointSolution(FilletType.Value == FilletMethod.Loop, GetReversedSector(), thruPoint);
                if (ret != null)
                    {
                    (ret as IReversible).Reverse();
                    }
                return ret;
                }
            else
                {
                if (TransitionSector.Value == LinearGeometry.ComplexConstructions.TransitionSector.UseNearPoint)
                    return complexConstruct.GetThroughPointSolution(FilletType.Value == FilletMethod.Loop, thruPoint);
                return complexConstruct.GetThroughPointSolution(FilletType.Value == FilletMethod.Loop, TransitionSector.Value, thruPoint);
                }
            }

        /// <summary>
        /// Gets Geometry Complex Fillet constuctor for Fillet
        /// </summary>
        public IFilletConstructor GetGeometryConstructor()
            {
            IFilletConstructor fCons = null;
            BaseTransitionLink backTrans = GetBackTransition();
            BaseTransitionLink aheadTrans = GetAheadTransition();
            if (AheadElement == null || BackElement == null)
                {
                return null;
                }
            fCons = new TLCLTFromAnyToAnyConstructor(BackElement.BaseIntervalExtendedGeometry, AheadElement.BaseIntervalExtendedGeometry, true) { AheadTaper = GetAheadTaper(), BackTaper = GetBackTaper() };
            fCons.BackTransitionLink = backTrans;
            fCons.AheadTransitionLink = aheadTrans;
            if (Radius != null)
                {
                fCons.Radius = Radius.Value;
                }
            return fCons;
            }

        /// <summary>
        /// Gets Geometry Complex Fillet constuctor by base geometries for Fillet
        /// </summary>
        public IFilletConstructor GetGeometryConstructor(LinearElement backGeometry, LinearElement aheadGeometry)
            {
            IFilletConstructor fCons = null;
            BaseTransitionLink backTrans = GetBackTransition();
            BaseTransitionLink aheadTrans = GetAheadTransition();
            fCons = new TLCLTFromAnyToAnyConstructor(backGeometry, aheadGeometry, true) { AheadTaper = GetAheadTaper(), BackTaper = GetBackTaper() };
            fCons.BackTransitionLink = backTrans;
            fCons.AheadTransitionLink = aheadTrans;
            if (Radius != null)
                {
                fCons.Radius = Radius.Value;
                }
            return fCons;
            }

        /// <summary>
        /// Constructs the target geometry.
        /// </summary>
        protected override LinearElement ConstructTarget()
            {
            LinearElement res = null;
            IFilletConstructor fCons = GetGeometryConstructor();
            if (fCons == null)
                {
                return res;
                }
            if (Radius != null)
                {
                if (StartSectorPoint != null && EndSectorPoint != null)
                    {
                    LinearElement line = new Bentley.RalmeNo.LinearGeometry.Line(StartSectorPoint.PointElement.Coordinates, EndSectorPoint.PointElement.Coordinates);
                    DPoint3d midPoint = line.GetPointAtDistanceOffset(line.Length / 2.0, 0).Coordinates;
                    TransitionSector.Value = fCons.GetNearPointSector(FilletType.Value == FilletMethod.Loop, midPoint);
                    res = fCons.GetSolution(FilletType.Value == FilletMethod.Loop, TransitionSector.Value);
                    }
                else
                    {
                    m_intersectionSelectorPoint = fCons.NearPoint = CalculateNewIntersectionSelectorPoint(m_intersectionSelectorPoint);
                    if (isSectorNeedReevaluation)
                        {
                        TransitionSector.Value = fCons.GetNearPointSector(FilletType.Value == FilletMethod.Loop, m_intersectionSelectorPoint);
                        isSectorNeedReevaluation = false;
                        }
                    res = fCons.GetSolution(FilletType.Value == FilletMethod.Loop, TransitionSector.Value);
                    m_intersectionSelectorPointForced = false;
                    }
                }
            else
                {
                fCons.NearPoint = ThruPoint.PointElement.Coordinates;
                fCons.Radius = 0;
                res = CalculateThroughPointSolution(fCons, ThruPoint.PointElement.Coordinates);
                }

            if (res != null)
                {
                AheadElementConstrainedPoint.SetCoordinates(res.EndPoint.Coordinates);
                BackElementConstrainedPoint.SetCoordinates(res.StartPoint.Coordinates);
                }
            else
                {
                if (fCons.GetEvaluationError() == ErrorStatus.RangeRatioBeyondLimit)
                    {
                    DPoint3d intCoordinate = fCons.NearPoint;
                    if (TargetLinearEntity != null && TargetLinearEntity.BaseGeometry != null)
                        {
                        intCoordinate = TargetLinearEntity.BaseGeometry.GetPointAtDistanceOffset(TargetLinearEntity.BaseGeometry.Length / 2.0, 0).Coordinates;
                        }
                    LogErrorMessage(BackAndAheadElementsRule.ErrorTag.RangeRatioBeyondLimit, intCoordinate);
                    }
                AheadElementConstrainedPoint.SetError();
                BackElementConstrainedPoint.SetError();
                }
            return res;
            }

        #region IGeometryTagProvider Implementation

        private List<GeometryTagBucket> GetValidGeometryTags()
            {
            List<GeometryTagBucket> ret = new List<GeometryTagBucket>(6);
            int bucket = 0;
            if (GetBackTaperGeometry() != null)
                {
                ret.Add(new GeometryTagBucket(++bucket, FilletRule.Tags.BackTaper));
                }
            LinearElement geom = GetBackTransitionGeometry();
            if (geom != null)
                {
                LinearComplex c = geom as LinearComplex;
                if (c == null)
                    {
                    if (geom is Line)
                        ret.Add(new GeometryTagBucket(++bucket, FilletRule.Tags.BackTransitionTangentLine));
                    else
                        ret.Add(new GeometryTagBucket(++bucket, FilletRule.Tags.BackTransition));
                    }
                else
                    {
                    LinearElement i = null;
                    foreach (LinearElement e in c.GetSubLinearElements())
                        {
                        if (e is Spiral)
                            {
                            if (i == null)
                                ret.Add(new GeometryTagBucket(++bucket, FilletRule.Tags.BackTransition));
                            else
                                ret.Add(new GeometryTagBucket(++bucket, FilletRule.Tags.BackTransitionAheadSpiral));
                            }
                        else
                            ret.Add(new GeometryTagBucket(++bucket, FilletRule.Tags.BackTransitionTangentLine));
                        i = e;
                        }
                    }
                }
            if (GetCurveGeometry() != null)
                {
                ret.Add(new GeometryTagBucket(++bucket, FilletRule.Tags.Curve));
                }
            geom = GetAheadTransitionGeometry();
            if (geom != null)
                {
                LinearComplex c = geom as LinearComplex;
                if (c == null)
                    {
                    if (geom is Line)
                        ret.Add(new GeometryTagBucket(++bucket, FilletRule.Tags.AheadTransitionTangentLine));
                    else
                        ret.Add(new GeometryTagBucket(++bucket, FilletRule.Tags.AheadTransition));
                    }
                else
                    {
                    LinearElement i = null;
                    foreach (LinearElement e in c.GetSubLinearElements())
                        {
                        if (e is Spiral)
                            {
                            if (i == null)
                                ret.Add(new GeometryTagBucket(++bucket, FilletRule.Tags.AheadTransitionBackSpiral));
                            else
                                ret.Add(new GeometryTagBucket(++bucket, FilletRule.Tags.AheadTransition));
                            }
                        else
                            ret.Add(new GeometryTagBucket(++bucket, FilletRule.Tags.AheadTransitionTangentLine));
                        i = e;
                        }
                    }
                }
            if (GetAheadTaperGeometry() != null)
                {
                ret.Add(new GeometryTagBucket(++bucket, FilletRule.Tags.AheadTaper));
                }
            return ret;
            }

        #endregion

        #region IIntersectionSelectorPointRule Implementation

        private DPoint3d CalculateNewIntersectionSelectorPoint(DPoint3d previousPoint)
            {
            if (TargetLinearEntity != null && !m_intersectionSelectorPointForced)
                {
                CircularArc arc = GetCurveGeometry();
                if (arc == null) return previousPoint;
                DPoint3d backPer = this.BackElementConstrainedPoint.Coordinates;
                DPoint3d aheadPer = this.AheadElementConstrainedPoint.Coordinates;
                DPoint3d startPoint = this.TargetLinearEntity.BaseGeometry.StartPoint.Coordinates;
                DPoint3d endPoint = this.TargetLinearEntity.BaseGeometry.EndPoint.Coordinates;

                Line centerLine = new Bentley.RalmeNo.LinearGeometry.Line(startPoint, endPoint);
                LinearPoint selectionPoint = centerLine.ProjectPointOnPerpendicular(arc.CenterPoint);

                LinearElement sampleLine = new Bentley.RalmeNo.LinearGeometry.Line(backPer, aheadPer);

                double lengthRatio = selectionPoint.DistanceAlong / centerLine.Length; //percentage of TangentIntersectionPoint the along tangentLine
                double offsetRatio = sampleLine.Length / centerLine.Length;
                LinearPoint newPoint = sampleLine.GetPointAtDistanceOffset(sampleLine.Length * lengthRatio, selectionPoint.Offset * offsetRatio);
                if (newPoint != null)
                    {
                    return newPoint.Coordinates;
                    }
                return previousPoint;
                }
            else
                {
                return previousPoint;
                }
            }

        #endregion

        /// <summary>
        /// Gets a long error message string.
        /// </summary>
        /// <returns>
        /// The long error message.
        /// </returns>
        public override string GetLongErrorMessage()
            {
            if (Radius != null && Radius.Value == 0)
                {
                return StringLocalizer.Instance.GetLocalizedString("FilletRule_LongErrorMessage");
                }
            return base.GetLongErrorMessage();
            }

        /// <summary>
        /// Gets available tags
        /// </summary>
        /// <returns>List of geometry tag buckets</returns>
        /// <remarks>
        /// This method is required by IGeometryTagProvider interface as an explicit interface member so that it remains
        /// hidden behind that interface type to support rules that may not utilize targets that support tags (i.e. general LinearComplex).
        /// </remarks>
        List<GeometryTagBucket> IGeometryTagProvider.GetValidGeometryTags()
            {
            return GetValidGeometryTags();
            }

        /// <summary>
        /// Gets the geometry for the specified tag.
        /// </summary>
        /// <param name="tag">
        /// The geometry tag.
        /// </param>
        /// <returns>
        /// The geometry that was tagged.
        /// </returns>
        /// <remarks>
        /// This method is required by IGeometryTagProvider interface as an explicit interface member so that it remains
        /// hidden behind that interface type to support rules that may not utilize targets that support tags (i.e. general LinearComplex).
        /// </remarks>
        LinearElement IGeometryTagProvider.GetGeometryFromTag(GeometryTag tag)
            {
            return GeometryTag.GetGeometryFromTag(tag, GetValidGeometryTags(), this.TargetLinearEntity.BaseGeometry as LinearComplex);
            }

        /// <summary>
        /// Gets the reversed sector.
        /// </summary>
        protected TransitionSector GetReversedSector()
            {
            return GetReversedSector(TransitionSector.Value);
            }

        /// <summary>
        /// Gets reversed sector (override for edit fillets)
        /// </summary>
        public TransitionSector GetReversedSector(TransitionSector inSector)
            {
            switch (inSector)
                {
                case LinearGeometry.ComplexConstructions.TransitionSector.BackSameAheadSame:
                    {
                    return LinearGeometry.ComplexConstructions.TransitionSector.BackReverseAheadReverse;
                    }
                case LinearGeometry.ComplexConstructions.TransitionSector.BackOtherAheadReverse:
                    {
                    return LinearGeometry.ComplexConstructions.TransitionSector.BackOtherAheadSame;
                    }
                case LinearGeometry.ComplexConstructions.TransitionSector.BackOtherAheadSame:
                    {
                    return LinearGeometry.ComplexConstructions.TransitionSector.BackOtherAheadReverse;
                    }
                case LinearGeometry.ComplexConstructions.TransitionSector.BackSameAheadOther:
                    {
                    return LinearGeometry.ComplexConstructions.TransitionSector.BackReverseAheadOther;
                    }
                case LinearGeometry.ComplexConstructions.TransitionSector.BackSameAheadReverse:
                    {
                    return LinearGeometry.ComplexConstructions.TransitionSector.BackReverseAheadSame;
                    }
                case LinearGeometry.ComplexConstructions.TransitionSector.BackReverseAheadOther:
                    {
                    return LinearGeometry.ComplexConstructions.TransitionSector.BackSameAheadOther;
                    }
                case LinearGeometry.ComplexConstructions.TransitionSector.BackReverseAheadSame:
                    {
                    return LinearGeometry.ComplexConstructions.TransitionSector.BackSameAheadReverse;
                    }
                case LinearGeometry.ComplexConstructions.TransitionSector.BackReverseAheadReverse:
                    {
                    return LinearGeometry.ComplexConstructions.TransitionSector.BackSameAheadSame;
                    }
                default:
                    return inSector;
                }
            }
        }
    }
