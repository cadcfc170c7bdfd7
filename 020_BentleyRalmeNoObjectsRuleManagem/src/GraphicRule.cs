/*
 * Abstract base that implements IRule explicitly. Subclasses supply only the interests and the
 * impact test; every other IRule answer is fixed. The rule reports no impact on targets and has a
 * single interest. It uses NoTransients evaluation and is not evaluated on new objects, for
 * presentation changes or when read-only. The rule state is kept in a plain field, and
 * AsSynchronizable is null unless a subclass overrides it.
 */
using System.Collections.Generic;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Schema;
using Bentley.Logging;


namespace Bentley.RalmeNo.Objects.RuleManagement
{
    /// <summary>
    /// This class add a dynamic graphic interest to an existing rule. 
    /// </summary>
    public abstract class GraphicRule : IRule
    {
        /// <summary>
        /// Holds whatever state the rule manager assigns through IRule.RuleState; this class does
        /// not change it.
        /// </summary>
        private RuleState m_rulestate;

        protected abstract IEnumerable<RuleInterestReference> GetInterests ();
        protected abstract bool HasImpact (ObjectChangeInfo changeEvents);

        #region IRule Members

        IEnumerable<RuleInterestReference> IRule.GetInterests ()
        {
            return GetInterests ();
        }

        bool IRule.HasImpact (ObjectChangeInfo changeEvents)
        {
            return HasImpact (changeEvents);
        }

        RuleState IRule.RuleState
        {
            get { return m_rulestate; }
            set { m_rulestate = value; }
        }

        /// <summary>
        /// Yields an empty sequence, so nothing is produced from this rule's own targets.
        /// </summary>
        IEnumerable<RuleImpactOnTarget> IRule.GetImpactOnTargets ()
        {
            yield break;
        }

        bool IRule.CanHaveManyInterests
        {
            get { return false; }
        }

        /// <summary>
        /// Fixed to NoTransients, so ActionNode.SetDeferredSatus defers these rules in Mode1 unless
        /// a filter already deferred them.
        /// </summary>
        EvaluationMode IRule.EvaluationMode
        {
            get { return EvaluationMode.NoTransients; }
        }
        bool IRule.EvaluateOnNew
        {
            get { return false; }
        }

        bool IRule.IsInterestedByPresentationChanges
        {
            get { return false; }
        }

        bool IRule.IsInterestedByChangeForPresentation
        {
            get { return false; }
        }

        bool IRule.EvaluateWhenReadOnly
        {
            get { return false; }
        }


        /// <summary>
        /// Override if this rules implements ISynchronizableRule.
        /// </summary>
        protected virtual ISynchronizableRule AsSynchronizable
        {
            get { return null; }
        }

        /// <summary>
        /// Gets information about whether or not the IRule implements the IInterestableWithSynchronization interface.
        /// </summary>
        ISynchronizableRule IRule.AsSynchronizable
        {
            get { return AsSynchronizable; }
        }
        #endregion

    }
}
