/*
 * Holds the inputs of a profile curve built from a back element in entry holders: length, end
 * grade, vertical-curve parameter, radius, start and end points, transition solution, curve
 * geometry and truncation. It keeps them in step with a ProfileCurveFromElementRule. Holders are
 * filled from an existing rule where it has values and given defaults otherwise, both when the
 * controller is built and in UpdateEntries. UpdateRule constructs the rule from the holders when
 * none exists. For an existing rule it passes on the snap and solution choices, then
 * UpdateSwitchableEntries adds or removes length, end grade, vertical-curve parameter and radius
 * according to which holders are active, persisting some of those changes. SetLongSectionSpace
 * supplies the factories a new rule needs.
 */
using Bentley.RalmeNo;
using Bentley.RalmeNo.Geometry;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Model;
using Bentley.GeometryNET;

namespace Bentley.RalmeNo.GeometryModel
    {
    [CifObjectController(typeof (ProfileCurveFromElementRule))]
    public class ProfileCurveFromElementRuleController : BackElementProfileRuleControler<ProfileCurveFromElementRule>
        {
        private EntryHolder<DistanceEntry> m_length;
        private EntryHolder<SlopeEntry> m_endGrade;
        private EntryHolder<VerticalCurveParameterEntry> m_vcParameter;
        private EntryHolder<RadiusEntry> m_radius;
        private BoolEntryHolder   m_isReversed;
        private PointEntryHolder  m_endPoint;
        private PointEntryHolder  m_startPoint;
        private OptionEntryHolder<OptionEntry<ProfileCurveFromElementRule.SolutionSelection>> m_transitionSolution;
        private SectionSpace      m_geometricSpace;
        private BaseProfileEntityFactory m_factory;
        private IConstrainedPointEntity2dFactory m_constrainedPointFactory;
        private OptionEntryHolder<OptionEntry<ProfileCurveGeometry>> m_curveGeometry;

        public ProfileCurveFromElementRuleController ()
            {
            // With no rule, every holder gets its default: zero values, false, None, Sag and
            // VerticalParabola.
            InitializeNullEntries ();
            }

        public ProfileCurveFromElementRuleController (IObjectTracker objectSpace, ProfileCurveFromElementRule rule) 
                : base (objectSpace, rule)
            {
            try
                {
                // This space is overwritten at the end of the constructor by the target profile's
                // space; in both places a failed cast leaves null.
                m_geometricSpace     = rule.TargetTwoDSpace as LongSectionSpace;
                SetEntries ();
                // Set only when SetEntries returns normally.
                m_backElement        = rule.BackElement as ProfileEntity;
                }
            finally
                {
                // Any holder SetEntries left null, because the rule had no value for it or
                // SetEntries threw, gets a default, taken from the rule where CurrentRule exists.
                InitializeNullEntries();
                }
            
            SetPassiveEntries ();
            m_geometricSpace     = rule.TargetProfileEntity.GeometricSpace as SectionSpace;
            }

        public BoolEntryHolder IsReversed
            {
            get {return m_isReversed;}
            }

        public EntryHolder<DistanceEntry> Length
            {
            get {return m_length;}
            }

        public EntryHolder<SlopeEntry> EndGrade
            {
            get {return m_endGrade;}
            }

        public EntryHolder<VerticalCurveParameterEntry> VCParameter
            {
            get {return m_vcParameter;}
            }

        public EntryHolder<RadiusEntry> Radius
            {
            get {return m_radius;}
            }

        public PointEntryHolder EndPoint
            {
            get
                {
                // Creates the holder on first access if it is still undefined, before returning
                // it.
                PointEntryHolder.CreateIfUndefined (ref m_endPoint, this);
                return m_endPoint;
                }
            }

        public PointEntryHolder StartPoint
            {
            get
                {
                PointEntryHolder.CreateIfUndefined (ref m_startPoint, this);
                return m_startPoint;
                }
            }

        public OptionEntryHolder<OptionEntry<ProfileCurveGeometry>> CurveGeometryOption
            {
            get
                {
                return m_curveGeometry;
                }
            }

        public OptionEntryHolder<OptionEntry<ProfileCurveFromElementRule.SolutionSelection>> TransitionSolution
            {
            get
                {
                return m_transitionSolution;
                }
            }

        public override void SetLongSectionSpace (LongSectionSpace longSectionSpace, BaseProfileEntityFactory factory)
            {
            m_geometricSpace = longSectionSpace;
            
            // A passed factory wins; with null, the factory comes from the space. The
            // constrained-point factory always comes from the space, and UpdateRule reads both
            // when it builds a rule.
            if (factory == null)
                {
                m_factory = m_geometricSpace.GetProfileEntityFactory ();
                }
            else
                {
                m_factory = factory;
                }

            m_constrainedPointFactory = m_geometricSpace.GetConstrainedPointEntity2dFactory ();
            }

        /// <inheritdoc/>
        public override void Install (IObjectTracker objectSpace, CivilModel civilModel)
            {
            InstallInternal (objectSpace, civilModel);
            }

        public void SetLength (DistanceEntry val)
            {
            // Sends the controller's current length entry to the rule.
            CurrentRule.SetLength (m_length.Entry);
            }

        public void SetEndGrade (SlopeEntry val)
            {
            CurrentRule.SetEndGrade (m_endGrade.Entry);
            }

        public void SetVCParameter (VerticalCurveParameterEntry val)
            {
            CurrentRule.SetVCParameter (m_vcParameter.Entry);
            }

        public void SetRadius (RadiusEntry val)
            {
            // A radius is handed to the rule only when the rule has none; the passive flags are
            // refreshed either way.
            if (CurrentRule.Radius == null)
                {
                CurrentRule.SetRadius (m_radius.Entry);
                }
            SetPassiveEntries();
            }

        public void SetEndPoint ()
            {
            CurrentRule.SetEndPoint (m_endPoint.Entry);
            }

        public void SetStartPoint ()
            {
            CurrentRule.SetStartPoint (m_startPoint.Entry);
            }

        public void SetTruncateOptionValue (IObjectTracker objectSpace, int val)
            {
            // isEnabled is false only for a back element that can be trimmed with an offset of
            // exactly zero.
            var isEnabled = !Helpers.IsElementTrimmable (objectSpace, this.BackElement) || 0 != Offset.Entry.Value;
            // Example: a trimmable back element with zero offset makes value 2 select Back, a
            // nonzero offset makes it select None. Values other than 1 and 2 keep the current
            // option, which is still sent to the rule.
            switch (val)
                {
                case  1:
                        m_truncateOption.Entry.Value = ElementExtendOrTrimElementOption.None;
                        break;
                case  2:
                        if (isEnabled)
                        {
                        m_truncateOption.Entry.Value = ElementExtendOrTrimElementOption.None;
                        }
                        else
                        {
                        m_truncateOption.Entry.Value = ElementExtendOrTrimElementOption.Back;
                        }
                        break;
                }
            CurrentRule.SetTruncateOption (m_truncateOption.Entry);
            }

        /// <inheritdoc/>
        public override void UpdateRule ()
            {
            if (null == CurrentRule)
                {
                // A new rule takes the vertical-curve parameter and radius only when the
                // vertical-curve holder is active; otherwise the overload without them is used.
                if (!VCParameter.IsPassive)
                    {
                    this.CurrentRule = new ProfileCurveFromElementRule (CivilModel, BackElement,
                                                                                     VCParameter.Entry,
                                                                                     Radius.Entry,
                                                                                     StartPoint.Entry,
                                                                                     EndPoint.Entry, Offset.Entry,
                                                                                     TransitionSolution.Entry,
                                                                                     BackSnap.EntryIfValid,
                                                                                     this.m_curveGeometry.Entry,
                                                                                     m_truncateOption.Entry,
                                                                                     m_factory,
                                                                                     m_constrainedPointFactory);
                    }
                else
                    {
                    this.CurrentRule = new ProfileCurveFromElementRule (CivilModel, BackElement,
                                                                                     StartPoint.Entry,
                                                                                     EndPoint.Entry, Offset.Entry,
                                                                                     TransitionSolution.Entry,
                                                                                     BackSnap.EntryIfValid,
                                                                                     this.m_curveGeometry.Entry,
                                                                                     m_truncateOption.Entry,
                                                                                     m_factory,
                                                                                     m_constrainedPointFactory);
                    }
                }
            else
                {
                // For an existing rule only the back snap and the solution value are copied over
                // here; the other entries are reconciled by UpdateSwitchableEntries.
                ProfileCurveFromElementRule thecurrentrule = CurrentRule;
                thecurrentrule.SetBackComponentSnapPoint (BackSnap.EntryIfValid);
                
                thecurrentrule.SolutionSelect.Value = TransitionSolution.Entry.Value;
                
                UpdateSwitchableEntries ();
                }

            // Rebuilt after either branch, so it wraps the isReverse entry of whichever rule is
            // now current.
            m_isReversed    = new BoolEntryHolder (CurrentRule.isReverse);
            }

        public void UpdateSwitchableEntries ()
            {
            // An active length takes precedence: when Length and EndGrade are both active, only
            // the length is pushed. Example: with Length active, EndGrade passive and a rule
            // holding both, the length is set here. The end-grade check below then removes the end
            // grade and persists, provided the rule still reports both.
            bool    calcFashseVertical = false, calcFashseHorizontal = false;

            if (!Length.IsPassive)
                calcFashseHorizontal = true;
            else if (!EndGrade.IsPassive)
                calcFashseVertical = true;
            if (calcFashseVertical || calcFashseHorizontal)
                {
                // Before pushing, each holder whose value the rule already has gets a new entry
                // object with the same value and format.
                if (null != CurrentRule.Length)
                    m_length.Entry = new DistanceEntry (m_length.Entry.Value, m_length.Entry.Format);
                if (null != CurrentRule.EndGrade)
                    m_endGrade.Entry = new SlopeEntry (m_endGrade.Entry.Value, m_endGrade.Entry.Format);
                if (calcFashseHorizontal)
                    CurrentRule.SetLength (Length.Entry);
                if (calcFashseVertical)
                    CurrentRule.SetEndGrade (EndGrade.Entry);
                }
                // accounts for switching horizontal curve geometry options
            else if (0 == (int) m_curveGeometry.Entry.Value && VCParameter.IsPassive)
                {
                CurrentRule.RemoveVCParameter ();
                SetEndPoint ();
                SetStartPoint ();
                }

            // Only the four changes below set this flag, so the length, end grade and parameter
            // changes above are not persisted by this method.
            var persistChanges = false;
            if (0 == (int) m_curveGeometry.Entry.Value && !VCParameter.IsPassive && null == CurrentRule.VCParameter)
                {
                persistChanges = true;
                // The holder's value is wrapped in a new parameter before the entry goes to a rule
                // that had no parameter yet.
                VCParameter.Entry.SetParameter (new VerticalCurveParameter (m_vcParameter.Entry.Value));
                CurrentRule.SetVCParameter (VCParameter.Entry);
                }

            // Arc of circle option
            if (ProfileCurveGeometry.ArcOfCircle == m_curveGeometry.Entry.Value && !Radius.IsPassive && null == CurrentRule.Radius)
                {
                persistChanges = true;
                // Same as the vertical-curve case: the radius is added only to an arc-of-circle
                // rule that has none, while the radius holder is active.
                Radius.Entry.SetParameter (new RadiusParameter (m_radius.Entry.Value));
                CurrentRule.SetRadius (Radius.Entry);
                }

            // A passive length is removed only when the rule has an end grade, so the rule never
            // ends up with neither of the two.
            if (Length.IsPassive && null != CurrentRule.Length && null != CurrentRule.EndGrade)
                {
                persistChanges = true;
                CurrentRule.SetLength (null);
                }

            // Mirrors the length case: the end grade is removed only while the rule also has a
            // length.
            if (EndGrade.IsPassive && null != CurrentRule.EndGrade && null != CurrentRule.Length)
                {
                persistChanges = true;
                CurrentRule.SetEndGrade (null);
                }

            if (persistChanges)
                ObjectSpace.PersistChanges (CurrentRule);
            }

        private void SetEntries ()
            {
            // Only values the rule actually has are copied, and anything left null is filled by
            // InitializeNullEntries afterwards. Length, end grade, vertical-curve parameter and
            // radius taken from the rule are marked active.
            if (null != CurrentRule.isReverse)
                m_isReversed = new BoolEntryHolder (CurrentRule.isReverse);

            if (null != CurrentRule.EndPoint)
                m_endPoint = PointEntryHolder.CreateFromShallowCopy (CurrentRule.EndPoint, this);

            if (null != CurrentRule.StartPoint)
                m_startPoint = PointEntryHolder.CreateFromShallowCopy (CurrentRule.StartPoint, this);

            if (null != CurrentRule.BackOffset)
                m_backOffset = new EntryHolder<DeltaZEntry> ((DeltaZEntry) CurrentRule.BackOffset.ShallowCopy ());

            if (null != CurrentRule.Length)
                {
                m_length   = new EntryHolder<DistanceEntry> ((DistanceEntry) CurrentRule.Length.ShallowCopy ());
                m_length.IsPassive = false;

                // When the rule has a length, the end point is set from the end of the target
                // profile's extended geometry; EndPoint creates the holder first if needed.
                if (null != CurrentRule.TargetProfileEntity)
                    EndPoint.Value = CurrentRule.TargetProfileEntity.BaseProfileIntervalExtendedGeometry.EndPoint.Coordinates;
                }

            if (null != CurrentRule.EndGrade)
                {
                m_endGrade = new EntryHolder<SlopeEntry> ((SlopeEntry) CurrentRule.EndGrade.ShallowCopy ());
                m_endGrade.IsPassive = false;
                }

            if (null != CurrentRule.VCParameter)
                {
                m_vcParameter = new EntryHolder<VerticalCurveParameterEntry> ((VerticalCurveParameterEntry) (CurrentRule.VCParameter.ShallowCopy ()));
                m_vcParameter.IsPassive = false;
                }

            if (null != CurrentRule.Radius)
                {
                m_radius      = new EntryHolder<RadiusEntry> ((RadiusEntry) (CurrentRule.Radius.ShallowCopy ()));
                m_radius.IsPassive = false;
                }

            if (null != CurrentRule.TruncateOption)
                m_truncateOption = new OptionEntryHolder<OptionEntry<ElementExtendOrTrimElementOption>>(CurrentRule.TruncateOption);

            if (null != CurrentRule.SolutionSelect)
                m_transitionSolution   = new OptionEntryHolder<OptionEntry<ProfileCurveFromElementRule.SolutionSelection>> (CurrentRule.SolutionSelect);
            }

        private void InitializeNullEntries ()
            {
            // Where CurrentRule exists, length, end grade, vertical-curve parameter and radius
            // come from its getters, so they get values even when SetEntries found no entry on the
            // rule.
            if (null == m_isReversed)
                m_isReversed       = new BoolEntryHolder ((CurrentRule != null) ? CurrentRule.isReverse : new BoolEntry (false));

            if (null == m_backOffset)
                m_backOffset       = new EntryHolder<DeltaZEntry> ((CurrentRule != null && null != CurrentRule.BackOffset) ? new DeltaZEntry (CurrentRule.BackOffset.Value) : new DeltaZEntry (0.0));

            if (null == m_length)
                m_length           = new EntryHolder<DistanceEntry> ((CurrentRule != null) ? new DistanceEntry (CurrentRule.GetLength ()) : new DistanceEntry (0.0));

            if (null == m_endGrade)
                m_endGrade         = new EntryHolder<SlopeEntry> ((CurrentRule != null) ? new SlopeEntry (CurrentRule.GetEndGrade ()) : new SlopeEntry (0.0));

            if (null == m_vcParameter)
                m_vcParameter      = new EntryHolder<VerticalCurveParameterEntry> ((CurrentRule != null) ? new VerticalCurveParameterEntry (CurrentRule.GetVCP ()) : new VerticalCurveParameterEntry (0.0));

            if (null == m_radius)
                m_radius           = new EntryHolder<RadiusEntry> ((CurrentRule != null) ? new RadiusEntry (CurrentRule.GetRadius ()) : new RadiusEntry (0.0));

            // Truncation and transition solution always start at None and Sag, whatever the rule
            // holds.
            if (m_truncateOption == null)
                m_truncateOption   = new OptionEntryHolder<OptionEntry<ElementExtendOrTrimElementOption>> (new OptionEntry<ElementExtendOrTrimElementOption>(ElementExtendOrTrimElementOption.None));

            if (m_transitionSolution == null)
                m_transitionSolution   = new OptionEntryHolder<OptionEntry<ProfileCurveFromElementRule.SolutionSelection>> (new OptionEntry<ProfileCurveFromElementRule.SolutionSelection>(ProfileCurveFromElementRule.SolutionSelection.Sag));

            if (m_curveGeometry == null)
                m_curveGeometry    = new OptionEntryHolder<OptionEntry<ProfileCurveGeometry>> (new OptionEntry<ProfileCurveGeometry>((CurrentRule != null) ? CurrentRule.CurveGeometry.Value : ProfileCurveGeometry.VerticalParabola));

            PointEntryHolder.CreateIfUndefined (ref m_startPoint, this);
            PointEntryHolder.CreateIfUndefined (ref m_endPoint, this);
            }

        private void SetPassiveEntries ()
            {
            // These three are always left active. Length, end grade, vertical-curve parameter and
            // radius keep the passive state they already have.
            m_backOffset.IsPassive             = false;
            m_transitionSolution.IsPassive     = false;
            m_curveGeometry.IsPassive          = false;
            UpdatePassiveEntries ();
            }

        private void UpdatePassiveEntries ()
            {
            }

        private void NullEntries ()
            {
            // The reversed flag, truncate option and curve geometry are not cleared. SetEntries
            // replaces the first two only when the rule has them, and it never rebuilds the curve
            // geometry holder, so the controller's choice survives UpdateEntries.
            m_backOffset  = null;
            m_length      = null;
            m_endGrade    = null;
            m_vcParameter = null;
            m_radius      = null;
            m_startPoint  = null;
            m_endPoint    = null;
            m_transitionSolution = null;
            }

        private ProfileEntity TargetProfileEntity
            {
            get
                {
                // Null when no rule exists yet, rather than dereferencing CurrentRule.
                if (null == CurrentRule)
                    return null;

                return CurrentRule.TargetProfileEntity;
                }
            }

        /// <inheritdoc/>
        protected override void UpdateEntries ()
            {
            // Same rebuild as in the constructor: drop the rule-backed holders, refill them from
            // CurrentRule, then default whatever is still null, even if SetEntries threw.
            try
                {
                NullEntries ();
                SetEntries ();
                }
            finally
                {
                InitializeNullEntries();
                }
            SetPassiveEntries ();
            }

        /// <inheritdoc />
        public override GeometricSpace GeometricSpace
            {
            // Null when the target profile's space was not a SectionSpace and SetLongSectionSpace
            // has not been called since.
            get {return m_geometricSpace;}
            }

        public static ProfileElement GetBackGeometryEnd (ProfileEntity profileEntity)
            {
            // Example: a complex with three sub-elements returns the one at index 2; a geometry
            // that is not complex, or an empty complex, falls through to BaseProfileGeometry.
            var backComplex = profileEntity.BaseGeometry as ProfileComplex;
            if (null != backComplex && 0 != backComplex.GetSubProfileElements ().Length)
                {
                return backComplex.GetSubProfileElements () [backComplex.GetSubProfileElements ().Length - 1];
                }
            return profileEntity.BaseProfileGeometry;
            }
        } // ProfileCurveFromElementRuleController class
    } // Bentley.RalmeNo.GeometryModel namespace
