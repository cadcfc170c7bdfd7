/*
 * Registers VelocityParameter as an EC lightweight class under the parameter binder's class, with
 * one double property, Velocity. The class is built on the first read of Class and cached. The
 * property carries PropertyIndex.Velocity as its data, and the get and set delegates read or write
 * the object's Velocity only when the data passed back matches that index.
 */
using System;
using Bentley.RalmeNo.Objects;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Lightweight;

namespace Bentley.RalmeNo.GeometryModel.EC
    {
    internal class ECVelocityParameterBinder
        {
        const String CLASS_VelocityParameter = "VelocityParameter";

        #region Class Dynamic Binding

        private static ModelLightweightClass m_class;

        public static ModelLightweightClass Class
            {
            get
                {
                // m_class is null until this first run, and the lambda gives the class a way to
                // create VelocityParameter objects.
                if (null == m_class)
                    {
                    // register class with defining schema
                    m_class = ModelLightweightClass.Create<VelocityParameter> (CLASS_VelocityParameter,
                        Model.EC.ECParameterBinder.Class, () => VelocityParameter.Create());

                    const string PROP_VelocityParameter_Velocity = "Velocity";
                    // velocity (double) property
                    LightweightDoubleType f1 = new LightweightDoubleType (GetDoubleDelegate, SetDoubleDelegate);
                    m_class.Add (new LightweightProperty (PROP_VelocityParameter_Velocity, f1, PropertyIndex.Velocity));

                    }
                return m_class;
                }
            }
        #endregion

        private enum PropertyIndex
            {
            Velocity
            }

        private static double GetDoubleDelegate (object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal)
            {
            // Any other index reads as 0, and instanceData must be a VelocityParameter.
            return (int) propertyData == (int) PropertyIndex.Velocity
                ? (instanceData as VelocityParameter).Velocity
                : 0;
            }

        private static void SetDoubleDelegate (object instanceData, object propertyData, int arrayIndex,
            IECPropertyValue propVal, double value)
            {
            if ((int) propertyData == (int) PropertyIndex.Velocity)
                (instanceData as VelocityParameter).Velocity = value;
            }

        }
    }
