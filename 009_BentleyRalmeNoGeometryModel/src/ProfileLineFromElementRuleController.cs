/*
 * Holds editable copies of a ProfileLineFromElementRule's values during an edit and pushes them
 * back into the rule. SetEntries fills the holders from the rule, InitializeNullEntries fills any
 * missing ones with defaults, and SetPassiveEntries marks which holders are inactive and refreshes
 * the derived slope. UpdateRule creates the rule on first use from the current holders, or applies
 * the snap point, solution selection, length and delta slope to the existing rule.
 * SetLongSectionSpace supplies the space and factories that rule creation uses.
 */
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.TerrainModel;
using Bentley.ECSystem;
using Bentley.GeometryNET;
using Bentley.TerrainModelNET;

namespace Bentley.RalmeNo.GeometryModel
{
    public class ProfileLineFromElementRuleController : BackElementProfileRuleControler<ProfileLineFromElementRule>
    {
        private EntryHolder<SlopeEntry> m_deltaSlope;
        /// <summary>
        /// Display only: it is recreated as a zero slope and marked passive, then filled from the
        /// rule's line geometry.
        /// </summary>
        private EntryHolder<SlopeEntry> m_slope;
        private EntryHolder<DistanceEntry> m_length;
        private PointEntryHolder m_startPoint;
        private PointEntryHolder m_endPoint;
        private OptionEntryHolder<OptionEntry<ProfileLineFromElementRule.SolutionSelection>> m_solutionSelection;
        private SectionSpace m_geometricSpace;
        /// <summary>
        /// Set only by SetLongSectionSpace and passed to the rule constructor in UpdateRule.
        /// </summary>
        private BaseProfileEntityFactory m_factory;
        private IConstrainedPointEntity2dFactory m_constrainedPointFactory;

        public ProfileLineFromElementRuleController()
        {
            InitializeNullEntries();
        }

        /// <summary>
        /// The finally block fills any holder SetEntries left null, even if copying throws. The
        /// geometric space is first taken from the rule's two-D space and later replaced by the
        /// target profile entity's space, which is the value GeometricSpace returns.
        /// </summary>
        public ProfileLineFromElementRuleController(IObjectTracker objectSpace, ProfileLineFromElementRule rule)
            : base(objectSpace, rule)
        {
            try
            {
                m_geometricSpace = rule.TargetTwoDSpace as LongSectionSpace;
                SetEntries();
                m_backElement = rule.BackElement as ProfileEntity;
            }
            finally
            {
                InitializeNullEntries();
            }
            SetPassiveEntries();
            m_geometricSpace = rule.TargetProfileEntity.GeometricSpace as SectionSpace;
        }

        public EntryHolder<SlopeEntry> DeltaSlope
        {
            get { return m_deltaSlope; }
        }

        public EntryHolder<SlopeEntry> Slope
        {
            get { return m_slope; }
        }

        public EntryHolder<DistanceEntry> Length
        {
            get { return m_length; }
        }

        public OptionEntryHolder<OptionEntry<ProfileLineFromElementRule.SolutionSelection>> SolutionSelection
        {
            get { return m_solutionSelection; }
        }

        public PointEntryHolder StartPoint
        {
            get
            {
                PointEntryHolder.CreateIfUndefined(ref m_startPoint, this);
                return m_startPoint;
            }
        }

        public PointEntryHolder EndPoint
        {
            get
            {
                PointEntryHolder.CreateIfUndefined(ref m_endPoint, this);
                return m_endPoint;
            }
        }

        /// <summary>
        /// Must run before UpdateRule creates a rule, because the factories stored here are passed
        /// to the rule's constructor and stay null until this call.
        /// </summary>
        public override void SetLongSectionSpace(LongSectionSpace longSectionSpace, BaseProfileEntityFactory factory)
        {
            m_geometricSpace = longSectionSpace;
            m_factory = factory;
            m_constrainedPointFactory = longSectionSpace.GetConstrainedPointEntity2dFactory();
        }

        public override void Install(IObjectTracker objectSpace, CivilModel civilModel)
        {
            InstallInternal(objectSpace, civilModel);
        }

        public void SetLength(DistanceEntry val)
        {
            CurrentRule.SetLength(m_length.Entry);
        }

