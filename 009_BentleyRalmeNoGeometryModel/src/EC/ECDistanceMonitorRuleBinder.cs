/*
 * Registers the concrete DistanceMonitorRule with the lightweight EC layer as a subclass of
 * MonitorRuleBase and adds no properties of its own. Its monitor state and message therefore come
 * through the base class binder. The class object is built once, on the first read of Class, and
 * cached.
 */
using Bentley.RalmeNo.Objects;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Lightweight;
using Bentley.ECObjects.Schema;
using Bentley.RalmeNo.GeometryModel.EC;


namespace Bentley.RalmeNo.GeometryModel.EC
{
    ///<summary>Class representing ECClass implementation of native <see cref="DistanceMonitorRule"/>.</summary>
    public sealed class ECDistanceMonitorRuleBinder
    {
        private const string CLASS_ECDistanceMonitorRule = "DistanceMonitorRule";

        internal const string PROP_DistanceMonitorRule_MonitorState = "DistanceMonitorRule_MonitorState";
        
        private static Bentley.RalmeNo.Objects.ModelLightweightClass m_class;

        private enum PropertyIndex
        {
            MonitorState = 1,            
        }

        ///<summary>Private constructor, cannot create this object.</summary>
        private ECDistanceMonitorRuleBinder()
        {}

        ///<summary>Returns the ECClass binder used to de/serialize this EC class.</summary>
        public static ModelLightweightClass Class
        {
            get
            {
                if (m_class == null)
                {
                    // Unlike the abstract base, this class is registered with
                    // DistanceMonitorRule.Create as its factory. The parent class is fetched
                    // first.
                    m_class = ModelLightweightClass.Create<DistanceMonitorRule>(CLASS_ECDistanceMonitorRule, ECMonitorRuleBaseBinder.Class, DistanceMonitorRule.Create);
                }
                return m_class;
            }
        }
    }
}
