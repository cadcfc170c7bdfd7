/*
 * Builds a line that runs between a given start point and a back element at a skew angle, with an
 * optional back transition (spiral or arc) joining them. Inputs are stored as entries keyed by
 * EntryTag, and the transition method and the left or right choice are held in option entries. The
 * constructor stores the inputs and the transition definition, then calls CreateGeometry.
 * ConstructTarget takes one of two paths: a transition construction through ConstructOthers, or
 * the plain line from CreateElement. GetLT supplies the LTToElementConstructor that both paths and
 * SolutionPoints use. The tag provider members pick the line and back-transition pieces out of the
 * built target geometry.
 */
namespace Bentley.RalmeNo.GeometryModel
{
    using System;
    using Bentley.ECObjects.Instance;
    using Bentley.RalmeNo.Objects;
    using Bentley.ECSystem.Logging;
    using Bentley.Logging;
    using Bentley.RalmeNo.Model;
    using Bentley.RalmeNo.LinearGeometry;
    using Bentley.RalmeNo.LinearGeometry.ComplexConstructions;
    using System.Collections.Generic;

    /// <summary>
    /// Implements the rule by which a LineToElementEntity is constructed.
    /// </summary>
    public class LineToElementRule : BackElementRule, IGeometryTagProvider
    {
        /// <summary>
        /// Keys under which the inputs are stored with AddEntry, GetEntry, ReplaceEntry and
        /// RemoveEntry; each is cast to uint at the call site.
        /// </summary>
        private enum EntryTag
        {
            StartPoint = 13,
            Skew = 14,
            EndOffset = 15,
            BackTransitionEntry = 17,
            BackTransitionRadius = 18
        }
 
        /// <summary>
        /// 1 or 2. In a LineToElementMacroEntity, SolutionSelection specifies whether to return the "left" or "right"
        /// solution. In perspective from the start point of the line with the endpoint at the intersection of the line and the element.
        /// </summary>
        public enum SolutionSelection
        {
            Left = 1,
			/// <summary>
			/// Takes the value 2 by implicit increment from Left.
			/// </summary>
			Right
        }

        //tags
        private const string TAG_BackTransition = "LineToBackTransition";
        private const string TAG_Line = "LineToLine";

        public static class Tags
        {
            private static GeometryTag s_backTransition;
            public static GeometryTag BackTransition
            {
                // The static field is passed by ref so InitializeTag can keep the tag it builds
                // there, pairing the name constant with the back-transition component.
                get { return GeometryTag.InitializeTag(ref s_backTransition, TAG_BackTransition, CurveSetComponent.BackTransition); }
            }

            private static GeometryTag s_line;
            public static GeometryTag Line
            {
                // Same pattern as BackTransition, pairing the line tag name with the LineToLine
                // component.
                get { return GeometryTag.InitializeTag(ref s_line, TAG_Line, CurveSetComponent.LineToLine); }
            }
        }
        //end tags
            
        private ILogger m_logger;
        /// <summary>
        /// Starts as None, so no transition entries exist until SetBackTransitionDefinition runs;
        /// that method writes Value into this same object instead of replacing it.
        /// </summary>
        private OptionEntry<TransitionDefinitionMethod> m_backTransitionDefinition = new OptionEntry<TransitionDefinitionMethod> (TransitionDefinitionMethod.None);  
        /// <summary>
        /// Defaults to Left; the public constructor and the SolutionSelect setter replace this
        /// object with the caller's instance, so later changes to that instance are seen here.
        /// </summary>
        private OptionEntry<SolutionSelection> m_solSelection = new OptionEntry<SolutionSelection>(SolutionSelection.Left);  

        protected LineToElementRule()
		{
        }

        /// <summary>
        /// Produces a rule with no entries and no geometry, unlike the public constructor, which
        /// builds geometry immediately.
        /// </summary>
        internal static LineToElementRule Create()
        {
            return new LineToElementRule();
        }

