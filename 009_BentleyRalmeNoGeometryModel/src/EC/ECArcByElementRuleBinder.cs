/*
 * Registers the abstract EC class ArcByElementRule as a lightweight class under the
 * BackElementRule class, and maps three of its EC properties onto members of the ArcByElementRule
 * object. The Class getter builds the class on first access and caches it. Two enumeration-backed
 * properties share one option type, and IsMajor uses a bool struct type; each type carries a get
 * and a set delegate. When a property is read or written, its delegate switches on the
 * PropertyIndex registered with that property to choose which member of the rule it touches.
 */
using Bentley.RalmeNo.Formatting;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.Objects;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Lightweight;

namespace Bentley.RalmeNo.GeometryModel.EC
    {
    /// <summary>
    ///
    /// EC Definition:
    ///
    ///         <![CDATA[
    ///             <Class typeName="ArcByElementRule" displayLabel="ArcByElementRule" isAbstract="true" description="Allows an arc to be defined by an element">
    ///                 <BaseClass>BackElementRule</BaseClass>
    ///                 <ECProperty propertyName="BackTransitionDefinitionMethod"   typeName="TransitionDefinitionMethodOptionType"   isReadOnly="false" priority="0" >
    ///                     <Description>How to define back transitions while the Transition alignment is active.</Description>
    ///                     <DisplayLabel>Back Transition Definition Method</DisplayLabel>
    ///                 </ECProperty>
    ///                 <ECProperty propertyName="Hand"                             typeName="HandOptionType"                       isReadOnly="false" priority="100" >
    ///                     <Description>Curve Direction for arc alignment in plan view.</Description>
    ///                     <DisplayLabel>Back Transition Hand</DisplayLabel>
    ///                 </ECProperty>
    ///                 <ECProperty propertyName="IsMajor"                          typeName="LWBoolEntry"                          isReadOnly="false" priority="500" >
    ///                     <Description>When true, a major arc is desired for alignments defined by two elements.  Element selection is implied by this setting!</Description>
    ///                     <DisplayLabel>Back Transition Is Major</DisplayLabel>
    ///                 </ECProperty>
    ///            </Class>
    ///         ]]>
    /// </summary>
    /// <see cref="ECClassBinder"/>
    public class ECArcByElementRuleBinder
        {
        #region Class Definition

        /// <summary>
        /// The EC class name; it must match the typeName in the schema definition above.
        /// </summary>
        private const string CLASS_ArcByElementRule = "ArcByElementRule";

        /// <summary>
        /// These integers are passed as property data when each property is registered, and the
        /// delegates cast propertyData back to this enum. A case label reaches its member only if
        /// its value equals the registered index. Class registers only
        /// BackTransitionDefinitionMethod, Hand and IsMajor.
        /// </summary>
        private enum PropertyIndex
        {
            BackTransitionDefinitionMethod = 1,
            Hand = 2,
            IsReversedArc = 4,
            IsMajor = 5,
            IsForward = 6,
            Mode = 7,
        }

        private const string PROP_ArcByElementRule_BackTransitionDefinitionMethod = "BackTransitionDefinitionMethod";
        private const string PROP_ArcByElementRule_Hand = "Hand";
        private const string PROP_ArcByElementRule_IsForward = "IsForward";
        private const string PROP_ArcByElementRule_IsMajor = "IsMajor";
        private const string PROP_ArcByElementRule_IsReversedArc = "IsReversedArc";
        private const string PROP_ArcByElementRule_Mode = "Mode";


        /// <summary>
        /// Null until the Class getter first runs; after that it holds the one shared class.
        /// </summary>
        private static ModelLightweightClass m_class;

        public static ModelLightweightClass Class
            {
            get
                {
                // The class is built only on first access, and later calls return the same
                // instance, so its properties are added once.
                if (m_class == null)
                    {                  
                    // Abstract, so no factory lambda is passed. ECBackElementRuleBinder.Class
                    // builds that base class first if it does not exist yet.
                    m_class = ModelLightweightClass.CreateAbstract<ArcByElementRule>(CLASS_ArcByElementRule, ECBackElementRuleBinder.Class);

                    // One option type serves both BackTransitionDefinitionMethod and Hand; the
                    // shared delegates tell them apart by property index.
                    var linEntOption    = new LightweightOptionType(GetOptionDelegate, SetOptionDelegate);
                    LightweightEntryStructType<BoolEntry> boolType = new LightweightEntryStructType<BoolEntry>(GetBoolDelegate, SetBoolDelegate);

                    LightweightProperty prop;

                    prop = new LightweightProperty(PROP_ArcByElementRule_BackTransitionDefinitionMethod, linEntOption, (int)PropertyIndex.BackTransitionDefinitionMethod);
                    m_class.Add(prop);                 
                    prop = new LightweightProperty(PROP_ArcByElementRule_Hand, linEntOption, (int)PropertyIndex.Hand);
                    m_class.Add(prop);               
                    // IsMajor goes through GetBoolDelegate and SetBoolDelegate rather than the
                    // option delegates.
                    prop = new LightweightProperty(PROP_ArcByElementRule_IsMajor, boolType, (int)PropertyIndex.IsMajor);
                    m_class.Add(prop);             
                    }

                return m_class;
                }
            }

        #endregion Class Definition

        #region Property GetSet Delegates

        /// <summary>
        /// Returns the handle of the rule's option entry for the requested index. Any other index,
        /// including IsMajor, gives a null handle. instanceData must be an ArcByElementRule;
        /// otherwise the as-cast yields null and reading the member throws NullReferenceException.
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
                case PropertyIndex.BackTransitionDefinitionMethod:
                    OptionEntry<TransitionDefinitionMethod> por = (instanceData as ArcByElementRule).BackTransitionDefinitionMethod;
                    optionEntryHandle = por.OptionEntryHandle;

                    break;

                case PropertyIndex.Hand:
                    OptionEntry<Hand> poje = (instanceData as ArcByElementRule).Hand;
                    optionEntryHandle = poje.OptionEntryHandle;

                    break;

                default:
                    optionEntryHandle = null;
                    break;
                }
            }

        /// <summary>
        /// Each case wraps the incoming handle in a new typed OptionEntry and assigns it to the
        /// rule, so the previous entry is replaced. An index with no case leaves the rule
        /// unchanged.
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
                case PropertyIndex.BackTransitionDefinitionMethod:
                    OptionEntry<TransitionDefinitionMethod> por = new OptionEntry<TransitionDefinitionMethod>(value);
                    (instanceData as ArcByElementRule).BackTransitionDefinitionMethod = por;

                    break;

                case PropertyIndex.Hand:
                    OptionEntry<Hand> poje = new OptionEntry<Hand>(value);
                    (instanceData as ArcByElementRule).Hand = poje;

                    break;
                }
            }

        /// <summary>
        /// Returns the rule's IsMajor entry for that index; any other index gets a new BoolEntry
        /// holding false.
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
            ArcByElementRule rule = instanceData as ArcByElementRule;

            switch ((PropertyIndex)propertyData)
                {
                case PropertyIndex.IsMajor:
                    entry = rule.IsMajor;
                    break;

                default:
                    entry = new BoolEntry(false);
                    break;
                }
            }

        /// <summary>
        /// Copies only value.Value into the rule's existing IsMajor entry instead of assigning a
        /// new BoolEntry. Other indices are ignored.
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
            ArcByElementRule rule = instanceData as ArcByElementRule;

            switch ((PropertyIndex)propertyData)
                {
                case PropertyIndex.IsMajor:
                    rule.IsMajor.Value = value.Value;
                    break;
                }
            }

        #endregion Property GetSet Delegates
        }
    }
