/*
 * Keeps a transition's extend-or-trim state for its back and ahead elements. The state is one
 * truncate option (None, Back, Ahead or Both) and two object holders, all read and written through
 * a TransitionInstanceAccessor, plus two extension types held only in the helper itself. The
 * SetBack/SetAhead...ExtendOrTrimRule methods first fold the caller's trim flag into the option.
 * They then call the matching ...RuleInterest method, which builds an IntervalMarkerDefinition
 * from the option and stores the updated interest back in its holder. The Force... variants empty
 * the holder before doing the same, and Reverse swaps every back and ahead value.
 */
using System;

using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.LinearGeometry;

using Bentley.GeometryNET;

namespace Bentley.RalmeNo.GeometryModel
{
    /// <summary>
    /// The option entry and both holders live in the accessor's instance data, so changes made here
    /// are seen by anything else that shares that accessor; the two ExtendType values exist only on
    /// this object.
    /// </summary>
    internal class TransitionExtendOrTrimHelper
    {
        /// <summary>
        /// Constructor.
        /// </summary>
        /// <param name="getter">
        /// A TransitionInstanceAccessor to access option entry and holder in the instance data of a transition entity.
        /// </param>
        public TransitionExtendOrTrimHelper(TransitionInstanceAccessor getter)
        {
            m_transitionInstanceAccessor = getter;
        }

        /// <summary>
        /// True for Back or Both, the two options that trim the back element; None and Ahead give
        /// false.
        /// </summary>
        public bool IsExtendOrTrimBackElement
        {
            get
            {
                return m_transitionInstanceAccessor.TruncateOption.Value == TransitionExtendOrTrimElementOption.Back ||
                       m_transitionInstanceAccessor.TruncateOption.Value == TransitionExtendOrTrimElementOption.Both;
            }
        }

        /// <summary>
        /// True for Ahead or Both; None and Back give false.
        /// </summary>
        public bool IsExtendOrTrimAheadElement
        {
            get
            {
                return m_transitionInstanceAccessor.TruncateOption.Value == TransitionExtendOrTrimElementOption.Ahead ||
                       m_transitionInstanceAccessor.TruncateOption.Value ==
                       TransitionExtendOrTrimElementOption.Both;
            }
        }

        /// <summary>
        /// The setter replaces the entry object held by the accessor, whereas SetTruncateOption
        /// keeps that entry and copies only its Value.
        /// </summary>
        public OptionEntry<TransitionExtendOrTrimElementOption> TruncateOption
        {
            get { return m_transitionInstanceAccessor.TruncateOption; }
            set { m_transitionInstanceAccessor.TruncateOption = value; }
        }

        /// <summary>
        /// Copied into the ahead IntervalMarkerDefinition each time
        /// SetAheadElementExtendOrTrimRuleInterest runs; Reverse swaps it with BackExtendType.
        /// </summary>
        internal ExtendType AheadExtendType
        {
            get { return m_aheadExtendType; }
            set { m_aheadExtendType = value; }
        }

        /// <summary>
        /// Copied into the back IntervalMarkerDefinition each time
        /// SetBackElementExtendOrTrimRuleInterest runs.
        /// </summary>
        internal ExtendType BackExtendType
        {
            get { return m_backExtendType; }
            set { m_backExtendType = value; }
        }

        internal IntervalMarkerDefinitionRuleInterest BackIntervalMarkerDefinitionRuleInterest
        {
            get
            {
                // Null when the back holder is empty or holds an object of another type.
                return m_transitionInstanceAccessor.BackExtenOrTrimfInfoHolder.ObjectReference == null
                    ? null
                    : m_transitionInstanceAccessor.BackExtenOrTrimfInfoHolder.ObjectReference as
                        IntervalMarkerDefinitionRuleInterest;
            }
        }

        internal IntervalMarkerDefinitionRuleInterest AheadIntervalMarkerDefinitionRuleInterest
        {
            get
            {
                return m_transitionInstanceAccessor.AheadExtenOrTrimfInfoHolder.ObjectReference == null
                    ? null
                    : m_transitionInstanceAccessor.AheadExtenOrTrimfInfoHolder.ObjectReference as
                        IntervalMarkerDefinitionRuleInterest;
            }
        }

