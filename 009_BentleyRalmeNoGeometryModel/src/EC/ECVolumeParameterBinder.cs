/*
 * Registers the VolumeParameter type as an EC lightweight class under the parameter binder's
 * class, with one double property, Volume. The class is built on the first read of Class and
 * cached in m_class, so later reads get the same object. The property carries PropertyIndex.Volume
 * as its property data. The get and set delegates receive the instance with that data, and they
 * read or write the object's Volume only when the data matches.
 */
using System;
using Bentley.RalmeNo.Objects;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Lightweight;

namespace Bentley.RalmeNo.GeometryModel.EC
    {
    internal class ECVolumeParameterBinder
        {
        const String CLASS_VolumeParameter = "VolumeParameter";

        #region Class Dynamic Binding

        private static ModelLightweightClass m_class;
      
        public static ModelLightweightClass Class
            {
            get
                {
                // m_class is null until this first run, and the factory lambda lets the class
                // create new VolumeParameter objects.
                if (null == m_class)
                    {
                    // register class with defining schema
                    m_class = ModelLightweightClass.Create<VolumeParameter> (CLASS_VolumeParameter,
                        Model.EC.ECParameterBinder.Class, () => VolumeParameter.Create());

                    const string PROP_VolumeParameter_Volume = "Volume";
                    // volume (double) property
                    LightweightDoubleType f1 = new LightweightDoubleType (GetDoubleDelegate, SetDoubleDelegate);
                    m_class.Add (new LightweightProperty (PROP_VolumeParameter_Volume, f1, PropertyIndex.Volume));

                    }
                return m_class;
                }
            }
        #endregion

        private enum PropertyIndex
            {
            Volume
            }

        private static double GetDoubleDelegate (object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal)
            {
            // Any other property index reads as 0, and instanceData must be a VolumeParameter.
            return (int) propertyData == (int) PropertyIndex.Volume
                ? (instanceData as VolumeParameter).Volume
                : 0;
            }

        private static void SetDoubleDelegate (object instanceData, object propertyData, int arrayIndex,
            IECPropertyValue propVal, double value)
            {
            if ((int) propertyData == (int) PropertyIndex.Volume)
                (instanceData as VolumeParameter).Volume = value;
            }

        }
    }