        /// <summary>
        /// Inputs are stored as shallow copies, so the rule holds its own entry objects. The
        /// transition is set before CreateGeometry because construction reads the transition method
        /// and entries.
        /// </summary>
        public LineToElementRule(CivilModel civilModel, PointEntry startPoint, AngleEntry skew, SignedDistanceEntry endOffset, LinearEntity2d backElementReference, OffsetEntry backOffset, TransitionDefinition backTransitionDefinition, OptionEntry<ElementExtendOrTrimElementOption> truncateOption, OptionEntry<SolutionSelection> solutionSelection, ILinearEntity2dFactory factory, IConstrainedPointEntity2dFactory constrainedPointEntity2dFactory)
            : base(civilModel, backElementReference, backOffset, truncateOption, constrainedPointEntity2dFactory)
        {
            AddEntry((uint)EntryTag.StartPoint, startPoint.ShallowCopy());
            AddEntry((uint)EntryTag.Skew, skew.ShallowCopy());
            AddEntry((uint)EntryTag.EndOffset, endOffset.ShallowCopy());
            
            SetBackTransitionDefinition(backTransitionDefinition);
            m_solSelection = solutionSelection;
            
            // Must stay last, after every entry, the transition and the solution selection are in
            // place.
            CreateGeometry(factory, false);
        }

        public virtual PointEntry StartPoint 
        { 
            // Returns null when the entry is missing or is not a PointEntry; the Skew and
            // EndOffset getters below behave the same way.
            get { return GetEntry((uint)EntryTag.StartPoint) as PointEntry; } 
        }

        public virtual AngleEntry Skew 
        { 
            get { return GetEntry((uint)EntryTag.Skew) as AngleEntry; } 
        }

        public virtual SignedDistanceEntry EndOffset 
        { 
            get { return GetEntry((uint)EntryTag.EndOffset) as SignedDistanceEntry; } 
        }

        public Entry BackTransitionEntry 
        { 
            // Typed as Entry because the kind of value held depends on the transition definition
            // method.
            get { return GetEntry((uint)EntryTag.BackTransitionEntry); } 
        }

        public RadiusEntry BackTransitionRadius 
        { 
            // Unlike the getters above, this uses a hard cast: a missing entry yields null, but an
            // entry of another type throws.
            get { return (RadiusEntry)GetEntry((uint)EntryTag.BackTransitionRadius); } 
        }

		/// <summary>
		/// Determines the method by which the back transition is defined. Ignored if there is no back element.
		/// </summary>
		public OptionEntry<TransitionDefinitionMethod> BackTransitionDefinitionMethod
		{
			get { return m_backTransitionDefinition; }
			set { m_backTransitionDefinition = value; }
		}

		/// <summary>
		/// Indicates whether the target connects in the reverse direction to the back (always true for line-to-element).
		/// </summary>
		public override bool IsTargetConnectingReverseToBackElement
        {
            get { return true; }
        }

		public override TransitionDefinition GetBackTransitionDefinition()
		{
			// The radius entry passed here is null unless the method is one of the three curve
			// methods kept by SetBackTransitionDefinition.
			return GetBackTransitionDefinition(m_backTransitionDefinition.Value, BackTransitionEntry, BackTransitionRadius);
		}

		/// <summary>
		/// For any method but None, the transition entry is added, or replaced when it differs from
		/// the stored one. The radius entry is kept only for CurveDeflection, CurveLength and
		/// CurveDeltaR and removed otherwise. For None, both entries are removed.
		/// </summary>
		public override void SetBackTransitionDefinition(TransitionDefinition transitionDefinition)
		{
			if (transitionDefinition.DefinitionMethod != TransitionDefinitionMethod.None)
			{
				if (BackTransitionEntry == null)
					AddEntry((uint)EntryTag.BackTransitionEntry, transitionDefinition.Entry.ShallowCopy());
				else
					if (BackTransitionEntry != transitionDefinition.Entry)
					ReplaceEntry((uint)EntryTag.BackTransitionEntry, BackTransitionEntry, transitionDefinition.Entry.ShallowCopy());

				if (transitionDefinition.DefinitionMethod == TransitionDefinitionMethod.CurveDeflection ||
					transitionDefinition.DefinitionMethod == TransitionDefinitionMethod.CurveLength ||
					transitionDefinition.DefinitionMethod == TransitionDefinitionMethod.CurveDeltaR)
				{
					if (BackTransitionRadius == null)
						AddEntry((uint)EntryTag.BackTransitionRadius, transitionDefinition.RadiusEntry.ShallowCopy());
					else
						if (BackTransitionRadius != transitionDefinition.RadiusEntry)
						ReplaceEntry((uint)EntryTag.BackTransitionRadius, BackTransitionRadius, transitionDefinition.RadiusEntry.ShallowCopy());
				}
				else
				{
					if (BackTransitionRadius != null)
						RemoveEntry((uint)EntryTag.BackTransitionRadius, BackTransitionRadius);
				}
			}
			else
			{
				if (BackTransitionEntry != null)
					RemoveEntry((uint)EntryTag.BackTransitionEntry, BackTransitionEntry);
				if (BackTransitionRadius != null)
					RemoveEntry((uint)EntryTag.BackTransitionRadius, BackTransitionRadius);
			}

			// The method and spiral type are written into the existing option objects, and the
			// spiral type is recorded even when the method is None.
			m_backTransitionDefinition.Value = transitionDefinition.DefinitionMethod;
			BackTransitionSpiralType.Value = transitionDefinition.SpiralType;
		}

