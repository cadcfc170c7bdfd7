/*
 * Holds the settings of a vertical curve fitted between a back and an ahead profile element, and
 * computes candidate curves for that pair. Each setting lives in a holder that mirrors the rule's
 * own value: offsets, length, VC parameter, radius, through point, truncate option, crest/sag and
 * curve type. SetEntries copies the rule into the holders, InitializeNullEntries fills any gaps
 * with defaults, and SetPassiveEntries marks which of length, VC parameter, radius and through
 * point currently drive the rule. UpdateRule either builds a new rule from the active holder or
 * pushes snaps and holder changes into the existing rule. CalculateLineCollection asks the
 * circular-arc or parabola constructors for up to four candidate curves.
 */
using System;
using Bentley.RalmeNo.Geometry;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.LinearGeometry.ComplexConstructions;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Objects.Data;
using Bentley.GeometryNET;

namespace Bentley.RalmeNo.GeometryModel
{
    /// <summary>
    /// The controller reads and writes its rule through CurrentRule from the base class. Most
    /// setters dereference it without a check, so they need a rule to exist; UpdateRule is the
    /// method here that creates one, once both elements are set.
    /// </summary>
    public class ProfileCurveBetweenElementsRuleController : GeometricRuleController<ProfileCurveBetweenElementsRule>, IProfileEntityRuleControler
    {
        /// <summary>
        /// Vertical offsets for the back and ahead elements. A non-zero value makes that side count
        /// as not trimmable in TrySetTruncateOptionValue.
        /// </summary>
        private EntryHolder<DeltaZEntry> m_backOffset;
        private EntryHolder<DeltaZEntry> m_aheadOffset;
        /// <summary>
        /// Length, VC parameter, radius and through point are the alternative drivers of the curve
        /// size. SetPassiveEntries leaves active only those that the rule currently holds.
        /// </summary>
        private EntryHolder<DistanceEntry> m_length;
        private EntryHolder<VerticalCurveParameterEntry> m_vcParameter;
        private PointEntryHolder m_thruPoint;
        /// <summary>
        /// Optional snap points on each element. BackSnap and AheadSnap create them on first read,
        /// and the rule only receives them through EntryIfValid.
        /// </summary>
        private ValidablePointEntryHolder m_backSnap;
        private ValidablePointEntryHolder m_aheadSnap;
        /// <summary>
        /// The two elements the curve joins, set from the rule or from SetAheadElement and
        /// SetBackElement. UpdateRule does nothing while either one is null.
        /// </summary>
        private LinearEntity2d m_aheadElement;
        private LinearEntity2d m_backElement;
        private OptionEntryHolder<OptionEntry<TransitionExtendOrTrimElementOption>> m_truncateOption;
        private OptionEntryHolder<OptionEntry<ProfileCurveBetweenElementsRule.CrestSagSelection>> m_crestSagSelection;
        /// <summary>
        /// The space the curve lives in. SetLongSectionSpace also uses it as the source of the
        /// default profile factory.
        /// </summary>
        private SectionSpace m_geometricSpace;

        /// <summary>
        /// Factories that UpdateRule hands to a newly built rule; SetLongSectionSpace sets them.
        /// </summary>
        private BaseProfileEntityFactory m_factory;
        private IConstrainedPointEntity2dFactory m_constrainedPointFactory;
        /// <summary>
        /// Separate back and ahead lengths. UpdateRule pushes these into the rule only when the
        /// curve type is asymmetric.
        /// </summary>
        private EntryHolder<DistanceEntry> m_length1;
        private EntryHolder<DistanceEntry> m_length2;
        private OptionEntryHolder<OptionEntry<ProfileCurveBetweenElementsRule.VerticalCurveTypeSelection>> m_verticalCurveTypeSelection;
        private EntryHolder<RadiusEntry> m_radius;

        /// <summary>
        /// Without a rule, every holder gets its default: zero values, no truncation, crest and
        /// parabola.
        /// </summary>
        public ProfileCurveBetweenElementsRuleController()
        {
            InitializeNullEntries();
        }

        /// <summary>
        /// Holders start as shallow copies of the rule's values. The finally block fills any holder
        /// the rule left empty, even when copying throws, and SetPassiveEntries runs only if no
        /// exception escaped. The space kept at the end is the target profile entity's geometric
        /// space.
        /// </summary>
        public ProfileCurveBetweenElementsRuleController(IObjectTracker objectSpace, ProfileCurveBetweenElementsRule rule)
            : base(objectSpace, rule)
        {
            try
            {
                m_geometricSpace = rule.TargetTwoDSpace as LongSectionSpace;
                SetEntries();

                    m_backElement = rule.BackElement;
                    m_aheadElement = rule.AheadElement;
            }
            finally
            {
                InitializeNullEntries();
            }
            SetPassiveEntries();
            m_geometricSpace = rule.TargetProfileEntity.GeometricSpace as SectionSpace;
        }

