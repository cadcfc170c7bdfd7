/*
 * Keeps the editable entries for a rule that places a linear element at an offset from a reference
 * linear element, together with which of those entries are currently passive, meaning derived
 * rather than typed in. The offset is constant (single or unsigned), varies between a start and an
 * end value, or is a start offset plus a ratio of distance along to offset change. Each public
 * setter reacts to one edited entry: it may switch the rule between those offset forms through the
 * ChangeOffsetAndDistanceDefinitionTo… helpers, and it rebuilds the rule's offset and distance
 * definitions in UpdateOffsetAndDistanceDefinition. Each setter then ends in SetPassiveEntries,
 * which decides which entries are editable and has UpdatePassiveEntries recompute the rest. The
 * entry holders, the reference element and CurrentRule form the shared state, and most setters
 * dereference CurrentRule and Element directly, so both must be set before those setters run.
 */
using System;

using Bentley.RalmeNo.Formatting;
using Bentley.RalmeNo.Geometry;
using Bentley.RalmeNo.GraphicalFilters;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Objects.RuleManagement;
using Bentley.GeometryNET;

namespace Bentley.RalmeNo.GeometryModel
{
#pragma warning disable CS1591
    /// <summary>
    /// CurrentRule, CivilModel and InstallInternal come from the generic base class; this class
    /// reads and replaces CurrentRule and feeds it definitions built from its own entry holders.
    /// </summary>
    public class LinElemToLinElemVariableOffsetRuleController : GeometricRuleController<LinElemToLinElemVariableOffsetRule>
    {
        #region FIELDS

        /// <summary>
        /// Set only by SetCurrentRuleMirror. While it is true, the next
        /// UpdateOffsetAndDistanceDefinition builds a brand-new rule instead of updating the
        /// current one, skips SetPlacementMethod, and then clears the flag.
        /// </summary>
        private bool m_mirror = false;
        /// <summary>
        /// Span from start distance to end distance. It is reset to 0 in InitializeNullEntries and
        /// recomputed by GetLengthAlong at the end of UpdatePassiveEntries.
        /// </summary>
        private double m_lengthAlong;
        /// <summary>
        /// DecimalRatio relates distance along to offset change: ratio = (end distance - start
        /// distance) / (end offset - start offset). For example, 30 along over an offset change
        /// from 2 to 5 gives 10.
        /// </summary>
        private EntryHolder<RatioEntry> m_ratio;
        /// <summary>
        /// Used only in the UnsignedSingleOffset form, together with m_offsetSide, when the offset
        /// definition is built.
        /// </summary>
        private EntryHolder<OffsetEntry> m_unsignedOffset;
        /// <summary>
        /// Single offset value. SetCurrentRuleMirror negates it, and when switching from
        /// offset-and-ratio to single offset it becomes the rule's offset.
        /// </summary>
        private EntryHolder<OffsetEntry> m_offset;
        /// <summary>
        /// Start offset for the variable and offset-and-ratio forms. UpdateRatio,
        /// UpdateEndOffsetToRatio and UpdatePassiveEntries read it as the base of the offset
        /// change.
        /// </summary>
        private EntryHolder<OffsetEntry> m_startOffset;
        private EntryHolder<OffsetEntry> m_endOffset;
        /// <summary>
        /// Start and end distances are kept in the reference element's base distance-along, as
        /// produced by AdjustDistanceAlongThisToDistanceAlongBase, and are clamped against the
        /// interval it gives for 0 and for the full length.
        /// </summary>
        private EntryHolder<DistanceAlongEntry> m_startDistance;
        private EntryHolder<DistanceAlongEntry> m_endDistance;
        /// <summary>
        /// Length measured from the start distance. When it is editable, UpdatePassiveEntries sets
        /// end distance = start distance + length.
        /// </summary>
        private EntryHolder<DistanceEntry> m_endLength;
        /// <summary>
        /// Both point holders receive the coordinates of the target element's start and end points
        /// in UpdatePassiveEntries.
        /// </summary>
        private PointEntryHolder m_startPoint;
        private PointEntryHolder m_endPoint;
        private OptionEntryHolder<OptionEntry<OffsetSide>> m_offsetSide;
        private OptionEntryHolder<OptionEntry<PlacementMethod>> m_placementMethod;
        private OptionEntryHolder<OptionEntry<OffsetDefinitionMethod>> m_offsetMethod;
        private OptionEntryHolder<OptionEntry<DistanceDefinitionMethod>> m_startDistanceMethod;
        private OptionEntryHolder<OptionEntry<DistanceDefinitionMethod>> m_endDistanceMethod;
        /// <summary>
        /// Changed through SetGeometryType, which commits the new value in a dynamic transaction
        /// and reverts it if the transaction is interrupted.
        /// </summary>
        private OptionEntryHolder<OptionEntry<OffsetGeometryType>> m_offsetGeometryType;
        private PointEntity2d m_startPointConstraint;
        private PointEntity2d m_endPointConstraint;
        /// <summary>
        /// The reference element. It is returned by Element, it is passed to every distance
        /// definition, and its interval end values are the bounds for all distance clamping.
        /// </summary>
        private LinearEntity2d m_refElement;
        /// <summary>
        /// Offset method seen at the last SetEntries. UpdateEntries reloads the entries only when
        /// the offset method entry no longer matches this value.
        /// </summary>
        private OffsetDefinitionMethod m_method;
        private TwoDSpace m_geometricSpace;
        /// <summary>
        /// Handed to every LinElemToLinElemVariableOffsetRule this controller creates.
        /// </summary>
        private ILinearEntity2dFactory m_factory;
        /// <summary>
        /// When True, UpdateLengthToRatio lays the end distance before the start distance, and
        /// UpdateOffsetAndDistanceDefinition caps a derived length at the start distance instead of
        /// at the remaining length.
        /// </summary>
        private OptionEntryHolder<OptionEntry<ReverseSolution>> m_reverseSolution;
        /// <summary>
        /// Initialized at declaration with false, so even the default constructor has a spiral
        /// entry before InitializeNullEntries runs.
        /// </summary>
        private BoolEntryHolder m_spiralized = new BoolEntryHolder(new BoolEntry(false));

        #endregion FIELDS

        #region CONSTRUCTORS

        public LinElemToLinElemVariableOffsetRuleController() : base()
        {
            // InitEntries dereferences every value holder, so the null holders must be filled
            // first; the result is default values with every value entry editable.
            this.InitializeNullEntries();
            this.InitEntries();
        }
#pragma warning restore CS1591

        /// <summary>
        /// Initializes a dialog state controller based on an existing target line priitive.
        /// </summary>
        public LinElemToLinElemVariableOffsetRuleController(IObjectTracker objectSpace, LinElemToLinElemVariableOffsetRule rule)
            : base(objectSpace, rule)
        {
            // The rule's target space is stored before the entries are read, so GeometricSpace is
            // available regardless of what SetEntries does.
            this.m_geometricSpace = rule.TargetTwoDSpace;
            // If SetEntries throws partway, for example on a rule member it expects to be present,
            // the finally block still fills every holder left null with defaults before the
            // exception propagates.
            try
            {
                this.SetEntries();
            }
            finally
            {
                this.InitializeNullEntries();
            }

            // Runs only after every holder exists. It returns without changes when the rule's
            // target entity is missing or not Valid.
            this.SetPassiveEntries();
        }

        #endregion CONSTRUCTORS

        /// <summary>
        /// Installs a rule into the civil model.
        /// </summary>
        public void Install(IObjectTracker objectSpace, CivilModel civilModel, PlanSpace planSpace
                                , ILinearEntity2dFactory factory)
        {
            // Factory and plan space are stored before InstallInternal. m_factory is the factory
            // passed into each rule built later, and GeometricSpace returns m_geometricSpace.
            this.m_factory = factory;
            this.m_geometricSpace = planSpace;
            this.InstallInternal(objectSpace, civilModel);
        }

        #region PROPERTIES

        /// <summary>
        /// Gets the unsigned offset entry.
        /// </summary>
        public EntryHolder<OffsetEntry> UnsignedOffset { get { return this.m_unsignedOffset; } }

        /// <summary>
        /// Gets the offset entry.
        /// </summary>
        public EntryHolder<OffsetEntry> Offset { get { return this.m_offset; } }

        /// <summary>
        /// Gets the start offset entry.
        /// </summary>
        public EntryHolder<OffsetEntry> StartOffset { get { return this.m_startOffset; } }

        /// <summary>
        /// Gets the end offset entry.
        /// </summary>
        public EntryHolder<OffsetEntry> EndOffset { get { return this.m_endOffset; } }

        /// <summary>
        /// Gets the distance along start.
        /// </summary>
        public EntryHolder<DistanceAlongEntry> StartDistance { get { return this.m_startDistance; } }

        /// <summary>
        /// Gets the distance along end.
        /// </summary>
        public EntryHolder<DistanceAlongEntry> EndDistance { get { return this.m_endDistance; } }

        /// <summary>
        /// Gets the delta distance along start.
        /// </summary>
        public DistanceAlongEntry StartDeltaDistance
        {
            get
            {
                // Builds a new entry from the current start distance value on each read, so edits
                // to the returned entry reach the controller only through SetStartDeltaDistance.
                DistanceAlongEntry deltaDA = new DistanceAlongEntry(this.m_startDistance.Entry.Value, 4);
                return deltaDA;
            }
        }

        /// <summary>
        /// Gets the delta distance along end.
        /// </summary>
        public DistanceAlongEntry EndDeltaDistance
        {
            get
            {
                // Built the same way from the end distance; edits go back through
                // SetEndDeltaDistance.
                DistanceAlongEntry deltaDA = new DistanceAlongEntry(this.m_endDistance.Entry.Value, 4);
                return deltaDA;
            }
        }

        /// <summary>
        /// Gets End Distance or Length
        /// </summary>
        public EntryHolder<DistanceEntry> EndLength { get { return this.m_endLength; } }

        /// <summary>
        /// Gets the ratio.
        /// </summary>
        public EntryHolder<RatioEntry> Ratio { get { return this.m_ratio; } }

        /// <summary>
        /// Gets the offset definition method.
        /// </summary>
        public OptionEntryHolder<OptionEntry<OffsetDefinitionMethod>> OffsetMethod { get { return this.m_offsetMethod; } }

        /// <summary>
        /// Gets the offset side method.
        /// </summary>
        public OptionEntryHolder<OptionEntry<OffsetSide>> OffsetSideMethod { get { return this.m_offsetSide; } }

        /// <summary>
        /// Gets the offset definition method value.
        /// </summary>
        public OffsetDefinitionMethod OffsetDefinitionMethodValue { get { return this.m_offsetMethod.Entry.Value; } }

