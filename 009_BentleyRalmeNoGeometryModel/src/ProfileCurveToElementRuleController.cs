using Bentley.RalmeNo.GeometryModel;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.LinearGeometry;
using System.Linq;
using Bentley.RalmeNo.Objects;

namespace Bentley.RalmeNo.GeometryModel
{
    /// <summary>
    /// Defines a controller for a curve between elements rule.
    /// </summary>
    public class ProfileCurveToElementRuleController : BackElementProfileRuleControler<ProfileCurveToElementRule>
    {
        private EntryHolder<SlopeEntry> m_endGrade;
        private EntryHolder<VerticalCurveParameterEntry> m_vcParameter;
        private EntryHolder<RadiusEntry> m_radius;
        private EntryHolder<DistanceEntry> m_length;
        private PointEntryHolder m_endPoint;
        private PointEntryHolder m_thruPoint;
        private OptionEntryHolder<OptionEntry<ProfileCurveToElementRule.SolutionSelection>> m_transitionSolution;
        private SectionSpace m_geometricSpace;
        private BaseProfileEntityFactory m_factory;
        private IConstrainedPointEntity2dFactory m_constrainedPointFactory;
        private OptionEntryHolder<OptionEntry<ProfileCurveGeometry>> m_curveGeometry;

        /// <summary>
        /// Controller constructor.
        /// </summary>
        public ProfileCurveToElementRuleController()
        {
            InitializeNullEntries();
        }

        /// <summary>
        /// Alternate controler constructor.
        /// </summary>
        /// <param name="objectSpace">An existing space to store all related objects involved. (Element template button edit mode)</param>
        /// <param name="rule">The input model rule.</param>
        public ProfileCurveToElementRuleController(IObjectTracker objectSpace, ProfileCurveToElementRule rule)
            : base(objectSpace, rule)
        {
            // The finally block guarantees every entry holder is non-null even if reading the rule
            // throws, so later property access does not hit null holders.
            try
            {
                // Cast with as: a target space that is not a LongSectionSpace leaves this null
                // until it is reassigned below.
                m_geometricSpace = (rule.TargetTwoDSpace) as LongSectionSpace;
                SetEntries();
                m_backElement = rule.BackElement as ProfileEntity;
            }
            finally
            {
                InitializeNullEntries();
            }
            // Runs after InitializeNullEntries, since it sets flags on holders that must already
            // exist.
            SetPassiveEntries();
            // Overwrites the space taken from TargetTwoDSpace with the target profile entity's
            // space, which is the one GeometricSpace reports.
            m_geometricSpace = rule.TargetProfileEntity.GeometricSpace as SectionSpace;
        }

        /// <summary>
        /// The length entry.
        /// </summary>
        public EntryHolder<DistanceEntry> Length => m_length;

        /// <summary>
        /// The end grade entry.
        /// </summary>
        public EntryHolder<SlopeEntry> EndGrade => m_endGrade;

        /// <summary>
        /// The VC Parameter entry.
        /// </summary>
        public EntryHolder<VerticalCurveParameterEntry> VCParameter => m_vcParameter;

        /// <summary>
        /// The End Radius entry.
        /// </summary>
        public EntryHolder<RadiusEntry> Radius => m_radius;

        /// <summary>
        /// The end point entry.
        /// </summary>
        public PointEntryHolder EndPoint
        {
            get
            {
                // Lazily creates the holder so callers never receive null.
                PointEntryHolder.CreateIfUndefined(ref m_endPoint, this);
                return m_endPoint;
            }
        }

        /// <summary>
        /// The thru point entry.
        /// </summary>
        public PointEntryHolder ThruPoint
        {
            get
            {
                PointEntryHolder.CreateIfUndefined(ref m_thruPoint, this);
                return m_thruPoint;
            }
        }

        /// <summary>
        /// The geometry of the curve: arc or parabola.
        /// </summary>
        public OptionEntryHolder<OptionEntry<ProfileCurveGeometry>> CurveGeometryOption => m_curveGeometry;

