using Bentley.GeometryNET;
using Bentley.RalmeNo.ExceptionManagement;
using Bentley.RalmeNo.Geometry;
using Bentley.RalmeNo.LinearGeometry.ComplexConstructions;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Model.Clone;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Objects.Data;
using System;
using System.Collections.Generic;
using System.Linq;
using Bentley.RalmeNo.LinearGeometry;


namespace Bentley.RalmeNo.GeometryModel
{
    /// <summary>
    /// Rule that creates within the curve set an arc specified by an thru point or a radius constraint and an end, defined by an end point or an arc direction constraint, 
    /// arc-to-element curve rule consists of constructing a tangent from the back-element constrained point to the offset back-element, and from the fixed end point constructing
    /// a line to the offset back-element such that this line is tangent to the computed arc. 
    /// If a radius constraint has been applied, the end point of the arc will be constrained to reside on the arc. 
    /// If the arc is defined by a thru point, the thru point will be constrained to reside along the arc.
    /// If an arc direction has been specified, no constraint will be enforced.
    /// </summary>
    public class ArcToElementRule : ArcByElementRule, IGeometryTagProvider
    {
        #region Custom Create methods

        internal static ArcToElementRule Create()
        {
            return new ArcToElementRule();
        }

        #endregion Custom Create methods

        #region Constructors

