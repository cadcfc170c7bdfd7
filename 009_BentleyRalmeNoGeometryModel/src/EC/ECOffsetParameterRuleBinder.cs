/*
 * Registers OffsetParameterRule as an abstract EC lightweight class under the distance parameter
 * rule binder's class, with no properties of its own. It is built on the first read of Class and
 * cached.
 */
using System;
using Bentley.RalmeNo.Objects;

namespace Bentley.RalmeNo.GeometryModel.EC
    {
    public class ECOffsetParameterRuleBinder
        {
        private const String CLASS_DistanceParameterRule = "OffsetParameterRule";

        #region Class Dynamic Binding

        private static ModelLightweightClass m_class;

        public static ModelLightweightClass Class
            {
            get
                {
                // As an abstract class it is given no factory delegate.
                if (null == m_class)
                    {
                    // register class with defining schema
                    m_class = ModelLightweightClass.CreateAbstract<OffsetParameterRule>(CLASS_DistanceParameterRule, ECDistanceParameterRuleBinder.Class);
                    }
                return m_class;
                }
            }
        #endregion
        }
    }
