/*
 * Keeps editable entry holders for a profile rule that projects a linear entity using either a
 * slope or a vertical offset, and mirrors values between those holders and the rule. When a rule
 * exists, the constructor and UpdateEntries first load the holders from it through SetEntries,
 * then fill any gaps with InitializeNullEntries, and finally set edit states with
 * SetPassiveEntries; each step reads holders that the step before it creates. The slope, start and
 * end offset, style and distance setters write each change both to a holder and back to the rule.
 * When a variable slope entity exists, they rebuild its first distance-along-slope entity. Without
 * a rule, the reference elements and entries are gathered first, and UpdateRule then builds the
 * rule from them.
 */
using Bentley.GeometryNET;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.ConstructionModel;
using Bentley.RalmeNo.GeometryMath;
using Bentley.RalmeNo.GeometryModel;
using Bentley.RalmeNo.GeometryObjects;
using Bentley.RalmeNo.LinearGeometry;

namespace Bentley.RalmeNo.GeometryModel
{
    /// <summary>
    /// This class represents the controller class for ProfileByProjectingLinEnt3dSlopeRule class
    /// </summary>
    public class ProfileByProjectingLinEnt3dSlopeRuleController : BaseProfileByPointsRangeOffsetRuleController<ProfileByProjectingLinEnt3dSlopeRule>
    {
        #region Parameters

        /// <summary>
        /// Constant slope value, seeded from the rule's start slope; under the Constant style it is
        /// copied into both the start and the end slope.
        /// </summary>
        private EntryHolder<SlopeEntry> m_slope;
        private EntryHolder<SlopeEntry> m_startSlope;
        private EntryHolder<SlopeEntry> m_endSlope;
        /// <summary>
        /// Starts as a false flag so that the holder exists before any rule is read; SetEntries
        /// replaces it with a holder that wraps the rule's own flag entry.
        /// </summary>
        private BoolEntryHolder m_slopeReferencingTarget = new BoolEntryHolder(new BoolEntry(false));
        private EntryHolder<DeltaZEntry> m_startVerticalOffset;
        private EntryHolder<DeltaZEntry> m_endVerticalOffset;
        /// <summary>
        /// When set, its base geometry gives the reference length in
        /// UpdateSlopeAndDistanceDefinition; UpdateRule's fallback uses it only while m_element3d
        /// is null.
        /// </summary>
        private LinearEntity2dInPlan m_element2d;
        /// <summary>
        /// Its plan geometry gives the reference length only when m_element2d is null; UpdateRule's
        /// fallback prefers it whenever it is set.
        /// </summary>
        private LinearEntity3d m_element3d;
        /// <summary>
        /// When set, it makes UpdateRule's fallback choose the constructors that take a separate
        /// element for the slope.
        /// </summary>
        private LinearEntity2dInPlan m_element2dForSlope;
        /// <summary>
        /// UpdateSlopeAndDistanceDefinition caps it so that the start distance plus this length
        /// fits within the reference length.
        /// </summary>
        private EntryHolder<DistanceEntry> m_endLength;
        /// <summary>
        /// Stored by SetStartPointConstraint; in this class it is read only through
        /// StartPointConstraint.
        /// </summary>
        private PointEntity2d m_startPointConstraint;
        private PointEntity2d m_endPointConstraint;
        /// <summary>
        /// Crossfall or VerticalOffset; this decides whether the slope holders or the vertical
        /// offset holders feed the rule.
        /// </summary>
        private OptionEntryHolder<OptionEntry<SlopeDefinitionMethod>> m_slopeDefinitionMethod;
        /// <summary>
        /// Constant, Linear or Extension; InitializeNullEntries defaults it to Linear.
        /// </summary>
        private OptionEntryHolder<OptionEntry<ComplexSlopeStyle>> m_slopeStyle;
        #endregion

        #region Constructors

        /// <summary>
        /// Constructs the controller
        /// </summary>
        public ProfileByProjectingLinEnt3dSlopeRuleController()
        {
            // With no rule, every holder gets a default: zero slopes and offsets, the Linear
            // style, the Crossfall method and the EntireElement distance methods.
            InitializeNullEntries();
        }

        /// <summary>
        /// Constructs the controller
        /// </summary>
        /// <param name="objectSpace">Passed in <see cref="IObjectTracker"/></param>
        /// <param name="rule">Passed in rule</param>
        public ProfileByProjectingLinEnt3dSlopeRuleController(IObjectTracker objectSpace, ProfileByProjectingLinEnt3dSlopeRule rule)
            : base(objectSpace, rule)
        {
            // The finally block fills every holder that SetEntries left null, even if SetEntries
            // throws partway through; the exception still propagates.
            try
            {
                SetEntries();
            }
            finally
            {
                InitializeNullEntries();
            }

            // Runs only after both loading steps succeed, because it dereferences holders such as
            // m_endDistanceMethod that must already exist.
            SetPassiveEntries();
        }
        #endregion

        #region Properties

        /// <summary>
        /// Gets the slope entry holder
        /// </summary>
        public EntryHolder<SlopeEntry> Slope
        {
            get { return m_slope; }
        }

        /// <summary>
        /// Gets the start slope entry holder
        /// </summary>
        public EntryHolder<SlopeEntry> StartSlope
        {
            get { return m_startSlope; }
        }

        /// <summary>
        /// Gets the end slope entry holder
        /// </summary>
        public EntryHolder<SlopeEntry> EndSlope
        {
            get { return m_endSlope; }
        }

        /// <summary>
        /// Gets the slope reference flag entry
        /// </summary>
        public BoolEntryHolder SlopeReferencingTarget
        {
            get { return m_slopeReferencingTarget; }
        }

        /// <summary>
        /// Gets the start vertical offset entry holder
        /// </summary>
        public EntryHolder<DeltaZEntry> StartVerticalOffset
        {
            get { return m_startVerticalOffset; }
        }

