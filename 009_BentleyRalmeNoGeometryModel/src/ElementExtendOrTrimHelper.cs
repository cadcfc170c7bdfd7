/*
 * Manages an element's back extend-or-trim setting. The truncate option and the holder of the
 * interval marker rule interest are read and written through an abstract accessor, so several
 * properties share that state, while the extend type is kept on the helper.
 * SetBackElementExtendOrTrimRule sets the option first, then builds or updates the rule interest,
 * whose content depends on that option, and stores it back in the holder. The getters and
 * ReverseElement act on whatever interest the holder references at the time.
 */
using Bentley.RalmeNo.Objects;
using Bentley.EC.Persistence.Query;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.Exceptions;
using Bentley.RalmeNo.LinearGeometry.ComplexConstructions;
using Bentley.RalmeNo.DomainModel;
using Bentley.RalmeNo.Geometry;
using Bentley.GeometryNET;
using Bentley.RalmeNo.GraphicalFiltersModel;
using Bentley.ECObjects.Schema;
using Bentley.ECObjects.Instance;
using Bentley.RalmeNo.Model.EC;
using Bentley.RalmeNo.GraphicalFiltersModel.SymbologyForObjects;


namespace Bentley.RalmeNo.GeometryModel
{
    internal class ElementExtendOrTrimHelper
    {
        public ElementExtendOrTrimHelper(BackInstanceAccessor transitionInstanceAccessor)
        {
            m_transitionInstanceAccessor = transitionInstanceAccessor;
        }

        public bool IsExtendOrTrimBackElement
        {
            get { return m_transitionInstanceAccessor.TruncateOption.Value == ElementExtendOrTrimElementOption.Back; }
        }

        public OptionEntry<ElementExtendOrTrimElementOption> TruncateOption
        {
            get { return m_transitionInstanceAccessor.TruncateOption; }
            set { m_transitionInstanceAccessor.TruncateOption = value; }
        }

        internal ExtendType BackExtendType
        {
            get { return m_backExtendType; }
            set { m_backExtendType = value; }
        }

        internal IntervalMarkerDefinitionRuleInterest BackIntervalMarkerDefinitionRuleInterest
        {
            get
            {
                // Yields null both when the holder is empty and when it references an object of
                // another type.
                if (BackIntervalMarkerDefinitionHolder.ObjectReference == null)
                    return null;
                return BackIntervalMarkerDefinitionHolder.ObjectReference as IntervalMarkerDefinitionRuleInterest;
            }
        }

        /// <summary>
        /// Only the Value of the passed entry is copied; the accessor's own entry object stays in
        /// place.
        /// </summary>
        public void SetTruncateOption(OptionEntry<ElementExtendOrTrimElementOption> truncateOption)
        {
            // The value is written through the accessor, which TruncateOption also uses.
            TruncateOption.Value = truncateOption.Value;
        }

        public IntervalDefinitionRule SetBackElementExtendOrTrimRule(CivilModel civilModel, bool isTrimmed,
            LinearEntity2d tgtElement, LinearEntity2d trimmedElement, bool startPoint)
        {
            // The option must be written before the next call, because
            // SetBackElementExtendOrTrimRuleInterest reads it to choose between a full and an
            // empty marker definition.
            TruncateOption.Value = isTrimmed ?
                ElementExtendOrTrimElementOption.Back : ElementExtendOrTrimElementOption.Length;
            var rule = SetBackElementExtendOrTrimRuleInterest(civilModel, tgtElement, trimmedElement, startPoint);
            // Null when no interest was produced or its rule is not an IntervalDefinitionRule.
            return rule != null ? rule.GetRule() as IntervalDefinitionRule : null;
        }


        public IntervalMarkerDefinition GetBackElementIntervalMarkerDefinition()
        {
            var rule = BackIntervalMarkerDefinitionHolder.ObjectReference != null ?
            BackIntervalMarkerDefinitionHolder.ObjectReference as IntervalMarkerDefinitionRuleInterest : null;

            if (rule != null)
            {
                return rule.GetIntervalMarkerDefinition();
            }

            // With no stored interest, callers get an empty definition rather than null.
            return new IntervalMarkerDefinition();
        }

        internal IObjectHolder BackIntervalMarkerDefinitionHolder
        {
            get { return m_transitionInstanceAccessor.BackExtenOrTrimfInfoHolder; }
            set
            {
                m_transitionInstanceAccessor.BackExtenOrTrimfInfoHolder = value;
            }
        }

        internal IntervalMarkerDefinitionRuleInterest SetBackElementExtendOrTrimRuleInterest(CivilModel civilModel, LinearEntity2d tgtElement, LinearEntity2d trimmedElement, bool startPoint)
        {
            bool truncateBack = TruncateOption.Value == ElementExtendOrTrimElementOption.Back;
            var interest = BackIntervalMarkerDefinitionHolder.ObjectReference != null ?
                BackIntervalMarkerDefinitionHolder.ObjectReference as IntervalMarkerDefinitionRuleInterest : null;
            // An existing interest keeps its own tag. A new one takes the trimmed element's next
            // free tag, or 1 when there is no trimmed element or no interval definition.
            int intervalTag = 0;
            if (interest == null)
            {
                if (trimmedElement != null && trimmedElement.IntervalDefinition != null)
                {

                    intervalTag = trimmedElement.IntervalDefinition.NextAvailableTagId;
                }
                else
                {
                    intervalTag = 1;//initial first number;
                }
            }
            else
                intervalTag = interest.IntervalTag;
            // Only the Back option ties the definition to the trimmed and target elements and the
            // chosen end; Length, for example, gets an empty definition.
            IntervalMarkerDefinition intervalMarkerDefinition = truncateBack ?
                new IntervalMarkerDefinition(trimmedElement, tgtElement, startPoint, intervalTag) : new IntervalMarkerDefinition();
            // The extend type is copied onto the definition before it updates the interest.
            intervalMarkerDefinition.ExtensionType = m_backExtendType;
            interest = intervalMarkerDefinition.UpdateIntervalMarkerDefinitionRuleInterest(interest);
                // The result is stored back in the holder, so the getters and ReverseElement see
                // this interest afterwards.
                BackIntervalMarkerDefinitionHolder.ObjectReference = interest;
            return interest;
        }

        public void ReverseElement()
        {
            // When the holder is empty or references another type, the cast yields null and
            // nothing is reversed.
            IntervalMarkerDefinitionRuleInterest interest = BackIntervalMarkerDefinitionHolder.ObjectReference as IntervalMarkerDefinitionRuleInterest;

            if (interest != null)
            {
                interest.ReverseReferenceToElement();
            }
        }

        #region members

        private BackInstanceAccessor m_transitionInstanceAccessor;
        /// <summary>
        /// Kept on the helper rather than through the accessor, and read only when an interest is
        /// built or updated.
        /// </summary>
        private ExtendType m_backExtendType;
        #endregion
    }

    /// <summary>
    /// Subclasses decide where the truncate option and the interest holder are actually stored.
    /// </summary>
    abstract class BackInstanceAccessor
    {
        public abstract IObjectHolder BackExtenOrTrimfInfoHolder { get; set; }
        public abstract OptionEntry<ElementExtendOrTrimElementOption> TruncateOption { get; set; }
    }
}