        public void SetDeltaSlope(SlopeEntry val)
        {
            CurrentRule.SetDeltaSlope(m_deltaSlope.Entry);
        }

        public void SetStartPoint()
        {
            CurrentRule.SetStartPoint(m_startPoint.Entry);
        }

        public void SetEndPoint()
        {
            CurrentRule.SetEndPoint(m_endPoint.Entry);
        }

        /// <summary>
        /// offsetIsZero is true unless the back element is trimmable and the offset is exactly 0.
        /// Option 1 always clears trimming, and option 2 trims the back element only in that
        /// trimmable, zero-offset case. Example: a trimmable element with offset 0 and val 2 gives
        /// Back, while offset 1.5 gives None. Other values leave the option unchanged but still
        /// pass it to the rule.
        /// </summary>
        public void SetTruncateOptionValue(IObjectTracker objectSpace, int val)
        {
            bool offsetIsZero = ((Helpers.IsElementTrimmable(objectSpace, BackElement) && Offset.Entry.Value == 0) == false);

            switch (val)
            {
                case 1:
                    m_truncateOption.Entry.Value = ElementExtendOrTrimElementOption.None;

                    break;

                case 2:
                    if (offsetIsZero)
                    {
                        m_truncateOption.Entry.Value = ElementExtendOrTrimElementOption.None;
                    }
                    else
                    {
                        m_truncateOption.Entry.Value = ElementExtendOrTrimElementOption.Back;
                    }

                    break;
            }

            CurrentRule.SetTruncateOption(m_truncateOption.Entry);
        }

        /// <summary>
        /// The first call creates the rule from the offset, start and end points, snap point and
        /// truncate option, then returns. Solution selection, length and delta slope reach the rule
        /// on later calls. A passive length or delta slope is removed from the rule if present, so
        /// only active holders constrain the line.
        /// </summary>
        public override void UpdateRule()
        {
            if (CurrentRule == null)
            {
                CurrentRule = new ProfileLineFromElementRule(CivilModel, m_backElement, Offset.Entry, StartPoint.Entry, EndPoint.Entry, BackSnap.EntryIfValid, m_truncateOption.Entry, m_factory, m_constrainedPointFactory);
                return;
            }

            CurrentRule.SetBackComponentSnapPoint(BackSnap.EntryIfValid);
            CurrentRule.SolutionSelect = m_solutionSelection.Entry;

            if (!Length.IsPassive)
            {
                CurrentRule.SetLength(Length.Entry);
            }
            else if (CurrentRule.Length != null)
            {
                CurrentRule.RemoveLength();
            }

            if (!DeltaSlope.IsPassive)
            {
                CurrentRule.SetDeltaSlope(DeltaSlope.Entry);
            }
            else if (CurrentRule.DeltaSlope != null)
            {
                CurrentRule.RemoveDeltaSlope();
            }
        }

        /// <summary>
        /// Point, offset, length and delta slope holders wrap shallow copies of the rule's entries.
        /// The truncate option and solution selection holders receive the rule's entry objects
        /// without ShallowCopy. Entries the rule lacks leave their holders untouched.
        /// </summary>
        private void SetEntries()
        {
            if (CurrentRule.StartPoint != null)
            {
                m_startPoint = PointEntryHolder.CreateFromShallowCopy(CurrentRule.StartPoint, this);
            }

            if (CurrentRule.EndPoint != null)
            {
                m_endPoint = PointEntryHolder.CreateFromShallowCopy(CurrentRule.EndPoint, this);
            }

            if (CurrentRule.BackOffset != null)
            {
                m_backOffset = new EntryHolder<DeltaZEntry>((DeltaZEntry)CurrentRule.BackOffset.ShallowCopy());
            }

            if (CurrentRule.Length != null)
            {
                m_length = new EntryHolder<DistanceEntry>((DistanceEntry)CurrentRule.Length.ShallowCopy());
            }

            if (CurrentRule.DeltaSlope != null)
            {
                m_deltaSlope = new EntryHolder<SlopeEntry>((SlopeEntry)CurrentRule.DeltaSlope.ShallowCopy());
            }

            if (CurrentRule.TruncateOption != null)
            {
                m_truncateOption = new OptionEntryHolder<OptionEntry<ElementExtendOrTrimElementOption>>(CurrentRule.TruncateOption);
            }

            if (CurrentRule.SolutionSelect != null)
            {
                m_solutionSelection = new OptionEntryHolder<OptionEntry<ProfileLineFromElementRule.SolutionSelection>>(CurrentRule.SolutionSelect);
            }
        }

