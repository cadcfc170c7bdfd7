using System;
using System.Collections.Generic;
using System.Reflection;

using Bentley.RalmeNo.Geometry;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using Bentley.GeometryNET;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.LinearGeometry.ComplexConstructions;
using Bentley.ECSystem.Logging;
using Bentley.ECObjects.Schema;

namespace Bentley.RalmeNo.GeometryModel
{
    internal enum BackExtendOrTrimType
    {
        PreventTrim,
        AllowTrim,
        AllowExtend
    }

    [System.Reflection.Obfuscation(Exclude = true, StripAfterObfuscation = false, ApplyToMembers = true)]
    public abstract class  ProfileByElementRule : BaseProfileEntityRule, IBackElementRule
    {
        internal class Logger
        {
            private static Bentley.Logging.ILogger s_logger = Bentley.ECSystem.Logging.LoggerManager.CreateLogger("Bentley.RalmeNo.GeometryModel.ProfileTransitionRule");
            public static Bentley.Logging.ILogger Log { get { return s_logger; } }
        }
        enum TargetTag
        {
            ReferenceConstrainedPoint = 1
        }

        enum EntryTag
        {
            BackOffset = 1,
            BackTransitionEntry,
            BackTransitionRadius,
        }

        private ElementExtendOrTrimHelper m_extendOrTrimHelper;

        private class Accessor : BackInstanceAccessor
        {
            private ProfileByElementRule m_rule;
            public Accessor(ProfileByElementRule rule) { m_rule = rule; }
            public override Bentley.RalmeNo.Objects.IObjectHolder BackExtenOrTrimfInfoHolder
            {
                get { return m_rule.m_backExtenOrTrimfInfoHolder; }
                set { m_rule.m_backExtenOrTrimfInfoHolder = value; }
            }

            public override Bentley.RalmeNo.Objects.OptionEntry<ElementExtendOrTrimElementOption> TruncateOption
            {
                get { return m_rule.m_truncateOption; }
                set { m_rule.m_truncateOption = value; }
            }
        }

        /// <summary>
        /// Initial constructor use only by factory
        /// </summary>
        internal ProfileByElementRule()
        {
            // The helper reads and writes this rule's truncate option and interval holder through
            // the Accessor, so both must stay fields of this class.
            m_extendOrTrimHelper = new ElementExtendOrTrimHelper(new Accessor(this));
        }

        private OptionEntry<TransitionDefinitionMethod> m_backTransitionDefinition = new OptionEntry<TransitionDefinitionMethod>(TransitionDefinitionMethod.None);
        private OptionEntry<ElementExtendOrTrimElementOption> m_truncateOption = new OptionEntry<ElementExtendOrTrimElementOption>(ElementExtendOrTrimElementOption.None);

