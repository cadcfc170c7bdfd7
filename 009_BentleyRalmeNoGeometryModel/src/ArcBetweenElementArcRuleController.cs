using System;

using Bentley.RalmeNo.Geometry.Services;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.GeometryNET;

namespace Bentley.RalmeNo.GeometryModel
{
    /// <summary>
    /// Provides the rule controller for a ArcBetweenElementArcRule.
    /// ArcBetweenElementArcRuleController
    /// </summary>
    public class ArcBetweenElementArcRuleController : ComplexTransitionRuleController<ArcBetweenElementArcRule>
    {
        #region private fields

        /// <summary>
        /// Both holders are created lazily through PointEntryHolder.CreateIfUndefined, so they stay
        /// unset until a constructor, UpdateEntries or the Start getter fills them.
        /// </summary>
        private PointEntryHolder m_start;
        private PointEntryHolder m_end;

        #endregion

        #region constructors

        /// <summary>
        /// Constructor for CifEditor. 
        /// This creates an ArcBetweenElementArcRuleController where no UI elements nor validators have been set (ie. SetEntries() has not been called).
        /// </summary>
        public ArcBetweenElementArcRuleController()
        {
            // With no rule or object tracker, this only makes sure the start and end holders exist
            // so the editor can bind to them.
            InitializeNullEntries();
        }

        /// <summary>
        /// Constructor for CifEditor. 
        /// This creates an ArcBetweenElementArcRuleController where in all UI elements are set properly.
        /// </summary>
        /// <param name="objectSpace"></param>
        /// <param name="arcBetweenElementsRule"></param>
        /// <param name="defaultSpiralType"></param>
        public ArcBetweenElementArcRuleController(IObjectTracker objectSpace, ArcBetweenElementArcRule arcBetweenElementsRule, SpiralType defaultSpiralType)
            : base(objectSpace, arcBetweenElementsRule, defaultSpiralType)
        {
            // InitializeNullEntries runs in the finally block, so the start and end holders exist
            // even if SetEntries throws; the exception still propagates after that.
            try
            {
                SetEntries();
            }
            finally
            {
                InitializeNullEntries();
            }
            // Passive entries are refreshed last, after the holders exist, so they can be filled
            // from the current rule's geometry.
            SetPassiveEntries();
        }

        #endregion

        #region public properties for CifEditor

        /// <summary>
        /// Property used by CifEditor. Can be null!
        /// </summary>
        public PointEntryHolder Start
        {
            get
            {
                // Creates the holder on first read if it is still unset; End has no such guard and
                // returns whatever the field holds.
                PointEntryHolder.CreateIfUndefined(ref m_start, this);
                return m_start;
            }
        }

        /// <summary>
        /// Property used by CifEditor. Can be null!
        /// </summary>
        public PointEntryHolder End { get { return m_end; } }
        #endregion

        #region private member methods

        /// <summary>
        /// Instantiates all entries and sets them into the rule
        /// </summary>
        void SetEntries()
        {
            //Entries are set by the constructor for this class and by the constructor of its direct parent.
        }

        /// <summary>
        /// Calls InitializeNullEntries() for this rule plus Base.InitializeNullEntries()
        /// </summary>
        private void InitializeNullEntries()
        {
            // Each holder is created only while its field is unset, so repeated calls keep the
            // existing holders and their values.
            PointEntryHolder.CreateIfUndefined(ref m_start, this);
            PointEntryHolder.CreateIfUndefined(ref m_end, this);
        }

        /// <summary>
        /// Calls NullEntries()
        /// </summary>
        void NullEntries()
        {
            //entries will be deleted by C# GC (Garbage Collector) when SetEntries() is called or when the controller is garbage collected.
        }

        /// <summary>
        /// Sets the passive entries of this rule and its parent.
        /// </summary>
        private void SetPassiveEntries()
        {
            // Passive entries are derived from the rule's computed geometry rather than typed by
            // the user.
            UpdatePassiveEntries();
        }

        LinearElement TargetTransition
        {
            get
            {
                // Returns null unless a rule exists and its target linear entity is in the Valid
                // state, so callers never read geometry from an invalid element.
                if (CurrentRule == null || CurrentRule.TargetLinearEntity == null || CurrentRule.TargetLinearEntity.State != State.Valid) return null;
                return CurrentRule.TargetLinearEntity.BaseGeometry;
            }
        }

        #endregion

        #region public member methods