        /// <summary>
        /// Gets the end vertical offset entry holder
        /// </summary>
        public EntryHolder<DeltaZEntry> EndVerticalOffset
        {
            get { return m_endVerticalOffset; }
        }

        /// <summary>
        /// Gets the end length entry holder
        /// </summary>
        public EntryHolder<DistanceEntry> EndLength
        {
            get { return m_endLength; }
        }

        /// <summary>
        /// Gets the current rule being reviewed by the controller
        /// </summary>
        public ProfileByProjectingLinEnt3dSlopeRuleController CurrentRuleController
        {
            // Returns this controller itself, not a separate object.
            get { return this; }
        }

        /// <summary>
        /// Sets the start point constraint. Passing in <see langword="null"/> for pointConstraint will remove this.
        /// </summary>
        /// <param name="pointConstraint">Start point constraint</param>
        public void SetStartPointConstraint(PointEntity2d pointConstraint)
        {
            // Stored only; a null value clears the constraint.
            m_startPointConstraint = pointConstraint;
        }

        /// <summary>
        /// Gets the start point constraint entry
        /// </summary>
        public PointEntity2d StartPointConstraint
        {
            get { return m_startPointConstraint; }
        }

        /// <summary>
        /// Sets the end point constraint. Passing in <see langword="null"/> for pointConstraint will remove this.
        /// </summary>
        /// <param name="pointConstraint">End point constraint</param>
        public void SetEndPointConstraint(PointEntity2d pointConstraint)
        {
            // Stored only; a null value clears the constraint.
            m_endPointConstraint = pointConstraint;
        }

        /// <summary>
        /// Gets the end point constraint entry
        /// </summary>
        public PointEntity2d EndPointConstraint
        {
            get { return m_endPointConstraint; }
        }

        /// <summary>
        /// Gets the slope style option entry
        /// </summary>
        public OptionEntryHolder<OptionEntry<ComplexSlopeStyle>> SlopeStyle
        {
            get { return m_slopeStyle; }
        }

        /// <summary>
        /// Gets the slope definition method option entry
        /// </summary>
        public OptionEntryHolder<OptionEntry<SlopeDefinitionMethod>> SlopeDefnitionMethod
        {
            get { return m_slopeDefinitionMethod; }
        }

        /// <summary>
        /// Gets the slope definition method enum
        /// </summary>
        public SlopeDefinitionMethod SlopeDefinitionMethodValue
        {
            // Reads the holder that SetEntries or InitializeNullEntries creates; with no rule the
            // value is Crossfall.
            get { return m_slopeDefinitionMethod.Entry.Value; }
        }

        /// <summary>
        /// Gets the start distance definition method enum
        /// </summary>
        public DistanceDefinitionMethod StartDistanceDefinitionMethodValue
        {
            // The base holder is loaded by SetEntries from the rule's StartDistanceMethod, and
            // InitializeNullEntries defaults it to EntireElement.
            get { return m_startDistanceMethod.Entry.Value; }
        }

        /// <summary>
        /// Gets the end distance definition method enum
        /// </summary>
        public DistanceDefinitionMethod EndDistanceDefinitionMethodValue
        {
            // Loaded by SetEntries from the rule's EndDistanceMethod, and InitializeNullEntries
            // defaults it to EntireElement.
            get { return m_endDistanceMethod.Entry.Value; }
        }

        #endregion

        #region Public Methods

        /// <summary>
        /// Sets the value of the slope entry
        /// </summary>
        /// <param name="val">Slope entry</param>
        public void SetSlope(SlopeEntry val)
        {
            // Stores val before the rebuild below, because the rebuild reads m_slope.Entry.
            m_slope.Entry = val;

            // Needs a rule: CurrentRule is dereferenced without a null check.
            if (CurrentRule.VariableSlopeDefinitionEntity != null)
            {
                // Index 0 is removed and a new entity is added over the current start and end
                // distances, with m_slope as both its start and its end slope, so the range gets a
                // constant slope.
                CurrentRule.VariableSlopeDefinitionEntity.RemoveDistanceAlongSlopeEntity(0);

                CurrentRule.VariableSlopeDefinitionEntity.AddDistanceAlongSlopeEntity(m_startDistance.Entry, m_slope.Entry, m_endDistance.Entry, m_slope.Entry, m_slopeStyle.Entry);
            }
            else
            {
                // With no variable slope entity, the one value goes to all three slope entries, so
                // the rule sees the same slope throughout.
                CurrentRule.Slope.Value = val.Value;
                CurrentRule.StartSlope.Value = val.Value;
                CurrentRule.EndSlope.Value = val.Value;
            }
        }

        /// <summary>
        /// Sets the value of the start slope entry
        /// </summary>
        /// <param name="val">Start slope entry</param>
        public void SetStartSlope(SlopeEntry val)
        {

            // Stored first so that the rebuild below uses the new start slope together with the
            // current end slope.
            m_startSlope.Entry = val;

            if (CurrentRule.VariableSlopeDefinitionEntity != null)
            {
                CurrentRule.VariableSlopeDefinitionEntity.RemoveDistanceAlongSlopeEntity(0);

                // The end slope holder is passed unchanged, so only the start of the rebuilt
                // entity moves.
                CurrentRule.VariableSlopeDefinitionEntity.AddDistanceAlongSlopeEntity(m_startDistance.Entry, m_startSlope.Entry, m_endDistance.Entry, m_endSlope.Entry, m_slopeStyle.Entry);
            }
            else
            {
                // Only the start entry is written; the rule's Slope and EndSlope keep their
                // values.
                CurrentRule.StartSlope.Value = val.Value;
            }
        }