        /// <summary>
        /// Use the constructed curve from the first or second solution.
        /// </summary>
        public OptionEntryHolder<OptionEntry<ProfileCurveToElementRule.SolutionSelection>> TransitionSolution => m_transitionSolution;

        /// <summary>
        /// Set a new LongSectionSpace for this controller.
        /// </summary>
        /// <param name="longSectionSpace">The new long section space.</param>
        /// <param name="factory">The factory used for that kind of output element.</param>
        public override void SetLongSectionSpace(LongSectionSpace longSectionSpace, BaseProfileEntityFactory factory)
        {
            m_geometricSpace = longSectionSpace;
            // A null factory falls back to the space's own profile entity factory; the constrained
            // point factory always comes from the space.
            if (factory == null)
                m_factory = m_geometricSpace.GetProfileEntityFactory();
            else
                m_factory = factory;

            m_constrainedPointFactory = m_geometricSpace.GetConstrainedPointEntity2dFactory();
        }

        /// <summary>
        /// Install the rule in the model at the ModelController level without a SectionContext.
        /// </summary>
        /// <param name="civilModel">The civil model to install the rule.</param>
        /// <param name="objectSpace">An existing space to store all related object involved.</param>
        public override void Install(IObjectTracker objectSpace, CivilModel civilModel)
        {
            InstallInternal(objectSpace, civilModel);
        }
        /// <summary>
        /// Set the model rule Length.
        /// </summary>
        public void SetLength(DistanceEntry val)
        {
            // The argument is ignored; the rule receives the controller's current length entry.
            CurrentRule.SetLength(m_length.Entry);
        }

        /// <summary>
        /// Set the model rule end grade.
        /// </summary>
        public void SetEndGrade(SlopeEntry val)
        {
            // The argument is ignored; the controller's end grade entry is passed instead.
            CurrentRule.SetEndGrade(m_endGrade.Entry);
        }

        /// <summary>
        /// Set the rule end VC parameter.
        /// </summary>
        public void SetVCParameter(VerticalCurveParameterEntry val)
        {
            // The argument is ignored; the controller's VC parameter entry is passed instead.
            CurrentRule.SetVCParameter(m_vcParameter.Entry);
        }

        /// <summary>
        /// Set the end radius of the rule.
        /// </summary>
        public void SetRadius(RadiusEntry val)
        {
            // The argument is ignored; the controller's radius entry is passed instead.
            CurrentRule.SetRadius(m_radius.Entry);
        }

        /// <summary>
        /// Set the End Point associated with the rule.
        /// </summary>
        public void SetEndPoint()
        {
            CurrentRule.SetEndPoint(m_endPoint.Entry);
        }

        /// <summary>
        /// Set the Thru Point associated with the rule.
        /// </summary>
        public void SetThruPoint()
        {
            CurrentRule.SetThruPoint(m_thruPoint.Entry);
        }

