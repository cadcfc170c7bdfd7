/*
 * Keeps a LineToElementRule and a set of editable entry holders in step, so that each rule value
 * can be shown and changed through a holder. SetEntries copies the rule's values into holders,
 * InitializeNullEntries gives defaults to any holder still null, SetEntries1 builds the
 * geometry-type and sub-option selectors, and SetPassiveEntries marks which holders are computed
 * and then recomputes them from the rule's geometry. The setter methods and UpdateRule go the
 * other way and push holder entries or a fresh back transition definition into the rule.
 * UpdateRule creates the rule when there is none, using the constrained point factory that only
 * Install assigns.
 */
using Bentley.RalmeNo.Base;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Objects.Data;


namespace Bentley.RalmeNo.GeometryModel
{
    /// <summary>
    /// Members such as CurrentRule, BackElement, m_backOffset, m_truncateOption, m_backElement and
    /// the spiral entry holders come from the BackTransitionRuleControler base class, which this
    /// class fills and reads.
    /// </summary>
    public class LineToElementRuleController : BackTransitionRuleControler<LineToElementRule>
    {
        /// <summary>
        /// Filled from the rule by SetEntries; otherwise CreateIfUndefined is called on it by
        /// reference in InitializeNullEntries and in the StartPoint getter.
        /// </summary>
        private PointEntryHolder m_startPoint;
        private EntryHolder<AngleEntry> m_skew;
        private EntryHolder<SignedDistanceEntry> m_endOffset;
        /// <summary>
        /// Only CreateIfUndefined and NullEntries touch this holder here; SetEntries never fills it
        /// from the rule.
        /// </summary>
        private PointEntryHolder m_endOffsetPoint;

        /// <summary>
        /// Defaults to SolutionSelection.Left when the rule gives nothing.
        /// </summary>
        private OptionEntryHolder<OptionEntry<LineToElementRule.SolutionSelection>> m_solution;

        /// <summary>
        /// These three selectors are built by SetEntries1 from the stored definition method, and
        /// GetBackTransitionDefinitionMethod turns their values back into a
        /// TransitionDefinitionMethod for UpdateRule.
        /// </summary>
        private OptionEntryHolder<OptionEntry<LineTransitionGeometry>> m_backTransitionGeometryType;
        private OptionEntryHolder<OptionEntry<SpiralTransitionDefinition>> m_backSpiralTransitionDefinition;
        private OptionEntryHolder<OptionEntry<CurveTransitionDefinition>> m_backCurveTransitionDefinition;

        /// <summary>
        /// One radius entry is shared by all three curve-based definitions and goes into each
        /// TransitionDefinition built from them.
        /// </summary>
        private EntryHolder<RadiusEntry> m_backTransitionRadius;

        /// <summary>
        /// At most one of these three is active, the one that matches the current curve method; the
        /// passive ones are recomputed in UpdatePassiveEntries.
        /// </summary>
        private EntryHolder<DistanceEntry> m_backTransitionCurveLength;
        private EntryHolder<AngleEntry> m_backTransitionCurveDeflection;
        private EntryHolder<DistanceEntry> m_backTransitionCurveDeltaR;

        /// <summary>
        /// Computed values: InitializeNullEntries resets them to zero, and UpdatePassiveEntries
        /// replaces them whenever the rule has a valid target element.
        /// </summary>
        private EntryHolder<DistanceEntry> m_totalLength;
        private EntryHolder<DistanceEntry> m_totalTangent;
        private EntryHolder<AngleEntry> m_totalDeflection;
        private EntryHolder<DirectionEntry> m_startDirection;

        /// <summary>
        /// Assigned only in Install and handed to the LineToElementRule that UpdateRule creates.
        /// </summary>
        private IConstrainedPointEntity2dFactory m_constrainedPointFactory;

        /// <summary>
        /// With no rule, only defaults are set. SetPassiveEntries is not called here because it
        /// reads CurrentRule members.
        /// </summary>
        public LineToElementRuleController ()
            : base ()
        {
            InitializeNullEntries ();
            SetEntries1 ();
        }