        private IObjectHolder m_backExtenOrTrimfInfoHolder = new ObjectHolder();
        private OptionEntry<ProfileCurveGeometry> m_curveGeometry = new OptionEntry<ProfileCurveGeometry>(ProfileCurveGeometry.Parabola);
        //--------------------------------------------------------------------------------------
        // Constructor
        //--------------------------------------------------------------------------------------
        /// <summary>
        /// Creates a new instance of the ProfileByElementRule class.
        /// </summary>
        /// <param name="civilModel">The civil model that will own the new rule.</param>
        /// <param name="backElementReference">Back element profile.</param> 
        /// <param name="backOffset">Back offset.</param>    
        /// <param name="backTransitionDefinition">Backwards transition definition.</param>
        public ProfileByElementRule(CivilModel civilModel,
                                                     ProfileEntity backElementReference,
                                                     DeltaZEntry backOffset,
                                                     TransitionDefinition backTransitionDefinition,
                                                     OptionEntry<ProfileCurveGeometry> curveGeometry,
                                                     OptionEntry<ElementExtendOrTrimElementOption> truncateOption,
                                                     IConstrainedPointEntity2dFactory constrainedPointFactory) : base(civilModel)
        {
            // The constrained point created here is what BackElement returns, so the back element
            // reference lives only in that point, not in a field.
            constrainedPointFactory.CreateConstrainedPointEntity2d((int)TargetTag.ReferenceConstrainedPoint, this, backElementReference, new DPoint3d(), true);

            // Offsets are stored as shallow copies, so the caller's entry is not the one the rule
            // keeps.
            base.AddEntry((uint)EntryTag.BackOffset, backOffset.ShallowCopy());

            SetBackTransitionDefinition(backTransitionDefinition);

            if (truncateOption != null)
                m_truncateOption = truncateOption;

            // Created after the truncate option is assigned; the helper's accessor reads the field
            // live, so the order matters only for code added between them.
            m_extendOrTrimHelper = new ElementExtendOrTrimHelper(new Accessor(this));

            m_curveGeometry = curveGeometry;
        }
        //--------------------------------------------------------------------------------------
        // Constructor
        //--------------------------------------------------------------------------------------
        /// <summary>
        /// Creates a new instance of the ProfileByElementRule class.
        /// </summary>
        /// <param name="civilModel">The civil model that will own the new rule.</param>
        /// <param name="backElementReference">Back element profile.</param> 
        /// <param name="backOffset">Back offset.</param>   
        /// <param name="backTransitionDefinition">Backwards transition definition.</param>
        public ProfileByElementRule(CivilModel civilModel,
                                     ProfileEntity backElementReference,
                                                     DeltaZEntry backOffset,
                                     TransitionDefinition backTransitionDefinition,
                                                     OptionEntry<ElementExtendOrTrimElementOption> truncateOption,
                                                     IConstrainedPointEntity2dFactory constrainedPointFactory) : base(civilModel)
        {
             constrainedPointFactory.CreateConstrainedPointEntity2d((int)TargetTag.ReferenceConstrainedPoint, this, backElementReference, new DPoint3d(), true);

            base.AddEntry((uint)EntryTag.BackOffset, backOffset.ShallowCopy());

            SetBackTransitionDefinition(backTransitionDefinition);

            if (truncateOption != null)
                m_truncateOption = truncateOption;

            m_extendOrTrimHelper = new ElementExtendOrTrimHelper(new Accessor(this));
        }

        #region Back

        /// <inheritdoc/>
        public LinearEntity2d BackElement
        {
            get { return ConstrainedPoint.BaseElement; }
        }

        /// <summary>
        /// Gets the ProfileEntity that back component sees as its Back ProfileEntity.
        /// </summary>
        protected ProfileEntity BackProfileEntity
        {
            get
            {
                return BackElement as ProfileEntity;
            }
        }

        /// <inheritdoc />
        public ConstrainedPointEntity2d ConstrainedPoint
        {
            get
            {
                return GetContrainedPoint((int)TargetTag.ReferenceConstrainedPoint);
            }
        }

        /// <inheritdoc />
        public DeltaZEntry BackOffset
        {
            get { return (DeltaZEntry)GetEntry((uint)EntryTag.BackOffset); }
        }

        /// <inheritdoc />
        public void SetBackOffset(DeltaZEntry backOffset)
        {
            // Adds the entry when missing; otherwise replaces it only when a different instance is
            // given, again storing a shallow copy.
            if (GetEntry((uint)EntryTag.BackOffset) == null)
                AddEntry((uint)EntryTag.BackOffset, backOffset.ShallowCopy());
            else
            {
                if (this.BackOffset != backOffset)
                {
                    ReplaceEntry((uint)EntryTag.BackOffset, this.BackOffset, backOffset.ShallowCopy());
                }
            }
        }

        /// <inheritdoc />
        public Entry BackTransitionEntry
        {
            get { return GetEntry((uint)EntryTag.BackTransitionEntry); }
        }

        /// <inheritdoc />
        public RadiusEntry BackTransitionRadius
        {
            get { return (RadiusEntry)GetEntry((uint)EntryTag.BackTransitionRadius); }
        }

