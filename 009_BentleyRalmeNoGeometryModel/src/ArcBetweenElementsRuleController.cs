/*
 * Gathers the user-editable entries for a rule that fits an arc between a back element and an
 * ahead element, and turns them into an ArcBetweenElementsRule. When an existing rule is edited,
 * SetEntries reads its values into holders, InitializeNullEntries fills any holder still null with
 * defaults, and SetPassiveEntries makes the option entries editable and refreshes the read-only
 * arc length and start/end points from the computed geometry. A new rule needs Install first,
 * because Install supplies the linear and constrained-point factories and the plan space that
 * UpdateRule uses. UpdateRule either constructs the rule, by radius or by thru point, or copies
 * the current entries onto the existing rule.
 */
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Model.Clone;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.GeometryNET;


namespace Bentley.RalmeNo.GeometryModel
{
    /// <summary>
    /// Rule controller for ArcBetweenElementRule.
    /// </summary>
    public class ArcBetweenElementsRuleController : ComplexTransitionRuleController<ArcBetweenElementsRule>
    {
        #region Constructors

        /// <summary>
        /// Creates a default ArcBetweenElementRuleController.
        /// </summary>
        public ArcBetweenElementsRuleController()   //  new object
        {
            // A new controller has no rule, so it starts with defaults: compound curve, LeftLeft
            // solution, zero arc length and undefined start and end points.
            InitializeNullEntries();
        }

        /// <summary>
        /// Creates an ArcBetweenElementsRuleController that edits an existing ArcbetweenElementsRule.
        /// </summary>
        /// <param name="objectSpace">Cif space containing all model objects.</param>
        /// <param name="arcBetweenElementsRule">The ArcBetweenElementRule to be edited.</param>
        /// <param name="defaultSpiralType">The default spiral type this ArcBetweenElementRule will use.</param>
        public ArcBetweenElementsRuleController (IObjectTracker objectSpace, 
            ArcBetweenElementsRule arcBetweenElementsRule,
            SpiralType defaultSpiralType)
            : base(objectSpace, arcBetweenElementsRule, defaultSpiralType)  //  existing object
        {
            // The finally block means the holders are never left null, even if SetEntries throws.
            // The exception still propagates, and SetPassiveEntries is then skipped.
            try
            {
                // For an edited rule the geometric space comes from the rule. For a new rule,
                // Install sets it.
                m_geometricSpace = arcBetweenElementsRule.TargetTwoDSpace;
                SetEntries();
            }
            finally
            {
                InitializeNullEntries();
            }
            SetPassiveEntries();
        }
        #endregion Constructors

        #region Site Data
        public void Install(IObjectTracker objectSpace, CivilModel civilModel, 
            TwoDSpace planSpace, ILinearEntity2dFactory factory)
        {
            InstallInternal(objectSpace, civilModel);
            //  enable failure of construction if factory is null
            m_factory = factory;
            // This plan space becomes GeometricSpace and supplies the constrained-point factory
            // that UpdateRule passes to a newly built rule.
            m_geometricSpace = planSpace;
            m_constrainedPointFactory = planSpace.GetConstrainedPointEntity2dFactory();
        }
        /// <summary>
        /// The curve type at the about point.
        /// </summary>
        public OptionEntryHolder<OptionEntry<CurveType>> CurveTypeAtEnd
        {
            get
            {
                return m_curveTypeAtEnd;
            }
        }
        /// <summary>
        /// The length of the arc that terminates at the about point.
        /// </summary>
        public EntryHolder<DistanceEntry> ArcLength
        {
            get
            {
                return m_arcLength;
            }
        }
        /// <summary>
        /// The start point of the target transition.
        /// </summary>
        public PointEntryHolder Start
        {
            get
            {
                // CreateIfUndefined leaves an existing holder alone, so repeated reads return the
                // same holder. It only builds one if the field was cleared.
                PointEntryHolder.CreateIfUndefined(ref m_start, this);
                return m_start;
            }
        }
        /// <summary>
        /// The end point of the target transition.
        /// </summary>
        public PointEntryHolder End
        {
            get
            {
                return m_end;
            }
        }
        /// <summary>
        /// The solution identifier for the transition.
        /// </summary>
        public OptionEntryHolder<OptionEntry<ArcArcTransitionSolution>> TransitionSolution
        {
            get
            {
                return m_transitionSolution;
            }
        }
        /// <summary>
        /// If true, a fillet loop is inserted. If false, no loop.
        /// </summary>
        public BoolEntry Loop
        {
            get
            {
               return m_loop;
            }
        }
        