        /// <summary>
        /// Sets the value of the end slope entry
        /// </summary>
        /// <param name="val">End slope entry</param>
        public void SetEndSlope(SlopeEntry val)
        {
            // Stored first so that the rebuild below uses the current start slope together with
            // the new end slope.
            m_endSlope.Entry = val;

            if (CurrentRule.VariableSlopeDefinitionEntity != null)
            {
                CurrentRule.VariableSlopeDefinitionEntity.RemoveDistanceAlongSlopeEntity(0);

                CurrentRule.VariableSlopeDefinitionEntity.AddDistanceAlongSlopeEntity(m_startDistance.Entry, m_startSlope.Entry, m_endDistance.Entry, m_endSlope.Entry, m_slopeStyle.Entry);
            }
            else
            {
                // Only the end entry is written; the rule's Slope and StartSlope keep their
                // values.
                CurrentRule.EndSlope.Value = val.Value;
            }
        }

        /// <summary>
        /// Sets the value of the slope reference flag entry
        /// </summary>
        /// <param name="val">Slope reference flag entry</param>
        public void SetSlopeReferencingTargetFlag(BoolEntry val)
        {
            // Builds a new holder and a new BoolEntry instead of updating the old ones, so a
            // holder obtained earlier from SlopeReferencingTarget no longer follows this flag;
            // copying val.Value keeps the caller's entry apart from the holder.
            m_slopeReferencingTarget = new BoolEntryHolder(new BoolEntry(val.Value));
            SlopeReferencingTarget.IsPassive = false;

            // Unlike the other setters, this one accepts a missing rule and then only records the
            // flag; UpdateRule later copies the holder's entry into the new rule.
            if (CurrentRule != null)
                CurrentRule.IsSlopeDefinedForTarget.Value = val.Value;
        }

        /// <summary>
        /// Sets the value of the vertical offset entry
        /// </summary>
        /// <param name="val">Vertical offset entry</param>
        public void SetVerticalOffset(DeltaZEntry val)
        {
            // Writes only the base m_deltaz holder and leaves the rule untouched;
            // UpdateSlopeAndDistanceDefinition copies this value into both offsets under the
            // Constant style, and UpdateRule passes Deltaz.Entry to the rule constructors.
            m_deltaz.Entry = val;
        }

        /// <summary>
        /// Sets the value of the start vertical offset entry
        /// </summary>
        /// <param name="val">Start vertical offset entry</param>
        public void SetStartVerticalOffset(DeltaZEntry val)
        {
            // Stored first so that the rebuild below reads the new start offset.
            m_startVerticalOffset.Entry = val;

            if (CurrentRule.VariableSlopeDefinitionEntity != null)
            {
                CurrentRule.VariableSlopeDefinitionEntity.RemoveDistanceAlongSlopeEntity(0);

                // Index 0 is rebuilt from the start and end vertical offsets instead of from
                // slopes, so in this mode the same entity slot carries offsets.
                CurrentRule.VariableSlopeDefinitionEntity.AddDistanceAlongSlopeEntity(m_startDistance.Entry, m_startVerticalOffset.Entry, m_endDistance.Entry, m_endVerticalOffset.Entry, m_slopeStyle.Entry);
            }
            else
            {
                CurrentRule.StartVerticalOffset.Value = val.Value;
            }
        }

        /// <summary>
        /// Sets the value of the end vertical offset entry
        /// </summary>
        /// <param name="val">End vertical offset entry</param>
        public void SetEndVerticalOffset(DeltaZEntry val)
        {
            // Stored first so that the rebuild below reads the new end offset.
            m_endVerticalOffset.Entry = val;

            if (CurrentRule.VariableSlopeDefinitionEntity != null)
            {
                CurrentRule.VariableSlopeDefinitionEntity.RemoveDistanceAlongSlopeEntity(0);

                CurrentRule.VariableSlopeDefinitionEntity.AddDistanceAlongSlopeEntity(m_startDistance.Entry, m_startVerticalOffset.Entry, m_endDistance.Entry, m_endVerticalOffset.Entry, m_slopeStyle.Entry);
            }
            else
            {
                // Only the end offset entry is written on the rule.
                CurrentRule.EndVerticalOffset.Value = val.Value;
            }
        }

        /// <summary>
        /// Sets the value of the slope style entry
        /// </summary>
        /// <param name="val">Slope style entry</param>
        public void SetSlopeStyle(ComplexSlopeStyle val)
        {
            // Returns early when the style is unchanged, so choosing the same style again rewrites
            // nothing.
            if (val == m_slopeStyle.Entry.Value)
                return;

            // Switching to Constant makes the three slope holders agree: a start slope of 0.02 and
            // an end slope of 0.05 leave m_slope and the end slope both at 0.02.
            if (val == ComplexSlopeStyle.Constant)
            {
                m_slope.Entry.Value = m_startSlope.Entry.Value;
                m_endSlope.Entry.Value = m_startSlope.Entry.Value;
            }

            // Switching to Extension with a variable entity rebuilds index 0 from the start and
            // end slopes; the same style entry object is passed, and it receives the new value
            // only on the line after.
            if (val == ComplexSlopeStyle.Extension && CurrentRule.VariableSlopeDefinitionEntity != null)
            {
                CurrentRule.VariableSlopeDefinitionEntity.RemoveDistanceAlongSlopeEntity(0);

                CurrentRule.VariableSlopeDefinitionEntity.AddDistanceAlongSlopeEntity(m_startDistance.Entry, m_startSlope.Entry, m_endDistance.Entry, m_endSlope.Entry, m_slopeStyle.Entry);
            }

            // The holder is updated before the rule, so both end up with the same style value, and
            // a later call with this style returns early.
            m_slopeStyle.Entry.Value = val;
            CurrentRule.SlopeStyle.Value = m_slopeStyle.Entry.Value;
        }

