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
    /// Internal cif schema element that stores information about ArcToElementRule.
    /// </summary>
    public class ECArcToElementRuleBinder
    {
        private const string CLASS_ArcToElementRule = "ArcToElementRule";

        private const string PROP_ArcToElementRule_SolutionSelection = "SolutionSelection";

        private static ModelLightweightClass m_class;
        /// <summary>
        /// Retrieves ECArcToElementRuleBinder schema information.
        /// </summary>
        public static ModelLightweightClass Class
        {
            get
            {
                if (null == m_class)
                {
                    // The factory is a lambda calling the rule's own create method rather than a
                    // bare constructor.
                    m_class = ModelLightweightClass.Create(CLASS_ArcToElementRule, ECArcByElementRuleBinder.Class, () => ArcToElementRule.Create());

                    LightweightOptionType lightweightOptionType_OptionEntryHandle = new LightweightOptionType(GetOptionDelegate, SetOptionDelegate);
                    LightweightProperty lightweightOptionType_Mode = new LightweightProperty(PROP_ArcToElementRule_SolutionSelection, lightweightOptionType_OptionEntryHandle, PropertyIndex.SolutionSelection);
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
            switch ((PropertyIndex)propertyData)
            {
                case PropertyIndex.SolutionSelection:
                    {
                        OptionEntry<ReverseSolution> optionEntry = (instanceData as ArcToElementRule).SolutionSelection;
                        // The handle of the rule's current option entry is returned, not a copy of
                        // the selection.
                        optionEntryHandle = optionEntry.OptionEntryHandle;
                        break;
                    }
                default:
                    // Unknown indexes give a null handle, so callers must allow null.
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
            switch ((PropertyIndex)propertyData)
            {
                case PropertyIndex.SolutionSelection:
                    (instanceData as ArcToElementRule).SolutionSelection = new OptionEntry<ReverseSolution>(value);
                    break;
            }
        }
        private enum PropertyIndex : int
        {
            /// <summary>
            /// This number is the key passed back as property data; changing it without matching
            /// the switch cases breaks reads and writes.
            /// </summary>
            SolutionSelection = 4,
        }
    }
}
