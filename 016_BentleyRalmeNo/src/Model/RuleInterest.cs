/*
 * Links a rule to an entity it affects, recording a tag, whether that entity is the rule's target,
 * an instance ID and the referenced entity, which is held in an object holder. The rule itself is
 * found through three holders checked in a fixed order. Integrity checking reports a missing
 * reference or a missing rule. Every constructor chains to the parameterless one, so all four
 * holders exist before any other field is set.
 */
using System;
using System.ComponentModel;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Objects.RuleManagement;
using Bentley.RalmeNo.Utilities;

namespace Bentley.RalmeNo.Model
{
    /// <summary>
    /// A meta object used to manage the relationship between a Rule and the object being affected, 
    /// whether one such object is an input object or the target of the rule being applied.
    /// </summary>
    [Serializable]
    public abstract class RuleInterest : BaseRuleInterest, ICheckIntegrityReporter
    {
        /// <summary>
        /// Has no initializer, so ToString and InstanceId return null until SetInstanceId is
        /// called.
        /// </summary>
        [DoNotCopy]
        private string m_instanceId;

        private IObjectHolder m_ruleNotMandatoryReferenceForExternalHolder;
        private IObjectHolder m_ruleOrderedNotMandatoryReferenceForExternalHolder;
        private IObjectHolder m_entryHolder;
        private IObjectHolder m_referencedObjectHolder;

        private int m_tag;
        private bool m_isTarget = false;

        /// <summary>
        /// Because it is internal and abstract, it cannot be overridden from another assembly, so
        /// concrete subclasses can only be declared in this one.
        /// </summary>
        internal abstract void DoNotInheritFromRuleInterestInAnOutsideAssembly();

        protected internal RuleInterest()
        {
            m_ruleNotMandatoryReferenceForExternalHolder = new ObjectHolder();
            m_ruleOrderedNotMandatoryReferenceForExternalHolder = new ObjectHolder();
            m_referencedObjectHolder = new ObjectHolder();
            m_entryHolder = new ObjectHolder();
        }

        /// <summary>
        /// Rejects a null entity with ArgumentNullException before any field is stored.
        /// </summary>
        internal RuleInterest(int tag, Entity referencedObject, bool isTarget)
            : this()
        {
            if (null == referencedObject)
                throw new System.ArgumentNullException("referencedObject");

            m_tag = tag;
            m_referencedObjectHolder.ObjectReference = referencedObject;
            m_isTarget = isTarget;
        }

        /// <summary>
        /// Leaves the referenced holder empty; the entity is supplied later through
        /// SetReferencedObject.
        /// </summary>
        protected RuleInterest(int tag, bool isTarget)
            : this(isTarget)
        {
            m_tag = tag;
        }

        internal RuleInterest(bool isTarget)
            : this()
        {
            m_isTarget = isTarget;
        }

        protected override void _SetTag(int tag)
        {
            m_tag = tag;
        }

        public override string ToString()
        {
            return m_instanceId;
        }

        internal void SetInstanceId(string instanceId)
        {
            m_instanceId = instanceId;
        }
        
        internal void SetIsTarget(bool isTarget)
        {
            m_isTarget = isTarget;
        }

        public string InstanceId
        {
            get
            {
                return m_instanceId;
            }
        }
        protected override int _GetTag()
        {
            return m_tag;
        }

        public bool IsTarget
        {
            get
            {
                return m_isTarget;
            }
        }

        internal IObjectHolder RuleNotMandatoryReferenceForExternalHolder
        {
            get { return m_ruleNotMandatoryReferenceForExternalHolder; }
            set { m_ruleNotMandatoryReferenceForExternalHolder = value; }
        }

        internal IObjectHolder RuleOrderedNotMandatoryReferenceForExternalHolder
        {
            get { return m_ruleOrderedNotMandatoryReferenceForExternalHolder; }
            set { m_ruleOrderedNotMandatoryReferenceForExternalHolder = value; }
        }

        internal IObjectHolder EntryHolder
        {
            get { return m_entryHolder; }
            set { m_entryHolder = value; }
        }

        internal IObjectHolder ReferencedObjectHolder
        {
            get { return m_referencedObjectHolder; }
            set { m_referencedObjectHolder = value; }
        }

        /// <summary>
        /// Sealed, so every subclass reads the referenced entity from this same holder; a reference
        /// that is not an Entity reads as null.
        /// </summary>
        protected sealed override Entity GetReferencedObject()
        {
            return m_referencedObjectHolder.ObjectReference as Entity;
        }

        protected override void SetReferencedObject(Entity obj)
        {
            m_referencedObjectHolder.ObjectReference = obj;
        }

        [Description("The Rule that's affecting this interest."),
        Category("RalmeNo")]
        public EnhancedRule Rule
        {
            get
            {                
                // The entry holder is checked first, then
                // RuleNotMandatoryReferenceForExternalHolder, then
                // RuleOrderedNotMandatoryReferenceForExternalHolder. The first non-null reference
                // decides the result, so if the entry holder holds an object that is not an
                // EnhancedRule, the result is null even when a later holder has a rule.
                if (null != m_entryHolder.ObjectReference)
                    return m_entryHolder.ObjectReference as EnhancedRule;

                if (null != m_ruleNotMandatoryReferenceForExternalHolder.ObjectReference)
                    return m_ruleNotMandatoryReferenceForExternalHolder.ObjectReference as EnhancedRule;

                if (null != m_ruleOrderedNotMandatoryReferenceForExternalHolder.ObjectReference)
                    return m_ruleOrderedNotMandatoryReferenceForExternalHolder.ObjectReference as EnhancedRule;

                return null;
            }
        }

        [Browsable(false)]
        public sealed override bool IsReferenceUnresolved
        {
            // Delegates to the referenced-object holder only; the rule holders do not affect this
            // state.
            get { return this.ReferencedObjectHolder.IsReferenceUnresolved; }
        }

        [Browsable(false)]
        protected virtual void CheckIntegrity(ModelIntegrityReport report)
        {
            // The two checks run independently, so one report can receive two entries for the same
            // interest.
            if (null == ReferencedObject)
                report.AddLog(true, this, " : Missing Reference.");

            if (null == Rule)
                report.AddLog(true, this, " : Missing Rule.");
        }

        // explicit interface implementation, so that the protected virtual CheckIntegrity stays hidden from users
        void ICheckIntegrityReporter.CheckIntegrity(ModelIntegrityReport report)
        {
            this.CheckIntegrity(report);
        }

        bool ICheckIntegrityReporter.IsCertified
        {
            // Never certified, whichever subclass is involved.
            get { return false; }
        }

        protected virtual ReparationStatus Repair()
        {
            // Does no repair by default; subclasses override this to act.
            return ReparationStatus.None;
        }

        // explicit interface implementation, so that the protected virtual Repair stays hidden from users
        ReparationStatus ICheckIntegrityReporter.Repair()
        {
            return this.Repair();
        }
    }
}