        /// <inheritdoc />
        public OptionEntry<TransitionDefinitionMethod> BackTransitionDefinitionMethod
        {
            get { return m_backTransitionDefinition; }
            set { m_backTransitionDefinition = value; }
        }

        /// <inheritdoc />
        public BoolEntry isExtendOrTrimBackElement
        {
            get
            {
                // A new BoolEntry is built on each read, so changing its value does not affect the
                // helper.
                return new BoolEntry(m_extendOrTrimHelper.IsExtendOrTrimBackElement);
            }
        }

        /// <inheritdoc />
        public OptionEntry<ElementExtendOrTrimElementOption> TruncateOption
        {
            get { return m_extendOrTrimHelper.TruncateOption; }
            set
            {
                m_extendOrTrimHelper.TruncateOption = value;
            }
        }
        
        public OptionEntry<ProfileCurveGeometry> CurveGeometry
        {
            get { return m_curveGeometry; }
            set { m_curveGeometry = value; }
        }

        internal ExtendType BackExtendType
        {
            get { return m_extendOrTrimHelper.BackExtendType; }
            set { m_extendOrTrimHelper.BackExtendType = value; }
        }

        internal IntervalMarkerDefinitionRuleInterest BackIntervalMarkerDefinitionRuleInterest
        {
            get { return m_extendOrTrimHelper.BackIntervalMarkerDefinitionRuleInterest; }
        }

        internal IObjectHolder BackIntervalMarkerDefinitionHolder
        {
            get { return m_backExtenOrTrimfInfoHolder; }
            set
            {
                // Sets the holder both here and in the helper so the two stay pointing at the same
                // interval information.
                m_backExtenOrTrimfInfoHolder = m_extendOrTrimHelper.BackIntervalMarkerDefinitionHolder = value;
            }
        }

        /// <inheritdoc />
        public void SetTruncateOption(OptionEntry<ElementExtendOrTrimElementOption> truncateOption)
        {
            m_extendOrTrimHelper.SetTruncateOption(truncateOption);
        }

        /// <summary>
        /// Create or update the IntevalDefintion rule for the back element to match the current
        /// setting indicated by the BackElementExtendOption property.
        /// <para>
        /// The result of this method should be persisted when it changes, if the rule already
        /// exists in the civil model.
        /// </para>
        /// <para>
        /// The following operations are supported:
        /// 1) generate a new interval definition rule if the back element is present, and the BackElementExtendOption is set to
        ///    allow the back element to trimmed
        /// 2) properly modify the existing interval definition rule if back element, and the BackElementExtendOption is set to allow
        ///    the back element to trimmed
        /// 3) return null if the back element is not present, it is not line/arc, or BackElementExtendOption is set to prevent triming
        /// </para>
        /// </summary>
        public IntervalDefinitionRule SetBackElementExtendOrTrimRule(bool isTrimmed, LinearEntity2d backElement)
        {
            return m_extendOrTrimHelper.SetBackElementExtendOrTrimRule(this.CivilModel, isTrimmed, this.TargetLinearEntity, backElement != null ? backElement : this.BackElement, this.IsStartPointUseToTrim);
        }

        /// <summary>
        /// Create or update the IntevalDefintion rule for the back element to match the current
        /// setting indicated by the BackElementExtendOption property.
        /// <para>
        /// The result of this method should be persisted when it changes, if the rule already
        /// exists in the civil model.
        /// </para>
        /// <para>
        /// The following operations are supported:
        /// 1) generate a new interval definition rule if the back element is present, and the BackElementExtendOption is set to
        ///    allow the back element to trimmed
        /// 2) properly modify the existing interval definition rule if back element, and the BackElementExtendOption is set to allow
        ///    the back element to trimmed
        /// 3) return null if the back element is not present, it is not line/arc, or BackElementExtendOption is set to prevent triming
        /// </para>
        /// </summary>
        public IntervalDefinitionRule SetBackElementExtendOrTrimRule(bool isTrimmed)
        {
            return m_extendOrTrimHelper.SetBackElementExtendOrTrimRule(this.CivilModel, isTrimmed, this.TargetProfileEntity, this.BackElement, this.IsStartPointUseToTrim);
        }