        /// <summary>
        /// A value of 1 selects ReverseCurve and 2 selects CompoundCurve. Any other value keeps the
        /// current choice, yet the entry is still pushed to CurrentRule, so a rule must already
        /// exist.
        /// </summary>
        public void SetCurveTypeAtEnd(int val)
        {
           switch (val)
           {
               case 1:
                   m_curveTypeAtEnd.Entry.Value = CurveType.ReverseCurve;
                   break;
               case 2:
                   m_curveTypeAtEnd.Entry.Value = CurveType.CompoundCurve;
                   break;
               default:
                   break;
           }
            CurrentRule.SetCurveType(m_curveTypeAtEnd.Entry);
        }
        #endregion Site Data

        #region Internal Methods

        private void SetEntries()
        {
            // The curve-type holder wraps the rule's own entry. The solution holder wraps a new
            // entry copied from the rule's value, so edits to it reach the rule only when
            // UpdateRule copies them into SolutionSelection.
            m_curveTypeAtEnd = new OptionEntryHolder<OptionEntry<CurveType>>(CurrentRule.CurveTypeAtEnd);
            m_transitionSolution = new OptionEntryHolder<OptionEntry<ArcArcTransitionSolution>>(new OptionEntry<ArcArcTransitionSolution>(CurrentRule.SolutionSelection.Value));
            
            // Loop is true only when the rule's fillet method is Loop; every other method reads as
            // false.
            m_loop.Value = (CurrentRule.FilletType.Value == Bentley.RalmeNo.GeometryModel.FilletMethod.Loop);
        }

        private void InitializeNullEntries()
        {
            if (CurrentRule != null)
            {
                TwoDSpace twoDSpace = CurrentRule.TargetTwoDSpace;
            }
            // Only null holders are replaced, so values just read by SetEntries survive. For
            // example, a rule holding ReverseCurve keeps ReverseCurve, while a new controller gets
            // CompoundCurve.
            if (m_curveTypeAtEnd == null)
                m_curveTypeAtEnd = new OptionEntryHolder<OptionEntry<CurveType>>(new OptionEntry<CurveType>(CurveType.CompoundCurve));
            if (m_transitionSolution == null)
                m_transitionSolution = new OptionEntryHolder<OptionEntry<ArcArcTransitionSolution>>(new OptionEntry<ArcArcTransitionSolution>(ArcArcTransitionSolution.LeftLeft));
            // Arc length is reset to zero on every call. UpdatePassiveEntries later overwrites it
            // when the rule has arc geometry.
            m_arcLength = new EntryHolder<DistanceEntry>(new DistanceEntry(0.0));

            PointEntryHolder.CreateIfUndefined(ref m_start, this);
            PointEntryHolder.CreateIfUndefined(ref m_end, this);
        }

        /// <summary>
        /// Clearing both option holders forces SetEntries to rebuild them from the rule instead of
        /// keeping stale values.
        /// </summary>
        private void NullEntries()
        {
            m_curveTypeAtEnd = null;
            m_transitionSolution = null;
        }

        private void SetPassiveEntries()
        {
           
            // Both option entries stay editable, whether the controller began with an existing
            // rule or refreshed one through UpdateEntries.
            m_curveTypeAtEnd.IsPassive = false; //  works for both cases
            m_transitionSolution.IsPassive = false;   //  works for both cases

            UpdatePassiveEntries();
        }


        private LinearElement TargetTransition
        {
            get
            {
                // Returns null unless the rule and its target entity exist and the entity's state
                // is Valid. Otherwise it returns that entity's base geometry.
                if (CurrentRule == null || CurrentRule.TargetLinearEntity == null || CurrentRule.TargetLinearEntity.State != State.Valid)
                    return null;
                return CurrentRule.TargetLinearEntity.BaseGeometry;
            }
        }
        #endregion Internal Methods
        #region GeometricRuleController