        /// <summary>
        /// Returns candidate curves in a four-slot array, and any slot may be null. With no rule,
        /// the result is null when fromVerticalInsertCurve is set and four empty slots otherwise.
        /// Null is also returned when either element is not a ProfileElement.
        /// </summary>
        public LinearElement[] CalculateLineCollection(bool fromVerticalInsertCurve)
        {
            LinearElement[] arrProfileElements = new LinearElement[4];

            if (CurrentRule != null)
            {
                var backProfileElement = CurrentRule.BackProfileElement as ProfileElement;
                var aheadProfileElement = CurrentRule.AheadProfileElement as ProfileElement;

                if (backProfileElement == null || aheadProfileElement == null)
                    return null;

                // The asymmetric type fills only slots 0 and 1, with crest then sag. It bypasses
                // the insertion filter below, so when fromVerticalInsertCurve is set the method
                // returns null for this type.
                if (CurrentRule.VerticalCurveTypeSelectionOption.Value == ProfileCurveBetweenElementsRule.VerticalCurveTypeSelection.Asymmetric)
                {
                    arrProfileElements[0] = CurrentRule.ConstructAsymmetrical(ProfileCurveBetweenElementsRule.CrestSagSelection.Crest, backProfileElement, aheadProfileElement);
                    arrProfileElements[1] = CurrentRule.ConstructAsymmetrical(ProfileCurveBetweenElementsRule.CrestSagSelection.Sag, backProfileElement, aheadProfileElement);
                }
                else
                {
                    bool isCircular = CurrentRule.VerticalCurveTypeSelectionOption.Value == ProfileCurveBetweenElementsRule.VerticalCurveTypeSelection.Circular;
                    // Length takes priority. The VC parameter or radius is used only when the rule
                    // has no length, and the through point only when none of the three is set. If
                    // none is set, all four slots stay null.
                    if (CurrentRule.Length != null)
                    {
                        // Between two lines, the constructor's results fill the slots in the order
                        // they are returned.
                        if (backProfileElement is ProfileLine && aheadProfileElement is ProfileLine)
                        {
                            var i = 0;
                            if (isCircular)
                            {
                                foreach (var line in ProfileCircularArcConstructor.CreateTangentCircularArcTwoLinesByLength(backProfileElement, aheadProfileElement, CurrentRule.Length.Value))
                                    arrProfileElements[i++] = line;
                            }
                            else
                            {
                                foreach (var line in ProfileParabolaConstructor.CreateTangentParabolaTwoLinesByLength(backProfileElement, aheadProfileElement, CurrentRule.Length.Value))
                                    arrProfileElements[i++] = line;
                            }
                        }
                        else
                        {
                            // For other element pairs, all four combinations are tried.
                            // Back-to-ahead with major then minor bulge goes into slots 0 and 1,
                            // and the swapped pair goes into slots 2 and 3.
                            if (isCircular)
                            {
                                arrProfileElements[0] = ProfileCircularArcConstructor.CreateTangentCircularArcTwoElementsByLength(backProfileElement, aheadProfileElement, CurrentRule.Length.Value, BulgeOrientation.Major);
                                arrProfileElements[1] = ProfileCircularArcConstructor.CreateTangentCircularArcTwoElementsByLength(backProfileElement, aheadProfileElement, CurrentRule.Length.Value, BulgeOrientation.Minor);
                                arrProfileElements[2] = ProfileCircularArcConstructor.CreateTangentCircularArcTwoElementsByLength(aheadProfileElement, backProfileElement, CurrentRule.Length.Value, BulgeOrientation.Major);
                                arrProfileElements[3] = ProfileCircularArcConstructor.CreateTangentCircularArcTwoElementsByLength(aheadProfileElement, backProfileElement, CurrentRule.Length.Value, BulgeOrientation.Minor);
                            }
                            else
                            {
                                arrProfileElements[0] = ProfileParabolaConstructor.CreateTangentParabolaTwoElementsByLength(backProfileElement, aheadProfileElement, CurrentRule.Length.Value, BulgeOrientation.Major);
                                arrProfileElements[1] = ProfileParabolaConstructor.CreateTangentParabolaTwoElementsByLength(backProfileElement, aheadProfileElement, CurrentRule.Length.Value, BulgeOrientation.Minor);
                                arrProfileElements[2] = ProfileParabolaConstructor.CreateTangentParabolaTwoElementsByLength(aheadProfileElement, backProfileElement, CurrentRule.Length.Value, BulgeOrientation.Major);
                                arrProfileElements[3] = ProfileParabolaConstructor.CreateTangentParabolaTwoElementsByLength(aheadProfileElement, backProfileElement, CurrentRule.Length.Value, BulgeOrientation.Minor);
                            }
                        }
                    }
                    else
                    {
                        if (CurrentRule.VCParameter != null || CurrentRule.Radius != null)
                        {
                            // Circular arcs take the radius when it is set, else the VC parameter;
                            // the parabola path below does the reverse. Arcs with a positive
                            // radius go to slot 0 and then slot 2, and arcs with a negative radius
                            // go to slot 1 and then slot 3. Null arcs and zero-radius arcs are
                            // skipped.
                            if(isCircular)
                            {
                                var j = 0;
                                var k = 0;
                                foreach (var circularArc in ProfileCircularArcConstructor.CreateTangentCircularArcTwoElementsByRadius(backProfileElement, aheadProfileElement, CurrentRule.Radius == null ? CurrentRule.VCParameter.Value : CurrentRule.Radius.Value))
                            {
                                    if (circularArc != null && circularArc.Radius > 0)
                                        arrProfileElements[(k++ == 0 ? 1 : 3) - 1] = circularArc;
                                    else if (circularArc != null && circularArc.Radius < 0)
                                        arrProfileElements[(j++ == 0 ? 2 : 4) - 1] = circularArc;
                                }
                            }
                            else
                            {
                                // The parabola path reads the VC parameter, or the radius when no
                                // VC parameter is set. The positive value feeds slots 1 and 3, and the negated
                                // value below feeds slots 0 and 2, so both bulge directions are
                                // offered.
                                double parabolaParameter = CurrentRule.VCParameter == null ? CurrentRule.Radius.Value : CurrentRule.VCParameter.Value;
                                // Each call may return zero, one or two parabolas, and any missing
                                // ones leave their slots null.
                                var arr = ProfileParabolaConstructor.CreateTangentParabolaTwoElementsByRadius(backProfileElement, aheadProfileElement, parabolaParameter);
                                var ret = arr;
                                if (ret.Length != 0)
                                {
                                    arrProfileElements[1] = ret[0];
                                }
                                if (ret.Length > 1)
                                {
                                    arrProfileElements[3] = ret[1];
                                }

                                arr = ProfileParabolaConstructor.CreateTangentParabolaTwoElementsByRadius(backProfileElement, aheadProfileElement, -1 * parabolaParameter);
                                ret = arr;
                                if (ret.Length != 0)
                                {
                                    arrProfileElements[0] = ret[0];
                                }
                                if (ret.Length > 1)
                                {
                                    arrProfileElements[2] = ret[1];
                                }                                
                            }
                        }
                        else if (CurrentRule.ThruPoint != null)
                        {
                            // The through-point path takes the constructor's array as the whole
                            // result. Its length is therefore whatever the constructor returns,
                            // not necessarily four.
                            var pt = CurrentRule.ThruPoint.Value;
                            if (isCircular)
                            {
                                var arrElements = ProfileCircularArcConstructor.CreateTangentCircularArcTwoElementsByPoint(backProfileElement, aheadProfileElement, pt);
                                arrProfileElements = arrElements;
                            }
                            else
                            {
                                var arrElements = ProfileParabolaConstructor.CreateTangentParabolaTwoElementsByPoint(backProfileElement, aheadProfileElement, pt);
                                arrProfileElements = arrElements;
                            }
                        }
                    }

                    // For vertical curve insertion, each candidate must start on the back element
                    // and end on the ahead element. Candidates that fail this test are replaced by
                    // null rather than removed, so slot positions are kept.
                    if (!fromVerticalInsertCurve)
                        return arrProfileElements;
                    else
                    {
                        // GetUpperBound is used because the through-point path can replace the
                        // array with one of a different length.
                        var max = arrProfileElements.GetUpperBound(0);
                        for (int ii = 0; ii <= max; ii++)
                        {
                            if (arrProfileElements[ii] != null)
                            {
                                var backPointOnPerpendicular = backProfileElement.ProjectPointOnPerpendicular(arrProfileElements[ii].StartPoint.Coordinates);
                                var aheadPointOnPerpendicular = aheadProfileElement.ProjectPointOnPerpendicular(arrProfileElements[ii].EndPoint.Coordinates);

                                // A candidate is dropped when either end projects onto an
                                // element's extension, or lies more than 0.001 off its element.
                                // For example, a start point 0.002 from the back element nulls
                                // that slot.
                                if (backPointOnPerpendicular.IsOnExtension || aheadPointOnPerpendicular.IsOnExtension || Math.Abs(backPointOnPerpendicular.Offset) > 0.001 || Math.Abs(aheadPointOnPerpendicular.Offset) > 0.001)
                                    arrProfileElements[ii] = null;
                            }
                        }
                    }
                    return arrProfileElements;
                }
            }

            if (fromVerticalInsertCurve)
                return null;
            else
                return arrProfileElements;
        }