		public OptionEntry<SolutionSelection> SolutionSelect 
        { 
            get{ return m_solSelection; } 
            set{ m_solSelection = value; } 
            }
        
        /// <summary>
        /// Returns null when the method is None, the element is not a LinearComplex or it has no
        /// sub-elements. Otherwise it returns the first Spiral if the definition is a spiral, else
        /// the first CircularArc.
        /// </summary>
        public LinearElement GetBackTransitionGeometry(LinearElement tgtElement)
        {
            if (BackTransitionDefinitionMethod.Value == TransitionDefinitionMethod.None)
                return null;

            LinearComplex srcTargetComplex = tgtElement as LinearComplex;
            if (null == srcTargetComplex)
                 return null;

            //get the back transition
            LinearElement[] subGeometry = srcTargetComplex.GetSubLinearElements();   
            // GetUpperBound(0) is -1 for an empty array, so this is the empty check.
            if (subGeometry.GetUpperBound(0) < 0)
                return null;

            if (GetBackTransitionDefinition().IsSpiral)
            {
                foreach (LinearElement se in subGeometry)
                {
                    if (se is Spiral)
                        return se;
                }
                return null;
            }
            else
            {
                foreach (LinearElement ce in subGeometry)
                {
                    if (ce is CircularArc)
                        return ce;
                }
                return null;
            }
        }

        /// <summary>
        /// Looks only at the target entity's base geometry, and only when the entity exists, a
        /// transition method is set and its state is Valid.
        /// </summary>
        public override LinearElement GetBackTransitionGeometry()
        {
            if (TargetLinearEntity == null)
                return null;

            if (BackTransitionDefinitionMethod.Value != TransitionDefinitionMethod.None)
            {
                if (TargetLinearEntity.State == Bentley.RalmeNo.GeometryModel.State.Valid)
                {
                    if(TargetLinearEntity.BaseGeometry != null)
                        return GetBackTransitionGeometry(TargetLinearEntity.BaseGeometry);
                    else
                        return null;
                }
                else
                    return null;
            }
            else
                return null;
        }

        /// <summary>
        /// Returns false only when the first sub-element is a Spiral whose end direction does not
        /// match the direction of the line that follows it. Every other case passes.
        /// </summary>
        public bool CheckGeometry(LinearElement tgtElement)
        {
            if (BackTransitionDefinitionMethod.Value == TransitionDefinitionMethod.None)
                return true;

            LinearComplex srcTargetComplex = tgtElement as LinearComplex;
            if (null == srcTargetComplex)
                 return true;

            LinearElement[] subGeometry = srcTargetComplex.GetSubLinearElements();   
            // An upper bound below 1 means fewer than two sub-elements, which leaves no spiral and
            // line pair to compare.
            if (subGeometry.GetUpperBound(0) < 1)
                return true;

            Spiral spiral = subGeometry[0] as Spiral;
            if (spiral != null)
            {
                // End direction of the spiral; for example, a start direction of 0.5 with a sweep
                // of 0.2 gives 0.7, which is compared with the line direction at tolerance .1.
                double eos = spiral.StartDirection + spiral.SweepAngle;
                double nline = (subGeometry[1] as Line).Direction;
                if (Bentley.RalmeNo.LinearGeometry.BCMath.AnglesNearEqual(eos, nline, .1))
                    return true;
                else
                {
                    return false;
                }
            }
            return true; //for now we will only check for spirals
        }

