using System;
using System.Collections.Generic;
using Bentley.GeometryNET;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.LinearGeometry.ComplexConstructions;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Geometry;
using System.Linq;

namespace Bentley.RalmeNo.GeometryModel
    {
    /// <summary>
    /// Arc by PI to right, by Start point, by radius, by BT, IT, AT after, PI, BA (as to SP, AE) 
    /// </summary>
    public class ArcFromElementRule : ArcByElementRule, IGeometryTagProvider
        {
        internal ArcFromElementRule () { }
        /// <summary> Creates new <see cref="ArcFromElementRule"/> instance. </summary>
        /// <param name="civilModel">Host model</param>
        /// <param name="startPoint">Start point</param>
        /// <param name="radius">Arc radius</param>
        /// <param name="endPoint">End point</param>
        /// <param name="backElementReference">Back element reference</param>
        /// <param name="backOffset">Back element offset</param>
        /// <param name="backTaperDefinition">Back taper definition</param>
        /// <param name="backTransitionDefinition">Back transition definition</param>
        /// <param name="intermediateLength">Intermediate element length</param>
        /// <param name="aheadTransitionDefinition">Ahead transition definition</param>
        /// <param name="mode">Mode (true if as, false if to)</param>
        /// <param name="arcHand">Arc hand</param>
        /// <param name="isReversedArc">Reversed arc or not</param>
        /// <param name="isMajor">Major or minor</param>
        /// <param name="isForward">Reference direction</param>
        /// <param name="truncateOption">Extra truncation or not</param>
        /// <param name="factory">Linear entity factory</param>
        /// <param name="constrainedPointEntity2dFactory">Constrined point factory</param>
        public ArcFromElementRule (Model.CivilModel civilModel, PointEntry startPoint, RadiusEntry radius, PointEntry endPoint, LinearEntity2d backElementReference,
             OffsetEntry backOffset, TaperDefinition backTaperDefinition, TransitionDefinition backTransitionDefinition,
             DistanceEntry intermediateLength, TransitionDefinition aheadTransitionDefinition, BoolEntry mode,
             OptionEntry<Hand> arcHand, BoolEntry isReversedArc, BoolEntry isMajor, BoolEntry isForward,
            OptionEntry<ElementExtendOrTrimElementOption> truncateOption, ILinearEntity2dFactory factory, IConstrainedPointEntity2dFactory constrainedPointEntity2dFactory)
            : base (civilModel, radius, endPoint, backElementReference, backOffset, backTaperDefinition,
             backTransitionDefinition, intermediateLength, aheadTransitionDefinition, arcHand, isMajor,
             truncateOption, constrainedPointEntity2dFactory)
           {
            // The start point is stored as a shallow copy under its own key, and Mode,
            // IsReversedArc and IsForward are assigned before CreateGeometry so the build uses
            // them and not the field defaults of false.
            AddEntry ((uint)EntryTag.StartPoint, startPoint.ShallowCopy ());
            Mode = mode;
            IsReversedArc = isReversedArc;
            IsForward = isForward;
            CreateGeometry (factory, false);
            }

        /// <summary>
        /// Creates new ArcFromElementRule instance. 
        /// </summary>
        /// <param name="civilModel"></param>
        /// <param name="startPoint"></param>
        /// <param name="radius"></param>
        /// <param name="endPoint"></param>
        /// <param name="backElementReference"></param>
        /// <param name="backOffset"></param>
        /// <param name="backTaperDefinition"></param>
        /// <param name="backTransitionDefinition"></param>
        /// <param name="intermediateLength"></param>
        /// <param name="aheadTransitionDefinition"></param>
        /// <param name="arcHand"></param>
        /// <param name="isReversedArc"></param>
        /// <param name="isMajor"></param>
        /// <param name="isForward"></param>
        /// <param name="truncateOption"></param>
        /// <param name="templateElement"></param>
        /// <param name="constrainedPointEntity2dFactory"></param>
        /// <param name="mode">Mode (true if as, false if to)</param>
        public ArcFromElementRule (Model.CivilModel civilModel, PointEntry startPoint, RadiusEntry radius, PointEntry endPoint,
            LinearEntity2d backElementReference, OffsetEntry backOffset, TaperDefinition backTaperDefinition,
            TransitionDefinition backTransitionDefinition, DistanceEntry intermediateLength, TransitionDefinition aheadTransitionDefinition,
            BoolEntry mode, OptionEntry<Hand> arcHand, BoolEntry isReversedArc, BoolEntry isMajor, BoolEntry isForward,
            OptionEntry<ElementExtendOrTrimElementOption> truncateOption, LinearEntity2d templateElement, IConstrainedPointEntity2dFactory constrainedPointEntity2dFactory)
            : base (civilModel, radius, endPoint, backElementReference, backOffset, backTaperDefinition,
                backTransitionDefinition, intermediateLength, aheadTransitionDefinition, arcHand, isMajor,
                truncateOption, constrainedPointEntity2dFactory)
           {
            // Same order as the other constructors, but geometry is built from a template element
            // instead of a factory.
            AddEntry ((uint)EntryTag.StartPoint, startPoint.ShallowCopy ());
            Mode = mode;
            IsReversedArc = isReversedArc;
            IsForward = isForward;
            CreateGeometry (templateElement, false);
            }

        /// <summary>
        /// Creates new ArcFromElementRule instance from back reference element, end tangent direction.
        /// </summary>
        /// <param name="civilModel"></param>
        /// <param name="startPoint">Start point</param>
        /// <param name="radius">Arc radius</param>
        /// <param name="arcEndTangentDirection">Arc ending tangent direction</param>
        /// <param name="backElementReference">Back element reference</param>
        /// <param name="backOffset">Back element offset</param>
        /// <param name="backTaperDefinition">Back taper definition</param>
        /// <param name="backTransitionDefinition">Back transition definition</param>
        /// <param name="intermediateLength">Intermediate element length</param>
        /// <param name="aheadTransitionDefinition">Ahead transition definition</param>
        /// <param name="mode">Mode (true if as, false if to)</param>
        /// <param name="arcHand">Arc hand</param>
        /// <param name="isReversedArc">Reversed arc or not</param>
        /// <param name="isMajor">Major or minor</param>
        /// <param name="isForward">Reference direction</param>
        /// <param name="truncateOption">Extra truncation or not</param>
        /// <param name="factory">Linear entity factory</param>
        /// <param name="constrainedPointEntity2dFactory">Constrined point factory</param>
        public ArcFromElementRule (Model.CivilModel civilModel, PointEntry startPoint, RadiusEntry radius, DirectionEntry arcEndTangentDirection, LinearEntity2d backElementReference,
             OffsetEntry backOffset, TaperDefinition backTaperDefinition, TransitionDefinition backTransitionDefinition,
             DistanceEntry intermediateLength, TransitionDefinition aheadTransitionDefinition, BoolEntry mode,
             OptionEntry<Hand> arcHand, BoolEntry isReversedArc, BoolEntry isMajor, BoolEntry isForward, OptionEntry<ElementExtendOrTrimElementOption> truncateOption, ILinearEntity2dFactory factory, IConstrainedPointEntity2dFactory constrainedPointEntity2dFactory)
            : base (civilModel, radius, arcEndTangentDirection, backElementReference, backOffset, backTaperDefinition,
             backTransitionDefinition, intermediateLength, aheadTransitionDefinition, arcHand, isMajor,
             truncateOption, constrainedPointEntity2dFactory)
           {
            AddEntry ((uint)EntryTag.StartPoint, startPoint.ShallowCopy ());
            Mode = mode;
            IsReversedArc = isReversedArc;
            IsForward = isForward;
            CreateGeometry (factory, false);
            }


        /// <summary>
        /// Creates new ArcFromElementRule instance from back reference element and arc length.
        /// </summary>
        /// <param name="civilModel"></param>
        /// <param name="startPoint">Start point</param>
        /// <param name="radius">Arc radius</param>
        /// <param name="arcLength">Arc length</param>
        /// <param name="backElementReference">Back element reference</param>
        /// <param name="backOffset">Back element offset</param>
        /// <param name="backTaperDefinition">Back taper definition</param>
        /// <param name="backTransitionDefinition">Back transition definition</param>
        /// <param name="intermediateLength">Intermediate element length</param>
        /// <param name="aheadTransitionDefinition">Ahead transition definition</param>
        /// <param name="mode">Mode (true if as, false if to)</param>
        /// <param name="arcHand">Arc hand</param>
        /// <param name="isReversedArc">Reversed arc or not</param>
        /// <param name="isMajor">Major or minor</param>
        /// <param name="isForward">Reference direction</param>
        /// <param name="truncateOption">Extra truncation or not</param>
        /// <param name="factory">Linear entity factory</param>
        /// <param name="constrainedPointEntity2dFactory">Constrained point factory</param>
        public ArcFromElementRule (Model.CivilModel civilModel, PointEntry startPoint, RadiusEntry radius, DistanceEntry arcLength, LinearEntity2d backElementReference,
             OffsetEntry backOffset, TaperDefinition backTaperDefinition, TransitionDefinition backTransitionDefinition,
             DistanceEntry intermediateLength, TransitionDefinition aheadTransitionDefinition, BoolEntry mode,
             OptionEntry<Hand> arcHand, BoolEntry isReversedArc, BoolEntry isMajor, BoolEntry isForward, OptionEntry<ElementExtendOrTrimElementOption> truncateOption, ILinearEntity2dFactory factory, IConstrainedPointEntity2dFactory constrainedPointEntity2dFactory)
            : base (civilModel, radius, arcLength, backElementReference, backOffset, backTaperDefinition,
             backTransitionDefinition, intermediateLength, aheadTransitionDefinition, arcHand, isMajor,
             truncateOption, constrainedPointEntity2dFactory)
           {
            AddEntry ((uint)EntryTag.StartPoint, startPoint.ShallowCopy ());
            Mode = mode;
            IsReversedArc = isReversedArc;
            IsForward = isForward;
            CreateGeometry (factory, false);
            }

        /// <summary>
        /// Creates new ArcFromElementRule instance from back reference element and arc sweep angle.
        /// </summary>
        /// <param name="civilModel"></param>
        /// <param name="startPoint">Start point</param>
        /// <param name="radius">Arc radius</param>
        /// <param name="arcSweep">Arc sweep angle</param>
        /// <param name="backElementReference">Back element reference</param>
        /// <param name="backOffset">Back element offset</param>
        /// <param name="backTaperDefinition">Back taper definition</param>
        /// <param name="backTransitionDefinition">Back transition definition</param>
        /// <param name="intermediateLength">Intermediate element length</param>
        /// <param name="aheadTransitionDefinition">Ahead transition definition</param>
        /// <param name="mode">Mode (true if as, false if to)</param>
        /// <param name="arcHand">Arc hand</param>
        /// <param name="isReversedArc">Reversed arc or not</param>
        /// <param name="isMajor">Major or minor</param>
        /// <param name="isForward">Reference direction</param>
        /// <param name="truncateOption">Extra truncation or not</param>
        /// <param name="factory">Linear entity factory</param>
        /// <param name="constrainedPointEntity2dFactory">Constrained point factory</param>
        public ArcFromElementRule (Model.CivilModel civilModel, PointEntry startPoint, RadiusEntry radius, AngleEntry arcSweep,
             LinearEntity2d backElementReference, OffsetEntry backOffset, TaperDefinition backTaperDefinition,
             TransitionDefinition backTransitionDefinition, DistanceEntry intermediateLength, TransitionDefinition aheadTransitionDefinition,
             BoolEntry mode, OptionEntry<Hand> arcHand, BoolEntry isReversedArc, BoolEntry isMajor, BoolEntry isForward,
             OptionEntry<ElementExtendOrTrimElementOption> truncateOption, ILinearEntity2dFactory factory, IConstrainedPointEntity2dFactory constrainedPointEntity2dFactory)
            : base (civilModel, radius, arcSweep, backElementReference, backOffset, backTaperDefinition,
             backTransitionDefinition, intermediateLength, aheadTransitionDefinition, arcHand, isMajor,
             truncateOption, constrainedPointEntity2dFactory)
           {
            AddEntry ((uint)EntryTag.StartPoint, startPoint.ShallowCopy ());
            Mode = mode;
            IsReversedArc = isReversedArc;
            IsForward = isForward;
            CreateGeometry (factory, false);
            }

        /// <summary>
        /// Creates new ArcFromElementRule instance from back reference element and arc sweep angle.
        /// </summary>
        /// <param name="civilModel"></param>
        /// <param name="startPoint"></param>
        /// <param name="radius"></param>
        /// <param name="arcSweep"></param>
        /// <param name="backElementReference"></param>
        /// <param name="backOffset"></param>
        /// <param name="backTaperDefinition"></param>
        /// <param name="backTransitionDefinition"></param>
        /// <param name="intermediateLength"></param>
        /// <param name="aheadTransitionDefinition"></param>
        /// <param name="arcHand"></param>
        /// <param name="isReversedArc"></param>
        /// <param name="isMajor"></param>
        /// <param name="isForward"></param>
        /// <param name="truncateOption"></param>
        /// <param name="templateElement"></param>
        /// <param name="constrainedPointEntity2dFactory"></param>
        /// <param name="mode">Mode (true if as, false if to)</param>
        public ArcFromElementRule (Model.CivilModel civilModel, PointEntry startPoint, RadiusEntry radius, AngleEntry arcSweep,
             LinearEntity2d backElementReference, OffsetEntry backOffset, TaperDefinition backTaperDefinition,
             TransitionDefinition backTransitionDefinition, DistanceEntry intermediateLength, TransitionDefinition aheadTransitionDefinition,
             BoolEntry mode, OptionEntry<Hand> arcHand, BoolEntry isReversedArc, BoolEntry isMajor, BoolEntry isForward, OptionEntry<ElementExtendOrTrimElementOption> truncateOption, LinearEntity2d templateElement, IConstrainedPointEntity2dFactory constrainedPointEntity2dFactory)
            : base (civilModel, radius, arcSweep, backElementReference, backOffset, backTaperDefinition,
                backTransitionDefinition, intermediateLength, aheadTransitionDefinition, arcHand, isMajor,
                truncateOption, constrainedPointEntity2dFactory)
           {
            AddEntry ((uint)EntryTag.StartPoint, startPoint.ShallowCopy ());
            Mode = mode;
            IsReversedArc = isReversedArc;
            IsForward = isForward;
            CreateGeometry (templateElement, false);
            }

        /// <summary>
        /// Creates new ArcFromElementRule instance from back reference element and a through point.
        /// </summary>
        /// <param name="civilModel"></param>
        /// <param name="startPoint">Start point</param>
        /// <param name="thruPoint">Point arc passes thru</param>
        /// <param name="endPoint">End point</param>
        /// <param name="backElementReference">Back element reference</param>
        /// <param name="backOffset">Back element offset</param>
        /// <param name="backTaperDefinition">Back taper definition</param>
        /// <param name="backTransitionDefinition">Back transition definition</param>
        /// <param name="intermediateLength">Intermediate element length</param>
        /// <param name="aheadTransitionDefinition">Ahead transition definition</param>
        /// <param name="mode">Mode (true if as, false if to)</param>
        /// <param name="arcHand">Arc hand</param>
        /// <param name="isReversedArc">Reversed arc or not</param>
        /// <param name="isMajor">Major or minor</param>
        /// <param name="isForward">Reference direction</param>
        /// <param name="truncateOption">Extra truncation or not</param>
        /// <param name="factory">Linear entity factory</param>
        /// <param name="constrainedPointEntity2dFactory">Constrined point factory</param>
        public ArcFromElementRule (Model.CivilModel civilModel, PointEntry startPoint, PointEntry thruPoint, PointEntry endPoint,
             LinearEntity2d backElementReference, OffsetEntry backOffset, TaperDefinition backTaperDefinition,
             TransitionDefinition backTransitionDefinition, DistanceEntry intermediateLength, TransitionDefinition aheadTransitionDefinition,
             BoolEntry mode, OptionEntry<Hand> arcHand, BoolEntry isReversedArc, BoolEntry isMajor, BoolEntry isForward, OptionEntry<ElementExtendOrTrimElementOption> truncateOption, ILinearEntity2dFactory factory, IConstrainedPointEntity2dFactory constrainedPointEntity2dFactory)
            : base (civilModel, thruPoint, endPoint, backElementReference, backOffset, backTaperDefinition,
             backTransitionDefinition, intermediateLength, aheadTransitionDefinition, arcHand, isMajor,
             truncateOption, constrainedPointEntity2dFactory)
           {
            // The through point goes to the base rule; the start point is still stored separately
            // and projected onto the offset back element when the arc is built.
            AddEntry ((uint)EntryTag.StartPoint, startPoint.ShallowCopy ());
            Mode = mode;
            IsReversedArc = isReversedArc;
            IsForward = isForward;
            CreateGeometry (factory, false);
            }

        /// <summary>
        /// Creates new ArcFromElementRule instance from back reference element and a through point.
        /// </summary>
        /// <param name="civilModel"></param>
        /// <param name="startPoint"></param>
        /// <param name="thruPoint"></param>
        /// <param name="endPoint"></param>
        /// <param name="backElementReference"></param>
        /// <param name="backOffset"></param>
        /// <param name="backTaperDefinition"></param>
        /// <param name="backTransitionDefinition"></param>
        /// <param name="backRadiusRatio"></param>
        /// <param name="arcHand"></param>
        /// <param name="isReversedArc"></param>
        /// <param name="isMajor"></param>
        /// <param name="isForward"></param>
        /// <param name="truncateOption"></param>
        /// <param name="factory"></param>
        /// <param name="constrainedPointEntity2dFactory"></param>
        /// <param name="mode">Mode (true if as, false if to)</param>
        public ArcFromElementRule (Model.CivilModel civilModel, PointEntry startPoint, PointEntry thruPoint, PointEntry endPoint,
            LinearEntity2d backElementReference, OffsetEntry backOffset, TaperDefinition backTaperDefinition,
            TransitionDefinition backTransitionDefinition, NaturalRatioEntry backRadiusRatio, BoolEntry mode, OptionEntry<Hand> arcHand, BoolEntry isReversedArc, BoolEntry isMajor, BoolEntry isForward,
            OptionEntry<ElementExtendOrTrimElementOption> truncateOption, ILinearEntity2dFactory factory, IConstrainedPointEntity2dFactory constrainedPointEntity2dFactory)
            : base (civilModel, thruPoint, endPoint, backElementReference, backOffset, backTaperDefinition,
            backTransitionDefinition, backRadiusRatio, arcHand, isMajor,
            truncateOption, constrainedPointEntity2dFactory)
           {
            // This overload passes a back radius ratio to the base rule in place of the
            // intermediate length and ahead transition.
            AddEntry ((uint)EntryTag.StartPoint, startPoint.ShallowCopy ());
            Mode = mode;
            IsReversedArc = isReversedArc;
            IsForward = isForward;
            CreateGeometry (factory, false);
            }

        const string TAG_BackTaper = "ArcFromBackTaper";
        const string TAG_BackTransition = "ArcFromBackTransition";
        const string TAG_Curve = "ArcFromCurve";
        const string TAG_BackTransitionAheadSpiral = "ArcFromBackTransitionAheadSpiral";
        const string TAG_BackTransitionIntermediateElement = "ArcFromBackTransitionIntermediateElement";

        /// <summary>
        /// Defaults to false until a constructor or setter replaces the entry.
        /// </summary>
        BoolEntry m_isReversedArc = new BoolEntry (false);
        /// <summary>
        /// Reversed arc or not
        /// </summary>   
        public BoolEntry IsReversedArc { get { return m_isReversedArc; } set { m_isReversedArc = value; } }

        // This is the reference direction and will negate the result of the reference element. 
        BoolEntry m_isForward = new BoolEntry (false);

        /// <summary>
        /// This is the reference direction and will negate the result of the reference element. 
        /// </summary>
        public BoolEntry IsForward { get { return m_isForward; } set { m_isForward = value; } }

        /// <summary>
        /// True selects "as" behaviour, where length, sweep, end point or end direction limit the
        /// arc; false selects "to".
        /// </summary>
        BoolEntry m_mode = new BoolEntry (false);

        /// <summary>
        /// Mode (true if as, false if to)
        /// </summary>
        public BoolEntry Mode { get { return m_mode; } set { m_mode = value; } }

        /// <summary>
        /// Start point
        /// </summary>
        public virtual PointEntry StartPoint { get { return GetEntry ((uint)EntryTag.StartPoint) as PointEntry; } }

        /// <summary>
        /// Sets start point
        /// </summary>
        /// <param name="startPoint">Start point</param>
        public void SetStartPoint (PointEntry startPoint)
           {
            // if currently not added then add and return
            if (GetEntry ((uint)EntryTag.StartPoint) == null)
                {
                // The first call adds the entry; later calls replace it, so there is only ever one
                // start point entry.
                AddEntry ((uint)EntryTag.StartPoint, startPoint.ShallowCopy ());
                return;
                }

            // if the value has changed then update
            if (StartPoint != startPoint)
                {
                // Replaces the entry only when the passed entry differs from the stored one, as
                // compared by the != operator of PointEntry; the stored value is always a shallow
                // copy.
                ReplaceEntry ((uint)EntryTag.StartPoint, StartPoint, startPoint.ShallowCopy ());
                }
            }

        /// <summary>
        /// Returns null when no start point entry exists, before any construction or any change to
        /// the back element constrained point.
        /// </summary>
        protected override LinearElement ConstructTarget ()
           {
            if (null == StartPoint)
                return null;

            // uses TLCL constructor
            // for just the main converted / translated curve.
            Func<Func<ArcConstructionType, TLCLToElementConstructor>, LinearElement>
                GetMainCurveElement = initializer =>
                {
                    // The preliminary curve is always built by through point, whatever method the
                    // caller chose, because its only purpose is to yield a radius.
                    var curve = initializer (ArcConstructionType.ByThru);
                    curve.EndPoint = ThruPoint.Value;
                    // May return null when no arc fits the hand, reversal and major flags; the
                    // caller treats null as failure.
                    var proposedCurve = curve.GetMainCurveSolution (Hand.Value, IsReversedArc.Value, IsMajor.Value);
                    return proposedCurve;
                };

            // Builds a constructor seeded with the back element, offset, start point and
            // direction; it is called once for the main build and once more inside the preliminary
            // build when no radius is given.
            Func<ArcConstructionType, TLCLToElementConstructor> GetTLCLPart = calculationMethod =>
               {
                   // if there is no Point provided then just use the inset that is because element promises to be tangent 
                   // to the input element at some other point like a known through point or end side.
                   DPoint3d pointOnBackElement = (EndPoint) != null ? EndPoint.Value : new DPoint3d (0, 0, 0);
                   var curve = GetTLCL (pointOnBackElement, calculationMethod);
                   curve.OffsetToElement = BackOffset.Value;

                   // An attempt to address the failures found in Session67
                   // Problem is that the offset pops onto the element very often, 
                   // so the element has force extended to some distance and the StartPoint is possibly not on offset element
                   var output = Helpers.ExtendElement (BackElement.BaseGeometry.GetOffsetElement (BackOffset.Value))
                                        .ProjectPointOnPerpendicular (StartPoint.Value);
                   var definitiveStartPoint = output.Coordinates;
                   curve.StartPoint = definitiveStartPoint;
                   // Forward comes from IsForward, which is flipped whenever the reference is
                   // reversed.
                   curve.Forward = IsForward.Value;

                   return curve;
               };

            // Stays null only until one of the two branches below assigns it.
            TLCLToElementConstructor curveResult = null;

            // Intial estimate actually changes based on the dependency
            if ( (Radius != null) || Mode.Value)
            {
                curveResult = GetTLCLPart (ArcConstructionType.ByRadius);
            }
            else
            {
                curveResult = GetTLCLPart (ArcConstructionType.ByThru);
            }

            //Must set the Radius and Thru Point
            if (Radius != null)
            {
                // With a known radius, the end point doubles as the through point, so in "to" mode
                // the arc runs to it.
                curveResult.ArcRadius = Radius.Value;
                if (EndPoint != null)
                    curveResult.ThruPoint = curveResult.EndPoint = EndPoint.Value;
            }
            else
            {
                // need to find the radius first so we can create a proper solution using the thru point!
                var prelimSolution = GetMainCurveElement (GetTLCLPart);
                if (prelimSolution != null)
                {
                    curveResult.ArcRadius = (prelimSolution as CircularArc).Radius;
                }
                else
                {
                    // The constrained point is marked in error so that dependants see the failure
                    // rather than stale coordinates.
                    BackElementConstrainedPoint.SetError ();
                    return null;
                }
                // Here the end point of the main construction is the through point, not EndPoint.
                curveResult.EndPoint =  ThruPoint.Value;
            }

            // In "as" mode only the first present value, in the order length, sweep, end point,
            // end direction, is applied; the rest are ignored.
            if (Mode.Value) //As Mode
            {
                if (ArcLength != null)
                {
                    curveResult.ArcLength = ArcLength.Value;
                }
                else if (ArcSweepAngle != null)
                {
                    curveResult.ArcSweep = ArcSweepAngle.Value;
                }
                else if (EndPoint != null)
                {
                    // Reassigns the end point even when the radius branch already set it, with the
                    // same value.
                    curveResult.EndPoint = EndPoint.Value;
                }
                else if (ArcEndTangentDirection != null)
                {
                    curveResult.ArcEndDirection = ArcEndTangentDirection.Value;
                }
            }

            // Actual Solution
            LinearElement element = curveResult.GetSolution (Hand.Value, IsReversedArc.Value, IsMajor.Value);


            // Exists for a variety of arcs built by various 
            // criteria (pt & dir, pt & length, pt to, pt as).  In all cases the back element was constructed
            // via start point & length.  The issue was that the back element reference end "constructed" point was 
            // not updated which resulted in subsequent geometry tags

            if (element != null)
            {
                // The back element constrained point takes the start of the solution before any
                // reversal, so it marks where the arc meets the back element and later tags read
                // the updated point.
                BackElementConstrainedPoint.SetCoordinates (element.StartPoint.Coordinates);
            }
            else
            {
                // A failed solution leaves the constrained point in error, not at its previous
                // coordinates.
                BackElementConstrainedPoint.SetError ();
            }

            // Reverse no matter how it was created
            if (element != null && ReverseStatus)
            {
                // Reversal needs a complex, so a single element is wrapped in a one-item
                // LinearComplex first; the returned type then differs from the unreversed case.
                element = new LinearComplex(new LinearElement[1] { element });
                ((element as LinearComplex)).Reverse();
            }

            return element;
            }

        #region TAGGING
        /// <summary>
        /// Lists the parts present in the built geometry, numbered from 1 in the fixed order taper,
        /// transition, intermediate element, ahead spiral, curve. GetGeometryFromTag relies on this
        /// order and numbering, so a missing part shifts the numbers of those after it.
        /// </summary>
        private List<GeometryTagBucket> GetValidGeometryTags ()
           {
            // The capacity is only an initial size; up to five buckets may be added.
            List<GeometryTagBucket> result = new List<GeometryTagBucket> (3);

            int tagCount = 0;

            // Each number is given only when its part exists, so numbers stay consecutive with no
            // gaps.
            if (null != GetBackTaperGeometry ())
                result.Add (new GeometryTagBucket (++tagCount, ArcByElementRule.Tags.BackTaper));
            if (null != GetBackTransitionGeometry ())
                result.Add (new GeometryTagBucket (++tagCount, ArcByElementRule.Tags.BackTransition));
            if (null != GetBackTransitionIntermediateElementGeometry ())
                result.Add (new GeometryTagBucket (++tagCount, ArcByElementRule.Tags.BackTransitionIntermediateElement));
            if (null != GetBackTransitionAheadSpiralGeometry ())
                result.Add (new GeometryTagBucket (++tagCount, ArcByElementRule.Tags.BackTransitionAheadSpiral));
            if (null != GetCurveGeometry ())
                result.Add (new GeometryTagBucket (++tagCount, ArcByElementRule.Tags.Curve));

            return result;
           }

        // for convention sake only EntryTag
        private enum EntryTag : uint
           {
            /// <summary>
            /// The key under which the start point entry is stored and looked up; it must not clash
            /// with keys used by the base rule, and changing it breaks lookup of entries stored
            /// with the old key.
            /// </summary>
            StartPoint = 14,
            }

        List<GeometryTagBucket> IGeometryTagProvider.GetValidGeometryTags () { return GetValidGeometryTags (); }

        LinearElement IGeometryTagProvider.GetGeometryFromTag (GeometryTag tag)
           {
            // Tags are resolved against the current target geometry, so they are valid only for
            // the geometry last built.
            return GeometryTag.GetGeometryFromTag (tag, GetValidGeometryTags (), TargetLinearEntity.BaseGeometry as LinearComplex);
           }
        #endregion

        internal override void UpdateOnReversedReference ()
           {
            // The direction flag is flipped before the base update so that anything the base
            // rebuilds already uses the new direction; flipping twice restores the original.
            IsForward.Value = !IsForward.Value;
            base.UpdateOnReversedReference ();
           }

        /// <summary>
        /// The given point becomes the constructor's end point; taper and both transition links
        /// come from the base rule.
        /// </summary>
        internal TLCLToElementConstructor GetTLCL (DPoint3d endPoint, ArcConstructionType calculationMethod)
        {
            var target = new TLCLToElementConstructor (BackLinearElement, endPoint, calculationMethod);
            target.BackTaper = GetBackTaper ();            
            // The "as" cast gives null when the transition is not a TransitionLink, and the
            // constructor then gets no back transition.
            target.BackTransitionLink = GetBackTransition () as TransitionLink;           
            target.AheadTransitionLink = GetBackTransitionAheadSpiralLink () as TransitionLink;
           
            // Tangent length is set only when an intermediate length entry exists; otherwise the
            // constructor keeps its own default.
            if (BackTransitionIntermediateElementLength != null)
            {
                target.TangentLength = BackTransitionIntermediateElementLength.Value;
            }

            return target;
        }
        }
    }