        protected ArcToElementRule()
            : base()
        { 
            //	This constructor should only be used by Create.
        }
        /// <summary>
        /// constructor for radius and end point defined ArcToElementRule
        /// </summary>
        /// <param name="civilModel"></param>
        /// <param name="radius"></param>
        /// <param name="endPoint"></param>
        /// <param name="backElementReference"></param>
        /// <param name="backOffset"></param>
        /// <param name="arcHand"></param>
        /// <param name="reverseSolution"></param>
        /// <param name="isMajor"></param>
        /// <param name="backTaperDefinition"></param>
        /// <param name="backTransitionDefinition"></param>
        /// <param name="intermediateLength"></param>
        /// <param name="aheadTransitionDefinition"></param>
        /// <param name="truncateOption"></param>
        /// <param name="factory"></param>
        public ArcToElementRule(CivilModel civilModel,
            RadiusEntry radius,
            PointEntry endPoint,
            LinearEntity2d backElementReference,
            OffsetEntry backOffset,
            TaperDefinition backTaperDefinition,
            TransitionDefinition backTransitionDefinition,
            DistanceEntry intermediateLength,
            TransitionDefinition aheadTransitionDefinition,
            OptionEntry<Hand> arcHand,
            OptionEntry<ReverseSolution> reverseSolution,
            BoolEntry isMajor,
            OptionEntry<ElementExtendOrTrimElementOption> truncateOption,
            ILinearEntity2dFactory factory,
            IConstrainedPointEntity2dFactory constrainedPointEntity2dFactory)
            : base(civilModel,
            radius,
            endPoint,
            backElementReference,
            backOffset,
            backTaperDefinition,
            backTransitionDefinition,
            intermediateLength,
            aheadTransitionDefinition,
            arcHand,
            isMajor,
            truncateOption,
            constrainedPointEntity2dFactory) /* This constructor should only be used by Control. */
        {
            m_solutionSelection = reverseSolution;
            CreateGeometry(factory, false);
        }
        /// <summary>
        /// constructor for ArcToElementRule with thru point and end point specified
        /// </summary>
        /// <param name="civilModel"></param>
        /// <param name="thruPoint"></param>
        /// <param name="endPoint"></param>
        /// <param name="backElementReference"></param>
        /// <param name="backOffset"></param>
        /// <param name="arcHand"></param>
        /// <param name="reverseSolution"></param>
        /// <param name="isMajor"></param>
        /// <param name="backTaperDefinition"></param>
        /// <param name="backTransitionDefinition"></param>
        /// <param name="intermediateLength"></param>
        /// <param name="aheadTransitionDefinition"></param>
        /// <param name="truncateOption"></param>
        /// <param name="factory"></param>
        public ArcToElementRule(CivilModel civilModel,
            PointEntry thruPoint,
            PointEntry endPoint,
            LinearEntity2d backElementReference,
            OffsetEntry backOffset, 
            TaperDefinition backTaperDefinition,
            TransitionDefinition backTransitionDefinition,
            DistanceEntry intermediateLength,
            TransitionDefinition aheadTransitionDefinition,
            OptionEntry<Hand> arcHand, 
            OptionEntry<ReverseSolution> reverseSolution, 
            BoolEntry isMajor,
            OptionEntry<ElementExtendOrTrimElementOption> truncateOption,
            ILinearEntity2dFactory factory,
            IConstrainedPointEntity2dFactory constrainedPointEntity2dFactory)
            : base(civilModel,
            thruPoint, 
            endPoint, 
            backElementReference,
            backOffset,
            backTaperDefinition,
            backTransitionDefinition,
            intermediateLength,
            aheadTransitionDefinition,
            arcHand,
            isMajor,
            truncateOption,
            constrainedPointEntity2dFactory) /* This constructor should only be used by Control. */
        {
            m_solutionSelection = reverseSolution;
            CreateGeometry(factory, false);
        }
        /// <summary>
        /// constructor for ArcToElementRule with constrained by direction and end point defined
        /// </summary>
        /// <param name="civilModel"></param>
        /// <param name="endDirection"></param>
        /// <param name="endPoint"></param>
        /// <param name="backElementReference"></param>
        /// <param name="backOffset"></param>
        /// <param name="arcHand"></param>
        /// <param name="reverseSolution"></param>
        /// <param name="isMajor"></param>
        /// <param name="backTaperDefinition"></param>
        /// <param name="backTransitionDefinition"></param>
        /// <param name="intermediateLength"></param>
        /// <param name="aheadTransitionDefinition"></param>
        /// <param name="truncateOption"></param>
        /// <param name="factory"></param>
        public ArcToElementRule(CivilModel civilModel,
            DirectionEntry endDirection,
            PointEntry endPoint,
            LinearEntity2d backElementReference,
            OffsetEntry backOffset,
            TaperDefinition backTaperDefinition,
            TransitionDefinition backTransitionDefinition,
            DistanceEntry intermediateLength,
            TransitionDefinition aheadTransitionDefinition,
            OptionEntry<Hand> arcHand,
            OptionEntry<ReverseSolution> reverseSolution,
            BoolEntry isMajor,
            OptionEntry<ElementExtendOrTrimElementOption> truncateOption,
            ILinearEntity2dFactory factory,
            IConstrainedPointEntity2dFactory constrainedPointEntity2dFactory)
            : base(civilModel,
            endDirection,
            endPoint,
            backElementReference,
            backOffset,
            backTaperDefinition,
            backTransitionDefinition,
            intermediateLength,
            aheadTransitionDefinition,
            arcHand,
            isMajor,
            truncateOption,
            constrainedPointEntity2dFactory) /* This constructor should only be used by Control. */
        {
            m_solutionSelection = reverseSolution;
            CreateGeometry(factory, false);
        }
        /// <summary>
        /// constructor for ArcToElementRule for DC with natural ratio
        /// </summary>
        /// <param name="civilModel"></param>
        /// <param name="radius"></param>
        /// <param name="endPoint"></param>
        /// <param name="backElementReference"></param>
        /// <param name="backOffset"></param>
        /// <param name="arcHand"></param>
        /// <param name="reverseSolution"></param>
        /// <param name="isMajor"></param>
        /// <param name="backTaperDefinition"></param>
        /// <param name="backTransitionDefinition"></param>
        /// <param name="backRadiusRatio"></param>
        /// <param name="truncateOption"></param>
        /// <param name="factory"></param>
        public ArcToElementRule(CivilModel civilModel,
            RadiusEntry radius,
            PointEntry endPoint,
            LinearEntity2d backElementReference,
            OffsetEntry backOffset,
            TaperDefinition backTaperDefinition,
            TransitionDefinition backTransitionDefinition,
            NaturalRatioEntry backRadiusRatio,
            OptionEntry<Hand> arcHand,
            OptionEntry<ReverseSolution> reverseSolution,
            BoolEntry isMajor,
            OptionEntry<ElementExtendOrTrimElementOption> truncateOption,
            ILinearEntity2dFactory factory,
            IConstrainedPointEntity2dFactory constrainedPointEntity2dFactory)
            : base(civilModel,
            radius,
            endPoint,
            backElementReference,
            backOffset,
            backTaperDefinition,
            backTransitionDefinition,
            backRadiusRatio,
            arcHand,
            isMajor,
            truncateOption,
            constrainedPointEntity2dFactory) /* This constructor should only be used by Control. */
        {
            m_solutionSelection = reverseSolution;
            CreateGeometry(factory, false);
        }
        /// <summary>
        /// constructor for ArcToElementRule for DC with natural ratio
        /// </summary>
        /// <param name="civilModel"></param>
        /// <param name="thruPoint"></param>
        /// <param name="endPoint"></param>
        /// <param name="backElementReference"></param>
        /// <param name="backOffset"></param>
        /// <param name="arcHand"></param>
        /// <param name="reverseSolution"></param>
        /// <param name="isMajor"></param>
        /// <param name="backTaperDefinition"></param>
        /// <param name="backTransitionDefinition"></param>
        /// <param name="backRadiusRatio"></param>
        /// <param name="truncateOption"></param>
        /// <param name="factory"></param>
        public ArcToElementRule(CivilModel civilModel,
            PointEntry thruPoint,
            PointEntry endPoint,
            LinearEntity2d backElementReference,
            OffsetEntry backOffset,
            TaperDefinition backTaperDefinition,
            TransitionDefinition backTransitionDefinition,
            NaturalRatioEntry backRadiusRatio,
            OptionEntry<Hand> arcHand,
            OptionEntry<ReverseSolution> reverseSolution,
            BoolEntry isMajor,
            OptionEntry<ElementExtendOrTrimElementOption> truncateOption,
            ILinearEntity2dFactory factory,
            IConstrainedPointEntity2dFactory constrainedPointEntity2dFactory)
            : base(civilModel,
            thruPoint,
            endPoint,
            backElementReference,
            backOffset,
            backTaperDefinition,
            backTransitionDefinition,
            backRadiusRatio,
            arcHand,
            isMajor,
            truncateOption,
            constrainedPointEntity2dFactory) /* This constructor should only be used by Control. */
        {
            m_solutionSelection = reverseSolution;
            CreateGeometry(factory, false);
        }
        /// <summary>
        /// constructor for ArcToElementRule for DC with natural ratio
        /// </summary>
        /// <param name="civilModel"></param>
        /// <param name="endDirection"></param>
        /// <param name="endPoint"></param>
        /// <param name="backElementReference"></param>
        /// <param name="backOffset"></param>
        /// <param name="arcHand"></param>
        /// <param name="reverseSolution"></param>
        /// <param name="isMajor"></param>
        /// <param name="backTaperDefinition"></param>
        /// <param name="backTransitionDefinition"></param>
        /// <param name="backRadiusRatio"></param>
        /// <param name="truncateOption"></param>
        /// <param name="factory"></param>
        public ArcToElementRule(CivilModel civilModel,
            DirectionEntry endDirection,
            PointEntry endPoint,
            LinearEntity2d backElementReference,
            OffsetEntry backOffset,
            TaperDefinition backTaperDefinition,
            TransitionDefinition backTransitionDefinition,
            NaturalRatioEntry backRadiusRatio,
            OptionEntry<Hand> arcHand,
            OptionEntry<ReverseSolution> reverseSolution,
            BoolEntry isMajor,
            OptionEntry<ElementExtendOrTrimElementOption> truncateOption,
            ILinearEntity2dFactory factory,
            IConstrainedPointEntity2dFactory constrainedPointEntity2dFactory)
            : base(civilModel,
            endDirection,
            endPoint,
            backElementReference,
            backOffset,
            backTaperDefinition,
            backTransitionDefinition,
            backRadiusRatio,
            arcHand,
            isMajor,
            truncateOption,
            constrainedPointEntity2dFactory) /* This constructor should only be used by Control. */
        {
            m_solutionSelection = reverseSolution;
            CreateGeometry(factory, false);
        }
        #endregion Constructors

