/*
 * Builds a transition between two circular-arc references, the back and the ahead element, each
 * taken at its own offset. Either a fixed radius or a through point sets the middle curve.
 * GetComplexConstructor picks an LCL constructor, or an LTLCLTL constructor when either side uses
 * a double spiral. ConstructTarget sets that constructor's reverse flags from the solution
 * selection and curve type, then solves it. It writes the result's start and end into the two
 * constrained points, or marks both in error. The named Tags, numbered by GetValidGeometryTags,
 * let callers pull each component of the resulting complex back out through IGeometryTagProvider.
 */
namespace Bentley.RalmeNo.GeometryModel
{
    using Bentley.RalmeNo.LinearGeometry;
    using Bentley.RalmeNo.LinearGeometry.ComplexConstructions;
    using Bentley.RalmeNo.Model;
    using Bentley.RalmeNo.Objects;
    using Bentley.ECSystem.Logging;
    using Bentley.GeometryNET;
    using Bentley.Logging;
    using System;
    using System.Collections.Generic;
    /// <summary>
    /// Rule that adds an arc-to-arc solution choice and curve type to the ComplexTransitionRule
    /// base, and exposes the solved components by tag. Each public constructor passes the shared
    /// inputs to the base, applies the optional snap points, stores the solution and curve type,
    /// and only then calls CreateGeometry.
    /// </summary>
    public class ArcBetweenElementsRule : ComplexTransitionRule, IGeometryTagProvider
    {
        /// <summary>
        /// Tags for the seven possible components of the solved complex. Each getter hands its
        /// cached static field by ref to GeometryTag.InitializeTag, together with a tag name
        /// constant and the CurveSetComponent it stands for.
        /// </summary>
        public static class Tags
        {
            /// <summary>
            /// Back transition component, matched in GetValidGeometryTags to
            /// GetBackTransitionBackElementGeometry.
            /// </summary>
            public static GeometryTag BackTransition
            {
                get { return GeometryTag.InitializeTag(ref s_backTransition, TAG_BackTransition, CurveSetComponent.BackTransition); }
            }
            /// <summary>
            /// Second spiral of the back transition, matched to
            /// GetBackTransitionAheadElementGeometry.
            /// </summary>
            public static GeometryTag BackTransitionAheadSpiral
            {
                get { return GeometryTag.InitializeTag(ref s_backTransitionAheadSpiral, TAG_BackTransitionAheadSpiral, CurveSetComponent.BackTransitionAheadSpiral); }
            }
            /// <summary>
            /// Intermediate tangent of the back transition, matched to
            /// GetBackTransitionTangentGeometry.
            /// </summary>
            public static GeometryTag BackTransitionTangent
            {
                get { return GeometryTag.InitializeTag(ref s_backTransitionTangent, TAG_BackTransitionTangent, CurveSetComponent.BackTransitionTangentLine); }
            }
            /// <summary>
            /// The middle curve of the solution, matched to GetCurveGeometry.
            /// </summary>
            public static GeometryTag Curve
            {
                get { return GeometryTag.InitializeTag(ref s_curve, TAG_Curve, CurveSetComponent.Curve); }
            }
            /// <summary>
            /// Ahead transition component, matched to GetAheadTransitionBackElementGeometry.
            /// </summary>
            public static GeometryTag AheadTransition
            {
                get { return GeometryTag.InitializeTag(ref s_aheadTransition, TAG_AheadTransition, CurveSetComponent.AheadTransition); }
            }
            /// <summary>
            /// Intermediate tangent of the ahead transition, matched to
            /// GetAheadTransitionTangentGeometry.
            /// </summary>
            public static GeometryTag AheadTransitionTangent
            {
                get { return GeometryTag.InitializeTag(ref s_aheadTransitionTangent, TAG_AheadTransitionTangent, CurveSetComponent.AheadTransitionTangentLine); }
            }
            /// <summary>
            /// Second spiral of the ahead transition, matched to
            /// GetAheadTransitionAheadElementGeometry.
            /// </summary>
            public static GeometryTag AheadTransitionAheadSpiral
            {
                get { return GeometryTag.InitializeTag(ref s_aheadTransitionAheadSpiral, TAG_AheadTransitionAheadSpiral, CurveSetComponent.AheadTransitionAheadSpiral); }
            }
            /// <summary>
            /// Cache fields for the Tags getters; each is passed by ref to InitializeTag and is
            /// shared by all rule instances.
            /// </summary>
            private static GeometryTag s_backTransition;
            private static GeometryTag s_backTransitionAheadSpiral;
            private static GeometryTag s_backTransitionTangent;
            private static GeometryTag s_curve;
            private static GeometryTag s_aheadTransition;
            private static GeometryTag s_aheadTransitionTangent;
            private static GeometryTag s_aheadTransitionAheadSpiral;
        }
        #region Constants
        /// <summary>
        /// Tag names passed to GeometryTag.InitializeTag by the matching Tags getter; each name
        /// should stay distinct from the others.
        /// </summary>
        private const string TAG_BackTransition = "ArcBetweenBackTransition";
        private const string TAG_BackTransitionAheadSpiral = "ArcBetweenBackTransitionAheadSpiral";
        private const string TAG_BackTransitionTangent = "ArcBetweenBackTransitionTangent";
        private const string TAG_Curve = "ArcBetweenCurve";
        private const string TAG_AheadTransition = "ArcBetweenAheadTransition";
        private const string TAG_AheadTransitionAheadSpiral = "ArcBetweenAheadTransitionBackSpiral";
        private const string TAG_AheadTransitionTangent = "ArcBetweenAheadTransitionTangent";
        #endregion Constants
        /// <summary>
        /// Default Constructor
        /// </summary>
        protected ArcBetweenElementsRule() { }
        /// <summary>
        /// Creates a new instance of ArcBetweenElementsRule with the default constructor.
        /// </summary>
        internal static ArcBetweenElementsRule Create()
        {
            // Returns an instance with no inputs and no geometry. Its solution selection and curve
            // type hold the field defaults RightRight and ReverseCurve until set.
            return new ArcBetweenElementsRule();
        }

