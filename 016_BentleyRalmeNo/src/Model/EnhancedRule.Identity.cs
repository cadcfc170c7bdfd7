namespace Bentley.RalmeNo.Model
{
    /// <summary>
    /// The rule's identity and time stamp as the geometry model reads them: its instance id (given by the object space
    /// through the rule binder's instance-id delegates, as an entity's), the id shown in logs and checks, the time it was
    /// last modified; whether it reads a parameter through an entry that takes part in its evaluation; and a target it
    /// owns but can do without (a geometric status, kept under its negative error tag).
    /// </summary>
    public abstract partial class EnhancedRule
    {
        /// <summary>Not copied: a copy does not inherit the original's identity.</summary>
        [Bentley.RalmeNo.Objects.DoNotCopy]
        private string m_instanceId;

        [Bentley.RalmeNo.Objects.DoNotCopy]
        private double m_lastModified;

        /// <summary>The id the object space gave the rule (unique within it); null until the rule is tracked.</summary>
        public string InstanceId
        {
            get { return m_instanceId; }
        }

        internal void SetInstanceId(string instanceId)
        {
            m_instanceId = instanceId;
        }

        /// <summary>The instance id prefixed for logs and integrity messages.</summary>
        public string DebugID
        {
            get { return "RuleID::" + m_instanceId; }
        }

        /// <summary>The time stamp of the rule's last modification.</summary>
        public double LastModified
        {
            get { return m_lastModified; }
        }

        /// <summary>Whether one of the rule's entries references the parameter and takes part in the evaluation.</summary>
        public bool IsParameterActive(Parameter parameter)
        {
            foreach (Entry entry in Entries)
                if (entry != null && ReferenceEquals(entry.ReferencedObject, parameter) && IsEntryActive(entry))
                    return true;
            return false;
        }

        /// <summary>A target the rule owns (it goes with the rule) and can do without; several may share a tag.</summary>
        protected void AddNotMandatoryOwnedTargetEntity(int tag, Entity entity)
        {
            AddDrivenOwnedTargetEntity(unchecked((uint)tag), entity);
        }
    }
}
