/*
 * Registers the concrete SlopeMonitorRule with the lightweight EC layer under the name
 * SlopeMonitorRule, deriving from MonitorRuleBase and adding no properties. Its monitor state and
 * message therefore come through the delegates of ECMonitorRuleBaseBinder.
 */
using Bentley.RalmeNo.Objects;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Lightweight;
using Bentley.ECObjects.Schema;
using Bentley.RalmeNo.GeometryModel.EC;


namespace Bentley.RalmeNo.GeometryModel.EC
{
    ///<summary>Class representing ECClass implementation of native <see cref="SlopeMonitorRule"/>.</summary>
    public sealed class ECSlopeMonitorRuleBinder
    {
        private const string CLASS_ECSlopeMonitorRule = "SlopeMonitorRule";

        internal const string PROP_SlopeMonitorRule_MonitorState = "SlopeMonitorRule_MonitorState";
        
        private static Bentley.RalmeNo.Objects.ModelLightweightClass m_class;

        private enum PropertyIndex
        {
            MonitorState = 1,            
        }

        ///<summary>Private constructor, cannot create this object.</summary>
        private ECSlopeMonitorRuleBinder()
        {}

        ///<summary>Returns the ECClass binder used to de/serialize this EC class.</summary>
        public static ModelLightweightClass Class
        {
            get
            {
                if (m_class == null)
                {
                    // Created once and cached in m_class. The parent class is fetched first, and
                    // SlopeMonitorRule.Create is passed as the factory.
                    m_class = ModelLightweightClass.Create<SlopeMonitorRule>(CLASS_ECSlopeMonitorRule, ECMonitorRuleBaseBinder.Class, SlopeMonitorRule.Create);
                }
                return m_class;
            }
        }
    }
}
