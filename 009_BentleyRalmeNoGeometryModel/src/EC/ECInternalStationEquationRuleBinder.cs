/*
 * Builds the lightweight EC class for InternalStationEquationRule when it is first needed and
 * keeps it. The class is registered under the name below, derives from the enhanced-rule class and
 * is instantiated through InternalStationEquationRule.Create.
 */
using Bentley.RalmeNo.GeometryModel.Roadway;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Model.EC;

namespace Bentley.RalmeNo.GeometryModel.EC
    {
    internal class ECInternalStationEquationRuleBinder
        {
        private const string CLASS_InternalStationEquationRule = "InternalStationEquationRule";
        private static ModelLightweightClass m_class = null;
        public static ModelLightweightClass Class
            {
            get
                {
                // The class is created on the first read, and every later read returns the same
                // cached instance.
                if (null == m_class)
                    {
                    m_class = ModelLightweightClass.Create<InternalStationEquationRule>(CLASS_InternalStationEquationRule, ECClassBinder<ECEnhancedRuleBinder>.Class, InternalStationEquationRule.Create);
                    }

                return m_class;
                }
            }
        }
    }
