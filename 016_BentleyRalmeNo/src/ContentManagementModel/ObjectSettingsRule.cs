/*
 * Defines the rule entity that ties a featurized entity to its object settings. It uses two
 * replaceable holders, one per end, plus an internal rule state. Only the settings end has a
 * public setter.
 */
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Objects.RuleManagement;

namespace Bentley.RalmeNo.ContentManagementModel
{
    /// <summary>Links a featurized entity to its object settings (FeaturizedEntity__ObjectSettingsRule, ObjectSettingsRule__ObjectSettings).</summary>
    public class ObjectSettingsRule : Entity
    {
        private IObjectHolder m_objectSettingsHolder = new ObjectHolder();
        private IObjectHolder m_featurizedEntityHolder = new ObjectHolder();
        private RuleState m_ruleState;

        protected ObjectSettingsRule()
        {
        }

        /// <summary>
        /// Creates a rule whose two holders are both empty.
        /// </summary>
        internal static ObjectSettingsRule Create()
        {
            return new ObjectSettingsRule();
        }

        /// <summary>
        /// Sets the settings end only. The featurized entity end is filled through
        /// FeaturizedEntityHolder.
        /// </summary>
        internal ObjectSettingsRule(ObjectSettings objectSettings)
        {
            m_objectSettingsHolder.ObjectReference = objectSettings;
        }

        internal IObjectHolder ObjectSettingsHolder { get { return m_objectSettingsHolder; } set { m_objectSettingsHolder = value; } }

        internal IObjectHolder FeaturizedEntityHolder { get { return m_featurizedEntityHolder; } set { m_featurizedEntityHolder = value; } }

        internal RuleState RuleState { get { return m_ruleState; } set { m_ruleState = value; } }

        public ObjectSettings ObjectSettings
        {
            // Null when the holder is empty or holds something other than ObjectSettings.
            get { return m_objectSettingsHolder.ObjectReference as ObjectSettings; }
            set { m_objectSettingsHolder.ObjectReference = value; }
        }

        /// <summary>
        /// Read-only from outside: the entity is set only through the internal
        /// FeaturizedEntityHolder.
        /// </summary>
        public FeaturizedEntity FeaturizedEntity { get { return m_featurizedEntityHolder.ObjectReference as FeaturizedEntity; } }
    }
}