        /// <summary>
        /// Gets the start distance method.
        /// </summary>
        public OptionEntryHolder<OptionEntry<DistanceDefinitionMethod>> StartDistanceMethod { get { return this.m_startDistanceMethod; } }

        /// <summary>
        /// Gets the start distance definition method value.
        /// </summary>
        public DistanceDefinitionMethod StartDistanceDefinitionMethodValue { get { return this.m_startDistanceMethod.Entry.Value; } }

        /// <summary>
        /// Gets the end distance method.
        /// </summary>
        public OptionEntryHolder<OptionEntry<DistanceDefinitionMethod>> EndDistanceMethod { get { return this.m_endDistanceMethod; } }

        /// <summary>
        /// Gets the end distance definition method value.
        /// </summary>
        public DistanceDefinitionMethod EndDistanceDefinitionMethodValue { get { return this.m_endDistanceMethod.Entry.Value; } }

        /// <summary>
        /// Gets the length along.
        /// </summary>
        public double LengthALong { get { return this.m_lengthAlong; } }

        /// <summary>
        /// Gets the start point of the offseted element.
        /// </summary>
        public PointEntryHolder StartPoint
        {
            get
            {
                // CreateIfUndefined receives the field by reference, so it can assign it in place
                // before it is returned; InitializeNullEntries makes the same call.
                PointEntryHolder.CreateIfUndefined(ref this.m_startPoint, this);
                return this.m_startPoint;
            }
        }

        /// <summary>
        /// Gets the end point of the offseted element.
        /// </summary>
        public PointEntryHolder EndPoint
        {
            get
            {
                PointEntryHolder.CreateIfUndefined(ref this.m_endPoint, this);
                return this.m_endPoint;
            }
        }

        /// <summary>
        /// Gets the placement method.
        /// </summary>
        public OptionEntry<PlacementMethod> PlacementMethodOption { get { return this.m_placementMethod.Entry; } }

        #endregion PROPERTIES

        /// <summary>
        /// Sets the start distance method by entire element toggle.
        /// </summary>
        public void SetStartDistanceMethodByEntireElementToggle(bool value)
        {
            // Only EntireElement or GivenDistance can result here, never GivenLength. The rule and
            // the passive flags are left unchanged until another setter runs.
            if (value)
                this.m_startDistanceMethod.Entry.Value = DistanceDefinitionMethod.EntireElement;
            else this.m_startDistanceMethod.Entry.Value = DistanceDefinitionMethod.GivenDistance;
        }

        /// <summary>
        /// Sets the end distance method by entire element toggle.
        /// </summary>
        public void SetEndDistanceMethodByEntireElementToggle(bool value)
        {
            // Same mapping for the end side; switching to GivenLength goes through SetEndLength
            // instead.
            if (value)
                this.m_endDistanceMethod.Entry.Value = DistanceDefinitionMethod.EntireElement;
            else this.m_endDistanceMethod.Entry.Value = DistanceDefinitionMethod.GivenDistance;
        }

        /// <summary>
        /// Gets the current distance definition.
        /// </summary>
        public DistanceDefinition CurrentDistanceDefinition
        {
            get
            {
                // Builds a fresh definition from the current entries on every read, without
                // touching CurrentRule.
                DistanceDefinition distanceDefinition = new DistanceDefinition();
                distanceDefinition.SetDistanceByStartDistance(this.m_startDistance.Entry, this.m_startDistanceMethod.Entry.Value);
                distanceDefinition.SetDistanceByEndDistance(this.m_endDistance.Entry, this.m_endDistanceMethod.Entry.Value);

                // With GivenLength, an editable length is used as typed. A passive length is first
                // recomputed from the ratio and written back into m_endLength, so reading this
                // property can change that entry.
                if (this.m_endDistanceMethod.Entry.Value == DistanceDefinitionMethod.GivenLength)
                {
                    if (!this.m_endLength.IsPassive)
                        distanceDefinition.SetDistanceByEndLength(this.m_endLength.Entry);
                    else
                    {
                        // For example, a ratio of 10 with offsets going from 2 to 5 gives an end
                        // length of 10 × 3 = 30.
                        this.m_endLength.Entry.Value = this.m_ratio.Entry.Value.DecimalRatio * (this.m_endOffset.Entry.Value - this.m_startOffset.Entry.Value);
                        distanceDefinition.SetDistanceByEndLength(this.m_endLength.Entry);
                    }
                }

                return distanceDefinition;
            }
        }

        /// <summary>
        /// Sets the start point constraint.
        /// </summary>
        public void SetStartPointConstraint(PointEntity2d pointConstraint)
        {
            this.m_startPointConstraint = pointConstraint;
        }

        /// <summary>
        /// Gets the start point constraint.
        /// </summary>
        public PointEntity2d StartPointConstraint { get { return this.m_startPointConstraint; } }

        /// <summary>
        /// Sets the end point constraint.
        /// </summary>
        public void SetEndPointConstraint(PointEntity2d pointConstraint)
        {
            this.m_endPointConstraint = pointConstraint;
        }

        /// <summary>
        /// Gets the end point constraint.
        /// </summary>
        public PointEntity2d EndPointConstraint { get { return this.m_endPointConstraint; } }

        /// <summary>
        /// Gets the revers solution option.
        /// </summary>
        public OptionEntryHolder<OptionEntry<ReverseSolution>> ReversSolution { get { return this.m_reverseSolution; } }

        #region Interface

        /// <summary>
        /// Sets the placement method.
        /// </summary>
        public void SetPlacementMethod(int value)
        {
            // Values that match no case are ignored. In each case the rule is converted first,
            // while CurrentRule still reports the old method, because the Change… helpers branch
            // on that old method; the option entries are updated afterwards.
            switch (value)
            {
                case (int)PlacementMethod.SingleOffset:
                    #region single offset

                    // The two GivenDistance arguments matter only when the rule lacks distances;
                    // otherwise the rule keeps its own.
                    this.ChangeOffsetAndDistanceDefinitionToSingleOffset(DistanceDefinitionMethod.GivenDistance, DistanceDefinitionMethod.GivenDistance);
                    this.m_placementMethod.Entry.Value = PlacementMethod.SingleOffset;
                    this.m_offsetMethod.Entry.Value = OffsetDefinitionMethod.SingleOffset;
                    break;
                    #endregion single offset

                case (int)PlacementMethod.OffsetAndRatio:
                    #region offset and ratio

                    // This converts the rule only when it is currently single or variable offset;
                    // an offset-and-ratio rule is left as it is.
                    this.ChangeOffsetAndDistanceDefinitionToOffsetAndRatio();
                    this.m_placementMethod.Entry.Value = PlacementMethod.OffsetAndRatio;
                    this.m_offsetMethod.Entry.Value = OffsetDefinitionMethod.OffsetAndRatio;
                    break;
                    #endregion offset and ratio

                case (int)PlacementMethod.VariableOffset:
                    #region variable offset

                    this.ChangeOffsetAndDistanceDefinitionToVariableOffset(DistanceDefinitionMethod.GivenDistance, DistanceDefinitionMethod.GivenDistance);
                    this.m_placementMethod.Entry.Value = PlacementMethod.VariableOffset;
                    this.m_offsetMethod.Entry.Value = OffsetDefinitionMethod.VariableOffset;
                    // Now that the offset method is VariableOffset, the ratio is derived from the
                    // entries. For example, distances 100→130 with offsets 2→5 give 10; when the
                    // offsets are nearly equal the ratio becomes 0.
                    this.UpdateRatio();
                    break;

                    #endregion variable offset
            }
        }

        /// <summary>
        /// Gets the spiral geometry.
        /// </summary>
        public BoolEntryHolder Spiralized { get { return this.m_spiralized; } }

        /// <summary>
        /// Sets the spiralized option.
        /// </summary>
        public void SetSpiralized(bool value)
        {
            // Only the entry changes here; the value reaches the rule through the spiralized
            // argument of UpdateOffsetAndDistanceDefinition.
            this.m_spiralized.Entry.Value = value;
        }

        /// <summary>
        /// Gets the geometry type.
        /// </summary>
        public OptionEntry<OffsetGeometryType> GeometryType { get { return this.m_offsetGeometryType.Entry; } }

        /// <summary>
        /// Sets the geometry type and comits the value.
        /// </summary>
        public OffsetGeometryType SetGeometryType(IObjectTracker objectTracker, int value)
        {
            // The int is cast to the enum without a range check, and an unchanged value returns at
            // once with no transaction.
            OffsetGeometryType newValue = (OffsetGeometryType)value;
            OffsetGeometryType oldValue = this.m_offsetGeometryType.Entry.Value;

            if (newValue != oldValue)
            {
                bool cancelled = false;
                // The new value is persisted inside a dynamic transaction, and
                // EndDynamicTransaction sits in finally so the transaction is closed even if
                // persisting throws.
                objectTracker.StartDynamicTransaction(null);
                try
                {
                    this.m_offsetGeometryType.Entry.Value = newValue;
                    objectTracker.PersistChanges(this.CurrentRule);

                    // The status is read before the transaction ends. InterruptedByCheckStop marks
                    // the change as rejected.
                    if (TransactionStatus.InterruptedByCheckStop == objectTracker.CurrentTransactionState.Status)
                        cancelled = true;
                }
                finally
                {
                    objectTracker.EndDynamicTransaction();
                }

                // A rejected change restores the old value. Whichever value survives is written to
                // both the entry and the rule, and that value is returned.
                if (cancelled)
                    newValue = oldValue;

                this.m_offsetGeometryType.Entry.Value = newValue;
                this.CurrentRule.GeometryType.Value = newValue;
            }

            return newValue;
        }