        public void SetTruncateOption(
            OptionEntry<TransitionExtendOrTrimElementOption> truncateOption)
        {
            // Only the value is copied, so the entry instance already held by the accessor stays
            // in place.
            m_transitionInstanceAccessor.TruncateOption.Value = truncateOption.Value;
        }

        // if isTrimmed is true, trim back element; otherwise, extend back element
        public IntervalDefinitionRule SetBackElementExtendOrTrimRule(CivilModel civilModel, bool isTrimmed,
            LinearEntity2d tgtElement, LinearEntity2d trimmedElement, bool updateGeometry)
        {
            // Change the option entry to reflect the desired operation.
            if (TruncateOption.Value == TransitionExtendOrTrimElementOption.Back ||
                TruncateOption.Value == TransitionExtendOrTrimElementOption.None)
            {
                // Handles the cases where the ahead side is not trimmed: Back or None becomes Back
                // when isTrimmed, else None. The new value never matches the next test, so only
                // one of the two blocks changes the option.
                TruncateOption.Value = isTrimmed ? TransitionExtendOrTrimElementOption.Back : TransitionExtendOrTrimElementOption.None;
            }

            if (TruncateOption.Value == TransitionExtendOrTrimElementOption.Ahead ||
                TruncateOption.Value == TransitionExtendOrTrimElementOption.Both)
            {
                // Keeps the ahead part and sets the back part, e.g. Ahead with isTrimmed true
                // becomes Both, and Both with isTrimmed false becomes Ahead.
                TruncateOption.Value = isTrimmed ? TransitionExtendOrTrimElementOption.Both : TransitionExtendOrTrimElementOption.Ahead;
            }

            // Reads the option just set, so the interest reflects the trim flag; it is null when
            // the trimmed element is a pickable construction, and then null is returned.
            IntervalMarkerDefinitionRuleInterest backExtenOrTrimRule =
                SetBackElementExtendOrTrimRuleInterest(civilModel, tgtElement, trimmedElement);
            if (backExtenOrTrimRule != null)
            {
                IntervalDefinitionRule intvRule = backExtenOrTrimRule.GetRule() as IntervalDefinitionRule;
                //Changing EndTag for GPR invalidates the whole Linear
                if (updateGeometry && intvRule != null && intvRule.ElementToTrim != null)
                {
                    // Geometry is invalidated only on request and only when the rule has an
                    // element to trim.
                    intvRule.AffectGeometry(true);
                }
                // Null if the interest's rule is not an IntervalDefinitionRule.
                return backExtenOrTrimRule.GetRule() as IntervalDefinitionRule;
            }
            return null;
        }

        public IntervalDefinitionRule ForceBackElementExtendOrTrimRule(CivilModel civilModel, LinearEntity2d tgtElement,
            LinearEntity2d trimmedElement)
        {
            // With the holder emptied, the interest is rebuilt without the old one: its tag comes
            // from the trimmed element's NextAvailableTagId, or 1. Passing
            // IsExtendOrTrimBackElement reapplies the current option unchanged (Back stays Back,
            // Ahead stays Ahead), and geometry is always updated.
            m_transitionInstanceAccessor.BackExtenOrTrimfInfoHolder.ObjectReference = null;
            return SetBackElementExtendOrTrimRule(civilModel, IsExtendOrTrimBackElement, tgtElement, trimmedElement, true);
        }