        #region IProfileEntityRuleControler implementation

        /// <summary>
        /// These properties expose the holders themselves, not copies. The setters further down
        /// read the holders' entries, so edits made through these holders reach the rule when the
        /// matching setter runs.
        /// </summary>
        public EntryHolder<DeltaZEntry> AheadOffset
        {
            get
            {
                return m_aheadOffset;
            }
        }

        public EntryHolder<DeltaZEntry> BackOffset
        {
            get
            {
                return m_backOffset;
            }
        }

        public EntryHolder<DistanceEntry> Length
        {
            get
            {
                return m_length;
            }
        }

        public EntryHolder<DistanceEntry> Length1
        {
            get
            {
                return m_length1;
            }
        }

        public EntryHolder<DistanceEntry> Length2
        {
            get
            {
                return m_length2;
            }
        }

        public EntryHolder<VerticalCurveParameterEntry> VCParameter
        {
            get
            {
                return m_vcParameter;
            }
        }

        public EntryHolder<RadiusEntry> Radius
        {
            get
            {
                return m_radius;
            }
        }

        public OptionEntryHolder<OptionEntry<TransitionExtendOrTrimElementOption>> TruncateOption
        {
            get
            {
                return m_truncateOption;
            }
        }

        /// <summary>
        /// Creates the holder on first read through CreateIfUndefined.
        /// </summary>
        public PointEntryHolder ThruPoint
        {
            get
            {
                PointEntryHolder.CreateIfUndefined(ref m_thruPoint, this);
                return m_thruPoint;
            }
        }

        public OptionEntryHolder<OptionEntry<ProfileCurveBetweenElementsRule.CrestSagSelection>> CrestSagSelectionOption
        {
            get
            {
                return m_crestSagSelection;
            }
        }

        public OptionEntryHolder<OptionEntry<ProfileCurveBetweenElementsRule.VerticalCurveTypeSelection>> VerticalCurveTypeSelectionOption
        {
            get
            {
                return m_verticalCurveTypeSelection;
            }
        }

        /// <summary>
        /// Returns whatever the setters or the rule supplied. Either element may be null until both
        /// are set, which UpdateRule checks.
        /// </summary>
        public LinearEntity2d AheadElement
        {
            get
            {
                return m_aheadElement;
            }
        }

        public LinearEntity2d BackElement
        {
            get
            {
                return m_backElement;
            }
        }

        /// <summary>
        /// Uses the given factory, or the space's own profile entity factory when none is given; a
        /// null space with a null factory fails on that call. The constrained point factory is
        /// replaced only when the space is a TwoDSpace, otherwise the earlier one stays. Both
        /// factories must be set before UpdateRule builds a rule for the new rule to receive them.
        /// </summary>
        public void SetLongSectionSpace(LongSectionSpace longSectionSpace, BaseProfileEntityFactory factory)
        {
            m_geometricSpace = longSectionSpace;

            if (factory == null)
            {
                m_factory = m_geometricSpace.GetProfileEntityFactory();
            }
            else
            {
                m_factory = factory;
            }

            var geomSpaceAsTwoDSpace = m_geometricSpace as TwoDSpace;
            if (geomSpaceAsTwoDSpace != null)
            {
                m_constrainedPointFactory = geomSpaceAsTwoDSpace.GetConstrainedPointEntity2dFactory();
            }
        }

