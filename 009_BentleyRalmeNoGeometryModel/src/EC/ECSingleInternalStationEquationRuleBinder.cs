/*
 * Builds the lightweight EC class for SingleInternalStationEquationRule when it is first needed
 * and keeps it. The class is registered under the name below, derives from the enhanced-rule class
 * and creates instances through SingleInternalStationEquationRule.Create.
 */
using Bentley.RalmeNo.GeometryModel.Roadway;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Model.EC;

namespace Bentley.RalmeNo.GeometryModel.EC
    {
    internal class ECSingleInternalStationEquationRuleBinder
        {
        private const string CLASS_SingleInternalStationEquationRule = "SingleInternalStationEquationRule";
        private static ModelLightweightClass m_class = null;
        public static ModelLightweightClass Class
            {
            get
                {
                // The class is created on the first read, and every later read returns that same
                // static instance.
                if (null == m_class)
                    {
                    m_class = ModelLightweightClass.Create<SingleInternalStationEquationRule>(CLASS_SingleInternalStationEquationRule, ECClassBinder<ECEnhancedRuleBinder>.Class, SingleInternalStationEquationRule.Create);
                    }

                return m_class;
                }
            }
        }
    }