        // if isTrimmed is true, trim Ahead element; otherwise, extend Ahead element
        public IntervalDefinitionRule SetAheadElementExtendOrTrimRule(CivilModel civilModel, bool isTrimmed,
            LinearEntity2d tgtElement, LinearEntity2d trimmedElement, bool updateGeometry)
        {
            // Change the option entry to reflect the desired operation.
            if (TruncateOption.Value == TransitionExtendOrTrimElementOption.Ahead ||
                TruncateOption.Value == TransitionExtendOrTrimElementOption.None)
            {
                // Mirror of the back case: Ahead or None becomes Ahead when isTrimmed, else None.
                TruncateOption.Value = isTrimmed ? TransitionExtendOrTrimElementOption.Ahead : TransitionExtendOrTrimElementOption.None;
            }

            if (TruncateOption.Value == TransitionExtendOrTrimElementOption.Back ||
                TruncateOption.Value == TransitionExtendOrTrimElementOption.Both)
            {
                // Keeps the back part, e.g. Back with isTrimmed true becomes Both, and Both with
                // isTrimmed false becomes Back.
                TruncateOption.Value = isTrimmed ? TransitionExtendOrTrimElementOption.Both : TransitionExtendOrTrimElementOption.Back;
            }

            IntervalMarkerDefinitionRuleInterest aheadExtendOrTrimRule =
                SetAheadElementExtendOrTrimRuleInterest(civilModel, tgtElement, trimmedElement);
            if (aheadExtendOrTrimRule != null)
            {
                IntervalDefinitionRule intvRule = aheadExtendOrTrimRule.GetRule() as IntervalDefinitionRule;
                //Changing EndTag for GPR invalidates the whole Linear
                if (updateGeometry && intvRule != null && intvRule.ElementToTrim != null)
                {
                    intvRule.AffectGeometry(true);
                }
                return aheadExtendOrTrimRule.GetRule() as IntervalDefinitionRule;
            }
            return null;
        }

        public IntervalDefinitionRule ForceAheadElementExtendOrTrimRule(CivilModel civilModel, LinearEntity2d tgtElement,
            LinearEntity2d trimmedElement)
        {
            // Same rebuild as the back force method: new tag, option unchanged, geometry always
            // updated.
            m_transitionInstanceAccessor.AheadExtenOrTrimfInfoHolder.ObjectReference = null;
            return SetAheadElementExtendOrTrimRule(civilModel, IsExtendOrTrimAheadElement, tgtElement, trimmedElement, true);
        }

        public IntervalMarkerDefinition GetBackElementIntervalMarkerDefinition()
        {
            IntervalMarkerDefinitionRuleInterest interest =
                BackIntervalMarkerDefinitionHolder.ObjectReference != null
                    ? BackIntervalMarkerDefinitionHolder.ObjectReference as IntervalMarkerDefinitionRuleInterest
                    : null;

            // When no interest is stored, a default-constructed definition is returned rather than
            // null.
            return interest != null ? interest.GetIntervalMarkerDefinition() : new IntervalMarkerDefinition();
        }

        public IntervalMarkerDefinition GetAheadElementIntervalMarkerDefinition()
        {
            IntervalMarkerDefinitionRuleInterest interest =
                AheadIntervalMarkerDefinitionHolder.ObjectReference != null
                    ? AheadIntervalMarkerDefinitionHolder.ObjectReference as IntervalMarkerDefinitionRuleInterest
                    : null;

            return interest != null ? interest.GetIntervalMarkerDefinition() : new IntervalMarkerDefinition();
        }

        internal IObjectHolder BackIntervalMarkerDefinitionHolder
        {
            get { return m_transitionInstanceAccessor.BackExtenOrTrimfInfoHolder; }
            set { m_transitionInstanceAccessor.BackExtenOrTrimfInfoHolder = value; }
        }

        internal IObjectHolder AheadIntervalMarkerDefinitionHolder
        {
            get { return m_transitionInstanceAccessor.AheadExtenOrTrimfInfoHolder; }
            set { m_transitionInstanceAccessor.AheadExtenOrTrimfInfoHolder = value; }
        }

