/*
 * Registers the BestFitProfileRule type with the lightweight EC layer and adds its one extra
 * property, BestFit, as an option value. The Class getter builds the class once on top of the
 * range-offset profile rule class. Reads and writes of BestFit then go through the two option
 * delegates below, which pick their case from the PropertyIndex stored with the property.
 */
using Bentley.RalmeNo.Objects;
using Bentley.ECObjects.Lightweight;
using Bentley.ECObjects.Schema;
using Bentley.ECObjects.Instance;

namespace Bentley.RalmeNo.GeometryModel.EC
{
    public class ECBestFitProfileRuleBinder
    {
        /// <summary>
        /// The value 7 is given as property data when BestFit is registered, and it comes back as
        /// propertyData in the delegates, which cast it to this enum to choose the case.
        /// </summary>
        private enum PropertyIndex
        {
            BestFit = 7,
        }

        //This must match the class name in the "rsc/schema/geometricRules.ecschema.xml" file
        private const string CLASS_BestFitProfileRule = "BestFitProfileRule";

        //This must match the property name in the "rsc/schema/geometricRules.ecschema.xml" file
        private const string Property_BestFit = "BestFit";

        private static ModelLightweightClass m_class = null;
        public static ModelLightweightClass Class
        {
            get
            {
                // The class is built on the first read and kept in the static field, so later
                // reads return the same instance and BestFit is added only once.
                if (null == m_class)
                {
                    m_class = ModelLightweightClass.Create<BestFitProfileRule>(CLASS_BestFitProfileRule,
                        ECBaseProfileByRangeOffsetRuleBinder.Class,
                        BestFitProfileRule.Create);

                    LightweightOptionType lightweightOptionType = new LightweightOptionType(GetOptionDelegate, SetOptionDelegate);
                    LightweightProperty prop = new LightweightProperty(Property_BestFit, lightweightOptionType, PropertyIndex.BestFit);
                    m_class.Add(prop);
                }
                return m_class;
            }
        }

        /// <summary>
        /// Hands out the handle of the rule's current BestFit option entry; any other index gives a
        /// null handle.
        /// </summary>
        private static void GetOptionDelegate(out OptionEntryHandle optionEntryHandle, object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal)
        {
            PropertyIndex propIndex = (PropertyIndex)propertyData;
            switch (propIndex)
            {
                case PropertyIndex.BestFit:
                    {
                        BestFitProfileRule rule = instanceData as BestFitProfileRule;
                        OptionEntry<BestFitProfileOption> option = rule.BestFit;
                        optionEntryHandle = option.OptionEntryHandle;
                        break;
                    }
                default:
                    {
                        optionEntryHandle = null;
                        break;
                    }
            }
        }

        private static void SetOptionDelegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal, OptionEntryHandle value)
        {
            PropertyIndex propIndex = (PropertyIndex)propertyData;
            switch (propIndex)
            {
                case PropertyIndex.BestFit:
                    {
                        BestFitProfileRule rule = instanceData as BestFitProfileRule;
                        // A new OptionEntry wrapping the incoming handle replaces the rule's
                        // BestFit entry instead of changing the existing one. Indices other than
                        // BestFit are ignored.
                        rule.BestFit = new OptionEntry<BestFitProfileOption>(value);
                        break;
                    }
            }
        }
    }
}
