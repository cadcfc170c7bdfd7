/*
 * Base for rules that check a value and report violations: target evaluation is forwarded to
 * EvaluateMonitor, each monitor carries a State option that starts Active and a Message, and no
 * geometric entity is targeted.
 */
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Objects.RuleManagement;
using Bentley.GeometryNET;

namespace Bentley.RalmeNo.GeometryModel
{
    public abstract class MonitorRuleBase : BaseGeometricRule
    {
        public enum MonitorState
        {
            Passive = 1,
            Active = 2,
            InActive = 3
        }

        OptionEntry<MonitorState> m_monitorState = new OptionEntry<MonitorState>(MonitorState.Active);

        public OptionEntry<MonitorState> State
        {
            get { return m_monitorState; }
        }

        private string m_message;
        /// <summary>
        /// Leaves m_message null, unlike the model constructor, which sets the default text.
        /// </summary>
        internal MonitorRuleBase()
        {
        }

        public MonitorRuleBase(CivilModel civilModel)
            : base(civilModel)
        {
            m_message = "Value out of specified range";
        }

        public virtual string Message
        {
            get
            {
                return m_message;
            }
            set { m_message = value; }
        }

        protected override void EvaluateTarget(IObjectTracker objectSpace)
        {
            EvaluateMonitor(objectSpace);
        }

        protected abstract void EvaluateMonitor(IObjectTracker objectSpace);

        public override GeometricEntity TargetGeometricEntity
        {
            get { return null; }
        }

    }
}
