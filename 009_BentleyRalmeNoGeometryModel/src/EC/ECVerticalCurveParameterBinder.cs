/*
 * Registers VerticalCurveParameter as an EC lightweight class under the distance parameter
 * binder's class and adds one double property named Parameter. The object's Distance member backs
 * that property: its get and set delegates read and write Distance when the property data equals
 * PropertyIndex.Parameter. The class is built on the first read of Class and then reused.
 */
using System;
using Bentley.RalmeNo.Objects;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Lightweight;

namespace Bentley.RalmeNo.GeometryModel.EC
    {
    public class ECVerticalCurveParameterBinder
        {
        const String CLASS_VerticalCurveParameter = "VerticalCurveParameter";

        #region Class Dynamic Binding

        private static ModelLightweightClass m_class;

        public static ModelLightweightClass Class
            {
            get
                {
                if (null == m_class)
                    {
                    // register class with defining schema
                    m_class = ModelLightweightClass.Create<VerticalCurveParameter> (CLASS_VerticalCurveParameter,
                        ECDistanceParameterBinder.Class, () => VerticalCurveParameter.Create());

                    const string PROP_VerticalCurveParameter_Parameter = "Parameter";
                    // parameter (double) property
                    var f1 = new LightweightDoubleType (GetDoubleDelegate, SetDoubleDelegate);
                    // PropertyIndex.Parameter is stored as the property data and handed back to
                    // both delegates, which test it before touching Distance.
                    m_class.Add (new LightweightProperty (PROP_VerticalCurveParameter_Parameter, f1, PropertyIndex.Parameter));

                    }
                return m_class;
                }
            }
        #endregion

        private enum PropertyIndex
            {
            Parameter
            }

        private static double GetDoubleDelegate (object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal)
            {
            // Any other index reads as 0.
            return ((int)propertyData == (int)PropertyIndex.Parameter) 
                ? (instanceData as VerticalCurveParameter).Distance 
                : 0;
            }

        public static void SetDoubleDelegate (object instanceData, object propertyData, int arrayIndex,
            IECPropertyValue propVal, double value)
            {
            // Writes to any other index are ignored, and instanceData must be a
            // VerticalCurveParameter.
            if ((int)propertyData == (int)PropertyIndex.Parameter)
                {
                (instanceData as VerticalCurveParameter).Distance = value;
                }
            }
        }
    }