        /// <summary>
        /// Instantiates a new Arc Between Elements Rule object.
        /// </summary>
        /// <param name="civilModel"></param>
        /// <param name="radius"></param>
        /// <param name="backArcReference"></param>
        /// <param name="backOffset"></param>
        /// <param name="backTransitionDefinition"></param>
        /// <param name="aheadArcReference"></param>
        /// <param name="aheadOffset"></param>
        /// <param name="aheadTransitionDefinition"></param>
        /// <param name="transitionSolution"></param>
        /// <param name="curveType"></param>
        /// <param name="backSnapPoint"></param>
        /// <param name="aheadSnapPoint"></param>
        /// <param name="truncateOption"></param>
        /// <param name="factory"></param>
        /// <param name="constrainedPointEntity2dFactory"></param>
        public ArcBetweenElementsRule(CivilModel civilModel, RadiusEntry radius, LinearEntity2d backArcReference, OffsetEntry backOffset, TransitionDefinition backTransitionDefinition, LinearEntity2d aheadArcReference, OffsetEntry aheadOffset, TransitionDefinition aheadTransitionDefinition, OptionEntry<ArcArcTransitionSolution> transitionSolution, OptionEntry<CurveType> curveType, PointEntry backSnapPoint, PointEntry aheadSnapPoint, OptionEntry<TransitionExtendOrTrimElementOption> truncateOption, ILinearEntity2dFactory factory, IConstrainedPointEntity2dFactory constrainedPointEntity2dFactory)
            : base(civilModel, radius, backArcReference, backOffset, backTransitionDefinition, aheadArcReference, aheadOffset, aheadTransitionDefinition, new OptionEntry<TransitionSector>(LinearGeometry.ComplexConstructions.TransitionSector.None), truncateOption, factory, constrainedPointEntity2dFactory)
        {
            // Snap points are optional; a null argument leaves that side's component snap point as
            // the base class set it.
            if (backSnapPoint != null)
                SetBackComponentSnapPoint(backSnapPoint);
            if (aheadSnapPoint != null)
                SetAheadComponentSnapPoint(aheadSnapPoint);

            // The solution and curve type are stored before CreateGeometry. ConstructTarget and
            // the reverse-curve properties read these fields, and would otherwise see the defaults
            // RightRight and ReverseCurve.
            m_solutionSelection = transitionSolution;
            m_curveType = curveType;

            // Builds the geometry only after every input above is in place.
            CreateGeometry(factory, false);
        }
        /// <summary>
        /// Instantiates a new Arc Between Elements Rule object.
        /// </summary>
        /// <param name="civilModel"></param>
        /// <param name="thruPoint"></param>
        /// <param name="backArcReference"></param>
        /// <param name="backOffset"></param>
        /// <param name="backTransitionDefinition"></param>
        /// <param name="aheadArcReference"></param>
        /// <param name="aheadOffset"></param>
        /// <param name="aheadTransitionDefinition"></param>
        /// <param name="transitionSolution"></param>
        /// <param name="curveType"></param>
        /// <param name="backSnapPoint"></param>
        /// <param name="aheadSnapPoint"></param>
        /// <param name="truncateOption"></param>
        /// <param name="factory"></param>
        /// <param name="constrainedPointEntity2dFactory"></param>
        public ArcBetweenElementsRule(CivilModel civilModel, PointEntry thruPoint, LinearEntity2d backArcReference, OffsetEntry backOffset, TransitionDefinition backTransitionDefinition, LinearEntity2d aheadArcReference, OffsetEntry aheadOffset, TransitionDefinition aheadTransitionDefinition, OptionEntry<ArcArcTransitionSolution> transitionSolution, OptionEntry<CurveType> curveType, PointEntry backSnapPoint, PointEntry aheadSnapPoint, OptionEntry<TransitionExtendOrTrimElementOption> truncateOption, ILinearEntity2dFactory factory, IConstrainedPointEntity2dFactory constrainedPointEntity2dFactory)
            : base(civilModel, thruPoint, backArcReference, backOffset, backTransitionDefinition, aheadArcReference, aheadOffset, aheadTransitionDefinition, new OptionEntry<TransitionSector>(LinearGeometry.ComplexConstructions.TransitionSector.None), truncateOption, factory, constrainedPointEntity2dFactory)
        {
            // Through-point variant. Same order of steps as the radius variant, with the sector
            // again forced to TransitionSector.None in the base call.
            if (backSnapPoint != null)
                SetBackComponentSnapPoint(backSnapPoint);
            if (aheadSnapPoint != null)
                SetAheadComponentSnapPoint(aheadSnapPoint);

            // Set before CreateGeometry for the same reason as in the radius constructor.
            m_solutionSelection = transitionSolution;
            m_curveType = curveType;

            CreateGeometry(factory, false);
        }

