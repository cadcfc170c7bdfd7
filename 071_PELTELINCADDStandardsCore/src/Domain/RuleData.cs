/*
 * Holds a rule's name, description and inactive flag, without its files or levels.
 */
namespace PELTELIN.CADD.Standards.Core.Domain
{
    public class RuleData
    {
        public virtual string RuleName { get; set; }
        public virtual string Description { get; set; }
        public virtual bool Inactive { get; set; }
    }
}