        /// <summary>
        /// Back offset, length and delta slope default to the rule's current values when a rule
        /// exists, and to 0 otherwise. The truncate option defaults to None and the solution
        /// selection to Ahead. The slope holder is replaced on every call.
        /// </summary>
        private void InitializeNullEntries()
        {
            if (m_backOffset == null)
            {
                m_backOffset = new EntryHolder<DeltaZEntry>((CurrentRule != null && CurrentRule.BackOffset != null) ? new DeltaZEntry(CurrentRule.BackOffset.Value) : new DeltaZEntry(0));
            }

            if (m_length == null)
            {
                m_length = new EntryHolder<DistanceEntry>((CurrentRule != null) ? new DistanceEntry(CurrentRule.GetLength()) : new DistanceEntry(0));
            }

            if (m_deltaSlope == null)
            {
                m_deltaSlope = new EntryHolder<SlopeEntry>((CurrentRule != null) ? new SlopeEntry(CurrentRule.GetDeltaSlope()) : new SlopeEntry(0));
            }

            if (m_truncateOption == null)
            {
                m_truncateOption = new OptionEntryHolder<OptionEntry<ElementExtendOrTrimElementOption>>(new OptionEntry<ElementExtendOrTrimElementOption>(ElementExtendOrTrimElementOption.None));
            }

            if (m_solutionSelection == null)
            {
                m_solutionSelection = new OptionEntryHolder<OptionEntry<ProfileLineFromElementRule.SolutionSelection>>(new OptionEntry<ProfileLineFromElementRule.SolutionSelection>(ProfileLineFromElementRule.SolutionSelection.Ahead));
            }

            PointEntryHolder.CreateIfUndefined(ref m_startPoint, this);
            PointEntryHolder.CreateIfUndefined(ref m_endPoint, this);

            m_slope = new EntryHolder<SlopeEntry>(new SlopeEntry(0));
        }

        /// <summary>
        /// Reads CurrentRule directly, so a rule must already exist. Length and delta slope become
        /// passive when the rule has no such entry, which UpdateRule then treats as removal.
        /// </summary>
        private void SetPassiveEntries()
        {
            m_backOffset.IsPassive = false;
            m_length.IsPassive = CurrentRule.Length == null;
            m_deltaSlope.IsPassive = CurrentRule.DeltaSlope == null;
            m_solutionSelection.IsPassive = false;
            m_slope.IsPassive = true;
            UpdatePassiveEntries();
        }

        /// <summary>
        /// When the rule returns no line geometry, the slope keeps the value it had.
        /// </summary>
        private void UpdatePassiveEntries()
        {
            if (CurrentRule != null)
            {
                var lineGeom = CurrentRule.GetLineGeometry();

                if (lineGeom != null)
                {
                    m_slope.Entry.SetParameter(new SlopeParameter(lineGeom.Slope));
                }
            }
        }

        /// <summary>
        /// m_truncateOption is not cleared, so its holder survives when the rule has no truncate
        /// option.
        /// </summary>
        private void NullEntries()
        {
            m_backOffset = null;
            m_length = null;
            m_deltaSlope = null;
            m_slope = null;
            m_startPoint = null;
            m_endPoint = null;
            m_solutionSelection = null;
        }

        /// <summary>
        /// Null unless a rule exists with a target profile entity in the Valid state.
        /// </summary>
        private ProfileEntity TargetProfileEntity
        {
            get { return (CurrentRule == null || CurrentRule.TargetProfileEntity == null || CurrentRule.TargetProfileEntity.State != State.Valid) ? null : CurrentRule.TargetProfileEntity; }
        }

        /// <summary>
        /// Clears the holders first so that SetEntries reloads every value from the rule instead of
        /// keeping old ones.
        /// </summary>
        protected override void UpdateEntries()
        {
            try
            {
                NullEntries();
                SetEntries();
            }
            finally
            {
                InitializeNullEntries();
            }

            SetPassiveEntries();
        }

        public override GeometricSpace GeometricSpace
        {
            get
            {
                return m_geometricSpace;
            }
        }
    }
}