        internal IntervalMarkerDefinitionRuleInterest SetBackElementExtendOrTrimRuleInterest(CivilModel civilModel,
            LinearEntity2d tgtElement, LinearEntity2d trimmedElement)
        {
            // Pickable construction elements get no interest, and the holder is left as it was.
            if (trimmedElement.GeometryClass == GeometryClass.PickableConstruction)
                return null;

            // The trim decision comes from the stored option, not from a caller flag, so
            // SetBackElementExtendOrTrimRule must update the option first.
            bool isTrimmed = TruncateOption.Value == TransitionExtendOrTrimElementOption.Back ||
                TruncateOption.Value == TransitionExtendOrTrimElementOption.Both;

            IntervalMarkerDefinitionRuleInterest interest =
                BackIntervalMarkerDefinitionHolder.ObjectReference != null
                    ? BackIntervalMarkerDefinitionHolder.ObjectReference as IntervalMarkerDefinitionRuleInterest
                    : null;


            // An existing interest keeps its tag so the updated marker replaces it. Without one,
            // the trimmed element's next free tag is used, or 1 when it has no interval
            // definition.
            int tagId = 0;
            if (interest == null)
                tagId = trimmedElement.IntervalDefinition != null ? trimmedElement.IntervalDefinition.NextAvailableTagId : 1;
            else
                tagId = interest.IntervalTag;

            //We need this flag in profile transition for trim don't trim
            bool syncFromPIInternalTrim = true;

            // For a profile transition, the target's start and end points are projected onto the
            // extended back element's geometry; points that fall on the extension use
            // OffsetOnExtension. The flag starts true and becomes false only when the start lies
            // strictly farther away, e.g. sOff 3 and eOff -1 give 3 > 1, so false.
            if (tgtElement.GeometricRule is ProfileTransitionRule)
            {
                LinearElement aheadEe =
                    Helpers.ExtendElement(((ProfileTransitionRule)tgtElement.GeometricRule).BackElement.BaseIntervalExtendedGeometry);
                LinearPoint sOffset = aheadEe.ProjectPointOnPerpendicular(tgtElement.BaseGeometry.StartPoint.Coordinates);
                LinearPoint eOffset = aheadEe.ProjectPointOnPerpendicular(tgtElement.BaseGeometry.EndPoint.Coordinates);
                double sOff = sOffset.Offset;
                if (sOffset.IsOnExtension)
                    sOff = sOffset.OffsetOnExtension;

                double eOff = eOffset.Offset;
                if (eOffset.IsOnExtension)
                    eOff = eOffset.OffsetOnExtension;

                if (Math.Abs(sOff) > Math.Abs(eOff))
                    syncFromPIInternalTrim = false;
            }
            // When the back side is not trimmed, a default definition is used and the elements,
            // tag and flag are dropped, but the extension type below is still applied.
            IntervalMarkerDefinition intvMarkerDefinition = isTrimmed
                ? new IntervalMarkerDefinition(trimmedElement, tgtElement, syncFromPIInternalTrim, tagId)
                : new IntervalMarkerDefinition();
         
            intvMarkerDefinition.ExtensionType = m_backExtendType;

            // The updated interest is written back to the holder, so the next call finds it and
            // reuses its tag.
            interest = intvMarkerDefinition.UpdateIntervalMarkerDefinitionRuleInterest(interest);
            m_transitionInstanceAccessor.BackExtenOrTrimfInfoHolder.ObjectReference = interest;
            return interest;
        }

