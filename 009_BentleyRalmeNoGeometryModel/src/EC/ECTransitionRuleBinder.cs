/*
 * Describes the abstract TransitionRule EC class, derived from the back-and-ahead-elements rule
 * class, with six option properties. Four of them hold a TransitionDefinitionMethod choice and two
 * hold a TransitionDefinitionType choice. One LightweightOptionType pair serves all six: the get
 * delegate hands out the handle inside the rule's OptionEntry, and the set delegate wraps an
 * incoming handle in a new typed OptionEntry. The PropertyIndex tag passed at registration selects
 * the case, and each case must use the generic type that matches its property. The class is built
 * once, on the first access to Class.
 */
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Schema;
using Bentley.ECObjects.Lightweight;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Model.EC;
using Bentley.GeometryNET;
using Bentley.Exceptions;

namespace Bentley.RalmeNo.GeometryModel.EC
{
    /// <summary>
    /// Internal cif schema element that stores information about TransitionRule.
    /// </summary>
    public class ECTransitionRuleBinder
    {
        private const string CLASS_TransitionRule = "TransitionRule";

        private const string PROP_TransitionRule_BackTransitionDefinitionMethod = "BackTransitionDefinitionMethod";
        private const string PROP_TransitionRule_AheadTransitionDefinitionMethod = "AheadTransitionDefinitionMethod";
        private const string PROP_TransitionRule_BackTransitionType = "BackTransitionType";
        private const string PROP_TransitionRule_AheadTransitionType = "AheadTransitionType";
        private const string PROP_TransitionRule_BackTransitionAheadSpiralDefinitionMethod = "BackTransitionAheadSpiralDefinitionMethod";
        private const string PROP_TransitionRule_AheadTransitionBackSpiralDefinitionMethod = "AheadTransitionBackSpiralDefinitionMethod";


        /// <summary>
        /// Cached description; null until the first read of Class.
        /// </summary>
        private static ModelLightweightClass m_class;
        /// <summary>
        /// Retrieves ECTransitionRuleBinder schema information.
        /// </summary>
        public static ModelLightweightClass Class
        {
            get
            {
                if (null == m_class)
                {
                    // Abstract, so no factory is given. Reading
                    // ECBackAndAheadElementsRuleBinder.Class builds the parent description first
                    // if needed.
                    m_class = ModelLightweightClass.CreateAbstract<TransitionRule>(CLASS_TransitionRule, ECBackAndAheadElementsRuleBinder.Class);

                    // One option type instance is shared by all six properties; only the tag
                    // passed with each property tells the delegates which field to use.
                    LightweightOptionType lightweightOptionType_OptionEntryHandle = new LightweightOptionType(GetOptionDelegate, SetOptionDelegate);
                    // The back and ahead definition methods are registered first, then the two
                    // spiral definition methods, then the two transition types. This order differs
                    // from the numeric order of the tags, which matters nothing to the switches
                    // because they match on tag value.
                    LightweightProperty lightweightOptionType_Mode = new LightweightProperty(PROP_TransitionRule_BackTransitionDefinitionMethod, lightweightOptionType_OptionEntryHandle, PropertyIndex.BackTransitionDefinitionMethod);
                    m_class.Add(lightweightOptionType_Mode);

                    lightweightOptionType_Mode = new LightweightProperty(PROP_TransitionRule_AheadTransitionDefinitionMethod, lightweightOptionType_OptionEntryHandle, PropertyIndex.AheadTransitionDefinitionMethod);
                    m_class.Add(lightweightOptionType_Mode);

                    // Spiral definition methods use the same TransitionDefinitionMethod option
                    // kind as the two properties above.
                    lightweightOptionType_Mode = new LightweightProperty(PROP_TransitionRule_BackTransitionAheadSpiralDefinitionMethod, lightweightOptionType_OptionEntryHandle, PropertyIndex.BackTransitionAheadSpiralDefinitionMethod);
                    m_class.Add(lightweightOptionType_Mode);

                    lightweightOptionType_Mode = new LightweightProperty(PROP_TransitionRule_AheadTransitionBackSpiralDefinitionMethod, lightweightOptionType_OptionEntryHandle, PropertyIndex.AheadTransitionBackSpiralDefinitionMethod);
                    m_class.Add(lightweightOptionType_Mode);

                    // The two type properties carry TransitionDefinitionType options rather than
                    // TransitionDefinitionMethod ones.
                    lightweightOptionType_Mode = new LightweightProperty(PROP_TransitionRule_BackTransitionType, lightweightOptionType_OptionEntryHandle, PropertyIndex.BackTransitionType);
                    m_class.Add(lightweightOptionType_Mode);

                    lightweightOptionType_Mode = new LightweightProperty(PROP_TransitionRule_AheadTransitionType, lightweightOptionType_OptionEntryHandle, PropertyIndex.AheadTransitionType);
                    m_class.Add(lightweightOptionType_Mode);
                }

                return m_class;
            }
        }