        /// <summary>
        /// Sets the start offset.
        /// </summary>
        public void SetStartOffset(OffsetEntry val)
        {
            // The start offset counts as driven when its parameter's rule is an
            // OffsetParameterByLinearEntity2dRule. In that case no change of offset form is made.
            bool isStartOffsetPassive = false;
            if (this.m_startOffset.Entry.Parameter != null && this.m_startOffset.Entry.Parameter.Rule != null && this.m_startOffset.Entry.Parameter.Rule is OffsetParameterByLinearEntity2dRule)
                isStartOffsetPassive = true;


            // val is only compared with the end offset, using exact equality rather than
            // DistancesNearEqual, and this method does not assign it. If either the dialog or the
            // rule is in single offset form, equal values keep or make a single offset and
            // different values make a variable one. For example, with an end offset of 3, a start
            // of 3 gives single and 2.5 gives variable.
            if (!isStartOffsetPassive)
                if (this.m_offsetMethod.Entry.Value == OffsetDefinitionMethod.SingleOffset)
                {
                    if (this.m_endOffset.Entry.Value == val.Value)
                        this.ChangeOffsetAndDistanceDefinitionToSingleOffset(this.m_startDistanceMethod.Entry.Value, this.m_endDistanceMethod.Entry.Value);
                    else
                        this.ChangeOffsetAndDistanceDefinitionToVariableOffset(this.m_startDistanceMethod.Entry.Value, this.m_endDistanceMethod.Entry.Value);
                }
                else if (this.CurrentRule.OffsetMethod.Value == OffsetDefinitionMethod.SingleOffset)
                {
                    if (this.m_endOffset.Entry.Value == val.Value)
                        this.ChangeOffsetAndDistanceDefinitionToSingleOffset(this.m_startDistanceMethod.Entry.Value, this.m_endDistanceMethod.Entry.Value);
                    else
                        this.ChangeOffsetAndDistanceDefinitionToVariableOffset(this.m_startDistanceMethod.Entry.Value, this.m_endDistanceMethod.Entry.Value);
                }
                else if (this.CurrentRule.OffsetMethod.Value != OffsetDefinitionMethod.OffsetAndRatio)
                {
                    if (this.m_endOffset.Entry.Value == val.Value)
                    {
                        this.ChangeOffsetAndDistanceDefinitionToSingleOffset(this.m_startDistanceMethod.Entry.Value, this.m_endDistanceMethod.Entry.Value);
                    }
                }

            // Runs at the end in every branch, including when the start offset is driven.
            this.SetPassiveEntries();
        }

        /// <summary>
        /// Sets the single offset.
        /// </summary>
        public void SetSingleOffset(OffsetEntry val)
        {
            // ChangeOffsetAndDistanceDefinitionToSingleOffset acts only on variable and
            // offset-and-ratio rules, so for a rule already in single form only the passive
            // entries are refreshed.
            this.ChangeOffsetAndDistanceDefinitionToSingleOffset(this.m_startDistanceMethod.Entry.Value, this.m_endDistanceMethod.Entry.Value);

            this.SetPassiveEntries();
        }

        /// <summary>
        /// Sets the unsigned offset.
        /// </summary>
        public void SetUnsignedSingleOffset(OffsetEntry val)
        {
            // Same path as SetSingleOffset. The unsigned entry itself reaches the rule only when
            // UpdateOffsetAndDistanceDefinition runs with UnsignedSingleOffset.
            this.ChangeOffsetAndDistanceDefinitionToSingleOffset(this.m_startDistanceMethod.Entry.Value, this.m_endDistanceMethod.Entry.Value);
            this.SetPassiveEntries();
        }

        /// <summary>
        /// Sets the end offset.
        /// </summary>
        public void SetEndOffset(OffsetEntry val)
        {
            // Uses the same test on the start offset's parameter as SetStartOffset; a driven start
            // offset blocks switching between single and variable form.
            bool isStartOffsetPassive = false;
            if (this.m_startOffset.Entry.Parameter != null && this.m_startOffset.Entry.Parameter.Rule != null && this.m_startOffset.Entry.Parameter.Rule is OffsetParameterByLinearEntity2dRule)
                isStartOffsetPassive = true;

            // The single-form branches compare val with the start offset: equal values keep a
            // single offset, different values make a variable one.
            if (this.m_offsetMethod.Entry.Value == OffsetDefinitionMethod.SingleOffset)
            {
                if (!isStartOffsetPassive)
                {
                    if (this.m_startOffset.Entry.Value == val.Value)
                        this.ChangeOffsetAndDistanceDefinitionToSingleOffset(this.m_startDistanceMethod.Entry.Value, this.m_endDistanceMethod.Entry.Value);
                    else
                        this.ChangeOffsetAndDistanceDefinitionToVariableOffset(this.m_startDistanceMethod.Entry.Value, this.m_endDistanceMethod.Entry.Value);
                }
            }
            else if (this.CurrentRule.OffsetMethod.Value == OffsetDefinitionMethod.SingleOffset)
            {
                if (!isStartOffsetPassive)
                {
                    if (this.m_startOffset.Entry.Value == val.Value)
                        this.ChangeOffsetAndDistanceDefinitionToSingleOffset(this.m_startDistanceMethod.Entry.Value, this.m_endDistanceMethod.Entry.Value);
                    else
                        this.ChangeOffsetAndDistanceDefinitionToVariableOffset(this.m_startDistanceMethod.Entry.Value, this.m_endDistanceMethod.Entry.Value);
                }
            }
            else if (this.CurrentRule.OffsetMethod.Value == OffsetDefinitionMethod.OffsetAndRatio)
            {
                // For offset-and-ratio rules that have an end distance or end length, the start
                // offset is back-solved from the end offset instead of changing form.
                if (this.CurrentRule.EndDistance != null || this.CurrentRule.EndLength != null)
                {
                    // Because the entry passed is non-null, UpdateEndOffsetToOffsetAndRatio takes
                    // its second branch, which reads m_endOffset rather than val.
                    this.UpdateEndOffsetToOffsetAndRatio(val);
                }
            }
            else
            {
                // Variable offset collapses to single when the new end equals the start offset; a
                // different end leaves the form unchanged.
                if (!isStartOffsetPassive)
                {
                    if (this.m_startOffset.Entry.Value == val.Value)
                        this.ChangeOffsetAndDistanceDefinitionToSingleOffset(this.m_startDistanceMethod.Entry.Value, this.m_endDistanceMethod.Entry.Value);
                }
            }

            this.SetPassiveEntries();
        }


        /// <summary>
        /// Sets the start distance.
        /// </summary>
        public void SetStartDistance(DistanceAlongEntry val)
        {
            // Start of the reference element's interval in base distance-along; values at or
            // before it mean "from the start of the element".
            double intervalStart = this.Element.AdjustDistanceAlongThisToDistanceAlongBase(0d);

            // A GivenDistance at or before the interval start, or any value within tolerance of
            // it, snaps to that start and switches the start method to EntireElement. For example,
            // with an interval start of 100, a value of 95 becomes 100.
            if ((this.m_startDistanceMethod.Entry.Value == DistanceDefinitionMethod.GivenDistance && (val.Value <= intervalStart)) ||
                                    ComparisonHelpers.DistancesNearEqual(val.Value, intervalStart))
            {
                // This writes into the caller's entry; SetStartDeltaDistance passes
                // m_startDistance.Entry itself, so the clamp lands in the controller's own value.
                val.Value = intervalStart;
                this.UpdateOffsetAndDistanceDefinition(this.m_offsetMethod.Entry.Value, DistanceDefinitionMethod.EntireElement, this.m_endDistanceMethod.Entry.Value, this.m_spiralized.Entry);
            }
            else if (this.m_placementMethod.Entry.Value == PlacementMethod.OffsetAndRatio)
            {
                // When the rule's end offset is constrained, the end becomes Calculated, so the
                // end distance follows from the start, the ratio and the end offset.
                if (this.CurrentRule.EndOffsetConstrained)
                {
                    this.UpdateOffsetAndDistanceDefinition(this.m_offsetMethod.Entry.Value, DistanceDefinitionMethod.GivenDistance, DistanceDefinitionMethod.Calculated, this.m_spiralized.Entry);
                }
                else
                {
                    this.UpdateOffsetAndDistanceDefinition(this.m_offsetMethod.Entry.Value, DistanceDefinitionMethod.GivenDistance, this.m_endDistanceMethod.Entry.Value, this.m_spiralized.Entry);
                }
            }
            else
            {
                this.UpdateOffsetAndDistanceDefinition(this.m_offsetMethod.Entry.Value, DistanceDefinitionMethod.GivenDistance, this.m_endDistanceMethod.Entry.Value, this.m_spiralized.Entry);
            }

            this.SetPassiveEntries();
        }

        /// <summary>
        /// Sets the delta start distance.
        /// </summary>
        public void SetStartDeltaDistance(DistanceAlongEntry val)
        {
            // delta is the change of the start distance, and adding it to the start makes it val.
            // Shifting the end by the same delta keeps the span. For example, start 100 and end
            // 150 with a new start of 110 give delta 10 and an end of 160. SetStartDistance may
            // still clamp the start afterwards.
            double delta = val.Value - this.m_startDistance.Entry.Value;
            this.m_startDistance.Entry.Value = this.m_startDistance.Entry.Value + delta;
            this.SetStartDistance(this.m_startDistance.Entry);
            this.m_endDistance.Entry.Value = this.m_endDistance.Entry.Value + delta;
            // A GivenLength end is re-applied through SetEndLength so the length stays the driving
            // value; otherwise the shifted end distance goes through SetEndDistance and its
            // clamping.
            if (this.m_endDistanceMethod.Entry.Value == DistanceDefinitionMethod.GivenLength)
                this.SetEndLength(this.EndLength.Entry);
            else this.SetEndDistance(this.m_endDistance.Entry);

            this.SetPassiveEntries();
        }

        /// <summary>
        /// Sets the delta end distance.
        /// </summary>
        public void SetEndDeltaDistance(DistanceAlongEntry val)
        {
            // delta is measured on the end distance but applied to the start, so the whole
            // interval moves. For example, end 150 and start 100 with a new end of 170 give delta
            // 20 and a start of 120.
            double delta = val.Value - this.m_endDistance.Entry.Value;
            this.m_startDistance.Entry.Value = this.m_startDistance.Entry.Value + delta;
            this.SetStartDistance(this.m_startDistance.Entry);
            // With GivenLength the end distance is not shifted here; it follows from start +
            // length when UpdatePassiveEntries runs.
            if (this.m_endDistanceMethod.Entry.Value == DistanceDefinitionMethod.GivenLength)
                this.SetEndLength(this.EndLength.Entry);
            else
            {
                this.m_endDistance.Entry.Value = this.m_endDistance.Entry.Value + delta;
                this.SetEndDistance(this.m_endDistance.Entry);
            }

            this.SetPassiveEntries();
        }

