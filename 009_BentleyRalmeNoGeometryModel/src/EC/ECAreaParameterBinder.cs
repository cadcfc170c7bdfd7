/*
 * Registers the AreaParameter type as an EC lightweight class whose parent is the parameter
 * binder's class, and gives it one double property, Area. The class is built on the first read of
 * Class and cached in m_class, so every later read returns the same object. The property carries
 * PropertyIndex.Area as its property data. The get and set delegates receive the instance together
 * with that data, and they touch the object's Area only when the data matches PropertyIndex.Area.
 */
using System;
using Bentley.RalmeNo.Objects;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Lightweight;
using Bentley.ECObjects.Schema;

namespace Bentley.RalmeNo.GeometryModel.EC
    {
    internal class ECAreaParameterBinder
        {
        const String CLASS_AreaParameter = "AreaParameter";

        #region Class Dynamic Binding

        private static ModelLightweightClass m_class;
      
        public static ModelLightweightClass Class
            {
            get
                {
                // m_class stays null until this first run, and the factory lambda lets the class
                // create new AreaParameter objects.
                if (null == m_class)
                    {
                    // register class with defining schema
                    m_class = ModelLightweightClass.Create<AreaParameter> (CLASS_AreaParameter,
                        Model.EC.ECParameterBinder.Class, () => AreaParameter.Create());

                    const string PROP_AreaParameter_Area = "Area";
                    // area (double) property
                    LightweightDoubleType f1 = new LightweightDoubleType (GetDoubleDelegate, SetDoubleDelegate);
                    m_class.Add (new LightweightProperty (PROP_AreaParameter_Area, f1, PropertyIndex.Area));

                    }
                return m_class;
                }
            }
        #endregion

        private enum PropertyIndex
            {
            Area
            }

        public static double GetDoubleDelegate (object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal)
            {
            // Any other property index reads as 0, and instanceData must be an AreaParameter.
            return (int) propertyData == (int) PropertyIndex.Area
                ? (instanceData as AreaParameter).Area 
                : 0;
            }

        public static void SetDoubleDelegate (object instanceData, object propertyData, int arrayIndex,
            IECPropertyValue propVal, double value)
            {
            if ((int) propertyData == (int) PropertyIndex.Area)
                (instanceData as AreaParameter).Area = value;
            }

        }
    }
