/*
 * Registers OffsetParameter, under the EC name "OffsetParameter", as a lightweight class derived
 * from the signed distance parameter binder's class with no added properties. The class is built
 * on the first read of Class and reused after that.
 */
using System;
using Bentley.RalmeNo.Objects;
using Bentley.ECObjects.Lightweight;

namespace Bentley.RalmeNo.GeometryModel.EC
    {
    internal class ECOffsetParameterBinder
        {
        const String CLASS_DistanceParameter = "OffsetParameter";

        #region Class Dynamic Binding

        private static ModelLightweightClass m_class;

        public static ModelLightweightClass Class
            {
            get
                {
                // The factory lambda lets the registered class create new OffsetParameter objects.
                if (null == m_class)
                    {
                    // register class with defining schema
                    m_class = ModelLightweightClass.Create<OffsetParameter> (CLASS_DistanceParameter,
                        ECSignedDistanceParameterBinder.Class, () =>  OffsetParameter.Create());
                    }
                return m_class;
                }
            }
        #endregion
        }
    }