        /// <summary>
        /// A bare Line is returned as is. For a LinearComplex, only a Line in the last position is
        /// returned; anything else yields null.
        /// </summary>
        internal Line GetLineGeometry(LinearElement tgtElement)
        {
            LinearComplex srcTargetComplex = tgtElement as LinearComplex;
            if (null == srcTargetComplex)
            {
                if ((tgtElement as Line) == null)
                    return null;
                else
                    return tgtElement as Line;
            }

            //get the line
            LinearElement[] subGeometry = srcTargetComplex.GetSubLinearElements();   
            if (subGeometry.Length == 0)
                return null;
            if ((subGeometry[subGeometry.Length - 1] as Line) == null)
                return null;
            else
                return subGeometry[subGeometry.Length - 1] as Line;
        }

        /// <summary>
        /// Returns the start points of the left and right solutions (left first when both exist),
        /// one point when only one exists, or null when neither does.
        /// </summary>
        public LinearPoint[] SolutionPoints()
        {
            // The extended geometry is used only for the null and Line checks; GetLT builds the
            // constructor from the unextended back geometry.
            LinearElement eb = Helpers.ExtendElement(BackElement.BaseGeometry);
            if (StartPoint == null || Skew == null || eb == null)
                return null;

            double skewAngle = Skew.Value;

            // A Line back element with an absolute skew below the point tolerance produces no
            // solution points.
            if (eb is Line && Math.Abs(skewAngle) < Helpers.DefaultPointToPointTolerance)
                return null;

            LinearElement one = null,  two = null;
            LTToElementConstructor conObj = GetLT(StartPoint.Value);
            conObj.OffsetToElement = BackOffset.Value;
            conObj.ConstructType = TangentConstructionType.Arclength;
            one = conObj.GetSolution(LeftRightSelection.LeftSolution);
            two = conObj.GetSolution(LeftRightSelection.RightSolution);

            LinearPoint[] res = null;
            if (one != null && two != null)
            {
                res = new LinearPoint[2];
                res[0] = one.StartPoint;
                res[1] = two.StartPoint;
                return res;
            }
            else if (one != null)
            {
                res = new LinearPoint[1];    
                res[0] = one.StartPoint; 
            }
            else if (two != null)
            {
                res = new LinearPoint[1];
                res[0] = two.StartPoint;    
            }

            return res;

        }

        LinearElement Solution
        {
            get
            {
                // Builds a fresh constructor on each read, using the default construct type, and
                // picks the side named by SolutionSelect.
                return GetLT(StartPoint.Value).GetSolution(SolutionSelect.Value == LineToElementRule.SolutionSelection.Left ? LeftRightSelection.LeftSolution : LeftRightSelection.RightSolution);
            }
        }

        /// <summary>
        /// Yields null when the solution is not a single Line. Otherwise the line is reversed, then
        /// its end is extended or trimmed by a nonzero EndOffset.
        /// </summary>
        public Line CreateElement()
        {
            Line resLine = Solution as Line;
            if (resLine != null)
                resLine.Reverse();

            if (resLine != null && EndOffset.Value != 0)
                resLine = resLine.ExtendOrTrimEnd(EndOffset.Value) as Line;

            return resLine;
        }

		internal BaseTransitionLink GetBackTransition()
		{
			return GetBackTransitionDefinition().TransitionLink;
		}

        /// <summary>
        /// Each call creates a new constructor. BackTransitionLink is null when the current link is
        /// not a TransitionLink.
        /// </summary>
        public LTToElementConstructor GetLT(Bentley.GeometryNET.DPoint3d endPoint)
        {
            return new LTToElementConstructor(BackElement.BaseGeometry, endPoint)
            {
                BackTransitionLink = GetBackTransition() as TransitionLink,
                SkewAngle = Skew.Value,
                OffsetToElement = BackOffset.Value
            };
        }

		private ILogger Log
		{
			get
			{
				// Created on first use, named after the runtime type, so derived rules log under
				// their own name.
				if(m_logger == null)
					m_logger = LoggerManager.CreateLogger(this.GetType().ToString());
				return m_logger;
			}
		}

