/*
 * Builds a line geometry from a back element (a reference element shifted by a back offset), a
 * start point projected onto it, a skew angle and start/end offsets, and optionally from a spiral
 * or curve back transition. Inputs live in the base class entry store under numeric tags, and the
 * Set methods add or replace shallow copies of them. ConstructTarget picks between the transition
 * path (ConstructOthers) and the skewed straight line (CreateElement). It wraps the result in a
 * LinearComplex, sets the constrained point on the back element, and reverses the result when
 * ReverseStatus is set. The nested geometry tags let callers pick the transition piece or the line
 * out of that complex.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Bentley.GeometryNET;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.Geometry.ParametricCell;
using Bentley.RalmeNo.Geometry.Services;

using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Geometry;
using Bentley.RalmeNo.LinearGeometry.ComplexConstructions;
using Bentley.RalmeNo.Formatting;
using Bentley.Logging;
using Helper = Bentley.RalmeNo.LinearGeometry.Helper;

namespace Bentley.RalmeNo.GeometryModel
{
    /// <summary>
    /// Geometry Model: Line between Back Element and Start Point.
    /// </summary>
    public class LineFromElementRule : BackElementRule, IGeometryTagProvider
    {
        #region Constructor

        /// <summary>
        /// Stays null until the Log property first creates it.
        /// </summary>
        ILogger _logger = null;      /* Declares a logger */

        /// <summary>
        ///Default construction  
        /// </summary>
        protected LineFromElementRule() { }
        
        /// <summary>
        /// Uses the protected parameterless constructor, so no entries are added; CheckIntegrity
        /// would report every required entry as missing until they are set.
        /// </summary>
        internal static LineFromElementRule Create()
        {
            return new LineFromElementRule();
        }

        /// <summary>
        /// Creates an instance.
        /// </summary>
        public LineFromElementRule(
                    CivilModel civilModel,
                    PointEntry startPoint,
                    AngleEntry skew,
                    SignedDistanceEntry startOffset,
                    SignedDistanceEntry endOffset,
                    LinearEntity2d backElementReference,
                    OffsetEntry backOffset,
                    TransitionDefinition backTransitionDefinition,
                    OptionEntry<ElementExtendOrTrimElementOption> truncateOption,
                    OptionEntry<SolutionSelection> solutionSelection,
                    ILinearEntity2dFactory factory,
                    IConstrainedPointEntity2dFactory constrainedPointEntity2dFactory
                    )
            : base(civilModel, backElementReference, backOffset, truncateOption, constrainedPointEntity2dFactory)
        {
            // Each input is stored as a shallow copy under its EntryTag key, so the rule does not
            // hold the caller's entry object itself.
            this.AddEntry((UInt32)EntryTag.StartPoint, startPoint.ShallowCopy());
            this.AddEntry((UInt32)EntryTag.Skew, skew.ShallowCopy());
            this.AddEntry((UInt32)EntryTag.StartOffset, startOffset.ShallowCopy());
            this.AddEntry((UInt32)EntryTag.EndOffset, endOffset.ShallowCopy());

            // Must run before CreateGeometry, because ConstructTarget reads the transition method
            // and entries through GetBackTransition.
            this.SetBackTransitionDefinition(backTransitionDefinition);

            // Stored by reference, unlike the entries above, and set before CreateGeometry because
            // both construction paths read it.
            this.m_solSelection = solutionSelection;
            
            // Validate the geometry with the given parameters.
            this.CreateGeometry(factory, false);
        }
        #endregion

        #region COM Entries
        #region Public API
        /// <summary>
        /// Start Point.
        /// </summary>
        public virtual PointEntry StartPoint
        {
            get
            {
                // The `as` cast yields null when the entry is absent or of another type;
                // CheckIntegrity relies on that null to report a missing value.
                return (GetEntry((UInt32)EntryTag.StartPoint) as PointEntry);
            }                     
        }
                    
        /// <summary>
        /// Skew Angle.
        /// </summary>        
        public virtual AngleEntry Skew
        {
            get
            {
                return (GetEntry((UInt32)EntryTag.Skew) as AngleEntry);
            }                     
        }                    

        /// <summary>
        /// The signed distance of the line end from the start point.
        /// </summary>
        public virtual SignedDistanceEntry EndOffset
        {
            get
            {
                return (GetEntry((UInt32)EntryTag.EndOffset) as SignedDistanceEntry);  
            }           
        }
                    
        /// <summary>
        /// The signed distance of the line start from the start point.
        /// </summary>
        public virtual SignedDistanceEntry StartOffset
        {
            get
            {
                return (GetEntry((UInt32)EntryTag.StartOffset) as SignedDistanceEntry);
            }                     
        }
        #endregion // Public API
        #region BackTransition entries and accessors

        /// <summary>
        /// Null whenever the transition method is None, because SetBackTransitionDefinition removes
        /// it then.
        /// </summary>
        public Entry BackTransitionEntry
        {
            get { return GetEntry((uint)EntryTag.BackTransitionEntry); }
        }

        /// <summary>
        /// Direct cast: null when absent, but an entry of another type under this tag would throw.
        /// </summary>
        public RadiusEntry BackTransitionRadius
        {
            get { return (RadiusEntry)GetEntry((uint)EntryTag.BackTransitionRadius); }
        }
        /// <summary>
        /// The method is kept in its own option rather than in the entry store, and defaults to
        /// None, which disables every transition path.
        /// </summary>
        private OptionEntry<TransitionDefinitionMethod> m_backTransitionDefinition = new OptionEntry<TransitionDefinitionMethod>(TransitionDefinitionMethod.None);
        public OptionEntry<TransitionDefinitionMethod> BackTransitionDefinitionMethod
        {
            get { return this.m_backTransitionDefinition; }
            set { this.m_backTransitionDefinition = value; }
        }

        /// <summary>
        /// Combines the current method with the stored transition entries through the base
        /// overload; both entries may be null when no transition is defined.
        /// </summary>
        public override TransitionDefinition GetBackTransitionDefinition()
        {
            return GetBackTransitionDefinition(this.m_backTransitionDefinition.Value, BackTransitionEntry,
                                               BackTransitionRadius);
        }

        /// <summary>
        /// Keeps the entry store in step with the definition: a non-None method adds or replaces
        /// the transition entry. The radius entry is kept only for the three curve methods and
        /// removed otherwise. None removes both entries.
        /// </summary>
        public override void SetBackTransitionDefinition(TransitionDefinition transitionDefinition)
        {
            if (transitionDefinition.DefinitionMethod != TransitionDefinitionMethod.None)
            {
                if (BackTransitionEntry == null)
                    AddEntry((uint)EntryTag.BackTransitionEntry, transitionDefinition.Entry.ShallowCopy());
                else if (BackTransitionEntry != transitionDefinition.Entry)
                    ReplaceEntry((uint)EntryTag.BackTransitionEntry, BackTransitionEntry, transitionDefinition.Entry.ShallowCopy());

                if (transitionDefinition.DefinitionMethod == TransitionDefinitionMethod.CurveDeflection
                    || transitionDefinition.DefinitionMethod == TransitionDefinitionMethod.CurveLength
                    || transitionDefinition.DefinitionMethod == TransitionDefinitionMethod.CurveDeltaR)
                {
                    if (BackTransitionRadius == null)
                        AddEntry((uint)EntryTag.BackTransitionRadius, transitionDefinition.RadiusEntry.ShallowCopy());
                    else if (BackTransitionRadius != transitionDefinition.RadiusEntry)
                        ReplaceEntry((uint)EntryTag.BackTransitionRadius, BackTransitionRadius, transitionDefinition.RadiusEntry.ShallowCopy());
                }
                else if (BackTransitionRadius != null)
                    RemoveEntry((uint)EntryTag.BackTransitionRadius, BackTransitionRadius);
            }
            else
            {
                if (BackTransitionEntry != null)
                    RemoveEntry((uint)EntryTag.BackTransitionEntry, BackTransitionEntry);
                if (BackTransitionRadius != null)
                    RemoveEntry((uint)EntryTag.BackTransitionRadius, BackTransitionRadius);
            }
            // Recorded after the entries change, so the method and the stored entries agree when
            // later read together.
            this.m_backTransitionDefinition.Value = transitionDefinition.DefinitionMethod;
            BackTransitionSpiralType.Value = transitionDefinition.SpiralType; // safe to set always because it cannot be removed
        }
        #endregion
        /// <summary>
        /// Defaults to Left. Left and Right steer ConstructOthers, Quad1 to Quad4 steer
        /// CreateElement, and UpdateOnReversedReference swaps the quadrants.
        /// </summary>
        private OptionEntry<SolutionSelection> m_solSelection = new OptionEntry<SolutionSelection>(SolutionSelection.Left);
        
        /// <summary>
        /// Determine the solution side. <br/>         
        /// By default SolutionSelection.Left.
        /// </summary>
        public OptionEntry<SolutionSelection> SolutionSelect
        {
            get { return this.m_solSelection; }
            set { this.m_solSelection = value; }
        }
        /// <summary>
        /// Picks the transition piece out of a complex target: the first Spiral for a spiral
        /// definition, otherwise the first CircularArc. Returns null when the method is None, the
        /// target is not a LinearComplex, it has no sub-elements, or nothing matches.
        /// </summary>
        public LinearElement GetBackTransitionGeometry(LinearElement tgtElement)
        {
            if (BackTransitionDefinitionMethod.Value == TransitionDefinitionMethod.None)
                return null;

            LinearComplex notch = tgtElement as LinearComplex;
            if (notch != null)
            {
                LinearElement[] subElms = notch.GetSubLinearElements();
                // An upper bound below zero means the sub-element array is empty.
                if (subElms.GetUpperBound(0) < 0)
                    return null;
                if (GetBackTransitionDefinition().IsSpiral)
                {
                    foreach (LinearElement le in subElms)
                    {
                        if (le is Spiral)
                            return le;
                    }
                    return null;
                }

                foreach (LinearElement le in subElms)
                {
                    if (le is CircularArc)
                        return le;
                }
                    return null;

            }
            return null;
            
        }

        /// <summary>
        /// Only a valid target is searched; an invalid one or a None method gives null.
        /// </summary>
        public override LinearElement GetBackTransitionGeometry()
        {
            if (BackTransitionDefinitionMethod.Value != TransitionDefinitionMethod.None
                && this.TargetLinearEntity.State == State.Valid)
                return GetBackTransitionGeometry(this.TargetLinearEntity.BaseGeometry);
            return null;
        }
        /// <summary>
        /// Returns the target itself when it is a Line, or else the last sub-element of a complex
        /// when that is a Line; any other shape gives null.
        /// </summary>
        internal Line GetLineGeometry(LinearElement tgtElement)
        {
            LinearComplex notch = tgtElement as LinearComplex;
            if (notch == null)
            {
                if (!(tgtElement is Line))
                    return null;
                return tgtElement as Line;
            }

            LinearElement[] subElms = notch.GetSubLinearElements();
            if (subElms.Length == 0)
                return null;

            if (!(subElms[subElms.Length - 1] is Line))
                return null;
            return subElms[subElms.Length - 1] as Line;
        }
        /// <summary>
        /// Construction can have before geometry: Spiral, Circular and Notch. 
        /// </summary>
        private LinearElement ConstructOthers()
        {
            // Transition path: projects the start point onto the extended back reference, builds a
            // spiral or curve from there, and appends a line of length |EndOffset|. Returns null
            // when the offset element or the projection fails.
            LinearElement tgt = null;

            LinearElement backRef = BackElement.BaseGeometry.GetOffsetElement(BackOffset.Value);
            if (backRef == null)
                return null;
            // Extended so that a start point lying beyond the ends of the back reference can still
            // be projected onto it.
            backRef = Helpers.ExtendElement(backRef);            

            LinearPoint startPt = backRef.ProjectPointOnPerpendicular(this.StartPoint.Value);
            if (startPt == null)
                return null;
            
            // Holds the signed reciprocal of the curvature, that is a signed radius, with zero
            // curvature mapped to 0.0; e.g. curvature -0.01 gives -100 here and 100 as the radius
            // below.
            double currBackCurvature = (startPt.Curvature == 0.0) ? 0.0 : (1.0 / startPt.Curvature);
            double currBackRadius = System.Math.Abs(currBackCurvature);

            double dir = 0.0;
            Hand dirHand = Hand.None;
            TransitionLink backTransition = GetBackTransition();

            // Right follows the back tangent and any other selection turns it by π. The hand
            // starts as Right or Left respectively and flips when the signed value above is
            // positive.
            if (this.SolutionSelect.Value == SolutionSelection.Right)
            {
                dir = startPt.TangentDirection;
                dirHand = Hand.Right;
                if (currBackCurvature > 0.0)
                    dirHand = Hand.Left;
            }
            else
            {
                dir = startPt.TangentDirection + Math.PI;
                dirHand = Hand.Left;
                if (currBackCurvature > 0.0)
                    dirHand = Hand.Right;
            }

            LinearElement trans = null;
            if (backTransition.IsSpiral)
            {
                // Spiral case: starts at the projected point, passing the back radius first and
                // 0.0 second, in direction dir with the chosen hand.
                trans = backTransition.GetTransitionElement(startPt.Coordinates, currBackRadius, 0.0, dir, dirHand);
            }
            else if (backTransition.IsCurve)
            {
                // Curve case: the first radius argument is the back element's own radius when it
                // is a CircularArc, else 0.0.
                var deltaR = (BackElement.BaseGeometry is CircularArc) ? (BackElement.BaseGeometry as CircularArc).Radius : 0.0;
                trans = backTransition.GetTransitionElement(startPt.Coordinates, deltaR, currBackRadius, dir, dirHand);
            }

            if(trans != null)
            {
                // The closing line starts at the transition's end, along its end tangent, so the
                // pieces join with matching direction; ConstructSolution then combines them
                // against backRef.
                Line addLn = Line.Create2(trans.EndPoint.Coordinates, trans.EndPoint.TangentDirection, System.Math.Abs(this.EndOffset.Value));
                tgt = Util.ConstructSolution(false, backRef, new LinearElement[] { trans, addLn });
            }
            else if (Math.Abs(EndOffset.Value) > Helpers.DefaultPointToPointTolerance)
            {
                // Without a transition a plain line is made, but only when |EndOffset| exceeds the
                // point tolerance; otherwise the result stays null.
                tgt = Line.Create2(startPt.Coordinates, dir, System.Math.Abs(this.EndOffset.Value));
            }

            return tgt;
        }

        /// <summary>
        /// Straight-line path: projects the start point on the extended offset back element and
        /// lays a line through it at the tangent direction plus the skew. Returns null when there
        /// is no projection or both ends coincide.
        /// </summary>
        public Line CreateElement()
        {
            Line tgt = null;
            LinearElement backRef = BackElement.BaseGeometry.GetOffsetElement(BackOffset.Value);
            if (backRef == null)
                return null;

            LinearPoint startPt = Helpers.ExtendElement(backRef).ProjectPointOnPerpendicular(this.StartPoint.Value);
            double skew = this.Skew.Value;

            if (startPt != null)
            {
                // Adjusts the skew by quadrant; for skew 0.3, Quad2 gives π−0.3≈2.84, Quad3 gives
                // −0.3, Quad4 gives π+0.3≈3.44. Left, Right and Quad1 keep 0.3.
                if (this.SolutionSelect.Value == SolutionSelection.Quad2)
                {
                    skew = Math.PI - skew;
                }
                else if (this.SolutionSelect.Value == SolutionSelection.Quad3)
                {
                    skew = -skew;
                }
                else if (this.SolutionSelect.Value == SolutionSelection.Quad4)
                {
                    skew = Math.PI + skew;
                }

                DPoint3d[] pts = new DPoint3d[2];
                // The start end is taken at the negated StartOffset and the other end at
                // EndOffset, both from the projected point on the extension; e.g. StartOffset 2
                // and EndOffset 10 put the ends on opposite sides of that point.
                pts[0] = Helper.GetPointAtDistanceAndDirection(startPt.PointOnExtension, startPt.TangentDirection + skew, -this.StartOffset.Value);
                pts[1] = Helper.GetPointAtDistanceAndDirection(startPt.PointOnExtension, startPt.TangentDirection + skew, this.EndOffset.Value);
                // Coincident ends give null rather than a zero-length line.
                if (Bentley.RalmeNo.LinearGeometry.ComparisonHelpers.PointsNearEqual(pts[0], pts[1]) == false)
                {
                    tgt = Line.Create1(pts[0], pts[1]);
                }
            }
            return tgt;
        }

        internal TransitionLink GetBackTransition()
        {
            // The `as` cast gives null if the link is of another type, and the callers dereference
            // the result directly.
            return GetBackTransitionDefinition().TransitionLink as TransitionLink;
        }
        /// <summary>
        /// Created on first use, named after the runtime type, and cached in _logger.
        /// </summary>
        private ILogger Log
        {
            get
            {
                if (_logger == null)
                    _logger = Bentley.ECSystem.Logging.LoggerManager.CreateLogger(this.GetType().ToString()); /* Create is used to creae logger */
                return _logger;
            }
        }
        /// <summary>
        /// Same shape test as the internal overload but on the current valid target; for a complex
        /// it returns the last sub-element as a Line, which is null when that element is not a
        /// Line.
        /// </summary>
        public Line GetLineGeometry()
        {
            if (TargetLinearEntity.State == State.Valid)
            {
                LinearElement tgt = TargetLinearEntity.BaseGeometry;
                LinearComplex notch = tgt as LinearComplex;
                if (notch == null)
                {
                    if (!(tgt is Line))
                    {
                        return null;
                    }
                    else
                    {
                        return tgt as Line;
                    }
                }
                else
                {
                    LinearElement[] subElms = notch.GetSubLinearElements();
                    if (subElms.Length == 0)
                    {
                        return null;
                    }
                    else
                    {
                        if (subElms.Length < 1)
                        {
                            return null;
                        }
                        else
                        {
                            return subElms[subElms.Length - 1] as Line;
                        }
                    }
                }                
            }
            else
            {
                return null;
            }
        }

        /// <summary>
        /// Each setter adds a shallow copy when the tag is empty, otherwise replaces the stored
        /// entry only when the passed one differs from it. The same pattern repeats for the skew
        /// and both offsets.
        /// </summary>
        public void SetStartPoint(PointEntry startPoint)
        {
            if (GetEntry((UInt32)EntryTag.StartPoint) == null)
            {
                AddEntry((UInt32)EntryTag.StartPoint, startPoint.ShallowCopy());
            }
            else
            {
                if (this.StartPoint != startPoint)
                {
                    ReplaceEntry((UInt32)EntryTag.StartPoint, this.StartPoint, startPoint.ShallowCopy());
                }
            }
        }

        public void SetSkew(AngleEntry skew)
        {
            if (GetEntry((UInt32)EntryTag.Skew) == null)
            {
                AddEntry((UInt32)EntryTag.Skew, skew.ShallowCopy());
            }
            else
            {
                if (this.Skew != skew)
                {
                    ReplaceEntry((UInt32)EntryTag.Skew, this.Skew, skew.ShallowCopy());
                }
            }
        }

        public void SetEndOffset(SignedDistanceEntry endOffset)
        {
            if (GetEntry((UInt32)EntryTag.EndOffset) == null)
            {
                AddEntry((UInt32)EntryTag.EndOffset, endOffset.ShallowCopy());
            }
            else
            {
                if (this.EndOffset != endOffset)
                {
                    ReplaceEntry((UInt32)EntryTag.EndOffset, this.EndOffset, endOffset.ShallowCopy());
                }
            }
        }

        public void SetStartOffset(SignedDistanceEntry startOffset)
        {
            if (GetEntry((UInt32)EntryTag.StartOffset) == null)
            {
                AddEntry((UInt32)EntryTag.StartOffset, startOffset.ShallowCopy());
            }
            else
            {
                if (this.StartOffset != startOffset)
                {
                    ReplaceEntry((UInt32)EntryTag.StartOffset, this.StartOffset, startOffset.ShallowCopy());
                }
            }
        }

        public BoolEntry ReversedGeometry
        {
            get { return m_reversedGeometry; }
            set { this.m_reversedGeometry = value; }
        }
        /// <summary>
        /// Its own flag, defaulting to false and separate from the entry store.
        /// </summary>
        private BoolEntry m_reversedGeometry = new BoolEntry(false);

        /// <summary>
        /// A reversed reference mirrors the quadrants, swapping Quad1 with Quad2 and Quad3 with
        /// Quad4; Left and Right are left as they are. The base update follows.
        /// </summary>
        internal override void UpdateOnReversedReference()
        {
            if (SolutionSelect.Value == SolutionSelection.Quad1)
            {
                SolutionSelect.Value = SolutionSelection.Quad2;
            }
            else if (SolutionSelect.Value == SolutionSelection.Quad2)
            {
                SolutionSelect.Value = SolutionSelection.Quad1;
            }
            else if (SolutionSelect.Value == SolutionSelection.Quad3)
            {
                SolutionSelect.Value = SolutionSelection.Quad4;
            }
            else if (SolutionSelect.Value == SolutionSelection.Quad4)
            {
                SolutionSelect.Value = SolutionSelection.Quad3;
            }
            base.UpdateOnReversedReference();
        }

        /// <summary>
        /// Chooses the construction path and finalises the target. A transition counts as invalid
        /// when its spiral or curve length is zero. The transition path is used only for a valid
        /// non-None transition, a skew of exactly 0, and a back element that is a CircularArc or
        /// LinearComplex.
        /// </summary>
        protected override LinearElement ConstructTarget()
        {
            LinearElement tgt = null;
            bool validTransition = true;
            var backTransition = GetBackTransition();
            if (backTransition.IsSpiral)
            {
                // The spiral length is checked with five times the transition value as the
                // argument; a zero length marks the transition invalid.
                double tup = 5.0 * backTransition.Value;
                double len = backTransition.GetSpiralLength(tup);
                if (len == 0.0)
                    validTransition = false;
            }
            else if (backTransition.IsCurve && backTransition.GetCurveLength() == 0.0)
                validTransition = false;

            if (validTransition && BackTransitionDefinitionMethod.Value != TransitionDefinitionMethod.None
                && this.Skew.Value == 0.0
                && (this.BackElement.BaseGeometry is CircularArc
                    || this.BackElement.BaseGeometry is LinearComplex))
            {
                tgt = ConstructOthers();
            }
            else
            {
                if (this.StartOffset.Value != 0)
                {
                    // A non-zero start offset overwrites the stored truncate option with None,
                    // which is a lasting change to the rule's inputs.
                    this.TruncateOption.Value = ElementExtendOrTrimElementOption.None;
                }
                tgt = CreateElement();
            }

            // Wrapping a bare element keeps the target a LinearComplex, which the tag lookup
            // expects. The back element's constrained point follows the target start, or is
            // flagged as an error when nothing was built.
            if (tgt != null)
            {
                if (!(tgt is LinearComplex))
                {
                    tgt = new LinearComplex(new LinearElement[] { tgt });
                }
                BackElementConstrainedPoint.SetCoordinates(tgt.StartPoint.Coordinates);
            }
            else
            {
                BackElementConstrainedPoint.SetError();
            }

            // Reversal works on a fresh wrapper complex, so the element built above is wrapped
            // again before being reversed.
            if (tgt != null && this.ReverseStatus)
            {
                tgt = new LinearComplex(new LinearElement[] { tgt });
                (tgt as LinearComplex).Reverse();
            }

            return tgt;
        }

        #region Geometry tag
        /// <summary>
        /// Each tag is created on first access through InitializeTag, which takes the cached static
        /// field by reference.
        /// </summary>
        public static class Tags
        {
            private static GeometryTag s_backTransition;
            public static GeometryTag BackTransition
            {
                get { return GeometryTag.InitializeTag(ref s_backTransition, TAG_BackTransition, CurveSetComponent.LineNotchBackTransition); }
            }

            private static GeometryTag s_line;
            public static GeometryTag Line
            {
                get { return GeometryTag.InitializeTag(ref s_line, TAG_Line, CurveSetComponent.LineNotchMajor); }
            }
        }

        private const string TAG_BackTransition = "LineFromBackTransition";
        private const string TAG_Line = "LineFromLine";

        /// <summary>
        /// Numbers buckets from 1 in order: with a transition present it gets 1 and the line gets
        /// 2, otherwise the line alone gets 1.
        /// </summary>
        private List<GeometryTagBucket> GetValidGeometryTags()
        {
            var list = new List<GeometryTagBucket>(2);

            int index = 0;
            if (GetBackTransitionGeometry() != null)
                list.Add(new GeometryTagBucket(++index, Tags.BackTransition));
            if (GetLineGeometry() != null)
                list.Add(new GeometryTagBucket(++index, Tags.Line));

            return list;
        }

        List<GeometryTagBucket> IGeometryTagProvider.GetValidGeometryTags() { return GetValidGeometryTags(); }

        /// <summary>
        /// For a complex target, lookup goes through the numbered buckets; for any other target,
        /// only the Line tag resolves, to the whole base geometry.
        /// </summary>
        LinearElement IGeometryTagProvider.GetGeometryFromTag(GeometryTag tag)
        {
            LinearComplex complex = TargetLinearEntity.BaseGeometry as LinearComplex;
            if (complex != null)
                return GeometryTag.GetGeometryFromTag(tag, GetValidGeometryTags(), complex);
            if (tag.Name == TAG_Line)
                return TargetLinearEntity.BaseGeometry;
            return null;
        }
        #endregion
        #endregion

        /// <summary>
        /// Keys under which this rule's inputs sit in the entry store; changing a value would
        /// separate stored entries from their accessors.
        /// </summary>
        enum EntryTag : uint
        {
            StartPoint          = 13,
            Skew                = 14,
            EndOffset           = 15,
            StartOffset         = 16,

            BackTransitionEntry = 17,
            BackTransitionRadius = 18,
        };

        /// <summary>
        /// Left and Right apply to the transition path, and Quad1 to Quad4 choose the skew
        /// direction in CreateElement.
        /// </summary>
        public enum SolutionSelection
        {
            Left = 1,
            Right = 2,
            Quad1 = 3,
            Quad2 = 4,
            Quad3 = 5,
            Quad4 = 6
        }

        /// <summary>
        /// Validates the integrity of the model.
        /// </summary>
        protected override void CheckIntegrity(ModelIntegrityReport report)
        {
            // After the base checks, each missing input adds a log entry with the flag true.
            base.CheckIntegrity(report);

            if (BackOffset == null)
            {
                report.AddLog(true, this, " : Missing BackOffset.");
            }

            if (StartPoint == null)
            {
                report.AddLog(true, this, " : Missing StartPoint.");
            }

            if (Skew == null)
            {
                report.AddLog(true, this, " : Missing Skew.");
            }

            if (StartOffset == null)
            {
                report.AddLog(true, this, " : Missing StartOffset.");
            }

            if (EndOffset == null)
            {
                report.AddLog(true, this, " : Missing EndOffset.");
            }
        }
    };

}
