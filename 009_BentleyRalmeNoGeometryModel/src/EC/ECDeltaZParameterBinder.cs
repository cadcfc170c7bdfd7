/*
 * Registers DeltaZParameter as an EC lightweight class derived from the signed distance parameter
 * binder's class, and adds no properties. The class is built once, on the first read of Class, and
 * then reused.
 */
using System;
using Bentley.RalmeNo.Objects;
using Bentley.ECObjects.Lightweight;

namespace Bentley.RalmeNo.GeometryModel.EC
    {
    internal class ECDeltaZParameterBinder
        {
        const String CLASS_DeltaZParameter = "DeltaZParameter";

        #region Class Dynamic Binding

        private static ModelLightweightClass m_class;

        public static ModelLightweightClass Class
            {
            get
                {
                // The factory lambda is what the class calls to make new DeltaZParameter
                // instances.
                if (null == m_class)
                    {
                    // register class with defining schema
                    m_class = ModelLightweightClass.Create<DeltaZParameter> (CLASS_DeltaZParameter,
                        ECSignedDistanceParameterBinder.Class, () => DeltaZParameter.Create ());
                    }
                return m_class;
                }
            }
        #endregion
        }
    }