        public LineToElementRuleController (IObjectTracker objectSpace, LineToElementRule lineToElementRule, SpiralType defaultSpiralType)
            : base (objectSpace, lineToElementRule, defaultSpiralType)
        {
            // If SetEntries throws partway, the finally block still fills every missing holder
            // with a default, and then the exception propagates.
            try
            {
                SetGeometricSpace (lineToElementRule.TargetTwoDSpace);
                SetEntries ();
                // This is reached only when SetEntries succeeds.
                m_backElement = lineToElementRule.BackElement;
            }
            finally
            {
                InitializeNullEntries ();
            }
            // SetEntries1 reads BackTransitionDefinitionMethod, which SetEntries has just taken
            // from the rule, so it must run after the entries exist.
            SetEntries1 ();
            // This comes last because it sets IsPassive on every holder and expects none of them
            // to be null.
            SetPassiveEntries ();
        }

        /// <summary>
        /// Wires the controller to a model, a factory and a plan space. The constrained point
        /// factory comes from that plan space, and UpdateRule needs it before it can create a new
        /// rule.
        /// </summary>
        public void Install (IObjectTracker objectSpace, CivilModel civilModel, PlanSpace planSpace, ILinearEntity2dFactory factory)
        {
            InstallInternal (objectSpace, civilModel);
            SetLinearEntity2dFactory (factory);
            SetGeometricSpace (planSpace);
            m_constrainedPointFactory = planSpace.GetConstrainedPointEntity2dFactory ();
        }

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

        public OptionEntryHolder<OptionEntry<LineToElementRule.SolutionSelection>> SolutionSelect
        {
            get { return m_solution; }
        }

        public PointEntryHolder StartPoint
        {
            get 
            {
                // The field is passed by reference, so this getter may store a newly created
                // holder in it before returning it.
                PointEntryHolder.CreateIfUndefined (ref m_startPoint, this);
                return m_startPoint; 
            }
        }

        public PointEntryHolder EndOffsetPoint
        {
            get 
            {
                    PointEntryHolder.CreateIfUndefined (ref m_endOffsetPoint, this);
                return m_endOffsetPoint; 
            }
        }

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
            get { return m_skew; }
        }