        /// <summary>
        /// Sets the rule truncate option:
        /// 1 sets ElementExtendOrTrimElementOption.None
        /// 2 sets ElementExtendOrTrimElementOption.Back when the back element can be trimmed, otherwise None
        /// </summary>
        /// <param name="objectSpace">The space holding the involved objects.</param>
        /// <param name="val">Converts to ElementTruncateOption.</param>
        public void SetTruncateOptionValue(IObjectTracker objectSpace, int val)
        {
            // When the back element belongs to a complex rule, trimming is judged and applied on
            // the complex's target entity rather than the sub element.
            ComplexRuleEntry fromLinearEntity2d = ComplexRuleEntry.GetFromLinearEntity2d(BackElement);
            IComplexRule complexRule = (fromLinearEntity2d == null) ? null : fromLinearEntity2d.ParentRule;
            var backElement = complexRule != null ? complexRule.TargetLinearEntity : BackElement;

            //if editing an element in a profile complex, use its parent complex rule geometry if possible.
            bool TruncalPossible = !Helpers.IsElementTrimmable(objectSpace, backElement) || Offset.Entry.Value != 0;
            // Values other than 1 and 2 leave the current truncate option unchanged and only
            // re-apply it to the rule.
            switch (val)
            {
                case 1:
                    m_truncateOption.Entry.Value = ElementExtendOrTrimElementOption.None;
                    break;
                case 2:
                    // Back trimming is chosen only when the back element is trimmable and the
                    // offset is exactly zero; otherwise it falls back to None.
                    if (TruncalPossible)
                        m_truncateOption.Entry.Value = ElementExtendOrTrimElementOption.None;
                    else
                        m_truncateOption.Entry.Value = ElementExtendOrTrimElementOption.Back;
                    break;
            }

            // None is stored as a plain truncate option; Back instead installs an extend-or-trim
            // rule on the same element the trim check used.
            if (m_truncateOption.Entry.Value == ElementExtendOrTrimElementOption.None)
                CurrentRule.SetTruncateOption(m_truncateOption.Entry);
            else
                CurrentRule.SetBackElementExtendOrTrimRule(m_truncateOption.Entry.Value == ElementExtendOrTrimElementOption.Back, complexRule != null ? complexRule.TargetLinearEntity : BackElement);
        }

        /// <summary>
        /// Update CurrentRule with modified controller entries.
        /// </summary>
        public override void UpdateRule()
        {
            // The first update creates the rule from all entries; later updates only refresh the
            // snap point and the switched entries.
            if (CurrentRule == null)
                CurrentRule = new ProfileCurveToElementRule(CivilModel, BackElement, ThruPoint.Entry, EndPoint.Entry, Offset.Entry, TransitionSolution.Entry, BackSnap.EntryIfValid, m_curveGeometry.Entry, m_truncateOption.Entry, m_factory, m_constrainedPointFactory);
            else
            {
                CurrentRule.SetBackComponentSnapPoint(BackSnap.EntryIfValid);
                UpdateSwitchableEntries();
            }
        }

        /// <summary>
        /// Maintain switched entry values up to date in case of rule redefinition.
        /// </summary>
        public void UpdateSwitchableEntries()
        {
            bool needVcUpdate = false;
            bool needRadiusUpdate = false;
            bool needEndGradeUpdate = false;
            bool needLenthUpdate = false;
            bool needThruPointUpdate = false;

            // Only the first active entry in this order is considered: VC parameter, radius, end
            // grade, length, thru point.
            if (!VCParameter.IsPassive)
            {
                // An update is needed only when the rule still holds a different defining value
                // than the active entry, meaning the user switched the defining input.
                if ((CurrentRule.ThruPoint != null) || (CurrentRule.EndGrade != null) || (CurrentRule.Length != null))
                    needVcUpdate = true;
            }
            else if (!Radius.IsPassive)
            {
                if ((CurrentRule.ThruPoint != null) || (CurrentRule.EndGrade != null) || (CurrentRule.Length != null))
                    needRadiusUpdate = true;
            }
            else if (!EndGrade.IsPassive)
            {
                if ((CurrentRule.VCParameter != null) || (CurrentRule.ThruPoint != null) || (CurrentRule.Length != null))
                    needEndGradeUpdate = true;
            }
            else if (!Length.IsPassive)
            {
                if ((CurrentRule.VCParameter != null) || (CurrentRule.ThruPoint != null) || (CurrentRule.EndGrade != null))
                    needLenthUpdate = true;
            }
            else if (!ThruPoint.IsPassive)
            {
                if ((CurrentRule.VCParameter != null) || (CurrentRule.EndGrade != null) || (CurrentRule.Length != null))
                    needThruPointUpdate = true;
            }

            // Entries the rule still holds are replaced by fresh copies with the same value and
            // format, so the controller stops sharing entry objects with the rule before it is
            // redefined.
            if (needVcUpdate || needRadiusUpdate || needEndGradeUpdate || needLenthUpdate || needThruPointUpdate)
            {
                //Create new value for switched entries, create new entry in the model.
                if (CurrentRule.VCParameter != null)
                    m_vcParameter.Entry = new VerticalCurveParameterEntry(m_vcParameter.Entry.Value, m_vcParameter.Entry.Format);
                if (CurrentRule.Radius != null)
                    m_radius.Entry = new RadiusEntry(m_radius.Entry.Value, m_radius.Entry.Format);
                if (CurrentRule.EndGrade != null)
                    m_endGrade.Entry = new SlopeEntry(m_endGrade.Entry.Value, m_endGrade.Entry.Format);
                if (CurrentRule.Length != null)
                    m_length.Entry = new DistanceEntry(m_length.Entry.Value, m_length.Entry.Format);

                if (needVcUpdate)
                    CurrentRule.SetVCParameter(VCParameter.Entry);
                if (needRadiusUpdate)
                    CurrentRule.SetRadius(Radius.Entry);
                if (needEndGradeUpdate)
                    CurrentRule.SetEndGrade(EndGrade.Entry);
                if (needLenthUpdate)
                    CurrentRule.SetLength(Length.Entry);
                if (needThruPointUpdate)
                    CurrentRule.SetThruPoint(ThruPoint.Entry);
            }
        }

