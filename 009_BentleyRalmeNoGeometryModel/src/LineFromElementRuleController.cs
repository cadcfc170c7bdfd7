/*
 * Holds the editable and derived entries for a rule that builds a line from a back element, with
 * an optional spiral or circular-arc back transition, and moves values between those entries and a
 * LineFromElementRule. When editing an existing rule, SetEntries copies the rule's values into
 * holders, InitializeNullEntries fills any holder still null with rule values or zero defaults,
 * SetEntries1 builds the transition selectors from the stored method, and SetPassiveEntries
 * decides which holders are editable. Edits flow back through the Set...Value methods, which push
 * a holder's entry into CurrentRule, or through UpdateRule, which builds a new rule when none
 * exists or updates the current one. UpdatePassiveEntries then derives curve values and total
 * length, tangent, deflection and start direction from the rule's transition definition and
 * generated geometry. Install supplies the model, plan space and factories that UpdateRule hands
 * to a new rule.
 */
using System.Linq;

using Bentley.GeometryNET;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.LinearGeometry;

namespace Bentley.RalmeNo.GeometryModel
    {    
    /// <summary>
    /// LineFromElementRuleController class is used to create/edit linear from linear elements.
    /// </summary>
    public class LineFromElementRuleController : BackTransitionRuleControler<LineFromElementRule>
        {
        /// <summary>
        /// Never null after construction, because both the StartPoint getter and
        /// InitializeNullEntries create it through CreateIfUndefined when it is missing.
        /// </summary>
        private PointEntryHolder m_startPoint;
        private EntryHolder<AngleEntry> m_skew;
        private EntryHolder<SignedDistanceEntry> m_startOffset;
        private EntryHolder<SignedDistanceEntry> m_endOffset;
        private EntryHolder<DistanceEntry> m_totalLength;
        private EntryHolder<DistanceEntry> m_totalTangent;
        private EntryHolder<AngleEntry> m_totalDeflection;
        private EntryHolder<DirectionEntry> m_startDirection;
        /// <summary>
        /// Stays null until the matching Set method is called; the getters below then fall back to
        /// the Point method or a freshly built default constraint.
        /// </summary>
        private ConstructionConstraint m_startPointConstraint;
        private ConstructionConstraint m_thruPointConstraint;
        /// <summary>
        /// Top-level choice between no transition, spiral and circular arc;
        /// GetBackTransitionDefinitionMethod combines it with one of the two selectors below into a
        /// single TransitionDefinitionMethod.
        /// </summary>
        private OptionEntryHolder<OptionEntry<LineTransitionGeometry>> m_backTransitionGeometryType; 

        private OptionEntryHolder<OptionEntry<SpiralTransitionDefinition>> m_backSpiralTransitionDefinition;
        private OptionEntryHolder<OptionEntry<CurveTransitionDefinition>> m_backCurveTransitionDefinition;
        
        /// <summary>
        /// A single radius shared by all three curve-based transition kinds (length, deflection,
        /// delta R), so switching between them keeps the radius.
        /// </summary>
        private EntryHolder<RadiusEntry> m_backTransitionRadius;
     
        private EntryHolder<DistanceEntry> m_backTransitionCurveLength;
        private EntryHolder<AngleEntry> m_backTransitionCurveDeflection;
        private EntryHolder<DistanceEntry> m_backTransitionCurveDeltaR;
        /// <summary>
        /// Left or right solution choice; InitializeNullEntries defaults it to Left when neither a
        /// rule nor SetEntries supplied one.
        /// </summary>
        private OptionEntryHolder<OptionEntry<LineFromElementRule.SolutionSelection>> m_solution;

        /// <summary>
        /// Set only by Install, from the plan space's factory, and passed into the rule UpdateRule
        /// creates; before Install it is null.
        /// </summary>
        private IConstrainedPointEntity2dFactory m_constrainedPointFactory;

        #region constructors

        /// <summary>
        /// Constructs an empty LineFromElementRuleController.
        /// </summary>
        public LineFromElementRuleController () 
            { 
            // With no CurrentRule, every holder gets a zero or default value here, and this runs
            // before SetEntries1 reads BackTransitionDefinitionMethod to build the selectors.
            InitializeNullEntries ();
            SetEntries1();
            }

        /// <summary>
        /// Constructs a LineFromElementRuleController used for editing directed constructions.
        /// </summary>
        /// <param name="objectSpace"></param>
        /// <param name="lineFromElementRule"></param>
        public LineFromElementRuleController (IObjectTracker objectSpace, LineFromElementRule lineFromElementRule, SpiralType defaultSpiralType)
            : base (objectSpace, lineFromElementRule, defaultSpiralType)
            {
            // The finally block still runs InitializeNullEntries if copying from the rule throws,
            // so holders that were not copied receive defaults before the exception propagates;
            // SetEntries1 and SetPassiveEntries then do not run.
            try
                {
                SetGeometricSpace (lineFromElementRule.TargetTwoDSpace);
                SetEntries ();
                // Stored after SetEntries, so the back element is in place for the later
                // SetPassiveEntries and UpdatePassiveEntries calls, which read BackElement.
                this.m_backElement = lineFromElementRule.BackElement;
                }
            finally
                {
                InitializeNullEntries ();
                }
            
            // Derives the three transition selectors from the method just loaded; for example, a
            // rule holding CurveDeflection gives CircularArc, curve Deflection, and spiral Length
            // as the unused default.
            SetEntries1 ();

            // Only the editing constructor does this, because SetPassiveEntries reads CurrentRule,
            // which the default constructor leaves unset.
            SetPassiveEntries ();
            }

        #endregion

        #region install


        /// <summary>
        /// Installs the LineFromElementRuleController.
        /// </summary>
        /// <param name="objectSpace"></param>
        /// <param name="civilModel"></param>
        /// <param name="planSpace"></param>
        /// <param name="factory"></param>
        public void Install (IObjectTracker objectSpace, CivilModel civilModel, TwoDSpace planSpace, ILinearEntity2dFactory factory)
            {
            // The base install runs first, then the linear factory and plan space are stored, and
            // the constrained-point factory comes from that same plan space so a rule built later
            // uses factories that match the space.
            InstallInternal (objectSpace, civilModel);
            SetLinearEntity2dFactory (factory);
            SetGeometricSpace (planSpace);
            m_constrainedPointFactory = planSpace.GetConstrainedPointEntity2dFactory ();
            }

        #endregion

        #region properties

        #region back element

        /// <summary>
        /// Hands out the holder itself; callers change its option, and UpdateRule reads the result
        /// back through GetBackTransitionDefinitionMethod instead of the holder pushing anything to
        /// the rule.
        /// </summary>
        public OptionEntryHolder<OptionEntry<LineTransitionGeometry>> BackTransitionGeometryType
            {
            get { return m_backTransitionGeometryType; }
            }

        public OptionEntryHolder<OptionEntry<SpiralTransitionDefinition>> BackSpiralTransitionDefinition
            {
            get { return m_backSpiralTransitionDefinition; }
            }

        public OptionEntryHolder<OptionEntry<CurveTransitionDefinition>> BackCurveTransitionDefinition
        {
            get { return m_backCurveTransitionDefinition; }
        }

        public EntryHolder<RadiusEntry> BackTransitionRadius
            {
            get { return m_backTransitionRadius; }
            }

        public EntryHolder<DistanceEntry> BackTransitionCurveLength
            {
            get { return m_backTransitionCurveLength; }
            }

        public EntryHolder<AngleEntry> BackTransitionCurveDeflection
            {
            get { return m_backTransitionCurveDeflection; }
            }

        public EntryHolder<DistanceEntry> BackTransitionCurveDeltaR
            {
            get { return m_backTransitionCurveDeltaR; }
            }

        #endregion
        /// <summary>
        /// When editing, this wraps the option entry object the rule returns, with no ShallowCopy
        /// as the skew and offset holders get.
        /// </summary>
        public OptionEntryHolder<OptionEntry<LineFromElementRule.SolutionSelection>> SolutionSelect
            {
            get {   return m_solution;  }
            }

        public PointEntryHolder StartPoint
            {
            get 
                { 
                // Creates the holder on first access, so callers never receive null even if no
                // rule supplied a start point.
                PointEntryHolder.CreateIfUndefined (ref m_startPoint, this);
                return m_startPoint;
                }
            }

        /// <summary>
        /// The four totals below are output only: InitializeNullEntries resets them to zero and
        /// UpdatePassiveEntries replaces them with values measured on the generated geometry.
        /// </summary>
        public EntryHolder<DistanceEntry> TotalLength
            {
            get { return m_totalLength; }
            }

        public EntryHolder<DistanceEntry> TotalTangent
            {
            get { return m_totalTangent; }
            }

        public EntryHolder<AngleEntry> TotalDeflection
            {
            get { return m_totalDeflection; }
            }

        public EntryHolder<DirectionEntry> StartDirection
            {
            get { return m_startDirection; }
            }

        public EntryHolder<AngleEntry> Skew
            {
            get {   return m_skew;  }
            }

        public EntryHolder<SignedDistanceEntry> StartOffset
            {
            get {   return m_startOffset;  }
            }

        public EntryHolder<SignedDistanceEntry> EndOffset
            {
            get {   return m_endOffset;  }
            }

        public void SetStartPointConstraint (ConstructionConstraint pointConstraint)
            {
            m_startPointConstraint = pointConstraint;
            }

        /// <summary>
        /// Reports Point when no constraint was set, matching the default constraint the
        /// StartPointConstraint getter builds.
        /// </summary>
        public ConstructionConstraintMethod StartPointConstraintMethod
            {
            get
                {
                if (null == m_startPointConstraint)
                    {
                    return ConstructionConstraintMethod.Point;
                    }

                return m_startPointConstraint.Method;
                }
            }

        /// <summary>
        /// Without a stored constraint this builds a new default object on each call; changing that
        /// object does not store it, only SetStartPointConstraint does.
        /// </summary>
        public ConstructionConstraint StartPointConstraint
            {
            get
                {
                if (null == m_startPointConstraint)
                    {
                    return new ConstructionConstraint ();
                    }

                return m_startPointConstraint;
                }
            }

        public void SetThruPointConstraint (ConstructionConstraint pointConstraint)
            {
            m_thruPointConstraint = pointConstraint;
            }

        public ConstructionConstraintMethod ThruPointConstraintMethod
            {
            get
                {
                if (null == m_thruPointConstraint)
                    {
                    return ConstructionConstraintMethod.Point;
                    }

                return m_thruPointConstraint.Method;
                }
            }

        /// <summary>
        /// Same fallback as StartPointConstraint: a new default object on each call until
        /// SetThruPointConstraint stores one.
        /// </summary>
        public ConstructionConstraint ThruPointConstraint
            {
            get
                {
                if (null == m_thruPointConstraint)
                    {
                    return new ConstructionConstraint ();
                    }

                return m_thruPointConstraint;
                }
            }
        #endregion

        #region set back

        public void SetBackOffsetValue (OffsetEntry val)
            {
            }

        /// <summary>
        /// Pushes the entry held in m_startPoint to the current rule; CurrentRule must already
        /// exist, because this path never creates one.
        /// </summary>
        public void SetStartPoint ()
            {
            CurrentRule.SetStartPoint (m_startPoint.Entry);
            }

        /// <summary>
        /// The rule receives the entry stored in m_skew; the same pattern applies to the start and
        /// end offset setters below.
        /// </summary>
        public void SetSkewValue (AngleEntry value)
            {
            CurrentRule.SetSkew (m_skew.Entry);
            }

        public void SetStartOffsetValue (SignedDistanceEntry value)
            {
            CurrentRule.SetStartOffset (m_startOffset.Entry);
            }

        public void SetEndOffsetValue (SignedDistanceEntry value)
            {
            CurrentRule.SetEndOffset (m_endOffset.Entry);
            }

        /// <summary>
        /// The int is cast to TransitionDefinitionMethod and stored before the rule is updated, and
        /// passive flags are recomputed last so the entries matching the new method become
        /// editable.
        /// </summary>
        public void SetBackTransitionDefinitionMethod (int value)
            {
            BackTransitionDefinitionMethod.Entry.Value = (TransitionDefinitionMethod)value;
            SetInternalBackTransitionDefinitionMethod (value);
            SetPassiveEntries ();
            }

        private void SetInternalBackTransitionDefinitionMethod (int value)
            {
            // The base class handles the method first; only when it returns false does this switch
            // build a curve definition pairing the driving entry with the shared back radius, and
            // any other value gives an empty TransitionDefinition.
            if (false == SetBaseBackTransitionDefinitionMethod (value))
                {
                switch ((TransitionDefinitionMethod)value)
                    {
                    case TransitionDefinitionMethod.CurveDeflection: 
                    CurrentRule.SetBackTransitionDefinition (new TransitionDefinition (TransitionDefinitionMethod.CurveDeflection, m_backTransitionCurveDeflection.Entry, m_backTransitionRadius.Entry));
                    break;

                case TransitionDefinitionMethod.CurveDeltaR: 
                    CurrentRule.SetBackTransitionDefinition (new TransitionDefinition (TransitionDefinitionMethod.CurveDeltaR, m_backTransitionCurveDeltaR.Entry, m_backTransitionRadius.Entry));
                    break;

                case TransitionDefinitionMethod.CurveLength: 
                    CurrentRule.SetBackTransitionDefinition (new TransitionDefinition (TransitionDefinitionMethod.CurveLength, m_backTransitionCurveLength.Entry, m_backTransitionRadius.Entry));
                    break;

                default:
                    CurrentRule.SetBackTransitionDefinition (new TransitionDefinition ());
                    break;
                    }
                }
            }

        public void SetBackTransitionRadiusValue (RadiusEntry val)
            {
            }

        /// <summary>
        /// Builds the definition from the stored length and radius holders, e.g. a length of 20
        /// with a radius of 100 gives a CurveLength definition carrying both entries, then
        /// recomputes the passive entries so the other curve values follow.
        /// </summary>
        public void SetBackTransitionCurveLengthValue (DistanceEntry val)
            {
            TransitionDefinition def = new TransitionDefinition (TransitionDefinitionMethod.CurveLength, m_backTransitionCurveLength.Entry, m_backTransitionRadius.Entry);
            CurrentRule.SetBackTransitionDefinition (def);
            SetPassiveEntries ();
            }

        public void SetBackTransitionCurveDeflectionValue (AngleEntry val)
            {
            TransitionDefinition def = new TransitionDefinition (TransitionDefinitionMethod.CurveDeflection, m_backTransitionCurveDeflection.Entry, m_backTransitionRadius.Entry);
            CurrentRule.SetBackTransitionDefinition (def);
            SetPassiveEntries ();
            }

        public void SetBackTransitionCurveDeltaRValue (DistanceEntry val)
            {
            TransitionDefinition def = new TransitionDefinition (TransitionDefinitionMethod.CurveDeltaR, m_backTransitionCurveDeltaR.Entry, m_backTransitionRadius.Entry);
            CurrentRule.SetBackTransitionDefinition (def);
            SetPassiveEntries ();
            }

        public void SetTruncateOptionValue (IObjectTracker objectSpace, ElementExtendOrTrimElementOption val)
            {
            // The option actually stored is whatever SetTruncateOption returns for the requested
            // value.
            m_truncateOption.Entry.Value = SetTruncateOption (objectSpace, val);
            }

        /// <summary>
        /// Updates the LineFromElementRule with user-editable entries.
        /// </summary>
        public override void UpdateRule ()
            {
            // Recomputes the method from the selectors first, so whatever the user picked in the
            // option holders wins over the previously stored method; e.g. CircularArc plus curve
            // DeltaR gives CurveDeltaR.
            BackTransitionDefinitionMethod.Entry.Value = GetBackTransitionDefinitionMethod ();

            TransitionDefinition def;
            // Curve kinds read this class's curve holders, while spiral kinds read the spiral
            // holders and spiral type held by the base class.
            if (false == IsSpiralBasedTransition (BackTransitionDefinitionMethod.Entry.Value))
                {
                def = GetCurveTransitionDefinition (BackTransitionDefinitionMethod.Entry.Value, BackTransitionCurveLength.Entry, BackTransitionCurveDeflection.Entry, BackTransitionCurveDeltaR.Entry, BackTransitionRadius.Entry);
                }
            else
                {
                def = GetSpiralTransitionDefinition (BackTransitionDefinitionMethod.Entry.Value,
                                                     BackTransitionSpiralLength.Entry, 
                                                     BackTransitionSpiralParameter.Entry, 
                                                     BackTransitionSpiralDeflection.Entry, 
                                                     BackTransitionSpiralDeltaR.Entry, 
                                                     BackTransitionSpiralRL.Entry);
                }

            // With no rule yet, one is created from every entry plus the factories set by Install,
            // and the early return skips the field-by-field update below.
            if (null == CurrentRule)
                {
                CurrentRule = new LineFromElementRule (CivilModel, StartPoint.Entry, Skew.Entry, StartOffset.Entry, EndOffset.Entry, BackElement, BackOffset.Entry, def, m_truncateOption.Entry, SolutionSelect.Entry, LinearEntity2dFactory, m_constrainedPointFactory);
                return;
                }

            LineFromElementRule rule = CurrentRule;
            rule.SetBackTransitionDefinition (def);
            // An existing start point on the rule is never replaced here; only a rule without one
            // receives the holder's entry.
            if (null == rule.StartPoint)
                {
                rule.SetStartPoint (StartPoint.Entry);
                }
            // Skew and the offsets are pushed only when their holders are editable;
            // SetPassiveEntries makes them passive when the rule had no such value, so a rule
            // lacking one keeps lacking it.
            if (false == Skew.IsPassive)
                {
                rule.SetSkew (Skew.Entry);
                }
            if (false == StartOffset.IsPassive)
                {
                rule.SetStartOffset (StartOffset.Entry);
                }
            if (false == EndOffset.IsPassive)
                {
                rule.SetEndOffset (EndOffset.Entry);
                }
            }
        #endregion

        #region private
        /// <summary>
        /// Recreates all three selectors from BackTransitionDefinitionMethod: None gives None, the
        /// five spiral kinds give Spiral, anything else gives CircularArc; the sub-selector that
        /// does not match falls back to Length, and all three are left editable.
        /// </summary>
        private void SetEntries1 ()
            {
            LineTransitionGeometry lineTransition;
            lineTransition = LineTransitionGeometry.None;
            if (TransitionDefinitionMethod.None != BackTransitionDefinitionMethod.Entry.Value)
                {
                if (IsSpiralBasedTransition (BackTransitionDefinitionMethod.Entry.Value))
                    {
                    lineTransition = LineTransitionGeometry.Spiral;
                    }
                else
                    {
                    lineTransition = LineTransitionGeometry.CircularArc;
                    }
                }
            m_backTransitionGeometryType = new OptionEntryHolder<OptionEntry<LineTransitionGeometry>>(new OptionEntry<LineTransitionGeometry>(lineTransition));
            m_backTransitionGeometryType.IsPassive = false;

            m_backSpiralTransitionDefinition = new OptionEntryHolder<OptionEntry<SpiralTransitionDefinition>>(new OptionEntry<SpiralTransitionDefinition>(GetSpiralTransitionGeometry(BackTransitionDefinitionMethod.Entry.Value)));
            m_backSpiralTransitionDefinition.IsPassive = false;

            m_backCurveTransitionDefinition = new OptionEntryHolder<OptionEntry<CurveTransitionDefinition>>(new OptionEntry<CurveTransitionDefinition>(GetCurveTransitionGeometry(BackTransitionDefinitionMethod.Entry.Value)));
            m_backCurveTransitionDefinition.IsPassive = false;
            }

        /// <summary>
        /// Copies the rule's values into new holders; CurrentRule must be non-null, and a holder
        /// the rule has no value for keeps its previous contents for InitializeNullEntries to fill.
        /// </summary>
        private void SetEntries ()
            {
            if (null != CurrentRule.StartPoint)
                {
                m_startPoint = PointEntryHolder.CreateFromShallowCopy (CurrentRule.StartPoint, this);
                }

            if (null != CurrentRule.Skew)
                {
                m_skew = new EntryHolder<AngleEntry> ((AngleEntry)CurrentRule.Skew.ShallowCopy ());
                }

            if (null != CurrentRule.StartOffset)
               {
               m_startOffset = new EntryHolder<SignedDistanceEntry> ((SignedDistanceEntry)CurrentRule.StartOffset.ShallowCopy ());
               }

            if (null != CurrentRule.EndOffset)
               {
               m_endOffset = new EntryHolder<SignedDistanceEntry> ((SignedDistanceEntry)CurrentRule.EndOffset.ShallowCopy ());
               }

            TransitionDefinition transDef = CurrentRule.GetBackTransitionDefinition();

            // A rule without a stored method is treated as having no back transition.
            if (null != CurrentRule.BackTransitionDefinitionMethod)
                {
                BackTransitionDefinitionMethod = new OptionEntryHolder<OptionEntry<TransitionDefinitionMethod>>(CurrentRule.BackTransitionDefinitionMethod);
                }
            else
                {
                BackTransitionDefinitionMethod = new OptionEntryHolder<OptionEntry<TransitionDefinitionMethod>>(new OptionEntry<TransitionDefinitionMethod>(TransitionDefinitionMethod.None));
                }

            // Only the entry driving the stored method is copied out of the definition, with the
            // radius as well for the curve kinds; the casts rely on the definition's entry type
            // matching its method, e.g. an AngleEntry for CurveDeflection.
            if (null != transDef)
                {
                switch (BackTransitionDefinitionMethod.Entry.Value)
                    {
                    case TransitionDefinitionMethod.SpiralLength: 
                    BackTransitionSpiralLength = new EntryHolder<DistanceEntry> ((DistanceEntry)((DistanceEntry)transDef.Entry).ShallowCopy ());
                    break;

                    case TransitionDefinitionMethod.SpiralParameter: 
                    BackTransitionSpiralParameter = new EntryHolder<DoubleEntry> ((DoubleEntry)((DoubleEntry)transDef.Entry).ShallowCopy ());
                    break;

                    case TransitionDefinitionMethod.SpiralRL: 
                    BackTransitionSpiralRL = new EntryHolder<DoubleEntry> ((DoubleEntry)((DoubleEntry)transDef.Entry).ShallowCopy ());
                    break;

                    case TransitionDefinitionMethod.SpiralDeflection: 
                    BackTransitionSpiralDeflection = new EntryHolder<AngleEntry> ((AngleEntry)((AngleEntry)transDef.Entry).ShallowCopy ());
                    break;

                    case TransitionDefinitionMethod.SpiralDeltaR: 
                    BackTransitionSpiralDeltaR = new EntryHolder<DistanceEntry> ((DistanceEntry)((DistanceEntry)transDef.Entry).ShallowCopy ());
                    break;

                    case TransitionDefinitionMethod.CurveLength: 
                    m_backTransitionCurveLength = new EntryHolder<DistanceEntry> ((DistanceEntry)((DistanceEntry)transDef.Entry).ShallowCopy ());
                    m_backTransitionRadius = new EntryHolder<RadiusEntry> ((RadiusEntry)(transDef.RadiusEntry).ShallowCopy ());
                    break;

                    case TransitionDefinitionMethod.CurveDeflection: 
                    m_backTransitionCurveDeflection = new EntryHolder<AngleEntry> ((AngleEntry)((AngleEntry)transDef.Entry).ShallowCopy ());
                    m_backTransitionRadius = new EntryHolder<RadiusEntry> ((RadiusEntry)(transDef.RadiusEntry).ShallowCopy ());
                    break;

                    case TransitionDefinitionMethod.CurveDeltaR: 
                    m_backTransitionCurveDeltaR = new EntryHolder<DistanceEntry> ((DistanceEntry)((DistanceEntry)transDef.Entry).ShallowCopy ());
                    m_backTransitionRadius = new EntryHolder<RadiusEntry> ((RadiusEntry)(transDef.RadiusEntry).ShallowCopy ());
                    break;
                    }
                }

            // The back offset is copied with no null check, unlike skew and the offsets; the
            // solution and truncate holders wrap the rule's option entries directly.
            m_backOffset = new EntryHolder<OffsetEntry> ((OffsetEntry)CurrentRule.BackOffset.ShallowCopy ());
            m_solution = new OptionEntryHolder<OptionEntry<LineFromElementRule.SolutionSelection>> (CurrentRule.SolutionSelect);
            if (null != CurrentRule.TruncateOption)
                {
                m_truncateOption = new OptionEntryHolder<OptionEntry<ElementExtendOrTrimElementOption>> (CurrentRule.TruncateOption);
                }
            }

        /// <summary>
        /// Fills only holders that are still null, preferring the rule's current values and
        /// otherwise using zero, Left or None, so it completes whatever SetEntries left out rather
        /// than overwriting it.
        /// </summary>
        private void InitializeNullEntries ()
            {
            InitializeBaseEntries ();

            if (null != CurrentRule)
                {
                var targetTwoDSpace = CurrentRule.TargetTwoDSpace;
                }

            if (null == m_backOffset)
                {
                // Reads CurrentRule.BackOffset without a null check whenever a rule exists, so a
                // rule is expected to always carry a back offset.
                m_backOffset = new EntryHolder<OffsetEntry> (null != CurrentRule ? new OffsetEntry (CurrentRule.BackOffset.Value) : new OffsetEntry (0.0));
                }

            PointEntryHolder.CreateIfUndefined (ref m_startPoint, this);

            if (null == m_skew)
               {
               m_skew = new EntryHolder<AngleEntry> (null != CurrentRule && null != CurrentRule.Skew ? new AngleEntry (CurrentRule.Skew.Value) : new AngleEntry (0.0));
               }

            if (null == m_startOffset)
               {
               m_startOffset = new EntryHolder<SignedDistanceEntry> (null != CurrentRule && null != CurrentRule.StartOffset ? new SignedDistanceEntry (CurrentRule.StartOffset.Value) : new SignedDistanceEntry (0.0));
               }

            if (null == m_endOffset)
               {
               m_endOffset = new EntryHolder<SignedDistanceEntry> (null != CurrentRule && null != CurrentRule.EndOffset ? new SignedDistanceEntry (CurrentRule.EndOffset.Value) : new SignedDistanceEntry (0.0));
               }

            if (null == m_solution)
                {
                m_solution = new OptionEntryHolder<OptionEntry<LineFromElementRule.SolutionSelection>> (new OptionEntry<LineFromElementRule.SolutionSelection> (LineFromElementRule.SolutionSelection.Left));
                }

            // The curve holders get zero defaults because SetEntries fills only the holder for the
            // rule's own method, e.g. only length and radius for CurveLength.
            if (null == m_backTransitionRadius)
                {
                m_backTransitionRadius = new EntryHolder<RadiusEntry> (new RadiusEntry (0.0));
                }

            if (null == m_backTransitionCurveLength)
                {
                m_backTransitionCurveLength = new EntryHolder<DistanceEntry> (new DistanceEntry (0.0));
                }

            if (null == m_backTransitionCurveDeflection)
                    {
                    m_backTransitionCurveDeflection = new EntryHolder<AngleEntry> (new AngleEntry (0.0));
                }

            if (null == m_backTransitionCurveDeltaR)
                    {
                    m_backTransitionCurveDeltaR = new EntryHolder<DistanceEntry> (new DistanceEntry (0.0));
                    }

            // Unlike the holders above, these derived values are reset on every call and are
            // filled in again by UpdatePassiveEntries.
            m_totalLength = new EntryHolder<DistanceEntry>(new DistanceEntry(0.0));
            m_totalTangent = new EntryHolder<DistanceEntry>(new DistanceEntry(0.0));
            m_totalDeflection = new EntryHolder<AngleEntry>(new AngleEntry(0.0));
            m_startDirection = new EntryHolder<DirectionEntry>(new DirectionEntry(0.0));

            if (null == m_truncateOption)
                {
                m_truncateOption = new OptionEntryHolder<OptionEntry<ElementExtendOrTrimElementOption>> (new OptionEntry<ElementExtendOrTrimElementOption> (ElementExtendOrTrimElementOption.None));
                }
            }

        /// <summary>
        /// Clears the holders that SetEntries and InitializeNullEntries rebuild; the totals,
        /// constraints and transition selectors are left untouched.
        /// </summary>
        private void NullEntries ()
            {
            m_backOffset = null;
            m_startPoint = null;
            m_skew = null;
            m_startOffset = null;
            m_endOffset = null;
            m_solution = null;
            m_backTransitionRadius = null;
            m_backTransitionCurveLength = null;
            m_backTransitionCurveDeflection = null;
            m_backTransitionCurveDeltaR = null;
            m_truncateOption = null;
            }

        /// <summary>
        /// Needs CurrentRule to be set. The back offset and solution are always editable, while
        /// start point, skew and offsets are editable only when the rule already holds a value.
        /// </summary>
        protected override void SetPassiveEntries ()
            {
            InitializeEntryState ();
            m_backOffset.IsPassive = false;
            m_solution.IsPassive = false;

            m_startPoint.IsPassive = null == CurrentRule.StartPoint;
            m_skew.IsPassive = null == CurrentRule.Skew;
            m_startOffset.IsPassive = null == CurrentRule.StartOffset;
            m_endOffset.IsPassive = null == CurrentRule.EndOffset;

            // All curve holders start passive, and the switch re-enables the driving entry and the
            // radius for the current curve method; e.g. CurveDeltaR leaves length and deflection
            // passive so UpdatePassiveEntries can recompute them.
            m_backTransitionRadius.IsPassive = true;
            m_backTransitionCurveLength.IsPassive = true;
            m_backTransitionCurveDeflection.IsPassive = true;
            m_backTransitionCurveDeltaR.IsPassive = true;

            switch (BackTransitionDefinitionMethod.Entry.Value)
                {
                case TransitionDefinitionMethod.CurveLength: 
                m_backTransitionCurveLength.IsPassive = false;
                m_backTransitionRadius.IsPassive = false;
                break;

                case TransitionDefinitionMethod.CurveDeflection: 
                m_backTransitionCurveDeflection.IsPassive = false;
                m_backTransitionRadius.IsPassive = false;
                break;

                case TransitionDefinitionMethod.CurveDeltaR: 
                m_backTransitionCurveDeltaR.IsPassive = false;
                m_backTransitionRadius.IsPassive = false;
                break;
                }

            // Runs after the flags are final, because it overwrites only the holders that are
            // passive.
            UpdatePassiveEntries ();
            }

        /// <summary>
        /// Turns the selector pair back into one method; a None geometry, or a sub-selection that
        /// matches no case, returns None.
        /// </summary>
        private TransitionDefinitionMethod GetBackTransitionDefinitionMethod ()
            {
            if (m_backTransitionGeometryType.Entry.Value == LineTransitionGeometry.Spiral)
            {
                switch (m_backSpiralTransitionDefinition.Entry.Value)
                {
                    case SpiralTransitionDefinition.Length:
                        return TransitionDefinitionMethod.SpiralLength;
                    case SpiralTransitionDefinition.Parameter:
                        return TransitionDefinitionMethod.SpiralParameter;
                    case SpiralTransitionDefinition.DeltaR:
                        return TransitionDefinitionMethod.SpiralDeltaR;
                    case SpiralTransitionDefinition.Deflection:
                        return TransitionDefinitionMethod.SpiralDeflection;
                    case SpiralTransitionDefinition.RL:
                        return TransitionDefinitionMethod.SpiralRL;
                }
            }
            else if (m_backTransitionGeometryType.Entry.Value == LineTransitionGeometry.CircularArc)
            {
                switch (m_backCurveTransitionDefinition.Entry.Value)
                {
                    case CurveTransitionDefinition.Length:
                        return TransitionDefinitionMethod.CurveLength;
                    case CurveTransitionDefinition.DeltaR:
                        return TransitionDefinitionMethod.CurveDeltaR;
                    case CurveTransitionDefinition.Deflection:
                        return TransitionDefinitionMethod.CurveDeflection;
                }
            }
            return TransitionDefinitionMethod.None;
            }

        /// <summary>
        /// Anything other than deflection or delta R, including None and every spiral kind, maps to
        /// Length so the selector always has a value.
        /// </summary>
        private CurveTransitionDefinition GetCurveTransitionGeometry(TransitionDefinitionMethod method)
        {
            CurveTransitionDefinition curveTransitDef = CurveTransitionDefinition.Length;
            switch (method)
            {
                case TransitionDefinitionMethod.CurveDeflection:
                    curveTransitDef = CurveTransitionDefinition.Deflection;
                    break;
                case TransitionDefinitionMethod.CurveDeltaR:
                    curveTransitDef = CurveTransitionDefinition.DeltaR;
                    break;
            }
            return curveTransitDef;
        }

        /// <summary>
        /// The spiral counterpart works the same way: anything other than parameter, delta R,
        /// deflection or RL, including the curve kinds, maps to Length.
        /// </summary>
        private SpiralTransitionDefinition GetSpiralTransitionGeometry(TransitionDefinitionMethod method)
        {
            SpiralTransitionDefinition spiralTransitDef = SpiralTransitionDefinition.Length;
            switch (method)
            {
                case TransitionDefinitionMethod.SpiralParameter:
                    spiralTransitDef = SpiralTransitionDefinition.Parameter;
                    break;
                case TransitionDefinitionMethod.SpiralDeltaR:
                    spiralTransitDef = SpiralTransitionDefinition.DeltaR;
                    break;
                case TransitionDefinitionMethod.SpiralDeflection:
                    spiralTransitDef = SpiralTransitionDefinition.Deflection;
                    break;
                case TransitionDefinitionMethod.SpiralRL:
                    spiralTransitDef = SpiralTransitionDefinition.RL;
                    break;
            }
            return spiralTransitDef;

        }

        /// <summary>
        /// The five spiral kinds are the only ones that count as spiral; None and the three curve
        /// kinds return false.
        /// </summary>
        internal bool IsSpiralBasedTransition (TransitionDefinitionMethod method)
            {
            return (method == TransitionDefinitionMethod.SpiralDeflection || method == TransitionDefinitionMethod.SpiralDeltaR || method == TransitionDefinitionMethod.SpiralLength || method == TransitionDefinitionMethod.SpiralParameter || method == TransitionDefinitionMethod.SpiralRL);
            }

        internal LinearEntity2d TargetLinearEntity2d
            {
            get
                {
                if (null == CurrentRule) { return null; }
                return CurrentRule.TargetLinearEntity;
                }
            }

        /// <summary>
        /// Yields geometry only when the rule's target entity exists and is in the Valid state, so
        /// UpdatePassiveEntries skips the totals for missing or failed results.
        /// </summary>
        LinearElement TargetFillet
            {
            get
                {
                if (null == CurrentRule || null == CurrentRule.TargetLinearEntity || CurrentRule.TargetLinearEntity.State != State.Valid) { return null; }
                return CurrentRule.TargetLinearEntity.BaseGeometry;

                }
            }

        /// <summary>
        /// Each method pairs two of the three entries; any other method gives an empty
        /// TaperDefinition.
        /// </summary>
        internal TaperDefinition GetTaperDefinition (TaperDefinitionMethod method, DistanceEntry lengthEntry, RatioEntry ratioEntry, SignedDistanceEntry offsetEntry)
            {
            switch (method)
                {
                case TaperDefinitionMethod.LengthOffset: return new TaperDefinition (lengthEntry, offsetEntry);
                case TaperDefinitionMethod.LengthRatio: return new TaperDefinition (lengthEntry, ratioEntry);
                case TaperDefinitionMethod.OffsetRatio: return new TaperDefinition (offsetEntry, ratioEntry);
                }

            return new TaperDefinition ();
            }

        /// <summary>
        /// Picks the single entry that drives the method and attaches the back spiral type from the
        /// base class; a non-spiral method gives an empty definition instead of one with a null
        /// entry.
        /// </summary>
        internal TransitionDefinition GetSpiralTransitionDefinition (TransitionDefinitionMethod method, DistanceEntry lengthEntry, DoubleEntry aEntry, AngleEntry deflectionEntry, DistanceEntry deltaREntry, DoubleEntry RLEntry)
            {
            Entry entry;
            switch (method)
                {
                case TransitionDefinitionMethod.SpiralParameter: entry = aEntry;
                    break;
                case TransitionDefinitionMethod.SpiralLength: entry = lengthEntry;
                    break;
                case TransitionDefinitionMethod.SpiralDeflection: entry = deflectionEntry;
                    break;
                case TransitionDefinitionMethod.SpiralDeltaR: entry = deltaREntry;
                    break;
                case TransitionDefinitionMethod.SpiralRL: entry = RLEntry;
                    break;
                default: entry = null;
                    break;
                }

            if (null == entry)
                {
                return new TransitionDefinition ();
                }

            return new TransitionDefinition (method, entry, GetBackSpiralType ());
            }

        /// <summary>
        /// Same selection for curve kinds, always pairing the chosen entry with the given radius;
        /// e.g. CurveDeltaR uses deltaREntry and radiusEntry.
        /// </summary>
        internal TransitionDefinition GetCurveTransitionDefinition (TransitionDefinitionMethod method, DistanceEntry lengthEntry, AngleEntry deflectionEntry, DistanceEntry deltaREntry, RadiusEntry radiusEntry)
            {
            Entry entry;
            switch (method)
                {
                case TransitionDefinitionMethod.CurveLength: entry = lengthEntry;
                    break;
                case TransitionDefinitionMethod.CurveDeflection: entry = deflectionEntry;
                    break;
                case TransitionDefinitionMethod.CurveDeltaR: entry = deltaREntry;
                    break;
                default: entry = null;
                    break;
                }

            if (null == entry)
                {
                return new TransitionDefinition ();
                }

            return new TransitionDefinition (method, entry, radiusEntry);
            }

        /// <summary>
        /// Rebuilds every holder from the current rule: clear, copy, then fill gaps even if copying
        /// throws, and finally recompute which entries are editable.
        /// </summary>
        protected override void UpdateEntries ()
            {
            try 
                {     
                NullEntries ();
                SetEntries ();
                }
            finally
                {
                InitializeNullEntries ();
                }

            SetPassiveEntries ();
            }

        private void UpdatePassiveEntries ()
            {
            // Curve values are derived only when the rule has a back transition definition and a
            // back element is known.
            TransitionDefinition transDef = CurrentRule.GetBackTransitionDefinition();
            if (transDef != null && BackElement != null)
            {
                double curvature = 0.0;
                // curvature receives the arc radius for a CircularArc back element, otherwise 1
                // divided by the curvature at the start point's projection onto the element, e.g.
                // 0.005 gives 200; zero curvature on a straight element gives 0, which avoids
                // dividing by zero.
                if (BackElement.BaseGeometry is CircularArc)
                {
                    curvature = ((CircularArc)BackElement.BaseGeometry).Radius;
                }
                else
                {
                    double bgCurv= (double)BackElement.BaseGeometry.ProjectPointOnPerpendicular(StartPoint.Value).Curvature;
                    if (bgCurv == 0)
                    {
                        curvature = 0;
                    }
                    else
                    {
                        curvature = 1/bgCurv;
                    }
                }
                // The base class derives its own passive values from 0.0 and the value just
                // computed.
                UpdatePassiveEntries(0.0, curvature);

                // Only passive curve holders are replaced, with values the transition definition
                // computes from that value; editable holders keep what the user entered.
                if (m_backTransitionCurveLength != null && m_backTransitionCurveLength.IsPassive)
                {
                    m_backTransitionCurveLength = new EntryHolder<DistanceEntry>(new DistanceEntry(transDef.GetCurveLength(curvature)));
                }

                if (m_backTransitionCurveDeflection != null && m_backTransitionCurveDeflection.IsPassive)
                {
                    m_backTransitionCurveDeflection = new EntryHolder<AngleEntry>(new AngleEntry(transDef.GetCurveDeflection(curvature)));
                }

                if (m_backTransitionCurveDeltaR != null && m_backTransitionCurveDeltaR.IsPassive)
                {
                    m_backTransitionCurveDeltaR = new EntryHolder<DistanceEntry>(new DistanceEntry(transDef.GetCurveDeltaR(curvature)));
                }
            }
            // The totals below are measured on the rule's generated geometry and skipped when
            // there is none.
            var generatedGeometry = TargetFillet;
            if (null != generatedGeometry)
            {
                // These are kind of arbitray values for the distant start and end points.
                // There is probably a better way to define them.
                Line eLine, iLine;
                // Long tangent lines from the start and end points along their tangent directions,
                // scaled by the element length (e.g. a 50 length element gives 5000), so that they
                // can cross at the intersection of the start and end tangents.
                eLine = Line.Create2(generatedGeometry.StartPoint.Coordinates, 
                                    generatedGeometry.StartPoint.TangentDirection, 
                                    generatedGeometry.Length* 100);
                iLine = Line.Create2(generatedGeometry.EndPoint.Coordinates, 
                                      generatedGeometry.EndPoint.TangentDirection, 
                                      generatedGeometry.Length+1);
                iLine = (Line)iLine.ExtendOrTrimBegin (generatedGeometry.Length* 100);
                
                // Total deflection is the angle between the two tangent directions, total length
                // is the element length, and start direction is the start tangent.
                m_totalDeflection = new EntryHolder<AngleEntry> (new AngleEntry (BCMath.AngleBetweenDirections (eLine.Direction, iLine.Direction)));
                m_totalLength = new EntryHolder<DistanceEntry> (new DistanceEntry (generatedGeometry.Length));
                m_startDirection = new EntryHolder<DirectionEntry> (new DirectionEntry (generatedGeometry.StartPoint.TangentDirection));

                LinearIntersectionCollection tangentIntersections = eLine.Intersect (iLine);
                // Total tangent is the distance from the start point to the first tangent
                // intersection; when the lines do not meet, e.g. parallel tangents, it keeps its
                // earlier value, which is zero after InitializeNullEntries.
                if (tangentIntersections.Count > 0)
                    {
                    Line tLine = new Line (generatedGeometry.StartPoint.Coordinates, tangentIntersections.Item (0).PointOn1.Coordinates);
                    m_totalTangent = new EntryHolder<DistanceEntry> (new DistanceEntry (tLine.Length));
                    }
                }
            }

        /// <summary>
        /// Returns the rule's back transition geometry, or null while no rule exists yet.
        /// </summary>
        protected override LinearElement GetBackTransitionGeometry ()
            {
            if (null != CurrentRule)
                {
                return CurrentRule.GetBackTransitionGeometry ();
                }

            return null;
            }

            #endregion
        }

    }