        public override void UpdateRule()
        {
            // Both transition definitions are built before branching because the create path and
            // the update path both consume them.
            TransitionDefinition backTransition = GetBackTransitionDefinition(false);
            TransitionDefinition aheadTransition = GetAheadTransitionDefinition(false);
            if (CurrentRule == null)
            {
                // An active Radius entry builds the rule from the fillet radius. A passive one
                // builds it through ThruPoint instead. Both paths then take the fillet method from
                // m_loop.
                if (!Radius.IsPassive) //  back element by fillet radius
                    CurrentRule = new ArcBetweenElementsRule(CivilModel, Radius.Entry,  BackElement,
                       BackOffset.Entry, backTransition, AheadElement,
                       AheadOffset.Entry, aheadTransition, TransitionSolution.Entry,
                       CurveTypeAtEnd.Entry, TransitionSector.Entry,
                       BackSnap.EntryIfValid, AheadSnap.EntryIfValid, TruncateOption.Entry, m_factory,  m_constrainedPointFactory);
                else
                    CurrentRule = new ArcBetweenElementsRule(CivilModel, ThruPoint.Entry, BackElement, BackOffset.Entry, backTransition, AheadElement,
                       AheadOffset.Entry, aheadTransition, TransitionSolution.Entry, CurveTypeAtEnd.Entry, TransitionSector.Entry,
                       BackSnap.EntryIfValid, AheadSnap.EntryIfValid, TruncateOption.Entry, m_factory, m_constrainedPointFactory);
                CurrentRule.FilletType.Value = m_loop.Value ? Bentley.RalmeNo.GeometryModel.FilletMethod.Loop : Bentley.RalmeNo.GeometryModel.FilletMethod.Standard;
            }
            else
            {
                // Snap points and transition definitions are replaced on the existing rule rather
                // than building a new one.
                ArcBetweenElementsRule curRule = CurrentRule;
                curRule.SetAheadComponentSnapPoint(AheadSnap.EntryIfValid);
                curRule.SetBackComponentSnapPoint(BackSnap.EntryIfValid);
                curRule.SetBackTransitionDefinition(backTransition);
                curRule.SetAheadTransitionDefinition(aheadTransition);   
                //  overridden - only one radius
                if (curRule.Radius != null)     
                // might have switched from default to specified back element
                    curRule.Radius.DistanceParameter.Distance = this.Radius.Entry.DistanceParameter.Distance;  
                // Curve type, solution and loop are copied as values into the rule's own entries,
                // so the rule sees the user's latest choices.
                curRule.CurveTypeAtEnd.Value = CurveTypeAtEnd.Entry.Value;
                curRule.SolutionSelection.Value = TransitionSolution.Entry.Value;
                curRule.FilletType.Value = m_loop.Value ? Bentley.RalmeNo.GeometryModel.FilletMethod.Loop : Bentley.RalmeNo.GeometryModel.FilletMethod.Standard;
                
                // Runs only on the update path, after the rule's entries have been changed.
                UpdateSwitchableEntries();
            }
            

        }
       
        protected override void UpdateEntries()
        {
            try
            {
                // The order matters: the holders are cleared, rebuilt from the rule, then any gap
                // is defaulted, exactly as in the editing constructor.
                NullEntries();
                SetEntries();
            }
            finally
            {
                InitializeNullEntries();
            }
            SetPassiveEntries();
            
        }

        private void UpdatePassiveEntries()
        {
            // If the rule has no arc, ArcLength keeps the zero set by InitializeNullEntries. An
            // arc 125.5 long makes ArcLength report 125.5.
            CircularArc arc = CurrentRule.GetCurveGeometry();
            TwoDSpace twoDSpace = CurrentRule == null ? null : CurrentRule.TargetTwoDSpace;
            if (arc != null)
            {   
                m_arcLength = new EntryHolder<DistanceEntry>(new DistanceEntry(arc.Length));
            }

            LinearElement transition = TargetTransition;
            // Start and End are refreshed only when the target transition is valid and a target
            // space exists. Otherwise they keep their current holders.
            if (transition != null && twoDSpace != null)
            {
                // CreateIfUndefined leaves existing holders as they are, so the holders are cleared
                // first and then rebuilt from the transition's coordinates.
                m_start = null;
                m_end = null;
                PointEntryHolder.CreateIfUndefined(ref m_start, transition.StartPoint.Coordinates, this);
                PointEntryHolder.CreateIfUndefined(ref m_end, transition.EndPoint.Coordinates, this);
            }
        }

        /// <summary>
        /// Set from the edited rule's target space in the constructor, or from the plan space
        /// passed to Install.
        /// </summary>
        public override GeometricSpace GeometricSpace
        {
            get
            {
                return m_geometricSpace;
            }
        }

        #endregion GeometricRuleController

        #region Private Data

        /// <summary>
        /// Option holder that may wrap the rule's own curve-type entry; NullEntries and SetEntries
        /// replace it whenever entries are refreshed.
        /// </summary>
        private OptionEntryHolder<OptionEntry<CurveType>> m_curveTypeAtEnd;
        private EntryHolder<DistanceEntry> m_arcLength;
        private PointEntryHolder m_start;
        private PointEntryHolder m_end;
        private OptionEntryHolder<OptionEntry<ArcArcTransitionSolution>> m_transitionSolution;
        private TwoDSpace m_geometricSpace;
        /// <summary>
        /// The BoolEntry object is created once and only its Value changes. It defaults to false,
        /// which gives a Standard fillet until set.
        /// </summary>
        private BoolEntry m_loop = new BoolEntry(false);

        #endregion Private Data
    }
}