        /// <summary>
        /// Sets the value of the end length entry
        /// </summary>
        /// <param name="val">End length entry</param>
        public void SetEndLength(DistanceEntry val)
        {
            // The limit is the plan length of the rule's projected 3D reference; a rule must
            // exist.
            var baseLength = CurrentRule.ToProjectReferenceLinearEntity3d.PlanGeometry.Length;
            // With a base length of 100, a val of 120, or one within the near-equal tolerance of
            // 100, becomes 100; val is changed in place.
            if (val.Value > baseLength || ComparisonHelpers.DistancesNearEqual(val.Value, baseLength))
                val.Value = baseLength;

            m_endLength.Entry = val;

            // Recomputes with the end method forced to GivenLength while the slope and start
            // methods stay as they are; that call also caps the end length at the reference length
            // minus the start distance.
            UpdateSlopeAndDistanceDefinition(this.m_slopeDefinitionMethod.Entry.Value, this.m_startDistanceMethod.Entry.Value, DistanceDefinitionMethod.GivenLength);
        }

        /// <summary>
        /// Sets the value of reference element to supplied LinearEntity2dInPlan
        /// </summary>
        /// <param name="element">LinearEntity2dInPlan element</param>
        public void SetReferenceLinearEntity2dInPlan(LinearEntity2dInPlan element)
        {
            // Read by UpdateRule to choose a constructor and by UpdateSlopeAndDistanceDefinition
            // for the reference length.
            m_element2d = element;
        }

        /// <summary>
        /// Sets the value of reference element to supplied LinearEntity3d
        /// </summary>
        /// <param name="element">LinearEntity3d element</param>
        public void SetReferenceLinearEntity3d(LinearEntity3d element)
        {
            // Read by UpdateRule to choose a constructor and, when m_element2d is null, by
            // UpdateSlopeAndDistanceDefinition.
            m_element3d = element;
        }

        /// <summary>
        /// Sets the value of for slope element to supplied LinearEntity2dInPlan
        /// </summary>
        /// <param name="element">LinearEntity2dInPlan element for slope</param>
        public void SetForSlopeLinearEntity2dInPlan(LinearEntity2dInPlan element)
        {
            // Read only by UpdateRule, where it selects the constructors that take a slope
            // element.
            m_element2dForSlope = element;
        }

        /// <summary>
        /// Sets the end distance entry
        /// </summary>
        /// <param name="val">End distance entry</param>
        public override void SetEndDistance(DistanceAlongEntry val)
        {
            // The limit is the base geometry length of the 2D parent of the projected reference,
            // not the plan length that SetEndLength uses.
            var baseLength = CurrentRule.ToProjectReferenceLinearEntity3dParentLinearEntity2dInPlan.BaseGeometry.Length;
            if (val.Value > baseLength || ComparisonHelpers.DistancesNearEqual(val.Value, baseLength))
                val.Value = baseLength;

            // Acts only when the end method is not yet GivenDistance: the rule's distance
            // definition is switched to GivenDistance with val, and the holders are reloaded. When
            // the method is already GivenDistance, val is clamped but not stored here.
            if (m_endDistanceMethod.Entry.Value != DistanceDefinitionMethod.GivenDistance)
            {
                var distanceDefinition = CurrentRule.GetDistanceDefinition();

                distanceDefinition.SetDistanceByEndDistance(val, DistanceDefinitionMethod.GivenDistance);

                // The changed definition is handed back to the rule before SetEntries reads from
                // it.
                CurrentRule.SetDistanceDefinition(distanceDefinition);

                // Reloads the distance, length and method holders from the rule, so, for example,
                // m_endLength matches the new end distance.
                SetEntries();
            }
        }

        /// <summary>
        /// Sets the start distance entry
        /// </summary>
        /// <param name="val">Start distance entry</param>
        public override void SetStartDistance(DistanceAlongEntry val)
        {
            // A negative or near-zero start snaps to 0, so -3 becomes 0; val is changed in place.
            if (val.Value <= 0.0 || ComparisonHelpers.DistancesNearEqual(val.Value, 0.0))
                val.Value = 0.0;

            // Acts only when the start method is not yet GivenDistance, the same way
            // SetEndDistance does.
            if (m_startDistanceMethod.Entry.Value != DistanceDefinitionMethod.GivenDistance)
            {
                DistanceDefinition distanceDefinition;

                if (CurrentRule.VariableSlopeDefinitionEntity != null)
                {
                    // With a variable slope entity, the new definition takes its start from the
                    // first entity's reference start distance rather than from val, and keeps the
                    // rule's end method and end distance.
                    distanceDefinition = new DistanceDefinition(DistanceDefinitionMethod.GivenDistance, CurrentRule.VariableSlopeDefinitionEntity.GetDistanceAlongSlopeEntity(0)
                        .ReferenceStartDistanceAlongEntry,
                        CurrentRule.EndDistanceMethod.Value, CurrentRule.EndDistance);
                }

                else
                {

                    // Without a variable entity, val replaces the start in the rule's current
                    // definition, marked as GivenDistance.
                    distanceDefinition = CurrentRule.GetDistanceDefinition();
                    distanceDefinition.SetDistanceByStartDistance(val, DistanceDefinitionMethod.GivenDistance);
                }

                CurrentRule.SetDistanceDefinition(distanceDefinition);
                // Reloads the holders so that they match the definition just written.
                SetEntries();
            }
        }