        public void Install(IObjectTracker objectSpace, CivilModel civilModel)
        {
            InstallInternal(objectSpace, civilModel);
        }

        /// <summary>
        /// Only the controller's copy changes here. UpdateRule passes the elements only when it
        /// builds a new rule.
        /// </summary>
        public void SetAheadElement(ProfileEntity aheadElement)
        {
            m_aheadElement = aheadElement;
        }

        public void SetBackElement(ProfileEntity backElement)
        {
            m_backElement = backElement;
        }


        /// <summary>
        /// Pushes the ahead offset holder's entry into the rule, which must already exist.
        /// </summary>
        public void SetAheadOffset(DeltaZEntry val)
        {
            CurrentRule.SetAheadOffset(m_aheadOffset.Entry);
        }

        /// <summary>
        /// Pushes the back offset holder's entry into the rule, which must already exist.
        /// </summary>
        public void SetBackOffset(DeltaZEntry val)
        {
            CurrentRule.SetBackOffset(m_backOffset.Entry);
        }

        /// <summary>
        /// Hands the rule the holder's entry only when the rule is not yet length-driven; a rule
        /// that already holds a length keeps its entry. SetPassiveEntries then re-derives the
        /// active drivers from the rule.
        /// </summary>
        public void SetLength(DistanceEntry val)
        {
            if (CurrentRule.Length == null)
            {
                CurrentRule.SetLength(m_length.Entry);
            }

            SetPassiveEntries();
        }

        public void SetLength1(DistanceEntry val)
        {
        }

        public void SetLength2(DistanceEntry val)
        {
        }

        /// <summary>
        /// Same pattern as SetLength: the VC parameter entry is handed over only when the rule
        /// lacks one, and the active drivers are then recomputed.
        /// </summary>
        public void SetVCParameter(VerticalCurveParameterEntry val)
        {
            if (CurrentRule.VCParameter == null)
            {
                CurrentRule.SetVCParameter(m_vcParameter.Entry);
            }

            SetPassiveEntries();
        }

        /// <summary>
        /// Same pattern for the radius: the entry is passed only when the rule has none, and the
        /// active drivers are then recomputed.
        /// </summary>
        public void SetRadius(RadiusEntry val)
        {
            if (CurrentRule.Radius == null)
            {
                CurrentRule.SetRadius(m_radius.Entry);
            }

            SetPassiveEntries();
        }

        /// <summary>
        /// Same pattern for the through point, using the holder's entry.
        /// </summary>
        public void SetThruPoint()
        {
            if (CurrentRule.ThruPoint == null)
            {
                CurrentRule.SetThruPoint(m_thruPoint.Entry);
            }
            
            SetPassiveEntries();
        }

        /// <summary>
        /// Discards the result, so a refused change goes unreported to the caller.
        /// </summary>
        public void SetTruncateOptionValue(IObjectTracker objectSpace, int val)
        {
            TrySetTruncateOptionValue(objectSpace, val);
        }

        /// <summary>
        /// Maps val 1 to no truncation, 2 to back, 3 to ahead and 4 to both, then commits the
        /// choice inside a dynamic transaction. Any other value keeps the current option and still
        /// commits it. Returns false, with the earlier value restored, when a check stops the
        /// commit.
        /// </summary>
        public bool TrySetTruncateOptionValue(IObjectTracker objectSpace, int val)
        {
            var preOptionVal = m_truncateOption.Entry.Value;

            // A side cannot be trimmed when the helper says so or when it carries a vertical
            // offset. For example, a back offset of 0.5 turns request 4 into Ahead, or into None
            // when the ahead side is blocked too.
            var backNotTrimmable = !Helpers.IsElementTrimmable(objectSpace, BackElement) || BackOffset.Entry.Value != 0;
            var aheadNotTrimmable = !Helpers.IsElementTrimmable(objectSpace, AheadElement) || AheadOffset.Entry.Value != 0;

            switch (val)
            {
                case 1:
                    m_truncateOption.Entry.Value = TransitionExtendOrTrimElementOption.None;
                    break;
                case 4:
                    if (backNotTrimmable && aheadNotTrimmable)
                        m_truncateOption.Entry.Value = TransitionExtendOrTrimElementOption.None;
                    else if (backNotTrimmable)
                        m_truncateOption.Entry.Value = TransitionExtendOrTrimElementOption.Ahead;
                    else if (aheadNotTrimmable)
                        m_truncateOption.Entry.Value = TransitionExtendOrTrimElementOption.Back;
                    else
                        m_truncateOption.Entry.Value = TransitionExtendOrTrimElementOption.Both;
                    break;
                case 2:
                    if (backNotTrimmable)
                        m_truncateOption.Entry.Value = TransitionExtendOrTrimElementOption.None;
                    else
                        m_truncateOption.Entry.Value = TransitionExtendOrTrimElementOption.Back;
                    break;
                case 3:
                    if (aheadNotTrimmable)
                        m_truncateOption.Entry.Value = TransitionExtendOrTrimElementOption.None;
                    else
                        m_truncateOption.Entry.Value = TransitionExtendOrTrimElementOption.Ahead;
                    break;
            }

            // Remembered so the holder can be set back to this value once the transaction has
            // ended.
            var postOptionVal = m_truncateOption.Entry.Value;

            // The transaction is ended in the finally block, so it closes even when setting or
            // persisting throws. The status is read before the transaction ends.
            objectSpace.StartDynamicTransaction(null);

            bool failed = false;
            
            try
            {
                CurrentRule.SetTruncateOption(m_truncateOption.Entry);
                objectSpace.PersistChanges(CurrentRule);
                failed = objectSpace.CurrentTransactionState.Status == TransactionStatus.InterruptedByCheckStop;
            }
            finally
            {
                objectSpace.EndDynamicTransaction();
            }

            // On failure, the holder's entry gets back its earlier value and the caller receives
            // false.
            if (failed)
            {
                m_truncateOption.Entry.Value = preOptionVal;
                return false;
            }

            // After a successful commit, the chosen value is applied to the rule once more, now
            // outside the dynamic transaction.
            m_truncateOption.Entry.Value = postOptionVal;
            CurrentRule.SetTruncateOption(m_truncateOption.Entry);
            return true;
        }


