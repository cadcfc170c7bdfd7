/*
 * Describes the RatioParameter EC class, derived from the parameter class, with one Ratio-typed
 * property named Ratio. The getter and setter switch on the PropertyIndex tag stored with that
 * property. The description is built once, on the first access to Class.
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
    /// Internal cif schema element that stores information about RatioParameter
    /// </summary>
    public class ECRatioParameterBinder
    {
        private const string CLASS_RatioParameter = "RatioParameter";

        private const string PROP_RatioParameter_Ratio = "Ratio";

        private static ModelLightweightClass m_class;
        /// <summary>
        /// Retrieves ECRatioParameterBinder schema information.
        /// </summary>
        public static ModelLightweightClass Class
        {
            get
            {
                if (null == m_class)
                {
                    // RatioParameter.Create is the factory for new instances; the parent
                    // description is built first if needed.
                    m_class = ModelLightweightClass.Create<RatioParameter>(CLASS_RatioParameter, ECParameterBinder.Class, RatioParameter.Create);

                    // LightWeightRatioType hands Ratio values out through an out parameter on read
                    // and takes them in through a ref parameter on write.
                    LightWeightRatioType doubleParm = new LightWeightRatioType(GetRatioDelegate, SetRatioDelegate);
                    LightweightProperty lightweightProp_RatioParameter_Ratio = new LightweightProperty(PROP_RatioParameter_Ratio, doubleParm, PropertyIndex.Ratio);
                    m_class.Add(lightweightProp_RatioParameter_Ratio);
                }

                return m_class;
            }
        }

        private static void GetRatioDelegate(out Ratio ratio, object instanceData, object propertyData, int arrayIndex, IECPropertyValue propValue)
        {
            switch ((PropertyIndex)propertyData)
            {
                case PropertyIndex.Ratio:
                    // For the known tag, the rule's Ratio goes straight into the out parameter.
                    ratio = (instanceData as RatioParameter).Ratio;
                    return;
                default:
                    break;
            }

            // Unknown tags give Ratio.Empty instead of leaving the out value unassigned.
            ratio = Ratio.Empty;
        }

        /// <summary>
        /// The value arrives by ref but is only read and stored; an unknown tag leaves the
        /// parameter unchanged.
        /// </summary>
        private static void SetRatioDelegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propValue, ref Ratio value)
        {
            switch ((PropertyIndex)propertyData)
            {
                case PropertyIndex.Ratio:
                    (instanceData as RatioParameter).Ratio = value;
                    break;
            }
        }

        private enum PropertyIndex : int
        {
            Ratio = 0,
        }
    }
}