        /// <summary>
        /// Sets the end distance.
        /// </summary>
        public void SetEndDistance(DistanceAlongEntry val)
        {
            // Typing an end distance while the end offset is editable in offset-and-ratio form
            // turns the rule into a variable offset with a GivenDistance end, and both option
            // entries follow. val is not clamped on this path.
            if ((this.m_placementMethod.Entry.Value == PlacementMethod.OffsetAndRatio) && (this.m_endOffset.IsPassive == false))
            {
                this.ChangeOffsetAndDistanceDefinitionToVariableOffset(this.m_startDistanceMethod.Entry.Value, DistanceDefinitionMethod.GivenDistance);
                this.m_placementMethod.Entry.Value = PlacementMethod.VariableOffset;
                this.m_offsetMethod.Entry.Value = OffsetDefinitionMethod.VariableOffset;
            }
            else
            {
                // From here on the end distance drives and the end length is derived.
                this.m_endLength.IsPassive = true;
                this.m_endDistance.IsPassive = false;
                // End of the reference interval in base distance-along, computed from the full
                // length of the extended base geometry.
                double intervalEnd = this.Element.AdjustDistanceAlongThisToDistanceAlongBase(this.Element.BaseIntervalExtendedGeometry.Length);

                // Values past the interval end, or within tolerance of it, are clamped. For
                // example, with an interval end of 300, an input of 305 becomes 300.
                if ((val.Value > intervalEnd) || ComparisonHelpers.DistancesNearEqual(val.Value, intervalEnd))
                {
                    val.Value = intervalEnd;
                }
                // Only a GivenDistance end that reaches the interval end becomes EntireElement.
                // Any other current method, including EntireElement, switches to GivenDistance
                // here, and UpdateOffsetAndDistanceDefinition then turns a value at the end back
                // into EntireElement.
                if ((this.m_endDistanceMethod.Entry.Value == DistanceDefinitionMethod.GivenDistance) && val.Value >= intervalEnd)
                {
                    val.Value = intervalEnd;
                    this.UpdateOffsetAndDistanceDefinition(this.m_offsetMethod.Entry.Value, this.m_startDistanceMethod.Entry.Value, DistanceDefinitionMethod.EntireElement, this.m_spiralized.Entry);
                }
                else
                    this.UpdateOffsetAndDistanceDefinition(this.m_offsetMethod.Entry.Value, this.m_startDistanceMethod.Entry.Value, DistanceDefinitionMethod.GivenDistance, this.m_spiralized.Entry);
            }

            this.SetPassiveEntries();
        }

        /// <summary>
        /// Sets the length.
        /// </summary>
        public void SetEndLength(DistanceEntry val)
        {
            // Mirrors SetEndDistance: in offset-and-ratio form with an editable end offset, the
            // rule becomes a variable offset with a GivenLength end.
            if ((this.m_placementMethod.Entry.Value == PlacementMethod.OffsetAndRatio) && (this.m_endOffset.IsPassive == false))
            {
                this.ChangeOffsetAndDistanceDefinitionToVariableOffset(this.m_startDistanceMethod.Entry.Value, DistanceDefinitionMethod.GivenLength);
                this.m_placementMethod.Entry.Value = PlacementMethod.VariableOffset;
                this.m_offsetMethod.Entry.Value = OffsetDefinitionMethod.VariableOffset;
            }
            else
            {
                // The length becomes the driving value and the end distance is derived as start +
                // length.
                this.m_endLength.IsPassive = false;
                this.m_endDistance.IsPassive = true;

                // The clamp uses the whole length of the reference geometry, not the length
                // remaining after the start. For example, 250 on a 200-long element becomes 200.
                // UpdateOffsetAndDistanceDefinition caps the value further only when the length is
                // passive.
                if ((val.Value > Element.BaseIntervalExtendedGeometry.Length) || ComparisonHelpers.DistancesNearEqual(val.Value, Element.BaseIntervalExtendedGeometry.Length))
                {
                    val.Value = Element.BaseIntervalExtendedGeometry.Length;
                }

                this.UpdateOffsetAndDistanceDefinition(this.m_offsetMethod.Entry.Value, this.m_startDistanceMethod.Entry.Value, DistanceDefinitionMethod.GivenLength, this.m_spiralized.Entry);
            }

            this.SetPassiveEntries();
        }

        /// <summary>
        /// Sets the ratio.
        /// </summary>
        public void SetRatio(RatioEntry val)
        {
            // A zero ratio skips every recomputation, but the rule is still switched to
            // offset-and-ratio form below.
            if (Math.Abs(val.Value.DecimalRatio) > 0.0d)
            {
                // Whichever entry is passive is the one recalculated: the end offset from the
                // ratio, or else the length and end distance from the ratio.
                if (this.m_endOffset.IsPassive)
                {
                    this.UpdateEndOffsetToRatio();
                }
                else if (this.m_endDistance.IsPassive)
                {
                    this.UpdateLengthToRatio();
                }
                else
                {
                    //When Ratio is the last edited value
                    if (!this.CurrentRule.EndDistanceConstrained)
                    {
                        this.UpdateLengthToRatio();
                    }
                    else if (!this.CurrentRule.EndOffsetConstrained)
                    {
                        this.UpdateEndOffsetToRatio();
                    }
                    else this.UpdateEndOffsetToRatio();
                }
            }

            // Converts single and variable rules; an offset-and-ratio rule is left in its form.
            if (this.CurrentRule.OffsetMethod.Value != OffsetDefinitionMethod.OffsetAndRatio)
            {
                this.ChangeOffsetAndDistanceDefinitionToOffsetAndRatio();
            }
            this.SetPassiveEntries();
        }

        /// <summary>
        /// Sets Element.
        /// </summary>
        public void SetElement(LinearEntity2d element)
        {
            // Only the reference is stored. No rule is rebuilt, and the interval used for clamping
            // changes from the next setter on.
            m_refElement = element;
        }

        /// <summary>
        /// Sets the mirror rule.
        /// </summary>
        public void SetCurrentRuleMirror(OffsetDefinitionMethod offsetDefMethod, DistanceDefinitionMethod startDefMethod
                                                    , DistanceAlongEntry newStartDAEntry, DistanceDefinitionMethod endDefMethod
                                                    , DistanceAlongEntry newEndDAEntry, BoolEntry spiralized)
        {
            // Builds definitions for the same element on the opposite side. Every offset and the
            // ratio are negated, while the distances come from the arguments. For example, offsets
            // 2→5 with ratio 10 become -2→-5 with ratio -10, and the ratio formula still holds: 30
            // / (-3) = -10.
            OffsetDefinition offsDefinition = new OffsetDefinition();
            DistanceDefinition distDefinition = new DistanceDefinition(startDefMethod, newStartDAEntry
                                                    , endDefMethod, newEndDAEntry);
            // For GivenLength, the controller's own end length is used, since the arguments carry
            // only distance-along entries.
            if (endDefMethod == DistanceDefinitionMethod.GivenLength)
                distDefinition.SetDistanceByEndLength(m_endLength.Entry);

            // Offset methods without a case here, such as UnsignedSingleOffset, leave the offset
            // definition empty.
            switch (offsetDefMethod)
            {
                case OffsetDefinitionMethod.SingleOffset:
                    {
                        OffsetEntry newOffsetEntry = new OffsetEntry(-1 * this.m_offset.Entry.Value);
                        offsDefinition.SetSingleOffset(newOffsetEntry);
                    }
                    break;
                case OffsetDefinitionMethod.VariableOffset:
                    {
                        OffsetEntry newStartOffEntry = new OffsetEntry(-1*this.m_startOffset.Entry.Value);
                        OffsetEntry newEndOffEntry = new OffsetEntry(-1* this.m_endOffset.Entry.Value);
                        offsDefinition.SetVariableOffsetByStartAndEndOffset(newStartOffEntry, newEndOffEntry);
                    }
                    break;
                case OffsetDefinitionMethod.OffsetAndRatio:
                    {
                        OffsetEntry newStartOffEntry = new OffsetEntry(-1 * this.m_startOffset.Entry.Value);
                        OffsetEntry newEndOffEntry = new OffsetEntry(-1 * this.m_endOffset.Entry.Value);
                        RatioEntry newRatioEntry = new RatioEntry(new Ratio(-this.m_ratio.Entry.Value.DecimalRatio));
                        offsDefinition.SetStartOffsetAndRatio(newStartOffEntry, newEndOffEntry, newRatioEntry);
                    }
                    break;
            }

            // The spiral entry is updated before the rule is built, so the entry and the new rule
            // agree.
            this.SetSpiralized(spiralized.Value);

            // Replaces CurrentRule outright; the previous rule is not updated.
            this.CurrentRule = new LinElemToLinElemVariableOffsetRule(this.CivilModel, this.Element, offsDefinition, distDefinition, spiralized, this.ReversSolution.Entry, this.m_factory);

            // Makes the next UpdateOffsetAndDistanceDefinition build a fresh rule again and skip
            // SetPlacementMethod.
            this.m_mirror = true;
        }

        #endregion Interface

        #region ACTIONS

        #region SET ENTRIES

        /// <summary>
        /// Initializes to null entries.
        /// </summary>
        private void InitializeNullEntries()
        {
            // Only holders that are still null receive defaults, so values loaded by SetEntries
            // survive. The defaults are: no reverse solution, single offset placement and method,
            // IntervalExtendedGeometry, zero offsets, distances and ratio, EntireElement on both
            // ends, and the Left side.
            if (null == this.m_reverseSolution)
                m_reverseSolution = new OptionEntryHolder<OptionEntry<ReverseSolution>>(new OptionEntry<ReverseSolution>(ReverseSolution.False));

            if (null == this.m_placementMethod)
                m_placementMethod = new OptionEntryHolder<OptionEntry<PlacementMethod>>(new OptionEntry<PlacementMethod>(PlacementMethod.SingleOffset));

            if (null == this.m_offsetGeometryType)
                m_offsetGeometryType = new OptionEntryHolder<OptionEntry<OffsetGeometryType>>(new OptionEntry<OffsetGeometryType>(OffsetGeometryType.IntervalExtendedGeometry));

            if (null == this.m_offsetMethod)
                m_offsetMethod = new OptionEntryHolder<OptionEntry<OffsetDefinitionMethod>>(new OptionEntry<OffsetDefinitionMethod>(OffsetDefinitionMethod.SingleOffset));

            if (null == this.m_unsignedOffset)
                m_unsignedOffset = new EntryHolder<OffsetEntry>(new OffsetEntry(0));

            if (null == this.m_offset)
                m_offset = new EntryHolder<OffsetEntry>(new OffsetEntry(0));

            if (null == this.m_startOffset)
                m_startOffset = new EntryHolder<OffsetEntry>(new OffsetEntry(0));

            if (null == this.m_endOffset)
                m_endOffset = new EntryHolder<OffsetEntry>(new OffsetEntry(0));

            if (null == this.m_startDistance)
                m_startDistance = new EntryHolder<DistanceAlongEntry>(new DistanceAlongEntry(0, 4));

            if (null == this.m_endDistance)
                m_endDistance = new EntryHolder<DistanceAlongEntry>(new DistanceAlongEntry(0, 4));

            if (null == this.m_endLength)
                m_endLength = new EntryHolder<DistanceEntry>(new DistanceEntry(0));

            if (null == this.m_startDistanceMethod)
                m_startDistanceMethod = new OptionEntryHolder<OptionEntry<DistanceDefinitionMethod>>(new OptionEntry<DistanceDefinitionMethod>(DistanceDefinitionMethod.EntireElement));

            if (null == this.m_endDistanceMethod)
                m_endDistanceMethod = new OptionEntryHolder<OptionEntry<DistanceDefinitionMethod>>(new OptionEntry<DistanceDefinitionMethod>(DistanceDefinitionMethod.EntireElement));

            if (null == this.m_ratio)
            {
                Ratio ratio = new Ratio(0.0d);
                m_ratio = new EntryHolder<RatioEntry>(new RatioEntry(ratio));
            }

            if (null == this.m_offsetSide)
                m_offsetSide = new OptionEntryHolder<OptionEntry<OffsetSide>>(new OptionEntry<OffsetSide>(OffsetSide.Left));

            if (null == this.m_spiralized)
                m_spiralized = new BoolEntryHolder(new BoolEntry());

            // Reset on every call, unlike the holders; UpdatePassiveEntries recomputes it.
            this.m_lengthAlong = 0.0d;

            PointEntryHolder.CreateIfUndefined(ref this.m_startPoint, this);
            PointEntryHolder.CreateIfUndefined(ref this.m_endPoint, this);
        }

