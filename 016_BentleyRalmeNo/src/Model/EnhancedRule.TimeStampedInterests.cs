using System.Collections.Generic;
using Bentley.RalmeNo.Objects.RuleManagement;

namespace Bentley.RalmeNo.Model
{
    /// <summary>
    /// The rule's synchronizable interest as time-stamped entities: a rule that keeps in step with another rule (the
    /// geometry model's corridor rule with its baseline rule) reads them.
    /// </summary>
    public abstract partial class EnhancedRule
    {
        /// <summary>The entities whose change makes the rule synchronize again (its SynchronizableInterest).</summary>
        public IEnumerable<ITimeStampedEntity> GetTimeStampedInterests()
        {
            foreach (Entity entity in SynchronizableInterest)
                yield return entity;
        }
    }
}
