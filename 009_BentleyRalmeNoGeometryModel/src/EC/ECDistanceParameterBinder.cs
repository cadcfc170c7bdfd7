/*
 * Describes the "DistanceParameter" EC class, with one double property "Distance", and routes that
 * property to DistanceParameter.Distance. The Class getter builds the class once, under the
 * parameter class from ECParameterBinder. It wires a double type whose get and set delegates
 * switch on a PropertyIndex value stored with the property. It also registers a unit-conversion
 * delegate that scales the distance.
 */
using Bentley.ECObjects.Instance;
using Bentley.RalmeNo.Model.EC;
using Bentley.RalmeNo.Objects;
using Bentley.ECObjects.Schema;
using Lightweight = Bentley.ECObjects.Lightweight;

namespace Bentley.RalmeNo.GeometryModel.EC
    {
    internal class ECDistanceParameterBinder
        {
        #region Class name: DistanceParameter
        private const string CLASS_DistanceParameter = "DistanceParameter";
        #endregion

        #region Property names: DistanceParameter

        private const string PROP_DistanceParameter_Distance = "Distance";

        #endregion

        #region Accessors: DistanceParameter

        /// <summary>
        /// The enum value is stored as each property's data and comes back as propertyData in the
        /// delegates, which is how they tell properties apart; Distance is 0.
        /// </summary>
        private enum PropertyIndex {Distance}

        private static ModelLightweightClass m_class;
        public static ModelLightweightClass Class
            {
            get
                {
                if (m_class == null)
                    {
                    m_class = ModelLightweightClass.Create<DistanceParameter> (CLASS_DistanceParameter,
                                                                ECParameterBinder.Class, ()=>DistanceParameter.Create());

                    // One getter and one setter back the double type, and each dispatches on the
                    // property index.
                    Lightweight.LightweightDoubleType.ValueDelegate get = new Lightweight.LightweightDoubleType.ValueDelegate (GetDoubleDelegate);
                    Lightweight.LightweightDoubleType.SetDelegate   set = new Lightweight.LightweightDoubleType.SetDelegate (SetDoubleDelegate);
                    Lightweight.LightweightDoubleType               dt  = new Lightweight.LightweightDoubleType (get, set);

                    // PropertyIndex.Distance passed here is the propertyData the delegates later
                    // cast back to PropertyIndex.
                    Lightweight.LightweightProperty lwProp = new Lightweight.LightweightProperty (PROP_DistanceParameter_Distance, dt, PropertyIndex.Distance);
                    m_class.Add (lwProp);

                    // Called during unit conversion, with ConvertUnits below scaling the stored
                    // distance.
                    m_class.SetConvertUnitsDelegate (ConvertUnits);
                    }
                return m_class;
                }
            }
        #endregion

        /// <summary>
        /// Multiplies Distance by the coordinate scale factor, so 10.0 with a factor of 0.5 becomes
        /// 5.0; it reports Changed for every call, including a factor of 1.
        /// </summary>
        private static ConversionResult ConvertUnits (object instanceData, ConvertUnitsInfo conversionInfo)
            {
            var distanceParameter = instanceData as DistanceParameter;

            distanceParameter.Distance *= conversionInfo.CoordinateScaleFactor;

            return ConversionResult.Changed;
            }

        /// <summary>
        /// Any index other than Distance yields 0.0.
        /// </summary>
        private static double GetDoubleDelegate (object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal)
            {
            switch ((PropertyIndex) propertyData)
                {
                case PropertyIndex.Distance:
                    return (instanceData as DistanceParameter).Distance;
                }
            return 0.0;
            }

        /// <summary>
        /// Any index other than Distance leaves the instance unchanged.
        /// </summary>
        private static void SetDoubleDelegate (object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal, double value)
            {
            switch ((PropertyIndex) propertyData)
                {
                case PropertyIndex.Distance:
                    (instanceData as DistanceParameter).Distance = value;
                    break;
                }
            }
        }
    }