        /// <summary>
        /// Initialize the entries.
        /// </summary>
        private void InitEntries()
        {
            // Makes every value entry editable, including the ratio. The reverse-solution and
            // spiral holders are not touched here.
            this.m_unsignedOffset.IsPassive = false;
            this.m_offset.IsPassive = false;
            this.m_startOffset.IsPassive = false;
            this.m_endOffset.IsPassive = false;
            this.m_endDistance.IsPassive = false;
            this.m_startDistance.IsPassive = false;
            this.m_endLength.IsPassive = false;
            this.m_ratio.IsPassive = false;
        }

        /// <summary>
        /// Sets the entries.
        /// </summary>
        private void SetEntries()
        {
            // Option holders are built around the rule's option entries as the rule returns them,
            // while value entries below are taken through ShallowCopy.
            this.m_reverseSolution = new OptionEntryHolder<OptionEntry<ReverseSolution>>(this.CurrentRule.SolutionSelection);
            this.m_offsetMethod = new OptionEntryHolder<OptionEntry<OffsetDefinitionMethod>>(this.CurrentRule.OffsetMethod);
            this.m_startDistanceMethod = new OptionEntryHolder<OptionEntry<DistanceDefinitionMethod>>(this.CurrentRule.StartDistanceMethod);
            this.m_endDistanceMethod = new OptionEntryHolder<OptionEntry<DistanceDefinitionMethod>>(this.CurrentRule.EndDistanceMethod);
            this.m_refElement = this.CurrentRule.LinearElementReference;
            this.m_offsetGeometryType = new OptionEntryHolder<OptionEntry<OffsetGeometryType>>(this.CurrentRule.GeometryType);
            this.m_spiralized = new BoolEntryHolder(this.CurrentRule.Spiralized);

            // The unsigned form returns early, so offsets and distances keep their current or
            // default values, and m_method is not updated at the end of this method.
            if (this.m_offsetMethod.Entry.Value == OffsetDefinitionMethod.UnsignedSingleOffset)
            {
                this.m_unsignedOffset = new EntryHolder<OffsetEntry>((OffsetEntry)this.CurrentRule.UnsignedOffset.ShallowCopy());
                this.m_offsetSide = new OptionEntryHolder<OptionEntry<OffsetSide>>(this.CurrentRule.UnsignedOffsetSide);
                this.m_placementMethod = new OptionEntryHolder<OptionEntry<PlacementMethod>>(new OptionEntry<PlacementMethod>(PlacementMethod.SingleOffset));
                return;
            }
            // Start and end offsets are both set to the single value, so a later switch to
            // variable form starts from a flat offset.
            if (this.m_offsetMethod.Entry.Value == OffsetDefinitionMethod.SingleOffset
                    && this.CurrentRule?.SingleOffset != null)
            {
                this.m_offset = new EntryHolder<OffsetEntry>((OffsetEntry)this.CurrentRule.SingleOffset.ShallowCopy());
                this.m_placementMethod = new OptionEntryHolder<OptionEntry<PlacementMethod>>(new OptionEntry<PlacementMethod>(PlacementMethod.SingleOffset));
                this.m_startOffset = new EntryHolder<OffsetEntry>(new OffsetEntry(this.CurrentRule.SingleOffset.Value));
                this.m_endOffset = new EntryHolder<OffsetEntry>(new OffsetEntry(this.CurrentRule.SingleOffset.Value));

                // An EntireElement start takes the interval start of the reference element;
                // without an element, the holder is left as it was.
                if (this.m_startDistanceMethod.Entry.Value != DistanceDefinitionMethod.EntireElement)
                {
                    this.m_startDistance = new EntryHolder<DistanceAlongEntry>((DistanceAlongEntry)this.CurrentRule.StartDistance.ShallowCopy());
                }
                else if (this.Element != null)
                    this.m_startDistance = new EntryHolder<DistanceAlongEntry>(new DistanceAlongEntry(Element.AdjustDistanceAlongThisToDistanceAlongBase(0.0d), 4));

                // GivenDistance copies the end distance and derives length = end - start.
                // GivenLength copies the length and derives end = start + length; for example,
                // start 100 with length 50 gives an end of 150.
                if (this.m_endDistanceMethod.Entry.Value == DistanceDefinitionMethod.GivenDistance && this.m_startDistance != null)
                {
                    this.m_endDistance = new EntryHolder<DistanceAlongEntry>((DistanceAlongEntry)this.CurrentRule.EndDistance.ShallowCopy());
                    this.m_endLength = new EntryHolder<DistanceEntry>(new DistanceEntry((CurrentRule.EndDistance.Value - this.m_startDistance.Entry.Value)));
                }
                else if (this.m_endDistanceMethod.Entry.Value == DistanceDefinitionMethod.GivenLength && this.m_startDistance != null)
                {
                    this.m_endLength = new EntryHolder<DistanceEntry>((DistanceEntry)this.CurrentRule.EndLength.ShallowCopy());
                    this.m_endDistance = new EntryHolder<DistanceAlongEntry>(new DistanceAlongEntry((this.m_startDistance.Entry.Value + CurrentRule.EndLength.Value), 4));
                }
                else if (this.Element != null)
                {
                    this.m_endDistance = new EntryHolder<DistanceAlongEntry>(new DistanceAlongEntry(Element.AdjustDistanceAlongThisToDistanceAlongBase(CurrentRule.LinearElementReference.BaseIntervalExtendedGeometry.Length), 4));
                    if ((this.m_startDistanceMethod.Entry.Value != DistanceDefinitionMethod.EntireElement) && (CurrentRule.EndDistance != null))
                        this.m_endLength = new EntryHolder<DistanceEntry>(new DistanceEntry((CurrentRule.EndDistance.Value - this.m_startDistance.Entry.Value)));
                    else if (CurrentRule.LinearElementReference != null)
                        this.m_endLength = new EntryHolder<DistanceEntry>(new DistanceEntry(CurrentRule.LinearElementReference.BaseIntervalExtendedGeometry.Length - this.m_startDistance.Entry.Value));
                }
            }
            // Unlike the single form, an EntireElement start is set to 0.0 here rather than to the
            // interval start.
            if (this.m_offsetMethod.Entry.Value == OffsetDefinitionMethod.VariableOffset)
            {
                this.m_startOffset = new EntryHolder<OffsetEntry>((OffsetEntry)this.CurrentRule.StartOffset.ShallowCopy());
                this.m_endOffset = new EntryHolder<OffsetEntry>((OffsetEntry)this.CurrentRule.EndOffset.ShallowCopy());

                if (this.m_startDistanceMethod.Entry.Value != DistanceDefinitionMethod.EntireElement)
                {
                    this.m_startDistance = new EntryHolder<DistanceAlongEntry>((DistanceAlongEntry)this.CurrentRule.StartDistance.ShallowCopy());
                }
                else this.m_startDistance = new EntryHolder<DistanceAlongEntry>(new DistanceAlongEntry(0.0d, 4));

                // Same end handling as above; with EntireElement at both ends, the length is the
                // full reference length.
                if (this.m_endDistanceMethod.Entry.Value == DistanceDefinitionMethod.GivenDistance)
                {
                    this.m_endDistance = new EntryHolder<DistanceAlongEntry>((DistanceAlongEntry)this.CurrentRule.EndDistance.ShallowCopy());
                    this.m_endLength = new EntryHolder<DistanceEntry>(new DistanceEntry((this.m_endDistance.Entry.Value - this.m_startDistance.Entry.Value)));
                }
                else if (this.m_endDistanceMethod.Entry.Value == DistanceDefinitionMethod.GivenLength)
                {
                    this.m_endLength = new EntryHolder<DistanceEntry>((DistanceEntry)this.CurrentRule.EndLength.ShallowCopy());
                    this.m_endDistance = new EntryHolder<DistanceAlongEntry>(new DistanceAlongEntry((this.m_startDistance.Entry.Value + this.m_endLength.Entry.Value), 4));

                }
                else if (this.Element != null && this.CurrentRule.LinearElementReference != null)
                {
                    this.m_endDistance = new EntryHolder<DistanceAlongEntry>(new DistanceAlongEntry((Element.AdjustDistanceAlongThisToDistanceAlongBase(this.CurrentRule.LinearElementReference.BaseIntervalExtendedGeometry.Length)), 4));
                    if (this.m_startDistanceMethod.Entry.Value != DistanceDefinitionMethod.EntireElement)
                        this.m_endLength = new EntryHolder<DistanceEntry>(new DistanceEntry((this.m_endDistance.Entry.Value - this.m_startDistance.Entry.Value)));
                    else this.m_endLength = new EntryHolder<DistanceEntry>(new DistanceEntry(this.CurrentRule.LinearElementReference.BaseIntervalExtendedGeometry.Length));
                }

                this.m_placementMethod = new OptionEntryHolder<OptionEntry<PlacementMethod>>(new OptionEntry<PlacementMethod>(PlacementMethod.VariableOffset));
            }
            // The single offset is reset to zero. The end offset is replaced only when the rule
            // has one; otherwise the current holder is kept.
            if (this.m_offsetMethod.Entry.Value == OffsetDefinitionMethod.OffsetAndRatio)
            {
                this.m_offset = new EntryHolder<OffsetEntry>(new OffsetEntry(0.0d));
                this.m_startOffset = new EntryHolder<OffsetEntry>((OffsetEntry)this.CurrentRule.StartOffset.ShallowCopy());
                if (this.CurrentRule.EndOffset != null)
                {
                    this.m_endOffset = new EntryHolder<OffsetEntry>((OffsetEntry)this.CurrentRule.EndOffset.ShallowCopy());
                }
                this.m_ratio = new EntryHolder<RatioEntry>((RatioEntry)this.CurrentRule.Ratio.ShallowCopy());

                // An EntireElement start is stored as 0.0, as in the variable form.
                if (this.m_startDistanceMethod.Entry.Value == DistanceDefinitionMethod.EntireElement)
                {
                    this.m_startDistance = new EntryHolder<DistanceAlongEntry>(new DistanceAlongEntry(0.0d, 4));

                }
                else this.m_startDistance = new EntryHolder<DistanceAlongEntry>((DistanceAlongEntry)this.CurrentRule.StartDistance.ShallowCopy());

                if (this.m_endDistanceMethod.Entry.Value == DistanceDefinitionMethod.GivenDistance)
                {
                    this.m_endDistance = new EntryHolder<DistanceAlongEntry>((DistanceAlongEntry)this.CurrentRule.EndDistance.ShallowCopy());
                    this.m_endLength = new EntryHolder<DistanceEntry>(new DistanceEntry((this.CurrentRule.EndDistance.Value - this.m_startDistance.Entry.Value)));
                }
                else if (this.m_endDistanceMethod.Entry.Value == DistanceDefinitionMethod.GivenLength)
                {
                    this.m_endLength = new EntryHolder<DistanceEntry>((DistanceEntry)this.CurrentRule.EndLength.ShallowCopy());
                    this.m_endDistance = new EntryHolder<DistanceAlongEntry>(new DistanceAlongEntry((this.m_startDistance.Entry.Value + this.CurrentRule.EndLength.Value), 4));
                }
                else if (this.Element != null && this.CurrentRule.LinearElementReference != null)
                {
                    this.m_endDistance = new EntryHolder<DistanceAlongEntry>(new DistanceAlongEntry((Element.AdjustDistanceAlongThisToDistanceAlongBase(this.CurrentRule.LinearElementReference.BaseIntervalExtendedGeometry.Length)), 4));
                    this.m_endLength = new EntryHolder<DistanceEntry>(new DistanceEntry((this.CurrentRule.LinearElementReference.BaseIntervalExtendedGeometry.Length)));
                }

                // Placement is always derived from the offset method loaded here.
                this.m_placementMethod = new OptionEntryHolder<OptionEntry<PlacementMethod>>(new OptionEntry<PlacementMethod>(PlacementMethod.OffsetAndRatio));
            }

            // Recorded so UpdateEntries can detect a later change of offset method.
            this.m_method = this.m_offsetMethod.Entry.Value;
        }

