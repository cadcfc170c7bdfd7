/*
 * Registers the abstract EC class BackElementRule on the class from
 * ECBaseLinElemHorizontalRuleBinder. It binds a trim flag, a truncate option and a back spiral
 * type to members of the BackElementRule object. The Class getter builds and caches the class on
 * first access, and ECArcByElementRuleBinder uses that cached class as the base for
 * ArcByElementRule. Property access goes through delegates that switch on the PropertyIndex
 * registered with each property. The object holder delegates resolve the single back interval
 * marker relationship.
 */
using Bentley.RalmeNo.Formatting;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.Objects;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Lightweight;
using Bentley.ECObjects.Schema;

namespace Bentley.RalmeNo.GeometryModel.EC
    {
    /// <summary>
    ///
    /// EC Definition:
    ///
    ///         <![CDATA[
    ///             <Class typeName="BackElementRule" displayLabel="BackElementRule" isAbstract="true" description="Defines instructions for trimming the back element.">
    ///                 <BaseClass>BaseLinElemHorizontalRuleBinder</BaseClass>
    ///                 <ECProperty propertyName="TrimBackElement" typeName="LWBoolEntry" isReadOnly="false" priority="0" description="Controls how the back element is modified" />
    ///                 <ECProperty propertyName="Truncate" typeName="ElementExtendOrTrimElementOptionType" isReadOnly="false" priority="100" description="Define options for back and ahead element trimming" />
    ///                 <ECProperty propertyName="BackTransitionSpiralType" typeName="SpiralTypeOptionType" isReadOnly="false" priority="200" description="Sets the spiral type for the backtransition used by this rule. " />
    ///             </Class>
    ///         ]]>
    /// </summary>
    /// <see cref="ECClassBinder"/>
    public class ECBackElementRuleBinder
        {
        #region Class Definition

        private const string CLASS_BackElementRule = "BackElementRule";

        /// <summary>
        /// Each value is the property data registered with a property and cast back from
        /// propertyData in the delegates. TrimBackElement (3) and BackTransitionSpiralType (10) use
        /// the same values as in BackAndAheadElementsRule, while Truncate is 8.
        /// </summary>
        private enum PropertyIndex
            {
            TrimBackElement = 3,
            Truncate = 8,
            BackTransitionSpiralType = 10
            }

        private const string PROP_BackElementRule_TrimBackElement = "TrimBackElement";
        /// <summary>
        /// The EC property is named Truncate, but the rule member it reaches is TruncateOption.
        /// </summary>
        private const string PROP_BackElementRule_Truncate = "Truncate";
        private const string PROP_BackElementRule_BackTransitionSpiralType = "BackTransitionSpiralType";
        private static ModelLightweightClass m_class;

        public static ModelLightweightClass Class
            {
            get
                {
                // Built once on first access; later calls return the cached class with its
                // properties and holder delegates already set.
                if (m_class == null)
                    {
                    // Abstract, so no factory lambda is given.
                    m_class = ModelLightweightClass.CreateAbstract<BackElementRule>(CLASS_BackElementRule, ECBaseLinElemHorizontalRuleBinder.Class);

                    // Shared by Truncate and BackTransitionSpiralType; the option delegates choose
                    // between them by index.
                    var linEntOption = new LightweightOptionType(GetOptionDelegate, SetOptionDelegate);
                    LightweightEntryStructType<BoolEntry> boolType = new LightweightEntryStructType<BoolEntry>(GetBoolDelegate, SetBoolDelegate);

                    LightweightProperty prop;

                    prop = new LightweightProperty(PROP_BackElementRule_TrimBackElement, boolType, (int)PropertyIndex.TrimBackElement);
                    m_class.Add(prop);

                    prop = new LightweightProperty(PROP_BackElementRule_Truncate, linEntOption, (int)PropertyIndex.Truncate);
                    m_class.Add(prop);

                    prop = new LightweightProperty(PROP_BackElementRule_BackTransitionSpiralType, linEntOption, (int)PropertyIndex.BackTransitionSpiralType);
                    m_class.Add(prop);

                    // Installed after the properties, with the setter passed before the getter.
                    m_class.SetObjectHolderDelegates(SetObjectHolder, GetObjectHolder);
                    }

                return m_class;
                }
            }

        #endregion Class Definition

        #region Property GetSet Delegates

        /// <summary>
        /// Returns the handle of the rule's truncate or back spiral entry. TrimBackElement or any
        /// other index gives a null handle. instanceData must be a BackElementRule, or the as-cast
        /// yields null and the member read throws.
        /// </summary>
        public static void GetOptionDelegate
        (
        out OptionEntryHandle optionEntryHandle,
        object          instanceData,
        object          propertyData,
        int             arrayIndex,
        IECPropertyValue propValue
        )
            {
            switch ((PropertyIndex)propertyData)
                {
                case PropertyIndex.Truncate:
                    OptionEntry<ElementExtendOrTrimElementOption> por = (instanceData as BackElementRule).TruncateOption;
                    optionEntryHandle = por.OptionEntryHandle;

                    break;

                case PropertyIndex.BackTransitionSpiralType:
                    OptionEntry<SpiralType> poje = (instanceData as BackElementRule).BackTransitionSpiralType;
                    optionEntryHandle = poje.OptionEntryHandle;

                    break;

                default:
                    optionEntryHandle = null;
                    break;
                }
            }

        /// <summary>
        /// Wraps the handle in a new OptionEntry and replaces the rule's entry. Truncate uses
        /// ElementExtendOrTrimElementOption, not the TransitionExtendOrTrimElementOption used by
        /// BackAndAheadElementsRule. Unmatched indices change nothing.
        /// </summary>
        public static void SetOptionDelegate
        (
        object          instanceData,
        object          propertyData,
        int             arrayIndex,
        IECPropertyValue propValue,
        OptionEntryHandle value
        )
            {
            switch ((PropertyIndex)propertyData)
                {
                case PropertyIndex.Truncate:
                    OptionEntry<ElementExtendOrTrimElementOption> por = new OptionEntry<ElementExtendOrTrimElementOption>(value);
                    (instanceData as BackElementRule).TruncateOption = por;

                    break;

                case PropertyIndex.BackTransitionSpiralType:
                    OptionEntry<SpiralType> poje = new OptionEntry<SpiralType>(value);
                    (instanceData as BackElementRule).BackTransitionSpiralType = poje;

                    break;
                }
            }

        /// <summary>
        /// Returns the rule's isExtendOrTrimBackElement entry for TrimBackElement; any other index
        /// gets a new BoolEntry holding false.
        /// </summary>
        private static void GetBoolDelegate
        (
        out BoolEntry entry,
        object instanceData,
        object propertyData,
        int arrayIndex,
        IECPropertyValue propValue
        )
            {
            BackElementRule rule = instanceData as BackElementRule;

            switch ((PropertyIndex)propertyData)
                {
                case PropertyIndex.TrimBackElement:
                    entry = rule.isExtendOrTrimBackElement;
                    break;

                default:
                    entry = new BoolEntry(false);
                    break;
                }
            }

        /// <summary>
        /// Copies only the boolean into the rule's existing trim entry rather than assigning a new
        /// BoolEntry; other indices are ignored.
        /// </summary>
        private static void SetBoolDelegate
        (
        object instanceData,
        object propertyData,
        int arrayIndex,
        IECPropertyValue propValue,
        BoolEntry value
        )
            {
            BackElementRule rule = instanceData as BackElementRule;

            switch ((PropertyIndex)propertyData)
                {
                case PropertyIndex.TrimBackElement:
                    rule.isExtendOrTrimBackElement.Value = value.Value;
                    break;
                }
            }

        #endregion Property GetSet Delegates

        #region Relationship

        /// <summary>
        /// Only TransitionRule__IntervalMarkerDefinitionRuleInterest_Back resolves, to
        /// BackIntervalMarkerDefinitionHolder; any other name returns null. There is no instance
        /// type test and no ReverseTransitionRule__ name here, unlike in BackAndAheadElementsRule.
        /// </summary>
        private static IObjectHolder GetObjectHolder(object instance, DirectedRelationship relation)
            {
            IObjectHolder holder = null;

            switch (relation.RelationshipClass.Name)
                {
                case "TransitionRule__IntervalMarkerDefinitionRuleInterest_Back":
                    return (instance as BackElementRule).BackIntervalMarkerDefinitionHolder;
                }

            return holder;
            }

        /// <summary>
        /// Stores the holder only for the back interval marker relationship; other names leave the
        /// rule unchanged.
        /// </summary>
        private static void SetObjectHolder(object instance, DirectedRelationship relation, IObjectHolder holder)
            {
            switch (relation.RelationshipClass.Name)
                {
                case "TransitionRule__IntervalMarkerDefinitionRuleInterest_Back":
                    (instance as BackElementRule).BackIntervalMarkerDefinitionHolder = holder;
                    break;
                }
            }

        #endregion Relationship
        }
    }