        /// <summary>
        /// Instantiates a new Arc Between Elements Rule object.
        /// </summary>
        /// <param name="civilModel"></param>
        /// <param name="radius"></param>
        /// <param name="backArcReference"></param>
        /// <param name="backOffset"></param>
        /// <param name="backTransitionDefinition"></param>
        /// <param name="aheadArcReference"></param>
        /// <param name="aheadOffset"></param>
        /// <param name="aheadTransitionDefinition"></param>
        /// <param name="transitionSolution"></param>
        /// <param name="curveType"></param>
        /// <param name="transitionSector"></param>
        /// <param name="backSnapPoint"></param>
        /// <param name="aheadSnapPoint"></param>
        /// <param name="truncateOption"></param>
        /// <param name="factory"></param>
        /// <param name="constrainedPointEntity2dFactory"></param>
        public ArcBetweenElementsRule(CivilModel civilModel, RadiusEntry radius, LinearEntity2d backArcReference, OffsetEntry backOffset, TransitionDefinition backTransitionDefinition, LinearEntity2d aheadArcReference, OffsetEntry aheadOffset, TransitionDefinition aheadTransitionDefinition, OptionEntry<ArcArcTransitionSolution> transitionSolution, OptionEntry<CurveType> curveType, OptionEntry<TransitionSector> transitionSector, PointEntry backSnapPoint, PointEntry aheadSnapPoint, OptionEntry<TransitionExtendOrTrimElementOption> truncateOption, ILinearEntity2dFactory factory, IConstrainedPointEntity2dFactory constrainedPointEntity2dFactory)
            : base(civilModel, radius, backArcReference, backOffset, backTransitionDefinition, aheadArcReference, aheadOffset, aheadTransitionDefinition, transitionSector, truncateOption, factory, constrainedPointEntity2dFactory)
        {
            // Variant that takes an explicit transition sector and passes it to the base instead
            // of TransitionSector.None.
            if (backSnapPoint != null)
                SetBackComponentSnapPoint(backSnapPoint);
            if (aheadSnapPoint != null)
                SetAheadComponentSnapPoint(aheadSnapPoint);

            // Must precede CreateGeometry so the first solve uses the caller's solution and curve
            // type.
            m_solutionSelection = transitionSolution;
            m_curveType = curveType;
            CreateGeometry(factory, false);
        }
        /// <summary>
        /// Instantiates a new Arc Between Elements Rule object.
        /// </summary>
        /// <param name="civilModel"></param>
        /// <param name="thruPoint"></param>
        /// <param name="backArcReference"></param>
        /// <param name="backOffset"></param>
        /// <param name="backTransitionDefinition"></param>
        /// <param name="aheadArcReference"></param>
        /// <param name="aheadOffset"></param>
        /// <param name="aheadTransitionDefinition"></param>
        /// <param name="transitionSolution"></param>
        /// <param name="curveType"></param>
        /// <param name="transitionSector"></param>
        /// <param name="backSnapPoint"></param>
        /// <param name="aheadSnapPoint"></param>
        /// <param name="truncateOption"></param>
        /// <param name="factory"></param>
        /// <param name="constrainedPointEntity2dFactory"></param>
        public ArcBetweenElementsRule(CivilModel civilModel, PointEntry thruPoint, LinearEntity2d backArcReference, OffsetEntry backOffset, TransitionDefinition backTransitionDefinition, LinearEntity2d aheadArcReference, OffsetEntry aheadOffset, TransitionDefinition aheadTransitionDefinition, OptionEntry<ArcArcTransitionSolution> transitionSolution, OptionEntry<CurveType> curveType, OptionEntry<TransitionSector> transitionSector, PointEntry backSnapPoint, PointEntry aheadSnapPoint, OptionEntry<TransitionExtendOrTrimElementOption> truncateOption, ILinearEntity2dFactory factory, IConstrainedPointEntity2dFactory constrainedPointEntity2dFactory)
            : base(civilModel, thruPoint, backArcReference, backOffset, backTransitionDefinition, aheadArcReference, aheadOffset, aheadTransitionDefinition, transitionSector, truncateOption, factory, constrainedPointEntity2dFactory)
        {
            // Through-point variant with an explicit transition sector; the snap point handling is
            // the same as in the other constructors.
            if (backSnapPoint != null)
                SetBackComponentSnapPoint(backSnapPoint);
            if (aheadSnapPoint != null)
                SetAheadComponentSnapPoint(aheadSnapPoint);

            // Stored before the geometry is built, as in the other constructors.
            m_solutionSelection = transitionSolution;
            m_curveType = curveType;
            CreateGeometry(factory, false);
        }
        /// <summary>
        /// Curve type used to solve the arc to arc transition.
        /// </summary>
        public OptionEntry<CurveType> CurveTypeAtEnd
        {
            // Reads the field that ConstructTarget and the reverse-curve properties use.
            get
            {
                return m_curveType;
            }
            set
            {
                // Only replaces the field; this setter does not rebuild any geometry.
                m_curveType = value;
            }
        }
        /// <summary>
        /// Solution selection defines the arrangement of the LTLCLTL/LCL for the arc to arc transition.
        /// </summary>
        public OptionEntry<ArcArcTransitionSolution> SolutionSelection
        {
            get
            {
                return m_solutionSelection;
            }
            set
            {
                // Like CurveTypeAtEnd, this setter changes only the stored selection and triggers
                // no recalculation.
                m_solutionSelection = value;
            }
        }
        /// <summary>
        /// Lazily creates the logger on first access and caches it in m_logger. It is named after
        /// the runtime type, so a subclass logs under its own name.
        /// </summary>
        private ILogger Log
        {
            get
            {
                if (m_logger == null)
                    m_logger = LoggerManager.CreateLogger(this.GetType().ToString());
                return m_logger;
            }
        }
        /// <summary>
        /// Define the type of system used to solve the curve to curve transition which establish the shape uised at the start and end solution.
        /// </summary>
        /// <param name="curveType"></param>
        public void SetCurveType(OptionEntry<CurveType> curveType)
        {
            // Same effect as the CurveTypeAtEnd setter: it replaces the field and does not rebuild
            // geometry.
            m_curveType = curveType;
        }
        /// <summary>
        /// Gets the geometry constructor for an arc to arc.
        /// </summary>
        public override ICurveConstructor GetCurveGeometryConstructor()
        {
            // Uses the rule's current back and ahead linear elements. It can return null when
            // either offset element is not a circular arc.
            return GetComplexConstructor(BackLinearElement, AheadLinearElement);
        }
        /// <summary>
        /// Gets the complex constructor for the arc to arc transition.
        /// </summary>
        /// <param name="backElement"></param>
        /// <param name="aheadElement"></param>
        public ICurveComplexConstructionConstructor GetComplexConstructor(LinearElement backElement, LinearElement aheadElement)
        {
            // A double spiral on either side selects the LTLCLTL constructor. For example, Back =
            // DoubleSpiral with Ahead = anything gives LTLCLTL, and any pair with no DoubleSpiral
            // gives LCL.
            if (BackTransitionType.Value == TransitionDefinitionType.DoubleSpiral || AheadTransitionType.Value == TransitionDefinitionType.DoubleSpiral)
                return GetLTLCLTL(backElement, aheadElement);
            else
                return GetLCL(backElement, aheadElement);
        }

