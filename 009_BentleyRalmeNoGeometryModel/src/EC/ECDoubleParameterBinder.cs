/*
 * Describes two EC classes. The first is the concrete DoubleParameter, derived from the parameter
 * class, with one double property named Double. The second is the abstract DoubleParameterRule,
 * derived from the geometric-entity-referencing rule class, with no properties of its own. Both
 * descriptions are cached in static fields and built on the first access to Class.
 */
using System;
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
    /// Internal cif schema element that stores information about DoubleParameter.
    /// </summary>
    internal class ECDoubleParameterBinder
    {
        private const string CLASS_DoubleParameter = "DoubleParameter";

        private const string PROP_DoubleParameter_Double = "Double";

        /// <summary>
        /// Filled on the first read of Class and returned unchanged afterwards.
        /// </summary>
        private static ModelLightweightClass m_class;
        /// <summary>
        /// Retrieves ECDoubleParameterBinder schema information.
        /// </summary>
        public static ModelLightweightClass Class
        {
            get
            {
                if (null == m_class)
                {
                    // DoubleParameter.Create is the factory used to make new instances; reading
                    // ECParameterBinder.Class first ensures the parent description exists.
                    m_class = ModelLightweightClass.Create<DoubleParameter>(CLASS_DoubleParameter, ECParameterBinder.Class, DoubleParameter.Create);

                    // The get and set delegates below are wired only to the single Double
                    // property, which is tagged PropertyIndex.Double.
                    LightweightDoubleType doubleParm = new LightweightDoubleType(GetDoubleDelegate, SetDoubleDelegate);
                    LightweightProperty lightweightProp_DoubleParameter_Double = new LightweightProperty(PROP_DoubleParameter_Double, doubleParm, PropertyIndex.Double);
                    m_class.Add(lightweightProp_DoubleParameter_Double);
                }

                return m_class;
            }
        }

        private static double GetDoubleDelegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal)
        {
            // The tag received here is the PropertyIndex value passed at registration, and Double
            // is the only value this switch knows.
            switch ((PropertyIndex)propertyData)
            {
                case PropertyIndex.Double:
                    return (instanceData as DoubleParameter).Double;
                default:
                    // Any other tag reads as 0.
                    return 0;
            }
        }

        private static void SetDoubleDelegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal, double value)
        {
            // Unknown tags fall through and leave the parameter unchanged.
            switch ((PropertyIndex)propertyData)
            {
                case PropertyIndex.Double:
                    (instanceData as DoubleParameter).Double = value;
                    break;
            }
        }

        private enum PropertyIndex : int
        {
            Double = 0,
        }
    }

    /// <summary>
    /// Internal cif schema element that stores information about DoubleParameterRule.
    /// </summary>
    public class ECDoubleParameterRuleBinder
    {
        private const string CLASS_DoubleParameterRule = "DoubleParameterRule";

        // No properties

        private static ModelLightweightClass m_class;
        /// <summary>
        /// Retrieves ECDoubleParameterRuleBinder schema information.
        /// </summary>
        public static ModelLightweightClass Class
        {
            get
            {
                if (null == m_class)
                    m_class = ModelLightweightClass.CreateAbstract<DoubleParameterRule>(CLASS_DoubleParameterRule, ECGeometricEntityReferencingRuleBinder.Class);

                return m_class;
            }
        }
    }
}