        /// <summary>
        /// 1 selects crest and 2 selects sag. Any other number keeps the current choice, which is
        /// still pushed to the rule.
        /// </summary>
        public void SetCrestSagOptionValue(int val)
        {
            switch (val)
            {
                case 1:
                    m_crestSagSelection.Entry.Value = ProfileCurveBetweenElementsRule.CrestSagSelection.Crest;
                    break;
                case 2:
                    m_crestSagSelection.Entry.Value = ProfileCurveBetweenElementsRule.CrestSagSelection.Sag;
                    break;
            }

            CurrentRule.SetCrestSagOption(m_crestSagSelection.Entry);
        }

        /// <summary>
        /// 1 selects parabola, 2 asymmetric and 3 circular. Any other number keeps the current type
        /// but still pushes it to the rule.
        /// </summary>
        public void SetVerticalCurveTypeOptionValue(int val)
        {
            switch (val)
            {
                case 2:
                    m_verticalCurveTypeSelection.Entry.Value = ProfileCurveBetweenElementsRule.VerticalCurveTypeSelection.Asymmetric;
                    break;
                case 1:
                    m_verticalCurveTypeSelection.Entry.Value = ProfileCurveBetweenElementsRule.VerticalCurveTypeSelection.Parabola;
                    break;
                case 3:
                    m_verticalCurveTypeSelection.Entry.Value = ProfileCurveBetweenElementsRule.VerticalCurveTypeSelection.Circular;
                    break;
            }

            CurrentRule.SetVerticalCurveTypeOption(m_verticalCurveTypeSelection.Entry);
        }

        #endregion

        /// <summary>
        /// Created on first read through CreateIfUndefined. The rule only ever receives its
        /// EntryIfValid.
        /// </summary>
        public ValidablePointEntryHolder BackSnap
        {
            get
            {
                ValidablePointEntryHolder.CreateIfUndefined(ref m_backSnap, this);
                return m_backSnap;
            }
        }

        public ValidablePointEntryHolder AheadSnap
        {
            get
            {
                ValidablePointEntryHolder.CreateIfUndefined(ref m_aheadSnap, this);
                return m_aheadSnap;
            }
        }

        /// <summary>
        /// Nothing happens until both elements are known. Without a rule, a new one is built from
        /// the first active driver, in the order VC parameter, length, radius. The through point is
        /// the fallback and is used even when passive. With an existing rule, snap points,
        /// asymmetric lengths and any change of driver are pushed into it.
        /// </summary>
        public override void UpdateRule()
        {
            if (BackElement == null || AheadElement == null)
                return;

            if (CurrentRule == null)
            {
                if (!VCParameter.IsPassive)
                {
                    CurrentRule = new ProfileCurveBetweenElementsRule(CivilModel, m_backElement, BackOffset.Entry, m_aheadElement, AheadOffset.Entry, BackSnap.EntryIfValid, AheadSnap.EntryIfValid, VCParameter.Entry, CrestSagSelectionOption.Entry, VerticalCurveTypeSelectionOption.Entry, m_truncateOption.Entry, m_factory, m_constrainedPointFactory);                    
                }
                else if(!Length.IsPassive)
                {
                    CurrentRule = new ProfileCurveBetweenElementsRule(CivilModel, m_backElement, BackOffset.Entry, m_aheadElement, AheadOffset.Entry, BackSnap.EntryIfValid, AheadSnap.EntryIfValid, Length.Entry, CrestSagSelectionOption.Entry, VerticalCurveTypeSelectionOption.Entry, m_truncateOption.Entry, m_factory, m_constrainedPointFactory);
                }
                else if(!Radius.IsPassive)
                {
                    CurrentRule = new ProfileCurveBetweenElementsRule(CivilModel, m_backElement, BackOffset.Entry, m_aheadElement, AheadOffset.Entry, BackSnap.EntryIfValid, AheadSnap.EntryIfValid, Radius.Entry, CrestSagSelectionOption.Entry, VerticalCurveTypeSelectionOption.Entry, m_truncateOption.Entry, m_factory, m_constrainedPointFactory);                    
                }
                else
                {
                    CurrentRule = new ProfileCurveBetweenElementsRule(CivilModel, m_backElement, BackOffset.Entry, m_aheadElement, AheadOffset.Entry, BackSnap.EntryIfValid, AheadSnap.EntryIfValid, ThruPoint.Entry, CrestSagSelectionOption.Entry, VerticalCurveTypeSelectionOption.Entry, m_truncateOption.Entry, m_factory, m_constrainedPointFactory);
                }
            }
            else
            {
                var pRule = CurrentRule;
                // Snap points are refreshed on every update, not only when the rule is first
                // built.
                pRule.SetBackComponentSnapPoint(BackSnap.EntryIfValid);
                pRule.SetAheadComponentSnapPoint(AheadSnap.EntryIfValid);
                if (VerticalCurveTypeSelectionOption.Entry.Value == ProfileCurveBetweenElementsRule.VerticalCurveTypeSelection.Asymmetric)
                {
                    pRule.SetLength1(m_length1.Entry);
                    pRule.SetLength2(m_length2.Entry);
                }
                UpdateSwitchableEntries();                
            }
        }