        /// <summary>
        /// Builds the simpler construction from the two offset arcs and sets its transition links,
        /// optional radius and loop flag.
        /// </summary>
        private LCLFromCurveToCurveConstructor GetLCL(LinearElement backElement, LinearElement aheadElement)
        {
            // The back element is offset by BackOffset and must come out as a CircularArc.
            // Otherwise the method returns null, and ConstructTarget then marks both constrained
            // points in error.
            CircularArc backElementExtendedArc = backElement.GetOffsetElement(BackOffset.Value) as CircularArc;
            if (backElementExtendedArc == null)
                return null;

            // The ahead side has the same requirement: an offset result that is not a CircularArc
            // yields a null constructor.
            CircularArc aheadElementExtendedArc = aheadElement.GetOffsetElement(AheadOffset.Value) as CircularArc;
            if (aheadElementExtendedArc == null)
                return null;

            LCLFromCurveToCurveConstructor lclConstructor = new LCLFromCurveToCurveConstructor(backElementExtendedArc, aheadElementExtendedArc);
            // The links are cast with as, so a transition that is not a TransitionLink leaves that
            // side's link null on this constructor.
            lclConstructor.BackTransitionLink = GetBackTransition() as TransitionLink;
            lclConstructor.AheadTransitionLink = GetAheadTransition() as TransitionLink;

            // A null Radius means the through-point path in ConstructTarget supplies the geometry
            // instead, so no radius is set here.
            if (Radius != null)
                lclConstructor.Radius = Radius.Value;
            // The loop flag comes only from the fillet method here. In the LTLCLTL path, loop is
            // decided later in ConstructTarget.
            lclConstructor.LoopSolution = FilletType.Value == FilletMethod.Loop;

            return lclConstructor;
        }
        /// <summary>
        /// Builds the double-spiral construction. Unlike the LCL path, the transitions are assigned
        /// without a cast, and intermediate tangent lengths are carried over.
        /// </summary>
        private LTLCLTLFromCurveToCurveConstructor GetLTLCLTL(LinearElement backElement, LinearElement aheadElement)
        {
            // Offset element must be a CircularArc; otherwise the method returns null, as in
            // GetLCL.
            CircularArc backElementExtendedArc = backElement.GetOffsetElement(BackOffset.Value) as CircularArc;
            if (backElementExtendedArc == null)
                return null;

            CircularArc aheadElementExtendedArc = aheadElement.GetOffsetElement(AheadOffset.Value) as CircularArc;
            if (aheadElementExtendedArc == null)
                return null;

            LTLCLTLFromCurveToCurveConstructor ltlConstructor = new LTLCLTLFromCurveToCurveConstructor(backElementExtendedArc, aheadElementExtendedArc);
            ltlConstructor.BackTransitionLink = GetBackTransition();
            ltlConstructor.AheadTransitionLink = GetAheadTransition();

            // Intermediate tangent lengths are copied only when their entries exist, so a missing
            // entry leaves the constructor's own value in place.
            if (BackTransitionIntermediateElementLengthEntry != null)
            {
                ltlConstructor.BackIntermediateTangentLength = BackTransitionIntermediateElementLengthEntry.Value;
            }
            if (AheadTransitionIntermediateElementLengthEntry != null)
            {
                ltlConstructor.AheadIntermediateTangentLength = AheadTransitionIntermediateElementLengthEntry.Value;
            }

            // Radius is optional here as well; without it, ConstructTarget solves through the thru
            // point.
            if (Radius != null)
                ltlConstructor.Radius = Radius.Value;

            return ltlConstructor;
        }
        /// <summary>
        /// Check for any integrity issue to make sure all needed information are available.
        /// </summary>
        /// <param name="report"></param>
        protected override void CheckIntegrity(ModelIntegrityReport report)
        {
            // Base checks run first, then the rule-specific ones add their own error entries to
            // the same report.
            base.CheckIntegrity(report);

            // The first argument true marks each log entry as an error; a null constrained-point
            // set is reported against the rule's DebugID.
            if (GetConstrainedPoints() == null)
                report.AddLog(true, this, String.Format("There is no reference for : {0}", this.DebugID));

            // The else-if chain reports only the first problem on the back side. A missing
            // constrained point hides any missing or non-arc back element.
            if (BackElementConstrainedPoint == null)
                report.AddLog(true, this, " : Missing BackElementConstrainedPoint.");
            else if (BackLinearElement == null)
                report.AddLog(true, this, " : Missing BackLinearElement.");
            else if (!(BackLinearElement is CircularArc))
                report.AddLog(true, this, " : BackLinearElement's not CircularArc.");

            // Same chain for the ahead side: a missing constrained point, then a missing element,
            // then an element that is not a CircularArc.
            if (AheadElementConstrainedPoint == null)
                report.AddLog(true, this, " : Missing AheadElementConstrainedPoint.");
            else if (AheadLinearElement == null)
                report.AddLog(true, this, " : Missing AheadLinearElement.");
            else if (!(AheadLinearElement is CircularArc))
                report.AddLog(true, this, " : AheadLinearElement's not CircularArc.");

            if (BackOffset == null)
                report.AddLog(true, this, " : Missing BackOffset.");

            if (AheadOffset == null)
                report.AddLog(true, this, " : Missing AheadOffset.");

            // A transition entry is required only when that side's definition method is not None.
            if (AheadTransitionDefinitionMethod.Value != TransitionDefinitionMethod.None && AheadTransitionEntry == null)
                report.AddLog(true, this, " : Missing AheadTransitionEntry.");

            if (BackTransitionDefinitionMethod.Value != TransitionDefinitionMethod.None && BackTransitionEntry == null)
                report.AddLog(true, this, " : Missing BackTransitionEntry.");

            // Transition radii are checked only when Entries is a RadiusEntry.
            if (Entries is RadiusEntry)
            {
                if (AheadTransitionRadius == null)
                    report.AddLog(true, this, " : Missing AheadTransitionRadius.");

                if (BackTransitionRadius == null)
                    report.AddLog(true, this, " : Missing BackTransitionRadius.");
            }
        }
        /// <summary>
        /// True when either inner spiral is defined: the second spiral of the back transition or
        /// the first spiral of the ahead transition.
        /// </summary>
        private bool IsDoubleSpiral
        {
            get
            {
                return (BackTransitionAheadSpiralDefinitionMethod.Value != TransitionDefinitionMethod.None ||
                        AheadTransitionBackSpiralDefinitionMethod.Value != TransitionDefinitionMethod.None);
            }
        }
        /// <summary>
        /// Infinite radius at the end is reported exactly when the end counts as reverse, per
        /// isReverseAtEnd.
        /// </summary>
        internal override bool IsInfiniteRadiusAtEnd
        {
            get
            {
                return this.isReverseAtEnd;
            }
        }
        /// <summary>
        /// Infinite radius at the start mirrors IsReverseAtStart.
        /// </summary>
        internal override bool IsInfiniteRadiusAtStart
        {
            get
            {
                return this.IsReverseAtStart;
            }
        }

