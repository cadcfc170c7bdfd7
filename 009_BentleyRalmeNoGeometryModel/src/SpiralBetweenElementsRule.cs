/*
 * Builds a spiral transition between a back and an ahead linear element, each moved by its own
 * offset, and exposes the pieces of the result through geometry tags. ConstructTarget first tries
 * the arc-to-arc S-curve or C-curve solvers when both offset elements are circular arcs, choosing
 * between them by CommonRadius. If those give nothing, it falls back to
 * SFromElementToElementConstructor with a side taken from the solution selection. The constructor
 * stores the ratio, radius and length entries and the option entries before it calls
 * CreateGeometry. The solver therefore reads them all. The tag methods then split the resulting
 * LinearComplex into back transition, intermediate element and ahead transition, numbered in
 * order.
 */
using System;
using System.Collections.Generic;

using Bentley.GeometryNET;
using Bentley.RalmeNo.Geometry;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.LinearGeometry.ComplexConstructions;
using Bentley.RalmeNo.LinearGeometry.Regression;
using Bentley.RalmeNo.Model;

namespace Bentley.RalmeNo.GeometryModel
{
    /*==========================================================================+
    |                         SpiralBetweenElementsRule                                 |
    +==========================================================================*/

    public class SpiralBetweenElementsRule : TransitionRule, IGeometryTagProvider
    {
        // entry
        private enum EntryTag : int
        {
            /// <summary>
            /// Keys for the entries held in the rule's tagged entry store; the SpiralRatio,
            /// CommonRadius and IntermediateElementLength properties and setters read and write
            /// through these keys.
            /// </summary>
            BackOffset                          = 1,
            AheadOffset                         = 2,
            SpiralRatio                         = 13,
            CommonRadius                        = 14,
            IntermediateElementLength           = 15,
        }
        //geometry target construction
        private enum TargetTag : int
        {
            /// <summary>
            /// Identifiers for the two constrained point targets that ConstructTarget updates from
            /// the start and end of the built geometry.
            /// </summary>
            BackConstrainedPoint                = 1,
            AheadConstrainedPoint               = 2
        }

        #region Geometry Tag

        /// <summary>
        /// Names passed to GeometryTag.InitializeTag, so each tag's identity is tied to these
        /// strings.
        /// </summary>
        private const string TAG_BackTransition = "SBE_BackTransition";
        private const string TAG_AheadTransition = "SBE_AheadTransition";
        private const string TAG_IntermediateElement = "SBE_IntermediateElement";
        private const string TAG_SingleSpiral = "SBE_SingleSpiral";

        /// <summary>
        /// Each property hands its own static field by reference to GeometryTag.InitializeTag,
        /// together with its name and the CurveSetComponent it stands for.
        /// </summary>
        public static class Tags
        {
            private static GeometryTag s_backTransition;
            private static GeometryTag s_aheadTransition;
            private static GeometryTag s_intermediateElement;
            private static GeometryTag s_singleSpiral;
            
            public static GeometryTag BackTransition
            {
                get { 
                    return GeometryTag.InitializeTag
                        (ref s_backTransition, TAG_BackTransition, CurveSetComponent.BackTransition);
                }
            }
            public static GeometryTag AheadTransition
            {
                get { 
                    return GeometryTag.InitializeTag
                        (ref s_aheadTransition, TAG_AheadTransition, CurveSetComponent.AheadTransition);
                }
            }
            public static GeometryTag IntermediateElement
            {
                get { 
                    return GeometryTag.InitializeTag
                        (ref s_intermediateElement, TAG_IntermediateElement, CurveSetComponent.IntermediateElementLine);
                }
            }
            public static GeometryTag SingleSpiral
            {
                get { 
                    return GeometryTag.InitializeTag
                        (ref s_singleSpiral, TAG_SingleSpiral, CurveSetComponent.SingleSpiral);
                }
            }
        }

        #endregion
        #region Fields

        /// <summary>
        /// Filled lazily by the Log property, and stays null until that property is first read.
        /// </summary>
        private Bentley.Logging.ILogger m_logger;
        #endregion

        #region Entries

        /// <summary>
        /// ConstructTarget reads this value in two ways: as a number passed to the arc solvers, and
        /// minus one as a TransitionSide in the fallback path.
        /// </summary>
        public enum SolutionSelection { One = 1, Two = 2, Three = 3, Four = 4 }
        /// <summary>
        /// Two is the default, and ConstructTarget may overwrite this stored value with Two when
        /// the arc solvers are used.
        /// </summary>
        OptionEntry<SolutionSelection> m_solutionSelection
            = new OptionEntry<SolutionSelection>(SolutionSelection.Two);