        /// <summary>
        /// Sets the passive entries.
        /// </summary>
        private void SetPassiveEntries()
        {
            // Nothing changes while the rule has no valid target element.
            if (this.TargetElement == null) return;

            // Every value entry is made passive first and then re-enabled per method, so only the
            // entries listed below stay editable. m_unsignedOffset is not reset here.
            this.m_offset.IsPassive = true;
            this.m_startOffset.IsPassive = true;
            this.m_startDistance.IsPassive = true;
            this.m_endOffset.IsPassive = true;
            this.m_endDistance.IsPassive = true;
            this.m_endLength.IsPassive = true;
            this.m_ratio.IsPassive = true;

            this.m_reverseSolution.IsPassive = false;
            this.m_spiralized.IsPassive = false;

            // The start distance is editable unless the start is EntireElement. The end distance
            // is editable only with GivenDistance, and the length only with GivenLength.
            this.m_startDistance.IsPassive = (this.m_startDistanceMethod.Entry.Value == DistanceDefinitionMethod.EntireElement);
            this.m_endDistance.IsPassive = (this.m_endDistanceMethod.Entry.Value != DistanceDefinitionMethod.GivenDistance);
            this.m_endLength.IsPassive = (this.m_endDistanceMethod.Entry.Value != DistanceDefinitionMethod.GivenLength);

            if (this.m_offsetMethod.Entry.Value == OffsetDefinitionMethod.SingleOffset)
            {
                this.m_offset.IsPassive = false;
            }
            else if (this.m_offsetMethod.Entry.Value == OffsetDefinitionMethod.UnsignedSingleOffset)
            {
                this.m_unsignedOffset.IsPassive = false;
            }
            else if (this.m_offsetMethod.Entry.Value == OffsetDefinitionMethod.OffsetAndRatio)
            {
                this.m_startOffset.IsPassive = false;
                // In offset-and-ratio form, the end offset is editable only when neither end
                // distance nor length is being entered and the rule constrains the end offset;
                // otherwise it is derived from the ratio.
                this.m_endOffset.IsPassive = !this.m_endDistance.IsPassive || !this.m_endLength.IsPassive || !this.CurrentRule.EndOffsetConstrained;
                // The start distance is made editable here even when the start method is
                // EntireElement.
                this.m_startDistance.IsPassive = false;
                this.m_ratio.IsPassive = false;
            }
            else if (this.m_offsetMethod.Entry.Value == OffsetDefinitionMethod.VariableOffset)
            {
                // Variable form leaves the ratio passive, so UpdatePassiveEntries recomputes it
                // from distances and offsets.
                this.m_startOffset.IsPassive = false;
                this.m_startDistance.IsPassive = false;
                this.m_endOffset.IsPassive = false;
            }

            // Passive values are recomputed only after every flag is final, because each
            // derivation reads the flags.
            this.UpdatePassiveEntries();
        }

        #endregion SET ENTRIES

        /// <summary>
        /// Gets the target linear element.
        /// </summary>
        public LinearElement TargetElement
        {
            get
            {
                // Returns null when there is no rule, no target entity, or a target in any state
                // other than Valid; both passive-entry methods return early on that null.
                if ((this.CurrentRule == null) || (this.CurrentRule.TargetLinearEntity == null) || (this.CurrentRule.TargetLinearEntity.State != State.Valid))
                    return null;
                else return this.CurrentRule.TargetLinearEntity.BaseGeometry;
            }
        }

        /// <summary>
        /// Gets the reference element.
        /// </summary>
        public LinearEntity2d Element { get { return this.m_refElement; } }

        /// <summary>
        /// Gets the target linear entity2d
        /// </summary>
        private LinearEntity2d TargetLinearEntity2d
        {
            get
            {
                // Gives null instead of throwing while no rule exists.
                if (null == this.CurrentRule)
                    return null;
                return this.CurrentRule.TargetLinearEntity;
            }
        }

        /// <summary>
        /// Span between the start and end distance entries, 0 when either entry is missing. For
        /// example, 100 → 150 gives 50, and an end before the start gives a negative value.
        /// </summary>
        private double GetLengthAlong()
        {
            double lengthALong = 0.0d;

            if (this.StartDistance.Entry != null && this.EndDistance.Entry != null)
            {
                lengthALong = this.EndDistance.Entry.Value - this.StartDistance.Entry.Value;
            }

            return lengthALong;
        }

        /// <summary>
        /// Acts only when the rule is in single or offset-and-ratio form; rules in other forms are
        /// left unchanged. Entries are set on the rule directly, without the clamping done in
        /// UpdateOffsetAndDistanceDefinition.
        /// </summary>
        private void ChangeOffsetAndDistanceDefinitionToVariableOffset(DistanceDefinitionMethod startDefinition, DistanceDefinitionMethod endDefinition)
        {
            if (this.CurrentRule.OffsetMethod.Value == OffsetDefinitionMethod.SingleOffset)
            {
                // Missing start or end holders are seeded from the single offset value, so the
                // variable offset begins flat.
                if (this.m_startOffset == null)
                    m_startOffset = new EntryHolder<OffsetEntry>(new OffsetEntry(this.m_offset.Entry.Value));
                if (this.m_endOffset == null)
                    m_endOffset = new EntryHolder<OffsetEntry>(new OffsetEntry(this.m_offset.Entry.Value));

                OffsetDefinition offsDefinition = new OffsetDefinition(this.m_startOffset.Entry, this.m_endOffset.Entry);
                this.CurrentRule.SetOffsetDefinition(offsDefinition);

                // The distance definition is replaced only when the rule has no start distance, or
                // has neither an end distance nor an end length; otherwise the rule keeps its own
                // distances and the method arguments are not used.
                if (this.CurrentRule.StartDistance == null || ((this.CurrentRule.EndDistance == null) && (this.CurrentRule.EndLength == null)))
                {
                    DistanceDefinition distDefinition = new DistanceDefinition();
                    distDefinition.SetDistanceByStartDistance(this.StartDistance.Entry, startDefinition);
                    if (endDefinition == DistanceDefinitionMethod.GivenLength)
                        distDefinition.SetDistanceByEndLength(this.EndLength.Entry);
                    else distDefinition.SetDistanceByEndDistance(this.EndDistance.Entry, endDefinition);

                    // The reference element is passed along with the definition so the rule can
                    // resolve distances against it.
                    this.CurrentRule.SetDistanceDefinition(distDefinition, this.Element);
                }

            }
            if (this.CurrentRule.OffsetMethod.Value == OffsetDefinitionMethod.OffsetAndRatio)
            {
                if (this.m_startOffset == null)
                    m_startOffset = new EntryHolder<OffsetEntry>(new OffsetEntry(this.m_startOffset.Entry.Value));
                if (this.m_endOffset == null)
                    m_endOffset = new EntryHolder<OffsetEntry>(new OffsetEntry(this.m_startOffset.Entry.Value));

                // The variable definition reuses the start and end offset entries that the
                // offset-and-ratio form was using.
                OffsetDefinition offsDefinition = new OffsetDefinition(this.m_startOffset.Entry, this.m_endOffset.Entry);
                this.CurrentRule.SetOffsetDefinition(offsDefinition);

                if (this.CurrentRule.StartDistance == null || ((this.CurrentRule.EndDistance == null) && (this.CurrentRule.EndLength == null)))
                {
                    DistanceDefinition distDefinition = new DistanceDefinition();
                    distDefinition.SetDistanceByStartDistance(this.StartDistance.Entry, startDefinition);
                    if (endDefinition == DistanceDefinitionMethod.GivenLength)
                        distDefinition.SetDistanceByEndLength(this.EndLength.Entry);
                    else distDefinition.SetDistanceByEndDistance(this.EndDistance.Entry, endDefinition);

                    this.CurrentRule.SetDistanceDefinition(distDefinition, this.Element);
                }

            }
        }