        /// <summary>
        /// Mirrors the back-side flag that ConstructTarget sets. A defined second spiral on the
        /// back transition forces false. Otherwise LeftRight or RightLeft inverts the curve type:
        /// ReverseCurve with LeftRight gives false, and ReverseCurve with LeftLeft gives true.
        /// </summary>
        private bool IsReverseAtStart
        {
            get
            {
                bool isReverse = this.m_curveType.Value == CurveType.ReverseCurve;

                if (BackTransitionAheadSpiralDefinitionMethod.Value != TransitionDefinitionMethod.None)
                    return false;

                // The stored ArcArcTransitionSolution is converted to SolutionSelection by its
                // underlying integer value.
                SolutionSelection solSelection = (SolutionSelection)this.m_solutionSelection.Value;
                if (solSelection == Bentley.RalmeNo.LinearGeometry.ComplexConstructions.SolutionSelection.LeftRight || solSelection == Bentley.RalmeNo.LinearGeometry.ComplexConstructions.SolutionSelection.RightLeft)
                    return !isReverse;

                return isReverse;
            }
        }
        /// <summary>
        /// The ahead side is never inverted by the solution selection, matching AheadIsReverseCurve
        /// in ConstructTarget. Only a defined first spiral on the ahead transition overrides the
        /// curve type, forcing false.
        /// </summary>
        private bool isReverseAtEnd
        {
            get
            {
                bool isReverse = this.m_curveType.Value == CurveType.ReverseCurve;

                if (AheadTransitionBackSpiralDefinitionMethod.Value != TransitionDefinitionMethod.None)
                    return false;

                return isReverse;
            }
        }
        /// <summary>
        /// Generates the actual geometry with putting all of the elements together.
        /// </summary>
        /// <returns></returns>
        protected override LinearElement ConstructTarget()
        {
            // Stays null unless a solve succeeds; a null result at the end marks both constrained
            // points in error.
            LinearElement linearComplex = null;
            LinearElement backElement = BackLinearElement;
            LinearElement aheadElement = AheadLinearElement;

            // A null constructor, from a non-arc offset element, skips all solving and falls
            // through to the error branch.
            ICurveComplexConstructionConstructor complexConstruct = GetComplexConstructor(backElement, aheadElement);
            if (complexConstruct != null)
            {
                SolutionSelection solSelection = (SolutionSelection)m_solutionSelection.Value;
                bool isReverse = m_curveType.Value == CurveType.ReverseCurve;

                // Same-side selections give both ends the curve type's reverse flag. For example,
                // LeftLeft with ReverseCurve sets back = true and ahead = true.
                if (solSelection == Bentley.RalmeNo.LinearGeometry.ComplexConstructions.SolutionSelection.LeftLeft || solSelection == Bentley.RalmeNo.LinearGeometry.ComplexConstructions.SolutionSelection.RightRight)
                {
                    complexConstruct.BackIsReverseCurve = isReverse;
                    complexConstruct.AheadIsReverseCurve = isReverse;
                }
                else if (solSelection == Bentley.RalmeNo.LinearGeometry.ComplexConstructions.SolutionSelection.LeftRight || solSelection == Bentley.RalmeNo.LinearGeometry.ComplexConstructions.SolutionSelection.RightLeft)
                {
                    complexConstruct.BackIsReverseCurve = !isReverse;
                    complexConstruct.AheadIsReverseCurve = isReverse;
                }

                // Radius mode. The radius is always pushed to the constructor, but a zero radius
                // skips GetSolution, leaving no result and triggering the error branch.
                if (Radius != null)
                {
                    complexConstruct.Radius = Radius.Value;
                    if (Radius.Value != 0)
                        linearComplex = complexConstruct.GetSolution(solSelection) as LinearComplex;

                }
                else
                {
                    // Loop solution is available on BTE with both ArcArc form the LTLCLTL
                    bool isLoopSolution = ((m_solutionSelection.Value == ArcArcTransitionSolution.LeftLeft || m_solutionSelection.Value == ArcArcTransitionSolution.RightRight) &&
                                            complexConstruct is LTLCLTLFromCurveToCurveConstructor) ||
                                           (complexConstruct is LCLFromCurveToCurveConstructor && FilletType.Value == FilletMethod.Loop);

                    // Through-point mode reads ThruPoint's coordinates; this branch relies on
                    // ThruPoint being set whenever Radius is null.
                    linearComplex = CalculateThroughPointSolution(complexConstruct, ThruPoint.PointElement.Coordinates, (SolutionSelection)m_solutionSelection.Value,
                         isLoopSolution);

                    // Without a solution, retry within the inside circle radius limits.
                    if (linearComplex == null)
                    {
                        // A zero maximum radius means the constructor has no inside-circle bounds,
                        // so no retry is made.
                        double InsideCircleMaxRadius = complexConstruct.InsideCircleMaxRadius;
                        if (InsideCircleMaxRadius != 0)
                        {
                            double InsideCircleMinRadius = complexConstruct.InsideCircleMinRadius;
                            // The retry always runs without loop and is bounded by the
                            // constructor's inside-circle maximum and minimum radii.
                            linearComplex = CalculateThroughPointSolution(complexConstruct, ThruPoint.PointElement.Coordinates, (SolutionSelection)m_solutionSelection.Value,
                                false, InsideCircleMaxRadius, InsideCircleMinRadius);
                        }
                    }
                }
            }

            if (linearComplex != null)
            {
                // On success the constrained points are moved onto the solved complex: the ahead
                // point to its end and the back point to its start.
                AheadElementConstrainedPoint.SetCoordinates(linearComplex.EndPoint.Coordinates);
                BackElementConstrainedPoint.SetCoordinates(linearComplex.StartPoint.Coordinates);
            }
            else
            {
                // Any failure marks both constrained points in error, so they do not keep
                // coordinates from an earlier solve.
                AheadElementConstrainedPoint.SetError();
                BackElementConstrainedPoint.SetError();
            }

            return linearComplex;
        }