        DPoint3d m_nearPoint = new DPoint3d(0.0, 0.0);

        /// <summary>
        /// Defaults to None and is passed to both arc solvers; the C-curve solver receives it cast
        /// to the LCL constructor's FloatingElement type.
        /// </summary>
        OptionEntry<LTLFromCurveToCurveConstructor.FloatingElement> m_floatingElement
            = new OptionEntry<LTLFromCurveToCurveConstructor.FloatingElement>(LTLFromCurveToCurveConstructor.FloatingElement.None);

        public OptionEntry<LTLFromCurveToCurveConstructor.FloatingElement> FloatingElement
        {
            get
            {
                return m_floatingElement;
            }
            set
            {
                m_floatingElement = value;
            }
        }

        #endregion

        #region Properties

        /// <summary>
        /// The casts assume the entry stored under each key has the matching entry type.
        /// </summary>
        public RatioEntry SpiralRatio
        {
            get { return (RatioEntry)this.GetEntry((UInt32)EntryTag.SpiralRatio); }
        }
        public RadiusEntry CommonRadius
        {
            get { return (RadiusEntry)this.GetEntry((UInt32)EntryTag.CommonRadius); }
        }
        public DistanceEntry IntermediateElementLength
        {
            get { return (DistanceEntry)this.GetEntry((UInt32)EntryTag.IntermediateElementLength); }
        }

        public OptionEntry<SolutionSelection> SolutionSelect
        {
            get { return m_solutionSelection; }
            set { m_solutionSelection = value; }
        }

        /// <summary>
        /// Creates the logger on first access, named after the runtime type, and reuses it
        /// afterwards.
        /// </summary>
        private Bentley.Logging.ILogger Log
        {
            get
            {
                if (m_logger == null)
                {
                    m_logger = Bentley.ECSystem.Logging.LoggerManager.CreateLogger(this.GetType().ToString());
                }
                return m_logger;
            }
        }

        #endregion

        #region Mutators

        /// <summary>
        /// Adds a shallow copy of the ratio when no entry exists yet and returns. Otherwise it
        /// replaces the stored entry only when the two differ by !=, so passing the stored object
        /// itself leaves the store unchanged.
        /// </summary>
        public void SetSpiralRatio(RatioEntry ratio)
        {
            if (this.GetEntry((UInt32)EntryTag.SpiralRatio) == null)
            {
                this.AddEntry((UInt32)EntryTag.SpiralRatio, ratio.ShallowCopy());
                return;
            }
            // Uses the same add-or-replace pattern as the other two setters, always storing a
            // shallow copy rather than the caller's object.
            if (this.SpiralRatio != ratio)
            {
                this.ReplaceEntry((UInt32)EntryTag.SpiralRatio, this.SpiralRatio, ratio.ShallowCopy());
            }
        }

        public void SetCommonRadius(RadiusEntry radius)
        {
            if (this.GetEntry((UInt32)EntryTag.CommonRadius) == null)
            {
                this.AddEntry((UInt32)EntryTag.CommonRadius, radius.ShallowCopy());
                return;
            }
            if (this.CommonRadius != radius)
            {
                this.ReplaceEntry((UInt32)EntryTag.CommonRadius, this.CommonRadius, radius.ShallowCopy());
            }
        }

        public void SetIntermediateElementLength(DistanceEntry length)
        {
            if (this.GetEntry((UInt32)EntryTag.IntermediateElementLength) == null)
            {
                this.AddEntry((UInt32)EntryTag.IntermediateElementLength, length.ShallowCopy());
                return;
            }
            if (this.IntermediateElementLength != length)
            {
                this.ReplaceEntry((UInt32)EntryTag.IntermediateElementLength, this.IntermediateElementLength, length.ShallowCopy());
            }
        }

        #endregion

        #region Methods

        /// <summary>
        /// Gets the ahead transition geometry
        /// </summary>
        /// <returns>Ahead transition geometry</returns>
        public override LinearElement GetAheadTransitionGeometry()
        {
            // Needs both a defined ahead transition and a valid target; either failing returns
            // null.
            if (this.GetAheadTransitionDefinition().IsDefined && this.TargetLinearEntity.State == State.Valid)
            {
                LinearComplex lxy = this.TargetLinearEntity.BaseGeometry as LinearComplex;
                if (lxy != null)
                {
                    // The ahead transition is taken to be the last sub-element of the target
                    // complex; a non-complex target yields null.
                    LinearElement[] elements = lxy.GetSubLinearElements();
                    return elements[elements.Length - 1];
                }
            }
            return null;
        }