        /// <summary>
        /// Rules already in single or unsigned form are left unchanged.
        /// </summary>
        private void ChangeOffsetAndDistanceDefinitionToSingleOffset(DistanceDefinitionMethod startDefinition, DistanceDefinitionMethod endDefinition)
        {
            if (this.CurrentRule.OffsetMethod.Value == OffsetDefinitionMethod.VariableOffset)
            {
                // Variable to single keeps the start offset value; the end offset is dropped from
                // the definition.
                OffsetDefinition offsDefinition = new OffsetDefinition(this.m_startOffset.Entry);
                this.CurrentRule.SetOffsetDefinition(offsDefinition);

                if (this.CurrentRule.StartDistance == null || ((this.CurrentRule.EndDistance == null) && (this.CurrentRule.EndLength == null)))
                {
                    DistanceDefinition distDefinition = new DistanceDefinition();
                    distDefinition.SetDistanceByStartDistance(this.StartDistance.Entry, startDefinition);
                    if (endDefinition == DistanceDefinitionMethod.GivenLength)
                        distDefinition.SetDistanceByEndLength(this.EndLength.Entry);
                    else distDefinition.SetDistanceByEndDistance(this.EndDistance.Entry, endDefinition);

                    this.CurrentRule.SetDistanceDefinition(distDefinition, this.Element);
                }
            }
            if (this.CurrentRule.OffsetMethod.Value == OffsetDefinitionMethod.OffsetAndRatio)
            {
                // Offset-and-ratio to single takes m_offset, which SetEntries sets to 0.0 when it
                // loads an offset-and-ratio rule.
                OffsetDefinition offsDefinition = new OffsetDefinition(this.m_offset.Entry);
                this.CurrentRule.SetOffsetDefinition(offsDefinition);

                // As in the other helpers, distances are rebuilt only when the rule lacks them.
                if (this.CurrentRule.StartDistance == null || ((this.CurrentRule.EndDistance == null) && (this.CurrentRule.EndLength == null)))
                {
                    DistanceDefinition distDefinition = new DistanceDefinition();
                    distDefinition.SetDistanceByStartDistance(this.StartDistance.Entry, startDefinition);
                    if (endDefinition == DistanceDefinitionMethod.GivenLength)
                        distDefinition.SetDistanceByEndLength(this.EndLength.Entry);
                    else distDefinition.SetDistanceByEndDistance(this.EndDistance.Entry, endDefinition);

                    this.CurrentRule.SetDistanceDefinition(distDefinition, this.Element);
                }
            }
        }

        /// <summary>
        /// Only single and variable rules are converted. When the rule constrains only the end
        /// offset, the end method becomes Calculated so the end distance follows from the ratio;
        /// the other two branches keep the current end method.
        /// </summary>
        private void ChangeOffsetAndDistanceDefinitionToOffsetAndRatio()
        {
            if ((this.CurrentRule.OffsetMethod.Value == OffsetDefinitionMethod.SingleOffset) ||
                (this.CurrentRule.OffsetMethod.Value == OffsetDefinitionMethod.VariableOffset))
            {
                if (this.CurrentRule.EndDistanceConstrained)
                {
                    this.UpdateOffsetAndDistanceDefinition(OffsetDefinitionMethod.OffsetAndRatio
                                                                    , this.StartDistanceMethod.Entry.Value, this.EndDistanceMethod.Entry.Value, this.m_spiralized.Entry);
                }
                else if (this.CurrentRule.EndOffsetConstrained)
                {
                    this.UpdateOffsetAndDistanceDefinition(OffsetDefinitionMethod.OffsetAndRatio
                                                                    , this.StartDistanceMethod.Entry.Value, DistanceDefinitionMethod.Calculated, this.m_spiralized.Entry);
                }
                else
                {
                    this.UpdateOffsetAndDistanceDefinition(OffsetDefinitionMethod.OffsetAndRatio
                                                                    , this.StartDistanceMethod.Entry.Value, this.EndDistanceMethod.Entry.Value, this.m_spiralized.Entry);
                }
            }
        }

        /// <summary>
        /// Does nothing unless the rule is in offset-and-ratio form and has an end distance or end
        /// length.
        /// </summary>
        private void UpdateEndOffsetToOffsetAndRatio(OffsetEntry newOffsetEntry)
        {
            if (OffsetDefinitionMethod.OffsetAndRatio == this.CurrentRule.OffsetMethod.Value)
            {
                if (this.CurrentRule.EndDistance != null || this.CurrentRule.EndLength != null)
                {
                    // With no entry, a new end offset holder replaces the old one: end = start +
                    // (end distance - start distance) / ratio. For example, start 2, distances
                    // 100→130 and ratio 10 give 5. A zero ratio leaves end equal to start.
                    if (newOffsetEntry == null)
                    {
                        this.m_endOffset = new EntryHolder<OffsetEntry>(new OffsetEntry(this.m_startOffset.Entry.Value));
                        double ratio = this.m_ratio.Entry.Value.DecimalRatio;
                        if (Math.Abs(ratio) > 0.0d)
                        {
                            this.m_endOffset.Entry.Value = ((this.m_endDistance.Entry.Value - this.m_startDistance.Entry.Value) / ratio) + this.m_startOffset.Entry.Value;
                        }
                    }
                    else
                    {
                        // With an entry, the start offset is back-solved from the existing end
                        // offset: start = end - span / ratio, so 5 - 30/10 = 2. An exactly zero
                        // ratio leaves the start unchanged.
                        double ratio = this.m_ratio.Entry.Value.DecimalRatio;
                        if (ratio != 0.0d)
                            this.m_startOffset.Entry.Value = this.m_endOffset.Entry.Value - ((this.m_endDistance.Entry.Value - this.m_startDistance.Entry.Value) / ratio);
                    }
                }
            }
        }

        ///[Geometric Controller utilities]

        /// <summary>
        /// Updates the offset and distance definition of the current rule.
        /// </summary>
        public void UpdateOffsetAndDistanceDefinition(OffsetDefinitionMethod offsetDefMethod, DistanceDefinitionMethod startDefMethod, DistanceDefinitionMethod endDefMethod, BoolEntry spiralized)
        {
            // Central rebuild. The offset and distance definitions come from the current entries,
            // start and end are clamped to the reference interval, and the result either creates a
            // new rule or updates the existing one.
            OffsetDefinition offsDefinition = new OffsetDefinition();
            DistanceDefinition distDefinition = new DistanceDefinition();

            // d1 and d2 are the interval start and end in base distance-along; every distance
            // below is held between them.
            double d1 = this.Element.AdjustDistanceAlongThisToDistanceAlongBase(0.0d);
            double d2 = this.Element.AdjustDistanceAlongThisToDistanceAlongBase(this.Element.BaseIntervalExtendedGeometry.Length);

            switch (offsetDefMethod)
            {
                case OffsetDefinitionMethod.SingleOffset:
                    offsDefinition.SetSingleOffset(this.m_offset.Entry);
                    break;

                case OffsetDefinitionMethod.UnsignedSingleOffset:
                    offsDefinition.SetUnsignedSingleOffset(this.m_unsignedOffset.Entry, this.m_offsetSide.Entry);
                    break;

                case OffsetDefinitionMethod.VariableOffset:
                    offsDefinition.SetVariableOffsetByStartAndEndOffset(this.m_startOffset.Entry, this.m_endOffset.Entry);

                    break;

                case OffsetDefinitionMethod.OffsetAndRatio:
                    // The end offset is passed only for a Calculated end, where it fixes where the
                    // element ends; otherwise null leaves the end offset to follow from the ratio
                    // and distances.
                    offsDefinition.SetStartOffsetAndRatio(this.m_startOffset.Entry, endDefMethod == DistanceDefinitionMethod.Calculated ? this.m_endOffset.Entry : null, this.m_ratio.Entry);
                    break;
            }

            switch (startDefMethod)
            {
                // EntireElement forces the start to d1, discarding any typed start.
                case DistanceDefinitionMethod.EntireElement:
                    {
                        this.m_startDistance.Entry.Value = d1;
                        distDefinition.SetDistanceByStartDistance(this.m_startDistance.Entry, startDefMethod);
                    }
                    break;

                case DistanceDefinitionMethod.GivenDistance:
                case DistanceDefinitionMethod.GivenLength:
                    // A given start at or below d1, or beyond d2, falls back to d1. For example,
                    // with d1 100 and d2 300, a start of 350 becomes 100. This branch always
                    // records the start definition as GivenDistance.
                    if (this.m_startDistance.Entry.Value < d1 || ComparisonHelpers.DistancesNearEqual(this.m_startDistance.Entry.Value, d1) || this.m_startDistance.Entry.Value > d2)
                    {
                        this.m_startDistance.Entry.Value = d1;
                        startDefMethod = DistanceDefinitionMethod.EntireElement;
                    }
                    distDefinition.SetDistanceByStartDistance(this.m_startDistance.Entry, DistanceDefinitionMethod.GivenDistance);
                    break;
            }

            switch (endDefMethod)
            {
                case DistanceDefinitionMethod.EntireElement:
                    this.m_endDistance.Entry.Value = d2;
                    distDefinition.SetDistanceByEndDistance(this.m_endDistance.Entry, endDefMethod);
                    break;

                case DistanceDefinitionMethod.GivenLength:
                    // A passive length is derived as ratio × (end offset - start offset), then
                    // capped. Without reverse, the cap is the element length minus the start
                    // distance: a derived 30 with length 200 and start 180 becomes 20. With
                    // reverse, the cap is the start distance.
                    if (this.m_endLength.IsPassive)
                    {
                        this.m_endLength.Entry.Value = this.m_ratio.Entry.Value.DecimalRatio * (this.m_endOffset.Entry.Value - this.m_startOffset.Entry.Value);
                        if (this.ReversSolution.Entry.Value == ReverseSolution.False)
                        {
                            if (this.m_endLength.Entry.Value > (this.Element.BaseIntervalExtendedGeometry.Length - this.m_startDistance.Entry.Value))
                                this.m_endLength.Entry.Value = this.Element.BaseIntervalExtendedGeometry.Length - this.m_startDistance.Entry.Value;
                        }
                        else
                        {
                            if (this.m_endLength.Entry.Value > this.m_startDistance.Entry.Value)
                                this.m_endLength.Entry.Value = this.m_startDistance.Entry.Value;
                        }
                    }


                    distDefinition.SetDistanceByEndLength(this.m_endLength.Entry);
                    break;

                case DistanceDefinitionMethod.GivenDistance:
                    // A given end at or within tolerance beyond d2 becomes EntireElement at d2.
                    if ((this.m_endDistance.Entry.Value > d2) || ComparisonHelpers.DistancesNearEqual(this.m_endDistance.Entry.Value, d2))
                    {
                        endDefMethod = DistanceDefinitionMethod.EntireElement;
                        this.m_endDistance.Entry.Value = d2;
                    }
                    distDefinition.SetDistanceByEndDistance(this.m_endDistance.Entry, endDefMethod);
                    break;

                case DistanceDefinitionMethod.Calculated:
                    // A Calculated end has no distance entry; it is resolved from the offsets and
                    // ratio.
                    distDefinition.SetDistanceByEndDistance(null, endDefMethod);
                    break;
            }

            // A new rule is built when none exists or a mirror is pending; otherwise the existing
            // rule is updated in place.
            if ((null == CurrentRule) || this.m_mirror)
            {
                this.CurrentRule = new LinElemToLinElemVariableOffsetRule(this.CivilModel, this.Element, offsDefinition, distDefinition, spiralized, this.ReversSolution.Entry, this.m_factory);

                // Passes the rule's OffsetDefinitionMethod as an int, so it is matched to
                // PlacementMethod cases by numeric value. The call may re-enter this method
                // through the Change… helpers, which then take the update branch because
                // CurrentRule is now set.
                if (!this.m_mirror)
                    this.SetPlacementMethod((int)this.CurrentRule.OffsetMethod.Value);

                this.m_mirror = false;
            }
            else
            {
                // The ratio is recomputed before it is added to the offset definition, so a
                // variable offset carries its derived ratio into the rule.
                this.UpdateRatio();
                offsDefinition.SetRatio(this.m_ratio.Entry);

                this.CurrentRule.SetOffsetDefinition(offsDefinition);
                // Offset definition, distance definition, solution choice and spiral flag are
                // applied in that order to the existing rule.
                this.CurrentRule.SetDistanceDefinition(distDefinition, this.Element);
                this.CurrentRule.SolutionSelection = this.ReversSolution.Entry;
                this.CurrentRule.SetSpiralized(offsDefinition, spiralized);
            }

        }