        /// <summary>
        /// Only entries present on the rule are copied; absent ones stay null and are filled with
        /// defaults by InitializeNullEntries.
        /// </summary>
        private void SetEntries()
        {
            //Create entries from the model rule.
            if (CurrentRule.EndPoint != null)
                m_endPoint = PointEntryHolder.CreateFromShallowCopy(CurrentRule.EndPoint, this);
            if (CurrentRule.ThruPoint != null)
                m_thruPoint = PointEntryHolder.CreateFromShallowCopy(CurrentRule.ThruPoint, this);
            if (CurrentRule.BackOffset != null)
                m_backOffset = new EntryHolder<DeltaZEntry>((DeltaZEntry)CurrentRule.BackOffset.ShallowCopy());
            if (CurrentRule.Length != null)
                m_length = new EntryHolder<DistanceEntry>((DistanceEntry)CurrentRule.Length.ShallowCopy());
            if (CurrentRule.EndGrade != null)
                m_endGrade = new EntryHolder<SlopeEntry>((SlopeEntry)CurrentRule.EndGrade.ShallowCopy());
            if (CurrentRule.VCParameter != null)
                m_vcParameter = new EntryHolder<VerticalCurveParameterEntry>((VerticalCurveParameterEntry)CurrentRule.VCParameter.ShallowCopy());
            if (CurrentRule.Radius != null)
                m_radius = new EntryHolder<RadiusEntry>((RadiusEntry) CurrentRule.Radius.ShallowCopy());
            if (CurrentRule.TruncateOption != null)
                m_truncateOption = new OptionEntryHolder<OptionEntry<ElementExtendOrTrimElementOption>>( CurrentRule.TruncateOption); //already copy the input.
            if (CurrentRule.SolutionSelect != null)
                m_transitionSolution = new OptionEntryHolder<OptionEntry<ProfileCurveToElementRule.SolutionSelection>>( CurrentRule.SolutionSelect); //already copy the input.
        }

