/*
 * Holds the editable entries of a rule that places a profile at an offset from a reference profile
 * element: offsets, distances along, end length, ratio and option choices. It turns edits to them
 * into offset and distance definitions on the current rule. The default constructor starts from
 * default values with every value entry active. The rule-based constructor copies values out of an
 * existing rule (SetEntries), fills any holder still null (InitializeNullEntries), then picks
 * which entries are derived rather than typed (SetPassiveEntries, which ends in
 * UpdatePassiveEntries). The public setters choose between single, variable and offset-and-ratio
 * definitions and either reshape the rule in place or rebuild it through
 * UpdateOffsetAndDistanceDefinition. Most setters finish with UpdateRatio. SetCurrentRuleMirror
 * and UpdateOffsetAndDistanceDefinition share the m_mirror flag, so a mirrored rule is replaced by
 * the next full update.
 */
using System;

using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.LinearGeometry;

namespace Bentley.RalmeNo.GeometryModel
{
      /// <summary>
      /// Controller for one ProfileElemToProfileElemVariableOffsetRule. Every setter below reads
      /// and writes the shared entry holders, so the value of one entry can change what another
      /// setter does.
      /// </summary>
      public class ProfileElemToProfileElemVariableOffsetRuleController : GeometricRuleController<ProfileElemToProfileElemVariableOffsetRule>,
     IProfileEntityRuleControler
    {
        /// <summary>
        /// The integer values matter: SetPlacementMethod takes an int and matches it against these
        /// values through casts.
        /// </summary>
        public enum PlacementMethod
        {
            SingleOffset = 0,  // same offset value at the start and end of the profile.
            VariableOffset = 1,  // different offset value at the start and end of the profile.
            OffsetAndRatio = 2, // define the profile with offset value at the start and ratio. 
        }

        /// <summary>
        /// Set only by SetCurrentRuleMirror. While true, the next UpdateOffsetAndDistanceDefinition
        /// builds a new rule instead of updating the existing one, skips SetPlacementMethod, and
        /// clears the flag.
        /// </summary>
        private bool m_mirror;
        /// <summary>
        /// Cached end distance minus start distance. It is recomputed only in UpdatePassiveEntries
        /// and reset to 0 by InitializeNullEntries, so it can lag behind edits made between those
        /// calls.
        /// </summary>
        private double m_lengthAlong;
        /// <summary>
        /// In OffsetAndRatio mode this is an input. In VariableOffset mode UpdateRatio and
        /// UpdatePassiveEntries overwrite it with distance change divided by offset change.
        /// Single-offset modes reset it to 0.
        /// </summary>
        private EntryHolder<RatioEntry> m_ratio = null;
        /// <summary>
        /// Used only by the UnsignedSingleOffset method, together with m_offsetSide, when an offset
        /// definition is built in UpdateOffsetAndDistanceDefinition.
        /// </summary>
        private EntryHolder<DeltaZEntry> m_unsignedOffset = null;
        /// <summary>
        /// The single offset value. It also seeds start and end offsets when a switch to variable
        /// offset finds them missing.
        /// </summary>
        private EntryHolder<DeltaZEntry> m_offset = null;
        /// <summary>
        /// Start and end offsets drive VariableOffset. OffsetAndRatio uses the start offset plus
        /// the ratio, and the end offset is derived from them. When a SingleOffset rule is loaded,
        /// both are set to the single value so a later switch starts flat.
        /// </summary>
        private EntryHolder<DeltaZEntry> m_startOffset = null;
        private EntryHolder<DeltaZEntry> m_endOffset = null;
        /// <summary>
        /// Start and end positions along the reference element. They are clamped against the
        /// element's BaseGeometry length in SetEndDistance and UpdateOffsetAndDistanceDefinition.
        /// </summary>
        private EntryHolder<DistanceAlongEntry> m_startDistance = null;
        private EntryHolder<DistanceAlongEntry> m_endDistance = null;
        /// <summary>
        /// Alternative to the end distance when the end method is GivenLength. SetEndDistance and
        /// SetEndLength flip IsPassive on this and m_endDistance so only one of the pair is typed
        /// at a time.
        /// </summary>
        private EntryHolder<DistanceEntry> m_endLength = null;
        /// <summary>
        /// Created lazily through PointEntryHolder.CreateIfUndefined. UpdatePassiveEntries fills
        /// them with the target element's start and end coordinates.
        /// </summary>
        private PointEntryHolder m_startPoint = null;
        private PointEntryHolder m_endPoint = null;
        private OptionEntryHolder<OptionEntry<OffsetSide>> m_offsetSide = null;
        /// <summary>
        /// Follows m_offsetMethod for the three placement choices. SetEntries derives it from the
        /// loaded rule's offset method rather than storing it separately.
        /// </summary>
        private OptionEntryHolder<OptionEntry<PlacementMethod>> m_placementMethod = null;
        /// <summary>
        /// The offset definition method this controller currently works in. Most branching in the
        /// setters tests this value, the rule's own OffsetMethod, or both.
        /// </summary>
        private OptionEntryHolder<OptionEntry<OffsetDefinitionMethod>> m_offsetMethod = null;
        /// <summary>
        /// How the start and end are located: EntireElement, GivenDistance or, for the end only in
        /// this code, GivenLength.
        /// </summary>
        private OptionEntryHolder<OptionEntry<DistanceDefinitionMethod>> m_startDistanceMethod = null;
        private OptionEntryHolder<OptionEntry<DistanceDefinitionMethod>> m_endDistanceMethod = null;
        /// <summary>
        /// Stored and returned only. No shown method uses these constraints in building a rule.
        /// </summary>
        private PointEntity2d m_startPointConstraint;
        private PointEntity2d m_endPointConstraint;
        /// <summary>
        /// The profile the rule is built on. Element returns it, and its BaseGeometry length bounds
        /// every distance clamp. It must be set before any distance setter runs.
        /// </summary>
        private ProfileEntity m_refElement = null;
        /// <summary>
        /// Offset method recorded at the end of the last SetEntries. UpdateEntries compares against
        /// it to decide whether the entries must be reloaded.
        /// </summary>
        private OffsetDefinitionMethod m_method;
        /// <summary>
        /// Set by the rule-based constructor or SetLongSectionSpace and returned by GeometricSpace.
        /// </summary>
        private SectionSpace m_geometricSpace = null;
        /// <summary>
        /// Passed to every rule this controller constructs, in SetCurrentRuleMirror and
        /// UpdateOffsetAndDistanceDefinition.
        /// </summary>
        private BaseProfileEntityFactory m_factory = null;
        /// <summary>
        /// Choice of alternate solution. Its entry is handed to each newly built rule, and
        /// SetPassiveEntries always leaves it active.
        /// </summary>
        private OptionEntryHolder<OptionEntry<ReverseSolution>> m_reverseSolution = null;

        /// <summary>
        /// No rule is loaded here. Entries get their defaults and are all made active, so the first
        /// full UpdateOffsetAndDistanceDefinition call creates the rule when CurrentRule is still
        /// null.
        /// </summary>
        public ProfileElemToProfileElemVariableOffsetRuleController()
        {
            InitializeNullEntries();
            InitEntries();
        }

        /// <summary>
        /// Constructor intended for creating a rule controller for a pre-existing rule
        /// </summary>
        /// <param name="rule"></param>
        public ProfileElemToProfileElemVariableOffsetRuleController(IObjectTracker objectSpace, ProfileElemToProfileElemVariableOffsetRule rule)
            : base(objectSpace, rule)
        {
            // The as cast yields null when the rule's target space is not a LongSectionSpace,
            // leaving GeometricSpace null.
            m_geometricSpace = rule.TargetTwoDSpace as Bentley.RalmeNo.GeometryModel.LongSectionSpace;
            // SetEntries may stop early (the unsigned branch returns) or throw partway. The
            // finally block still creates every holder left null, so later code never meets a
            // missing holder. An exception still propagates and skips SetPassiveEntries.
            try
            {
                SetEntries();
            }
            finally
            {
                InitializeNullEntries();
            }
            // Runs only after all holders exist, because it flips IsPassive on each one and then
            // derives passive values.
            SetPassiveEntries();
        }

        /// <summary>
        /// Public entry for installing the controller into an object space and civil model. The
        /// work is done by the inherited InstallInternal.
        /// </summary>
        public void Install(Bentley.RalmeNo.Objects.IObjectTracker objectSpace, CivilModel civilModel)
        {
            this.InstallInternal(objectSpace, civilModel);
        }

        #region Entries

        /// <summary>
        /// An offset value which is measured from the back of the linear element horizontal (Z value as viewed from the reference point or start point, looking down the direction of travel).
        /// </summary>
        public EntryHolder<DeltaZEntry> UnsignedOffset
        {
            get
            {
                return m_unsignedOffset;
            }
        }


        /// <summary>
        /// Offset value measured in the Z direction from the linear geometry’s horizontal linestring.
        /// </summary>
        public EntryHolder<DeltaZEntry> Offset
        {
            get
            {
                return m_offset;
            }
        }

        /// <summary>
        /// The offset in the Z direction from the horizontal linestring at the start of the profile.
        /// </summary>
        public EntryHolder<DeltaZEntry> StartOffset
        {
            get
            {
                return m_startOffset;
            }
        }

        /// <summary>
        /// The offset in the Z direction from the horizontal linestring at the end of the profile.
        /// </summary>
        public EntryHolder<DeltaZEntry> EndOffset
        {
            get
            {
                return m_endOffset;
            }
        }

        /// <summary>
        /// Distance along the horizontal linear element representing the start of the profile.
        /// </summary>
        public EntryHolder<DistanceAlongEntry> StartDistance
        {
            get
            {
                return m_startDistance;
            }
        }

        /// <summary>
        /// Distance along the horizontal linear element representing the end of the profile.
        /// </summary>
        public EntryHolder<DistanceAlongEntry> EndDistance
        {
            get
            {
                return m_endDistance;
            }
        }

        /// <summary>
        /// Length from profile start to parsed end position.
        /// </summary>
        public EntryHolder<DistanceEntry> EndLength
        {
            get
            {
                return m_endLength;
            }
        }

        /// <summary>
        /// ratio value = (offsetEnd-offsetStart)/”long axis” where “long axis” is typically the distance along the long section linestring (i.e. grade).
        /// </summary>
        public EntryHolder<RatioEntry> Ratio
        {
            get
            {
                return m_ratio;
            }
        }

        /// <summary>
        /// The holder itself, for callers that bind to the option entry.
        /// OffsetDefinitionMethodValue below reads only its current value.
        /// </summary>
        public OptionEntryHolder<OptionEntry<OffsetDefinitionMethod>> OffsetMethod
        {
            get
            {
                return m_offsetMethod;
            }
        }

        public OptionEntryHolder<OptionEntry<OffsetSide>> OffsetSideMethod
        {
            get
            {
                return m_offsetSide;
            }
        }

        /// <summary>
        /// Shortcut to the current offset method value. It reads the same entry that most setters
        /// branch on.
        /// </summary>
        public OffsetDefinitionMethod OffsetDefinitionMethodValue
        {
            get
            {
                return m_offsetMethod.Entry.Value;
            }
        }

        public OptionEntryHolder<OptionEntry<DistanceDefinitionMethod>> StartDistanceMethod
        {
            get
            {
                return m_startDistanceMethod;
            }
        }

        /// <summary>
        /// Shortcut to the start distance method value.
        /// </summary>
        public DistanceDefinitionMethod StartDistanceDefinitionMethodValue
        {
            get
            {
                return m_startDistanceMethod.Entry.Value;
            }
        }

        public OptionEntryHolder<OptionEntry<DistanceDefinitionMethod>> EndDistanceMethod
        {
            get
            {
                return m_endDistanceMethod;
            }
        }

        /// <summary>
        /// Shortcut to the end distance method value.
        /// </summary>
        public DistanceDefinitionMethod EndDistanceDefinitionMethodValue
        {
            get
            {
                return m_endDistanceMethod.Entry.Value;
            }
        }

        /// <summary>
        /// Returns the cached value from the last UpdatePassiveEntries call, not a fresh difference
        /// of the distance entries.
        /// </summary>
        public double LengthALong
        {
            get
            {
                return m_lengthAlong;
            }
        }

        /// <summary>
        /// Creates the holder on first access, so this never returns null even before
        /// InitializeNullEntries has run.
        /// </summary>
        public PointEntryHolder StartPoint
        {
            get
            {
                PointEntryHolder.CreateIfUndefined(ref m_startPoint, this);
                return m_startPoint;
            }
        }

        /// <summary>
        /// Same lazy creation as StartPoint, for the end point.
        /// </summary>
        public PointEntryHolder EndPoint
        {
            get
            {
                PointEntryHolder.CreateIfUndefined(ref m_endPoint, this);
                return m_endPoint;
            }
        }

        #region new variable offset enhancement entries

        /// <summary>
        /// The setter writes only the option entry. Unlike SetPlacementMethod, it leaves the rule's
        /// offset definition and m_offsetMethod unchanged.
        /// </summary>
        public PlacementMethod Method
        {
            get
            {
                return m_placementMethod.Entry.Value;
            }
            set
            {
                m_placementMethod.Entry.Value = value;
            }
        }

        /// <summary>
        /// The holder behind Method, for callers that bind to the option entry.
        /// </summary>
        public OptionEntryHolder<OptionEntry<PlacementMethod>> PlacementMethodOption
        {
            get
            {
                return m_placementMethod;
            }
        }

        /// <summary>
        /// true selects EntireElement and false selects GivenDistance. Only the option changes; the
        /// rule is not updated until a later definition update.
        /// </summary>
        public void SetStartDistanceMethodByEntireElementToggle(bool value)
        {
            if (value == true)
            {
                m_startDistanceMethod.Entry.Value = DistanceDefinitionMethod.EntireElement;
            }
            else
            {
                m_startDistanceMethod.Entry.Value = DistanceDefinitionMethod.GivenDistance;
            }
        }

        /// <summary>
        /// Same toggle as the start version, applied to the end distance method.
        /// </summary>
        public void SetEndDistanceMethodByEntireElementToggle(bool value)
        {
            if (value == true)
            {
                m_endDistanceMethod.Entry.Value = DistanceDefinitionMethod.EntireElement;
            }
            else
            {
                m_endDistanceMethod.Entry.Value = DistanceDefinitionMethod.GivenDistance;
            }
        }

        /// <summary>
        /// Builds a fresh DistanceDefinition on each read from the current entries and methods. For
        /// GivenLength it also applies the end length. When that entry is passive, this getter
        /// first overwrites it with ratio times offset change. Example: ratio 0.5, start offset 1,
        /// end offset 3 gives an end length of 0.5 * 2 = 1.0.
        /// </summary>
        public DistanceDefinition CurrentDistanceDefinition
        {
            get
            {
                DistanceDefinition distDef = new DistanceDefinition();

                distDef.SetDistanceByStartDistance(m_startDistance.Entry, m_startDistanceMethod.Entry.Value);
                distDef.SetDistanceByEndDistance(m_endDistance.Entry, m_endDistanceMethod.Entry.Value);

                if (m_endDistanceMethod.Entry.Value == DistanceDefinitionMethod.GivenLength)
                {
                    if (!m_endLength.IsPassive)
                    {
                        distDef.SetDistanceByEndLength(m_endLength.Entry);
                    }
                    else
                    {
                        m_endLength.Entry.Value = m_ratio.Entry.Value.DecimalRatio * (m_endOffset.Entry.Value - m_startOffset.Entry.Value);
                        distDef.SetDistanceByEndLength(m_endLength.Entry);
                    }


                }

                return distDef;
            }
        }

        /// <summary>
        /// Only stores the point. The matching getter returns it unchanged.
        /// </summary>
        public void SetStartPointConstraint(PointEntity2d pointConstraint)
        {
            m_startPointConstraint = pointConstraint;
        }

        public PointEntity2d StartPointConstraint
        {
            get
            {
                return m_startPointConstraint;
            }
        }


        /// <summary>
        /// Only stores the point. The matching getter returns it unchanged.
        /// </summary>
        public void SetEndPointConstraint(PointEntity2d pointConstraint)
        {
            m_endPointConstraint = pointConstraint;
        }

        public PointEntity2d EndPointConstraint
        {
            get
            {
                return m_endPointConstraint;
            }
        }



        /// <summary>
        /// Exposes the reverse-solution option. Its entry is passed into every rule constructed by
        /// this controller.
        /// </summary>
        public OptionEntryHolder<OptionEntry<ReverseSolution>> ReversSolution
        {
            get
            {
                return m_reverseSolution;
            }
        }
        #endregion

        #endregion Entries

        // This function is called in the linearelementmanipulationtool. It is used if this rule is being used in the context of a compound profile element.
        public void SetLongSectionSpace(Bentley.RalmeNo.GeometryModel.LongSectionSpace longSectionSpace, BaseProfileEntityFactory factory)
        {
            // The existing comment gives the calling context. The factory chosen here is the one
            // later passed to newly built rules.
            m_geometricSpace = longSectionSpace;
            // A null factory means the space supplies its own profile entity factory.
            if (factory == null)
            {
                m_factory = m_geometricSpace.GetProfileEntityFactory();
            }
            else
            {
                m_factory = factory;
            }
        }

        /// <summary>
        /// choose a placement method. The type of method selects how the offset for a profile is defined.
        /// </summary>
        /// <param name="value">an integer value that determines whach placement method to choose</param>
        public void SetPlacementMethod(int value)
        {
            // Order matters in each case. The Change helper runs first because it inspects
            // CurrentRule.OffsetMethod, which still holds the old method. Then both option entries
            // are set, and the ratio is refreshed for the two variable modes. Those helpers
            // dereference CurrentRule, so a rule must already exist. Integers that match no
            // PlacementMethod value are ignored. Example: SetPlacementMethod(2) selects
            // OffsetAndRatio.
            switch (value)
            {
                case (int)PlacementMethod.SingleOffset:
                    // GivenDistance at both ends is used only if the rule currently lacks distance
                    // data. Otherwise the helper keeps the rule's existing distance definition.
                    this.ChangeOffsetAndDistanceDefinitionToSingleOffset(DistanceDefinitionMethod.GivenDistance, DistanceDefinitionMethod.GivenDistance);
                    m_placementMethod.Entry.Value = PlacementMethod.SingleOffset;
                    m_offsetMethod.Entry.Value = OffsetDefinitionMethod.SingleOffset;
                    break;
                case (int)PlacementMethod.OffsetAndRatio:
                    this.ChangeOffsetAndDistanceDefinitionToOffsetAndRatio();
                    m_placementMethod.Entry.Value = PlacementMethod.OffsetAndRatio;
                    m_offsetMethod.Entry.Value = OffsetDefinitionMethod.OffsetAndRatio;
                    // Keeps the stored ratio under OffsetAndRatio, because UpdateRatio reads it
                    // back instead of deriving it.
                    this.UpdateRatio();
                    break;
                case (int)PlacementMethod.VariableOffset:
                    this.ChangeOffsetAndDistanceDefinitionToVariableOffset(DistanceDefinitionMethod.GivenDistance, DistanceDefinitionMethod.GivenDistance);
                    m_placementMethod.Entry.Value = PlacementMethod.VariableOffset;
                    m_offsetMethod.Entry.Value = OffsetDefinitionMethod.VariableOffset;
                    // Derives the ratio from the current distance and offset spans, now that the
                    // method is VariableOffset.
                    this.UpdateRatio();
                    break;
                default:
                    break;
            }
        }

        /// <summary>
        /// The new value is only compared with the current end offset; storing it is left to the
        /// entry binding. Equal start and end offsets collapse the rule to a single offset, and
        /// unequal ones promote a single-offset rule to variable. Example: end offset 2.0 with val
        /// 2.0 stays or becomes single; val 2.5 from single becomes variable. The comparison is an
        /// exact double equality.
        /// </summary>
        public void SetStartOffset(DeltaZEntry val)
        {
            bool isSlopeBy2d = false;

            // When the start offset is driven by an OffsetParameterByLinearEntity2dRule, the
            // method is left alone and only the ratio is refreshed.
            if ((m_startOffset.Entry.Parameter != null) && (m_startOffset.Entry.Parameter.Rule != null))
            {
                if ((m_startOffset.Entry.Parameter.Rule as OffsetParameterByLinearEntity2dRule) != null)
                {
                    isSlopeBy2d = true;
                }
            }
            if (!isSlopeBy2d)
            {
                if (m_offsetMethod.Entry.Value == OffsetDefinitionMethod.SingleOffset)
                {

                    if (m_endOffset.Entry.Value == val.Value)
                    {
                        this.ChangeOffsetAndDistanceDefinitionToSingleOffset(m_startDistanceMethod.Entry.Value, m_endDistanceMethod.Entry.Value);
                    }
                    else
                    {
                        this.ChangeOffsetAndDistanceDefinitionToVariableOffset(m_startDistanceMethod.Entry.Value, m_endDistanceMethod.Entry.Value);
                    }

                }
                else if (CurrentRule.OffsetMethod.Value == OffsetDefinitionMethod.SingleOffset)
                {
                    if (m_endOffset.Entry.Value == val.Value)
                    {
                        this.ChangeOffsetAndDistanceDefinitionToSingleOffset(m_startDistanceMethod.Entry.Value, m_endDistanceMethod.Entry.Value);
                    }
                    else
                    {
                        this.ChangeOffsetAndDistanceDefinitionToVariableOffset(m_startDistanceMethod.Entry.Value, m_endDistanceMethod.Entry.Value);
                    }

                }
                else if (m_endOffset.Entry.Value == val.Value)
                {
                    this.ChangeOffsetAndDistanceDefinitionToSingleOffset(m_startDistanceMethod.Entry.Value, m_endDistanceMethod.Entry.Value);
                }
            }
            // Runs on every path, including the slope-driven one, so the derived ratio follows the
            // offsets.
            UpdateRatio();
        }

        /// <summary>
        /// The argument is not read. The call only switches a variable or offset-and-ratio rule
        /// back to a single offset, keeping the current distance methods, then recomputes the
        /// ratio.
        /// </summary>
        public void SetSingleOffset(DeltaZEntry val)
        {
            this.ChangeOffsetAndDistanceDefinitionToSingleOffset(m_startDistanceMethod.Entry.Value, m_endDistanceMethod.Entry.Value);
            UpdateRatio();
        }

        /// <summary>
        /// Same as SetSingleOffset: the argument is not read, and only the definition switch and
        /// the ratio refresh happen.
        /// </summary>
        public void SetUnsignedSingleOffset(DeltaZEntry val)
        {
            this.ChangeOffsetAndDistanceDefinitionToSingleOffset(m_startDistanceMethod.Entry.Value, m_endDistanceMethod.Entry.Value);
            UpdateRatio();
        }

        /// <summary>
        /// Mirrors SetStartOffset for the end value, comparing it against the current start offset.
        /// The slope check also reads the start offset entry's parameter. In the SingleOffset and
        /// OffsetAndRatio branches, equal ends give a single offset and unequal ends give a
        /// variable one. In the last branch only a match acts.
        /// </summary>
        public void SetEndOffset(DeltaZEntry val)
        {
            bool isSlopeBy2d = false;

            if ((m_startOffset.Entry.Parameter != null) && (m_startOffset.Entry.Parameter.Rule != null))
            {
                if ((m_startOffset.Entry.Parameter.Rule as OffsetParameterByLinearEntity2dRule) != null)
                {
                    isSlopeBy2d = true;
                }
            }
            if (m_offsetMethod.Entry.Value == OffsetDefinitionMethod.SingleOffset)
            {
                if (!isSlopeBy2d)
                {
                    if (m_startOffset.Entry.Value == val.Value)
                    {
                        this.ChangeOffsetAndDistanceDefinitionToSingleOffset(m_startDistanceMethod.Entry.Value, m_endDistanceMethod.Entry.Value);
                    }
                    else
                    {
                        this.ChangeOffsetAndDistanceDefinitionToVariableOffset(m_startDistanceMethod.Entry.Value, m_endDistanceMethod.Entry.Value);
                    }
                }
            }
            else if (CurrentRule.OffsetMethod.Value == OffsetDefinitionMethod.SingleOffset)
            {
                if (!isSlopeBy2d)
                {
                    if (m_startOffset.Entry.Value == val.Value)
                    {
                        this.ChangeOffsetAndDistanceDefinitionToSingleOffset(m_startDistanceMethod.Entry.Value, m_endDistanceMethod.Entry.Value);
                    }
                    else
                    {
                        this.ChangeOffsetAndDistanceDefinitionToVariableOffset(m_startDistanceMethod.Entry.Value, m_endDistanceMethod.Entry.Value);
                    }
                }
            }
            else if (m_offsetMethod.Entry.Value == OffsetDefinitionMethod.OffsetAndRatio)
            {
                if (!isSlopeBy2d)
                {
                    if (m_startOffset.Entry.Value == val.Value)
                    {
                        this.ChangeOffsetAndDistanceDefinitionToSingleOffset(m_startDistanceMethod.Entry.Value, m_endDistanceMethod.Entry.Value);
                    }
                    else
                    {
                        this.ChangeOffsetAndDistanceDefinitionToVariableOffset(m_startDistanceMethod.Entry.Value, m_endDistanceMethod.Entry.Value);
                    }
                }
            }
            else if (CurrentRule.OffsetMethod.Value == OffsetDefinitionMethod.OffsetAndRatio)
            {
                if (!isSlopeBy2d)
                {
                    if (m_startOffset.Entry.Value == val.Value)
                    {
                        this.ChangeOffsetAndDistanceDefinitionToSingleOffset(m_startDistanceMethod.Entry.Value, m_endDistanceMethod.Entry.Value);
                    }
                    else
                    {
                        this.ChangeOffsetAndDistanceDefinitionToVariableOffset(m_startDistanceMethod.Entry.Value, m_endDistanceMethod.Entry.Value);
                    }
                }
            }
            else
            {
                // Reached for VariableOffset or UnsignedSingleOffset. Only matching ends trigger
                // the collapse to a single offset.
                if (!isSlopeBy2d)
                {
                    if (m_startOffset.Entry.Value == val.Value)
                    {
                        this.ChangeOffsetAndDistanceDefinitionToSingleOffset(m_startDistanceMethod.Entry.Value, m_endDistanceMethod.Entry.Value);
                    }
                }


            }
            UpdateRatio();
        }

        /// <summary>
        /// A start at or below zero under GivenDistance, or near zero under any method, is snapped
        /// to 0 and turned into EntireElement. Example: -3 becomes 0 with EntireElement. A value of
        /// 5 keeps GivenDistance, and UpdateOffsetAndDistanceDefinition still resets it if it lies
        /// beyond the element length.
        /// </summary>
        public void SetStartDistance(DistanceAlongEntry val)
        {
            if ((m_startDistanceMethod.Entry.Value == DistanceDefinitionMethod.GivenDistance && val.Value <= 0.0) || (LinearGeometry.ComparisonHelpers.DistancesNearEqual(val.Value, 0.0)))
            {
                val.Value = 0.0;
                // The full update reads m_startDistance rather than val, and it rebuilds or
                // replaces the rule's definitions.
                UpdateOffsetAndDistanceDefinition(m_offsetMethod.Entry.Value, DistanceDefinitionMethod.EntireElement, m_endDistanceMethod.Entry.Value);
            }
            else
            {
                UpdateOffsetAndDistanceDefinition(m_offsetMethod.Entry.Value, DistanceDefinitionMethod.GivenDistance, m_endDistanceMethod.Entry.Value);
            }
            UpdateRatio();
        }

        /// <summary>
        /// Typing an end distance makes it the driving value and demotes the end length to derived.
        /// This pairing decides which branch UpdatePassiveEntries and CurrentDistanceDefinition
        /// use.
        /// </summary>
        public void SetEndDistance(DistanceAlongEntry val)
        {
            m_endLength.IsPassive = true;
            m_endDistance.IsPassive = false;
            // Clamp to the element length, treating near-equal as equal so rounding noise doesn't
            // leave a tiny gap. Example: with length 100, an input of 100.0000001 becomes 100.
            if (val.Value > this.Element.BaseGeometry.Length ||
                LinearGeometry.ComparisonHelpers.DistancesNearEqual(val.Value, this.Element.BaseGeometry.Length))
            {
                val.Value = this.Element.BaseGeometry.Length;
            }
            // Only an end already in GivenDistance mode that reaches the end becomes EntireElement
            // here. Other methods go through the else branch, where
            // UpdateOffsetAndDistanceDefinition's own GivenDistance case can still convert a
            // full-length value.
            if (m_endDistanceMethod.Entry.Value == DistanceDefinitionMethod.GivenDistance && val.Value >= this.Element.BaseGeometry.Length)
            {
                val.Value = this.Element.BaseGeometry.Length;
                UpdateOffsetAndDistanceDefinition(m_offsetMethod.Entry.Value, m_startDistanceMethod.Entry.Value, DistanceDefinitionMethod.EntireElement);
            }
            else
            {
                this.UpdateOffsetAndDistanceDefinition(m_offsetMethod.Entry.Value, m_startDistanceMethod.Entry.Value, DistanceDefinitionMethod.GivenDistance);
            }
            this.UpdateRatio();
        }

        /// <summary>
        /// The inverse of SetEndDistance: the length drives and the end distance is derived. The
        /// length is clamped to the element length here. UpdateOffsetAndDistanceDefinition then
        /// clamps it again to the length left after the start. Example: length 100, start 30, input
        /// 90 passes here but becomes 70 there.
        /// </summary>
        public void SetEndLength(DistanceEntry val)
        {
            m_endLength.IsPassive = false;
            m_endDistance.IsPassive = true;
            if (val.Value > this.Element.BaseGeometry.Length ||
                LinearGeometry.ComparisonHelpers.DistancesNearEqual(val.Value, this.Element.BaseGeometry.Length))
            {
                val.Value = this.Element.BaseGeometry.Length;
            }

            // Always switches the end method to GivenLength, whatever method was set before.
            this.UpdateOffsetAndDistanceDefinition(m_offsetMethod.Entry.Value, m_startDistanceMethod.Entry.Value, DistanceDefinitionMethod.GivenLength);
            this.UpdateRatio();
        }

        /// <summary>
        /// A zero ratio is ignored. For a non-zero one, the end offset is recomputed from the Ratio
        /// entry, not from val's own fields, and the rule is then switched to offset-and-ratio. The
        /// switch only happens if the rule is currently single or variable.
        /// </summary>
        public void SetRatio(RatioEntry val)
        {

            if (System.Math.Abs(val.Value.DecimalRatio) > 0.0)
            {
                this.UpdateEndOffsetToRatio();
                this.ChangeOffsetAndDistanceDefinitionToOffsetAndRatio();
            }

        }

        /// <summary>
        /// Set the profile in which to create the rule. 
        /// 
        /// </summary>
        /// <param name="element"></param>
        public void SetElement(ProfileEntity element)
        {
            m_refElement = element;
        }

        /// <summary>
        /// Replaces CurrentRule with one whose offsets and ratio are sign-flipped, for the other
        /// side of the reference. Distance entries are deep-copied so the new rule does not share
        /// them with this controller; the end length entry is passed as is. Example: a single
        /// offset of 1.5 becomes -1.5. An UnsignedSingleOffset method hits the default case and
        /// adds no offset.
        /// </summary>
        public void SetCurrentRuleMirror(OffsetDefinitionMethod offsetDefMethod, DistanceDefinitionMethod startDefMethod, DistanceDefinitionMethod endDefMethod)
        {
            ProfileOffsetDefinition offsetDef = new ProfileOffsetDefinition();
            DistanceDefinition distDef = new DistanceDefinition(startDefMethod, m_startDistance.Entry.DeepCopy() as DistanceAlongEntry, endDefMethod, m_endDistance.Entry.DeepCopy() as DistanceAlongEntry);
            if (endDefMethod == DistanceDefinitionMethod.GivenLength)
            {
                distDef.SetDistanceByEndLength(m_endLength.Entry);
            }
            switch (offsetDefMethod)
            {
                case OffsetDefinitionMethod.SingleOffset:
                    DeltaZEntry singleOffset = new DeltaZEntry(-1.0 * m_offset.Entry.Value);
                    offsetDef.SetSingleOffset(singleOffset);
                    break;
                case OffsetDefinitionMethod.VariableOffset:
                    DeltaZEntry startOffset = new DeltaZEntry(-1.0 * m_startOffset.Entry.Value);
                    DeltaZEntry endOffset = new DeltaZEntry(-1.0 * m_endOffset.Entry.Value);
                    offsetDef.SetVariableOffsetByStartAndEndOffset(startOffset, endOffset);
                    break;
                case OffsetDefinitionMethod.OffsetAndRatio:
                    startOffset = new DeltaZEntry(-1.0 * m_startOffset.Entry.Value);
                    RatioEntry ratio = new RatioEntry(new Ratio(-m_ratio.Entry.Value.DecimalRatio));
                    offsetDef.SetStartOffsetAndRatio(startOffset, ratio);
                    break;
                default:
                    break;
            }
            CurrentRule = new ProfileElemToProfileElemVariableOffsetRule(CivilModel, Element, offsetDef, distDef, ReversSolution.Entry, m_factory);
            // Tells the next UpdateOffsetAndDistanceDefinition to build a fresh rule once more and
            // to skip SetPlacementMethod.
            m_mirror = true;
        }


        /// <summary>
        /// Creates only holders that are still null, so values loaded by SetEntries survive.
        /// Defaults: ReverseSolution.False, SingleOffset placement and offset method, zero offsets,
        /// distances and end length, EntireElement at both ends, a ratio of 0 and the Left side.
        /// m_lengthAlong is reset on every call.
        /// </summary>
        private void InitializeNullEntries()
        {
            if (m_reverseSolution == null)
            {
                m_reverseSolution = new OptionEntryHolder<OptionEntry<ReverseSolution>>(new OptionEntry<ReverseSolution>(ReverseSolution.False));

            }
            if (m_placementMethod == null)
            {
                m_placementMethod = new OptionEntryHolder<OptionEntry<PlacementMethod>>(new OptionEntry<PlacementMethod>(PlacementMethod.SingleOffset));

            }

            if (m_offsetMethod == null)
            {
                m_offsetMethod = new OptionEntryHolder<OptionEntry<OffsetDefinitionMethod>>(new OptionEntry<OffsetDefinitionMethod>(OffsetDefinitionMethod.SingleOffset));
            }

            if (m_unsignedOffset == null)
            {
                m_unsignedOffset = new EntryHolder<DeltaZEntry>(new DeltaZEntry(0.0));
            }

            //Create if undefined
            if (m_offset == null)
            {
                m_offset = new EntryHolder<DeltaZEntry>(new DeltaZEntry(0.0));
            }

            if (m_startOffset == null)
            {
                m_startOffset = new EntryHolder<DeltaZEntry>(new DeltaZEntry(0.0));
            }

            if (m_endOffset == null)
            {
                m_endOffset = new EntryHolder<DeltaZEntry>(new DeltaZEntry(0.0));
            }
            if (m_startDistance == null)
            {
                m_startDistance = new EntryHolder<DistanceAlongEntry>(new DistanceAlongEntry(0.0, 4));
            }
            if (m_endDistance == null)
            {
                m_endDistance = new EntryHolder<DistanceAlongEntry>(new DistanceAlongEntry(0.0, 4));
            }

            if (m_endLength == null)
            {
                m_endLength = new EntryHolder<DistanceEntry>(new DistanceEntry(0.0));
            }

            if (m_startDistanceMethod == null)
            {
                m_startDistanceMethod = new OptionEntryHolder<OptionEntry<DistanceDefinitionMethod>>(new OptionEntry<DistanceDefinitionMethod>(DistanceDefinitionMethod.EntireElement));
            }

            if (m_endDistanceMethod == null)
            {
                m_endDistanceMethod = new OptionEntryHolder<OptionEntry<DistanceDefinitionMethod>>(new OptionEntry<DistanceDefinitionMethod>(DistanceDefinitionMethod.EntireElement));
            }

            if (m_ratio == null)
            {
                Ratio ratio = new Ratio(0.0);
                m_ratio = new EntryHolder<RatioEntry>(new RatioEntry(ratio));
            }

            if (m_offsetSide == null)
            {
                m_offsetSide = new OptionEntryHolder<OptionEntry<OffsetSide>>(new OptionEntry<OffsetSide>(OffsetSide.Left));
            }

            m_lengthAlong = 0.0;//Initialize

            PointEntryHolder.CreateIfUndefined(ref m_startPoint, this);
            PointEntryHolder.CreateIfUndefined(ref m_endPoint, this);
        }
        /// <summary>
        /// Marks every value entry typed rather than derived, for a controller with no loaded rule.
        /// Option holders and the unsigned side are not touched.
        /// </summary>
        private void InitEntries()
        {
            m_unsignedOffset.IsPassive = false;
            m_offset.IsPassive = false;
            m_startOffset.IsPassive = false;
            m_endOffset.IsPassive = false;
            m_endDistance.IsPassive = false;
            m_startDistance.IsPassive = false;
            m_endLength.IsPassive = false;
            m_ratio.IsPassive = false;
        }

        /// <summary>
        /// Loads the controller from CurrentRule. Option holders wrap the rule's option entries,
        /// and value entries are shallow copies. Only the branch that matches the rule's offset
        /// method runs. Holders a branch does not set stay as they were and are filled later by
        /// InitializeNullEntries.
        /// </summary>
        private void SetEntries()
        {
            m_reverseSolution = new OptionEntryHolder<OptionEntry<ReverseSolution>>(CurrentRule.SolutionSelection);

            double length = 0.0;
            m_offsetMethod = new OptionEntryHolder<OptionEntry<OffsetDefinitionMethod>>(CurrentRule.OffsetMethod);
            m_startDistanceMethod = new OptionEntryHolder<OptionEntry<DistanceDefinitionMethod>>(CurrentRule.StartDistanceMethod);
            m_endDistanceMethod = new OptionEntryHolder<OptionEntry<DistanceDefinitionMethod>>(CurrentRule.EndDistanceMethod);
            m_refElement = CurrentRule.LinearElementReference;

            // The unsigned form needs only the magnitude and side. The early return also skips
            // recording m_method at the end.
            if (m_offsetMethod.Entry.Value == OffsetDefinitionMethod.UnsignedSingleOffset)
            {
                m_unsignedOffset = new EntryHolder<DeltaZEntry>(CurrentRule.UnsignedOffset.ShallowCopy() as DeltaZEntry);
                m_offsetSide = new OptionEntryHolder<OptionEntry<OffsetSide>>(CurrentRule.UnsignedOffsetSide);
                m_placementMethod = new OptionEntryHolder<OptionEntry<PlacementMethod>>(new OptionEntry<PlacementMethod>(PlacementMethod.SingleOffset));
                return;
            }

            if (m_offsetMethod.Entry.Value == OffsetDefinitionMethod.SingleOffset)
            {
                m_offset = new EntryHolder<DeltaZEntry>(CurrentRule.SingleOffset.ShallowCopy() as DeltaZEntry);
                m_placementMethod = new OptionEntryHolder<OptionEntry<PlacementMethod>>(new OptionEntry<PlacementMethod>(PlacementMethod.SingleOffset));
                // Both ends get the single value, so a later switch to variable offset starts with
                // a flat profile.
                m_startOffset = new EntryHolder<DeltaZEntry>(new DeltaZEntry(CurrentRule.SingleOffset.Value));
                m_endOffset = new EntryHolder<DeltaZEntry>(new DeltaZEntry(CurrentRule.SingleOffset.Value));
                // EntireElement starts at 0. Any other method copies the rule's stored start
                // distance.
                if (m_startDistanceMethod.Entry.Value != DistanceDefinitionMethod.EntireElement)
                {
                    m_startDistance = new EntryHolder<DistanceAlongEntry>(CurrentRule.StartDistance.ShallowCopy() as DistanceAlongEntry);
                }
                else
                {
                    m_startDistance = new EntryHolder<DistanceAlongEntry>(new DistanceAlongEntry(0, 4));
                }
                // The end is stored one way and the other form is derived. GivenDistance gives end
                // length = end - start (20 to 50 gives 30). GivenLength gives end distance = start
                // + length. EntireElement sets both to the element length.
                if (m_endDistanceMethod.Entry.Value == DistanceDefinitionMethod.GivenDistance)
                {
                    m_endDistance = new EntryHolder<DistanceAlongEntry>(CurrentRule.EndDistance.ShallowCopy() as DistanceAlongEntry);
                    m_endLength = new EntryHolder<DistanceEntry>(new DistanceEntry(CurrentRule.EndDistance.Value - CurrentRule.StartDistance.Value));
                }
                else if (m_endDistanceMethod.Entry.Value == DistanceDefinitionMethod.GivenLength)
                {
                    m_endLength = new EntryHolder<DistanceEntry>(CurrentRule.EndLength.ShallowCopy() as DistanceEntry);
                    m_endDistance = new EntryHolder<DistanceAlongEntry>(new DistanceAlongEntry(CurrentRule.StartDistance.Value + CurrentRule.EndLength.Value, 4));
                }
                else
                {
                    m_endDistance = new EntryHolder<DistanceAlongEntry>(new DistanceAlongEntry(CurrentRule.LinearElementReference.BaseGeometry.Length, 4));
                    m_endLength = new EntryHolder<DistanceEntry>(new DistanceEntry(CurrentRule.LinearElementReference.BaseGeometry.Length));
                }

            }

            if (m_offsetMethod.Entry.Value == OffsetDefinitionMethod.VariableOffset)
            {
                // Variable offset copies both ends from the rule. Distances are derived exactly as
                // in the single-offset branch.
                m_startOffset = new EntryHolder<DeltaZEntry>(CurrentRule.StartOffset.ShallowCopy() as DeltaZEntry);
                m_endOffset = new EntryHolder<DeltaZEntry>(CurrentRule.EndOffset.ShallowCopy() as DeltaZEntry);
                if (m_startDistanceMethod.Entry.Value != DistanceDefinitionMethod.EntireElement)
                {
                    m_startDistance = new EntryHolder<DistanceAlongEntry>(CurrentRule.StartDistance.ShallowCopy() as DistanceAlongEntry);
                }
                else
                {
                    m_startDistance = new EntryHolder<DistanceAlongEntry>(new DistanceAlongEntry(0, 4));
                }
                if (m_endDistanceMethod.Entry.Value == DistanceDefinitionMethod.GivenDistance)
                {
                    m_endDistance = new EntryHolder<DistanceAlongEntry>(CurrentRule.EndDistance.ShallowCopy() as DistanceAlongEntry);
                    m_endLength = new EntryHolder<DistanceEntry>(new DistanceEntry(CurrentRule.EndDistance.Value - CurrentRule.StartDistance.Value));
                }
                else if (m_endDistanceMethod.Entry.Value == DistanceDefinitionMethod.GivenLength)
                {
                    m_endLength = new EntryHolder<DistanceEntry>(CurrentRule.EndLength.ShallowCopy() as DistanceEntry);
                    m_endDistance = new EntryHolder<DistanceAlongEntry>(new DistanceAlongEntry(CurrentRule.StartDistance.Value + CurrentRule.EndLength.Value, 4));
                }
                else
                {
                    m_endDistance = new EntryHolder<DistanceAlongEntry>(new DistanceAlongEntry(CurrentRule.LinearElementReference.BaseGeometry.Length, 4));
                    m_endLength = new EntryHolder<DistanceEntry>(new DistanceEntry(CurrentRule.LinearElementReference.BaseGeometry.Length));
                }
                m_placementMethod = new OptionEntryHolder<OptionEntry<PlacementMethod>>(new OptionEntry<PlacementMethod>(PlacementMethod.VariableOffset));
            }

            // Offset-and-ratio stores only the start offset and the ratio. The end offset is
            // rebuilt here into the local named length.
            if (m_offsetMethod.Entry.Value == OffsetDefinitionMethod.OffsetAndRatio)
            {
                m_startOffset = new EntryHolder<DeltaZEntry>(CurrentRule.StartOffset.ShallowCopy() as DeltaZEntry);
                m_ratio = new EntryHolder<RatioEntry>((RatioEntry)CurrentRule.Ratio.ShallowCopy());
                if (m_startDistanceMethod.Entry.Value != DistanceDefinitionMethod.EntireElement)
                {
                    m_startDistance = new EntryHolder<DistanceAlongEntry>(CurrentRule.StartDistance.ShallowCopy() as DistanceAlongEntry);
                }
                else
                {
                    m_startDistance = new EntryHolder<DistanceAlongEntry>(new DistanceAlongEntry(0, 4));
                }
                // With a ratio r, end offset = (distance span + r * start offset) / r, which is
                // start offset + span / r. A zero ratio leaves the end equal to the start.
                // Example: start 10, end 30, start offset 2, r 4 gives (20 + 8) / 4 = 7.
                double ratioResult = CurrentRule.Ratio.Value.DecimalRatio;
                if (m_endDistanceMethod.Entry.Value == DistanceDefinitionMethod.GivenDistance)
                {
                    length = CurrentRule.StartOffset.Value;
                    if (System.Math.Abs(ratioResult) > 0.0)
                    {
                        length = (CurrentRule.EndDistance.Value - CurrentRule.StartDistance.Value + ratioResult * CurrentRule.StartOffset.Value) / ratioResult;
                    }
                    m_endDistance = new EntryHolder<DistanceAlongEntry>(CurrentRule.EndDistance.ShallowCopy() as DistanceAlongEntry);
                    m_endLength = new EntryHolder<DistanceEntry>(new DistanceEntry(CurrentRule.EndDistance.Value - CurrentRule.StartDistance.Value));
                }
                else if (m_endDistanceMethod.Entry.Value == DistanceDefinitionMethod.GivenLength)
                {
                    length = CurrentRule.StartOffset.Value;
                    if (System.Math.Abs(ratioResult) > 0.0)
                    {
                        // The span here is the stored end length, not a difference of distances.
                        length = (CurrentRule.EndLength.Value + ratioResult * CurrentRule.StartOffset.Value) / ratioResult;
                    }
                    m_endLength = new EntryHolder<DistanceEntry>(CurrentRule.EndLength.ShallowCopy() as DistanceEntry);
                    m_endDistance = new EntryHolder<DistanceAlongEntry>(new DistanceAlongEntry(CurrentRule.StartDistance.Value + CurrentRule.EndLength.Value, 4));
                }
                else
                {
                    m_endDistance = new EntryHolder<DistanceAlongEntry>(new DistanceAlongEntry(CurrentRule.LinearElementReference.BaseGeometry.Length, 4));
                    m_endLength = new EntryHolder<DistanceEntry>(new DistanceEntry(CurrentRule.LinearElementReference.BaseGeometry.Length));
                    length = CurrentRule.StartOffset.Value;
                    if (System.Math.Abs(ratioResult) > 0.0)
                    {
                        // Under EntireElement the span is the rule's EndDistance value alone,
                        // without subtracting the start distance.
                        length = (CurrentRule.EndDistance.Value + ratioResult * CurrentRule.StartOffset.Value) / ratioResult;
                    }
                }
                m_endOffset = new EntryHolder<DeltaZEntry>(new DeltaZEntry(length));
                m_placementMethod = new OptionEntryHolder<OptionEntry<PlacementMethod>>(new OptionEntry<PlacementMethod>(PlacementMethod.OffsetAndRatio));
            }

            // Recorded so UpdateEntries can tell whether the rule's method changed since this
            // load.
            m_method = m_offsetMethod.Entry.Value;
        }

        /// <summary>
        /// Decides which entries are typed and which are derived from others. Every value entry
        /// starts derived, then each method re-activates its driving inputs. A null target leaves
        /// all flags untouched and skips the derivation.
        /// </summary>
        private void SetPassiveEntries()
        {
            if (this.TargetElement == null)
            {
                return;//Internal error - target not defined
            }

            m_offset.IsPassive = true;
            m_startOffset.IsPassive = true;
            m_startDistance.IsPassive = true;
            m_endOffset.IsPassive = true;
            m_endDistance.IsPassive = true;
            m_endLength.IsPassive = true;
            m_ratio.IsPassive = true;

            m_reverseSolution.IsPassive = false;

            // Single offset: the offset drives. Distances become typed only when either end is not
            // EntireElement. At the end, GivenDistance activates the end distance and any other
            // method activates the end length.
            if(m_offsetMethod.Entry.Value == OffsetDefinitionMethod.SingleOffset)
            {
                m_offset.IsPassive = false;

                if (m_startDistanceMethod.Entry.Value != DistanceDefinitionMethod.EntireElement || m_endDistanceMethod.Entry.Value != DistanceDefinitionMethod.EntireElement)
                {
                    m_startDistance.IsPassive = false;
                    if (m_endDistanceMethod.Entry.Value == DistanceDefinitionMethod.GivenDistance)
                    {
                        m_endDistance.IsPassive = false;
                    }
                    else
                    {
                        m_endLength.IsPassive = false;
                    }
                }
            }


            // Same pattern for the unsigned form. The first block does not flag m_unsignedOffset
            // passive, so here it is only switched on.
            if(m_offsetMethod.Entry.Value == OffsetDefinitionMethod.UnsignedSingleOffset)
            {
                m_unsignedOffset.IsPassive = false;

                if (m_startDistanceMethod.Entry.Value != DistanceDefinitionMethod.EntireElement || m_endDistanceMethod.Entry.Value != DistanceDefinitionMethod.EntireElement)
                {
                    m_startDistance.IsPassive = false;
                    if (m_endDistanceMethod.Entry.Value == DistanceDefinitionMethod.GivenDistance)
                    {
                        m_endDistance.IsPassive = false;
                    }
                    else
                    {
                        m_endLength.IsPassive = false;
                    }
                }
            }

            // Offset-and-ratio: start offset, start distance and ratio drive. The end offset stays
            // derived.
            if(m_offsetMethod.Entry.Value == OffsetDefinitionMethod.OffsetAndRatio)
            {
                m_startOffset.IsPassive = false;
                m_startDistance.IsPassive = false;
                m_ratio.IsPassive = false;
                if (m_endDistanceMethod.Entry.Value == DistanceDefinitionMethod.GivenDistance)
                {
                    m_endDistance.IsPassive = false;
                }
                else
                {
                    m_endLength.IsPassive = false;
                }
            }

            // Variable offset: both offsets drive, and the ratio stays derived.
            if (m_offsetMethod.Entry.Value == OffsetDefinitionMethod.VariableOffset)
            {
                m_startOffset.IsPassive = false;
                m_startDistance.IsPassive = false;
                m_endOffset.IsPassive = false;
                if (m_endDistanceMethod.Entry.Value == DistanceDefinitionMethod.GivenDistance)
                {
                    m_endDistance.IsPassive = false;
                }
                else
                {
                    m_endLength.IsPassive = false;
                }

            }
            // Now that the flags are set, compute the values of every derived entry.
            UpdatePassiveEntries();
            return;
        }

        /// <summary>
        /// Helper to dynamically extract the target element (which can be invalid if the source has been deleted.)
        /// </summary>
        public Bentley.RalmeNo.LinearGeometry.ProfileElement TargetElement
        {
            // Returns null if there is no rule, the target entity is missing, or its state is not
            // Valid. The as cast also gives null when the geometry is not a ProfileElement.
            // Callers such as SetPassiveEntries return early on null.
            get
            {
                if (CurrentRule == null || CurrentRule.TargetLinearEntity == null || CurrentRule.TargetLinearEntity.State != State.Valid)
                    return null;

                return CurrentRule.TargetLinearEntity.BaseGeometry as Bentley.RalmeNo.LinearGeometry.ProfileElement;
            }
        }

        /// <summary>
        /// The reference profile set by SetElement or loaded from the rule's
        /// LinearElementReference.
        /// </summary>
        public ProfileEntity Element
        {
            get
            {
                return m_refElement;
            }
        }

        /// <summary>
        /// Helper to access the target entity to which this rule is attached.
        /// </summary>
        private LinearEntity2d TargetLinearEntity2d
        {
            // Null-safe access to the rule's target entity. Unlike TargetElement, it does not
            // check the entity's state.
            get
            {
                if (CurrentRule == null)
                    return null;

                return CurrentRule.TargetLinearEntity;
            }
        }

        /// <summary>
        /// The length along the element between the start and end distances.
        /// </summary>
        /// <returns></returns>
        private double GetLengthAlong()
        {
            // Returns 0 when either distance entry is missing. Example: start 10 and end 35 give
            // 25. Nothing prevents a negative result if the end precedes the start.
            double lengthAlong = 0.0;
            if (this.m_startDistance.Entry != null && this.m_endDistance.Entry != null)
            {
                lengthAlong = this.m_endDistance.Entry.Value - this.m_startDistance.Entry.Value;
            }

            return lengthAlong;
        }

        /// <summary>
        /// Acts only when the rule is still SingleOffset or OffsetAndRatio; other methods leave the
        /// rule unchanged. The rule gets a start/end offset definition built from the controller's
        /// entries. The distance definition is replaced only when the rule has no start distance,
        /// or has neither end distance nor end length; otherwise the rule's existing distances are
        /// kept.
        /// </summary>
        private void ChangeOffsetAndDistanceDefinitionToVariableOffset(DistanceDefinitionMethod startDefinition, DistanceDefinitionMethod endDefinition)
        {
            if (this.CurrentRule.OffsetMethod.Value == OffsetDefinitionMethod.SingleOffset)
            {
                // A missing start or end holder is seeded from the single offset, giving a flat
                // variable profile.
                if (this.m_startOffset == null)
                {
                    this.m_startOffset = new EntryHolder<DeltaZEntry>(new DeltaZEntry(this.m_offset.Entry.Value));
                }
                if (this.m_endOffset == null)
                {
                    this.m_endOffset = new EntryHolder<DeltaZEntry>(new DeltaZEntry(this.m_offset.Entry.Value));
                }
                ProfileOffsetDefinition profOffsetDef = new ProfileOffsetDefinition(this.m_startOffset.Entry, this.m_endOffset.Entry);
                this.CurrentRule.SetOffsetDefinition(profOffsetDef);

                if(this.CurrentRule.StartDistance == null || (this.CurrentRule.EndDistance == null && this.CurrentRule.EndLength == null))
                {
                    DistanceDefinition distDef = new DistanceDefinition();
                    distDef.SetDistanceByStartDistance(this.StartDistance.Entry, startDefinition);
                    // GivenLength ends use the length entry; any other end method uses the end
                    // distance entry with that method.
                    if (endDefinition == DistanceDefinitionMethod.GivenLength)
                    {
                        distDef.SetDistanceByEndLength(this.EndLength.Entry);
                    }
                    else
                    {
                        distDef.SetDistanceByEndDistance(this.EndDistance.Entry, endDefinition);
                    }
                    this.CurrentRule.SetDistanceDefinition(distDef);
                }

            }
            // From offset-and-ratio, the ratio is dropped and the current end offset entry becomes
            // an explicit end value.
            if (this.CurrentRule.OffsetMethod.Value == OffsetDefinitionMethod.OffsetAndRatio)
            {
                if (this.m_startOffset == null)
                {
                    this.m_startOffset = new EntryHolder<DeltaZEntry>(new DeltaZEntry(this.m_startOffset.Entry.Value));
                }
                if (this.m_endOffset == null)
                {
                    this.m_endOffset = new EntryHolder<DeltaZEntry>(new DeltaZEntry(this.m_startOffset.Entry.Value));
                }
                ProfileOffsetDefinition varOffsetDef = new ProfileOffsetDefinition(this.m_startOffset.Entry, this.m_endOffset.Entry);
                this.CurrentRule.SetOffsetDefinition(varOffsetDef);

                if (this.CurrentRule.StartDistance == null || (this.CurrentRule.EndDistance == null && this.CurrentRule.EndLength == null))
                {
                    DistanceDefinition distDef = new DistanceDefinition();
                    distDef.SetDistanceByStartDistance(this.StartDistance.Entry, startDefinition);
                    if (endDefinition == DistanceDefinitionMethod.GivenLength)
                    {
                        distDef.SetDistanceByEndLength(this.EndLength.Entry);
                    }
                    else
                    {
                        distDef.SetDistanceByEndDistance(this.EndDistance.Entry, endDefinition);
                    }
                    this.CurrentRule.SetDistanceDefinition(distDef);
                }

            }
        }

        /// <summary>
        /// Reverses the variable forms into one offset. From VariableOffset the start offset
        /// becomes the single value; from OffsetAndRatio the m_offset entry is used. Other methods
        /// leave the rule unchanged. Distance handling matches the variable-offset helper.
        /// </summary>
        private void ChangeOffsetAndDistanceDefinitionToSingleOffset(DistanceDefinitionMethod startDefinition, DistanceDefinitionMethod endDefinition)
        {
            if (this.CurrentRule.OffsetMethod.Value == OffsetDefinitionMethod.VariableOffset)
            {
                ProfileOffsetDefinition singleOffsetDef = new ProfileOffsetDefinition(this.m_startOffset.Entry);
                this.CurrentRule.SetOffsetDefinition(singleOffsetDef);

                if (this.CurrentRule.StartDistance == null || (this.CurrentRule.EndDistance == null && this.CurrentRule.EndLength == null))
                {
                    DistanceDefinition distDef = new DistanceDefinition();
                    distDef.SetDistanceByStartDistance(this.StartDistance.Entry, startDefinition);
                    if (endDefinition == DistanceDefinitionMethod.GivenLength)
                    {
                        distDef.SetDistanceByEndLength(this.EndLength.Entry);
                    }
                    else
                    {
                        distDef.SetDistanceByEndDistance(this.EndDistance.Entry, endDefinition);
                    }
                    this.CurrentRule.SetDistanceDefinition(distDef);
                }
            }
            if (this.CurrentRule.OffsetMethod.Value == OffsetDefinitionMethod.OffsetAndRatio)
            {
                ProfileOffsetDefinition varSingleOffsetDef = new ProfileOffsetDefinition(this.m_offset.Entry);
                this.CurrentRule.SetOffsetDefinition(varSingleOffsetDef);

                if (this.CurrentRule.StartDistance == null || (this.CurrentRule.EndDistance == null && this.CurrentRule.EndLength == null))
                {
                    DistanceDefinition distDef = new DistanceDefinition();
                    distDef.SetDistanceByStartDistance(this.StartDistance.Entry, startDefinition);
                    if(endDefinition== DistanceDefinitionMethod.GivenLength)
                    {
                        distDef.SetDistanceByEndLength(this.EndLength.Entry);
                    }
                    else
                    {
                        distDef.SetDistanceByEndDistance(this.EndDistance.Entry, endDefinition);
                    }
                    this.CurrentRule.SetDistanceDefinition(distDef);
                }
            }
        }

        /// <summary>
        /// Converts a single or variable rule to start offset plus the Ratio entry. Missing
        /// distances default to GivenDistance at both ends. Unlike the other helpers, this one
        /// tests only StartDistance and EndDistance, not EndLength.
        /// </summary>
        private void ChangeOffsetAndDistanceDefinitionToOffsetAndRatio()
        {
            if (this.CurrentRule.OffsetMethod.Value == OffsetDefinitionMethod.SingleOffset || this.CurrentRule.OffsetMethod.Value == OffsetDefinitionMethod.VariableOffset)
            {
                ProfileOffsetDefinition offsetAndRatioDef = new ProfileOffsetDefinition(this.m_startOffset.Entry, this.Ratio.Entry);
                this.CurrentRule.SetOffsetDefinition(offsetAndRatioDef);

                if (this.CurrentRule.StartDistance == null || this.CurrentRule.EndDistance == null)
                {
                    DistanceDefinition distDef = new DistanceDefinition();
                    distDef.SetDistanceByStartDistance(this.StartDistance.Entry, DistanceDefinitionMethod.GivenDistance);
                    distDef.SetDistanceByEndDistance(this.EndDistance.Entry, DistanceDefinitionMethod.GivenDistance);
                    this.CurrentRule.SetDistanceDefinition(distDef);
                }
            }


        }

        /// <summary>
        /// Update the offset to reflect the changes in distance and offset and visa versa.
        /// </summary>
        public void UpdateOffsetAndDistanceDefinition(OffsetDefinitionMethod offsetDefMethod, DistanceDefinitionMethod startDefMethod, DistanceDefinitionMethod endDefMethod)
        {

            ProfileOffsetDefinition offsetDef = new ProfileOffsetDefinition();
            DistanceDefinition distDef = new DistanceDefinition();
            // Picks which entries describe the offset. An unmatched method leaves offsetDef as
            // default-constructed.
            switch (offsetDefMethod)
            {
                case OffsetDefinitionMethod.SingleOffset:
                    offsetDef.SetSingleOffset(this.m_offset.Entry);
                    break;
                case OffsetDefinitionMethod.UnsignedSingleOffset:
                    offsetDef.SetUnsignedSingleOffset(this.m_unsignedOffset.Entry, this.m_offsetSide.Entry);
                    break;
                case OffsetDefinitionMethod.VariableOffset:
                    offsetDef.SetVariableOffsetByStartAndEndOffset(this.m_startOffset.Entry, this.m_endOffset.Entry);
                    break;
                case OffsetDefinitionMethod.OffsetAndRatio:
                    offsetDef.SetStartOffsetAndRatio(this.m_startOffset.Entry, this.m_ratio.Entry);
                    break;
            }

            // EntireElement forces the start to 0. A given start that is negative, near zero or
            // past the element length is reset to 0 and downgraded to EntireElement. Other methods
            // add no start to the definition.
            switch (startDefMethod)
            {
                case DistanceDefinitionMethod.EntireElement:
                    this.m_startDistance.Entry.Value = 0.0;
                    distDef.SetDistanceByStartDistance(this.m_startDistance.Entry, startDefMethod);
                    break;
                case DistanceDefinitionMethod.GivenDistance:
                    if (this.m_startDistance.Entry.Value < 0.0 || LinearGeometry.ComparisonHelpers.DistancesNearEqual(this.m_startDistance.Entry.Value, 0.0) || this.m_startDistance.Entry.Value > this.Element.BaseGeometry.Length)
                    {
                        this.m_startDistance.Entry.Value = 0.0;
                        startDefMethod = DistanceDefinitionMethod.EntireElement;
                    }
                    distDef.SetDistanceByStartDistance(this.m_startDistance.Entry, startDefMethod);
                    break;
            }

            switch (endDefMethod)
            {
                // EntireElement pins the end distance to the element length.
                case DistanceDefinitionMethod.EntireElement:
                    this.m_endDistance.Entry.Value = this.Element.BaseGeometry.Length;
                    distDef.SetDistanceByEndDistance(this.m_endDistance.Entry, endDefMethod);
                    break;
                case DistanceDefinitionMethod.GivenLength:

                    // A derived end length is recomputed as ratio times offset change before
                    // clamping. Example: ratio 2, offsets 1 to 4 give 6.
                    if (this.m_endLength.IsPassive)
                    {
                        this.m_endLength.Entry.Value = this.m_ratio.Entry.Value.DecimalRatio*(this.m_endOffset.Entry.Value-this.m_startOffset.Entry.Value);
                    }
                    // The length may not run past the element. Example: length 100, start 30, end
                    // length 90 becomes 70.
                    if (this.m_endLength.Entry.Value > (this.Element.BaseGeometry.Length - this.m_startDistance.Entry.Value))
                    {
                        this.m_endLength.Entry.Value = this.Element.BaseGeometry.Length - this.m_startDistance.Entry.Value;
                    }
                    distDef.SetDistanceByEndLength(this.m_endLength.Entry);
                    break;
                case DistanceDefinitionMethod.GivenDistance:
                    // A given end at or near the element length becomes EntireElement, pinned
                    // exactly to the length.
                    if (this.m_endDistance.Entry.Value > this.Element.BaseGeometry.Length || LinearGeometry.ComparisonHelpers.DistancesNearEqual(this.m_endDistance.Entry.Value, this.Element.BaseGeometry.Length))
                    {
                        endDefMethod = DistanceDefinitionMethod.EntireElement;
                        this.m_endDistance.Entry.Value = this.Element.BaseGeometry.Length;
                    }
                    distDef.SetDistanceByEndDistance(this.m_endDistance.Entry, endDefMethod);
                    break;

            }

            // A new rule is built from scratch when there is none or when a mirror is pending.
            if (this.CurrentRule == null || this.m_mirror == true)
            {
                this.CurrentRule = new ProfileElemToProfileElemVariableOffsetRule(this.CivilModel, this.Element, offsetDef, distDef, this.ReversSolution.Entry, m_factory);
                if (!this.m_mirror)
                {
                    // Syncs the placement and offset options to the new rule's method, passed as
                    // an integer. SetPlacementMethod acts only when that integer matches a
                    // PlacementMethod value. This is skipped after a mirror so the mirrored
                    // definitions are not reshaped.
                    this.SetPlacementMethod((int)this.CurrentRule.OffsetMethod.Value);
                }
                this.m_mirror = false;

            }
            else
            {
                // The ratio is refreshed and attached before the offset definition is handed to
                // the existing rule, so the rule receives the current ratio.
                this.UpdateRatio();
                offsetDef.SetRatio(this.m_ratio.Entry);
                this.CurrentRule.SetOffsetDefinition(offsetDef);
                this.CurrentRule.SetDistanceDefinition(distDef);
            }
        }

        /// <summary>
        /// Sets the end offset so that the start offset, the distance span and the ratio agree. A
        /// zero ratio gives a flat end. Example: span 20, start offset 2, ratio 4 gives 2 + 20 / 4
        /// = 7.
        /// </summary>
        private void UpdateEndOffsetToRatio()
        {
            this.EndOffset.Entry.Value = this.StartOffset.Entry.Value;
            double ratioResult = this.Ratio.Entry.Value.DecimalRatio;
            if (System.Math.Abs(ratioResult) > 0.0)
            {
                this.EndOffset.Entry.Value = (this.EndDistance.Entry.Value - this.StartDistance.Entry.Value + ratioResult * this.StartOffset.Entry.Value) / ratioResult;
            }
        }

        /// <summary>
        /// Under OffsetAndRatio the stored ratio is kept, rewrapped in a new Ratio. Single and
        /// unsigned methods reset it to 0. Otherwise it is distance span divided by offset change,
        /// and 0 when the offsets are equal, which avoids a division by zero. Example: distances 10
        /// to 30 and offsets 1 to 3 give 20 / 2 = 10.
        /// </summary>
        private void UpdateRatio()
        {
            double ratio = 0.0;

            if (this.OffsetMethod.Entry.Value == OffsetDefinitionMethod.OffsetAndRatio)
            {
                ratio = this.m_ratio.Entry.Value.DecimalRatio;
            }
            else if (this.OffsetMethod.Entry.Value != OffsetDefinitionMethod.UnsignedSingleOffset && this.OffsetMethod.Entry.Value != OffsetDefinitionMethod.SingleOffset && this.OffsetMethod.Entry.Value != OffsetDefinitionMethod.OffsetAndRatio)
            {
                double offsetChange = this.EndOffset.Entry.Value - this.StartOffset.Entry.Value;
                if (offsetChange != 0.0)
                {
                    ratio = (this.EndDistance.Entry.Value - this.StartDistance.Entry.Value) / offsetChange;
                }

            }
            Bentley.RalmeNo.Objects.Ratio newRatio = new Bentley.RalmeNo.Objects.Ratio(ratio);
            this.m_ratio.Entry.Value = newRatio;
        }


        /// <summary>
        /// Determine whether this rule controller's internal state needs to be updated based on an external change to the rule.  Note
        /// that this is a no-op if the offset definition method has not changed
        /// </summary>
        protected override void UpdateEntries()
        {
            // When the method did change, this repeats the rule constructor's sequence: load, fill
            // nulls, then reassign passive flags.
            if (m_method == m_offsetMethod.Entry.Value)       // if the offset changes method then the constructior must to be called again.
            {
                return;
            }
            try
            {
                this.SetEntries();
            }
            finally
            {
                InitializeNullEntries();
            }
            SetPassiveEntries();
            return;
        }

        /// <summary>
        /// Update the passive entries for the rule.
        /// </summary>
        private void UpdatePassiveEntries()
        {
            if (this.TargetElement == null)
            {
                return;
            }

            if (m_offset != null && m_offset.IsPassive)
            {
                // Offset and start offset derive from each other, so a single-offset rule keeps
                // both ends equal.
                this.m_offset.Entry.SetParameter(new DeltaZParameter(this.m_startOffset.Entry.Value));
            }

            if (m_startOffset != null && m_startOffset.IsPassive)
            {
                this.m_startOffset.Entry.SetParameter(new DeltaZParameter(this.m_offset.Entry.Value));
            }

            if (m_startDistance != null && m_startDistance.IsPassive)
            {
                // A derived start takes the target profile's start position along the element.
                this.m_startDistance.Entry.SetParameter(new DistanceAlongParameter(this.TargetElement.StartPoint.DistanceAlong));
            }

            if (m_endDistance != null && m_endDistance.IsPassive)
            {
                // Derived end distance = start + length, and derived length = end - start.
                // Example: start 20 and length 30 give an end of 50.
                this.m_endDistance.Entry.SetParameter(new DistanceAlongParameter(this.m_startDistance.Entry.Value + this.m_endLength.Entry.Value));
            }

            if (m_endLength != null && m_endLength.IsPassive)
            {
                this.m_endLength.Entry.SetParameter(new DistanceParameter(this.m_endDistance.Entry.Value - this.m_startDistance.Entry.Value));
            }

            // When the length is typed, the end distance value is overwritten from start plus
            // length, so the pair stays consistent.
            if (!this.m_endLength.IsPassive)
            {
                this.m_endDistance.Entry.Value = this.m_startDistance.Entry.Value + this.m_endLength.Entry.Value;
            }

            if (m_endOffset != null && m_endOffset.IsPassive)
            {
                // In ratio mode the end offset value is first set equal to the start offset. When
                // the ratio is non-zero, a parameter is then set with the ratio formula used in
                // UpdateEndOffsetToRatio. In other modes a derived end follows the start offset.
                if (this.m_offsetMethod.Entry.Value == OffsetDefinitionMethod.OffsetAndRatio)
                {
                    this.m_endOffset.Entry.Value = this.m_startOffset.Entry.Value;
                    double ratioResult = this.Ratio.Entry.Value.DecimalRatio;
                    if (System.Math.Abs(ratioResult) > 0.0)
                    {
                        this.m_endOffset.Entry.SetParameter(new DeltaZParameter((this.EndDistance.Entry.Value - this.StartDistance.Entry.Value + ratioResult * this.StartOffset.Entry.Value) / ratioResult));
                    }
                }
                else
                {
                    this.m_endOffset.Entry.SetParameter(new DeltaZParameter(this.m_startOffset.Entry.Value));
                }

            }

            // A derived ratio uses the same span-over-offset-change rule as UpdateRatio, and is 0
            // when the offsets are equal.
            if (m_ratio != null && m_ratio.IsPassive)
            {
                double offsetChange = this.EndOffset.Entry.Value - this.StartOffset.Entry.Value;
                double ratio = 0.0;
                if (offsetChange != 0.0)
                {
                    ratio = (this.EndDistance.Entry.Value - this.StartDistance.Entry.Value) / offsetChange;

                }
                Bentley.RalmeNo.Objects.Ratio newRatio = new Bentley.RalmeNo.Objects.Ratio(ratio);
                this.m_ratio.Entry.Value = newRatio;

            }

            // Refreshes the cached LengthALong value and the point entries from the current
            // distances and target coordinates.
            m_lengthAlong = this.GetLengthAlong();

            if (this.m_startPoint != null)
            {
                this.m_startPoint.Entry.Value = this.TargetElement.StartPoint.Coordinates;

            }
            if (this.m_endPoint != null)
            {
                this.m_endPoint.Entry.Value = this.TargetElement.EndPoint.Coordinates;
            }

            return;
        }



        /// <summary>
        /// The geometric space in which the profile is defined.
        /// </summary>
        public override GeometricSpace GeometricSpace
        {
            get
            {
                return m_geometricSpace;
            }

        }

        /// <summary>
        /// The override does nothing. Rule changes are made through the setters and
        /// UpdateOffsetAndDistanceDefinition instead.
        /// </summary>
        public override void UpdateRule()
        {


        }
    }
}
