/*
 * Registers the abstract EC class BackAndAheadElementsRule on the class from
 * ECBaseLinElemHorizontalRuleBinder. It binds two boolean trim flags and three option properties
 * to members of the BackAndAheadElementsRule object. The Class getter builds the class once, adds
 * the five properties, and then installs object holder delegates for the back and ahead interval
 * marker relationships. Property reads and writes reach the rule through delegates that switch on
 * the PropertyIndex registered with each property. The relationship delegates use the instance's
 * type and the relationship class name to choose which of the rule's two holders to return or
 * replace.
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
    ///             <Class typeName="BackAndAheadElementsRule" displayLabel="BackAndAheadElementsRule" isAbstract="true" description="Defines instructions for trimming the back and ahead elements.">
    ///                 <BaseClass>BaseLinElemHorizontalRuleBinder</BaseClass>
    ///                 <ECProperty propertyName="TrimBackElement" typeName="LWBoolEntry" isReadOnly="false" priority="0" description="Controls how the back element is modified" />
    ///                 <ECProperty propertyName="TrimAheadElement" typeName="LWBoolEntry" isReadOnly="false" priority="100" description="Controls how the ahead element is modified" />
    ///                 <ECProperty propertyName="TruncateOption" typeName="TransitionExtendOrTrimElementOptionType" isReadOnly="false" priority="200" description="How the back and ahead element should be extended or trimmed." />
    ///                 <ECProperty propertyName="BackTransitionSpiralType" typeName="SpiralTypeOptionType" isReadOnly="false" priority="300" description="Sets the spiral type for the backtransition used by this rule. " />
    ///                 <ECProperty propertyName="AheadTransitionSpiralType" typeName="SpiralTypeOptionType" isReadOnly="false" priority="400" description="Sets the spiral type for the aheadtransition used by this rule. " />
    ///             </Class>
    ///         ]]>
    /// </summary>
    /// <see cref="ECClassBinder"/>
    public class ECBackAndAheadElementsRuleBinder
        {
        #region Class Definition

        private const string CLASS_BackAndAheadElementsRule = "BackAndAheadElementsRule";

        /// <summary>
        /// Each value is the property data registered with a property, and the delegates cast
        /// propertyData back to this enum. The values are not consecutive, so a new property needs
        /// a value not already used here, and its delegate case must use the same member.
        /// </summary>
        private enum PropertyIndex
            {
            TrimBackElement = 3,
            TrimAheadElement = 4,
            TruncateOption = 5,
            BackTransitionSpiralType = 10,
            AheadTransitionSpiralType = 11
            }

        private const string PROP_BackAndAheadElementsRule_TrimBackElement = "TrimBackElement";
        private const string PROP_BackAndAheadElementsRule_TrimAheadElement = "TrimAheadElement";
        private const string PROP_BackAndAheadElementsRule_TruncateOption = "TruncateOption";
        private const string PROP_BackAndAheadElementsRule_BackTransitionSpiralType = "BackTransitionSpiralType";
        private const string PROP_BackAndAheadElementsRule_AheadTransitionSpiralType = "AheadTransitionSpiralType";

        /// <summary>
        /// Null until the first Class access; after that it holds the cached class.
        /// </summary>
        private static ModelLightweightClass m_class;

        public static ModelLightweightClass Class
            {
            get
                {
                // Everything inside, including the holder delegates, is set up once before the
                // class is first returned and is never repeated.
                if (m_class == null)
                    {
                    // Abstract, so no factory lambda is supplied.
                    m_class = ModelLightweightClass.CreateAbstract<BackAndAheadElementsRule>(CLASS_BackAndAheadElementsRule, ECBaseLinElemHorizontalRuleBinder.Class);

                    // Shared by TruncateOption and both spiral type properties; the option
                    // delegates pick the member by index.
                    var linEntOption = new LightweightOptionType(GetOptionDelegate, SetOptionDelegate);
                    // Shared by both trim flags; the bool delegates pick the back or ahead entry
                    // by index.
                    LightweightEntryStructType<BoolEntry> boolType = new LightweightEntryStructType<BoolEntry>(GetBoolDelegate, SetBoolDelegate);

                    LightweightProperty prop;

                    prop = new LightweightProperty(PROP_BackAndAheadElementsRule_TrimBackElement, boolType, (int)PropertyIndex.TrimBackElement);
                    m_class.Add(prop);

                    prop = new LightweightProperty(PROP_BackAndAheadElementsRule_TrimAheadElement, boolType, (int)PropertyIndex.TrimAheadElement);
                    m_class.Add(prop);

                    prop = new LightweightProperty(PROP_BackAndAheadElementsRule_TruncateOption, linEntOption, (int)PropertyIndex.TruncateOption);
                    m_class.Add(prop);

                    prop = new LightweightProperty(PROP_BackAndAheadElementsRule_BackTransitionSpiralType, linEntOption, (int)PropertyIndex.BackTransitionSpiralType);
                    m_class.Add(prop);

                    prop = new LightweightProperty(PROP_BackAndAheadElementsRule_AheadTransitionSpiralType, linEntOption, (int)PropertyIndex.AheadTransitionSpiralType);
                    m_class.Add(prop);

                    // Installed after all properties are added; the setter is passed first, then
                    // the getter.
                    m_class.SetObjectHolderDelegates(SetObjectHolder, GetObjectHolder);
                    }

                return m_class;
                }
            }

        #endregion Class Definition

        #region Property GetSet Delegates

        /// <summary>
        /// Returns the handle of the matching option entry. The trim indices, or any other value,
        /// give a null handle. instanceData must be a BackAndAheadElementsRule, because a failed
        /// as-cast yields null and the member read then throws.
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
                case PropertyIndex.TruncateOption:
                    OptionEntry<TransitionExtendOrTrimElementOption> por = (instanceData as BackAndAheadElementsRule).TruncateOption;
                    optionEntryHandle = por.OptionEntryHandle;

                    break;

                case PropertyIndex.BackTransitionSpiralType:
                    OptionEntry<SpiralType> poje = (instanceData as BackAndAheadElementsRule).BackTransitionSpiralType;
                    optionEntryHandle = poje.OptionEntryHandle;

                    break;

                case PropertyIndex.AheadTransitionSpiralType:
                    OptionEntry<SpiralType> pohand = (instanceData as BackAndAheadElementsRule).AheadTransitionSpiralType;
                    optionEntryHandle = pohand.OptionEntryHandle;

                    break;

                default:
                    optionEntryHandle = null;
                    break;
                }
            }

        /// <summary>
        /// Each case wraps the handle in a new OptionEntry and replaces the rule's entry. The
        /// generic argument must match the member: TransitionExtendOrTrimElementOption for
        /// truncation, and SpiralType for both spirals. Unmatched indices change nothing.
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
                case PropertyIndex.TruncateOption:
                    OptionEntry<TransitionExtendOrTrimElementOption> por = new OptionEntry<TransitionExtendOrTrimElementOption>(value);
                    (instanceData as BackAndAheadElementsRule).TruncateOption = por;

                    break;

                case PropertyIndex.BackTransitionSpiralType:
                    OptionEntry<SpiralType> poje = new OptionEntry<SpiralType>(value);
                    (instanceData as BackAndAheadElementsRule).BackTransitionSpiralType = poje;

                    break;

                case PropertyIndex.AheadTransitionSpiralType:
                    OptionEntry<SpiralType> pohand = new OptionEntry<SpiralType>(value);
                    (instanceData as BackAndAheadElementsRule).AheadTransitionSpiralType = pohand;

                    break;
                }
            }

        /// <summary>
        /// For TrimBackElement and TrimAheadElement, returns the rule's isExtendOrTrim entry; any
        /// other index gets a new BoolEntry holding false.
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
            BackAndAheadElementsRule rule = instanceData as BackAndAheadElementsRule;

            switch ((PropertyIndex)propertyData)
                {
                case PropertyIndex.TrimBackElement:
                    entry = rule.isExtendOrTrimBackElement;
                    break;

                case PropertyIndex.TrimAheadElement:
                    entry = rule.isExtendOrTrimAheadElement;
                    break;

                default:
                    entry = new BoolEntry(false);
                    break;
                }
            }

        /// <summary>
        /// Copies only the boolean into the existing trim entry instead of replacing the entry.
        /// Indices other than the two trim flags are ignored.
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
            BackAndAheadElementsRule rule = instanceData as BackAndAheadElementsRule;

            switch ((PropertyIndex)propertyData)
                {
                case PropertyIndex.TrimBackElement:
                    rule.isExtendOrTrimBackElement.Value = value.Value;
                    break;

                case PropertyIndex.TrimAheadElement:
                    rule.isExtendOrTrimAheadElement.Value = value.Value;
                    break;
                }
            }

        #endregion Property GetSet Delegates

        #region Relationship

        /// <summary>
        /// Maps a relationship to one of the rule's two interval marker holders. A
        /// ReverseTransitionRule answers only to the two ReverseTransitionRule__ names, and any
        /// other instance only to the two TransitionRule__ names. For example, a
        /// ReverseTransitionRule asked for
        /// TransitionRule__IntervalMarkerDefinitionRuleInterest_Back falls through both checks and
        /// gets null.
        /// </summary>
        private static IObjectHolder GetObjectHolder(object instance, DirectedRelationship relation)
            {
            IObjectHolder holder = null;
            // The type test picks which pair of relationship names applies before the name is
            // matched.
            if (instance is ReverseTransitionRule)
                {
                switch (relation.RelationshipClass.Name)
                    {
                    case "ReverseTransitionRule__IntervalMarkerDefinitionRuleInterest_Back":
                        return (instance as BackAndAheadElementsRule).BackIntervalMarkerDefinitionHolder;

                    case "ReverseTransitionRule__IntervalMarkerDefinitionRuleInterest_Ahead":
                        return (instance as BackAndAheadElementsRule).AheadIntervalMarkerDefinitionHolder;
                    }
                }
            else
                {
                switch (relation.RelationshipClass.Name)
                    {
                    case "TransitionRule__IntervalMarkerDefinitionRuleInterest_Back":
                        return (instance as BackAndAheadElementsRule).BackIntervalMarkerDefinitionHolder;

                    case "TransitionRule__IntervalMarkerDefinitionRuleInterest_Ahead":
                        return (instance as BackAndAheadElementsRule).AheadIntervalMarkerDefinitionHolder;
                    }
                }

            // Still null at this point, because this line is reached only when no case returned.
            return holder;
            }

        /// <summary>
        /// Mirrors GetObjectHolder: stores the holder in the back or ahead slot chosen by the same
        /// type test and relationship name. An unmatched name stores nothing.
        /// </summary>
        private static void SetObjectHolder(object instance, DirectedRelationship relation, IObjectHolder holder)
            {
            if (instance is ReverseTransitionRule)
                {
                switch (relation.RelationshipClass.Name)
                    {
                    case "ReverseTransitionRule__IntervalMarkerDefinitionRuleInterest_Back":
                        (instance as BackAndAheadElementsRule).BackIntervalMarkerDefinitionHolder = holder;
                        break;
                    case "ReverseTransitionRule__IntervalMarkerDefinitionRuleInterest_Ahead":
                        (instance as BackAndAheadElementsRule).AheadIntervalMarkerDefinitionHolder = holder;
                        break;
                    }
                }
            else
                {
                // This branch casts the instance to TransitionRule, so for these names the
                // instance must be a TransitionRule; otherwise the as-cast yields null and the
                // assignment throws.
                switch (relation.RelationshipClass.Name)
                    {
                    case "TransitionRule__IntervalMarkerDefinitionRuleInterest_Back":
                        (instance as TransitionRule).BackIntervalMarkerDefinitionHolder = holder;
                        break;

                    case "TransitionRule__IntervalMarkerDefinitionRuleInterest_Ahead":
                        (instance as TransitionRule).AheadIntervalMarkerDefinitionHolder = holder;
                        break;
                    }
                }
            }

        #endregion Relationship
        }
    }