        /// <summary>
        /// Create the S curve LTL between given elements with the corresponding
        /// offsets and sprials applied (LTL calculations do not change, only the
        /// reference elements being targeted are different)
        /// </summary>
        /// <param name="backElement">Back element to build transition relative to</param>
        /// <param name="aheadElement">Ahead element to build transition relative to</param>
        /// <returns></returns>
        public SFromElementToElementConstructor GetS(LinearElement backElement, LinearElement aheadElement)
        {
            // Offsets the raw elements by the rule's back and ahead offsets before solving, just
            // as ConstructTarget does, so callers pass unoffset elements.
            LinearElement offsetBackElement = backElement.GetOffsetElement(this.BackOffset.Value);
            LinearElement offsetAheadElement = aheadElement.GetOffsetElement(this.AheadOffset.Value);

            // Either offset failing makes the whole construction return null rather than building
            // from one side.
            if (offsetAheadElement == null || offsetBackElement == null)
            {
                return null;
            }

            return new SFromElementToElementConstructor
                (offsetBackElement, offsetAheadElement, this.BackTransitionSpiralType.Value);
        }

        /// <summary>
        /// Gets the Intermediate element geometry
        /// </summary>
        /// <returns>Intermediate element geometry</returns>
        private LinearElement GetIntermediateElementGeometry()
        {
            LinearElement geometry = this.TargetLinearEntity.BaseGeometry;
            LinearComplex lxy = this.TargetLinearEntity.BaseGeometry as LinearComplex;
            if (lxy == null)
            {
                return null;
            }

            if (this.TargetLinearEntity.State != State.Valid)
            {
                return null;
            }

            // With a back transition, sub-element 0 is that transition and the intermediate
            // element is expected at index 1. Without one, it is expected at index 0. Only an arc
            // or a line qualifies.
            if (this.GetBackTransitionDefinition().IsDefined)
            {
                LinearElement[] elements = lxy.GetSubLinearElements();
                // The length check keeps a one-element complex from indexing past its end.
                if (elements.Length > 1 &&
                    (elements[1] is CircularArc || elements[1] is Line))
                {
                    return elements[1];
                }
            }
            else
            {
                // Here elements[0] is read without a length check.
                LinearElement[] elements = lxy.GetSubLinearElements();
                if (elements[0] is CircularArc || elements[0] is Line)
                {
                    return elements[0];
                }
            }
            return null;
        }

        /// <summary>
        /// A complex yields its first sub-element as a spiral unless that element is a line. Any
        /// other element is returned as a Spiral directly, or null if it is not one.
        /// </summary>
        private Spiral GetBackSpiral(LinearElement tgtElement)
        {
            if(tgtElement != null)
            {
                LinearElement[] elements;
                // The as Spiral cast gives null for first elements that are neither Line nor
                // Spiral, such as an arc.
                if (tgtElement is LinearComplex)
                {
                    elements = (tgtElement as LinearComplex).GetSubLinearElements();
                    if (!(elements[0] is Line))
                        return elements[0] as Spiral;
                    else
                        return null;
                }
                else
                    return tgtElement as Spiral;
            }
            return null;
        }

        /// <summary>
        /// Reads the last sub-element through GetUpperBound(0), which equals Length - 1 for this
        /// one-dimensional array.
        /// </summary>
        private Spiral GetAheadSpiral(LinearElement tgtElement)
        {
            if (tgtElement != null)
            {
                LinearElement[] elements = (tgtElement as LinearComplex).GetSubLinearElements();
                int upperBnd = elements.GetUpperBound(0);
                if (!(elements[upperBnd] is Line))
                    return elements[upperBnd] as Spiral;
                else
                    return null;
            }
            return null;
        }
        #endregion

        #region Constructors

        /// <summary>
        /// The parameterless constructor is reached through the internal Create factory and derived
        /// types, and adds no entries.
        /// </summary>
        protected SpiralBetweenElementsRule() : base() { }

        internal static SpiralBetweenElementsRule Create()
        {
            return new SpiralBetweenElementsRule();
        }