        /// <summary>
        /// Sends the through-point solve to the concrete constructor type, with LTLCLTL checked
        /// first. Radius bounds of 0 are the defaults used on the first attempt. A constructor of
        /// any other type yields null.
        /// </summary>
        private LinearElement CalculateThroughPointSolution(ICurveComplexConstructionConstructor complexConstruct, DPoint3d thruPoint, SolutionSelection solSelection, bool loop, double maxStartingRadius = 0, double minStartingRadius = 0)
        {
            LTLCLTLFromCurveToCurveConstructor ltlltlComplexConstruct = complexConstruct as LTLCLTLFromCurveToCurveConstructor;
            if (ltlltlComplexConstruct != null)
                return ltlltlComplexConstruct.GetThroughPointSolution(loop, solSelection, thruPoint, maxStartingRadius, minStartingRadius);
            LCLFromCurveToCurveConstructor lclComplexConstruct = complexConstruct as LCLFromCurveToCurveConstructor;
            if (lclComplexConstruct != null)
                return lclComplexConstruct.GetThroughPointSolution(loop, solSelection, thruPoint, maxStartingRadius, minStartingRadius);

            return null;
        }
        /// <summary>
        /// Lists the components that are present, in geometric order from the back transition to
        /// the ahead transition. Indexes run 1, 2, 3 and so on with no gaps, so a tag's index
        /// depends on which components exist. For example, with no transitions present, Curve gets
        /// index 1.
        /// </summary>
        private List<GeometryTagBucket> GetValidGeometryTags()
        {
            List<GeometryTagBucket> validKeys = new List<GeometryTagBucket>(5);
            Int32 keyIndex = 0;
            if (GetBackTransitionBackElementGeometry() != null)
                validKeys.Add(new GeometryTagBucket(++keyIndex, Tags.BackTransition));
            if (GetBackTransitionTangentGeometry() != null)
                validKeys.Add(new GeometryTagBucket(++keyIndex, Tags.BackTransitionTangent));
            if (GetBackTransitionAheadElementGeometry() != null)
                validKeys.Add(new GeometryTagBucket(++keyIndex, Tags.BackTransitionAheadSpiral));
            if (GetCurveGeometry() != null)
                validKeys.Add(new GeometryTagBucket(++keyIndex, Tags.Curve));
            if (GetAheadTransitionBackElementGeometry() != null)
                validKeys.Add(new GeometryTagBucket(++keyIndex, Tags.AheadTransition));
            if (GetAheadTransitionTangentGeometry() != null)
                validKeys.Add(new GeometryTagBucket(++keyIndex, Tags.AheadTransitionTangent));
            if (GetAheadTransitionAheadElementGeometry() != null)
                validKeys.Add(new GeometryTagBucket(++keyIndex, Tags.AheadTransitionAheadSpiral));

            return validKeys;
        }