        #region Site Data

        /// <summary>
        /// Solution selection for an arc along the back-element for arc-to-element rule
        /// </summary>
        public OptionEntry<ReverseSolution> SolutionSelection
        { 
            get
            {
                return m_solutionSelection;
            }
            set
            {
                m_solutionSelection = value;
            }
        }
        #endregion Site Data

        #region Overridden Virtual Protected Methods

        protected override LinearElement GetUsableBackGeometricElement(LinearElement element)
        {
            // Only a defined spiral leading into the arc from the back transition changes the back
            // element; without one the element is used as given.
            if(!(GetBackTransitionAheadSpiralLink() as TransitionLink).IsDefined)
                return element;
            //  if the back transition spiral is defined, we must convert the back element
            //  into a simple set of geometry.
            //  The existing curve command currently will simply align to any number
            //  of back elements, and will simply extend each back element to the
            //  intersection point with the arc.  This exactly duplicates that behavior
            LinearComplex comp = element as LinearComplex;
            if (comp != null)
            {
                // Flattening to a curve-set complex lets a single wrapped child be taken apart
                // below; any other shape, including more than one sub-element, falls through and
                // the element is returned unchanged.
                LinearComplex newComp = comp.ConvertToCurveSetComplex(CurveSetType.Same) as LinearComplex;
                if (newComp != null && newComp.SubLinearElementsCount == 1)
                {
                    //  if this is not defined, use the geometry from the transition
                    LinearElement le = newComp.GetSubLinearElements()[0];
                    LinearComplex child = le as LinearComplex;
                    if (child != null)
                    {
                        // A child with several pieces is taken to hold a leading piece ahead of
                        // the usable geometry, so index 1 is chosen; a one-piece or condensed
                        // child has only the element itself at index 0.
                        LinearElement[] leCollection = child.GetSubLinearElements();
                        //  convert to simple geometry.  If we were condensed, don't do it...
                        if (leCollection.Length == 1 || (child.CurveSetType & CurveSetType.Condensed) == CurveSetType.Condensed)
                            return leCollection[0];

                        // This assumes at least two pieces; the check above makes sure a
                        // single-piece child never reaches this index.
                        return leCollection[1];
                    }
                    else
                        return le;
                }
            }
            return element;
        }