        public EntryHolder<SignedDistanceEntry> EndOffset
        {
            get { return m_endOffset; }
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

        public void SetBackOffsetValue (OffsetEntry val)
        {
        }

        /// <summary>
        /// Hands the rule the entry held in the StartPoint holder, so the point must already be set
        /// through that holder.
        /// </summary>
        public void SetStartPoint ()
        {
            CurrentRule.SetStartPoint (m_startPoint.Entry);
        }

        /// <summary>
        /// Hands the rule the entry held by m_skew, the same holder the Skew property exposes, so
        /// edits made through that holder reach the rule.
        /// </summary>
        public void SetSkewValue (AngleEntry value)
        {
            CurrentRule.SetSkew (m_skew.Entry);
        }

        public void SetEndOffsetValue (SignedDistanceEntry value)
        {
            CurrentRule.SetEndOffset (m_endOffset.Entry);
        }

        /// <summary>
        /// The order matters: the method is stored first, the rule then gets a matching definition,
        /// and SetPassiveEntries switches on the stored method. For example, (int)CurveLength gives
        /// the rule a CurveLength definition built from the length and radius entries, and it makes
        /// those two holders active.
        /// </summary>
        public void SetBackTransitionDefinitionMethod (int value)
        {
            BackTransitionDefinitionMethod.Entry.Value = (TransitionDefinitionMethod)value;
            SetInternalBackTransitionDefinitionMethod (value);
            SetPassiveEntries ();
        }

        private void SetInternalBackTransitionDefinitionMethod (int value)
        {
            // The base class gets the first chance. Only when it returns false does this switch
            // build a curve definition, and any other value clears the rule's back transition with
            // an empty TransitionDefinition.
            if (!SetBaseBackTransitionDefinitionMethod (value))
            {
                switch (value)
                {
                    case (int)TransitionDefinitionMethod.CurveDeflection:
                        CurrentRule.SetBackTransitionDefinition (new TransitionDefinition (TransitionDefinitionMethod.CurveDeflection, m_backTransitionCurveDeflection.Entry, m_backTransitionRadius.Entry));
                        break;
                    case (int)TransitionDefinitionMethod.CurveDeltaR:
                        CurrentRule.SetBackTransitionDefinition (new TransitionDefinition (TransitionDefinitionMethod.CurveDeltaR, m_backTransitionCurveDeltaR.Entry, m_backTransitionRadius.Entry));
                        break;
                    case (int)TransitionDefinitionMethod.CurveLength:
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

        public void SetBackTransitionCurveLengthValue (DistanceEntry val)
        {
            // The definition is rebuilt from the holder's current entry and the shared radius, and
            // the passive entries are then refreshed so the other two curve values match the new
            // definition.
            var tdef = new TransitionDefinition (TransitionDefinitionMethod.CurveLength, m_backTransitionCurveLength.Entry, m_backTransitionRadius.Entry);
            CurrentRule.SetBackTransitionDefinition (tdef);
            SetPassiveEntries ();
        }

        public void SetBackTransitionCurveDeflectionValue (AngleEntry val)
        {
            // Same pattern as the curve length setter, but the definition is built from the
            // deflection entry.
            var tdef = new TransitionDefinition (TransitionDefinitionMethod.CurveDeflection, m_backTransitionCurveDeflection.Entry, m_backTransitionRadius.Entry);
            CurrentRule.SetBackTransitionDefinition (tdef);
            SetPassiveEntries ();
        }

        public void SetBackTransitionCurveDeltaRValue (DistanceEntry val)
        {
            // Same pattern again, but the definition is built from the delta-R entry.
            var tdef = new TransitionDefinition (TransitionDefinitionMethod.CurveDeltaR, m_backTransitionCurveDeltaR.Entry, m_backTransitionRadius.Entry);
            CurrentRule.SetBackTransitionDefinition (tdef);
            SetPassiveEntries ();
        }

        public void SetTruncateOptionValue (IObjectTracker objectSpace, ElementExtendOrTrimElementOption val)
        {
            // The base SetTruncateOption returns the option value that is stored here.
            m_truncateOption.Entry.Value = SetTruncateOption (objectSpace, val);
        }

        /// <summary>
        /// Turns the selector choices into a back transition definition. It creates the rule when
        /// none exists; otherwise it only replaces the existing rule's back transition and leaves
        /// its other values as they are.
        /// </summary>
        public override void UpdateRule ()
        {
            // The stored method always follows the selectors. For example, geometry Spiral with
            // sub-option RL stores SpiralRL before the definition is built.
            BackTransitionDefinitionMethod.Entry.Value = GetBackTransitionDefinitionMethod ();
            TransitionDefinition backTransitionDefinition;
            // Spiral methods take their value from the base spiral entry holders. Every other
            // method, None included, goes through GetCurveTransitionDefinition, which gives an
            // empty definition for None.
            if (IsSpiralBasedTransition (BackTransitionDefinitionMethod.Entry.Value))
            {
                backTransitionDefinition = GetSpiralTransitionDefinition (BackTransitionDefinitionMethod.Entry.Value, BackTransitionSpiralLength.Entry, BackTransitionSpiralParameter.Entry, BackTransitionSpiralDeflection.Entry, BackTransitionSpiralDeltaR.Entry, BackTransitionSpiralRL.Entry);
            }
            else
            {
                backTransitionDefinition = GetCurveTransitionDefinition (BackTransitionDefinitionMethod.Entry.Value, BackTransitionCurveLength.Entry, BackTransitionCurveDeflection.Entry, BackTransitionCurveDeltaR.Entry, BackTransitionRadius.Entry);
            }
            if (CurrentRule == null)
            {
                // A new rule takes the live entries of every holder together with the two
                // factories, so Install must have run before this line.
                CurrentRule = new LineToElementRule (CivilModel, StartPoint.Entry, Skew.Entry, EndOffset.Entry, BackElement, BackOffset.Entry, backTransitionDefinition, m_truncateOption.Entry, SolutionSelect.Entry, LinearEntity2dFactory, m_constrainedPointFactory);
            }
            else
            {
                var rule = CurrentRule;
                // A passive skew is set to 0.0 on the existing rule's side before the transition
                // is replaced.
                if (Skew.IsPassive)
                {
                    Skew.Entry.Value = 0.0;
                }
                rule.SetBackTransitionDefinition (backTransitionDefinition);
            }
        }

        /// <summary>
        /// Both constructors call this once the entries exist. It seeds the three option holders
        /// that describe the transition from the current definition method. An unset method maps to
        /// no transition, Length sub-options and a geometry type of None.
        /// </summary>
        private void SetEntries1 ()
        {
            var geometry = LineTransitionGeometry.None;
            if (BackTransitionDefinitionMethod.Entry.Value != TransitionDefinitionMethod.None)
            {
                if (IsSpiralBasedTransition (BackTransitionDefinitionMethod.Entry.Value))
                {
                    geometry = LineTransitionGeometry.Spiral;
                }
                else
                {
                    geometry = LineTransitionGeometry.CircularArc;
                }
            }
            m_backTransitionGeometryType = new OptionEntryHolder<OptionEntry<LineTransitionGeometry>> (new OptionEntry<LineTransitionGeometry> (geometry));
            // All three selectors are left editable, unlike the computed holders that
            // SetPassiveEntries makes passive.
            m_backTransitionGeometryType.IsPassive = false;
            m_backSpiralTransitionDefinition = new OptionEntryHolder<OptionEntry<SpiralTransitionDefinition>> (new OptionEntry<SpiralTransitionDefinition> (GetSpiralTransitionGeometry (BackTransitionDefinitionMethod.Entry.Value)));
            m_backSpiralTransitionDefinition.IsPassive = false;
            m_backCurveTransitionDefinition = new OptionEntryHolder<OptionEntry<CurveTransitionDefinition>> (new OptionEntry<CurveTransitionDefinition> (GetCurveTransitionGeometry (BackTransitionDefinitionMethod.Entry.Value)));
            m_backCurveTransitionDefinition.IsPassive = false;
        }

        private void SetEntries ()
        {
            // Only rule values that are not null are copied. Any holder skipped here keeps its
            // current value, which is null after NullEntries, and InitializeNullEntries fills it
            // later.
            if (CurrentRule.StartPoint != null)
            {
                m_startPoint = PointEntryHolder.CreateFromShallowCopy (CurrentRule.StartPoint, this);
            }
            if (CurrentRule.Skew != null)
            {
                m_skew = new EntryHolder<AngleEntry> ((AngleEntry)CurrentRule.Skew.ShallowCopy ());
            }
            if (CurrentRule.EndOffset != null)
            {
                m_endOffset = new EntryHolder<SignedDistanceEntry> ((SignedDistanceEntry)CurrentRule.EndOffset.ShallowCopy ());
            }
            // The definition is read before the method is known. When it is null, no per-method
            // holder is replaced.
            var backTransitionDefinition = CurrentRule.GetBackTransitionDefinition ();
            if (CurrentRule.BackTransitionDefinitionMethod != null)
            {
                // The rule's own option entry is given to the holder directly, without a
                // ShallowCopy.
                BackTransitionDefinitionMethod = new OptionEntryHolder<OptionEntry<TransitionDefinitionMethod>> (CurrentRule.BackTransitionDefinitionMethod);
            }
            else
            {
                BackTransitionDefinitionMethod = new OptionEntryHolder<OptionEntry<TransitionDefinitionMethod>> (new OptionEntry<TransitionDefinitionMethod> (TransitionDefinitionMethod.None));
            }

            if (backTransitionDefinition != null)
            {
                // Only the holder that matches the stored method is replaced. Each cast assumes
                // that the definition's Entry has the type for that method, and a mismatch throws
                // InvalidCastException. The curve cases also copy the definition's radius entry.
                switch (BackTransitionDefinitionMethod.Entry.Value)
                {
                    case TransitionDefinitionMethod.SpiralLength:
                        BackTransitionSpiralLength = new EntryHolder<DistanceEntry> ((DistanceEntry)((DistanceEntry)backTransitionDefinition.Entry).ShallowCopy ());
                        break;
                    case TransitionDefinitionMethod.SpiralParameter:
                        BackTransitionSpiralParameter = new EntryHolder<DoubleEntry> ((DoubleEntry)((DoubleEntry)backTransitionDefinition.Entry).ShallowCopy ());
                        break;
                    case TransitionDefinitionMethod.SpiralRL:
                        BackTransitionSpiralRL = new EntryHolder<DoubleEntry> ((DoubleEntry)((DoubleEntry)backTransitionDefinition.Entry).ShallowCopy ());
                        break;
                    case TransitionDefinitionMethod.SpiralDeflection:
                        BackTransitionSpiralDeflection = new EntryHolder<AngleEntry> ((AngleEntry)((AngleEntry)backTransitionDefinition.Entry).ShallowCopy ());
                        break;
                    case TransitionDefinitionMethod.SpiralDeltaR:
                        BackTransitionSpiralDeltaR = new EntryHolder<DistanceEntry> ((DistanceEntry)((DistanceEntry)backTransitionDefinition.Entry).ShallowCopy ());
                        break;
                    case TransitionDefinitionMethod.CurveLength:
                        m_backTransitionCurveLength = new EntryHolder<DistanceEntry> ((DistanceEntry)((DistanceEntry)backTransitionDefinition.Entry).ShallowCopy ());
                        m_backTransitionRadius = new EntryHolder<RadiusEntry> ((RadiusEntry)backTransitionDefinition.RadiusEntry.ShallowCopy ());
                        break;
                    case TransitionDefinitionMethod.CurveDeflection:
                        m_backTransitionCurveDeflection = new EntryHolder<AngleEntry> ((AngleEntry)((AngleEntry)backTransitionDefinition.Entry).ShallowCopy ());
                        m_backTransitionRadius = new EntryHolder<RadiusEntry> ((RadiusEntry)backTransitionDefinition.RadiusEntry.ShallowCopy ());
                        break;
                    case TransitionDefinitionMethod.CurveDeltaR:
                        m_backTransitionCurveDeltaR = new EntryHolder<DistanceEntry> ((DistanceEntry)((DistanceEntry)backTransitionDefinition.Entry).ShallowCopy ());
                        m_backTransitionRadius = new EntryHolder<RadiusEntry> ((RadiusEntry)backTransitionDefinition.RadiusEntry.ShallowCopy ());
                        break;
                    default:
                        break;
                }

            }

            // BackOffset and SolutionSelect are read here with no null check, so the rule must
            // provide them.
            m_backOffset = new EntryHolder<OffsetEntry> ((OffsetEntry)CurrentRule.BackOffset.ShallowCopy ());
            m_solution = new OptionEntryHolder<OptionEntry<LineToElementRule.SolutionSelection>> (CurrentRule.SolutionSelect);
            if (CurrentRule.TruncateOption != null)
            {
                // When the rule has no truncate option, InitializeNullEntries later supplies
                // ElementExtendOrTrimElementOption.None.
                m_truncateOption = new OptionEntryHolder<OptionEntry<ElementExtendOrTrimElementOption>> (CurrentRule.TruncateOption);
            }
        }

        /// <summary>
        /// Gives a default to every holder that is still null, so later code can use the holders
        /// without null checks. Back offset, skew and end offset take a new entry holding the
        /// rule's value when a rule exists, and zero otherwise.
        /// </summary>
        private void InitializeNullEntries ()
        {
            InitializeBaseEntries ();

            var twoDSpace = CurrentRule != null ? CurrentRule.TargetTwoDSpace : null;

            if (m_backOffset == null)
            {
                // When a rule exists, its BackOffset is read without a null check.
                m_backOffset = new EntryHolder<OffsetEntry> ((CurrentRule != null) ? new OffsetEntry (CurrentRule.BackOffset.Value) : new OffsetEntry (0.0));
            }
            PointEntryHolder.CreateIfUndefined (ref m_startPoint, this);
            PointEntryHolder.CreateIfUndefined (ref m_endOffsetPoint, this);
            if (m_skew == null)
            {
                m_skew = new EntryHolder<AngleEntry> ((CurrentRule != null && CurrentRule.Skew != null) ? new AngleEntry (CurrentRule.Skew.Value) : new AngleEntry (0.0));
            }
            if (m_endOffset == null)
            {
                m_endOffset = new EntryHolder<SignedDistanceEntry> ((CurrentRule != null && CurrentRule.EndOffset != null) ? new SignedDistanceEntry (CurrentRule.EndOffset.Value) : new SignedDistanceEntry (0.0));
            }
            if (m_solution == null)
            {
                m_solution = new OptionEntryHolder<OptionEntry<LineToElementRule.SolutionSelection>> (new OptionEntry<LineToElementRule.SolutionSelection> (LineToElementRule.SolutionSelection.Left));
            }
            if (m_backTransitionRadius == null)
            {
                m_backTransitionRadius = new EntryHolder<RadiusEntry> (new RadiusEntry (0.0));
            }
            if (m_backTransitionCurveLength == null)
            {
                m_backTransitionCurveLength = new EntryHolder<DistanceEntry> (new DistanceEntry (0.0));
            }
            if (m_backTransitionCurveDeflection == null)
            {
                m_backTransitionCurveDeflection = new EntryHolder<AngleEntry> (new AngleEntry (0.0));
            }
            if (m_backTransitionCurveDeltaR == null)
            {
                m_backTransitionCurveDeltaR = new EntryHolder<DistanceEntry> (new DistanceEntry (0.0));
            }
            // The four totals are reset to zero on every call, whatever they held, and
            // UpdatePassiveEntries fills them again.
            m_totalLength = new EntryHolder<DistanceEntry> (new DistanceEntry (0.0));
            m_totalTangent = new EntryHolder<DistanceEntry> (new DistanceEntry (0.0));
            m_totalDeflection = new EntryHolder<AngleEntry> (new AngleEntry (0.0));
            m_startDirection = new EntryHolder<DirectionEntry> (new DirectionEntry (0.0));
            if (m_truncateOption == null)
            {
                m_truncateOption = new OptionEntryHolder<OptionEntry<ElementExtendOrTrimElementOption>> (new OptionEntry<ElementExtendOrTrimElementOption> (ElementExtendOrTrimElementOption.None));
            }
        }

        /// <summary>
        /// Clears the holders that SetEntries and InitializeNullEntries rebuild. The totals, the
        /// three selectors and the spiral holders are not cleared here.
        /// </summary>
        private void NullEntries ()
        {
            m_backOffset = null;
            m_startPoint = null;
            m_endOffsetPoint = null;
            m_skew = null;
            m_endOffset = null;
            m_solution = null;
            m_backTransitionRadius = null;
            m_backTransitionCurveLength = null;
            m_backTransitionCurveDeflection = null;
            m_backTransitionCurveDeltaR = null;
            m_truncateOption = null;
        }

        /// <summary>
        /// Works out which holders are computed. Back offset and solution are always editable.
        /// Start point, skew and end offset are passive when the rule lacks them. All four curve
        /// holders start passive, and only the current method's value and the radius are made
        /// active.
        /// </summary>
        protected override void SetPassiveEntries ()
        {
            InitializeEntryState ();

            m_backOffset.IsPassive = false;
            m_solution.IsPassive = false;

            // CurrentRule is read without a check, so this method needs a rule.
            m_startPoint.IsPassive = CurrentRule.StartPoint == null;
            m_skew.IsPassive = CurrentRule.Skew == null;
            m_endOffset.IsPassive = CurrentRule.EndOffset == null;

            m_backTransitionRadius.IsPassive = true;
            m_backTransitionCurveLength.IsPassive = true;
            m_backTransitionCurveDeflection.IsPassive = true;
            m_backTransitionCurveDeltaR.IsPassive = true;

            // For example, with CurveDeltaR the delta-R and radius holders become active, while
            // length and deflection stay passive and are recomputed below. Spiral methods and None
            // leave all four curve holders passive.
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
            // This runs last because it reads the IsPassive flags set above.
            UpdatePassiveEntries ();
        }

        /// <summary>
        /// Maps the geometry type and its sub-option to a single method. Spiral with Deflection
        /// gives SpiralDeflection, CircularArc with DeltaR gives CurveDeltaR, and None or an
        /// unlisted sub-option gives None.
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
                    default:
                        break;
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
        /// Any method other than CurveDeflection or CurveDeltaR, spiral methods and None included,
        /// maps to Length.
        /// </summary>
        private CurveTransitionDefinition GetCurveTransitionGeometry(TransitionDefinitionMethod method)
        {
            CurveTransitionDefinition def = CurveTransitionDefinition.Length;
            switch(method)
            {
                case TransitionDefinitionMethod.CurveDeflection:
                    def = CurveTransitionDefinition.Deflection;
                    break;
                case TransitionDefinitionMethod.CurveDeltaR:
                    def = CurveTransitionDefinition.DeltaR;
                    break;
            }
            return def;
        }

        /// <summary>
        /// Any method that is not one of the four listed spiral methods maps to Length, so
        /// SpiralLength, curve methods and None all give Length.
        /// </summary>
        private SpiralTransitionDefinition GetSpiralTransitionGeometry (TransitionDefinitionMethod method)
        {
            SpiralTransitionDefinition def = SpiralTransitionDefinition.Length;
            switch (method)
            {
                case TransitionDefinitionMethod.SpiralParameter:
                    def = SpiralTransitionDefinition.Parameter;
                    break;
                case TransitionDefinitionMethod.SpiralDeltaR:
                    def = SpiralTransitionDefinition.DeltaR;
                    break;
                case TransitionDefinitionMethod.SpiralDeflection:
                    def = SpiralTransitionDefinition.Deflection;
                    break;
                case TransitionDefinitionMethod.SpiralRL:
                    def = SpiralTransitionDefinition.RL;
                    break;
            }
            return def;
        }

        /// <summary>
        /// True only for the five spiral methods; None and the curve methods give false.
        /// </summary>
        internal bool IsSpiralBasedTransition (TransitionDefinitionMethod method)
        {
            return method == TransitionDefinitionMethod.SpiralDeflection
                || method == TransitionDefinitionMethod.SpiralDeltaR
                || method == TransitionDefinitionMethod.SpiralLength
                || method == TransitionDefinitionMethod.SpiralParameter
                || method == TransitionDefinitionMethod.SpiralRL;
        }

        internal LinearEntity2d TargetLinearEntity2d
        {
            // This is null when there is no rule.
            get { return (CurrentRule == null) ? null : CurrentRule.TargetLinearEntity; }
        }

        private LinearElement TargetLinearElement
        {
            get
            {
                // Returns the base geometry only when the target entity exists and is in the Valid
                // state. Otherwise UpdatePassiveEntries skips the radius lookup from the target
                // and the geometry-based totals.
                if (CurrentRule == null || CurrentRule.TargetLinearEntity == null || CurrentRule.TargetLinearEntity.State != State.Valid)
                {
                    return null;
                }
                return CurrentRule.TargetLinearEntity.BaseGeometry;
            }
        }

        /// <summary>
        /// Each method pairs two of the three entries, and any other method gives a parameterless
        /// TaperDefinition.
        /// </summary>
        internal TaperDefinition GetTaperDefinition (TaperDefinitionMethod method, DistanceEntry lengthEntry, RatioEntry ratioEntry, SignedDistanceEntry offsetEntry)
        {
            switch (method)
            {
                case TaperDefinitionMethod.LengthOffset:
                    return new TaperDefinition (lengthEntry, offsetEntry);
                case TaperDefinitionMethod.LengthRatio:
                    return new TaperDefinition (lengthEntry, ratioEntry);
                case TaperDefinitionMethod.OffsetRatio:
                    return new TaperDefinition (offsetEntry, ratioEntry);
                default:
                    break;
            }
            return new TaperDefinition ();
        }

        /// <summary>
        /// Picks the one entry that matches the spiral method and adds the base class's back spiral
        /// type. A non-spiral method, or a null entry for the chosen method, gives an empty
        /// TransitionDefinition.
        /// </summary>
        internal TransitionDefinition GetSpiralTransitionDefinition (TransitionDefinitionMethod method, DistanceEntry lengthEntry, DoubleEntry aEntry, AngleEntry deflectionEntry, DistanceEntry deltaREntry, DoubleEntry RLEntry)
        {
            Bentley.RalmeNo.Model.Entry value;    // AngleEntry, DoubleEntry
            switch (method)
            {
                case TransitionDefinitionMethod.SpiralParameter:
                    value = aEntry;
                    break;
                case TransitionDefinitionMethod.SpiralLength:
                    value = lengthEntry;
                    break;
                case TransitionDefinitionMethod.SpiralDeflection:
                    value = deflectionEntry;
                    break;
                case TransitionDefinitionMethod.SpiralDeltaR:
                    value = deltaREntry;
                    break;
                case TransitionDefinitionMethod.SpiralRL:
                    value = RLEntry;
                    break;
                default:
                    value = null;
                    break;
            }
            if (null == value)
            {
                return new TransitionDefinition ();
            }
            return new TransitionDefinition (method, value, GetBackSpiralType ());
        }

        /// <summary>
        /// Picks the one entry that matches the curve method and pairs it with the radius entry.
        /// Any other method, or a null entry, gives an empty TransitionDefinition.
        /// </summary>
        internal TransitionDefinition GetCurveTransitionDefinition (TransitionDefinitionMethod method, DistanceEntry lengthEntry, AngleEntry deflectionEntry, DistanceEntry deltaREntry, RadiusEntry radiusEntry)
        {
            Bentley.RalmeNo.Model.Entry value;    // AngleEntry, DoubleEntry
            switch (method)
            {
                case TransitionDefinitionMethod.CurveLength:
                    value = lengthEntry;
                    break;
                case TransitionDefinitionMethod.CurveDeflection:
                    value = deflectionEntry;
                    break;
                case TransitionDefinitionMethod.CurveDeltaR:
                    value = deltaREntry;
                    break;
                default:
                    value = null;
                    break;
            }
            if (null == value)
            {
                return new TransitionDefinition ();
            }
            return new TransitionDefinition (method, value, radiusEntry);
        }

        /// <summary>
        /// Rebuilds every holder from the current rule. Clearing first means each holder either
        /// takes the rule's value or falls back to a default; defaults are filled in the finally
        /// block even if SetEntries throws, and the passive flags are recomputed last.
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

        /// <summary>
        /// Recomputes the passive curve values and the geometry totals from the rule. The holders
        /// are replaced with new objects rather than changed in place, so callers must read the
        /// properties again after this runs.
        /// </summary>
        private void UpdatePassiveEntries ()
        {
            var targetElement = TargetLinearElement;

            // CurrentRule is read without a check, which is why both constructors call this only
            // after a rule is set.
            TransitionDefinition backTransitionDefinition = CurrentRule.GetBackTransitionDefinition ();
            if (backTransitionDefinition != null)
            {
                double radius = 0;
                // The radius used at the junction comes from the back element. If that element is
                // an arc, its own radius is used; otherwise the radius is 1/curvature at the point
                // where the target's start projects onto it. For example, a curvature of 0.002
                // gives 500, and zero curvature gives 0. With no valid target, 1000.0 is used.
                if (BackElement.BaseGeometry is CircularArc)
                {
                    radius = (BackElement.BaseGeometry as CircularArc).Radius;
                }
                else if (targetElement != null)
                {
                    var curvature = BackElement.BaseGeometry.ProjectPointOnPerpendicular (targetElement.StartPoint.Coordinates).Curvature;
                    if (curvature != 0.0)
                    {
                        radius = 1.0 / (double)curvature;
                    }
                    else
                    {
                        radius = 0;
                    }
                }
                else
                {
                    radius = 1000.0;
                }

                // The base overload is given the same radius.
                UpdatePassiveEntries (0.0, radius);
                // Only passive holders are overwritten, so a value the user entered for the active
                // method is kept.
                if (m_backTransitionCurveLength != null && m_backTransitionCurveLength.IsPassive)
                {
                    m_backTransitionCurveLength = new EntryHolder<DistanceEntry> (new DistanceEntry (backTransitionDefinition.GetCurveLength (radius)));
                }

                if (m_backTransitionCurveDeflection != null && m_backTransitionCurveDeflection.IsPassive)
                {
                    m_backTransitionCurveDeflection = new EntryHolder<AngleEntry> (new AngleEntry (backTransitionDefinition.GetCurveDeflection (radius)));
                }

                if (m_backTransitionCurveDeltaR != null && m_backTransitionCurveDeltaR.IsPassive)
                {
                    m_backTransitionCurveDeltaR = new EntryHolder<DistanceEntry> (new DistanceEntry (backTransitionDefinition.GetCurveDeltaR (radius)));
                }
            }

            // Geometry based entries
            if (targetElement != null)
            {
                // The two lines run along the target's start and end tangents. Each reaches 100
                // times the target's length, which for a target 20 long is 2000, so that the two
                // usually cross. The deflection is the angle between their directions.
                var backLine = Line.Create2 (targetElement.StartPoint.Coordinates, targetElement.StartPoint.TangentDirection, targetElement.Length * 100.0);
                var line = Line.Create2 (targetElement.EndPoint.Coordinates, targetElement.EndPoint.TangentDirection, targetElement.Length);
                line = (Line)line.ExtendOrTrimBegin (targetElement.Length * 100.0);
                m_totalDeflection = new EntryHolder<AngleEntry> (new AngleEntry (BCMath.AngleBetweenDirections (backLine.Direction, line.Direction)));
                m_totalLength = new EntryHolder<DistanceEntry> (new DistanceEntry (targetElement.Length));
                m_startDirection = new EntryHolder<DirectionEntry> (new DirectionEntry (targetElement.StartPoint.TangentDirection));
                var result = backLine.Intersect (line);
                // When the lines do not intersect, the total tangent keeps its previous value,
                // which is zero right after InitializeNullEntries.
                if (result.Count > 0)
                {
                    // The total tangent is the distance from the target's start to the
                    // intersection point.
                    var prevElement = new Line(targetElement.StartPoint.Coordinates, result.Item(0).PointOn1.Coordinates);
                    m_totalTangent = new EntryHolder<DistanceEntry>(new DistanceEntry (prevElement.Length));
                }
            }
        }

        /// <summary>
        /// Gives the rule's back transition geometry, or null when there is no rule.
        /// </summary>
        protected override LinearElement GetBackTransitionGeometry()
        {
            if (CurrentRule != null)
            {
                return CurrentRule.GetBackTransitionGeometry();
            }
            return null;
        }

    }

}