        /// <summary>
        /// Get the InvervalMarkerDefinition representing the result of applying the BackIntervalMarkerDefinitionRuleInterest to the
        /// TransitionRule's BackElementReference.
        /// </summary>
        /// <returns></returns>
        public IntervalMarkerDefinition GetBackElementIntervalMarkerDefinition()
        {
            return m_extendOrTrimHelper.GetBackElementIntervalMarkerDefinition();
        }

        /// <summary>
        /// Sets the back transition definition
        /// </summary>
        /// <param name="transitionDefinition">Definition of the transition.</param>
        public void SetBackTransitionDefinition(TransitionDefinition transitionDefinition)
        {
            // Any method other than None keeps a transition entry; the radius entry is kept only
            // for the three curve methods and removed for the rest.
            if (transitionDefinition.DefinitionMethod != TransitionDefinitionMethod.None)
            {
                if (this.BackTransitionEntry == null)
                    AddEntry((uint)EntryTag.BackTransitionEntry, transitionDefinition.Entry.ShallowCopy());
                else if (this.BackTransitionEntry != transitionDefinition.Entry)
                {
                    ReplaceEntry((uint)EntryTag.BackTransitionEntry, this.BackTransitionEntry, transitionDefinition.Entry.ShallowCopy());
                }

                if (transitionDefinition.DefinitionMethod == TransitionDefinitionMethod.CurveDeflection
                    || transitionDefinition.DefinitionMethod == TransitionDefinitionMethod.CurveLength
                    || transitionDefinition.DefinitionMethod == TransitionDefinitionMethod.CurveDeltaR)
                {
                    if (this.BackTransitionRadius == null)
                        AddEntry((uint)EntryTag.BackTransitionRadius, transitionDefinition.RadiusEntry.ShallowCopy());
                    else if (this.BackTransitionRadius != transitionDefinition.RadiusEntry)
                    {
                        ReplaceEntry((uint)EntryTag.BackTransitionRadius, this.BackTransitionRadius, transitionDefinition.RadiusEntry.ShallowCopy());
                    }
                }
                else if (this.BackTransitionRadius != null)
                {
                    RemoveEntry((uint)EntryTag.BackTransitionRadius, this.BackTransitionRadius);
                }
            }
            else
            {
                // With None both the transition entry and radius entry are removed so stale values
                // are not read back by GetBackTransitionDefinition.
                if (this.BackTransitionEntry != null)
                {
                    RemoveEntry((uint)EntryTag.BackTransitionEntry, this.BackTransitionEntry);
                }

                if (this.BackTransitionRadius != null)
                {
                    RemoveEntry((uint)EntryTag.BackTransitionRadius, this.BackTransitionRadius);
                }
            }

            m_backTransitionDefinition.Value = transitionDefinition.DefinitionMethod;
        }

        /// <summary>
        /// Gets the back transition definition.
        /// </summary>
        /// <returns></returns>
        public TransitionDefinition GetBackTransitionDefinition()
        {
            // Must stay in step with SetBackTransitionDefinition: the radius is passed only for
            // the same three curve methods.
            if (m_backTransitionDefinition.Value != TransitionDefinitionMethod.None)
                if (m_backTransitionDefinition.Value == TransitionDefinitionMethod.CurveDeflection
                    || m_backTransitionDefinition.Value == TransitionDefinitionMethod.CurveLength
                    || m_backTransitionDefinition.Value == TransitionDefinitionMethod.CurveDeltaR)
                    return new TransitionDefinition(m_backTransitionDefinition.Value, this.BackTransitionEntry, this.BackTransitionRadius);
                else
                    return new TransitionDefinition(m_backTransitionDefinition.Value, this.BackTransitionEntry);
            return new TransitionDefinition();
        }
        #endregion