        /// <summary>
        /// Gets the option delegate.
        /// </summary>
        /// <param name="optionEntryHandle">Specifies the option entry handle.</param>
        /// <param name="instanceData">Specifies the instance data.</param>
        /// <param name="propertyData">Specifies the property data.</param>
        /// <param name="arrayIndex">Specifies the array index.</param>
        /// <param name="propValue">Specifies the property value.</param>
        public static void GetOptionDelegate(out OptionEntryHandle optionEntryHandle, object instanceData, object propertyData, int arrayIndex, IECPropertyValue propValue)
        {
            // Expects instanceData to be a TransitionRule; the tag chooses which of its
            // OptionEntry members supplies the handle.
            switch ((PropertyIndex)propertyData)
            {
                case PropertyIndex.BackTransitionDefinitionMethod:
                    {
                        OptionEntry<TransitionDefinitionMethod> optionEntry = (instanceData as TransitionRule).BackTransitionDefinitionMethod;
                        // The handle given out is the one held by the rule's entry; no new handle
                        // is created here.
                        optionEntryHandle = optionEntry.OptionEntryHandle;
                        break;
                    }
                case PropertyIndex.AheadTransitionDefinitionMethod:
                    {
                        OptionEntry<TransitionDefinitionMethod> optionEntry = (instanceData as TransitionRule).AheadTransitionDefinitionMethod;
                        optionEntryHandle = optionEntry.OptionEntryHandle;
                        break;
                    }
                // The spiral cases follow the same pattern, still typed with
                // TransitionDefinitionMethod.
                case PropertyIndex.BackTransitionAheadSpiralDefinitionMethod:
                    {
                        OptionEntry<TransitionDefinitionMethod> optionEntry = (instanceData as TransitionRule).BackTransitionAheadSpiralDefinitionMethod;
                        optionEntryHandle = optionEntry.OptionEntryHandle;
                        break;
                    }
                case PropertyIndex.AheadTransitionBackSpiralDefinitionMethod:
                    {
                        OptionEntry<TransitionDefinitionMethod> optionEntry = (instanceData as TransitionRule).AheadTransitionBackSpiralDefinitionMethod;
                        optionEntryHandle = optionEntry.OptionEntryHandle;
                        break;
                    }
                // From here the entries are OptionEntry<TransitionDefinitionType>, unlike the four
                // method entries above.
                case PropertyIndex.BackTransitionType:
                    {
                        OptionEntry<TransitionDefinitionType> optionEntry = (instanceData as TransitionRule).BackTransitionType;
                        optionEntryHandle = optionEntry.OptionEntryHandle;
                        break;
                    }
                case PropertyIndex.AheadTransitionType:
                    {
                        OptionEntry<TransitionDefinitionType> optionEntry = (instanceData as TransitionRule).AheadTransitionType;
                        optionEntryHandle = optionEntry.OptionEntryHandle;
                        break;
                    }
                default:
                    // An unknown tag yields a null handle.
                    optionEntryHandle = null;
                    break;
            }
        }

        /// <summary>
        /// Sets the option delegate.
        /// </summary>
        /// <param name="instanceData">Specifies the instance data.</param>
        /// <param name="propertyData">Specifies the property data.</param>
        /// <param name="arrayIndex">Specifies the array index.</param>
        /// <param name="propValue">Specifies the property value.</param>
        /// <param name="value">Specifies the value.</param>
        public static void SetOptionDelegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propValue, OptionEntryHandle value)
        {
            // Each case builds a fresh OptionEntry around the handle and assigns it, replacing the
            // rule's previous entry rather than changing it in place.
            switch ((PropertyIndex)propertyData)
            {
                case PropertyIndex.BackTransitionDefinitionMethod:
                    (instanceData as TransitionRule).BackTransitionDefinitionMethod = new OptionEntry<TransitionDefinitionMethod>(value);
                    break;
                case PropertyIndex.AheadTransitionDefinitionMethod:
                    (instanceData as TransitionRule).AheadTransitionDefinitionMethod = new OptionEntry<TransitionDefinitionMethod>(value);
                    break;
                // Spiral definition methods are rebuilt with the same TransitionDefinitionMethod
                // argument as the back and ahead methods.
                case PropertyIndex.BackTransitionAheadSpiralDefinitionMethod:
                    (instanceData as TransitionRule).BackTransitionAheadSpiralDefinitionMethod = new OptionEntry<TransitionDefinitionMethod>(value);
                    break;
                case PropertyIndex.AheadTransitionBackSpiralDefinitionMethod:
                    (instanceData as TransitionRule).AheadTransitionBackSpiralDefinitionMethod = new OptionEntry<TransitionDefinitionMethod>(value);
                    break;
                // The type properties are rebuilt as OptionEntry<TransitionDefinitionType>; the
                // generic argument in each case must match the property's declared type.
                case PropertyIndex.BackTransitionType:
                    (instanceData as TransitionRule).BackTransitionType = new OptionEntry<TransitionDefinitionType>(value);
                    break;
                case PropertyIndex.AheadTransitionType:
                    (instanceData as TransitionRule).AheadTransitionType = new OptionEntry<TransitionDefinitionType>(value);
                    // An unknown tag falls out of the switch with no change to the rule.
                    break;
            }
        }
        /// <summary>
        /// Tags stored with each property at registration and read back by both switches. Values 3
        /// to 5 do not appear in this enum.
        /// </summary>
        private enum PropertyIndex : int
        {
            BackTransitionDefinitionMethod = 1,
            AheadTransitionDefinitionMethod = 2,
            BackTransitionType = 6,
            AheadTransitionType = 7,
            BackTransitionAheadSpiralDefinitionMethod = 8,
            AheadTransitionBackSpiralDefinitionMethod = 9,
        }
    }
}
