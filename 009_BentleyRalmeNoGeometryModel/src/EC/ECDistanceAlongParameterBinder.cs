/*
 * Registers DistanceAlongParameter under the EC name "DistanceAlongParameter", derived from the
 * signed distance parameter binder's class, with no extra properties. The class is created on the
 * first read of Class and cached.
 */
using System;
using Bentley.RalmeNo.Objects;

namespace Bentley.RalmeNo.GeometryModel.EC
    {
    public class ECDistanceAlongParameterBinder
        {
        private const String CLASS_DistanceParameter = "DistanceAlongParameter";

        #region Class Dynamic Binding

        private static ModelLightweightClass m_class;

        public static ModelLightweightClass Class
            {
            get
                {
                // Reading ECSignedDistanceParameterBinder.Class here is what gives the new class
                // its parent.
                if (null == m_class)
                    {
                    // register class with defining schema
                    m_class = ModelLightweightClass.Create<DistanceAlongParameter>(CLASS_DistanceParameter, ECSignedDistanceParameterBinder.Class, 
                                                        () => DistanceAlongParameter.Create());
                    }
                return m_class;
                }
            }
        #endregion
        }
    }