        /// <summary>
        /// Updates the rule being reviewed by the controller
        /// </summary>
        public override void UpdateRule()
        {
            // Builds a rule only when none exists; when a rule is already present this method
            // changes nothing.
            if (CurrentRule == null)
            {
                // Filled only on the Extension paths, but passed to every fallback constructor
                // below.
                VariableSlopeDefinitionEntity variableSlopeDefinition = VariableSlopeDefinitionEntity.Create();

                // Under Crossfall with the Linear or Constant style, the rule is built directly
                // from the start and end slope entries; under Extension, only the range is
                // recorded and construction is left to the fallback below.
                if (SlopeDefinitionMethodValue == SlopeDefinitionMethod.Crossfall)
                {
                    if (m_slopeStyle.Entry.Value == ComplexSlopeStyle.Extension)
                    {
                        // This overload records the start distance, end distance and style without
                        // any slope values.
                        variableSlopeDefinition.AddDistanceAlongSlopeEntity(m_startDistance.Entry, m_endDistance.Entry, m_slopeStyle.Entry);
                    }
                    else
                    {
                        CurrentRule = new ProfileByProjectingLinEnt3dSlopeRule(CivilModel, m_element3d, m_element2d, m_element2dForSlope,
                                                                        m_element, SlopeDefnitionMethod.Entry, SlopeStyle.Entry,
                                                                        StartSlope.Entry, EndSlope.Entry, SlopeReferencingTarget.Entry,
                                                                        Deltaz.Entry, ElementPointSelectionOption.Entry, ProfileAdjustmentOption.Entry,
                                                                        CurrentDistanceDefinition, m_factory);
                    }
                }
                else if (SlopeDefinitionMethodValue == SlopeDefinitionMethod.VerticalOffset)
                {
                    if (m_slopeStyle.Entry.Value == ComplexSlopeStyle.Extension)
                    {
                        // Under VerticalOffset with Extension, the range is recorded first so that
                        // the constructor below receives it inside the variable definition,
                        // together with the start and end offsets.
                        variableSlopeDefinition.AddDistanceAlongSlopeEntity(m_startDistance.Entry, m_endDistance.Entry, m_slopeStyle.Entry);

                        CurrentRule = new ProfileByProjectingLinEnt3dSlopeRule(CivilModel, m_element3d, m_element2d, m_element2dForSlope,
                                                                m_element, SlopeDefnitionMethod.Entry, variableSlopeDefinition,
                                                                StartVerticalOffset.Entry, EndVerticalOffset.Entry, Deltaz.Entry,
                                                                 ElementPointSelectionOption.Entry, ProfileAdjustmentOption.Entry, CurrentDistanceDefinition, m_factory);
                    }
                    else
                    {
                        // Under the other styles, the style entry is passed in place of a variable
                        // definition.
                        CurrentRule = new ProfileByProjectingLinEnt3dSlopeRule(CivilModel, m_element3d, m_element2d, m_element2dForSlope,
                                                                        m_element, SlopeDefnitionMethod.Entry, SlopeStyle.Entry,
                                                                        StartVerticalOffset.Entry, EndVerticalOffset.Entry, Deltaz.Entry,
                                                                        ElementPointSelectionOption.Entry, ProfileAdjustmentOption.Entry, CurrentDistanceDefinition, m_factory);
                    }
                }

                // Reached for Crossfall with Extension and for any slope method other than the two
                // above. The constructor depends on which elements are set: with a slope element,
                // it is 2D plus slope when only m_element2d is set, otherwise 3D plus slope;
                // without one, 2D alone or 3D alone. With both 2D and 3D set and no slope element,
                // the 3D constructor is used.
                if (CurrentRule == null)
                {
                    if (m_element2dForSlope != null)
                    {
                        if (m_element2d != null && m_element3d == null)
                        {
                            CurrentRule = new ProfileByProjectingLinEnt3dSlopeRule(CivilModel, m_element2d, m_element2dForSlope,
                                                                m_element, SlopeDefnitionMethod.Entry,
                                                                variableSlopeDefinition, Deltaz.Entry,
                                                                ElementPointSelectionOption.Entry, ProfileAdjustmentOption.Entry,
                                                                CurrentDistanceDefinition, m_factory);
                        }
                        else if (m_element3d != null)
                        {
                            CurrentRule = new ProfileByProjectingLinEnt3dSlopeRule(CivilModel, m_element3d, m_element2dForSlope,
                                                                m_element, SlopeDefnitionMethod.Entry,
                                                                variableSlopeDefinition, Deltaz.Entry,
                                                                ElementPointSelectionOption.Entry, ProfileAdjustmentOption.Entry,
                                                                CurrentDistanceDefinition, m_factory);
                        }
                    }
                    else if (m_element2d != null && m_element3d == null)
                    {
                        CurrentRule = new ProfileByProjectingLinEnt3dSlopeRule(CivilModel, m_element2d,
                                                                m_element, SlopeDefnitionMethod.Entry,
                                                                variableSlopeDefinition, Deltaz.Entry,
                                                                ElementPointSelectionOption.Entry, ProfileAdjustmentOption.Entry,
                                                                CurrentDistanceDefinition, m_factory);
                    }
                    else if (m_element3d != null)
                    {
                        CurrentRule = new ProfileByProjectingLinEnt3dSlopeRule(CivilModel, m_element3d,
                                                                m_element, SlopeDefnitionMethod.Entry,
                                                                variableSlopeDefinition, Deltaz.Entry,
                                                                ElementPointSelectionOption.Entry, ProfileAdjustmentOption.Entry,
                                                                CurrentDistanceDefinition, m_factory);
                    }
                }

                // Assigns the holder's own entry object to the new rule, so the rule and the
                // holder share it; a rule must have been built above.
                CurrentRule.IsSlopeDefinedForTarget = m_slopeReferencingTarget.Entry;
            }
        }

        #endregion

        #region Protected Methods