        protected override LinearElement ConstructTarget()
        {
            // A null end point still yields a constructor, seeded at the origin; the real end
            // point is assigned further down only when one exists.
            DPoint3d endCoord = EndPoint == null ? new DPoint3d(0.0, 0.0, 0.0) : EndPoint.Value;
            TLCLToElementConstructor constructor = GetTLCL(endCoord);
            bool isMajor = IsMajor.Value;

            // The offset is applied before the construct type is chosen, so each branch below
            // works against the offset back element rather than the element itself.
            constructor.OffsetToElement = BackOffset.Value;
            // These checks run in sequence, so when several constraints are set the last matching
            // one fixes ConstructType: an end direction overrides a thru point, which overrides a
            // radius.
            if (Radius != null)
            {
                constructor.ArcRadius = Radius.Value;
                constructor.ConstructType = ArcConstructionType.ByRadiusAndEnd;
            }
            if (ThruPoint != null)
            {
                constructor.ThruPoint = ThruPoint.Value;
                constructor.ConstructType = ArcConstructionType.ByThroughPointAndEnd;
                // A thru point fixes which arc is meant, so major and minor are not a free choice
                // and the first attempt always asks for the minor solution.
                isMajor = false;   //  isMajor doesn't make sense for a thru point...
            }
            if (EndDirection != null)
            {
                constructor.ArcEndDirection = EndDirection.Value;
                constructor.ConstructType = ArcConstructionType.ByEndDirectionAndRadius;
            }
            if (EndPoint != null)
            {
                constructor.EndPoint = EndPoint.Value;
            }
            // Any SolutionSelection value other than ReverseSolution.True counts as not reversed.
            bool reverseSolution = false;
            if (SolutionSelection.Value == ReverseSolution.True)
                reverseSolution = true;

            LinearElement result = null;
            // GetSolution returns null when no arc fits the given hand, solution and size; the
            // fallbacks below rely on that null.
            result = constructor.GetSolution(Hand.Value, reverseSolution, isMajor);

            //  if this didn't work, try with the opposite sense on reverseSolution and isMajor - one of them should work.
            if (result == null && ThruPoint != null)
            {
                // With a thru point both flags are flipped together; isMajor was forced to false
                // above, so this retry asks for the major arc with the opposite solution.
                result = constructor.GetSolution(Hand.Value, !reverseSolution, !isMajor);
            }
            if (result == null && Radius != null)
            {
                // With a radius only the solution side is flipped and the user's major choice is
                // kept. If both a thru point and a radius are set and the first retry also fails,
                // this runs as a third attempt.
                result = constructor.GetSolution(Hand.Value, !reverseSolution, isMajor);
            }

            // A zero-length result is handled like a failure, so the back constrained point is
            // flagged in error rather than being placed on a degenerate element.
            if (result != null && result.Length != 0.0)    //  do not except to have a zero length line.  
            {
                // Callers always receive a LinearComplex, so a bare element is wrapped before it
                // is returned or reversed.
                if (!(result is LinearComplex))
                    result = new LinearComplex(new LinearElement[] { result });
                // The back constrained point follows wherever the solved curve leaves the back
                // element. It is set before any reversal, so it always uses the unreversed start.
                BackElementConstrainedPoint.SetCoordinates(result.StartPoint.Coordinates);

                //  seems silly to spend a whole method for this last bit of work...
                if (result != null && ReverseStatus)
                {
                    // The complex is wrapped once more before Reverse, so the reversal acts on the
                    // new outer wrapper.
                    result = new LinearComplex(new LinearElement[] { result });
                    (result as LinearComplex).Reverse();
                }
                return result;
            }
            else
            {
                // On failure the constrained point is marked in error rather than left at its
                // previous coordinates, and the caller gets null.
                BackElementConstrainedPoint.SetError();
                return null;
            }
        }