        #region IGeometryTagProvider implementations
        /// <summary>
        /// Rebuilds the tag list on every call, so it reflects the current component geometry.
        /// </summary>
        List<GeometryTagBucket> IGeometryTagProvider.GetValidGeometryTags()
        {
            return GetValidGeometryTags();
        }

        /// <summary>
        /// Resolves a tag against a freshly built list and the target's base geometry. That
        /// geometry is cast with as, so base geometry that is not a LinearComplex is passed on as
        /// null.
        /// </summary>
        LinearElement IGeometryTagProvider.GetGeometryFromTag(GeometryTag tag)
        {
            return GeometryTag.GetGeometryFromTag(tag, GetValidGeometryTags(), this.TargetLinearEntity.BaseGeometry as LinearComplex);
        }
        #endregion
        #region private variables
        /// <summary>
        /// Cache for the lazily created logger behind the Log property.
        /// </summary>
        private ILogger m_logger;
        /// <summary>
        /// Defaults used until a constructor or setter replaces them: RightRight for the solution
        /// and ReverseCurve for the curve type.
        /// </summary>
        private OptionEntry<ArcArcTransitionSolution> m_solutionSelection = new OptionEntry<ArcArcTransitionSolution>(ArcArcTransitionSolution.RightRight);
        private OptionEntry<CurveType> m_curveType = new OptionEntry<CurveType>(CurveType.ReverseCurve);
        #endregion private variables
    }
}