        /// <summary>
        /// Sets all all entry holders and option entry holders
        /// </summary>
        private void SetEntries()
        {
            // A slope or offset holder is replaced with a shallow copy of the rule's entry only if
            // the holder already exists and the rule has that entry; a null holder is left for
            // InitializeNullEntries, which seeds it from the rule's value. The constructor starts
            // with these holders null and UpdateEntries nulls them first, so this copy applies
            // only in calls from SetStartDistance and SetEndDistance.
            if (m_slope != null && CurrentRule.Slope != null)
                m_slope = new EntryHolder<SlopeEntry>((SlopeEntry)CurrentRule.Slope.ShallowCopy());
            if (m_startSlope != null && CurrentRule.StartSlope != null)
                m_startSlope = new EntryHolder<SlopeEntry>((SlopeEntry)CurrentRule.StartSlope.ShallowCopy());
            if (m_endSlope != null && CurrentRule.EndSlope != null)
                m_endSlope = new EntryHolder<SlopeEntry>((SlopeEntry)CurrentRule.EndSlope.ShallowCopy());

            // Wraps the rule's IsSlopeDefinedForTarget entry itself, with no copy; NullEntries
            // does not clear this field, so the replacement runs on every load.
            if (m_slopeReferencingTarget != null)
                m_slopeReferencingTarget = new BoolEntryHolder(CurrentRule.IsSlopeDefinedForTarget);

            if (m_startVerticalOffset != null && CurrentRule.StartVerticalOffset != null)
                m_startVerticalOffset = new EntryHolder<DeltaZEntry>((DeltaZEntry)CurrentRule.StartVerticalOffset.ShallowCopy());
            if (m_endVerticalOffset != null && CurrentRule.EndVerticalOffset != null)
                m_endVerticalOffset = new EntryHolder<DeltaZEntry>((DeltaZEntry)CurrentRule.EndVerticalOffset.ShallowCopy());

            // The style and method holders wrap the rule's option entries as passed, without the
            // ShallowCopy used for the numeric entries, and they are replaced on every load.
            m_slopeStyle = new OptionEntryHolder<OptionEntry<ComplexSlopeStyle>>(CurrentRule.SlopeStyle);
            m_slopeDefinitionMethod = new OptionEntryHolder<OptionEntry<SlopeDefinitionMethod>>(CurrentRule.SlopeDefnitionMethod);

            // Loaded before the branches below because those branches read both methods.
            m_startDistanceMethod = new OptionEntryHolder<OptionEntry<DistanceDefinitionMethod>>(CurrentRule.StartDistanceMethod);
            m_endDistanceMethod = new OptionEntryHolder<OptionEntry<DistanceDefinitionMethod>>(CurrentRule.EndDistanceMethod);

            // For a GivenDistance end, the end distance is copied and the end length derived: with
            // a start of 20 and an end of 50, the length is 50 when the start method is
            // EntireElement and 30 otherwise.
            if (m_endDistanceMethod.Entry.Value == DistanceDefinitionMethod.GivenDistance)
            {
                m_endDistance = new EntryHolder<DistanceAlongEntry>((DistanceAlongEntry)CurrentRule.EndDistance.ShallowCopy());

                if (m_startDistanceMethod.Entry.Value == DistanceDefinitionMethod.EntireElement)
                {
                    m_endLength = new EntryHolder<DistanceEntry>(new DistanceEntry(CurrentRule.EndDistance.Value));
                }
                else
                {
                    m_endLength = new EntryHolder<DistanceEntry>(new DistanceEntry(CurrentRule.EndDistance.Value - CurrentRule.StartDistance.Value));
                }
            }
            else if (m_endDistanceMethod.Entry.Value == DistanceDefinitionMethod.GivenLength)
            {
                // For a GivenLength end, the length is copied; with an EntireElement start, the
                // end distance is start plus length, so 0 + 30 = 30; otherwise the length value
                // itself becomes the end distance.
                m_endLength = new EntryHolder<DistanceEntry>((DistanceEntry)CurrentRule.EndLength
                    .ShallowCopy());

                if (m_startDistanceMethod.Entry.Value == DistanceDefinitionMethod.EntireElement)
                {
                    m_endDistance = new EntryHolder<DistanceAlongEntry>(new DistanceAlongEntry(
                                                                CurrentRule.StartDistance.Value + CurrentRule.EndLength.Value));
                }
                else
                {
                    m_endDistance = new EntryHolder<DistanceAlongEntry>(new DistanceAlongEntry(CurrentRule.EndLength
                                                                            .Value));
                }
            }
            else
            {
                // For an EntireElement end, the full extended interval length of the 2D parent is
                // converted to a base distance; with no parent, m_endDistance keeps its current
                // holder.
                if (CurrentRule.ToProjectReferenceLinearEntity3dParentLinearEntity2dInPlan != null)
                {
                    m_endDistance = new EntryHolder<DistanceAlongEntry>(new DistanceAlongEntry(
                                                            CurrentRule.ToProjectReferenceLinearEntity3dParentLinearEntity2dInPlan
                                                                .AdjustDistanceAlongThisToDistanceAlongBase(
                                                                    CurrentRule.ToProjectReferenceLinearEntity3dParentLinearEntity2dInPlan
                                                                        .BaseIntervalExtendedGeometry.Length)));
                }


            }

            // For an EntireElement start, the start comes from the first variable entity's
            // reference start when that entity exists, otherwise from the parent's base distance
            // at 0.0; with neither, the holder is left unchanged.
            if (m_startDistanceMethod.Entry.Value == DistanceDefinitionMethod.EntireElement)
            {
                if (CurrentRule.VariableSlopeDefinitionEntity != null)
                    m_startDistance = new EntryHolder<DistanceAlongEntry>(
                        CurrentRule.VariableSlopeDefinitionEntity.GetDistanceAlongSlopeEntity(0).ReferenceStartDistanceAlongEntry);

                else if (CurrentRule.ToProjectReferenceLinearEntity3dParentLinearEntity2dInPlan != null)
                    m_startDistance = new EntryHolder<DistanceAlongEntry>(
                            new DistanceAlongEntry(
                                CurrentRule.ToProjectReferenceLinearEntity3dParentLinearEntity2dInPlan
                                    .AdjustDistanceAlongThisToDistanceAlongBase(0.0)));
            }
            else
            {
                // Any other start method copies the rule's StartDistance.
                m_startDistance = new EntryHolder<DistanceAlongEntry>((DistanceAlongEntry)CurrentRule.StartDistance.ShallowCopy());
            }
        }