        /// <summary>
        /// Calling this method enforces a change in the UI inputs to be copied into the rule.
        /// Given that this is a relationshipRule, the Rule would control some of the elements in the UI.
        /// This would be the case where one of the UI elements has changed and the rule needs to be modified.
        /// After the rule is modified, the call to this method will also enforce a change on the UI to reflect
        /// that the input coming from the rule are different than what it's set the UI accordance.
        /// </summary>
        public override void UpdateRule()
        {
            // The transition and taper definitions are built from the current UI entries before
            // the rule is created or updated, so both paths use the same inputs.
            TransitionDefinition backTransitionDefinition = GetBackTransitionDefinition(false);
            TransitionDefinition aheadTransitionDefinition = GetAheadTransitionDefinition(false);
            TaperDefinition backTaperDefinition = GetTaperDefinition(BackTaperDefinitionMethod.Entry.Value, BackTaperLength.Entry, BackTaperRatio.Entry, BackTaperOffset.Entry);
            if (CurrentRule == null)
            {
                // A radius that is not passive means the user typed it, so the arc is defined by
                // radius; otherwise it is defined by the through point.
                if (!Radius.IsPassive)
                    CurrentRule = new ArcBetweenElementArcRule(CivilModel,
                        Radius.Entry,
                        BackElement, BackOffset.Entry, backTaperDefinition, backTransitionDefinition,
                        AheadElement, AheadOffset.Entry, aheadTransitionDefinition,
                        TransitionSector.Entry,
                        BackSnap.EntryIfValid,
                        AheadSnap.EntryIfValid,
                        TruncateOption.Entry, m_factory, m_constrainedPointFactory);
                else
                    CurrentRule = new ArcBetweenElementArcRule(CivilModel,
                        ThruPoint.Entry,
                        BackElement, BackOffset.Entry, backTaperDefinition, backTransitionDefinition,
                        AheadElement, AheadOffset.Entry, aheadTransitionDefinition,
                        TransitionSector.Entry,
                        BackSnap.EntryIfValid,
                        AheadSnap.EntryIfValid,
                        TruncateOption.Entry, m_factory, m_constrainedPointFactory);
                // A newly built rule already holds every input, so the update steps below apply
                // only to an existing rule.
                return;
            }

            ArcBetweenElementArcRule updatingRule = CurrentRule;

            // Snap points are set before the taper and transition definitions, and an invalid snap
            // entry is passed as EntryIfValid.
            updatingRule.SetAheadComponentSnapPoint(AheadSnap.EntryIfValid);
            updatingRule.SetBackComponentSnapPoint(BackSnap.EntryIfValid);

            updatingRule.SetBackTaperDefinition(backTaperDefinition);
            updatingRule.SetBackTransitionDefinition(backTransitionDefinition);
            updatingRule.SetAheadTransitionDefinition(aheadTransitionDefinition);

            // Only the distance value is copied into the rule's existing radius parameter, so the
            // parameter object itself stays the same; the radius is left alone when the rule has
            // none.
            if (updatingRule.Radius != null)
                updatingRule.Radius.DistanceParameter.Distance = Radius.Entry.DistanceParameter.Distance;

            UpdateSwitchableEntries();
        }

        /// <summary>
        /// UpdateEntries will call the following methods: HookupEntryEvents, NullEntries and SetEntries.
        /// These method calls have two purposes: 1)reflect rules changes in the UI and 2)make sure that the UI elements
        /// are correctly disabled or enabled according to the selected rule combination.
        /// 
        /// This auxiliary method is used basically by SetEventsHandler to hook it up on certain UI elements.
        /// 
        /// The UI state machine is build such that HookupEntryEvents, NullEntries and SetEntries
        /// are always called in that order.
        /// HookupEntryEvents is called once per each entry on the UI,
        /// NullEntries and SetEntries should be called in pairs (as necessary).
        /// </summary>
        protected override void UpdateEntries()
        {
            try
            {
                // NullEntries and SetEntries are called as a pair, as the UI state machine
                // requires.
                NullEntries();
                SetEntries();
            }
            finally
            {
                // The finally block restores the start and end holders even if the reset throws.
                InitializeNullEntries();
            }

            SetPassiveEntries();
        }

        private void UpdatePassiveEntries()
        {
            // The result is discarded; this call is made only for its side effect on the rule's
            // geometry before TargetTwoDSpace and the target element are read.
            CurrentRule?.GetCurveGeometry();
            TwoDSpace geometricSpace = CurrentRule == null ? null : CurrentRule.TargetTwoDSpace;

            LinearElement transition = TargetTransition;
            // The holders are seeded from the transition's end coordinates only when both the
            // target element and its 2D space are available.
            if (transition != null && geometricSpace != null)
            {
                // CreateIfUndefined leaves an existing holder untouched, so the holders are cleared
                // first and then rebuilt from these coordinates.
                m_start = null;
                m_end = null;
                PointEntryHolder.CreateIfUndefined(ref m_start, transition.StartPoint.Coordinates, this);
                PointEntryHolder.CreateIfUndefined(ref m_end, transition.EndPoint.Coordinates, this);
            }
        }

        #endregion

    }
}
