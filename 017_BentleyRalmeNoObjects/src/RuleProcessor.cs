using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;
using System.Linq;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Objects.Engine;
using Bentley.Diagnostics;
using Bentley.RalmeNo.Objects.Data;

namespace Bentley.RalmeNo.Objects
{
    /// <summary>
    /// Interface to an abstract RuleProcessor. The object processor allows hooking and controlling the rule evaluation
    /// by supplying a rule engine with dependency cycle information, schema rule information and so forth.
    /// A RuleProcessor obtains a RuleEvaluator by calling RuleEvaluatorFactory.CreateRuleEvaluator from where rules
    /// can be evaluated and rule related requests can be made.
    /// </summary>
    public abstract class RuleProcessor
    {
        /// <summary>
        /// Set through SetDependentDelegate by internal code; null until then, so a subclass
        /// reading GetDependentDelegate before that wiring gets null.
        /// </summary>
        private GetDependentDelegate m_dependentDelegate;
        /// <summary>
        /// Set through SetRootChangesDelegate; stays null until wired, and GetRootChangesDelegate
        /// returns it as is.
        /// </summary>
        private RootChangesDelegate m_rootChangesDelegate;

        /// <summary>
        /// Replaces any earlier delegate; passing null clears it.
        /// </summary>
        internal void SetDependentDelegate(GetDependentDelegate dependentDelegate)
        {
            m_dependentDelegate = dependentDelegate;
        }

        /// <summary>
        /// Replaces any earlier delegate; passing null clears it.
        /// </summary>
        internal void SetRootChangesDelegate(RootChangesDelegate rootChangesDelegate)
        {
            m_rootChangesDelegate = rootChangesDelegate;
        }

        /// <summary>
        /// Returns the root change objects causing the change of an object. If the given objects are not part 
        /// of the currently processed change list no root change objects will be returned.
        /// </summary>
        protected RootChangesDelegate GetRootChangesDelegate
        {
            // May be null when SetRootChangesDelegate has not been called; callers in subclasses
            // should check before invoking.
            get
            {
                return m_rootChangesDelegate;
            }
        }

        /// <summary>
        /// Returns the dependency delegate.
        /// </summary>
        protected GetDependentDelegate GetDependentDelegate
        {
            // May be null when SetDependentDelegate has not been called; callers in subclasses
            // should check before invoking.
            get
            {
                return m_dependentDelegate;
            }
        }

        /// <summary>
        /// Called from rule evaluator engine once for each dependency cycle to allow this class to willfully suppress the execution of certain rules.
        /// </summary>
        /// <param name="info">Dependency cycle information.</param>
        /// <param name="ruleFilter">Rule evaluator filter.</param>
        [SuppressMessage("Microsoft.Naming", "CA1716:IdentifiersShouldNotMatchKeywords", MessageId = "static")]
        public abstract void PreProcessDependencyCycle (DependencyCycleInfo info, RuleEvaluatorFilter ruleFilter);

        /// <summary>
        /// Processes the given change wave. The implementor of this method has access to the ObjectChangeInfos
        /// that are enumerated (figuratively speaking) when calling this method and to ALL objects currently loaded into
        /// the ObjectSpace (by calling objectSpace.GetObjectSetFromMemory ()).
        /// </summary>
        /// <param name="objectSpace">ObjectSpace of assemblies.</param>
        /// <param name="changes">Change wave.</param>
        /// <param name="checkStop">Callback function for checking to stop processing waves.</param>
        /// <param name="evaluateModelRules">True if model rules should be evaluated.</param>
        /// <returns>Status of wave processing.</returns>
        public abstract WaveProcessingStatus ProcessWave(IObjectTracker objectSpace, IEnumerable<ObjectChangeInfo> changes, CheckStopProcessingRule checkStop, bool evaluateModelRules);

        /// <summary>
        /// Called once when the RuleEvaluator has processed a full dependency cycle (sequence of ChangeWaves in this cycle).
        /// </summary>
        public abstract void PostProcessDependencyCycle();

        /// <summary>
        /// Called by ObjectSpace when disposed. Allows implementor of RuleProcessor to do a final cleanup.
        /// </summary>
        /// <param name="objectSpace">An ObjectSpace.</param>
        public abstract void OnObjectSpaceDisposed(IObjectSpace objectSpace);

        /// <summary>
        /// Called after the change commit has been completed.
        /// </summary>
        /// <param name="commitedChanges">List of ObjectChangeInfos.</param>
        public abstract void PostProcessCommit(IEnumerable<ObjectChangeInfo> commitedChanges);

        /// <summary>
        /// Releases all deferred rules.
        /// </summary>
        public abstract void ReleaseDeferredRules ();

        /// <summary>
        /// Releases the deferred rule for a particular ObjectKey.
        /// </summary>
        /// <param name="key">An ObjectKey.</param>
        public abstract void ReleaseDeferredRulesForKey(ObjectKey key);

        /// <summary>
        /// Releases all dynamic changes.
        /// </summary>
        public abstract void ReleaseDynamicChanges();
    }
}
