/*
 * Registers DistanceAlongParameterByPointElement2dAndLinearEntity2dRule as a concrete EC
 * lightweight class whose parent is the abstract distance-along parameter rule class. The EC class
 * name used is the constant DistanceAlongParameterToPointElement2dLinearEntity2dOffsetRule, not
 * the C# type name, so anything that looks this class up by name must use that string.
 */
using System;
using Bentley.RalmeNo.Objects;
using Bentley.ECObjects.Schema;
using Bentley.ECObjects.Lightweight;
using Bentley.ECObjects.Instance;

namespace Bentley.RalmeNo.GeometryModel.EC
    {
    public class ECDistanceAlongParameterByPointElement2dAndLinearEntity2dRuleBinder
        {
        private const String CLASS_DistanceAlongParameterToPointElement2dLinearEntity2dOffsetRule = "DistanceAlongParameterToPointElement2dLinearEntity2dOffsetRule";

        #region Class Dynamic Binding

        private static ModelLightweightClass m_class;

        public static ModelLightweightClass Class
            {
            get
                {
                // The class is built once, on the first read, with a factory lambda so it can
                // create instances; later reads return the cached object.
                if (null == m_class)
                    {
                    // register class with defining schema
                    m_class = ModelLightweightClass.Create<DistanceAlongParameterByPointElement2dAndLinearEntity2dRule>(CLASS_DistanceAlongParameterToPointElement2dLinearEntity2dOffsetRule,
                                                         ECDistanceAlongParameterRuleBinder.Class,
                                                         () => DistanceAlongParameterByPointElement2dAndLinearEntity2dRule.Create());
                    }
                return m_class;
                }
            }
        #endregion
        }
    }