        /// <summary>
        /// Acts only when the dialog method is not OffsetAndRatio. The end offset starts equal to
        /// the start offset, and with a non-zero ratio end = (span + ratio × start) / ratio = start
        /// + span / ratio. For example, span 30, ratio 10 and start 2 give 5.
        /// </summary>
        private void UpdateEndOffsetToRatio()
        {
            if (this.m_offsetMethod.Entry.Value != OffsetDefinitionMethod.OffsetAndRatio)
            {
                this.EndOffset.Entry.Value = this.StartOffset.Entry.Value;
                double ratio = this.Ratio.Entry.Value.DecimalRatio;
                if (Math.Abs(ratio) > 0.0d)
                {
                    this.EndOffset.Entry.Value = ((this.EndDistance.Entry.Value - this.StartDistance.Entry.Value) + (ratio * this.StartOffset.Entry.Value)) / ratio;
                }
            }
        }

        private void UpdateLengthToRatio()
        {
            // The reverse choice is read from the rule, not from m_reverseSolution, and flips the
            // direction in which the length is laid off.
            double factor = this.CurrentRule.SolutionSelection.Value == ReverseSolution.True ? -1 : 1;

            // For example, ratio 10 with offsets 2→5 gives a length of 30. From a start of 100 the
            // end becomes 130, or 70 when reversed.
            this.EndLength.Entry.Value = this.Ratio.Entry.Value.DecimalRatio * (this.EndOffset.Entry.Value - this.StartOffset.Entry.Value);

            this.EndDistance.Entry.Value = this.StartDistance.Entry.Value + (this.EndLength.Entry.Value * factor);
        }

        private void UpdateRatio()
        {
            // Offset-and-ratio keeps the entered ratio. Variable offsets with offsets that are not
            // nearly equal get span / offset change; for example, 130-100 over 5-2 gives 10.
            // Single, unsigned and flat offsets get 0.
            double ratio = 0.0d;

            if (this.OffsetMethod.Entry.Value == OffsetDefinitionMethod.OffsetAndRatio)
            {
                ratio = this.m_ratio.Entry.Value.DecimalRatio;
            }
            else
            if (this.OffsetMethod.Entry.Value != OffsetDefinitionMethod.UnsignedSingleOffset
                    && this.OffsetMethod.Entry.Value != OffsetDefinitionMethod.SingleOffset
                    && this.OffsetMethod.Entry.Value != OffsetDefinitionMethod.OffsetAndRatio
                    && !(ComparisonHelpers.DistancesNearEqual(this.EndOffset.Entry.Value, this.StartOffset.Entry.Value)))
            {
                ratio = (this.EndDistance.Entry.Value - this.StartDistance.Entry.Value) / (this.EndOffset.Entry.Value - this.StartOffset.Entry.Value);
            }

            // A new Ratio is written every time, so single forms overwrite any earlier ratio with
            // 0.
            Ratio tempRatio = new Ratio(ratio);
            this.m_ratio.Entry.Value = tempRatio;
        }

        protected override void UpdateEntries()
        {
            // Skips the reload while the offset method matches the one seen at the last
            // SetEntries.
            if (this.m_method == this.m_offsetMethod.Entry.Value)
                return;

            // Same order as the rule constructor: load from the rule, fill missing holders even
            // when loading throws, then refresh the passive flags.
            try
            {
                this.SetEntries();
            }
            finally
            {
                this.InitializeNullEntries();
            }

            this.SetPassiveEntries();
        }

        /// <summary>
        /// Updates the passive entries.
        /// </summary>
        private void UpdatePassiveEntries()
        {
            // Needs a valid target, since the start distance and the points below read from it.
            if (this.TargetElement == null) return;

            // Single and start offsets feed each other, and the passive one takes its parameter
            // from the other. In single form the start offset follows m_offset; in variable and
            // ratio forms m_offset follows the start offset.
            if (this.m_offset != null && this.m_offset.IsPassive)
            {
                this.m_offset.Entry.SetParameter(new OffsetParameter(this.m_startOffset.Entry.Value));
            }

            if (this.m_startOffset != null && this.m_startOffset.IsPassive)
            {
                this.m_startOffset.Entry.SetParameter(new OffsetParameter(this.m_offset.Entry.Value));
            }

            if (this.m_startDistance != null && this.m_startDistance.IsPassive)
            {
                // A derived start distance takes the distance along of the target element's start
                // point.
                this.m_startDistance.Entry.SetParameter(new DistanceAlongParameter(this.TargetElement.StartPoint.DistanceAlong));
            }

            if (this.m_endDistance != null && this.m_endDistance.IsPassive)
            {
                // In ratio form, the end distance Value is set to the start first, and a non-zero
                // ratio then sets the parameter start + offset change × ratio. For example, 100 +
                // 3 × 10 = 130. Other forms use start + length.
                if (this.m_offsetMethod.Entry.Value == OffsetDefinitionMethod.OffsetAndRatio)
                {
                    this.m_endDistance.Entry.Value = this.m_startDistance.Entry.Value;
                    double ratio = this.Ratio.Entry.Value.DecimalRatio;
                    if (Math.Abs(ratio) > 0.0d)
                    {
                        this.m_endDistance.Entry.SetParameter(new DistanceAlongParameter(this.m_startDistance.Entry.Value + ((this.m_endOffset.Entry.Value - this.m_startOffset.Entry.Value) * ratio)));
                    }
                }
                else this.m_endDistance.Entry.SetParameter(new DistanceAlongParameter(this.m_startDistance.Entry.Value + this.m_endLength.Entry.Value));
            }

            // A derived length is end distance minus start distance.
            if (this.m_endLength != null && this.m_endLength.IsPassive)
            {
                var val = this.m_endDistance.Entry.Value - this.m_startDistance.Entry.Value;
                this.m_endLength.Entry.SetParameter(new DistanceParameter(val));
            }

            // An editable length drives the end distance Value directly, after the passive end
            // distance has received its parameter above.
            if (!this.m_endLength.IsPassive)
            {
                this.m_endDistance.Entry.Value = this.m_startDistance.Entry.Value + this.m_endLength.Entry.Value;
            }

            // In ratio form, a passive end offset has its Value reset to the start offset and,
            // with a non-zero ratio, the parameter start + span / ratio, for example 2 + 30/10 =
            // 5. Other forms give a flat offset equal to the start.
            if (this.m_endOffset != null && this.m_endOffset.IsPassive)
            {
                if (this.m_offsetMethod.Entry.Value == OffsetDefinitionMethod.OffsetAndRatio)
                {
                    this.m_endOffset.Entry.Value = this.m_startOffset.Entry.Value;
                    double ratio = this.Ratio.Entry.Value.DecimalRatio;
                    if (Math.Abs(ratio) > 0.0d)
                    {
                        this.m_endOffset.Entry.SetParameter(new OffsetParameter(((this.EndDistance.Entry.Value - this.StartDistance.Entry.Value) / ratio) + this.StartOffset.Entry.Value));
                    }
                }
                else this.m_endOffset.Entry.SetParameter(new OffsetParameter(this.m_startOffset.Entry.Value));
            }

            // A derived ratio is span / offset change. An exactly zero offset change gives 0,
            // whereas UpdateRatio uses a near-equal test instead.
            if (this.m_ratio != null && this.m_ratio.IsPassive)
            {
                double denom = this.EndOffset.Entry.Value - this.StartOffset.Entry.Value;
                double ratio = 0.0d;

                if (denom != 0.0d)
                    ratio = (this.EndDistance.Entry.Value - this.StartDistance.Entry.Value) / denom;

                Ratio tempRatio = new Ratio(ratio);
                this.m_ratio.Entry.Value = tempRatio;
            }

            // Recomputed after all distances are settled, so it reflects the final start and end.
            this.m_lengthAlong = this.GetLengthAlong();

            if (this.m_startPoint != null)
            {
                // Point entries mirror the target element's actual end coordinates rather than any
                // entered value.
                DPoint3d v = this.TargetElement.StartPoint.Coordinates;
                this.m_startPoint.Entry.Value = v;
            }

            if (this.m_endPoint != null)
            {
                DPoint3d v = this.TargetElement.EndPoint.Coordinates;
                this.m_endPoint.Entry.Value = v;
            }
        }
        #endregion ACTIONS

        #region GEOMETRIC CONTROLLER

        /// <summary>
        /// Gets the geometric space.
        /// </summary>
        public override GeometricSpace GeometricSpace { get { return this.m_geometricSpace; } }

        /// <summary>
        /// Updates the rule.
        /// </summary>
        public override void UpdateRule()
        {
        }

        #endregion GEOMETRIC CONTROLLER

        #region ENUMS

        /// <summary>
        /// Lists the placement methods.
        /// </summary>
        public enum PlacementMethod
        {
            /// <summary>
            /// Defines the method by single offset.
            /// </summary>
            SingleOffset,

            /// <summary>
            /// Defines the method by variable offset.
            /// </summary>
            VariableOffset,

            /// <summary>
            /// Defines the method by offset and ratio.
            /// </summary>
            OffsetAndRatio
        }

        #endregion ENUMS
    }
}