        /// <summary>
        /// The base receives null in place of the linear entity factory; this constructor instead
        /// passes factory to CreateGeometry after all entries are in place.
        /// </summary>
        public SpiralBetweenElementsRule(
            CivilModel civilModel,
            LinearEntity2d backElementReference,
            OffsetEntry backOffset,
            TransitionDefinition backTransitionDefinition,
            LinearEntity2d aheadElementReference,
            OffsetEntry aheadOffset,
            TransitionDefinition aheadTransitionDefinition,
            OptionEntry<SolutionSelection> transitionSolution,
            OptionEntry<LTLFromCurveToCurveConstructor.FloatingElement> floatingElement,
            RatioEntry spiralRatio,
            RadiusEntry commonRadius,
            DistanceEntry intermediateElementLength,
            PointEntry backSnapPoint,
            PointEntry aheadSnapPoint,
            OptionEntry<TransitionExtendOrTrimElementOption> truncateOption,
            ILinearEntity2dFactory factory,
            IConstrainedPointEntity2dFactory  constrainedPointEntity2dFactory)
            : base(civilModel, backElementReference, backOffset,
                   backTransitionDefinition, aheadElementReference, aheadOffset,
                   aheadTransitionDefinition, null, constrainedPointEntity2dFactory)
        {
            // These entries must exist before CreateGeometry runs, because ConstructTarget reads
            // SpiralRatio and CommonRadius values unconditionally.
            this.AddEntry((UInt32)EntryTag.SpiralRatio, spiralRatio.ShallowCopy());
            this.AddEntry((UInt32)EntryTag.CommonRadius, commonRadius.ShallowCopy());
            this.AddEntry((UInt32)EntryTag.IntermediateElementLength, intermediateElementLength.ShallowCopy());

            // Snap points are optional; a null point leaves that side's snap point unset.
            if (backSnapPoint != null)
            {
                this.SetBackComponentSnapPoint(backSnapPoint);
            }
            if (aheadSnapPoint != null)
            {
                this.SetAheadComponentSnapPoint(aheadSnapPoint);
            }
            // The option entries are stored as given, not copied, so ConstructTarget's reset of
            // the selection to Two changes the caller's object.
            this.m_solutionSelection = transitionSolution;
            this.m_floatingElement = floatingElement;
            // Runs the solve with all inputs set; the false flag is passed through to
            // CreateGeometry.
            this.CreateGeometry(factory, false);
        }

        #endregion

        #region Methods

