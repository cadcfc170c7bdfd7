/*
 * Registers RadiusParameter as an EC lightweight class derived directly from the distance
 * parameter binder's class, not the signed distance one, and adds no properties. The class is
 * built on the first read of Class and cached.
 */
using System;
using Bentley.RalmeNo.Objects;

namespace Bentley.RalmeNo.GeometryModel.EC
    {
    internal class ECRadiusParameterBinder
        {
        const String CLASS_DistanceParameter = "RadiusParameter";

        #region Class Dynamic Binding

        private static ModelLightweightClass m_class;

        public static ModelLightweightClass Class
            {
            get
                {
                // The lambda creates new RadiusParameter objects for the class.
                if (null == m_class)
                    {
                    // register class with defining schema
                    m_class = ModelLightweightClass.Create<RadiusParameter> (CLASS_DistanceParameter,
                        ECDistanceParameterBinder.Class, () =>  RadiusParameter.Create());
                    }
                return m_class;
                }
            }
        #endregion
        }
    }