        /// <summary>
        /// Only the first active holder, in the order length, VC parameter, radius, through point,
        /// is considered. It is switched in only when the rule is currently driven by something
        /// else. For example, an active length holder while the rule holds a through point sets the
        /// rule's length.
        /// </summary>
        public void UpdateSwitchableEntries()
        {
            bool lengthEnterable = false;
            bool thrupointEnterable = false;
            bool vectorEnterable = false;
            bool radiusEnterable = false;
            
            if (!Length.IsPassive)
            {
                // vc and thrupoint are mutually exclusive with length
                if (CurrentRule.ThruPoint != null || CurrentRule.VCParameter != null)
                    lengthEnterable = true;
            }
            else if (!VCParameter.IsPassive)
            {
                // length and thrupoint are mutually exclusive with VCparameter
                if (CurrentRule.Length != null || CurrentRule.ThruPoint != null)
                    vectorEnterable = true;
            }
            else if (!Radius.IsPassive)
            {
                // length and thrupoint are mutually exclusive with radius
                if (CurrentRule.Length != null || CurrentRule.VCParameter != null || CurrentRule.ThruPoint != null)
                    radiusEnterable = true;
            }
            else if (!ThruPoint.IsPassive)
            {
                // vc and length are mutually exclusive with thrupoint
                if (CurrentRule.Length != null || CurrentRule.VCParameter != null)
                    thrupointEnterable = true;
            }

            // At most one flag can be set, because the checks above form a single if/else chain,
            // so each call switches in one driver at most.
            if (lengthEnterable || vectorEnterable || thrupointEnterable || radiusEnterable)
            {
                // Before switching, each driver the rule holds gets a fresh entry object with the
                // same value and format. Later edits through the holder then no longer touch the
                // earlier entry object.
                if (CurrentRule.Length != null)
                {
                    m_length.Entry = new DistanceEntry(m_length.Entry.Value, m_length.Entry.Format);
                }

                if (CurrentRule.VCParameter != null)
                {
                    m_vcParameter.Entry = new VerticalCurveParameterEntry(m_vcParameter.Entry.Value, m_vcParameter.Entry.Format);
                }

                if (CurrentRule.Radius != null)
                {
                    m_radius.Entry = new RadiusEntry(m_radius.Entry.Value, m_radius.Entry.Format);
                }

                if (lengthEnterable)
                {
                    CurrentRule.SetLength(Length.Entry);
                }

                if (vectorEnterable)
                {
                    CurrentRule.SetVCParameter(VCParameter.Entry);
                }

                if (radiusEnterable)
                {
                    CurrentRule.SetRadius(Radius.Entry);
                }

                if (thrupointEnterable)
                {
                    CurrentRule.SetThruPoint(ThruPoint.Entry);
                }
            }
        }

        /// <summary>
        /// Expects a rule to exist. Copies each value the rule holds into a new holder through
        /// ShallowCopy, and marks length, both partial lengths, VC parameter, radius and through
        /// point active. A value the rule lacks leaves that holder as it was; UpdateEntries clears
        /// holders before calling this. The option holders wrap the rule's own option entries
        /// rather than copies.
        /// </summary>
        internal void SetEntries()
        {
            if (CurrentRule.ThruPoint != null)
            {
                m_thruPoint = PointEntryHolder.CreateFromShallowCopy(CurrentRule.ThruPoint, this);
                m_thruPoint.IsPassive = false;
            }
            if (CurrentRule.AheadOffset != null)
            {
                m_aheadOffset = new EntryHolder<DeltaZEntry>((DeltaZEntry) CurrentRule.AheadOffset.ShallowCopy());
            }
            if (CurrentRule.BackOffset != null)
            {
                m_backOffset = new EntryHolder<DeltaZEntry>((DeltaZEntry) CurrentRule.BackOffset.ShallowCopy());
            }
            if (CurrentRule.Length != null)
            {
                m_length = new EntryHolder<DistanceEntry>((DistanceEntry) CurrentRule.Length.ShallowCopy());
                m_length.IsPassive = false;
            }
            if (CurrentRule.Length1 != null)
            {
                m_length1 = new EntryHolder<DistanceEntry>((DistanceEntry) CurrentRule.Length1.ShallowCopy());
                m_length1.IsPassive = false;
            }
            if (CurrentRule.Length2 != null)
            {
                m_length2 = new EntryHolder<DistanceEntry>((DistanceEntry)CurrentRule.Length2.ShallowCopy());
                m_length2.IsPassive = false;
            }
            if (CurrentRule.VCParameter != null)
            {
                m_vcParameter = new EntryHolder<VerticalCurveParameterEntry>((VerticalCurveParameterEntry) CurrentRule.VCParameter.ShallowCopy());
                m_vcParameter.IsPassive = false;
            }
            if (CurrentRule.Radius != null)
            {
                m_radius = new EntryHolder<RadiusEntry>((RadiusEntry)CurrentRule.Radius.ShallowCopy());
                m_radius.IsPassive = false;
            }
            if (CurrentRule.TruncateOption != null)
            {
                m_truncateOption = new OptionEntryHolder<OptionEntry<TransitionExtendOrTrimElementOption>>(CurrentRule.TruncateOption);
            }
            if (CurrentRule.CrestSagSelectionOption != null)
            {
                m_crestSagSelection = new OptionEntryHolder<OptionEntry<ProfileCurveBetweenElementsRule.CrestSagSelection>>(CurrentRule.GetCrestSagOption());
            }
            m_crestSagSelection = new OptionEntryHolder<OptionEntry<ProfileCurveBetweenElementsRule.CrestSagSelection>>(CurrentRule.CrestSagSelectionOption);
            if (CurrentRule.VerticalCurveTypeSelectionOption != null)
            {
                m_verticalCurveTypeSelection = new OptionEntryHolder<OptionEntry<ProfileCurveBetweenElementsRule.VerticalCurveTypeSelection>>(CurrentRule.VerticalCurveTypeSelectionOption);
            }
        }

