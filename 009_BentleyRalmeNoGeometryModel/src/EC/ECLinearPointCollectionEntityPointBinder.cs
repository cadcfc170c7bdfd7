/*
 * Registers the LinearPointCollectionEntityPoint schema class and exposes its X, Y and Z
 * coordinates as EC double properties. On the first read of Class, the class is created under the
 * base entity class. It then receives three properties that share one double type whose getter and
 * setter pick a coordinate by property name. Finally it receives a unit-conversion delegate that
 * scales all three coordinates together.
 */
using Bentley.RalmeNo.Model.EC;
using Bentley.RalmeNo.Objects;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Lightweight;
using Bentley.ECObjects.Metadata;
using Bentley.ECObjects.Schema;
using Bentley.RalmeNo.LinearGeometry.EC;

namespace Bentley.RalmeNo.GeometryModel.EC
    {
    internal class ECLinearPointCollectionEntityPointBinder
        {
        #region STATIC

        private const string CLASS_LinearPointCollectionEntityPoint = "LinearPointCollectionEntityPoint"; // EC Binding

        private const string PROP_LinearPointCollectionEntityPoint_X = "X"; // EC Binding

        private const string PROP_LinearPointCollectionEntityPoint_Y = "Y"; // EC Binding

        private const string PROP_LinearPointCollectionEntityPoint_Z = "Z"; // EC Binding


        private static ModelLightweightClass m_class;

        /// <summary>
        /// Represents the schema class.
        /// </summary>
        public static ModelLightweightClass Class
            {
            get
                {
                if (null == m_class)
                    {
                    // Unlike the other binders, this call passes an extra true argument between
                    // the parent class and the LinearPointCollectionEntityPoint.Create factory.
                    m_class = ModelLightweightClass.Create<LinearPointCollectionEntityPoint>(CLASS_LinearPointCollectionEntityPoint, ECClassBinder<ECEntityBinder>.Class, true, LinearPointCollectionEntityPoint.Create);

                    // One double type instance with shared get and set delegates serves all three
                    // coordinates. The delegates tell X, Y and Z apart by the property name at
                    // call time.
                    var xyzProp = new LightweightDoubleType(GetDoubleDelegate, SetDoubleDelegate);

                    // The names used here must match the switch cases in GetDoubleDelegate and
                    // SetDoubleDelegate; a property added under any other name would read as 0 and
                    // ignore writes.
                    m_class.Add(new LightweightProperty(PROP_LinearPointCollectionEntityPoint_X, xyzProp, 0));
                    m_class.Add(new LightweightProperty(PROP_LinearPointCollectionEntityPoint_Y, xyzProp, 0));
                    m_class.Add(new LightweightProperty(PROP_LinearPointCollectionEntityPoint_Z, xyzProp, 0));

                    // The unit conversion rescales stored coordinates when the EC layer converts
                    // units for this class.
                    m_class.SetConvertUnitsDelegate(ConvertUnits);
                    }
                return m_class;
                }
            }

        /// <summary>
        /// Multiplies each coordinate by the coordinate scale factor. For example, the point (2, 3,
        /// 4) with a factor of 1000 becomes (2000, 3000, 4000). It reports Changed every time, even
        /// when the factor is 1.
        /// </summary>
        private static ConversionResult ConvertUnits(object instanceData, ConvertUnitsInfo conversionInfo)
            {
            var i = (LinearPointCollectionEntityPoint) instanceData;
            i.X = i.X * conversionInfo.CoordinateScaleFactor;
            i.Y = i.Y * conversionInfo.CoordinateScaleFactor;
            i.Z = i.Z * conversionInfo.CoordinateScaleFactor;

            return ConversionResult.Changed;
            }

        /// <summary>
        /// Reads the coordinate that matches the requested property name; the propertyData and
        /// arrayIndex arguments are not used.
        /// </summary>
        private static double GetDoubleDelegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal)
            {
            var m = (LinearPointCollectionEntityPoint)instanceData;

            switch (propVal.Property.Name)
                {
                case PROP_LinearPointCollectionEntityPoint_X:
                    return m.X;
                case PROP_LinearPointCollectionEntityPoint_Y:
                    return m.Y;
                case PROP_LinearPointCollectionEntityPoint_Z:
                    return m.Z;
                }

            // Any name other than X, Y or Z reads as 0.
            return 0;
            }

        /// <summary>
        /// Writes the value into the matching coordinate; a write to any other property name is
        /// dropped without effect.
        /// </summary>
        private static void SetDoubleDelegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal, double value)
            {
            var m = (LinearPointCollectionEntityPoint)instanceData;

            switch (propVal.Property.Name)
                {
                case PROP_LinearPointCollectionEntityPoint_X:
                    m.X = value;
                    return;
                case PROP_LinearPointCollectionEntityPoint_Y:
                    m.Y = value;
                    return;
                case PROP_LinearPointCollectionEntityPoint_Z:
                    m.Z = value;
                    return;
                }
            }


        #endregion
        }
    }