        internal TransitionLink GetBackTransition()
        {
            return this.GetBackTransitionDefinition().TransitionLink as TransitionLink;
        }

        /// <summary>
        /// True when the constrained point is nearer the target's start than its end in plan; equal
        /// distances give false, meaning the end point is used.
        /// </summary>
        private bool IsStartPointUseToTrim//Back element
        {
            get
            {
                DPoint3d targetLifeLineStartPt = this.TargetProfileEntity.BaseGeometry.StartPoint.Coordinates;
                DPoint3d targetLifeLineEndPt = this.TargetProfileEntity.BaseGeometry.EndPoint.Coordinates;

                var rulePoint = this.ConstrainedPoint.Coordinates;

                return rulePoint.DistanceXY(targetLifeLineEndPt) > rulePoint.DistanceXY(targetLifeLineStartPt);
            }
        }

        /// <summary>
        /// Create or modify the InvervalMarkerDefinitionRuleIntervest for the BackElementReference, that is appropriate based on
        /// the current settings of the BackElementExtendOption property, the BackElementReference.
        /// </summary>
        /// <returns></returns>
        internal IntervalMarkerDefinitionRuleInterest SetBackElementExtendOrTrimRuleInterest()
        {
            return m_extendOrTrimHelper.SetBackElementExtendOrTrimRuleInterest(this.CivilModel, TargetProfileEntity, BackElement, IsStartPointUseToTrim);
        }

        protected override bool HasImpact(ObjectChangeInfo changeInfo)
        {
            if (!base.HasImpact(changeInfo))
                return false;

            // Changes to this rule's own back interval marker relationship are ignored, since
            // OnPostEvaluation writes that relationship and would otherwise trigger itself again.
            if (ReferenceEquals(this, changeInfo.CLRObject))
                if (changeInfo.IsOnRelationship)
                    if (changeInfo.RelationshipChangeInfo.RelationClass.Name == "TransitionRule__IntervalMarkerDefinitionRuleInterest_Back")
                        return false;

            return true;
        }

        protected override TargetEvaluationStatus OnPreEvaluation(IObjectTracker objectSpace, IEnumerable<ObjectChangeInfo> changeEvents)
        {
            return TargetEvaluationStatus.Accepted;
        }

        protected override void OnPostEvaluation (IObjectTracker objectSpace, IEnumerable<ObjectChangeInfo> changeEvents)
        {
            if (objectSpace == null)
                return;

            // Extend or trim information is only refreshed once the target geometry is valid.
            if (this.TargetProfileEntity.State != State.Valid) return;

            IntervalMarkerDefinitionRuleInterest oldContextInterest = BackIntervalMarkerDefinitionHolder.ObjectReference as IntervalMarkerDefinitionRuleInterest;
            IntervalMarkerDefinitionRuleInterest newContextInterest = null;

            newContextInterest = this.SetBackElementExtendOrTrimRuleInterest();
            // A new or different interest is persisted through its rule; an interest that
            // disappeared is deleted and persisted so the model drops it.
            if (newContextInterest != null && !ReferenceEquals(newContextInterest, oldContextInterest))
            {
                objectSpace.PersistChanges(newContextInterest.GetRule());
            }
            if (newContextInterest == null && oldContextInterest != null)
            {
                objectSpace.MarkForDeletion(oldContextInterest);
                objectSpace.PersistChanges(oldContextInterest);
            }
        }



        public void ReverseRule(object element)
        {
            m_extendOrTrimHelper.ReverseElement();
        }


        public void SetBackElement(LinearEntity2d newBackElement, bool reverse)
        {
            // Setting the same element is a no-op, so the reverse flag is also ignored and the
            // offset is not negated twice.
            if (this.ConstrainedPoint.BaseElement == newBackElement)
                return;

            var rootSpace = this.ConstrainedPoint.GeometricSpace as TwoDSpace;
            if(rootSpace != null)
                rootSpace.GetConstrainedPointEntity2dFactory().CreateConstrainedPointEntity2d((int)TargetTag.ReferenceConstrainedPoint, this, newBackElement, new DPoint3d(), true);

            if (reverse)
                UpdateOnReversedReference();
        }