        /// <summary>
        /// Fills only holders that are still null. Values are seeded from the rule's getters when a
        /// rule exists and from zero otherwise. The options default to no truncation, crest and
        /// parabola.
        /// </summary>
        internal void InitializeNullEntries()
        {
            if (m_aheadOffset == null)
            {
                // A rule that has no ahead offset gets zero here.
                m_aheadOffset = new EntryHolder<DeltaZEntry>(CurrentRule != null && CurrentRule.AheadOffset != null ? new DeltaZEntry(CurrentRule.AheadOffset.Value) : new DeltaZEntry(0));
            }
            if (m_backOffset == null)
            {
                m_backOffset = new EntryHolder<DeltaZEntry>(CurrentRule != null && CurrentRule.BackOffset != null ? new DeltaZEntry(CurrentRule.BackOffset.Value) : new DeltaZEntry(0));
            }
            if (m_length == null)
            {
                m_length = new EntryHolder<DistanceEntry>(CurrentRule!=null ? new DistanceEntry(CurrentRule.GetLength()) : new DistanceEntry(0));
            }
            if (m_length1 == null)
            {
                m_length1 = new EntryHolder<DistanceEntry>(CurrentRule != null ? new DistanceEntry(CurrentRule.GetLength1()) : new DistanceEntry(0));
            }
            if (m_length2 == null)
            {
                m_length2 = new EntryHolder<DistanceEntry>(CurrentRule != null ? new DistanceEntry(CurrentRule.GetLength2()) : new DistanceEntry(0));
            }
            if (m_vcParameter == null)
            {
                m_vcParameter = new EntryHolder<VerticalCurveParameterEntry>(CurrentRule != null ? new VerticalCurveParameterEntry(CurrentRule.GetVCP()) : new VerticalCurveParameterEntry(0));
            }
            if (m_radius == null)
            {
                m_radius = new EntryHolder<RadiusEntry>(CurrentRule != null ? new RadiusEntry(CurrentRule.GetRadius()) : new RadiusEntry(0));
            }
            if (m_truncateOption == null)
            {
                m_truncateOption = new OptionEntryHolder<OptionEntry<TransitionExtendOrTrimElementOption>>(new OptionEntry<TransitionExtendOrTrimElementOption>(TransitionExtendOrTrimElementOption.None));
            }
            if (m_crestSagSelection == null)
            {
                m_crestSagSelection = new OptionEntryHolder<OptionEntry<ProfileCurveBetweenElementsRule.CrestSagSelection>>(new OptionEntry<ProfileCurveBetweenElementsRule.CrestSagSelection>(ProfileCurveBetweenElementsRule.CrestSagSelection.Crest));
            }
            if (m_verticalCurveTypeSelection == null)
            {
                m_verticalCurveTypeSelection = new OptionEntryHolder<OptionEntry<ProfileCurveBetweenElementsRule.VerticalCurveTypeSelection>>(new OptionEntry<ProfileCurveBetweenElementsRule.VerticalCurveTypeSelection>(ProfileCurveBetweenElementsRule.VerticalCurveTypeSelection.Parabola));
            }
            PointEntryHolder.CreateIfUndefined(ref m_thruPoint, this);
        }

        /// <summary>
        /// All holders are first marked active. With a rule, each of VC parameter, radius, length
        /// and through point is then made passive unless the rule holds it, so the active drivers
        /// are exactly the rule's. Without a rule, all holders stay active.
        /// </summary>
        internal void SetPassiveEntries()
        {
            m_aheadOffset.IsPassive = false;
            m_backOffset.IsPassive = false;
            m_length.IsPassive = false;
            m_vcParameter.IsPassive = false;
            m_crestSagSelection.IsPassive = false;
            m_length1.IsPassive = false;
            m_length2.IsPassive = false;
            m_verticalCurveTypeSelection.IsPassive = false;
            m_thruPoint.IsPassive = false;
            m_radius.IsPassive = false;
            if (CurrentRule != null)
            {
                m_vcParameter.IsPassive = CurrentRule.VCParameter == null;
                m_radius.IsPassive = CurrentRule.Radius == null;
                m_length.IsPassive = CurrentRule.Length == null;
                m_thruPoint.IsPassive = CurrentRule.ThruPoint == null;
            }
            // The offsets, partial lengths and option holders were just marked active. So only the
            // four driver holders can be refreshed by this call.
            UpdatePassiveEntries();
        }