        /// <summary>
        /// Starts to fill out entry and option entry holders with defaults as they are null
        /// </summary>
        /// <param name="distance">Null entry default</param>
        /// <param name="direction">Null option entry default</param>
        private void InitializeNullEntries(SignedDistanceEntry distance = null, DirectionEntry direction = null)
        {
            // Each holder is created only when it is null, so values loaded by SetEntries survive.
            // m_slope is seeded from the rule's StartSlope, not from its Slope, and a missing rule
            // or entry gives 0.
            if (m_slope == null)
                m_slope = new EntryHolder<SlopeEntry>(CurrentRule != null ? CurrentRule.StartSlope != null ? new SlopeEntry(CurrentRule.StartSlope.Value) : new SlopeEntry(0) : new SlopeEntry(0));
            if (m_startSlope == null)
                m_startSlope = new EntryHolder<SlopeEntry>(CurrentRule != null ? CurrentRule.StartSlope != null ? new SlopeEntry(CurrentRule.StartSlope.Value) : new SlopeEntry(0) : new SlopeEntry(0));
            if (m_endSlope == null)
                m_endSlope = new EntryHolder<SlopeEntry>(CurrentRule != null ? CurrentRule.EndSlope != null ? new SlopeEntry(CurrentRule.EndSlope.Value) : new SlopeEntry(0) : new SlopeEntry(0));

            // When a rule exists, its IsSlopeDefinedForTarget is read without a null check.
            if (m_slopeReferencingTarget == null)
                m_slopeReferencingTarget = new BoolEntryHolder(new BoolEntry(CurrentRule != null ? CurrentRule.IsSlopeDefinedForTarget.Value : false));

            // Offsets follow the same pattern: the rule's value when present, otherwise 0.
            if (m_startVerticalOffset == null)
                m_startVerticalOffset = new EntryHolder<DeltaZEntry>(CurrentRule != null ? CurrentRule.StartVerticalOffset != null ? new DeltaZEntry(CurrentRule.StartVerticalOffset.Value) : new DeltaZEntry(0) : new DeltaZEntry(0));
            if (m_endVerticalOffset == null)
                m_endVerticalOffset = new EntryHolder<DeltaZEntry>(CurrentRule != null ? CurrentRule.EndVerticalOffset != null ? new DeltaZEntry(CurrentRule.EndVerticalOffset.Value) : new DeltaZEntry(0) : new DeltaZEntry(0));

            if (m_endLength == null)
                m_endLength = new EntryHolder<DistanceEntry>(new DistanceEntry(0));

            // The default style is Linear and the default method is Crossfall; a loaded rule's
            // values replace both in SetEntries.
            if (m_slopeStyle == null)
                m_slopeStyle = new OptionEntryHolder<OptionEntry<ComplexSlopeStyle>>(
                    new OptionEntry<ComplexSlopeStyle>(ComplexSlopeStyle.Linear));

            if (m_slopeDefinitionMethod == null)
                m_slopeDefinitionMethod = new OptionEntryHolder<OptionEntry<SlopeDefinitionMethod>>(
                    new OptionEntry<SlopeDefinitionMethod>(SlopeDefinitionMethod.Crossfall));

            // Distances default to 0.0, which the EntireElement branches of
            // UpdateSlopeAndDistanceDefinition later overwrite.
            if (m_startDistance == null)
                m_startDistance = new EntryHolder<DistanceAlongEntry>(new DistanceAlongEntry(0.0));

            if (m_endDistance == null)
                m_endDistance = new EntryHolder<DistanceAlongEntry>(new DistanceAlongEntry(0.0));

            if (m_endLength == null)
                m_endLength = new EntryHolder<DistanceEntry>(new DistanceEntry(0.0));

            // Both distance methods default to EntireElement, so with no rule the profile spans
            // the whole element.
            if (m_startDistanceMethod == null)
            {
                m_startDistanceMethod = new OptionEntryHolder<OptionEntry<DistanceDefinitionMethod>>(
                    new OptionEntry<DistanceDefinitionMethod>(DistanceDefinitionMethod.EntireElement));
            }
            if (m_endDistanceMethod == null)
            {
                m_endDistanceMethod = new OptionEntryHolder<OptionEntry<DistanceDefinitionMethod>>(
                    new OptionEntry<DistanceDefinitionMethod>(DistanceDefinitionMethod.EntireElement));
            }

            // The base class then fills its own holders, receiving the distance and direction
            // defaults unchanged.
            base.InitializeNullEntries(distance, direction);
        }

        /// <summary>
        /// Sets the edit states for all entry and option entry holders
        /// </summary>
        private void SetPassiveEntries()
        {
            // The final states leave m_slope passive and the start and end slopes, both offsets
            // and the start distance editable. Exactly one of end distance or end length is
            // editable: the end distance for a GivenDistance end, otherwise the end length.
            m_slope.IsPassive = true;
            m_startSlope.IsPassive = false;
            m_endSlope.IsPassive = false;

            m_startVerticalOffset.IsPassive = false;
            m_endVerticalOffset.IsPassive = false;

            m_endLength.IsPassive = false;

            // These three writes make all three passive; the next lines reopen the start distance
            // and one end holder, overriding the earlier write to m_endLength.
            m_startDistance.IsPassive = true;
            m_endDistance.IsPassive = true;
            m_endLength.IsPassive = true;

            m_startDistance.IsPassive = false;
            if (m_endDistanceMethod.Entry.Value == DistanceDefinitionMethod.GivenDistance)
                m_endDistance.IsPassive = false;
            else
                m_endLength.IsPassive = false;

            // The base class sets the states of its own holders after these.
            base.SetPassiveEntries();

            UpdatePassiveEntries();
        }

        /// <summary>
        /// Updates the Passive states for all entry and option entry holders
        /// </summary>
        private void UpdatePassiveEntries()
        {
        }

        /// <summary>
        /// Nulls the entry and option entry holders
        /// </summary>
        private void NullEntries()
        {
            // Only the five slope and offset holders are cleared; m_endLength and the style,
            // method and flag holders keep their objects until SetEntries replaces them.
            m_slope = null;
            m_startSlope = null;
            m_endSlope = null;
            m_startVerticalOffset = null;
            m_endVerticalOffset = null;

            // The base class clears its own holders as well.
            base.NullEntries();
        }

