/*
 * Builds and caches the lightweight EC class for DTMSlopeTraceRule, derived from the enhanced-rule
 * class and created through DTMSlopeTraceRule.Create. It has two option properties, Direction and
 * Method. A single option type's handlers convert between OptionEntryHandle values and the rule's
 * typed Direction and TraceMethod fields. Each handler picks the field from the PropertyIndex
 * stored with the property.
 */
using Bentley.ECObjects;
using Bentley.ECObjects.Schema;
using Bentley.ECObjects.Lightweight;
using Bentley.ECObjects.Instance;

using Bentley.RalmeNo.Model.EC;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Objects.Data.EC;


namespace Bentley.RalmeNo.GeometryModel.EC
{
    public class ECDTMSlopeTraceRuleBinder
    {
        #region Class Definition

        const string CLASS_DTMSlopeTraceRule = "DTMSlopeTraceRule";
        const string PROP_DTMSlopeTraceRule_Direction = "Direction";
        const string PROP_DTMSlopeTraceRule_Method = "Method";

        /// <summary>
        /// Direction is 1 and Method is 2. These keys are stored with the properties and passed
        /// back as property data to the handlers below.
        /// </summary>
        private enum PropertyIndex
        {
            Direction = 1,
            Method = 2,
            CalculatePonds = 3
        }

        static ModelLightweightClass m_class;
        public static ModelLightweightClass Class
        {
            get
            {
                if (m_class == null)
                {
                    // The base class comes from ECClassBinder<ECEnhancedRuleBinder>.Class, which
                    // is the same parent the DTM mesh template rule uses.
                    m_class = ModelLightweightClass.Create<DTMSlopeTraceRule>(CLASS_DTMSlopeTraceRule, ECClassBinder<ECEnhancedRuleBinder>.Class, DTMSlopeTraceRule.Create);

                    LightweightOptionType lwOption = new LightweightOptionType(new LightweightOptionType.ValueDelegate(GetOptionHandler), new LightweightOptionType.SetDelegate(SetOptionHandler));

                    IECProperty prop;

                    prop = new LightweightProperty(PROP_DTMSlopeTraceRule_Direction, lwOption, ECDTMSlopeTraceRuleBinder.PropertyIndex.Direction);
                    m_class.Add(prop);

                    // The EC property is named Method, but the rule member it reads and writes is
                    // TraceMethod.
                    prop = new LightweightProperty(PROP_DTMSlopeTraceRule_Method, lwOption, ECDTMSlopeTraceRuleBinder.PropertyIndex.Method);
                    m_class.Add(prop);
                }

                return m_class;
            }
        }

        #endregion

        #region Lightweight Delegates

        /// <summary>
        /// Casts instanceData to DTMSlopeTraceRule once. It then replaces Direction or TraceMethod
        /// with a new OptionEntry built from the handle. Any other index changes nothing.
        /// </summary>
        static private void SetOptionHandler(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propValue, OptionEntryHandle value)
        {
            DTMSlopeTraceRule instance = instanceData as DTMSlopeTraceRule;

            PropertyIndex properyType = (PropertyIndex)propertyData;

            switch (properyType)
            {
                case PropertyIndex.Direction:
                    instance.Direction = new OptionEntry<DTMSlopeTraceRule.SlopeDirection>(value);          
                    return;
                case PropertyIndex.Method:
                    instance.TraceMethod = new OptionEntry<DTMSlopeTraceRule.SlopeTraceMethod>(value);
                    return;
            }

            return;
        }

        /// <summary>
        /// Returns the handle held by Direction or by TraceMethod, depending on the index. Any
        /// other index yields a null handle, so the out parameter is set on every path.
        /// </summary>
        static private void GetOptionHandler(out OptionEntryHandle optionEntryHandle, object instanceData, object propertyData, int arrayIndex, IECPropertyValue propValue)
        {
            DTMSlopeTraceRule instance = instanceData as DTMSlopeTraceRule;

            PropertyIndex properyType = (PropertyIndex)propertyData;

            switch (properyType)
            {
                case PropertyIndex.Direction:
                    {
                        OptionEntry<DTMSlopeTraceRule.SlopeDirection> value = instance.Direction;
                        optionEntryHandle = value.OptionEntryHandle;
                        return;
                    }
                case PropertyIndex.Method:
                    {
                        OptionEntry<DTMSlopeTraceRule.SlopeTraceMethod> value = instance.TraceMethod;
                        optionEntryHandle = value.OptionEntryHandle;     
                        return;
                    }
            }

            optionEntryHandle = null;
            return;
        }

        #endregion
    }
}