        /// <summary>
        /// Needs a Valid target. For a LinearComplex it takes the last sub-element if it is a Line,
        /// else the one before it. For example, [arc, line] gives the line, [line, spiral] gives
        /// the line at index 0, and [spiral] gives null.
        /// </summary>
        public Line GetLineGeometry()
        {
            if (TargetLinearEntity.State != Bentley.RalmeNo.GeometryModel.State.Valid)
                return null;
            LinearElement baseGeometry = TargetLinearEntity.BaseGeometry;
            LinearComplex srcTargetComplex = baseGeometry as LinearComplex;
            if (null == srcTargetComplex)
            {
                if ((baseGeometry as Line) == null)
                    return null;
                else
                    return baseGeometry as Line;
            }

            //get the line
            LinearElement[] subGeometry = srcTargetComplex.GetSubLinearElements();   
            if (subGeometry.Length == 0)
                return null;

            Line lastLine = null;
            if (subGeometry[subGeometry.Length - 1] as Line != null)
            {
                lastLine = subGeometry[subGeometry.Length - 1] as Line;
            }
            else if (subGeometry.Length > 1 && subGeometry[subGeometry.Length - 2] as Line != null)
            {
                lastLine = subGeometry[subGeometry.Length - 2] as Line;
            }
            if (lastLine != null)
                return lastLine;
            else
                return null;
        }