        /// <summary>
        /// Calculates the slope definition without the use of a rule
        /// </summary>
        /// <param name="slopeDefMethod">Slope Definition</param>
        /// <param name="startDefMethod">Start Distance Definition</param>
        /// <param name="endDefMethod">End Distance Definition</param>
        public void UpdateSlopeAndDistanceDefinition(SlopeDefinitionMethod slopeDefMethod, DistanceDefinitionMethod startDefMethod, DistanceDefinitionMethod endDefMethod)
        {
            // The reference geometry is m_element2d's base geometry when it is set, otherwise
            // m_element3d's plan geometry; one of the two must be set for the length checks below.
            LinearElement refGeom = null;
            if (m_element2d != null)
                refGeom = m_element2d.BaseGeometry;
            else if (m_element3d != null)
                refGeom = m_element3d.PlanGeometry;

            // The method holders take the requested methods before any downgrade below, so a
            // method changed to EntireElement inside the switches reaches only distanceDef.
            StartDistanceMethod.Entry.Value = startDefMethod;
            EndDistanceMethod.Entry.Value = endDefMethod;

            // These local definitions receive the normalized entries; the normalization itself is
            // written into the holders.
            SlopeOffsetDefinition slopeOffsetDef = new SlopeOffsetDefinition();
            DistanceDefinition distanceDef = new DistanceDefinition();
            VariableSlopeDefinitionEntity variableSlopeDef = VariableSlopeDefinitionEntity.Create();

            switch (slopeDefMethod)
            {
                case SlopeDefinitionMethod.Crossfall:
                    // Under Constant, m_slope is copied into both ends, so 0.02 becomes the start
                    // and end slope.
                    if (m_slopeStyle.Entry.Value == ComplexSlopeStyle.Constant)
                    {
                        m_startSlope.Entry.Value = m_slope.Entry.Value;
                        m_endSlope.Entry.Value = m_slope.Entry.Value;
                    }

                    slopeOffsetDef.SetVariableOffsetByStartAndEndSlope(m_startSlope.Entry, m_endSlope.Entry);
                    break;

                case SlopeDefinitionMethod.VerticalOffset:
                    // Under Constant, the vertical offset set by SetVerticalOffset is copied into
                    // both ends.
                    if (m_slopeStyle.Entry.Value == ComplexSlopeStyle.Constant)
                    {
                        m_startVerticalOffset.Entry.Value = m_deltaz.Entry.Value;
                        m_endVerticalOffset.Entry.Value = m_deltaz.Entry.Value;
                    }

                    slopeOffsetDef.SetVariableOffsetByStartAndEndOffset(m_startVerticalOffset.Entry, m_endVerticalOffset.Entry);
                    break;
            }

            // A start method with no case below, such as GivenLength, leaves the start distance as
            // it is.
            switch (startDefMethod)
            {
                case DistanceDefinitionMethod.EntireElement:
                    // An EntireElement start always resets to 0.0.
                    m_startDistance.Entry.Value = 0.0;
                    distanceDef.SetDistanceByStartDistance(m_startDistance.Entry, startDefMethod);
                    break;

                case DistanceDefinitionMethod.GivenDistance:
                    // With a reference length of 100, a start of -5, a near-zero start or 120
                    // resets to 0 and is treated as EntireElement, while 40 is kept.
                    if (m_startDistance.Entry.Value < 0 || ComparisonHelpers.DistancesNearEqual(m_startDistance.Entry.Value, 0.0)
                        || m_startDistance.Entry.Value > refGeom.Length)
                    {
                        m_startDistance.Entry.Value = 0.0;
                        startDefMethod = DistanceDefinitionMethod.EntireElement;
                    }

                    distanceDef.SetDistanceByStartDistance(m_startDistance.Entry, startDefMethod);
                    break;
            }

            switch (endDefMethod)
            {
                case DistanceDefinitionMethod.EntireElement:
                    // An EntireElement end takes the full reference length, for example 100.
                    m_endDistance.Entry.Value = refGeom.Length;

                    distanceDef.SetDistanceByEndDistance(m_endDistance.Entry, endDefMethod);
                    break;

                case DistanceDefinitionMethod.GivenLength:
                    // With a length of 100 and a start of 30, an end length of 80 is capped at 70,
                    // while 60 is kept; the lower end is not checked.
                    if (m_endLength.Entry.Value > refGeom.Length - m_startDistance.Entry.Value)
                        m_endLength.Entry.Value = refGeom.Length - m_startDistance.Entry.Value;

                    distanceDef.SetDistanceByEndLength(m_endLength.Entry);
                    break;

                case DistanceDefinitionMethod.GivenDistance:
                    // An end at or beyond the reference length, within tolerance, becomes
                    // EntireElement and is set to that length, so 130 becomes 100, while 80 is
                    // kept.
                    if (m_endDistance.Entry.Value > refGeom.Length || ComparisonHelpers.DistancesNearEqual(m_endDistance.Entry.Value, refGeom.Length))
                    {
                        endDefMethod = DistanceDefinitionMethod.EntireElement;
                        m_endDistance.Entry.Value = refGeom.Length;
                    }

                    distanceDef.SetDistanceByEndDistance(m_endDistance.Entry, endDefMethod);
                    break;
            }
        }
        /// <summary>
        /// Updates all entry and option entry holders
        /// </summary>
        protected override void UpdateEntries()
        {
            // Clears the holders and reloads them from the rule; the finally block recreates any
            // holder that is still null, even if loading throws.
            try
            {
                NullEntries();
                SetEntries();
            }
            finally 
            {
                InitializeNullEntries();
            }

            // Edit states are set only after the holders are loaded successfully, because they
            // depend on the end distance method just read.
            SetPassiveEntries();
        }
        #endregion
    }
}
