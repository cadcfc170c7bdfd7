/*
 * Builds and queries a profile reverse transition: a vertical-profile piece that starts on a back
 * element at a given X and joins an ahead element, made of parabolas, circular arcs, a tangent
 * line or a cubic spline. Inputs are kept as tagged entries (VC parameters, start point, a shared
 * end/length/slope entry, a ratio) and as option objects. ConstructTarget picks a generator
 * through ResolveTargetGenerator, runs it, and pins the back and ahead constrained points to the
 * ends of the result. Every generator reads the back and ahead geometry through BackOffsetElement
 * and AheadOffsetElement, which recompute on each read. The nested ParaTangentParaGenerator builds
 * the parabola family from context objects that precompute extended elements and end points, and
 * the query methods split the built geometry into back curve, linear transition and ahead curve,
 * which also drive the geometry tags.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading;

using Bentley.RalmeNo.LinearGeometry.ComplexConstructions;
using Bentley.RalmeNo.Objects;
using Bentley.GeometryNET;

namespace Bentley.RalmeNo.GeometryModel
{
    using linear = Bentley.RalmeNo.LinearGeometry;

    /// <summary>
    /// ProfileReverseTransitionRule class
    /// </summary>
    public class ProfileReverseTransitionRule : ProfileTransitionRule, IGeometryTagProvider
    {
        #region Constants
        /// <summary>
        /// Names for the three geometry tags that Tags creates on demand; GetValidGeometryTags
        /// hands them out in back curve, linear transition, ahead curve order.
        /// </summary>
        private const string TAG_BackCurve = "ProfileReverseTBackCurve";
        private const string TAG_LinearTransition = "ProfileReverseTLinearTransition";
        private const string TAG_AheadCurve = "ProfileReverseTAheadCurve";
        #endregion

        #region Private data members

        /// <summary>
        /// Keys for the rule's entry store. Key 31 is shared: it holds either an end point, a plain
        /// Length, a signed linear transition length or a slope. Only one of these can be set at a
        /// time, and each setter for them replaces whatever is stored, which changes how every
        /// generator finds the end of the transition.
        /// </summary>
        private enum EntryTag : uint
        {
            BackVCParameter = 23,
            AheadVCParameter = 24,
            VCParameterRatio = 28,
            DistanceAlong = 29,
            StartPoint = 30,
            EndPointOrLengthOrSlopeOrTangentLength = 31,
        };

        /// <summary>
        /// Chooses the generator family in ResolveTargetGenerator. Spline always gives the cubic
        /// spline whatever the transition type. Arcs gives the circular-arc constructors.
        /// Parabolae, and any value not listed, gives the parabola-based builders.
        /// </summary>
        public enum SplineParabolae
        {
            Parabolae = 0,
            Spline = 1,
            Arcs = 2
        }

        /// <summary>
        /// TowardsStartElementEndPoint counts as forward: the end X is the start X plus Length. The
        /// other value subtracts Length, so the transition runs toward decreasing X. For example,
        /// start X 200 with Length 30 gives 230 forward and 170 otherwise.
        /// </summary>
        public enum ReverseTransitionDirection
        {
            TowardsStartElementBeginPoint = 0,
            TowardsStartElementEndPoint = 1
        }

        /// <summary>
        /// For Arcs or Parabolae, ArcTangentArc builds curve, line, curve. Both reverse-curve
        /// values share one generator each and differ only in the radius ratio: symmetrical uses 1
        /// and asymmetrical uses VCParameterRatio.DecimalRatio.
        /// </summary>
        public enum ReverseTransitionType
        {
            ArcTangentArc = 4,
            SymmetricalReverseCurve = 6,
            AsymmetricalReverseCurve = 7,
        }

        /// <summary>
        /// Value type of m_truncateOption, which SetTruncateOption fills.
        /// </summary>
        public enum ExtendOrTrimElementOption
        {
            None = 1,
            Back = 2,
            Ahead = 3,
            Both = 4
        }

        /// <summary>
        /// Value type of the option held by LoopOpton and written by SetLoopOption.
        /// </summary>
        public enum LoopOption
        {
            None = 1,
            Back = 2,
            Ahead = 3,
            Both = 4
        }
        /// <summary>
        /// Tagging counterparts
        /// </summary>
        public static class Tags
        {
            #region Fields
            /// <summary>
            /// Backing fields for the cached tags. They are null until the matching property is
            /// first read and are passed by ref to GeometryTag.InitializeTag together with the tag
            /// name.
            /// </summary>
            private static GeometryTag s_backCurve = null;
            private static GeometryTag s_linearTransition = null;
            private static GeometryTag s_aheadCurve = null;
            #endregion

            /// <summary>
            /// Each read calls InitializeTag with the same field, so the tag is obtained through
            /// one shared static slot per kind.
            /// </summary>
            public static GeometryTag BackCurve
            {
                get
                {
                    return GeometryTag.InitializeTag(
                        ref ProfileReverseTransitionRule.Tags.s_backCurve,
                        TAG_BackCurve);
                }
            }

            public static GeometryTag LinearTransition
            {
                get
                {
                    return GeometryTag.InitializeTag(
                        ref s_linearTransition,
                        TAG_LinearTransition);
                }
            }

            public static GeometryTag AheadCurve
            {
                get
                {
                    return GeometryTag.InitializeTag(
                        ref s_aheadCurve,
                        TAG_AheadCurve);
                }
            }
        }

        #endregion

        /// <summary>
        /// Cache behind the Log property. It is null until Log is first read.
        /// </summary>
        private RalmeNo.Logger m_logger;

        /// <summary>
        /// Default constructor
        /// </summary>
        protected ProfileReverseTransitionRule()
            : base()
        {
        }
        /// <summary>
        /// Factory method
        /// </summary>
        /// <returns>Profile Reverse Transition Rule</returns>
        internal static new ProfileReverseTransitionRule Create()
        {
            // Builds a rule through the protected constructor, with every option at its field
            // default and no entries added by this class.
            return new ProfileReverseTransitionRule();
        }


        /// <summary>
        /// Maps the current spline option and transition type to a delegate, which ConstructTarget
        /// invokes at once. For example, Arcs with SymmetricalReverseCurve gives
        /// GetGeometryReverseTransitionSymmetricalArc. Parabolae with ArcTangentArc gives a
        /// delegate that builds a fresh ParaTangentParaGenerator on every call. A transition type
        /// outside the three listed values gives a delegate returning null, and ConstructTarget
        /// then flags both constrained points as errors.
        /// </summary>
        private Func<linear.ProfileElement> ResolveTargetGenerator()
        {
            switch (m_splineParabolae.Value)
            {
                case SplineParabolae.Spline:
                    return GetGeometryReverseTransitionSpline;
                case SplineParabolae.Arcs:
                    switch (m_reverseTransitionType.Value)
                    { 
                        case ReverseTransitionType.ArcTangentArc:
                            return GetGeometryReverseTransitionArcTangentArc;
                        case ReverseTransitionType.SymmetricalReverseCurve:
                        case ReverseTransitionType.AsymmetricalReverseCurve:
                            return GetGeometryReverseTransitionSymmetricalArc;
                        default:
                            return ()=> { return null; };
                    }
                default:
                    switch (m_reverseTransitionType.Value)
                    {
                        case ReverseTransitionType.ArcTangentArc:
                            // A new generator is created per evaluation, so nothing from an
                            // earlier evaluation is carried over through the generator.
                            return () => { return new ParaTangentParaGenerator(this).Generate(); }; 
                        case ReverseTransitionType.SymmetricalReverseCurve:
                        case ReverseTransitionType.AsymmetricalReverseCurve:
                            return GetGeometryReverseTransitionSymmetricalPara; 
                        default:
                            return () => { return null; };
                    }
            }
        }

        /// <summary>
        /// Factory method.
        /// 
        /// NOTE: non-optional options must be defined before this method is call 
        ///  using SetSplineParabolae, SetTransitionType, SetDistanceAlong, SetDirection, SetLoopOption...
        ///  otherwise default value for said option are used when evaluating target element.
        /// </summary>
        /// <param name="civilModel">Civil Model</param>
        /// <param name="backElementReference">Back Element Reference</param>
        /// <param name="aheadElementReference">Ahead Element Reference</param>
        /// <param name="backOffset">Back Offset :: must not be null</param>
        /// <param name="aheadOffset">Ahead Offset :: must not be null</param>
        /// <param name="backVCParameter">Back Vertical Curve Parameter :: must not be null</param>
        /// <param name="aheadVCParameter">Ahead Vertical Curve Parameter :: must not be null</param>
        /// <param name="startPoint">Start Point ::must not be null</param>
        /// <param name="endPoint">End Point :: must not be null</param>
        /// <param name="splineParabolae">Spline Parabolae</param>
        /// <param name="direction">Direction</param>
        /// <param name="transitionType">Transition Type</param>
        /// <param name="vcParameterRatio">VC Parameter Ratio :: must not be null</param>
        /// <param name="loopOption">Loop Option</param>
        /// <param name="backSnapPoint">Back Snap Point</param>
        /// <param name="aheadSnapPoint">Ahead Snap Point</param>
        /// <param name="truncateOption">Truncate Option</param>
        /// <param name="factory">Factory</param>
        /// <param name="constrainedPointEntity2dFactory">Constrained Point Entity 2D Factory</param>
        public ProfileReverseTransitionRule(
            Model.CivilModel civilModel,
            LinearEntity2d backElementReference,
            LinearEntity2d aheadElementReference,
            DeltaZEntry backOffset,
            DeltaZEntry aheadOffset,
            VerticalCurveParameterEntry backVCParameter,
            VerticalCurveParameterEntry aheadVCParameter,
            PointEntry startPoint,
            PointEntry endPoint,
            OptionEntry<SplineParabolae> splineParabolae,
            OptionEntry<ReverseTransitionDirection> direction,
            OptionEntry<ReverseTransitionType> transitionType,
            NaturalRatioEntry vcParameterRatio,
            OptionEntry<LoopOption> loopOption,
            PointEntry backSnapPoint,
            PointEntry aheadSnapPoint,
            OptionEntry<TransitionExtendOrTrimElementOption> truncateOption,
            BaseProfileEntityFactory factory,
            IConstrainedPointEntity2dFactory constrainedPointEntity2dFactory)
            : base(civilModel, backElementReference, backOffset, new TransitionDefinition(), aheadElementReference, aheadOffset, new TransitionDefinition(), truncateOption, constrainedPointEntity2dFactory)
        {
            //Since it has to be the first used for constructing the target element and we use it
            //in a specific way we need to initiaize the back/ahead constrained point here.
            constrainedPointEntity2dFactory.CreateConstrainedPointEntity2d((int)TargetTag.BackConstrainedPoint, this, backElementReference, default, true);
            // The ahead constrained point is created right after the back one, before any entry is
            // stored, under the TargetTag values that ConstructTarget later updates.
            constrainedPointEntity2dFactory.CreateConstrainedPointEntity2d((int)TargetTag.AheadConstrainedPoint, this, aheadElementReference, default, true);

            // Inputs are stored as their ShallowCopy results under the EntryTag keys, so a null
            // argument fails here. endPoint goes under the shared key 31, so the rule starts in
            // end-point mode until SetLength, SetLinearTransitionLength or
            // SetLinearTransitionSlope replaces that entry.
            AddEntry((uint)EntryTag.BackVCParameter, backVCParameter.ShallowCopy());
            AddEntry((uint)EntryTag.AheadVCParameter, aheadVCParameter.ShallowCopy());
            AddEntry((uint)EntryTag.StartPoint, startPoint.ShallowCopy());
            AddEntry((uint)EntryTag.EndPointOrLengthOrSlopeOrTangentLength, endPoint.ShallowCopy());
            AddEntry((uint)EntryTag.VCParameterRatio, vcParameterRatio.ShallowCopy());
            // These property assignments keep the caller's option objects themselves. In contrast,
            // SetDirection and the other option setters copy only Value into the object already
            // held.
            Direction = direction;
            SplineParabolas = splineParabolae;
            TransitionType = transitionType;
            LoopOpton = loopOption;
            TruncateOption = truncateOption;

            // Snap points are optional; a null one leaves that side as the base class set it.
            if (backSnapPoint != null)
                SetBackComponentSnapPoint(backSnapPoint);

            if (aheadSnapPoint != null)
                SetAheadComponentSnapPoint(aheadSnapPoint);

            // Runs after every entry and option is stored, so any geometry build it starts sees
            // the full input set.
            CreateGeometry(factory, false);
        }

        public VerticalCurveParameterEntry BackVCParameter { get { return GetEntry((uint)EntryTag.BackVCParameter) as VerticalCurveParameterEntry; } }

        public VerticalCurveParameterEntry AheadVCParameter { get { return GetEntry((uint)EntryTag.AheadVCParameter) as VerticalCurveParameterEntry; } }

        /// <summary>
        /// Non-null only when key 31 holds a SlopeEntry. ArcTangentArc turns it into an angle, and
        /// the parabola builders use it as the tangent line's slope.
        /// </summary>
        public SlopeEntry LinearTransitionSlope { get { return GetEntry((uint)EntryTag.EndPointOrLengthOrSlopeOrTangentLength) as SlopeEntry; } }

        /// <summary>
        /// Reads key 31 as a plain DistanceEntry, but returns null when that entry is a
        /// SignedDistanceEntry. A linear transition length is therefore never also taken as the
        /// overall Length, which the generators use to place the end point at start X plus or minus
        /// the value.
        /// </summary>
        public DistanceEntry Length
        {
            get
            {
                var entry = GetEntry((uint)EntryTag.EndPointOrLengthOrSlopeOrTangentLength);
                if (entry is SignedDistanceEntry)
                {
                    return null;
                }
                return entry as DistanceEntry;
            }
        }

        /// <summary>
        /// Non-null only when key 31 holds a SignedDistanceEntry. The ArcTangentArc and parabola
        /// builders read it as the wanted projected length of the connecting tangent line, not of
        /// the whole transition.
        /// </summary>
        public SignedDistanceEntry LinearTransitionLength { get { return GetEntry((uint)EntryTag.EndPointOrLengthOrSlopeOrTangentLength) as SignedDistanceEntry; } }

        /// <summary>
        /// Entry holding the transition's start. Every generator uses only its X and takes Y from
        /// the back geometry at that X.
        /// </summary>
        public virtual PointEntry StartPoint { get { return GetEntry((uint)EntryTag.StartPoint) as PointEntry; } }

        /// <summary>
        /// Non-null only when key 31 holds a PointEntry. The generators use only its X and take Y
        /// from the ahead element.
        /// </summary>
        public virtual PointEntry EndPoint { get { return GetEntry((uint)EntryTag.EndPointOrLengthOrSlopeOrTangentLength) as PointEntry; } }

        /// <summary>
        /// The setter replaces the held option object itself, unlike SetDirection, which copies
        /// only Value.
        /// </summary>
        public OptionEntry<ReverseTransitionDirection> Direction { get { return m_direction; } set { m_direction = value; } }

        public OptionEntry<SplineParabolae> SplineParabolas { get { return m_splineParabolae; } set { m_splineParabolae = value; } }

        public OptionEntry<LoopOption> LoopOpton { get { return m_loopOption; } set { m_loopOption = value; } }

        public OptionEntry<ReverseTransitionType> TransitionType { get { return m_reverseTransitionType; } set { m_reverseTransitionType = value; } }

        /// <summary>
        /// A direct cast: null when SetDistanceAlong was never called, since the constructor stores
        /// nothing under this key. It throws if another entry type sits there.
        /// </summary>
        public StationEntry DistanceAlong { get { return (StationEntry)GetEntry((uint)EntryTag.DistanceAlong); } }

        /// <summary>
        /// Read only when the transition type is AsymmetricalReverseCurve, as DecimalRatio. The
        /// symmetrical case uses a fixed ratio of 1.
        /// </summary>
        public NaturalRatioEntry VCParameterRatio { get { return (NaturalRatioEntry)GetEntry((uint)EntryTag.VCParameterRatio); } }

        /// <summary>
        /// The arc generators overwrite the backing field with the midpoint of start and end before
        /// solving, so a value set here is replaced whenever they run.
        /// </summary>
        public DPoint3d NearPoint { get { return m_nearPoint; } set { m_nearPoint = value; } }

        /// <summary>
        /// Recomputed on every read, with no cache. It takes the back element's offset profile at
        /// BackOffset. When that profile is a complex, it is reduced to one straight ProfileLine
        /// through the point at StartPoint X, with the local slope and a length argument of -1000.
        /// Any other geometry is returned as the offset profile itself, and a missing offset or
        /// back element gives null.
        /// </summary>
        public linear.ProfileElement BackOffsetElement
        {
            get
            {
                linear.ProfileElement linearScope = null;
                if (null != BackOffset && null != BackElement)
                {
                    // Cast to ProfileEntity, so the back element must be one for this read to
                    // succeed.
                    linearScope = (BackElement as ProfileEntity).BaseProfileGeometry.GetOffsetProfile(BackOffset.Value);
                }
                if (linearScope is linear.ProfileComplex)
                {
                    linear.ProfileElement[] elms = (linearScope as linear.ProfileComplex).GetSubProfileElements();
                    // StartPoint must be set here; only its X is used to choose and evaluate the
                    // piece.
                    double xStart = StartPoint.Value.X;
                    // A complex holding only one line string is used whole. Otherwise the loop
                    // keeps the last sub-element whose X range strictly contains xStart. Example:
                    // pieces over X 0..50 and 50..120 with xStart 60 pick the second. With xStart
                    // exactly 50 neither piece matches, and the complex itself stays in scope.
                    if (elms.Length == 1 && elms[0] is linear.ProfileLineString)
                    {
                        linearScope = elms[0];
                    }
                    else
                    {
                        foreach (linear.ProfileElement el in elms)
                        {
                            if (el.StartPoint.Coordinates.X < xStart)
                            {
                                if (el.EndPoint.Coordinates.X > xStart)
                                {
                                    linearScope = el;
                                }
                            }
                        }
                    }

                    double yStart = linearScope.GetYAtX(xStart);
                    DPoint3d startPoint = new DPoint3d(xStart, yStart);

                    // If xStart lies outside the chosen piece, the piece is extended or trimmed to
                    // that X by vertical projection. Y and slope are then read again from geometry
                    // that reaches xStart.
                    if (startPoint.X < linearScope.StartPoint.Coordinates.X)
                    {
                        linearScope = linearScope.ExtendOrTrimBeginByPointByVerticalProjection(startPoint);
                    }
                    else if (startPoint.X > linearScope.EndPoint.Coordinates.X)
                    {
                        linearScope = linearScope.ExtendOrTrimEndByPointByVerticalProjection(startPoint);
                    }

                    yStart = linearScope.GetYAtX(xStart);
                    startPoint = new DPoint3d(xStart, yStart);
                    // The slope is taken after the adjustment, so the returned line follows the
                    // back element's grade at the transition start.
                    double slope = linearScope.GetSlopeAtX(xStart);
                    linearScope = new linear.ProfileLine(startPoint, slope, -1000);
                }
                return linearScope;
            }
        }

        /// <summary>
        /// This works like BackOffsetElement, but the lookup X is the transition end. It is taken
        /// from EndPoint if set, else start X plus or minus Length by direction, else the start X
        /// itself, e.g. start 100 with length 40 toward the end point gives 140.
        /// </summary>
        public linear.ProfileElement AheadOffsetElement
        {
            get
            {
                linear.ProfileElement linearScope = null;
                if (null != AheadOffset && null != AheadElement)
                {
                    // Same offset lookup as the back side, but with the ahead element and
                    // AheadOffset; the cast to ProfileEntity applies here too.
                    linearScope = (AheadElement as ProfileEntity).BaseProfileGeometry.GetOffsetProfile(AheadOffset.Value);

                    // Passes the raw offset profile to the hook before any reduction. The hook
                    // does nothing by default, but ParabolaTangentParabolaGenerateContext swaps it
                    // in for one read so it can capture this value.
                    m_rawAheadOffsetElementCalculated.Invoke(linearScope);
                }
                if (linearScope is linear.ProfileComplex)
                {
                    linear.ProfileElement[] elms = (linearScope as linear.ProfileComplex).GetSubProfileElements();
                    double xEnd = StartPoint.Value.X;
                    if (null != EndPoint)
                        xEnd = EndPoint.Value.X;
                    else if (null != Length)
                        xEnd = m_direction.Value == ReverseTransitionDirection.TowardsStartElementBeginPoint ? StartPoint.Value.X - Length.Value : StartPoint.Value.X + Length.Value;
                    // Same piece selection as BackOffsetElement, with xEnd in place of xStart: a
                    // lone line string is kept whole, otherwise the last sub-element whose X range
                    // strictly contains xEnd is used.
                    if (elms.Length == 1 && elms[0] is linear.ProfileLineString)
                    {
                        linearScope = elms[0] as linear.ProfileLineString;
                    }
                    else
                    {
                        foreach (linear.ProfileElement el in elms)
                        {
                            if (el.StartPoint.Coordinates.X < xEnd)
                            {
                                if (el.EndPoint.Coordinates.X > xEnd)
                                {
                                    linearScope = el;
                                }
                            }
                        }
                    }

                    double yEnd = linearScope.GetYAtX(xEnd);
                    DPoint3d endPoint = new DPoint3d(xEnd, yEnd);

                    // Extends or trims the chosen piece to xEnd by vertical projection when xEnd
                    // lies past either of its ends, so GetYAtX and GetSlopeAtX are read on
                    // geometry that reaches that X.
                    if (endPoint.X < linearScope.StartPoint.Coordinates.X)
                    {
                        linearScope = linearScope.ExtendOrTrimBeginByPointByVerticalProjection(endPoint);
                    }
                    else if (endPoint.X > linearScope.EndPoint.Coordinates.X)
                    {
                        linearScope = linearScope.ExtendOrTrimEndByPointByVerticalProjection(endPoint);
                    }

                    yEnd = linearScope.GetYAtX(xEnd);
                    endPoint = new DPoint3d(xEnd, yEnd);
                    double slope = linearScope.GetSlopeAtX(xEnd);
                    // Unlike the back side, the reduced line is returned here directly. A
                    // non-complex profile falls through to the return below unchanged.
                    return new linear.ProfileLine(endPoint, slope, -1000);
                }
                return linearScope;
            }
        }

        #region Private Helpers
        /// <summary>
        /// Starts at the backward direction, toward decreasing X, until Direction or SetDirection
        /// changes it.
        /// </summary>
        private OptionEntry<ReverseTransitionDirection> m_direction = new OptionEntry<ReverseTransitionDirection>(ReverseTransitionDirection.TowardsStartElementBeginPoint);
        /// <summary>
        /// With the default ArcTangentArc type below, this default sends ResolveTargetGenerator to
        /// the ParaTangentParaGenerator path.
        /// </summary>
        private OptionEntry<SplineParabolae> m_splineParabolae = new OptionEntry<SplineParabolae>(SplineParabolae.Parabolae);
        private OptionEntry<ReverseTransitionType> m_reverseTransitionType = new OptionEntry<ReverseTransitionType>(ReverseTransitionType.ArcTangentArc);
        private OptionEntry<ExtendOrTrimElementOption> m_truncateOption = new OptionEntry<ExtendOrTrimElementOption>(ExtendOrTrimElementOption.None);
        private IObjectHolder m_backIntervalMarkerDefinitionHolder = new ObjectHolder();
        private IObjectHolder m_aheadIntervalMarkerDefinitionHolder = new ObjectHolder();
        /// <summary>
        /// Starts at the origin. SetNearPoint or the NearPoint setter change it, and the arc
        /// generators overwrite it on each run.
        /// </summary>
        private DPoint3d m_nearPoint = new DPoint3d(0.0, 0.0);
        private OptionEntry<LoopOption> m_loopOption = new OptionEntry<LoopOption>(LoopOption.None);
        /// <summary>
        /// No-op hook called by AheadOffsetElement with the unreduced offset profile. The parabola
        /// context swaps it out temporarily to record that value, and the previous delegate is put
        /// back afterwards.
        /// </summary>
        private Action<linear.ProfileElement> m_rawAheadOffsetElementCalculated =(linear.ProfileElement element)=> { };

        /// <summary>
        /// Set Near Point
        /// </summary>
        /// <param name="nearPoint">Near Point</param>
        public void SetNearPoint(DPoint3d nearPoint) { m_nearPoint = nearPoint; }

        /// <summary>
        /// Builds the parabolic reverse curve for Parabolae with either reverse-curve type. Start
        /// and end lie on the extended back and ahead elements. Two parabolas come from
        /// ProfileParabolaConstructor, and a null result falls back to a cubic spline. Returns null
        /// only when both fail.
        /// </summary>
        private linear.ProfileElement GetGeometryReverseTransitionSymmetricalPara()
        {
            //List to collect the complete profile
            List<linear.ProfileElement> elementArray = new List<linear.ProfileElement>();
            //Back and Ahead Element
            linear.ProfileElement backEl, aheadEl, backExtendedEl, aheadExtendedEl;
            // Each of these reads recomputes the offset geometry, and the ahead read also fires
            // the raw-profile hook.
            backEl = BackOffsetElement;
            aheadEl = AheadOffsetElement;
            backExtendedEl = Helpers.ExtendElement(backEl) as linear.ProfileElement;
            aheadExtendedEl = Helpers.ExtendElement(aheadEl) as linear.ProfileElement;

            // Start Y is taken from the extended back element at StartPoint X, so the transition
            // begins on the back geometry even when StartPoint's own Y differs.
            DPoint3d startPt = new DPoint3d(this.StartPoint.Value.X, backExtendedEl.GetYAtX(StartPoint.Value.X));
            // When key 31 holds neither Length nor an EndPoint (it holds a slope or a signed
            // length), endPt stays at the origin.
            DPoint3d endPt = DPoint3d.Zero;
            if (null != Length)
            {
                // Example: start X 200 with Length 30 gives end X 170 in the backward direction
                // and 230 forward. End Y comes from the extended ahead element at that X.
                double endX = startPt.X;
                //This is because X can be increasing or Decreasing
                if (this.m_direction.Value == ReverseTransitionDirection.TowardsStartElementBeginPoint)
                {
                    endX -= Length.Value;
                }
                else
                {
                    endX += Length.Value;
                }
                endPt.X = endX;
                endPt.Y = aheadExtendedEl.GetYAtX(endX);
            }
            else
            if (null != EndPoint)
            {
                endPt = new DPoint3d(this.EndPoint.Value.X, aheadExtendedEl.GetYAtX(EndPoint.Value.X));
            }

            // 1 gives equal parabolas. Only the asymmetrical type reads VCParameterRatio, so that
            // entry must be set for it.
            double radiusRatio = 1;
            if (m_reverseTransitionType.Value == ReverseTransitionType.AsymmetricalReverseCurve)
            {
                radiusRatio = this.VCParameterRatio.Value.DecimalRatio;
            }
            // Slopes are read before any line string is replaced below, so they come from the
            // actual geometry at the two ends.
            double backSlope = backExtendedEl.GetSlopeAtX(startPt.X);
            double aheadSlope = aheadExtendedEl.GetSlopeAtX(endPt.X);
            // Line strings are replaced by 1000-long straight lines through the start or end point
            // with the local slope, so the constructor receives plain lines.
            if (backExtendedEl is linear.ProfileLineString)
            {
                backExtendedEl = new linear.ProfileLine(startPt, backSlope, 1000);
            }
            if (aheadExtendedEl is linear.ProfileLineString)
            {
                aheadExtendedEl = new linear.ProfileLine(endPt, aheadSlope, 1000);
            }
            // The tolerance passed is half the library point tolerance. On success the first two
            // parabolas are kept in back-to-ahead order.
            linear.ProfileParabola[] sag = linear.ProfileParabolaConstructor.CreateParabolicReverseTransition(backExtendedEl, startPt, aheadExtendedEl, endPt, radiusRatio, linear.ComparisonHelpers.POINT_TOLERANCE * 0.5);
            if (sag != null)
            {
                elementArray.Add(sag[0]);
                elementArray.Add(sag[1]);
            }
            else
            {
                // Fallback: a cubic that matches both end points and both slopes, stroked every 1
                // unit into a line string.
                linear.ProfileElement spline = CreateSpline(startPt.X, startPt.Y, backSlope, endPt.X, endPt.Y, aheadSlope, 1);
                if (spline != null)
                {
                    elementArray.Add(spline);
                }
            }

            if (elementArray.Count == 0)
            {
                return null;
            }

            // The pieces are wrapped in a complex and passed to
            // Helpers.CreateUnnestedProfileElement before being returned.
            return Helpers.CreateUnnestedProfileElement(new linear.ProfileComplex(elementArray.ToArray()));
        }

        /// <summary>
        /// Builds the circular-arc reverse curve for Arcs with either reverse-curve type. An
        /// SCSTSCSFromAnyToAnyConstructor is set up between the back and ahead offset elements with
        /// a start point, an optional end point, a radius ratio and a near point. The first two
        /// arcs of its solution are returned. Null when the solver finds nothing.
        /// </summary>
        private linear.ProfileElement GetGeometryReverseTransitionSymmetricalArc()
        {
            //List to collect the complete profile
            List<linear.ProfileElement> elementArray = new List<linear.ProfileElement>();

            linear.ProfileCircularArc backArc = null;
            linear.ProfileCircularArc aheadArc = null;

            // The solver gets its own reads of BackOffsetElement and AheadOffsetElement; the reads
            // below compute them again.
            SCSTSCSFromAnyToAnyConstructor sag = new SCSTSCSFromAnyToAnyConstructor(BackOffsetElement, AheadOffsetElement);
            TangentParameter tangentParam = new TangentParameter();
            // Angle is the starting mode. It becomes LinearDistance only when an end point can be
            // placed from Length or EndPoint.
            tangentParam.Type = TangentParameterType.Angle;
            sag.ConnectingTangentParameter = tangentParam;

            //Back and Ahead Element
            linear.LinearElement backEl, aheadEl, backExtendedEl, aheadExtendedEl;
            backEl = BackOffsetElement;
            aheadEl = AheadOffsetElement;
            backExtendedEl = Helpers.ExtendElement(backEl);
            aheadExtendedEl = Helpers.ExtendElement(aheadEl);

            linear.LinearElement back = null;
            // A straight back element is widened to a line from -100000 to 100000 along direction
            // (1, slope) through its start point, so start Y can be read well past its own ends.
            // Other element types use the Helpers extension.
            if (BackOffsetElement is linear.ProfileLine)
            {
                back = new linear.ProfileLine(BackOffsetElement.StartPoint.Coordinates, new DVector3d(1.0, (BackOffsetElement as linear.ProfileLine).Slope, 0.0), -100000, 100000);
            }
            else
            {
                back = backExtendedEl;
            }
            linear.LinearElement ahead = null;
            if (AheadOffsetElement is linear.ProfileLine)
            {
                ahead = new linear.ProfileLine(AheadOffsetElement.StartPoint.Coordinates, new DVector3d(1.0, (AheadOffsetElement as linear.ProfileLine).Slope, 0.0), -100000, 100000);
            }
            else
            {
                ahead = aheadExtendedEl;
            }

            // Start Y comes from the widened back element; end Y below comes from the widened
            // ahead element.
            DPoint3d startPt = new DPoint3d(this.StartPoint.Value.X, (back as linear.ProfileElement).GetYAtX(StartPoint.Value.X));
            DPoint3d endPt = DPoint3d.Zero;
            sag.StartPoint = startPt;
            if (null != Length)
            {
                tangentParam.Type = TangentParameterType.LinearDistance;
                double endX = startPt.X;
                //This is because X can be increasing or Decreasing
                if (this.m_direction.Value == ReverseTransitionDirection.TowardsStartElementBeginPoint)
                {
                    endX -= Length.Value;
                }
                else
                {
                    endX += Length.Value;
                }
                endPt.X = endX;
                endPt.Y = (ahead as linear.ProfileElement).GetYAtX(endX);
                sag.EndPoint = endPt;
            }
            else
            if (null != EndPoint)
            {
                endPt = new DPoint3d(this.EndPoint.Value.X, (ahead as linear.ProfileElement).GetYAtX(EndPoint.Value.X));
                tangentParam.Type = TangentParameterType.LinearDistance;
                sag.EndPoint = endPt;
            }
            // The asymmetrical type takes the ratio from VCParameterRatio; the symmetrical type
            // forces 1.
            if (m_reverseTransitionType.Value == ReverseTransitionType.AsymmetricalReverseCurve)
            {
                sag.RadiusRatio = this.VCParameterRatio.Value.DecimalRatio;
            }
            else
            {
                sag.RadiusRatio = 1;
            }
            // Example: start (100, 10) and end (140, 12) give a near point of (120, 11). With no
            // end set, endPt is the origin and the midpoint lies halfway toward it.
            m_nearPoint = new DPoint3d((startPt.X + endPt.X) / 2, (startPt.Y + endPt.Y) / 2);
            if (m_nearPoint.X == 0.0 && m_nearPoint.Y == 0.0 && m_nearPoint.Z == 0.0)
            {
                m_nearPoint = new DPoint3d((startPt.X + endPt.X) / 2, (startPt.Y + endPt.Y) / 2);

            }
            sag.NearPoint = m_nearPoint;

            // The solution is treated as a LinearComplex whose first two sub-elements are the back
            // and ahead arcs.
            linear.LinearElement reverVC = sag.GetSolution(true, false);
            if (reverVC == null)
            {
                return null;
            }

            // Find pieces check the direction of beginning ..
            // We are going from back to ahead 
            linear.LinearElement[] subLinearElms = (reverVC as linear.LinearComplex).GetSubLinearElements();

            // Each arc is rebuilt as a ProfileCircularArc from its end points, radius and sweep
            // angle, keeping back-to-ahead order.
            backArc = linear.ProfileCircularArc.Create1(subLinearElms[0].StartPoint.Coordinates, subLinearElms[0].EndPoint.Coordinates, (subLinearElms[0] as linear.CircularArc).Radius, (subLinearElms[0] as linear.CircularArc).SweepAngle);
            aheadArc = linear.ProfileCircularArc.Create1(subLinearElms[1].StartPoint.Coordinates, subLinearElms[1].EndPoint.Coordinates, (subLinearElms[1] as linear.CircularArc).Radius, (subLinearElms[1] as linear.CircularArc).SweepAngle);

            elementArray.Add(backArc);
            elementArray.Add(aheadArc);
            return Helpers.CreateUnnestedProfileElement(new linear.ProfileComplex(elementArray.ToArray()));
        }


        /// <summary>
        /// Builds arc, tangent, arc for Arcs with ArcTangentArc. Arc radii come from the VC
        /// parameter magnitudes, and the connecting tangent is fixed by a signed linear length, a
        /// slope, or an end point from Length or EndPoint. A linear length is refined by repeated
        /// solving. Returns null if the solver fails or the length does not converge.
        /// </summary>
        private linear.ProfileElement GetGeometryReverseTransitionArcTangentArc()
        {
            //List to collect the complete profile
            List<linear.ProfileElement> elementArray = new List<linear.ProfileElement>();

            linear.ProfileCircularArc backArc = null;
            linear.ProfileCircularArc aheadArc = null;
            linear.ProfileLine tangentTransition = null;

            SCSTSCSFromAnyToAnyConstructor arcTangentArc = new SCSTSCSFromAnyToAnyConstructor(BackOffsetElement, AheadOffsetElement);
            // Magnitudes only, so the sign of the VC parameters never reaches this solver.
            arcTangentArc.ArcRadius1 = System.Math.Abs(BackVCParameter.Value);
            arcTangentArc.ArcRadius2 = System.Math.Abs(AheadVCParameter.Value);
            TangentParameter tangentParam = new TangentParameter();

            //Back and Ahead Element
            linear.LinearElement backEl, aheadEl, backExtendedEl, aheadExtendedEl;
            backEl = BackOffsetElement;
            aheadEl = AheadOffsetElement;
            backExtendedEl = Helpers.ExtendElement(backEl);
            aheadExtendedEl = Helpers.ExtendElement(aheadEl);

            linear.LinearElement back = null;
            // Straight elements are widened to ±100000 along (1, slope) through their start point.
            // Other element types use the Helpers extension.
            if (BackOffsetElement is linear.ProfileLine)
            {
                back = new linear.ProfileLine(BackOffsetElement.StartPoint.Coordinates, new DVector3d(1.0, (BackOffsetElement as linear.ProfileLine).Slope, 0.0), -100000, 100000);
            }
            else
            {
                back = backExtendedEl;
            }
            linear.LinearElement ahead = null;
            if (AheadOffsetElement is linear.ProfileLine)
            {
                ahead = new linear.ProfileLine(AheadOffsetElement.StartPoint.Coordinates, new DVector3d(1.0, (AheadOffsetElement as linear.ProfileLine).Slope, 0.0), -100000, 100000);
            }
            else
            {
                ahead = aheadExtendedEl;
            }

            DPoint3d startPt = new DPoint3d(this.StartPoint.Value.X, (back as linear.ProfileElement).GetYAtX(StartPoint.Value.X));
            DPoint3d endPt = DPoint3d.Zero;
            // The solver start sits on the widened back element at StartPoint X.
            arcTangentArc.StartPoint = startPt;
            bool createFromLength = false;
            // At most one of these branches applies, since all four kinds read the shared key 31
            // entry.
            if (null != LinearTransitionLength)
            {
                tangentParam.Type = TangentParameterType.LinearDistance;
                tangentParam.ParameterValue = LinearTransitionLength.Value;
                createFromLength = true;
            }
            else if (null != LinearTransitionSlope)
            {
                tangentParam.Type = TangentParameterType.Slope;
                // The grade is turned into an angle with Atan; a slope of 0.05 becomes about
                // 0.04996 radians.
                tangentParam.ParameterValue = System.Math.Atan(LinearTransitionSlope.Value);
            }
            else if (null != Length)
            {
                tangentParam.Type = TangentParameterType.LinearDistance;
                double endX = startPt.X;
                //This is because X can be increasing or Decreasing
                if (this.m_direction.Value == ReverseTransitionDirection.TowardsStartElementBeginPoint)
                {
                    endX -= Length.Value;
                }
                else
                {
                    endX += Length.Value;
                }
                endPt.X = endX;
                endPt.Y = (ahead as linear.ProfileElement).GetYAtX(endX);
                arcTangentArc.EndPoint = endPt;
            }
            else
            if (null != EndPoint)
            {
                endPt = new DPoint3d(this.EndPoint.Value.X, (ahead as linear.ProfileElement).GetYAtX(EndPoint.Value.X));
                tangentParam.Type = TangentParameterType.LinearDistance;
                arcTangentArc.EndPoint = endPt;
            }
            // Example: start (100, 10) and end (140, 12) give near point (120, 11). In the length
            // and slope modes endPt stays at the origin, so the midpoint lies halfway toward it.
            m_nearPoint = new DPoint3d((startPt.X + endPt.X) / 2, (startPt.Y + endPt.Y) / 2);
            if (m_nearPoint.X == 0.0 && m_nearPoint.Y == 0.0 && m_nearPoint.Z == 0.0)
            {
                m_nearPoint = new DPoint3d((startPt.X + endPt.X) / 2, (startPt.Y + endPt.Y) / 2);

            }
            arcTangentArc.NearPoint = m_nearPoint;
            arcTangentArc.ConnectingTangentParameter = tangentParam;

            // When the tangent is fixed by length, the solver's distance parameter is corrected by
            // the shortfall on each pass until the obtained projected length is within 1e-5, e.g.
            // requested 50 and obtained 48 adds 2. It stops after 50 passes and gives no result if
            // still outside that. All other modes exit after one pass.
            double excess = 1.0;
            int iCnt = 0;
            // Excess starts at 1.0 so the loop body runs at least once.
            while (System.Math.Abs(excess) > 0.00001 && iCnt < 50)
            {
                linear.LinearElement reverVC = arcTangentArc.GetSolution(true, false);
                if (reverVC == null)
                {
                    return null;
                }

                // Find pieces check the direction of beginning ..
                // We are going from back to ahead 
                linear.LinearElement[] subLinearElms = (reverVC as linear.LinearComplex).GetSubLinearElements();

                // Sub-elements are read in order: an optional leading arc, a required line, then
                // an optional trailing arc. A solution without either arc still maps, and the
                // missing arc stays null.
                int subLinearElmCount = 0;
                if (subLinearElms[subLinearElmCount] is linear.CircularArc)
                {
                    backArc = linear.ProfileCircularArc.Create1(subLinearElms[subLinearElmCount].StartPoint.Coordinates, subLinearElms[subLinearElmCount].EndPoint.Coordinates, (subLinearElms[subLinearElmCount] as linear.CircularArc).Radius, (subLinearElms[subLinearElmCount] as linear.CircularArc).SweepAngle);
                    subLinearElmCount++;
                }
                tangentTransition = new linear.ProfileLine(subLinearElms[subLinearElmCount].StartPoint.Coordinates, subLinearElms[subLinearElmCount].EndPoint.Coordinates);
                subLinearElmCount++;
                if (subLinearElmCount < subLinearElms.Length && subLinearElms[subLinearElmCount] is linear.CircularArc)
                {
                    aheadArc = linear.ProfileCircularArc.Create1(subLinearElms[subLinearElmCount].StartPoint.Coordinates, subLinearElms[subLinearElmCount].EndPoint.Coordinates, (subLinearElms[subLinearElmCount] as linear.CircularArc).Radius, (subLinearElms[subLinearElmCount] as linear.CircularArc).SweepAngle);
                    subLinearElmCount++;
                }

                // Only the length mode feeds the shortfall back into the solver; every other mode
                // sets excess to 0 and leaves after one pass.
                if (createFromLength)
                {
                    excess = LinearTransitionLength.Value - tangentTransition.ProjectedLength;
                    tangentParam.ParameterValue += excess;
                    arcTangentArc.ConnectingTangentParameter = tangentParam;
                }
                else
                {
                    excess = 0.0;
                }
                iCnt++;
            }
            // Checked after the loop because 50 passes can end with the excess still outside 1e-5.
            // Only the length mode can reach here with a non-zero excess.
            if (System.Math.Abs(excess) > 0.00001)
            {
                return null;
            }
            if (backArc != null)
            {
                elementArray.Add(backArc);
            }
            // The tangent is always included; each arc is added only when the solution had it.
            elementArray.Add(tangentTransition);
            if (aheadArc != null)
            {
                elementArray.Add(aheadArc);
            }

            return Helpers.CreateUnnestedProfileElement(new linear.ProfileComplex(elementArray.ToArray()));
        }

        /// <summary>
        /// GeometryReverseTransitionSpline
        /// </summary>
        /// <returns></returns>
        private linear.ProfileElement GetGeometryReverseTransitionSpline()
        {
            linear.LinearElement backEl, aheadEl, backExtendedEl, aheadExtendedEl;
            backEl = BackOffsetElement;
            aheadEl = AheadOffsetElement;
            backExtendedEl = Helpers.ExtendElement(backEl);
            aheadExtendedEl = Helpers.ExtendElement(aheadEl);

            linear.LinearElement back = null;
            if (BackOffsetElement is linear.ProfileLine)
            {
                back = new linear.ProfileLine(BackOffsetElement.StartPoint.Coordinates, new DVector3d(1.0, (BackOffsetElement as linear.ProfileLine).Slope, 0.0), -100000, 100000);
            }
            else
            {
                back = backExtendedEl;
            }
            linear.LinearElement ahead = null;
            if (AheadOffsetElement is linear.ProfileLine)
            {
                ahead = new linear.ProfileLine(AheadOffsetElement.StartPoint.Coordinates, new DVector3d(1.0, (AheadOffsetElement as linear.ProfileLine).Slope, 0.0), -100000, 100000);
            }
            else
            {
                ahead = aheadExtendedEl;
            }

            // Start Y comes from the widened back element, and end Y below comes from the widened
            // ahead element.
            DPoint3d startPt = new DPoint3d(this.StartPoint.Value.X, (back as linear.ProfileElement).GetYAtX(StartPoint.Value.X));
            // With key 31 holding a slope or signed length, no branch below sets endPt, so it
            // stays at the origin.
            DPoint3d endPt = DPoint3d.Zero;
            if (null != Length)
            {
                double endX = startPt.X;
                //This is because X can be increasing or Decreasing
                if (this.m_direction.Value == ReverseTransitionDirection.TowardsStartElementBeginPoint)
                {
                    endX -= Length.Value;
                }
                else
                {
                    endX += Length.Value;
                }
                endPt.X = endX;
                endPt.Y = (ahead as linear.ProfileElement).GetYAtX(endX);
            }
            else
            if (null != EndPoint)
            {
                endPt = new DPoint3d(this.EndPoint.Value.X, (ahead as linear.ProfileElement).GetYAtX(EndPoint.Value.X));
            }

            linear.ProfileElement backProf = back as linear.ProfileElement, aheadProf = ahead as linear.ProfileElement;
            // Slopes are read on the widened elements at the two end X values; they become the
            // cubic's end tangents.
            double backSlope = backProf.GetSlopeAtX(startPt.X);
            double aheadSlope = aheadProf.GetSlopeAtX(endPt.X);
            double strokingInterval = 1;
            return CreateSpline(startPt.X, startPt.Y, backSlope, endPt.X, endPt.Y, aheadSlope, strokingInterval);
        }

        /// <summary>
        /// Fits a cubic in local x (0 at startDistance) through the two levels with the two slopes,
        /// strokes it, and returns the points as a ProfileLineString. Example: start 100 at level
        /// 10, slope 0, to 110 at level 11, slope 0. Cuban gives a = -0.002, b = 0.03, c = 0, d =
        /// 10, so local x 5 gives Y 10.5 at world X 105.
        /// </summary>
        private linear.ProfileElement CreateSpline(double startDistance, double startLevel, double startSlope, double endDistance, double endLevel, double endSlope, double strokingInterval)
        {
            double a, b, c, d;
            a = b = c = d = 0;
            // Signed span; it is the local x of the end point handed to Cuban and the length of
            // the stroked line.
            double distance = endDistance - startDistance;

            Cuban(0.0, startLevel, startSlope, distance, endLevel, endSlope, out a, out b, out c, out d);

            // Strokes a horizontal line that starts at startDistance with length distance. Each
            // stroked point's DistanceAlong becomes the local x fed to the cubic, and
            // startDistance is added back for world X.
            linear.LinearPointCollection points = linear.Line.Create2(new DPoint3d(startDistance, 0.0), 0, distance).StrokeByStep(strokingInterval);
            // Fewer than two stroked points cannot form a line string, so null is returned and the
            // symmetrical parabola path ends up with no elements.
            if (points.Count <= 1)
            {
                return null;
            }
            DPoint3d[] arr = new DPoint3d[points.Count];
            int count = 0;
            foreach (linear.LinearPoint p in points)
            {
                double x = p.DistanceAlong;
                arr[count].X = x + startDistance;
                // Only X and Y are filled; Z stays at the array default of 0.
                arr[count].Y = a * x * x * x + b * x * x + c * x + d;
                count++;
            }
            return new linear.ProfileLineString(arr);
        }

        /// <summary>
        /// Solves y = a·x³ + b·x² + c·x + d through (x1, y1) with slope g1 and (xn, yn) with slope
        /// gn. a comes from the end-slope condition, b from the slope difference, c from the chord
        /// slope, and d averages the fits at both ends. Example: (0, 10, slope 0) to (10, 11, slope
        /// 0) gives a = -0.002, b = 0.03, c = 0, d = 10, and y(10) = -2 + 3 + 10 = 11.
        /// </summary>
        private static void Cuban(double x1, double y1, double g1, double xn, double yn, double gn, out double a, out double b, out double c, out double d)
        {
            double EPSILON = 0.001;
            double dx = xn - x1;
            double dy = yn - y1;
            double dg = gn - g1;

            // Ends closer than 0.001 in X would divide by almost zero, so all four coefficients
            // are left at zero.
            if (Math.Abs(dx) < EPSILON)
            {
                a = b = c = d = 0;
                return;
            }

            // When the two slopes match within 0.001 and the chord slope is within 0.001 of the
            // start slope, a straight line with slope g1 through the start is returned.
            if (Math.Abs(dg) < EPSILON && Math.Abs(dy / dx - g1) < EPSILON)
            {
                // When both slopes agree within 0.001 and the chord slope is within 0.001 of g1,
                // the cubic becomes a straight line y = g1·x + (y1 − g1·x1).
                a = 0;
                b = 0;
                c = g1;
                d = y1 - c * x1;
                return;
            }

            // Example with x1 0, dx 10, dy 1, g1 = gn = 0: a = (−0.2 + 0) / 100 = −0.002.
            a = (-2 * dy / dx + (g1 + gn)) / (dx * dx);
            b = (dg / dx - 3 * a * (x1 + xn)) / 2;
            c = dy / dx - b * (x1 + xn) - a * (x1 * x1 + xn * xn + x1 * xn);
            // d is the mean of the values needed to pass through each end, so both end conditions
            // hold for an exact cubic.
            d = (y1 + yn - a * (x1 * x1 * x1 + xn * xn * xn) - b * (x1 * x1 + xn * xn) - c * (x1 + xn)) / 2;
        }

        /// <summary>
        /// Retrieves a logger instance. Internally lazy initialized.
        /// </summary>
        private RalmeNo.Logger Log
        {
            // The first read builds a Logger named after the runtime type and stores it in
            // m_logger. Later reads return that instance, and the nested classes share it through
            // their Log properties.
            get
            {
                if (m_logger != null)
                {
                    return m_logger;
                }
                return m_logger = new RalmeNo.Logger(GetType().ToString());
            }
        }
        #endregion

        #region ParaTangentParaGenerator
        /// <summary>
        /// Implements the construction of the profile reverse curves made out of two parabolas and a tangent that will be used as a generation helper 
        ///  of the ProfileReverseTransitionRule.
        /// </summary>
        private class ParaTangentParaGenerator
        {
            #region Fields
            /// <summary>
            /// A reference to the source rule.
            /// </summary>
            protected readonly ProfileReverseTransitionRule m_owner;
            #endregion

            #region Constructors
            /// <summary>
            /// Constructor.
            /// </summary>
            /// <param name="owner">the profile reverse transition rule that calls this class.</param>
            internal ParaTangentParaGenerator(ProfileReverseTransitionRule owner)
            {
                // The forwarding properties below all read through this owner, so
                // BackOffsetElement and AheadOffsetElement are recomputed by the rule on every
                // access.
                m_owner = owner;
            }
            #endregion

            #region Properties
            /// <summary>
            /// Retrieves a logger instance. Internally lazy initialized.
            /// </summary>
            private RalmeNo.Logger Log { get { return m_owner.Log; } }
            
            private linear.ProfileElement BackOffsetElement { get { return m_owner.BackOffsetElement; } }
            private linear.ProfileElement AheadOffsetElement { get { return m_owner.AheadOffsetElement; } }
            private PointEntry StartPoint { get { return m_owner.StartPoint; } }
            private PointEntry EndPoint { get { return m_owner.EndPoint; } }
            private VerticalCurveParameterEntry BackVCParameter { get { return m_owner.BackVCParameter; } }
            private VerticalCurveParameterEntry AheadVCParameter { get { return m_owner.AheadVCParameter; } }
            private DistanceEntry Length { get { return m_owner.Length; } }
            /// <summary>
            /// Named like a field, but it is a property that returns the owner's current direction
            /// option.
            /// </summary>
            private OptionEntry<ReverseTransitionDirection> m_direction { get { return m_owner.m_direction; } }
            /// <summary>
            /// Signed linear transition length from the owner; non-null only when key 31 holds a
            /// SignedDistanceEntry.
            /// </summary>
            private SignedDistanceEntry LinearTransitionLength { get { return m_owner.LinearTransitionLength; } }
            private SlopeEntry LinearTransitionSlope { get { return m_owner.LinearTransitionSlope; } }
            #endregion

            #region Methods
            /// <summary>
            /// Given a profile element, representing a line projected from a transition, calculates a point at a x distance 
            ///  that will make it's length equal to 'linearTransitionLength'.
            /// </summary>
            /// <param name="profileCurve">the reference profile curve element, where the point is going to be extended from.</param>
            /// <param name="aheadExtendedEl">the ahead element rarely a line, currently extended and/or projected for calculation purposes.</param>
            /// <param name="startPt">this is the starting point of the linear transition.</param>
            /// <param name="currentEndPt">the refence end point.</param>
            /// <param name="aheadRadius">the ahead radius to calculate the parabolic reverse transition.</param>
            /// <param name="linearTransitionLength">the projected length of the resulting linear transition.</param>
            /// <param name="isForward">True if the direction of this new line will be the same as that of the start point to the current end point.</param>
            /// <param name="endPt">this is the calculated linear transition end point.</param>
            /// <returns>True if the end point was able to be calculated false otherwise.</returns>
            private static bool CalculateEndPointForReverseParabolaAndLength(linear.ProfileElement profileCurve, linear.ProfileElement aheadExtendedEl, DPoint3d startPt, DPoint3d currentEndPt, double aheadRadius, double linearTransitionLength, bool isForward, out DPoint3d endPt)
            {
                // Searches along the ahead element for the end X at which a parabola touching the
                // ahead element there gives a tangent line to profileCurve of the wanted projected
                // length. Tolerance is the library distance tolerance divided by 100, with at most
                // 50 passes. endPt is always set to the last point tried, and the return value
                // says whether the search converged.
                var distTolerance = linear.ComparisonHelpers.GetDistanceTolerance()/100;
                double excess = 1.0;
                double valBack = 0.0;
                // valBack records the last X where the line came out too short or could not be
                // built; valAhead records the last X where it came out too long. NaN means no
                // too-long point has been seen yet.
                double valAhead = double.NaN;
                int iCnt = 0;
                var tempEnd = currentEndPt;
                while (System.Math.Abs(excess) > distTolerance && iCnt < 50)
                {
                    linear.ProfileElement[] tangentLine = new linear.ProfileElement[0];
                    // A parabola tangent to the ahead element at the trial end point and aimed
                    // back toward startPt, with the given radius.
                    var p = linear.ProfileParabolaConstructor.CreateTangentParabola(aheadExtendedEl, tempEnd, startPt, aheadRadius);

                    if (p.Length > 0)
                    {
                        // Argument order follows the direction: profileCurve first when forward,
                        // the parabola first otherwise.
                        var t = !isForward ? linear.ProfileLineConstructor.CreateLineTangentToTwoElements(p[0], profileCurve) : linear.ProfileLineConstructor.CreateLineTangentToTwoElements(profileCurve, p[0]);
                        tangentLine = t;
                    }

                    // No tangent line: step by half the target length (negated when backward) and
                    // record the point as the too-short bound.
                    if (tangentLine.Length == 0)
                    {
                        excess = linearTransitionLength * 0.5;
                        if (!isForward)
                        {
                            excess = -excess;
                        }

                        valBack = tempEnd.X;
                    }
                    else
                    {
                        // The step is half the shortfall; for example, target 40 and obtained 36
                        // give +2 forward and −2 backward. Whatever the direction, a too-short
                        // line sets valBack and a too-long one sets valAhead.
                        excess = (linearTransitionLength - tangentLine[0].ProjectedLength) * 0.5;
                        if (!isForward)
                        {
                            excess = -excess;
                        }

                        if (excess < 0)
                        {
                            if (isForward)
                            {
                                valAhead = tempEnd.X;
                            }
                            else
                            {
                                valBack = tempEnd.X;
                            }
                        }
                        else
                        {
                            if (isForward)
                            {
                                valBack = tempEnd.X;
                            }
                            else
                            {
                                valAhead = tempEnd.X;
                            }
                        }
                    }
                    // Until a too-long point has been seen, the trial point moves by the step.
                    // After that it bisects the two bounds; for example, bounds at X 100 and 102
                    // give the next try at 101.
                    var locationTryEnd = tempEnd.X + excess;
                    if (!double.IsNaN(valAhead))
                    {
                        locationTryEnd = .5 * (valAhead + valBack);
                    }
                    // Once within tolerance the point is left as it is, so endPt is the point that
                    // met the tolerance.
                    if (System.Math.Abs(excess) > distTolerance)
                    {
                        tempEnd.X = locationTryEnd;
                        // Y is re-read from the ahead element so the trial point stays on it.
                        tempEnd.Y = aheadExtendedEl.GetYAtX(locationTryEnd);
                    }
                    iCnt++;
                }
                endPt = tempEnd;
                return System.Math.Abs(excess) <= distTolerance;
            }

            /// <summary>
            /// Works same as CalculateEndPointForReverseParabolaAndLength, * See *, but is used with profileComplexAheadExtendedEl
            /// </summary>
            /// <param name="profileCurve"></param>
            /// <param name="aheadExtendedEl"></param>
            /// <param name="startPt"></param>
            /// <param name="currentEndPt"></param>
            /// <param name="aheadRadius"></param>
            /// <param name="linearTransitionLength"></param>
            /// <param name="endPt"></param>
            /// <returns></returns>
            private static bool CalculateEndPointForReverseParabolaAndLengthForward(linear.ProfileElement profileCurve, linear.ProfileLineString aheadExtendedEl, DPoint3d startPt, DPoint3d currentEndPt, double aheadRadius, double linearTransitionLength, out DPoint3d endPt)
            {
                // Forward-only version of the same search. The ahead geometry is a line string,
                // and profileCurve always comes first when building the tangent line. A too-long
                // line sets valAhead and a too-short one sets valBack, and steps are taken toward
                // increasing X.
                var distTolerance = linear.ComparisonHelpers.GetDistanceTolerance()/100;
                double excess = 1.0;
                double valBack = 0.0;
                double valAhead = double.NaN;
                int iCnt = 0;
                var tempEnd = currentEndPt;
                while (System.Math.Abs(excess) > distTolerance && iCnt < 50)
                {
                    linear.ProfileElement[] tangentLine = new linear.ProfileElement[0];
                    linear.ProfileParabola[] p = linear.ProfileParabolaConstructor.CreateTangentParabola(aheadExtendedEl, tempEnd, startPt, aheadRadius);
                    if (p.Length > 0)
                    {
                        var t = linear.ProfileLineConstructor.CreateLineTangentToTwoElements(profileCurve, p[0]);
                        tangentLine = t;
                    }

                    if (tangentLine.Length == 0)
                    {
                        excess = linearTransitionLength * 0.5;
                        valBack = tempEnd.X;
                    }
                    else
                    {
                        // Half the shortfall. For example, target 40 with a 43-long line gives
                        // −1.5, so the point becomes the far bound.
                        excess = (linearTransitionLength - tangentLine[0].ProjectedLength) * 0.5;
                        if (excess < 0)
                        {
                            valAhead = tempEnd.X;
                        }
                        else
                        {
                            valBack = tempEnd.X;
                        }
                    }
                    var locationTryEnd = tempEnd.X + excess;
                    if (!double.IsNaN(valAhead))
                    {
                        locationTryEnd = .5 * (valAhead + valBack);
                    }
                    if (System.Math.Abs(excess) > distTolerance)
                    {
                        tempEnd.X = locationTryEnd;
                        tempEnd.Y = aheadExtendedEl.GetYAtX(locationTryEnd);
                    }
                    iCnt++;
                }
                endPt = tempEnd;
                return System.Math.Abs(excess) <= distTolerance;
            }

            /// <summary>
            /// Works same as CalculateEndPointForReverseParabolaAndLength, * See *, but is used with profileComplexAheadExtendedEl
            /// </summary>
            /// <param name="profileCurve"></param>
            /// <param name="aheadExtendedEl"></param>
            /// <param name="startPt"></param>
            /// <param name="currentEndPt"></param>
            /// <param name="aheadRadius"></param>
            /// <param name="linearTransitionLength"></param>
            /// <param name="endPt"></param>
            /// <returns></returns>
            private static bool CalculateEndPointForReverseParabolaAndLengthBackward(linear.ProfileElement profileCurve, linear.ProfileLineString aheadExtendedEl, DPoint3d startPt, DPoint3d currentEndPt, double aheadRadius, double linearTransitionLength, out DPoint3d endPt)
            {
                // Backward-only version of the same search. Steps are negated, so moving toward
                // lower X lengthens the line. A negative step therefore records the too-short
                // bound in valBack, and a positive one the too-long bound in valAhead.
                var distTolerance = linear.ComparisonHelpers.GetDistanceTolerance()/100;
                double excess = 1.0;
                double valBack = 0.0;
                double valAhead = double.NaN;
                int iCnt = 0;
                var tempEnd = currentEndPt;
                while (System.Math.Abs(excess) > distTolerance && iCnt < 50)
                {
                    linear.ProfileElement[] tangentLine = new linear.ProfileElement[0];
                    linear.ProfileParabola[] p = linear.ProfileParabolaConstructor.CreateTangentParabola(aheadExtendedEl, tempEnd, startPt, aheadRadius);
                    if (p.Length > 0)
                    {
                        // The parabola comes first here, matching the reversed travel direction.
                        var t = linear.ProfileLineConstructor.CreateLineTangentToTwoElements(p[0], profileCurve);
                        tangentLine = t;
                    }

                    if (tangentLine.Length == 0)
                    {
                        excess = -(linearTransitionLength * 0.5);
                        valBack = tempEnd.X;
                    }
                    else
                    {
                        excess = -((linearTransitionLength - tangentLine[0].ProjectedLength) * 0.5);
                        if (excess < 0)
                        {
                            valBack = tempEnd.X;
                        }
                        else
                        {
                            valAhead = tempEnd.X;
                        }
                    }
                    var locationTryEnd = tempEnd.X + excess;
                    if (!double.IsNaN(valAhead))
                    {
                        locationTryEnd = .5 * (valAhead + valBack);
                    }
                    if (System.Math.Abs(excess) > distTolerance)
                    {
                        tempEnd.X = locationTryEnd;
                        tempEnd.Y = aheadExtendedEl.GetYAtX(locationTryEnd);
                    }
                    iCnt++;
                }
                endPt = tempEnd;
                return System.Math.Abs(excess) <= distTolerance;
            }

            /// <summary>
            /// Works same as CalculateEndPointForReverseParabolaAndLength, * See *, but is used with linetangentLength
            /// </summary>
            /// <param name="profileCurve"></param>
            /// <param name="aheadExtendedEl"></param>
            /// <param name="startPt"></param>
            /// <param name="currentEndPt"></param>
            /// <param name="linearTransitionLength"></param>
            /// <param name="isForward"></param>
            /// <param name="endPt"></param>
            /// <returns></returns>
            private static bool CalculateEndPointForReverseParabolaAndLength(linear.ProfileElement profileCurve, linear.ProfileElement aheadExtendedEl, DPoint3d startPt, DPoint3d currentEndPt, double linearTransitionLength, bool isForward, out DPoint3d endPt)
            {
                // Version without an ahead parabola. At each trial end point it builds lines
                // tangent to profileCurve through that point with the signed length (negated when
                // backward). Each line's end is trimmed or extended to the trial point by vertical
                // projection, and the first one kept is measured. Stepping, bracketing and
                // tolerance follow the radius version.
                var distTolerance = linear.ComparisonHelpers.GetDistanceTolerance()/100;
                double excess = 1.0;
                double valBack = 0.0;
                double valAhead = double.NaN;
                int iCnt = 0;
                var tempEnd = currentEndPt;
                while (System.Math.Abs(excess) > distTolerance && iCnt < 50)
                {
                    linear.ProfileElement[] tangentLine = new linear.ProfileElement[0];
                    var tangentLines = new List<linear.ProfileElement>();
                    double len = isForward ? linearTransitionLength : -linearTransitionLength;
                    // The signed length tells the constructor which side of the curve to search
                    // from the trial point.
                    linear.ProfileElement[] t = linear.ProfileLineConstructor.CreateTangentLineWithLength(profileCurve, tempEnd, len);
                    foreach (var item in t)
                    {
                        // Candidates whose end cannot be moved to the trial point come back null
                        // and are dropped.
                        var l = item.ExtendOrTrimEndByPointByVerticalProjection(tempEnd);
                        if (l != null)
                        {
                            tangentLines.Add(l);
                        }
                    }
                    tangentLine = tangentLines.ToArray();


                    if (tangentLine.Length == 0)
                    {
                        excess = linearTransitionLength * 0.5;
                        if (!isForward)
                        {
                            excess = -excess;
                        }

                        valBack = tempEnd.X;
                    }
                    else
                    {
                        excess = (linearTransitionLength - tangentLine[0].ProjectedLength) * 0.5;
                        if (!isForward)
                        {
                            excess = -excess;
                        }
                        if (excess < 0)
                        {
                            if (isForward)
                            {
                                valAhead = tempEnd.X;
                            }
                            else
                            {
                                valBack = tempEnd.X;
                            }
                        }
                        else
                        {
                            if (isForward)
                            {
                                valBack = tempEnd.X;
                            }
                            else
                            {
                                valAhead = tempEnd.X;
                            }
                        }
                    }

                    var locationTryEnd = tempEnd.X + excess;
                    if (!double.IsNaN(valAhead))
                    {
                        locationTryEnd = .5 * (valAhead + valBack);
                    }
                    if (System.Math.Abs(excess) > distTolerance)
                    {
                        tempEnd.X = locationTryEnd;
                        tempEnd.Y = aheadExtendedEl.GetYAtX(locationTryEnd);
                    }
                    iCnt++;
                }

                endPt = tempEnd;
                return System.Math.Abs(excess) <= distTolerance;
            }

            /// <summary>
            /// Constructs a parabola from the back element followed by a tangent towards the ahead element.
            /// </summary>
            private IList<linear.ProfileElement> ParabolaTangent(linear.ProfileElement backExtendedEl, linear.ProfileElement aheadExtendedEl, double backRadius, DPoint3d startPt, DPoint3d endPt, bool isForward)
            {
                // Builds a back parabola tangent to the back element at startPt, plus a straight
                // tangent that reaches the ahead element. The result is the parabola then the line
                // when forward, and the line then the parabola when backward. Any failed step
                // returns an empty list, never null.
                var elements = new List<linear.ProfileElement>();

                linear.ProfileParabola[] backSag = null;
                linear.ProfileElement[] tangentLinetangent = null;

                DPoint3d startPtTemp = DPoint3d.Zero, endPtTemp = DPoint3d.Zero, endPtTempBack = DPoint3d.Zero, endPtTempAhead = DPoint3d.Zero;

                linear.ProfileElement backExtendedP = backExtendedEl;
                linear.ProfileElement aheadExtendedP = aheadExtendedEl;
                // Line strings are replaced by 1e6-long lines with the local slope through the
                // start or end point.
                if (backExtendedEl is linear.ProfileLineString)
                {
                    backExtendedP = new linear.ProfileLine(startPt, backExtendedEl.GetSlopeAtX(startPt.X), 1000000);
                }
                if (aheadExtendedEl is linear.ProfileLineString)
                {
                    aheadExtendedP = new linear.ProfileLine(endPt, aheadExtendedEl.GetSlopeAtX(endPt.X), 1000000);
                }

                // A signed 1e6 length lets the tangent-line constructors search far enough in the
                // travel direction.
                double linearTransitionLong = isForward ? 1.0e6 : -1.0e6;

                // The parabola starts tangent to the back element at startPt, heads toward endPt,
                // and takes the signed radius it was given.
                backSag = linear.ProfileParabolaConstructor.CreateTangentParabola(backExtendedP, startPt, endPt, backRadius);
                if (backSag.Length == 0)
                {
                    return elements;
                }

                int segment = 0;
                linear.LinearElement trimmed;
                double slopeB;

                linear.LinearIntersectionCollection intersections;
                // With a fixed slope, a far point at start X ± 1e6 is used to find a line tangent
                // to the parabola with that slope. The first crossing of that line with the ahead
                // element becomes the end point.
                if (null != LinearTransitionSlope)
                {
                    endPt.X = startPt.X + linearTransitionLong;
                    slopeB = LinearTransitionSlope.Value;
                    var lines = linear.ProfileLineConstructor.CreateTangentLineWithDirection(backSag[0], endPt, slopeB);
                    tangentLinetangent = lines;
                    if (tangentLinetangent.Length == 0)
                    {
                        return elements;
                    }

                    startPtTemp = tangentLinetangent[0].StartPoint.Coordinates;
                    // The profile element is the ahead geometry. its extended if a line.
                    intersections = tangentLinetangent[0].Intersect(aheadExtendedP);
                    if (intersections.Count == 0)
                    {
                        return elements;
                    }
                    // NOTE: We cannot be sure if the projection point matches the parabola curvature of the ahead
                    // element however as long as the resulting line containing this two points does not have a point of 
                    // inflexion on the back sag, we can continue construction without much worry.
                    endPt = intersections.Item(0).PointOn1.Coordinates;
                }
                else if (null != LinearTransitionLength)
                {
                    // With a fixed tangent length, the end point is searched so that the line
                    // tangent to the parabola through it has that projected length; failure gives
                    // an empty list.
                    if (!CalculateEndPointForReverseParabolaAndLength(backSag[0], aheadExtendedP, startPt, endPt, LinearTransitionLength.Value, isForward, out endPt))
                    {
                        return elements;
                    }
                }

                // The final tangent line is rebuilt from the parabola through the settled end
                // point. Any line found in the slope branch is replaced here.
                var lineTangentTemp = linear.ProfileLineConstructor.CreateTangentLineWithLength(backSag[0], endPt, linearTransitionLong);
                tangentLinetangent = lineTangentTemp;

                if (tangentLinetangent.Length == 0)
                {
                    return elements;
                }
                startPtTemp = tangentLinetangent[0].StartPoint.Coordinates;
                endPtTemp = tangentLinetangent[0].EndPoint.Coordinates;
                if (tangentLinetangent.Length == 2)
                {
                    endPtTempBack = tangentLinetangent[1].StartPoint.Coordinates;
                    endPtTempAhead = tangentLinetangent[1].EndPoint.Coordinates;
                }
                segment = 0;
                // Up to two tangent candidates come back. If the first runs toward increasing X it
                // is kept as segment 0; otherwise the second, when present, is kept as segment 1.
                // The kept line is rebuilt between its tangency point and endPt in increasing X
                // order.
                if (isForward)
                {
                    if (startPtTemp.X < endPtTemp.X)
                    {
                        segment = 0;
                        tangentLinetangent[0] = new linear.ProfileLine(startPtTemp, endPt);
                    }
                    else
                    {
                        if (tangentLinetangent.Length == 2)
                        {
                            segment = 1;
                            tangentLinetangent[1] = new linear.ProfileLine(endPtTempBack, endPt);
                        }
                    }
                }
                else
                {
                    if (startPtTemp.X < endPtTemp.X)
                    {
                        segment = 0;
                        tangentLinetangent[0] = new linear.ProfileLine(endPt, startPtTemp);
                    }
                    else
                    {
                        if (tangentLinetangent.Length == 2)
                        {
                            segment = 1;
                            tangentLinetangent[1] = new linear.ProfileLine(endPt, endPtTempBack);
                        }
                    }
                }

                trimmed = null;
                //ExtendLinearElementByPoint to extend line or parabola
                if (segment == 0)
                {
                    if (isForward)
                    {
                        if (startPtTemp.X < backSag[0].StartPoint.Coordinates.X)
                        {
                            return elements;
                        }
                        var startNoZ = new DPoint3d(startPtTemp.X, startPtTemp.Y, 0);
                        trimmed = backSag[0].ExtendOrTrimEndByPoint(startNoZ);
                    }
                    else
                    {
                        if (startPtTemp.X > backSag[0].EndPoint.Coordinates.X)
                        {
                            return elements;
                        }
                        var startNoZ = new DPoint3d(startPtTemp.X, startPtTemp.Y, 0);
                        trimmed = backSag[0].ExtendOrTrimBeginByPoint(startNoZ);
                    }
                }
                else if (segment == 1)
                {
                    if (isForward)
                    {
                        if (endPtTempBack.X < backSag[0].StartPoint.Coordinates.X)
                        {
                            return elements;
                        }
                        var startNoZ = new DPoint3d(endPtTempBack.X, endPtTempBack.Y, 0);
                        trimmed = backSag[0].ExtendOrTrimEndByPoint(startNoZ);
                    }
                    else
                    {
                        if (endPtTempBack.X > backSag[0].EndPoint.Coordinates.X)
                        {
                            return elements;
                        }
                        var startNoZ = new DPoint3d(endPtTempBack.X, endPtTempBack.Y, 0);
                        trimmed = backSag[0].ExtendOrTrimBeginByPoint(startNoZ);
                    }
                }

                if (trimmed == null)
                {
                    return elements;
                }

                // The forward order is parabola then line; the backward order below is line then
                // parabola, so the list always runs toward increasing X.
                if (isForward)
                    elements.Add(trimmed as linear.ProfileParabola);

                elements.Add(tangentLinetangent[segment]);


                if (!isForward)
                    elements.Add(trimmed as linear.ProfileParabola);
                return elements;
            }

            /// <summary>
            /// Evaluates solution that connects a back and ahead profile element, that is a line or a parabola that has a tangent transition between them.
            /// </summary>
            /// <param name="backRadius">the radius of the back.</param>
            /// <param name="context">the argument context that hods the arguments needed to complete the calculation.</param>
            private IList<linear.ProfileElement> EvaluateParabolaTangent(double backRadius, GenerateContext context)
            {
                // Tries the back radius as a positive value first, then as a negative one, and
                // returns the first non-empty list. When both fail, the second, empty list is
                // returned, not null.
                IList<linear.ProfileElement> elements;
                elements = ParabolaTangent(context.BackOffsetExtendAP, context.AheadOffsetExtendAP, System.Math.Abs(backRadius), context.StartPointStartElement, context.EndPointEndElement, context.IsForward);
                if (elements != null && elements.Count > 0)
                {
                    return elements;
                }

                elements = ParabolaTangent(context.BackOffsetExtendAP, context.AheadOffsetExtendAP, -System.Math.Abs(backRadius), context.StartPointStartElement, context.EndPointEndElement, context.IsForward);
                if (elements != null && elements.Count > 0)
                {
                    return elements;
                }

                return elements;
            }

            /// <summary>
            /// Straight-only transition, used when both VC parameters are under 1e-3 in magnitude.
            /// The end comes from the slope, from the signed linear length or Length (start X plus
            /// or minus the value, Y on the ahead element), or else from the context end point.
            /// Example: start X 100 with Length 30, backward, gives a line from X 70 to 100.
            /// </summary>
            private IList<linear.ProfileElement> Tangent(GenerateContext context)
            {
                var elements = new List<linear.ProfileElement>();

                linear.ProfileElement lineTangent = null;
                linear.ProfileElement aheadExteded = context.AheadOffsetExtendAP;
                DPoint3d pointStart = context.StartPointStartElement;
                DPoint3d pointEnd = context.EndPointEndElement;

                // actually it is unlikely the ahead element is extended is going have effect in the intersection
                // processing ...
                if (aheadExteded is linear.ProfileLineString)
                {
                    // An ahead line string is replaced by a 1e6-long line with its local slope at
                    // the context end point before any intersection.
                    aheadExteded = new linear.ProfileLine(pointEnd, aheadExteded.GetSlopeAtX(pointEnd.X), 1.0e6);
                }

                if (null != LinearTransitionSlope)
                {
                    double slope = LinearTransitionSlope.Value;
                    // The slope line is tried first toward +1e6 and, if it misses the ahead
                    // element, toward −1e6; no crossing either way gives an empty list.
                    lineTangent = new linear.ProfileLine(pointStart, slope, 1.0e6);
                    var intersections = lineTangent.Intersect(aheadExteded);
                    if (intersections.Count == 0)
                    {
                        lineTangent = new linear.ProfileLine(pointStart, slope, -1.0e6);
                        intersections = lineTangent.Intersect(aheadExteded);
                        if (intersections.Count == 0)
                        {
                            return elements;
                        }
                    }
                    pointEnd = intersections.Item(0).PointOn1.Coordinates;
                    // The line is always built from the lower X point to the higher one.
                    if (pointStart.X < pointEnd.X)
                    {
                        lineTangent = new linear.ProfileLine(pointStart, pointEnd);
                    }
                    else
                    {
                        lineTangent = new linear.ProfileLine(pointEnd, pointStart);
                    }
                }
                else
                if (null != LinearTransitionLength)
                {
                    if (context.IsForward)
                    {
                        // The signed value is added forward and subtracted backward. A negative
                        // length therefore flips the side of the start on which the end lands.
                        pointEnd.X = pointStart.X + LinearTransitionLength.Value;
                    }
                    else
                    {
                        pointEnd.X = pointStart.X - LinearTransitionLength.Value;
                    }
                    pointEnd.Y = aheadExteded.GetYAtX(pointEnd.X);
                    pointEnd.Z = 0.0;
                    if (context.IsForward)
                    {
                        lineTangent = new linear.ProfileLine(pointStart, pointEnd);
                    }
                    else
                    {
                        lineTangent = new linear.ProfileLine(pointEnd, pointStart);
                    }
                }
                else
                if (null != Length)
                {
                    if (context.IsForward)
                    {
                        pointEnd.X = pointStart.X + Length.Value;
                    }
                    else
                    {
                        pointEnd.X = pointStart.X - Length.Value;
                    }
                    pointEnd.Y = aheadExteded.GetYAtX(pointEnd.X);
                    pointEnd.Z = 0.0;
                    if (context.IsForward)
                    {
                        lineTangent = new linear.ProfileLine(pointStart, pointEnd);
                    }
                    else
                    {
                        lineTangent = new linear.ProfileLine(pointEnd, pointStart);
                    }
                }
                else
                {
                    // With no slope or length, the context end point is used; the context leaves
                    // it as the undefined point when neither Length nor EndPoint is set.
                    lineTangent = context.IsForward ? new linear.ProfileLine(pointStart, pointEnd) : new linear.ProfileLine(pointEnd, pointStart);
                }

                // A zero-length line yields an empty list, which Generate turns into null.
                if (lineTangent.Length == 0) { return elements; }

                elements.Add(lineTangent as linear.ProfileLine);

                return elements;
            }
            #endregion
            /// <summary>
            /// Evaluates solutions that connect a back and ahead profile element, that are both parabolas, using a tangent between them.
            /// </summary>
            internal class ParabolaTangentParabolaEvaluator
            {
                #region Fields
                /// <summary>
                /// A reference to the source generator.
                /// </summary>
                private readonly ParaTangentParaGenerator m_owner;
                #endregion

                #region Properties
                /// <summary>
                /// Retrieves an optional linear transition length entry
                /// </summary>
                private SignedDistanceEntry LinearTransitionLength { get { return m_owner.LinearTransitionLength; } }
                /// <summary>
                /// Retrieves an optional linear transition slope entry.
                /// </summary>
                private SlopeEntry LinearTransitionSlope { get { return m_owner.LinearTransitionSlope; } }
                /// <summary>
                /// Retrieves a reference to a logger.
                /// </summary>
                private RalmeNo.Logger Log { get { return m_owner.Log; } }
                #endregion

                #region Constructors
                /// <summary>
                /// Constructor.
                /// </summary>
                /// <param name="owner">the generator instance.</param>
                internal ParabolaTangentParabolaEvaluator(ParaTangentParaGenerator owner)
                {
                    // The owner is the generator, so the entry accessors and Log below reach the
                    // rule through it.
                    m_owner = owner;
                }
                #endregion

                #region Methods
                /// <summary>
                /// From the the available ProfileReverseTransitionRule information constructs and evaluates a result governed by
                ///  the back and ahead radii.
                /// </summary>
                internal IList<linear.ProfileElement> EvaluateParabolaTangentParabola(double backRadius, double aheadRadius)
                {
                    // One context is initialized per evaluation and reused for all four sign
                    // tries, so the offset geometry is computed once here.
                    var context = new ParabolaTangentParabolaEvaluator.ParabolaTangentParabolaGenerateContext(m_owner);
                    context.Initialize();

                    IList<linear.ProfileElement> reverseTransitionElems = null;
                    // Sign pairs are tried in a fixed order: opposite signs first (back negative,
                    // then back positive), then both negative, then both positive. The first
                    // non-empty result wins, and null comes back when all four fail.
                    foreach( var t in new [] { 
                        new Tuple<double, double>(-System.Math.Abs(backRadius), System.Math.Abs(aheadRadius)), 
                        new Tuple<double, double>(System.Math.Abs(backRadius), -System.Math.Abs(aheadRadius)),
                        new Tuple<double, double>(-System.Math.Abs(backRadius), -System.Math.Abs(aheadRadius)),
                        new Tuple<double, double>(System.Math.Abs(backRadius), System.Math.Abs(aheadRadius)) }) {
                        reverseTransitionElems = ParabolaTangentParabola(t.Item1, t.Item2, context);
                        if (reverseTransitionElems != null && reverseTransitionElems.Count > 0)
                        {
                            return reverseTransitionElems;
                        }
                    }
                    return null;
                }

                /// <summary>
                /// From the the available ProfileReverseTransitionRule information constructs and evaluates a result governed by
                ///  the back and ahead radii.
                /// </summary>
                private IList<linear.ProfileElement> ParabolaTangentParabola(double backRadius, double aheadRadius, ParabolaTangentParabolaEvaluator.ParabolaTangentParabolaGenerateContext context)
                {
                    // Builds back parabola, optional tangent line and ahead parabola for one sign
                    // pair. The end point comes from the context, or from a search when a linear
                    // length or slope is set. Any failure returns the list empty.
                    var elems = new List<linear.ProfileElement>();

                    var endPt = context.EndPointEndElement;

                    linear.LinearPoint backPoint = null;
                    linear.ProfileParabola[] sag1 = null, sag2 = null;
                    linear.ProfileElement[] tangentLine = null;

                    Func<bool> processBack = () =>
                    {
                        // processBack finds the back point at start X, fills in a provisional end
                        // point if the context has none, and fits sag1 tangent to the back
                        // element's tangent line at the start. Example: start X 100 with radii 300
                        // and −200, forward, gives a provisional end X of 600 at the start Y.
                        backPoint = context.BackOffsetExtendAP.GetPointAtX(context.StartPointStartElement.X);
                        if (backPoint == null) { return false; }
                        if (RalmeNo.Geometry.Helper.IsPointUndefined(endPt))
                        {
                            if (context.IsForward)
                                endPt = new DPoint3d(context.StartPointStartElement.X + (System.Math.Abs(backRadius) + System.Math.Abs(aheadRadius)), context.StartPointStartElement.Y, 0);
                            else
                                endPt = new DPoint3d(context.StartPointStartElement.X - (System.Math.Abs(backRadius) + System.Math.Abs(aheadRadius)), context.StartPointStartElement.Y, 0);
                        }

                        // An effectively unbounded line along the back tangent at the start, so
                        // the parabola fit does not depend on where the back element ends.
                        linear.ProfileLine backProfileLineFromPoint = new linear.ProfileLine(context.StartPointStartElement, backPoint.TangentVector, -1.0e6, 1.0e6);
                        sag1 = linear.ProfileParabolaConstructor.CreateTangentParabola(backProfileLineFromPoint, context.StartPointStartElement, endPt, backRadius);

                        return sag1.Length != 0;
                    };

                    Func<List<linear.ProfileElement>> accumTangent = () => {
                        // A computed but empty sag2 means there is nothing to join.
                        if (sag2 != null && sag2.Length == 0) { return elems; }

                        // We need to determine direction for proper indexing ...
                        linear.ProfileElement trimmed = context.IsForward ? sag1[0] : sag2[0];
                        linear.ProfileElement trimmed2 = context.IsForward ? sag2[0] : sag1[0];
                        linear.ProfileElement trimmedLine = null;

                        if (trimmed == null || trimmed2 == null)
                        {
                            return elems;
                        }

                        if (tangentLine != null && tangentLine.Length != 0)
                        {
                            // With two candidate lines, the one kept depends on whether the first
                            // runs toward lower X and on the direction.
                            if (tangentLine.Length == 2)
                            {
                                var t0 = tangentLine[0];
                                var t1 = tangentLine[1];

                                if (t0.StartPoint.Coordinates.X > t0.EndPoint.Coordinates.X)
                                {
                                    trimmedLine = context.IsForward ? t1 : t0;
                                }
                                else
                                {
                                    trimmedLine = context.IsForward ? t0 : t1;
                                }
                            }
                            else
                            {
                                trimmedLine = tangentLine[0];
                            }


                            // The line is normalized to increasing X before the range checks.
                            if (trimmedLine.StartPoint.Coordinates.X > trimmedLine.EndPoint.Coordinates.X)
                            {
                                trimmedLine = new linear.ProfileLine(trimmedLine.EndPoint.Coordinates, trimmedLine.StartPoint.Coordinates);
                            }

                            // The line must lie between the first parabola's start and the second
                            // parabola's end. Each parabola is then cut by vertical projection to
                            // meet the line.
                            if (trimmedLine.StartPoint.Coordinates.X < trimmed.StartPoint.Coordinates.X ||
                                    trimmedLine.EndPoint.Coordinates.X > trimmed2.EndPoint.Coordinates.X)
                            {
                                return elems;
                            }

                            trimmed = trimmed.ExtendOrTrimEndByPointByVerticalProjection(trimmedLine.StartPoint.Coordinates);
                            trimmed2 = trimmed2.ExtendOrTrimBeginByPointByVerticalProjection(trimmedLine.EndPoint.Coordinates);
                        }

                        if (trimmed == null || trimmed2 == null)
                        {
                            return elems;
                        }
                        // Rejects results where the first parabola ends past the second's start by
                        // more than the distance tolerance, that is, where the pieces overlap.
                        if (trimmed.EndPoint.Coordinates.X - linear.ComparisonHelpers.DISTANCE_TOLERANCE > trimmed2.StartPoint.Coordinates.X)
                        {
                            return elems;
                        }

                        // The list always reads first parabola, optional line, second parabola in
                        // increasing X order.
                        elems.Add(trimmed);
                        if (trimmedLine != null)
                        {
                            elems.Add(trimmedLine);
                        }

                        elems.Add(trimmed2);
                        return elems;
                    };

                    if (null != LinearTransitionLength)
                    {
                        // A zero linear length means the two parabolas meet directly, with sag2
                        // fitted tangent to both sag1 and the ahead element.
                        if (LinearTransitionLength.Value == 0)
                        {
                            if (!processBack()) { return elems; }

                            sag2 = linear.ProfileParabolaConstructor.CreateTangentParabolaTwoElementsByRadius(sag1[0], context.AheadOffsetExtendAP, aheadRadius);

                            if (sag2 == null || sag2.Length == 0) { return elems; }

                            // If two solutions come back and the first lies on the wrong side of
                            // sag1 (ending before sag1 starts when forward, or after sag1 ends
                            // when backward), the second is used.
                            if (sag2.Length == 2 && (context.IsForward && sag2[0].EndPoint.Coordinates.X < sag1[0].StartPoint.Coordinates.X || !context.IsForward && sag2[0].EndPoint.Coordinates.X > sag1[0].EndPoint.Coordinates.X))
                            {
                                sag2[0] = sag2[1];
                            }
                            // sag1 is cut to meet sag2. tangentLine stays null, so accumTangent
                            // returns just the two parabolas.
                            if (context.IsForward)
                            {
                                sag1[0] = sag1[0].ExtendOrTrimEndByPointByVerticalProjection(sag2[0].StartPoint.Coordinates) as linear.ProfileParabola;
                            }
                            else
                            {
                                sag1[0] = sag1[0].ExtendOrTrimBeginByPointByVerticalProjection(sag2[0].EndPoint.Coordinates) as linear.ProfileParabola;
                            }
                            return accumTangent();
                        }
                        else
                        {
                            if (!processBack()) { return elems; }

                            linear.ProfileLineString aeProfLimit = null;
                            // When the raw ahead offset profile is a complex of exactly one line
                            // string, that line string drives a direction-specific end point
                            // search. Otherwise the general search runs on the extended ahead
                            // element.
                            if (context.RawAheadOffsetElement != null && context.RawAheadOffsetElement is RalmeNo.LinearGeometry.ProfileComplex)
                            {
                                var elementsCount = 1;
                                var t = ((RalmeNo.LinearGeometry.ProfileComplex)context.RawAheadOffsetElement).GetSubProfileElements();
                                if (elementsCount == t.Count() && t[0] is RalmeNo.LinearGeometry.ProfileLineString)
                                {
                                    aeProfLimit = t[0] as RalmeNo.LinearGeometry.ProfileLineString;
                                }
                            }
                            if (aeProfLimit != null)
                            {
                                if (!(context.IsForward ? ProfileReverseTransitionRule.ParaTangentParaGenerator.CalculateEndPointForReverseParabolaAndLengthForward(sag1[0], aeProfLimit, context.StartPointStartElement, endPt, aheadRadius, LinearTransitionLength.Value, out endPt) : ProfileReverseTransitionRule.ParaTangentParaGenerator.CalculateEndPointForReverseParabolaAndLengthBackward(sag1[0], aeProfLimit, context.StartPointStartElement, endPt, aheadRadius, LinearTransitionLength.Value, out endPt)))
                                {
                                    return elems;
                                }

                                // sag2 is fitted tangent to the ahead geometry at the found end
                                // point, aimed toward the start.
                                sag2 = linear.ProfileParabolaConstructor.CreateTangentParabola(aeProfLimit, endPt, context.StartPointStartElement, aheadRadius);
                            }
                            else
                            {
                                if (!ProfileReverseTransitionRule.ParaTangentParaGenerator.CalculateEndPointForReverseParabolaAndLength(sag1[0], context.AheadOffsetExtendAP, context.StartPointStartElement, endPt, aheadRadius, LinearTransitionLength.Value, context.IsForward, out endPt))
                                {
                                    return elems;
                                }

                                sag2 = linear.ProfileParabolaConstructor.CreateTangentParabola(context.AheadOffsetExtendAP, endPt, context.StartPointStartElement, aheadRadius);
                            }

                            // Note: Tangent again here
                            var newTangentLine = linear.ProfileLineConstructor.CreateLineTangentToTwoElements(sag1[0], sag2[0]);
                            tangentLine = newTangentLine;

                            return accumTangent();
                        }
                    }
                    else if (null != LinearTransitionSlope)
                    {
                        // The ahead point at the end X is needed later for its tangent direction;
                        // a miss, or a failed back fit, ends with an empty list.
                        linear.LinearPoint aheadPoint = context.AheadOffsetExtendAP.GetPointAtX(endPt.X);
                        if (aheadPoint == null || !processBack())
                        {
                            return elems;
                        }
                        linear.ProfileElement aheadExtendedProfile = context.AheadOffsetExtendAP;
                        linear.ProfileLineString asPl = aheadExtendedProfile as linear.ProfileLineString;
                        if (asPl != null)
                        {
                            // For a line string ahead, the geometry is replaced by a long line
                            // through the end point along the local tangent.
                            aheadExtendedProfile = new linear.ProfileLine(endPt, aheadPoint.TangentVector, -1.0e6, 1.0e6);
                        }
                        // A line tangent to sag1 with the set slope, passing through the end
                        // point.
                        var tl = linear.ProfileLineConstructor.CreateTangentLineWithDirection(sag1[0], endPt, LinearTransitionSlope.Value);
                        tangentLine = tl;
                        if (tangentLine == null || tangentLine.Length == 0)
                        {
                            return elems;
                        }

                        if (asPl != null)
                        {
                            var slopeIntersections = asPl.Intersect(tangentLine[0]);
                            if (slopeIntersections.Count == 0)
                            {
                                return elems;
                            }
                            // Starting at the crossing of the slope line with the ahead line
                            // string, sag2 is refitted against a line with the local slope. The
                            // trial X moves to sag2's end, and the vertical gap to the line string
                            // is measured, only when forward. The loop stops within
                            // POINT_TOLERANCE, after 50 passes, when no sag2 comes back, or when
                            // the gap grows (forced to 0 to leave).
                            var tempEnd = slopeIntersections.Item(0).PointOn1.Coordinates;
                            var excess = 1.0e6;
                            double excessChanged = 1.0e6;
                            int iCnt = 0;
                            while (excess > linear.ComparisonHelpers.POINT_TOLERANCE && iCnt < 50)
                            {
                                excessChanged = excess;
                                var startSlope = asPl.GetSlopeAtX(tempEnd.X);
                                var tempLine = new linear.ProfileLine(tempEnd, startSlope, 1.0e6);
                                sag2 = linear.ProfileParabolaConstructor.CreateTangentParabolaTwoElementsByRadius(tangentLine[0], tempLine, aheadRadius);
                                if (sag2.Length == 0)
                                {
                                    break;
                                }
                                if (context.IsForward)
                                {
                                    tempEnd.X = sag2[0].EndPoint.Coordinates.X;
                                    tempEnd.Y = asPl.GetYAtX(tempEnd.X);
                                    excess = System.Math.Abs(tempEnd.Y - sag2[0].EndPoint.Coordinates.Y);
                                }
                                if (excess > excessChanged)
                                {
                                    excess = 0;
                                }
                                iCnt++;
                            }
                        }
                        else
                        {
                            sag2 = linear.ProfileParabolaConstructor.CreateTangentParabolaTwoElementsByRadius(tangentLine[0], aheadExtendedProfile, aheadRadius);
                        }
                        if (sag2.Length == 0)
                        {
                            return elems;
                        }

                        // sag2 must start after the tangent line's start when forward, and end
                        // before it when backward; otherwise the result is empty.
                        if (context.IsForward)
                        {
                            if (sag2[0].StartPoint.Coordinates.X < tangentLine[0].StartPoint.Coordinates.X)
                            {
                                return elems;
                            }
                        }
                        if (!context.IsForward)
                        {
                            if (sag2[0].EndPoint.Coordinates.X > tangentLine[0].StartPoint.Coordinates.X)
                            {
                                return elems;
                            }
                        }

                        // The final connecting line is recomputed as tangent to both parabolas.
                        tangentLine = linear.ProfileLineConstructor.CreateLineTangentToTwoElements(sag1[0], sag2[0]);

                        return accumTangent();
                    }
                    else
                    {
                        // End point from Length or EndPoint, or the provisional one from
                        // processBack. sag2 is fitted at that point and joined to sag1 by a common
                        // tangent.
                        if (!processBack()) { return elems; }
                        sag2 = linear.ProfileParabolaConstructor.CreateTangentParabola(context.AheadOffsetExtendAP, endPt, context.StartPointStartElement, aheadRadius);
                        if (sag2.Length == 0)
                        {
                            return elems;
                        }
                        tangentLine = linear.ProfileLineConstructor.CreateLineTangentToTwoElements(sag1[0], sag2[0]);

                        return accumTangent();
                    }
                }
                #endregion
                /// <summary>
                /// Argument context needed to evaluate construction of the profile, when both Back and Ahead profile elements are Parabolas.
                /// </summary>
                private class ParabolaTangentParabolaGenerateContext : GenerateContext
                {
                    #region Constructors
                    /// <summary>
                    /// Constructor.
                    /// </summary>
                    /// <param name="owner">the reference ParaTangentParaGenerator owner.</param>
                    internal ParabolaTangentParabolaGenerateContext(ParaTangentParaGenerator owner)
                        : base(owner)
                    { }
                    #endregion

                    #region Properties
                    /// <summary>
                    /// Gets a reference to the ahead element's raw XOffet.
                    /// </summary>
                    internal linear.ProfileElement RawAheadOffsetElement { get; private set; }
                    #endregion

                    #region Methods
                    /// <summary>
                    /// Intialize function for the argument context.
                    /// </summary>
                    internal override void Initialize()
                    {
                        // Installs a one-shot hook so the AheadOffsetElement read inside
                        // base.Initialize records the raw offset profile. The hook restores the
                        // previous delegate as it fires, so later reads in the same Initialize do
                        // not overwrite the captured value. The restore after base.Initialize
                        // covers the case where the hook never fired because the ahead offset or
                        // element was null, which leaves RawAheadOffsetElement null.
                        var curr = m_owner.m_owner.m_rawAheadOffsetElementCalculated;
                        m_owner.m_owner.m_rawAheadOffsetElementCalculated = (linear.ProfileElement elm) => {
                            RawAheadOffsetElement = elm;
                            m_owner.m_owner.m_rawAheadOffsetElementCalculated = curr;
                        };
                        base.Initialize();
                        m_owner.m_owner.m_rawAheadOffsetElementCalculated = curr;
                    }
                    #endregion
                }
            }

            /// <summary>
            /// Argument helper context needed to evaluate construction of the profile
            /// </summary>
            private class GenerateContext
            {
                #region Fields
                /// <summary>
                /// A reference to the source rule.
                /// </summary>
                protected readonly ParaTangentParaGenerator m_owner;

                /// <summary>
                /// Filled only by Initialize, so a context must be initialized before its
                /// properties are read.
                /// </summary>
                protected linear.ProfileElement m_backOffsetExtendAP;

                protected linear.ProfileElement m_aheadOffsetExtendAP;

                protected DPoint3d m_startPointStartElement;

                /// <summary>
                /// Starts as the undefined point so that processBack can tell that neither Length
                /// nor EndPoint supplied an end.
                /// </summary>
                protected DPoint3d m_endPointEndElement = RalmeNo.Geometry.Helper.UndefinedPoint;
                #endregion

                #region Constructor
                /// <summary>
                /// Constructor.
                /// </summary>
                /// <param name="owner">the ParaTangentParaGenerator owner instance.</param>
                internal GenerateContext(ParaTangentParaGenerator owner)
                {
                    m_owner = owner;
                }
                #endregion

                #region Properties
                /// <summary>
                /// Retrieves the back element extended if a line, otherwise the back element.
                /// </summary>
                internal linear.ProfileElement BackOffsetExtendAP
                {
                    get { return m_backOffsetExtendAP; }
                }
                /// <summary>
                /// Retrieves the ahead element extended if a line, otherwise the ahead element.
                /// </summary>
                internal linear.ProfileElement AheadOffsetExtendAP
                {
                    get { return m_aheadOffsetExtendAP; }
                }
                /// <summary>
                /// Retrieves the linear transition start point calculated from the back offset element.
                /// </summary>
                internal DPoint3d StartPointStartElement
                {
                    get { return m_startPointStartElement; }
                }
                /// <summary>
                /// Retrieves the linear transition end point.
                /// </summary>
                internal DPoint3d EndPointEndElement
                {
                    get { return m_endPointEndElement; }
                }
                #endregion

                #region Methods
                /// <summary>
                /// This method initilizes (late initialization) variables that are use to subsequently evaluate the target profile element. 
                /// </summary>
                internal virtual void Initialize()
                {
                    // A straight element becomes a ±100000 line along (1, slope) through its start
                    // point. Other types use Helpers.ExtendElement and fall back to the unextended
                    // element when that gives null.
                    if (m_owner.BackOffsetElement is linear.ProfileLine)
                    {
                        m_backOffsetExtendAP = new linear.ProfileLine(m_owner.BackOffsetElement.StartPoint.Coordinates, new DVector3d(1.0, (m_owner.BackOffsetElement as linear.ProfileLine).Slope, 0.0), -100000, 100000);
                    }
                    else
                    {
                        m_backOffsetExtendAP = Helpers.ExtendElement(m_owner.BackOffsetElement) as linear.ProfileElement;
                    }
                    if (BackOffsetExtendAP == null)
                    {
                        m_backOffsetExtendAP = m_owner.BackOffsetElement;
                    }
                    if (m_owner.AheadOffsetElement is linear.ProfileLine)
                    {
                        m_aheadOffsetExtendAP = new linear.ProfileLine(m_owner.AheadOffsetElement.StartPoint.Coordinates, new DVector3d(1.0, (m_owner.AheadOffsetElement as linear.ProfileLine).Slope, 0.0), -100000, 100000);
                    }
                    else
                    {
                        m_aheadOffsetExtendAP = Helpers.ExtendElement(m_owner.AheadOffsetElement) as linear.ProfileElement;
                    }
                    if (AheadOffsetExtendAP == null)
                    {
                        m_aheadOffsetExtendAP = m_owner.AheadOffsetElement;
                    }

                    // Start Y is read on the extended back element at StartPoint X.
                    m_startPointStartElement = new DPoint3d(m_owner.StartPoint.Value.X, BackOffsetExtendAP.GetYAtX(m_owner.StartPoint.Value.X));
                    // The end is placed the same way as in the rule's own generators: Length
                    // first, then EndPoint. With neither set, the undefined point stays.
                    if (null != m_owner.Length)
                    {
                        double endX = StartPointStartElement.X;
                        //This is because X can be increasing or Decreasing
                        if (m_owner.m_direction.Value == ReverseTransitionDirection.TowardsStartElementBeginPoint)
                        {
                            endX -= m_owner.Length.Value;
                        }
                        else
                        {
                            endX += m_owner.Length.Value;
                        }
                        m_endPointEndElement = new DPoint3d(endX, AheadOffsetExtendAP.GetYAtX(endX), 0.0);
                    }
                    else
                    if (null != m_owner.EndPoint)
                    {
                        m_endPointEndElement = new DPoint3d(m_owner.EndPoint.Value.X, AheadOffsetExtendAP.GetYAtX(m_owner.EndPoint.Value.X), 0.0);
                    }
                }

                /// <summary>
                /// Forward means TowardsStartElementEndPoint, in which X increases from start to
                /// end.
                /// </summary>
                internal virtual bool IsForward { get { return m_owner.m_direction.Value == ReverseTransitionDirection.TowardsStartElementEndPoint; } }

                #endregion
            }

            /// <summary>
            /// GenerateContext for construction from the 'ahead' component.
            /// </summary>
            private class GenerateContextReversed : GenerateContext
            {
                #region Constructors
                /// <summary>
                /// Constructor.
                /// </summary>
                /// <param name="owner">the ParaTangentParaGenerator instance holding evaluation references.</param>
                internal GenerateContextReversed(ParaTangentParaGenerator owner)
                    : base(owner)
                {
                }
                #endregion

                #region Methods
                /// <summary>
                /// Intialize function for the argument context.
                /// </summary>
                internal override void Initialize()
                {
                    // Swaps the back and ahead roles so the one-parabola routine can build from
                    // the ahead side.
                    base.Initialize();

                    // Swap values in back adn ahead ...
                    m_aheadOffsetExtendAP = Interlocked.Exchange(ref m_backOffsetExtendAP, m_aheadOffsetExtendAP);

                    var temp = m_startPointStartElement;
                    m_startPointStartElement = m_endPointEndElement;
                    // Start and end points swap too; an undefined end therefore becomes the start
                    // here.
                    m_endPointEndElement = temp;
                }
                #endregion

                #region Properties
                /// <summary>
                /// Indicates that this evalution is coming from the Ahead component equations.
                /// </summary>
                internal override bool IsForward
                {
                    // Travelling from the ahead side reverses the direction.
                    get { return !base.IsForward; }
                }
                #endregion
            }

            /// <summary>
            /// Generate target profile element
            /// </summary>
            /// <remarks>
            /// Backward compatibility support:
            /// Even if we currently support only Parabolae solution evaluations. we still have to gently support 
            /// other solution types.
            /// </remarks>
            internal linear.ProfileElement Generate()
            {
                // VC parameters at or below 1e-3 in magnitude count as no curve. Both present:
                // parabola, tangent, parabola. Only back: back parabola plus tangent. Only ahead:
                // the reversed context builds the ahead side as if it were the back, and the list
                // is then reversed into back-to-ahead order. Neither: a plain tangent line.
                // Example: back 500 and ahead 0 take the second branch.
                var backRadius = BackVCParameter.Value;
                var aheadRadius = AheadVCParameter.Value;

                IList<linear.ProfileElement> reverseTransitionElems = null;
                if (System.Math.Abs(backRadius) > 1.0e-3 && System.Math.Abs(aheadRadius) > 1.0e-3)
                {
                    reverseTransitionElems = new ParabolaTangentParabolaEvaluator(this)
                            .EvaluateParabolaTangentParabola(backRadius, aheadRadius); ;
                }
                else if (System.Math.Abs(backRadius) > 1.0e-3)
                {
                    var context = new GenerateContext(this);
                    context.Initialize();
                    reverseTransitionElems = EvaluateParabolaTangent(backRadius, context);
                }
                else if (System.Math.Abs(aheadRadius) > 1.0e-3)
                {
                    // The cast to List holds because ParabolaTangent always returns a List, so
                    // Reverse reorders it in place.
                    var context = new GenerateContextReversed(this);
                    context.Initialize();
                    reverseTransitionElems = EvaluateParabolaTangent(aheadRadius, context);
                    (reverseTransitionElems as List<linear.ProfileElement>).Reverse();
                }
                else
                {
                    var context = new GenerateContext(this);
                    context.Initialize();

                    reverseTransitionElems = Tangent(context);
                }

                // An empty or null list becomes null, which ConstructTarget reports as errors on
                // both constrained points.
                if (reverseTransitionElems == null || reverseTransitionElems.Count <= 0)
                {
                    return null;
                }

                return Helpers.CreateUnnestedProfileElement(new linear.ProfileComplex(reverseTransitionElems.ToArray()));
            }
        }
        #endregion

        #region TransitionGenerationHelperSupport
        /// <summary>
        /// Keys for the two constrained points that the constructor creates and ConstructTarget
        /// moves to the transition's ends.
        /// </summary>
        private enum TargetTag : uint
        {
            BackConstrainedPoint = 1,
            AheadConstrainedPoint = 2
        };
        #endregion

        /// <summary>
        /// Retrieves component length of constructed target transition rule.
        /// </summary>
        public double GetLength()
        {
            // Horizontal extent of the built target, |end X − start X|; for example, start X 100
            // and end X 160 give 60. Returns 0 when no target or geometry exists.
            if (TargetProfileEntity != null)
            {
                var geo = TargetProfileEntity.BaseGeometry;
                if (geo != null)
                {
                    var startPt = geo.StartPoint.Coordinates;
                    var endPt = geo.EndPoint.Coordinates;

                    return Math.Abs(endPt.X - startPt.X);
                }
                return 0;
            }
            return 0;
        }

        /// <summary>
        /// Retrieves a linear slope of the resulting transition.
        /// </summary>
        public double GetLinearTransitionSlope()
        {
            // Slope of the line found by GetLinearTransition, or 0 when the result has no line.
            var linTrans = GetLinearTransition();
            if (linTrans != null)
            {
                return linTrans.Slope;
            }
            return 0;
        }

        /// <summary>
        /// Retrieves a linear length of the resulting transition.
        /// </summary>
        public double GetLinearTransitionLength()
        {
            // Horizontal length of that line; 0 when there is none.
            var linTrans = GetLinearTransition();
            if (linTrans != null)
            {
                return linTrans.ProjectedLength;
            }
            return 0;
        }

        /// <summary>
        /// Retrieves the start vertical curve parameter.
        /// </summary>
        public double GetStartVCParameter()
        {
            // Uses the first sub-element, or the whole geometry if it is not a complex. A parabola
            // gives 1 / (2 · Coefficient), so a coefficient of 0.001 gives 500. A circular arc
            // gives its radius, and anything else, or no built geometry, gives 0.
            if (TargetProfileEntity != null)
            {
                var geo = TargetProfileEntity.BaseGeometry;
                if (geo != null)
                {
                    var curve = geo as linear.ProfileComplex;
                    if (curve == null)
                    {
                        if (geo is linear.ProfileParabola)
                        {
                            return 1.0 / ((geo as linear.ProfileParabola).Coefficient * 2.0);
                        }
                        if (geo is linear.ProfileCircularArc)
                        {
                            return (geo as linear.ProfileCircularArc).Radius;
                        }
                        return 0;
                    }

                    var elems = curve.GetSubProfileElements();
                    if (elems.Length < 1)
                    {
                        return 0;
                    }
                    if (elems[0] is linear.ProfileParabola)
                    {
                        return 1.0 / ((elems[0] as linear.ProfileParabola).Coefficient * 2.0);
                    }
                    if (elems[0] is linear.ProfileCircularArc)
                    {
                        return (elems[0] as linear.ProfileCircularArc).Radius;
                    }
                    return 0;
                }
                return 0;
            }
            return 0;
        }

        /// <summary>
        /// Retrieves the end vertical curve parameter
        /// </summary>
        public double GetEndVCParameter()
        {
            // Same rules as GetStartVCParameter, applied to the last sub-element; for a single
            // non-complex element both give the same value.
            if (TargetProfileEntity != null)
            {
                var geo = TargetProfileEntity.BaseGeometry;

                if (geo != null)
                {
                    var curve = geo as linear.ProfileComplex;
                    if (curve == null)
                    {
                        if (geo is linear.ProfileParabola)
                        {
                            return 1.0 / ((geo as linear.ProfileParabola).Coefficient * 2.0);
                        }
                        if (geo is linear.ProfileCircularArc)
                        {
                            return (geo as linear.ProfileCircularArc).Radius;
                        }
                        return 0;
                    }

                    var elems = curve.GetSubProfileElements();

                    if (elems.Length < 1)
                    {
                        return 0;
                    }
                    if (elems[elems.Length - 1] is linear.ProfileParabola)
                    {
                        return 1.0 / ((elems[elems.Length - 1] as linear.ProfileParabola).Coefficient * 2.0);
                    }
                    if (elems[elems.Length - 1] is linear.ProfileCircularArc)
                    {
                        return (elems[elems.Length - 1] as linear.ProfileCircularArc).Radius;
                    }
                    return 0;
                }
                return 0;
            }
            return 0;
        }

        /// <summary>
        /// Retrieve the start transition length
        /// </summary>
        public double GetStartLength()
        {
            // Length along X of the leading parabola, taken from the first sub-element or the
            // whole geometry. With no built geometry or an empty complex, returns 0.
            if (TargetProfileEntity != null)
            {
                var geo = TargetProfileEntity.BaseGeometry;
                if (geo != null)
                {
                    var curve = geo as linear.ProfileComplex;
                    if (curve == null)
                    {
                        if (geo is linear.ProfileParabola)
                        {
                            return (geo as linear.ProfileParabola).ProjectedLength;
                        }
                        if (geo is linear.ProfileCircularArc)
                        {
                            return (geo as linear.ProfileCircularArc).Radius;
                        }
                        return 0;
                    }

                    var elems = curve.GetSubProfileElements();

                    if (elems.Length < 1)
                    {
                        return 0;
                    }
                    if (elems[0] is linear.ProfileParabola)
                    {
                        return (elems[0] as linear.ProfileParabola).ProjectedLength;
                    }
                    if (elems[0] is linear.ProfileCircularArc)
                    {
                        return (elems[0] as linear.ProfileCircularArc).Radius;
                    }
                    return 0;
                }
                return 0;
            }
            return 0;
        }

        /// <summary>
        /// Retrieves the end transition length.
        /// </summary>
        public double GetEndLength()
        {
            // Same as GetStartLength, applied to the last sub-element.
            if (TargetProfileEntity != null)
            {
                var geo = TargetProfileEntity.BaseGeometry;
                if (geo != null)
                {
                    var curve = geo as linear.ProfileComplex;
                    if (curve == null)
                    {
                        if (geo is linear.ProfileParabola)
                        {
                            return (geo as linear.ProfileParabola).ProjectedLength;
                        }
                        if (geo is linear.ProfileCircularArc)
                        {
                            return (geo as linear.ProfileCircularArc).Radius;
                        }
                        return 0;
                    }

                    var elems = curve.GetSubProfileElements();

                    if (elems.Length < 1)
                    {
                        return 0;
                    }
                    if (elems[elems.Length - 1] is linear.ProfileParabola)
                    {
                        return (elems[elems.Length - 1] as linear.ProfileParabola).ProjectedLength;
                    }
                    if (elems[elems.Length - 1] is linear.ProfileCircularArc)
                    {
                        return (elems[elems.Length - 1] as linear.ProfileCircularArc).Radius;
                    }
                    return 0;
                }
                return 0;
            }
            return 0;
        }

        /// <summary>
        /// Back Curve.
        /// </summary>
        public linear.ProfileElement GetBackCurve()
        {
            // First sub-element whatever its type, or the whole geometry when it is not a complex.
            // Null when nothing is built.
            if (TargetProfileEntity != null)
            {
                var geo = TargetProfileEntity.BaseGeometry;
                if (geo != null)
                {
                    var curve = geo as linear.ProfileComplex;
                    if (curve == null)
                    {
                        if (geo is linear.ProfileElement)
                        {
                            return geo as linear.ProfileElement;
                        }
                        return null;
                    }

                    var elems = curve.GetSubProfileElements();

                    if (elems.Length < 1)
                    {
                        return null;
                    }


                    if (elems[0] == null)
                    {
                        return null;
                    }
                    return elems[0];
                }
                return null;
            }
            return null;
        }

        /// <summary>
        /// Retrieves a linear transition directrix.
        /// </summary>
        /// <returns></returns>
        public linear.ProfileLine GetLinearTransition()
        {
            // The line is looked up as the first sub-element or, failing that, the second. For
            // example, [parabola, line, parabola] gives the middle line and [parabola, parabola]
            // gives null.
            if (null != TargetProfileEntity)
            {
                linear.LinearElement geo = TargetProfileEntity.BaseGeometry;
                if (null != geo)
                {
                    var curve = geo as linear.ProfileComplex;
                    if (null == curve)
                    {
                        if (geo is linear.ProfileLine)
                        {
                            return geo as linear.ProfileLine;
                        }
                        return null;
                    }

                    linear.LinearElement[] elems = curve.GetSubProfileElements();

                    if (elems.Length < 1)
                    {
                        return null;
                    }

                    if (elems[0] is linear.ProfileLine)
                    {
                        return elems[0] as linear.ProfileLine;
                    }
                    if ((elems.Length > 1) && (elems[1] is linear.ProfileLine))
                    {
                        return elems[1] as linear.ProfileLine;
                    }
                    return null;
                }
                return null;
            }
            return null;
        }

        /// <summary>
        /// Retrieves the Ahead Curve. If the target profile entity is unresolved, or the ahead curve is unavailable, null is returned.
        /// </summary>
        public linear.ProfileElement GetAheadCurve()
        {
            // Last sub-element whatever its type, or the whole geometry when it is not a complex,
            // so a single element is back and ahead curve at once.
            if (TargetProfileEntity != null)
            {
                var geo = TargetProfileEntity.BaseGeometry;
                if (geo != null)
                {
                    var curve = geo as linear.ProfileComplex;
                    if (curve == null)
                    {
                        if (geo is linear.ProfileElement)
                        {
                            return geo as linear.ProfileElement;
                        }
                        return null;
                    }

                    var elems = curve.GetSubProfileElements();

                    if (elems.Length < 1)
                    {
                        return null;
                    }

                    if (elems[elems.Length - 1] == null)
                    {
                        return null;
                    }
                    return elems[elems.Length - 1];
                }
                return null;
            }
            return null;
        }

        /// <summary>
        /// Set Start Point
        /// </summary>
        /// <param name="startPoint">Start Point</param>
        public void SetStartPoint(PointEntry startPoint)
        {
            // Adds the entry when the key is empty. Otherwise it replaces the stored entry only
            // when the new one differs from it under !=.
            if (null == GetEntry((uint)EntryTag.StartPoint))
            {
                AddEntry((uint)EntryTag.StartPoint, startPoint.ShallowCopy());
            }
            else
            {
                if (StartPoint != startPoint)
                {
                    ReplaceEntry((uint)EntryTag.StartPoint, StartPoint, startPoint.ShallowCopy());
                }
            }
        }

        /// <summary>
        /// Sets End Point.
        /// </summary>
        public void SetEndPoint(PointEntry endPoint)
        {
            // Shares key 31, so this replaces any stored Length, signed length or slope and puts
            // the rule in end-point mode.
            var oldValue = GetEntry((uint)EntryTag.EndPointOrLengthOrSlopeOrTangentLength);
            if (null == oldValue)
            {
                AddEntry((uint)EntryTag.EndPointOrLengthOrSlopeOrTangentLength, endPoint.ShallowCopy());
            }
            else
            {
                if (oldValue != endPoint)
                {
                    ReplaceEntry((uint)EntryTag.EndPointOrLengthOrSlopeOrTangentLength, oldValue, endPoint.ShallowCopy());
                }
            }
        }

        /// <summary>
        /// Set Back VC Parameter
        /// </summary>
        /// <param name="vcParameter">VC Parameter</param>
        public void SetBackVCParameter(VerticalCurveParameterEntry vcParameter)
        {
            // Adds when absent and replaces when different. ArcTangentArc uses its magnitude as
            // the back arc radius, and the parabola builder uses its value as the back radius.
            if (null == GetEntry((uint)EntryTag.BackVCParameter))
            {
                AddEntry((uint)EntryTag.BackVCParameter, vcParameter.ShallowCopy());
            }
            else
            {
                if (BackVCParameter != vcParameter)
                {
                    ReplaceEntry((uint)EntryTag.BackVCParameter, BackVCParameter, vcParameter.ShallowCopy());
                }
            }
        }

        /// <summary>
        /// Set Ahead VC Parameter
        /// </summary>
        /// <param name="vcParameter">VC Parameter</param>
        public void SetAheadVCParameter(VerticalCurveParameterEntry vcParameter)
        {
            // Same add-or-replace rule for the ahead VC parameter.
            if (null == GetEntry((uint)EntryTag.AheadVCParameter))
            {
                AddEntry((uint)EntryTag.AheadVCParameter, vcParameter.ShallowCopy());
            }
            else
            {
                if (AheadVCParameter != vcParameter)
                {
                    ReplaceEntry((uint)EntryTag.AheadVCParameter, AheadVCParameter, vcParameter.ShallowCopy());
                }
            }
        }

        /// <summary>
        /// Set Linear Transition Length
        /// </summary>
        /// <param name="length">Length</param>
        public void SetLinearTransitionLength(SignedDistanceEntry length)
        {
            // Shares key 31, so this replaces any end point, Length or slope and makes the
            // connecting tangent length drive the ArcTangentArc and parabola builders.
            var oldValue = GetEntry((uint)EntryTag.EndPointOrLengthOrSlopeOrTangentLength);
            if (null == oldValue)
            {
                AddEntry((uint)EntryTag.EndPointOrLengthOrSlopeOrTangentLength, length.ShallowCopy());
            }
            else
            {
                if (oldValue != length)
                {
                    ReplaceEntry((uint)EntryTag.EndPointOrLengthOrSlopeOrTangentLength, oldValue, length.ShallowCopy());
                }
            }
        }

        /// <summary>
        /// Set Length
        /// </summary>
        /// <param name="length">Length</param>
        public void SetLength(DistanceEntry length)
        {
            // Shares key 31. A SignedDistanceEntry passed here is later read through
            // LinearTransitionLength, not through Length.
            var oldValue = GetEntry((uint)EntryTag.EndPointOrLengthOrSlopeOrTangentLength);
            if (null == oldValue)
            {
                AddEntry((uint)EntryTag.EndPointOrLengthOrSlopeOrTangentLength, length.ShallowCopy());
            }
            else
            {
                if (oldValue != length)
                {
                    ReplaceEntry((uint)EntryTag.EndPointOrLengthOrSlopeOrTangentLength, oldValue, length.ShallowCopy());
                }
            }
        }

        /// <summary>
        /// Set Distance Along
        /// </summary>
        /// <param name="distance">Distance</param>
        public void SetDistanceAlong(StationEntry distance)
        {
            // Add-or-replace under the DistanceAlong key, which the constructor never fills.
            if (null == GetEntry((uint)EntryTag.DistanceAlong))
            {
                AddEntry((uint)EntryTag.DistanceAlong, distance.ShallowCopy());
            }
            else
            {
                if (DistanceAlong != distance)
                {
                    ReplaceEntry((uint)EntryTag.DistanceAlong, DistanceAlong, distance.ShallowCopy());
                }
            }
        }

        /// <summary>
        /// Sets VC Parameter Ratio.
        /// </summary>
        public void SetVCParameterRatio(NaturalRatioEntry ratio)
        {
            // Add-or-replace under the ratio key; only the asymmetrical transition type reads it.
            if (null == GetEntry((uint)EntryTag.VCParameterRatio))
            {
                AddEntry((uint)EntryTag.VCParameterRatio, ratio.ShallowCopy());
            }
            else
            {
                if (VCParameterRatio != ratio)
                {
                    ReplaceEntry((uint)EntryTag.VCParameterRatio, VCParameterRatio, ratio.ShallowCopy());
                }
            }
        }

        /// <summary>
        /// Set Linear Transition Slope
        /// </summary>
        /// <param name="slope">Slope</param>
        public void SetLinearTransitionSlope(SlopeEntry slope)
        {
            // Shares key 31, so this replaces any end point or length and switches the builders to
            // slope mode.
            var oldValue = GetEntry((uint)EntryTag.EndPointOrLengthOrSlopeOrTangentLength);
            if (null == oldValue)
            {
                AddEntry((uint)EntryTag.EndPointOrLengthOrSlopeOrTangentLength, slope.ShallowCopy());
            }
            else
            {
                if (oldValue != slope)
                {
                    ReplaceEntry((uint)EntryTag.EndPointOrLengthOrSlopeOrTangentLength, oldValue, slope.ShallowCopy());
                }
            }
        }

        /// <summary>
        /// Sets Direction.
        /// </summary>
        public void SetDirection(OptionEntry<ReverseTransitionDirection> direction)
        {
            // Copies only Value into the option object already held, so later changes to the
            // caller's object are not seen. The Direction setter instead keeps the caller's
            // object.
            m_direction.Value = direction.Value;
        }

        /// <summary>
        /// Sets Spline Parabolae.
        /// </summary>
        public void SetSplineParabolae(OptionEntry<SplineParabolae> splineParabolae)
        {
            // Copies only Value into the held option object.
            m_splineParabolae.Value = splineParabolae.Value;
        }

        /// <summary>
        /// Sets Loop Option.
        /// </summary>
        public void SetLoopOption(OptionEntry<LoopOption> loopOption)
        {
            m_loopOption.Value = loopOption.Value;
        }

        /// <summary>
        /// Sets Transition Type.
        /// </summary>
        public void SetTransitionType(OptionEntry<ReverseTransitionType> transitionType)
        {
            m_reverseTransitionType.Value = transitionType.Value;
        }

        /// <summary>
        /// Sets Truncate Option.
        /// </summary>
        public void SetTruncateOption(OptionEntry<ExtendOrTrimElementOption> truncateOption)
        {
            // Copies Value into m_truncateOption, which is separate from the TruncateOption set in
            // the constructor.
            m_truncateOption.Value = truncateOption.Value;
        }

        /// <summary>
        /// Makes initial construction of the target reverse transition profile.
        /// This is also the first step in construction of the target element, if this element is marked as invalid, 
        /// it means something went wrong in its construction.
        /// </summary>
        /// <param name="closedPlanGeometry">indicates that geometry is closed and does not contain Z elements.</param>
        /// <param name="profileSpaceRange">defines the search range space in profile space.</param>
        /// <returns>the constructed profile element.</returns>
        protected override linear.ProfileElement ConstructTarget(bool closedPlanGeometry, double profileSpaceRange)
        {
            // The resolved generator runs immediately. The result's start and end pin the back and
            // ahead constrained points, and a null result marks both points as errors.
            var linearTransition = ResolveTargetGenerator()();

            if (null != linearTransition)
            {
                AheadElementConstrainedPoint.SetCoordinates(linearTransition.EndPoint.Coordinates);
                BackElementConstrainedPoint.SetCoordinates(linearTransition.StartPoint.Coordinates);
            }
            else
            {
                AheadElementConstrainedPoint.SetError();
                BackElementConstrainedPoint.SetError();
            }

            return linearTransition;
        }

        private List<GeometryTagBucket> GetValidGeometryTags()
        {
            // Tags are numbered from 1 in the order the pieces are found. Example: [parabola,
            // line, parabola] gives 1 BackCurve, 2 LinearTransition, 3 AheadCurve; [parabola,
            // parabola] gives 1 BackCurve, 2 AheadCurve.
            var result = new List<GeometryTagBucket>(3); // we know 3 occurences is maximum
            int tagValue = 0;
            if (null != GetBackCurve())
            {
                result.Add(new GeometryTagBucket(++tagValue, Tags.BackCurve));
            }
            if (null != GetLinearTransition())
            {
                result.Add(new GeometryTagBucket(++tagValue, Tags.LinearTransition));
            }
            if (null != GetAheadCurve())
            {
                result.Add(new GeometryTagBucket(++tagValue, Tags.AheadCurve));
            }
            return result;
        }

        #region Implementation IGeometryTagProvider

        List<GeometryTagBucket> IGeometryTagProvider.GetValidGeometryTags()
        {
            return GetValidGeometryTags();
        }

        linear.LinearElement IGeometryTagProvider.GetGeometryFromTag(GeometryTag tag)
        {
            // Base geometry that is not a LinearComplex is passed on as null.
            return GeometryTag.GetGeometryFromTag(tag, GetValidGeometryTags(), TargetProfileEntity.BaseGeometry as linear.LinearComplex);
        }

        #endregion

        /// <summary>
        /// Checks integrity of the profile entity. returning a report of the checks performed.
        /// </summary>
        protected override void CheckIntegrity(Objects.ModelIntegrityReport report)
        {
            // Each missing required input adds one log entry. Key 31 is checked as a raw entry, so
            // any of its four kinds counts as present.
            base.CheckIntegrity(report);

            if (null == AheadVCParameter)
            {
                report.AddLog(true, this, " : Missing AheadVCParameter.");
            }

            if (null == BackVCParameter)
            {
                report.AddLog(true, this, " : Missing BackVCParameter.");
            }

            if (null == StartPoint)
            {
                report.AddLog(true, this, " : Missing StartPoint.");
            }

            if (null == GetEntry((uint)EntryTag.EndPointOrLengthOrSlopeOrTangentLength))
            {
                report.AddLog(true, this, " : Missing EndPointOrLengthOrSlopeOrTangentLength.");
            }

            if (null == VCParameterRatio)
            {
                report.AddLog(true, this, " : Missing VCParameterRatio.");
            }


        }

        protected override Linear2dReferenceInterest GetLinear2dReferenceInterest(LinearEntity2d entity)
        {
            // The back and ahead elements are reported as Active3dGeometry; any other entity is
            // left to the base rule.
            if (BackElement == entity || AheadElement == entity)
            {
                return Linear2dReferenceInterest.Active3dGeometry;
            }
            return base.GetLinear2dReferenceInterest(entity);
        }
    }
}