        /// <summary>
        /// Replaces each passive holder with a new one seeded from the rule's current value, or
        /// from zero without a rule, so inactive holders carry what the rule reports. The truncate
        /// holder is only recreated when it is null.
        /// </summary>
        internal void UpdatePassiveEntries()
        {
            if (m_aheadOffset != null)
            {   
                if (m_aheadOffset.IsPassive)
                {
                    m_aheadOffset = new EntryHolder<DeltaZEntry>(CurrentRule != null && CurrentRule.AheadOffset != null ? new DeltaZEntry(CurrentRule.AheadOffset.Value) : new DeltaZEntry(0));
                }
            }
            if (m_backOffset != null)
            {
                if (m_backOffset.IsPassive)
                {
                    m_backOffset = new EntryHolder<DeltaZEntry>(CurrentRule != null && CurrentRule.BackOffset != null ? new DeltaZEntry(CurrentRule.BackOffset.Value) : new DeltaZEntry(0));
                }
            }
            if (m_length != null)
            {
                if (m_length.IsPassive)
                {
                    m_length = new EntryHolder<DistanceEntry>(CurrentRule != null ? new DistanceEntry(CurrentRule.GetLength()) : new DistanceEntry(0));
                }
            }
            if (m_length1 != null)
            {
                if (m_length1.IsPassive)
                {
                    m_length1 = new EntryHolder<DistanceEntry>(CurrentRule != null ? new DistanceEntry(CurrentRule.GetLength1()) : new DistanceEntry(0));
                }
            }
            if (m_length2 != null)
            {
                if (m_length2.IsPassive)
                {
                    m_length2 = new EntryHolder<DistanceEntry>(CurrentRule != null ? new DistanceEntry(CurrentRule.GetLength2()) : new DistanceEntry(0));
                }
            }
            if (m_vcParameter != null)
            {
                if (m_vcParameter.IsPassive)
                {
                    m_vcParameter = new EntryHolder<VerticalCurveParameterEntry>(CurrentRule != null ? new VerticalCurveParameterEntry(CurrentRule.GetVCP()) : new VerticalCurveParameterEntry(0));
                }
            }
            if (m_radius != null)
            {
                if (m_radius.IsPassive)
                {
                    m_radius = new EntryHolder<RadiusEntry>(CurrentRule != null ? new RadiusEntry(CurrentRule.GetRadius()) : new RadiusEntry(0));
                }
            }
            if (m_truncateOption == null)
            {
                m_truncateOption = new OptionEntryHolder<OptionEntry<TransitionExtendOrTrimElementOption>>(new OptionEntry<TransitionExtendOrTrimElementOption>(TransitionExtendOrTrimElementOption.None));
            }
            if (m_crestSagSelection != null)
            {
                if (m_crestSagSelection.IsPassive)
                {
                    m_crestSagSelection = new OptionEntryHolder<OptionEntry<ProfileCurveBetweenElementsRule.CrestSagSelection>>(new OptionEntry<ProfileCurveBetweenElementsRule.CrestSagSelection>(ProfileCurveBetweenElementsRule.CrestSagSelection.Crest));
                }
            }
            if (m_verticalCurveTypeSelection != null)
            {
                if (m_verticalCurveTypeSelection.IsPassive)
                {
                    m_verticalCurveTypeSelection = new OptionEntryHolder<OptionEntry<ProfileCurveBetweenElementsRule.VerticalCurveTypeSelection>>(new OptionEntry<ProfileCurveBetweenElementsRule.VerticalCurveTypeSelection>(ProfileCurveBetweenElementsRule.VerticalCurveTypeSelection.Parabola));
                }
            }
            if (m_thruPoint != null)
            {
                if (m_thruPoint.IsPassive)
                {
                    PointEntryHolder.CreateIfUndefined(ref m_thruPoint, this);

                    // A passive through point is placed on the target entity at half its length
                    // with zero offset, only while the entity is valid. For example, it goes at
                    // distance 100 on a curve 200 long.
                    if (CurrentRule != null && CurrentRule.TargetProfileEntity.State == State.Valid)
                    {
                        var geometry = CurrentRule.TargetProfileEntity.Geometry;
                        m_thruPoint.Entry.PointElement.Coordinates = geometry.GetPointAtDistanceOffset(geometry.Length * .5, 0).Coordinates;
                    }                    
                }
            }
        }

        /// <summary>
        /// Clears the holders that SetEntries can rebuild. The through point and truncate holders
        /// are kept.
        /// </summary>
        internal void NullEntries()
        {
            m_aheadOffset = null;
            m_backOffset = null;
            m_length = null;
            m_vcParameter = null;
            m_radius = null;
            m_crestSagSelection = null;
            m_length1 = null;
            m_length2 = null;
            m_verticalCurveTypeSelection = null;
        }

        /// <summary>
        /// Null when there is no rule.
        /// </summary>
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
        /// Rebuilds the holders from the current rule. It clears them, copies from the rule, and
        /// fills defaults in finally so no holder stays null if copying throws. It then re-derives
        /// the active drivers.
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

        /// <summary>
        /// Returns the space stored by the constructor or by SetLongSectionSpace. For a controller
        /// made without a rule, this is null until that method runs.
        /// </summary>
        public override GeometricSpace GeometricSpace
        {
            get
            {
                return m_geometricSpace;
            }
        }

        /// <summary>
        /// Returns the last sub-element when the entity's base geometry is a complex with
        /// sub-elements. Otherwise, including for an empty complex, it returns the base geometry
        /// itself.
        /// </summary>
        public static LinearElement GetBackGeometryEnd(LinearEntity2d linearEntity2d)
        {
            var baseGeometry = linearEntity2d.BaseGeometry as ProfileComplex;
            if (baseGeometry != null && baseGeometry.GetSubProfileElements().Length != 0)
                return baseGeometry.GetSubProfileElements()[baseGeometry.GetSubProfileElements().Length - 1];

            return linearEntity2d.BaseGeometry;
        }


        /// <summary>
        /// Returns the first sub-element of a non-empty complex, and otherwise the base geometry
        /// itself.
        /// </summary>
        public static LinearElement GetAheadGeometryStart(LinearEntity2d linearEntity2d)
        {
            var baseGeometry = linearEntity2d.BaseGeometry as ProfileComplex;
            if (baseGeometry != null && baseGeometry.GetSubProfileElements().Length != 0)
                return baseGeometry.GetSubProfileElements()[0];
            return linearEntity2d.BaseGeometry;
        }
    }
}
