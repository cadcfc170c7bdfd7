/*
 * Registers OffsetParameterByPointElement2dAndLinearEntity2dRule as a concrete EC lightweight
 * class whose parent is the abstract offset parameter rule class from ECOffsetParameterRuleBinder.
 * It adds no properties, and the class is built on the first read of Class and cached in m_class.
 */
using System;
using Bentley.RalmeNo.Objects;

namespace Bentley.RalmeNo.GeometryModel.EC
    {
    public class ECOffsetParameterByPointElement2dAndLinearEntity2dRuleBinder
        {
        private const String CLASS_OffsetParameterToPointElement2dLinearEntity2dOffsetRule = "OffsetParameterByPointElement2dAndLinearEntity2dRule";

        #region Class Dynamic Binding

        private static ModelLightweightClass m_class;

        public static ModelLightweightClass Class
            {
            get
                {
                // Reading ECOffsetParameterRuleBinder.Class sets the parent, and the lambda
                // supplies new rule instances.
                if (null == m_class)
                    {
                    // register class with defining schema
                    m_class = ModelLightweightClass.Create<OffsetParameterByPointElement2dAndLinearEntity2dRule>(CLASS_OffsetParameterToPointElement2dLinearEntity2dOffsetRule,
                                                         ECOffsetParameterRuleBinder.Class,
                                                         ()=> OffsetParameterByPointElement2dAndLinearEntity2dRule.Create());
                    }
                return m_class;
                }
            }
        #endregion
        }
    }