        /// <summary>
        /// Builds the target from the offset back and ahead elements. On success the constrained
        /// points move to the result's ends; on failure both are put into error.
        /// </summary>
        protected override LinearElement ConstructTarget()
        {
            LinearElement geometry = null;
            LinearElement offsetBackElement = null;
            LinearElement offsetAheadElement = null;

            LinearElement backElem = this.BackLinearElement;
            LinearElement aheadElem = this.AheadLinearElement;
            
            // Both offsets must succeed; if either returns null, the method returns null before
            // touching the constrained points.
            offsetBackElement = backElem.GetOffsetElement(this.BackOffset.Value);
            offsetAheadElement = aheadElem.GetOffsetElement(this.AheadOffset.Value);

            if (offsetBackElement == null || offsetAheadElement == null)
            {
                return null;
            }

            //S-curve
            if (offsetBackElement is CircularArc && offsetAheadElement is CircularArc)
            {
                // Only the arc-to-arc case reaches the helper solvers; any other pairing goes
                // straight to the fallback with geometry still null.
                DPoint3d BackArCenter = (offsetBackElement as CircularArc).CenterPoint;
                DPoint3d AheadArCenter = (offsetAheadElement as CircularArc).CenterPoint;
                double BackArRadius = (offsetBackElement as CircularArc).Radius;
                double AheadArRadius = (offsetAheadElement as CircularArc).Radius;
                double dist = BCMath.Distance2d(BackArCenter.X, BackArCenter.Y, AheadArCenter.X, AheadArCenter.Y);
                // The helpers run when the center distance exceeds either the sum or the
                // difference of radii. Example: radii 100 and 50 at distance 120 fail the first
                // test but pass the second, since 120 > 50, so the solver branch is taken.
                if (dist > Math.Abs(BackArRadius + AheadArRadius) || dist > Math.Abs(BackArRadius - AheadArRadius))
                {
                    // A zero common radius selects the S-curve solver; any other value selects the
                    // C-curve solver with that radius.
                    if (this.CommonRadius.Value == 0)
                    {
                        // Example for radii 100 and 50: a distance of 120 lies between 50.001 and
                        // 150, so a stored Three becomes Two and is then sent to the solver as
                        // Four. A distance of 200 skips that remap, and the stored selection is
                        // passed unchanged.
                        int tempSelection = (int)m_solutionSelection.Value;
                        //outside arcs and not inside
                        if (dist < (BackArRadius + AheadArRadius) && dist > Math.Abs(BackArRadius - AheadArRadius) + 0.001)
                        {
                            // The 0.001 margin keeps near-internally-tangent arcs out of the
                            // overlapping case.
                            if (tempSelection == (int)SolutionSelection.Three ||
                                tempSelection == (int)SolutionSelection.Four)
                            {
                                // The stored option is reset and this call uses the new value as
                                // well.
                                this.m_solutionSelection.Value = SolutionSelection.Two;
                                tempSelection = (int)m_solutionSelection.Value;
                            }
                            // A request of Two, including one folded from Three or Four, is passed
                            // on as Four.
                            if (tempSelection == (int)SolutionSelection.Two)
                            {
                                tempSelection = (int)SolutionSelection.Four;
                            }
                        }

                        // A null intermediate length entry is sent as 0.
                        geometry = Helpers.CalculateSCurveFormArcToArc(
                                                        this.GetBackTransition(), offsetBackElement as CircularArc,
                                                        this.GetAheadTransition(), offsetAheadElement as CircularArc,
                                                        this.SpiralRatio.Value.DecimalRatio,
                                                        (this.IntermediateElementLength != null) ? this.IntermediateElementLength.Value : 0,
                                                        this.FloatingElement.Value,
                                                        tempSelection);
                    }
                    else
                    {
                        // Unlike the S-curve branch, the C-curve branch always folds Three and
                        // Four into Two, not only for overlapping arcs, and then passes Two on to
                        // the solver as Four.
                        int tempSelection = (int)m_solutionSelection.Value;
                        if (tempSelection == (int)SolutionSelection.Three ||
                                tempSelection == (int)SolutionSelection.Four)
                        {
                            this.m_solutionSelection.Value = SolutionSelection.Two;
                            tempSelection = (int)m_solutionSelection.Value;
                        }
                        if (tempSelection == (int)SolutionSelection.Two)
                        {
                            tempSelection = (int)SolutionSelection.Four;
                        }

                        // The same selection remap has already been applied, so the C-curve solver
                        // never receives Three, and it receives Four whenever Two was stored.
                        geometry = Helpers.CalculateCCurveFormArcToArc(
                                                        this.GetBackTransition(), offsetBackElement as CircularArc,
                                                        this.GetAheadTransition(), offsetAheadElement as CircularArc,
                                                        this.SpiralRatio.Value.DecimalRatio,
                                                        this.CommonRadius.Value,
                                                        (this.IntermediateElementLength != null) ? this.IntermediateElementLength.Value : 0,
                                                        (LCLFromCurveToCurveConstructor.FloatingElement)this.FloatingElement.Value,
                                                        tempSelection);
                    }
                }
            }

            // Reached when the arcs failed the distance test, the elements were not both arcs, or
            // an arc solver returned null.
            if (geometry == null)
            {
                SFromElementToElementConstructor relement = this.GetS(backElem, aheadElem);
                // The side is the selection minus one: One gives TransitionSide value 0, Two gives
                // 1 and Four gives 3, while Three is replaced by Undefined on the next line.
                TransitionSide side = (TransitionSide)((int)m_solutionSelection.Value - 1);
                if (m_solutionSelection.Value == SolutionSelection.Three)
                    side = TransitionSide.Undefined;
                geometry = relement.GetSolution(side);
                // Only the RangeRatioBeyondLimit failure is logged. Its location is the midpoint
                // of the current target geometry when one exists, and otherwise the constructor's
                // NearPoint.
                if (geometry == null && relement.GetEvaluationError() == ErrorStatus.RangeRatioBeyondLimit)
                {
                    DPoint3d location = relement.NearPoint;
                    if (this.TargetLinearEntity.BaseGeometry != null)
                    {
                        location = this.TargetLinearEntity.BaseGeometry.GetPointAtDistanceOffset
                            (TargetLinearEntity.BaseGeometry.Length / 2.0, 0.0).Coordinates;
                    }
                    LogErrorMessage(ErrorTag.RangeRatioBeyondLimit, location);
                }
            }

            // The back constrained point takes the start of the result and the ahead point its
            // end, so the two stay on the built geometry.
            if (geometry != null)
            {
                this.AheadElementConstrainedPoint.SetCoordinates(geometry.EndPoint.Coordinates);
                this.BackElementConstrainedPoint.SetCoordinates(geometry.StartPoint.Coordinates);
            }
            else
            {
                this.AheadElementConstrainedPoint.SetError();
                this.BackElementConstrainedPoint.SetError();
            }

            return geometry;
        }