        private void InitializeNullEntries()
        {
            // With a rule present, defaults come from its computed values, so switched entries
            // start at the current geometry; without one they start at zero.
            if (m_backOffset == null)
                m_backOffset = new EntryHolder<DeltaZEntry>(CurrentRule != null && CurrentRule.BackOffset != null ? new DeltaZEntry(CurrentRule.BackOffset.Value) : new DeltaZEntry(0));
            if (m_endGrade == null)
                m_endGrade = new EntryHolder<SlopeEntry>(CurrentRule != null ? new SlopeEntry(CurrentRule.GetEndGrade()) : new SlopeEntry(0));
            if (m_vcParameter == null)
                m_vcParameter = new EntryHolder<VerticalCurveParameterEntry>(CurrentRule != null ? new VerticalCurveParameterEntry(CurrentRule.GetVCP()) : new VerticalCurveParameterEntry(0));
            if (m_radius == null)
                m_radius = new EntryHolder<RadiusEntry>(CurrentRule != null ? new RadiusEntry(CurrentRule.GetRadius()) : new RadiusEntry(0));
            if (m_length == null)
                m_length = new EntryHolder<DistanceEntry>(CurrentRule != null?  new DistanceEntry( CurrentRule.GetLength()) : new DistanceEntry(0));
            if (m_truncateOption == null)
                m_truncateOption = new OptionEntryHolder<OptionEntry<ElementExtendOrTrimElementOption>>(new OptionEntry<ElementExtendOrTrimElementOption>(ElementExtendOrTrimElementOption.None));
            if (m_transitionSolution == null)
                m_transitionSolution = new OptionEntryHolder<OptionEntry<ProfileCurveToElementRule.SolutionSelection>>( new OptionEntry<ProfileCurveToElementRule.SolutionSelection>(ProfileCurveToElementRule.SolutionSelection.One));
            // The curve geometry is never cleared by NullEntries, so it keeps its value across
            // rule updates and defaults to parabola only once.
            if (m_curveGeometry == null)
                m_curveGeometry = new OptionEntryHolder<OptionEntry<ProfileCurveGeometry>>(new OptionEntry<ProfileCurveGeometry>(ProfileCurveGeometry.Parabola));

            PointEntryHolder.CreateIfUndefined(ref m_thruPoint, this);
            PointEntryHolder.CreateIfUndefined(ref m_endPoint, this);
        }

        private void SetPassiveEntries()
        {
            // These three entries are always editable whatever defines the curve.
            m_backOffset.IsPassive = false;
            m_transitionSolution.IsPassive = false;
            m_curveGeometry.IsPassive = false;
            UpdatePassiveEntries();
        }

        private void UpdatePassiveEntries()
        {
        }

        /// <summary>
        /// Truncate option and curve geometry are not reset here, so they survive UpdateEntries.
        /// </summary>
        private void NullEntries()
        {
            m_backOffset = null;
            m_endGrade = null;
            m_vcParameter = null;
            m_radius = null;
            m_length = null;
            m_thruPoint = null;
            m_endPoint = null;
            m_transitionSolution = null;
        }

        private ProfileEntity TargetProfileEntity
        {
            get
            {
                if (CurrentRule == null)
                    return null;
                return CurrentRule.TargetProfileEntity;
            }
        }


        /// <summary>
        /// Called by base member CurrentRule when initialized.
        /// </summary>
        protected override void UpdateEntries()
        {
            try
            {
                // Clearing first makes SetEntries reflect only the new rule; the finally block
                // then refills any gaps with defaults.
                NullEntries();
                SetEntries();
            }
            finally
            {
                InitializeNullEntries();
            }
            SetPassiveEntries();
        }


        /// <summary>
        /// Searchs for geometric space of the civil model.
        /// </summary>
        public override GeometricSpace GeometricSpace => m_geometricSpace;

        /// <summary>
        /// Look for the last sub element of a complex.
        /// </summary>
        /// <param name="profileEntity">The profile entity to inspect.</param>
        public static ProfileElement GetBackGeometryEnd(ProfileEntity profileEntity)
        {
            ProfileComplex profileComplex = profileEntity.BaseGeometry as ProfileComplex;
            // An empty complex falls back to the entity's base profile geometry, as does any
            // non-complex entity.
            if (profileComplex != null && profileComplex.GetSubProfileElements().Length != 0)
            {
                return profileComplex.GetSubProfileElements()[profileComplex.GetSubProfileElements().Length - 1];
            }
            return profileEntity.BaseProfileGeometry;
        }
    }
}
