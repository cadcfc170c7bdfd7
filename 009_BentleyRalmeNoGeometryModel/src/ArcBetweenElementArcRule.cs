using Bentley.GeometryNET;
using Bentley.RalmeNo.Geometry;
using Bentley.RalmeNo.Model;
using Bentley.ECSystem.Logging;
using Bentley.RalmeNo.GeometryModel.Resources;
using System.Collections.Generic;
using Bentley.RalmeNo.Formatting;
using Bentley.RalmeNo.LinearGeometry.ComplexConstructions;
using Bentley.RalmeNo.LinearGeometry;
using TransitionSector = Bentley.RalmeNo.LinearGeometry.ComplexConstructions.TransitionSector;
using Bentley.RalmeNo.Objects;
using BLogging = Bentley.Logging;
using Bentley.RalmeNo.Geometry.Algorithms;

namespace Bentley.RalmeNo.GeometryModel
{
    /// <summary>
    /// The circular arc between element arc rule object.
    /// Use the <see cref="ArcBetweenElementArcRule(CivilModel, RadiusEntry, LinearEntity2d, OffsetEntry, TaperDefinition, TransitionDefinition, LinearEntity2d, OffsetEntry, TransitionDefinition, OptionEntry{Bentley.RalmeNo.LinearGeometry.ComplexConstructions.TransitionSector}, PointEntry, PointEntry, OptionEntry{TransitionExtendOrTrimElementOption}, ILinearEntity2dFactory, IConstrainedPointEntity2dFactory)"/>
    /// constructor to create a new arc
    /// </summary>
    public class ArcBetweenElementArcRule : ComplexTransitionRule,
                                            IGeometryTagProvider
    {
        #region tag strings

        private const string TAG_BackTaper = "ArcBetweenBackTaper";
        private const string TAG_BackTransition = "ArcBetweenBackTransition";
        private const string TAG_Curve = "ArcBetweenCurve";
        private const string TAG_AheadTransitionBackSpiral = "ArcBetweenAheadTransition";
        private const string TAG_AheadTransitionTangent = "ArcBetweenAheadTransitionTangent";
        private const string TAG_AheadTransitionAheadSpiral = "ArcBetweenAheadTransitionBackSpiral";

        #endregion

        #region Fields

        private BLogging.ILogger m_logger;

        #endregion

        #region constructors

        /// <summary>
        /// Default constructor
        /// </summary>
        protected ArcBetweenElementArcRule()
        {
        }

        /// <summary>
        /// Create method to be used by non-reflection constructors.
        /// </summary>
        /// <returns></returns>
        internal static ArcBetweenElementArcRule Create()
        {
            return new ArcBetweenElementArcRule();
        }

        /// <summary>
        /// Constructor to create a new arc between two other elements
        /// </summary>
        /// <param name="civilModel">Target civil model</param>
        /// <param name="radius">radius constraint for the arc</param>
        /// <param name="aheadArcReference">ahead reference element</param>
        /// <param name="aheadOffset">how far to offset the ahead element from input</param>
        /// <param name="aheadTransitionDefinition">transition on the ahead side</param>
        /// <param name="backArcReference">back arc element</param>
        /// <param name="backOffset">how far to offset the back element from input</param>
        /// <param name="backTaperDefinition">back side taper definition</param>
        /// <param name="backTransitionDefinition">transition part on back side</param>
        /// <param name="transitionSector">whether to use direct or indirect transition geometry</param>
        /// <param name="backSnapPoint">Back side snap point</param>
        /// <param name="aheadSnapPoint">Ahead side snap point</param>
        /// <param name="truncateOption">Trim extend option</param>
        /// <param name="factory">interface to target linear element factory</param>
        /// <param name="constrainedPointEntity2dFactory">interface to target cosntrained point factory</param>
        public ArcBetweenElementArcRule(CivilModel civilModel, RadiusEntry radius,
            LinearEntity2d backArcReference, OffsetEntry backOffset, TaperDefinition backTaperDefinition,
            TransitionDefinition backTransitionDefinition, LinearEntity2d aheadArcReference,
            OffsetEntry aheadOffset, TransitionDefinition aheadTransitionDefinition,
            OptionEntry<TransitionSector> transitionSector, PointEntry backSnapPoint, PointEntry aheadSnapPoint,
            OptionEntry<TransitionExtendOrTrimElementOption> truncateOption, ILinearEntity2dFactory factory,
            IConstrainedPointEntity2dFactory constrainedPointEntity2dFactory)
            : base(civilModel, new OptionEntry<FilletMethod>(FilletMethod.Curve), radius,
                  backArcReference, backOffset,
                  backTaperDefinition, backTransitionDefinition, aheadArcReference,
                  aheadOffset, new TaperDefinition(), aheadTransitionDefinition,
                  transitionSector, truncateOption, constrainedPointEntity2dFactory)
        {
            // Snap points are optional and are set before the geometry is created, so they can
            // affect the first construction.
            if (backSnapPoint != null)
            {
                SetBackComponentSnapPoint(backSnapPoint);
            }
            if (aheadSnapPoint != null)
            {
                SetAheadComponentSnapPoint(aheadSnapPoint);
            }
            this.CreateGeometry(factory, false);
        }

        /// <summary>
        /// Constructor to create a new arc between two other elements
        /// </summary>
        /// <param name="civilModel">Target civil model</param>
        /// <param name="thruPoint">Point that the arc will contain (all radius constraint - if any
        ///    is ignored initially)</param>
        /// <param name="aheadArcReference">ahead reference element</param>
        /// <param name="aheadOffset">how far to offset the ahead element from input</param>
        /// <param name="aheadTransitionDefinition">transition on the ahead side</param>
        /// <param name="backArcReference">back arc element</param>
        /// <param name="backOffset">how far to offset the back element from input</param>
        /// <param name="backTaperDefinition">back side taper definition</param>
        /// <param name="backTransitionDefinition">transition part on back side</param>
        /// <param name="transitionSector">whether to use direct or indirect transition geometry</param>
        /// <param name="backSnapPoint">Back side snap point</param>
        /// <param name="aheadSnapPoint">Ahead side snap point</param>
        /// <param name="truncateOption">Trim extend option</param>
        /// <param name="factory">interface to target linear element factory</param>
        /// <param name="constrainedPointEntity2dFactory">interface to target cosntrained point factory</param>
        public ArcBetweenElementArcRule(CivilModel civilModel, PointEntry thruPoint,
            LinearEntity2d backArcReference, OffsetEntry backOffset, TaperDefinition backTaperDefinition,
            TransitionDefinition backTransitionDefinition, LinearEntity2d aheadArcReference,
            OffsetEntry aheadOffset, TransitionDefinition aheadTransitionDefinition,
            OptionEntry<TransitionSector> transitionSector, PointEntry backSnapPoint, PointEntry aheadSnapPoint,
            OptionEntry<TransitionExtendOrTrimElementOption> truncateOption, ILinearEntity2dFactory factory,
             IConstrainedPointEntity2dFactory constrainedPointEntity2dFactory)
            : base(civilModel, new OptionEntry<FilletMethod>(FilletMethod.Curve),  thruPoint,
                    backArcReference, backOffset,
                  backTaperDefinition, backTransitionDefinition, aheadArcReference,
                  aheadOffset, new TaperDefinition(), aheadTransitionDefinition,
                  transitionSector, truncateOption, constrainedPointEntity2dFactory)
        {

            if (backSnapPoint != null)
            {
                SetBackComponentSnapPoint(backSnapPoint);
            }
            if (aheadSnapPoint != null)
            {
                SetAheadComponentSnapPoint(aheadSnapPoint);
            }
            this.CreateGeometry(factory, false);

        }
        #endregion

        /// <summary>
        /// Whether to use the infinite radius milestone at the start or the end
        /// of the rule in producing alignment overview format strings.
        /// </summary>
        internal override bool IsInfiniteRadiusAtStart
        {
            get
            {
                // This rule uses the infinite radius milestone at its start.
                return true;
            }
        }

        private BLogging.ILogger Log
        {
            get
            {
                if (this.m_logger == null)
                {
                    this.m_logger = LoggerManager.CreateLogger(this.GetType().ToString());
                }

                return this.m_logger;
            }
        }

        #region ICurveConstructor
        /// <summary>
        /// Gets the geometry constructor 
        /// </summary>
        /// <returns></returns>
        public override Bentley.RalmeNo.LinearGeometry.ComplexConstructions.ICurveConstructor GetCurveGeometryConstructor()
        {
            return this.GetGeometryConstructor();
        }
        #endregion

        /// <summary>
        /// Construct the target geometry for this rule
        /// </summary>
        /// <returns></returns>
        protected override LinearElement ConstructTarget()
        {
            LinearElement returnedArc;
            IFilletConstructor GeometryConstructor = this.GetGeometryConstructor();

            // When no constructor can be built, both end constraint points are marked in error and
            // no arc is drawn.
            if (GeometryConstructor == null)
            {
                AheadElementConstrainedPoint.SetError();
                BackElementConstrainedPoint.SetError();
                return null;
            }

            // With a radius the fixed-radius solution is used; without one the arc must pass
            // through the through point, which must then be set.
            if (Radius != null)
            {
                returnedArc = GeometryConstructor.GetSolution((FilletType.Value == FilletMethod.Loop), TransitionSector.Value);
            }
            else
            {
                // The through point also serves as the near point, which gives where an error is
                // reported when no solution exists.
                GeometryConstructor.NearPoint = this.ThruPoint.PointElement.Coordinates;
                returnedArc = GeometryConstructor.GetThroughPointSolution((FilletType.Value == FilletMethod.Loop), this.ThruPoint.PointElement.Coordinates);
            }

            if (returnedArc != null)
            {
                // The constrained points follow the arc ends: start on the back element, end on
                // the ahead element.
                AheadElementConstrainedPoint.SetCoordinates(returnedArc.EndPoint.Coordinates);
                BackElementConstrainedPoint.SetCoordinates(returnedArc.StartPoint.Coordinates);
            }
            else
            {
                // A too small spiral tangent angle is logged at the middle of the previous target
                // when one exists, else at the near point.
                if (GeometryConstructor.GetEvaluationError() == ErrorStatus.SmallSpiralTangentAngle)
                {
                    DPoint3d logicalPt = GeometryConstructor.NearPoint;
                    if (TargetLinearEntity.BaseGeometry != null)
                    {
                        logicalPt = TargetLinearEntity.BaseGeometry.GetPointAtDistanceOffset(TargetLinearEntity.BaseGeometry.Length / 2.0, 0.0).Coordinates;
                    }
                    this.LogErrorMessage(BackAndAheadElementsRule.ErrorTag.RangeRatioBeyondLimit, logicalPt);

                }
                AheadElementConstrainedPoint.SetError();
                BackElementConstrainedPoint.SetError();
            }

 

            return returnedArc;
        }

        /// <summary>
        /// Get the fillet constructor for this object
        /// </summary>
        /// <returns></returns>
        public IFilletConstructor GetGeometryConstructor()
        {
            // Only a circular arc is accepted as the ahead element; anything else leaves the rule
            // without a constructor.
            CircularArc targetArc = AheadLinearElement as CircularArc;

            if (targetArc == null)
            {
                return null;
            }

            // The ahead arc is offset first; a null offset result means no constructor.
            CircularArc aheadElementOffset = targetArc.GetOffsetElement(this.AheadOffset.Value) as CircularArc;

            IFilletConstructor tlcl = null;
            BaseTransitionLink backXition = this.GetBackTransition();
            BaseTransitionLink aheadXition = this.GetAheadTransition();

            if (aheadElementOffset != null)
            {
                tlcl =
                    new TLCLTLFromAnyToCurveConstructor(this.BackElement.BaseGeometry, aheadElementOffset, true)
                    { BackTaper = this.GetBackTaper() };
            }
            else
            {
                return null;
            }

            tlcl.BackTransitionLink = backXition;
            tlcl.AheadTransitionLink = aheadXition;
            // Without a radius, the constructor is left to the through-point solution.
            if (Radius != null)
            {
                tlcl.Radius = this.Radius.Value;
            }
           

            return tlcl;
        }


        /// <summary>
        /// Return valid geometry tags for sub components
        /// </summary>
        /// <returns></returns>
        private List<GeometryTagBucket> GetValidGeometryTags()
        {
            // Buckets are numbered from 1 in the order back taper, back transition, curve, then
            // ahead parts, skipping absent parts, so a bucket number depends on which parts exist.
            List<GeometryTagBucket> returnedValue = new List<GeometryTagBucket>(5);

            int bucket = 0;
            if (GetBackTaperGeometry() != null)
            {
                returnedValue.Add(new GeometryTagBucket(++bucket, ArcBetweenElementArcRule.Tags.BackTaper));
            }
            if (GetBackTransitionGeometry() != null)
            {
                returnedValue.Add(new GeometryTagBucket(++bucket, ArcBetweenElementArcRule.Tags.BackTransition));
            }
            if (GetCurveGeometry() != null)
            {
                returnedValue.Add(new GeometryTagBucket(++bucket, ArcBetweenElementArcRule.Tags.Curve));
            }
            if (GetAheadTransitionBackElementGeometry() != null)
            {
                returnedValue.Add(new GeometryTagBucket(++bucket, ArcBetweenElementArcRule.Tags.AheadTransition));
            }
            if (GetAheadTransitionTangentGeometry() != null)
            {
                returnedValue.Add(new GeometryTagBucket(++bucket, ArcBetweenElementArcRule.Tags.AheadTransitionTangent));
            }
            if (GetAheadTransitionAheadElementGeometry() != null)
            {
                returnedValue.Add(new GeometryTagBucket(++bucket, ArcBetweenElementArcRule.Tags.AheadTransitionAheadSpiral));
            }

            return returnedValue;
        }


        /// <summary>
        /// Get valid geometry tags from a linear complex.  Used by snapping abd automatic activation.
        /// </summary>
        /// <returns></returns>
        List<GeometryTagBucket> IGeometryTagProvider.GetValidGeometryTags()
        {
            return (this.GetValidGeometryTags());
        }

        /// <summary>
        /// Get the geometry by tag
        /// </summary>
        /// <param name="tag"></param>
        /// <returns></returns>
        LinearElement IGeometryTagProvider.GetGeometryFromTag(GeometryTag tag)
        {
            return (GeometryTag.GetGeometryFromTag(tag, GetValidGeometryTags(), TargetLinearEntity.BaseGeometry as LinearComplex));
        }

        /// <summary>
        /// geometry tags that describe what gets updated.  Used by Snap and graphical update purpose
        /// </summary>
        public static class Tags
        {

            #region Static fields
            static private GeometryTag s_backTransition;
            static private GeometryTag s_backTaper;
            static private GeometryTag s_curve;
            static private GeometryTag s_aheadTransition;
            static private GeometryTag s_aheadTransitionTangent;
            static private GeometryTag s_aheadTransitionAheadSpiral;
            #endregion

            #region Static Properties

            /// <summary>
            /// Exposes the BackTransition tag
            /// </summary>
            static public GeometryTag BackTransition
            {
                get
                {
                    // Each tag is created on first access and cached in its static field.
                    return GeometryTag.InitializeTag(ref s_backTransition,
                        ArcBetweenElementArcRule.TAG_BackTransition,
                        CurveSetComponent.BackTaperToAheadSpiral);
                }
            }
            /// <summary>
            /// Exposes the BackTaper tag
            /// </summary>
            static public GeometryTag BackTaper
            {
                get
                {
                    return GeometryTag.InitializeTag(ref s_backTaper,
                        ArcBetweenElementArcRule.TAG_BackTaper,
                        CurveSetComponent.BackSpiral);
                }
            }
            /// <summary>
            /// Exposes the Curve tag
            /// </summary>
            static public GeometryTag Curve
            {
                get
                {
                    return GeometryTag.InitializeTag(ref s_curve,
                        ArcBetweenElementArcRule.TAG_Curve,
                        CurveSetComponent.CurveTest);
                }
            }
            /// <summary>
            /// Gets Ahead Transition
            /// </summary>
            static public GeometryTag AheadTransition
            {
                get
                {
                    return GeometryTag.InitializeTag(ref s_aheadTransition,
                        ArcBetweenElementArcRule.TAG_AheadTransitionBackSpiral,
                        CurveSetComponent.VertexCircularArcStart);
                }
            }
            /// <summary>
            /// Gets ahead transition tangent
            /// </summary>
            static public GeometryTag AheadTransitionTangent
            {
                get
                {
                    return GeometryTag.InitializeTag(ref s_aheadTransitionTangent,
                        ArcBetweenElementArcRule.TAG_AheadTransitionTangent,
                        CurveSetComponent.VertexCircularArcEnd);
                }
            }
            /// <summary>
            /// Gets ahead transition ahead spiral
            /// </summary>
            static public GeometryTag AheadTransitionAheadSpiral
            {
                get
                {
                    return GeometryTag.InitializeTag(ref s_aheadTransitionAheadSpiral,
                        ArcBetweenElementArcRule.TAG_AheadTransitionAheadSpiral,
                        CurveSetComponent.AheadSpiral);
                }
            }

            #endregion
        }
    }
}
