/*
 * Describes the SignedDistanceParameter EC class, which has one double property named Distance. It
 * also registers a unit-conversion delegate that rescales that distance. Reads and writes go
 * through delegates that switch on the PropertyIndex tag, and the class description is cached
 * after its first build.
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
    /// Internal cif schema element that stores information about SignedDistanceParameter
    /// </summary>
    internal class ECSignedDistanceParameterBinder
    {
        private const string CLASS_DistanceParameter = "SignedDistanceParameter";

        private const string PROP_DistanceParameter_Distance = "Distance";

        private static ModelLightweightClass m_class;
        /// <summary>
        /// Retrieves ECSignedDistanceParameterBinder schema information.
        /// </summary>
        public static ModelLightweightClass Class
        {
            get
            {
                if (null == m_class)
                {
                    m_class = ModelLightweightClass.Create<SignedDistanceParameter>(CLASS_DistanceParameter, ECParameterBinder.Class, SignedDistanceParameter.Create);

                    LightweightDoubleType doubleParm = new LightweightDoubleType(GetDoubleDelegate, SetDoubleDelegate);
                    LightweightProperty lightweightProp_DistanceParameter_Ratio = new LightweightProperty(PROP_DistanceParameter_Distance, doubleParm, PropertyIndex.Distance);
                    m_class.Add(lightweightProp_DistanceParameter_Ratio);
                    // Attaches ConvertUnits to this class description, so unit conversion of a
                    // SignedDistanceParameter goes through the method below.
                    m_class.SetConvertUnitsDelegate(ConvertUnits);
                }

                return m_class;
            }
        }
        /// <summary>
        /// Multiplies Distance by the coordinate scale factor, which keeps its sign when the factor
        /// is positive; for example, -10 with a factor of 0.5 becomes -5. It always reports
        /// Changed, even when the factor is 1.
        /// </summary>
        private static ConversionResult ConvertUnits(object instanceData, ConvertUnitsInfo conversionInfo)
        {
            (instanceData as SignedDistanceParameter).Distance = (instanceData as SignedDistanceParameter).Distance * conversionInfo.CoordinateScaleFactor;
            return ConversionResult.Changed;
        }
        private static double GetDoubleDelegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal)
        {
            switch ((PropertyIndex)propertyData)
            {
                case PropertyIndex.Distance:
                    // Distance is returned as stored, sign included.
                    return (instanceData as SignedDistanceParameter).Distance;
                default:
                    // Unknown tags read as 0.
                    return 0;
            }
        }

        private static void SetDoubleDelegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal, double value)
        {
            switch ((PropertyIndex)propertyData)
            {
                // Stores the value as given; no unit scaling happens on set, only in ConvertUnits.
                case PropertyIndex.Distance:
                    (instanceData as SignedDistanceParameter).Distance = value;
                    break;
            }
        }

        private enum PropertyIndex : int
        {
            Distance = 0,
        }
    }
}