        /// <summary>
        /// Adds a shallow copy when no start point exists. Otherwise it replaces the stored one
        /// only when a different entry is passed, so passing the stored entry again changes
        /// nothing. SetSkew and SetEndOffset below follow the same rule.
        /// </summary>
        public void SetStartPoint(PointEntry startPoint)
        {
            if (GetEntry((uint)EntryTag.StartPoint) == null)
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

        public void SetSkew(AngleEntry skew)
        {
            if (GetEntry((uint)EntryTag.Skew) == null)
            {
                AddEntry((uint)EntryTag.Skew, skew.ShallowCopy());
            }
            else
            {
                if (Skew != skew)
                {
                    ReplaceEntry((uint)EntryTag.Skew, Skew, skew.ShallowCopy());
                }
            }
        }

        public void SetEndOffset(SignedDistanceEntry endOffset)
        {
            if (GetEntry((uint)EntryTag.EndOffset) == null)
            {
                AddEntry((uint)EntryTag.EndOffset, endOffset.ShallowCopy());
            }
            else
            {
                if (EndOffset != endOffset)
                {
                    ReplaceEntry((uint)EntryTag.EndOffset, EndOffset, endOffset.ShallowCopy());
                }
            }
        }

        /// <summary>
        /// Decides whether the transition path is taken. A spiral counts when its length, estimated
        /// from five times the link value (20 gives 100), is nonzero. A curve counts only when both
        /// its length and radius are nonzero.
        /// </summary>
        private bool TransitionApplied()
        {
			bool backTransApplied = false;  

			bool backIsSpiral = false;

            TransitionLink backTrans = GetBackTransition() as TransitionLink;
            if (backTrans.IsSpiral)
            {
               backIsSpiral = true;
                double estLn = 5 * backTrans.Value;
                if (backTrans.GetSpiralLength(estLn) == 0)
                    backIsSpiral = false;
            }
            else if (backTrans.IsCurve)
            {
                backTransApplied = true;
                if (backTrans.GetCurveLength() == 0)
                    backTransApplied = false;
                if (backTrans.Radius == 0)
                    backTransApplied = false;
            }

			// An applied curve needs a method other than None and a skew of exactly zero.
			if (backTransApplied && BackTransitionDefinitionMethod.Value != TransitionDefinitionMethod.None && Skew.Value == 0)
				return true;

			// A spiral has the same requirements and also needs a back element that is a
			// CircularArc or a LinearComplex.
			if (backIsSpiral && BackTransitionDefinitionMethod.Value != TransitionDefinitionMethod.None && Skew.Value == 0)
            {
                if (BackElement.BaseGeometry is CircularArc || BackElement.BaseGeometry is LinearComplex)
                    return true;
            }

            return false;
        }

        /// <summary>
        /// Builds the arclength solution for the selected side and returns null when CheckGeometry
        /// rejects it. A complex result is reversed in place; a single element is returned
        /// unreversed.
        /// </summary>
        private LinearElement ConstructOthers()
        {
            LinearElement resE = null;
            LTToElementConstructor conObj = GetLT(StartPoint.Value);
            conObj.ConstructType = TangentConstructionType.Arclength;
            if (SolutionSelect.Value == SolutionSelection.Left)
                resE = conObj.GetSolution(LeftRightSelection.LeftSolution);
            else
                resE = conObj.GetSolution(LeftRightSelection.RightSolution);

            if (!CheckGeometry(resE))
                return null;

            if (resE is LinearComplex)
            {
                LinearComplex tmp = resE as LinearComplex;
                tmp.Reverse();
                resE = tmp;
            }

            return resE;
        }

        internal override bool UseStartPointForTrimming
        {
            get 
            { 
                return false; 
            }
        }

        /// <summary>
        /// The result is the transition construction when TransitionApplied holds, otherwise the
        /// plain line from CreateElement. Any non-null result ends up as a LinearComplex, and its
        /// start point drives the back element constrained point.
        /// </summary>
        protected override LinearElement ConstructTarget()
        {
            LinearElement resL = null;
            if (TransitionApplied())
            {
                resL = ConstructOthers();
            }
            else
            {
                // With a nonzero EndOffset, the truncate option is switched to None and stays that
                // way, so the line end comes from ExtendOrTrimEnd in CreateElement.
                if (EndOffset.Value != 0)
                    TruncateOption.Value = ElementExtendOrTrimElementOption.None;

                resL = CreateElement();
            }
            if (resL != null)
            {
                if (!(resL is LinearComplex))
                {
                    // A single element is wrapped so the result is a LinearComplex from this point
                    // on.
                    resL = new LinearComplex(new LinearElement[] { resL });
                }
                // The constrained point takes the start point before any reversal below; when
                // there is no result, it is marked as an error.
                BackElementConstrainedPoint.SetCoordinates(resL.StartPoint.Coordinates);
            }
            else
                BackElementConstrainedPoint.SetError();

            if (resL != null && ReverseStatus)
            {
                // The result is wrapped again in a new complex and that outer complex is reversed.
                resL = new LinearComplex(new LinearElement[] { resL });
                (resL as LinearComplex).Reverse();
            }
            return resL;
        }

        #region IGeometryTagProvider Members

        /// <summary>
        /// Buckets are numbered from 1 in order, the line first and then the back transition. For
        /// example, with no line but a transition present, the transition gets number 1.
        /// </summary>
        private List<GeometryTagBucket> GetValidGeometryTags()
        {
            List<GeometryTagBucket> buckets = new List<GeometryTagBucket>(2);
            int n = 0;
            // Line
            if (GetLineGeometry() != null)
            {
                buckets.Add(new GeometryTagBucket((++n), Tags.Line));
            }
            if (GetBackTransitionGeometry() != null)
            {
                buckets.Add(new GeometryTagBucket((++n), Tags.BackTransition));
            }

            return buckets;
         }

        List<GeometryTagBucket> IGeometryTagProvider.GetValidGeometryTags()
        {
            return GetValidGeometryTags();
        }

        LinearElement IGeometryTagProvider.GetGeometryFromTag(GeometryTag tag)
        {
            // A complex target is resolved through the numbered buckets. For any other target,
            // only the line tag name matches, returning the whole base geometry; every other tag
            // gives null.
            if (TargetLinearEntity.BaseGeometry is LinearComplex)
            {
                return GeometryTag.GetGeometryFromTag(tag, GetValidGeometryTags(), TargetLinearEntity.BaseGeometry as LinearComplex);
            }
            else if (tag.Name == TAG_Line)
            {
                return TargetLinearEntity.BaseGeometry;
            }
            return null;
        }

        #endregion

        /// -----------------------------------------------------------------------------
        /// <summary>
        /// Checks the integrity of the model and reports any issues with the return report.
        /// </summary>
        /// <paramref name="report">The report.</paramref>
        /// -----------------------------------------------------------------------------
        protected override void CheckIntegrity(ModelIntegrityReport report)
        {
            // Adds no checks beyond the base class.
            base.CheckIntegrity(report);
        }
    }
}