        /// <summary>
        /// This method computes an intersection station and then returns null whatever the input;
        /// Item(0) assumes at least one intersection.
        /// </summary>
        private LinearElement GetLineDirectionAndEndPointSolution(Line offsetElement, 
            double endDirection, DPoint3d endPoint, Hand hand, bool  isReverseCurve)
        {              
            Line direction = Line.Create4(endPoint, endDirection);
            LinearIntersectionCollection intesections = offsetElement.Intersect(direction);
            double stationOnOffset = intesections.Item(0).PointOn1.DistanceAlong;
            return null;

        }

        /// <summary>
        /// Tags are numbered from 1 in a fixed order (taper, transition, intermediate, ahead
        /// spiral, curve), and only pieces that currently have geometry are listed. A tag's number
        /// therefore shifts when an earlier piece is missing, e.g. no taper makes Curve number 4
        /// instead of 5 when the rest exist.
        /// </summary>
        private List<GeometryTagBucket> GetValidGeometryTags()
        {
            List<GeometryTagBucket> validGeometry = new List<GeometryTagBucket>(3);
            int index = 0;
            if (GetBackTaperGeometry() != null)
            {
                validGeometry.Add(new GeometryTagBucket(++index, ArcByElementRule.Tags.BackTaper));
            }
            if (GetBackTransitionGeometry() != null)
            {
                validGeometry.Add(new GeometryTagBucket(++index, ArcByElementRule.Tags.BackTransition));
            }
            if (GetBackTransitionIntermediateElementGeometry() != null)
            {
                validGeometry.Add(new GeometryTagBucket(++index, ArcByElementRule.Tags.BackTransitionIntermediateElement));
            } 
            if (GetBackTransitionAheadSpiralGeometry() != null)
            {
                validGeometry.Add(new GeometryTagBucket(++index, ArcByElementRule.Tags.BackTransitionAheadSpiral));
            }
            if (GetCurveGeometry() != null)
            {
                validGeometry.Add(new GeometryTagBucket(++index, ArcByElementRule.Tags.Curve));
            }
            return validGeometry;
        }
        #endregion Overridden Virtual Protected Methods

        #region Private Data

        /// <summary>
        /// The default is not reversed, so a rule built by Create without a selection tries the
        /// normal solution first.
        /// </summary>
        private OptionEntry<ReverseSolution> m_solutionSelection = new OptionEntry<ReverseSolution>(ReverseSolution.False);

        #endregion Private Data
  }
}