        internal IntervalMarkerDefinitionRuleInterest SetAheadElementExtendOrTrimRuleInterest(CivilModel civilModel,
            LinearEntity2d tgtElement, LinearEntity2d trimmedElement)
        {
            // Same guard as the back side: a pickable construction gets no interest and leaves the
            // holder as it was.
            if (trimmedElement.GeometryClass == GeometryClass.PickableConstruction)
                return null;

            bool isTrimmed = TruncateOption.Value == TransitionExtendOrTrimElementOption.Ahead ||
                TruncateOption.Value == TransitionExtendOrTrimElementOption.Both;

            IntervalMarkerDefinitionRuleInterest interest =
                AheadIntervalMarkerDefinitionHolder.ObjectReference != null
                    ? AheadIntervalMarkerDefinitionHolder.ObjectReference as IntervalMarkerDefinitionRuleInterest
                    : null;

            // Same tag rule as the back side: reuse the existing interest's tag, else the next
            // free one, or 1.
            int tagId = 0;
            if (interest == null)
                tagId = trimmedElement.IntervalDefinition != null ? trimmedElement.IntervalDefinition.NextAvailableTagId : 1;
            else
                tagId = interest.IntervalTag;

            //We need this flag in profile transition for trim don't trim
            bool syncFromPIInternalTrim = false;

            // Here the flag turns true only when the start lies strictly nearer than the end.
            // Equal magnitudes therefore give false on this side, where the back side gives true;
            // e.g. sOff 1 and eOff 2 give true.
            if (tgtElement.GeometricRule is ProfileTransitionRule)
            {
                LinearElement backEe =
                    Helpers.ExtendElement(((ProfileTransitionRule)tgtElement.GeometricRule).AheadElement.BaseIntervalExtendedGeometry);
                LinearPoint sOffset = backEe.ProjectPointOnPerpendicular(tgtElement.BaseGeometry.StartPoint.Coordinates);
                LinearPoint eOffset = backEe.ProjectPointOnPerpendicular(tgtElement.BaseGeometry.EndPoint.Coordinates);
                double sOff = sOffset.Offset;
                if (sOffset.IsOnExtension)
                    sOff = sOffset.OffsetOnExtension;

                double eOff = eOffset.Offset;
                if (eOffset.IsOnExtension)
                    eOff = eOffset.OffsetOnExtension;

                if (Math.Abs(sOff) < Math.Abs(eOff))
                    syncFromPIInternalTrim = true;
            }
            IntervalMarkerDefinition intvMarkerDefinition = isTrimmed
                ? new IntervalMarkerDefinition(trimmedElement, tgtElement, syncFromPIInternalTrim, tagId)
                : new IntervalMarkerDefinition();

            // Uses the ahead extension type, which Reverse may have swapped in from the back side.
            intvMarkerDefinition.ExtensionType = m_aheadExtendType;

            interest = intvMarkerDefinition.UpdateIntervalMarkerDefinitionRuleInterest(interest);
            // Stored in the ahead holder so later calls update this interest instead of creating a
            // new one.
            m_transitionInstanceAccessor.AheadExtenOrTrimfInfoHolder.ObjectReference = interest;
            return interest;
        }

        /// <summary>
        /// Swaps the back and ahead roles in all state. None and Both already apply to both sides
        /// alike, so only Back and Ahead change.
        /// </summary>
        public void Reverse()
        {
            if (m_transitionInstanceAccessor.TruncateOption.Value == TransitionExtendOrTrimElementOption.Back)
            {
                m_transitionInstanceAccessor.TruncateOption.Value = TransitionExtendOrTrimElementOption.Ahead;
            }
            else if (m_transitionInstanceAccessor.TruncateOption.Value == TransitionExtendOrTrimElementOption.Ahead)
            {
                m_transitionInstanceAccessor.TruncateOption.Value = TransitionExtendOrTrimElementOption.Back;
            }

            // Only the holders' contents are swapped; each holder object stays with its side in
            // the accessor.
            object tmpHolder = m_transitionInstanceAccessor.AheadExtenOrTrimfInfoHolder.ObjectReference;
            m_transitionInstanceAccessor.AheadExtenOrTrimfInfoHolder.ObjectReference =
                m_transitionInstanceAccessor.BackExtenOrTrimfInfoHolder.ObjectReference;
            m_transitionInstanceAccessor.BackExtenOrTrimfInfoHolder.ObjectReference = tmpHolder;

            // After the swap, each interest is told to reverse its reference to its element; an
            // empty holder or one with another object type is skipped.
            IntervalMarkerDefinitionRuleInterest backInstanceHelper =
                BackIntervalMarkerDefinitionHolder.ObjectReference as IntervalMarkerDefinitionRuleInterest;
            if (backInstanceHelper != null)
                backInstanceHelper.ReverseReferenceToElement();

            IntervalMarkerDefinitionRuleInterest aheadInstanceHelper =
                AheadIntervalMarkerDefinitionHolder.ObjectReference as IntervalMarkerDefinitionRuleInterest;
            if (aheadInstanceHelper != null)
                aheadInstanceHelper.ReverseReferenceToElement();

            // The extension types are swapped too, so each stays with the interest it was set for.
            var tempExtendType = m_aheadExtendType;
            m_aheadExtendType = m_backExtendType;
            m_backExtendType = tempExtendType;
        }

        /// <summary>
        /// Supplies the option entry and the back and ahead holders; every read and write of that
        /// state goes through it.
        /// </summary>
        private TransitionInstanceAccessor m_transitionInstanceAccessor;
        /// <summary>
        /// Default value until assigned; not stored through the accessor.
        /// </summary>
        private ExtendType m_backExtendType;
        private ExtendType m_aheadExtendType;
    }
}