        internal virtual void UpdateOnReversedReference()
        {
            // Reversing the reference direction flips the side of the offset, so a value of 2.5
            // becomes -2.5.
            BackOffset.Value = -1 * BackOffset.Value;
        }

        public bool GetTruncateBackElement()
        {
            return m_extendOrTrimHelper.TruncateOption.Value == ElementExtendOrTrimElementOption.Back;
        }

        public void SetTruncateBackElement(bool isTruncated)
        {
            if (isTruncated)
                m_extendOrTrimHelper.TruncateOption.Value = ElementExtendOrTrimElementOption.Back;
            else
                m_extendOrTrimHelper.TruncateOption.Value = ElementExtendOrTrimElementOption.None;
        }

        public int SwapToNewBackReference(IObjectTracker objectSpace, LinearEntity2d newBackElement, bool reverse)
        {
            return SwapToNewReference(objectSpace, this, newBackElement, reverse);
        }

        /// <summary>
        /// Truncation is turned off before the swap and re-applied to the new element afterwards;
        /// the result is the new interval tag, or Int32.MinValue when no truncation was active.
        /// </summary>
        internal static int SwapToNewReference(IObjectTracker objectSpace, IBackElementRule backRule, LinearEntity2d newBackElement, bool reverse)
        {
            int tag = Int32.MinValue;

            bool isTruncated = backRule.GetTruncateBackElement();
            backRule.SetTruncateBackElement(false);
            backRule.SetBackElement(newBackElement, reverse);
            objectSpace.PersistChanges(backRule);

            if (isTruncated)
            {
                IntervalDefinitionRule backIntervalDefinitionRule = backRule.SetBackElementExtendOrTrimRule(true);
                if (backIntervalDefinitionRule != null)
                    objectSpace.PersistChanges(backIntervalDefinitionRule);
                tag = backRule.GetBackElementIntervalTag();
            }
            return tag;
        }

        public int GetBackElementIntervalTag()
        {
            return m_extendOrTrimHelper.GetBackElementIntervalMarkerDefinition().IntervalTag;
        }

        public bool IsTargetConnectingReverseToBackElement { get { return false; } } 
        public ElementExtendOrTrimElementOption SetTruncateOption(IObjectTracker objectSpace, ElementExtendOrTrimElementOption trimOpt)
        {
            bool isTruncated = trimOpt == ElementExtendOrTrimElementOption.Back;
            if (isTruncated)
            {
                LinearEntity2d backRefElement = BackElement;
                // Here an element counts as trimmable only with a zero offset, matching the
                // controller's test.
                bool isElementValid = Helpers.IsElementTrimmable(objectSpace, backRefElement) && this.BackOffset.Value == 0;
                // A request that cannot be met falls back to None, and that value is what the
                // method returns.
                if (!isElementValid)
                {
                    this.TruncateOption.Value = ElementExtendOrTrimElementOption.None;
                    m_extendOrTrimHelper.SetTruncateOption(TruncateOption);
                }
                else
                {
                    IntervalDefinitionRule backIntervalDefinitionRule = SetBackElementExtendOrTrimRule(isElementValid && isTruncated, backRefElement);
                    if (backIntervalDefinitionRule != null)
                        objectSpace.PersistChanges(backIntervalDefinitionRule);
                }
            }
            else
            {
                this.TruncateOption.Value = trimOpt;
                m_extendOrTrimHelper.SetTruncateOption(this.TruncateOption);
            }

            // The rule is persisted in every branch, so callers get the stored option back as the
            // result.
            objectSpace.PersistChanges(this);

            return this.TruncateOption.Value;
        }

        protected override void CheckIntegrity(ModelIntegrityReport report)
        {
            if(BackElement == null)
                report.AddLog(true, this, " : Missing BackElement");
        }

    }
}