        #endregion

        #region Geometry Tag Provider Members

        /// <summary>
        /// Returns a list of valid geometry tag buckets
        /// </summary>
        /// <exception cref="Bentley.RalmeNo.Geometry.NullEntityException">
        /// Thrown if any targetted base element is null
        /// </exception>
		private List<GeometryTagBucket> GetValidGeometryTags()
        {
            // S-curve has three elements
            List<GeometryTagBucket> tags = new List<GeometryTagBucket>(2);

            // If one of them (the back or ahead transition) is not defined, than we will have at most two elements,
            // but the tags are assigned sequentially as the elements exist.
            int orderNumber = 0;

            // Back Transition
            if (this.GetBackTransitionGeometry() != null)
            {
                // Order numbers start at 1 and are assigned only to parts that exist. With no back
                // transition, the intermediate element is numbered 1 and the ahead transition 2.
                tags.Add(new GeometryTagBucket(++orderNumber, Tags.BackTransition));
            }

            // Intermediate element
            if (this.GetIntermediateElementGeometry() != null)
            {
                tags.Add(new GeometryTagBucket(++orderNumber, Tags.IntermediateElement));
            }

            // Ahead transition
            if (this.GetAheadTransitionGeometry() != null)
            {
                tags.Add(new GeometryTagBucket(++orderNumber, Tags.AheadTransition));
            }
            // A single spiral tag is added only when no part was found and the whole target is a
            // Spiral, so it is then the only bucket.
            if (tags.Count == 0 && this.TargetLinearEntity.BaseGeometry is Spiral)
            {
                tags.Add(new GeometryTagBucket(++orderNumber, Tags.SingleSpiral));
            }
            return tags;
        }

        /// <summary>
        /// The explicit interface member forwards to the private method, so GetGeometryFromTag and
        /// outside callers build the list the same way.
        /// </summary>
        List<GeometryTagBucket> IGeometryTagProvider.GetValidGeometryTags()
        {
            return this.GetValidGeometryTags();
        }

        #endregion

        #region Geometry Tag Provider Members

        /// <summary>
        /// Returns a geometry element based on the passed in tag. Null if that tag is
        /// not a valid tag for this rule.
        /// </summary>
        /// <exception cref="Bentley.RalmeNo.Geometry.NullEntityException">
        /// Thrown if any targetted base element is null
        /// </exception>
        Bentley.RalmeNo.LinearGeometry.LinearElement IGeometryTagProvider.GetGeometryFromTag(GeometryTag tag)
        {
            // A complex target is resolved by GeometryTag.GetGeometryFromTag using the numbered
            // buckets.
            Bentley.RalmeNo.LinearGeometry.LinearComplex complex = this.TargetLinearEntity.BaseGeometry as Bentley.RalmeNo.LinearGeometry.LinearComplex;
            List<GeometryTagBucket> tags = this.GetValidGeometryTags();

            if (complex != null)
            {
                return GeometryTag.GetGeometryFromTag(tag, tags, complex);
            }
            // A non-complex target is returned whole, and only when the list holds exactly one
            // bucket equal to the requested tag, as in the single spiral case.
            if ((tags.Count == 1) && (tags[0].GeometryTag.Equals(tag)))
            {
                return TargetLinearEntity.BaseGeometry;
            }
            return null;
        }

        #endregion

        protected override void CheckIntegrity(Bentley.RalmeNo.Objects.ModelIntegrityReport report)
        {
            // The base checks run first, and this method only adds the two missing-entry logs.
            // IntermediateElementLength is not checked because ConstructTarget treats a null entry
            // as 0.
            base.CheckIntegrity(report);

            if (this.SpiralRatio == null)
            {
                report.AddLog(true, this, " : Missing SpiralRatio.");
            }
            if (this.CommonRadius == null)
            {
                report.AddLog(true, this, " : Missing CommonRadius.");
            }
        }
    }
}
