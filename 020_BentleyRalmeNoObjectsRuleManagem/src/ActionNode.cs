/*
 * Builds and maintains a tree of rules to evaluate, where each node wraps one rule and its
 * children are the rules that its output changes reach. GenerateChildren asks the manager for the
 * changes the rule makes on its targets, adds the parent change infos, and groups those changes by
 * the key of each rule they concern. For each group it gets or creates a node through the
 * ActionList, sets its deferred status, and checks whether it can be evaluated. It rejects the
 * node itself and its ancestors, then recurses depth-first. A node can have several parents; its
 * level is one more than its lowest parent's, and roots are level 1.
 */
using System;
using System.Linq;
using System.Collections.Generic;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Schema;
using Bentley.Logging;

namespace Bentley.RalmeNo.Objects.RuleManagement
{
internal class ActionNode
{
    /// <summary>
    /// Set when the node is added with a null parent; this counts as a reference even when the node
    /// has no parent nodes.
    /// </summary>
    private bool                     m_isRoot            = false;
    private IRule                    m_rule;
    private List<ActionNode>         m_children          = new List<ActionNode> ();
    /// <summary>
    /// Parents are not deduplicated, so adding the same parent twice stores it twice and one
    /// RemoveParent drops only one copy.
    /// </summary>
    private List<ActionNode>         m_parentList        = new List<ActionNode> ();
    /// <summary>
    /// Stays at int.MaxValue until a parent is set, so that the first Math.Min in AddParent always
    /// takes the parent's level plus one.
    /// </summary>
    private int                      m_level             = int.MaxValue; // Root rules are level 1.
    private ActionList               m_actionList;
    private bool                     m_isDeferred        = false;
    private DeferredReason           m_deferredReason;


    private IObjectTracker ObjectSpace => m_actionList.Manager.ObjectSpace;

    /// <summary>
    /// Used as a depth limit in IsCandidateForEvaluation, where nodes with a level above this value
    /// are not candidates: a level-4 node is rejected in Mode1 (limit 3) and accepted in other
    /// modes (limit 5).
    /// </summary>
    private int GetMaxLevel (DependencyCycleInfo.ProcessingMode mode)
        {
        if (mode == DependencyCycleInfo.ProcessingMode.Mode1)
            return 3;
        return 5;
        }

    public ActionNode (ActionNode parent, IRule rule, ActionList manager)
        {
        m_actionList = manager;
        m_rule       = rule;
        AddParent (parent);

        }

    /// <summary>
    /// A null parent marks the node as a root and forces level 1, even if it was deeper. A real
    /// parent can only lower the level: a node at level 3 given a level-1 parent becomes level 2.
    /// </summary>
    public void AddParent (ActionNode parent)
        {
        if (parent == null)
            m_isRoot = true;
        else
            m_parentList.Add (parent);
        if (parent != null)
            m_level = Math.Min (parent.m_level + 1, m_level);
        else
            m_level = 1;
        }

    /// <summary>
    /// RemoveParent uses this to decide whether to dispose the whole subtree.
    /// </summary>
    public bool IsReferenced
        {
        get { return m_parentList.Count > 0 || m_isRoot; }
        }

    public DeferredReason DeferredReason
        {
        get { return m_deferredReason; }
        }

    public bool IsDeferred
        {
        get
            {
            return m_isDeferred;
            }
        }

    /// <summary>
    /// Recomputes the level as the lowest parent level plus one, or 1 when no parents are left, and
    /// then repeats this for every descendant. The recursion depends on children never including an
    /// ancestor, which GenerateChildren checks before it adds a child.
    /// </summary>
    private void PropagateLevelChange()
        {
        if (m_parentList.Count == 0)
            {
            m_level = 1;
            }
        else
            {
            m_level = int.MaxValue;
            foreach (ActionNode parent in m_parentList)
                {
                m_level = Math.Min (parent.m_level + 1, m_level);
                }
            }
        foreach (ActionNode child in m_children)
            {
            child.PropagateLevelChange ();
            }

        }

    /// <summary>
    /// Clearing the root flag does not recompute levels; removing a real parent does. When the node
    /// ends up neither root nor parented, its children are disposed through ClearChildren.
    /// </summary>
    public void RemoveParent  (ActionNode parent)
        {
        if (parent == null)
            m_isRoot = false;
        else
            {
            m_parentList.Remove (parent);
            PropagateLevelChange ();
            }
        if (!IsReferenced)
            ClearChildren ();
        }

    /// <summary>
    /// Unlike IsReferenced, the root flag is ignored here, so only real parent nodes count.
    /// </summary>
    public bool IsReferencedInOtherGraph
        {
        get { return m_parentList.Count > 0; }
        }

    /// <summary>
    /// Returns true when the node is a direct parent or any ancestor further up. Direct parents are
    /// checked before the recursion climbs further.
    /// </summary>
    private bool IsParent (ActionNode node)
        {
        foreach (ActionNode directParent in m_parentList)
            {
            if (directParent == node)
                return true;
            }
        foreach (ActionNode directParent in m_parentList)
            {
            if (directParent.IsParent (node))
                return true;
            }
        return false;
        }

    private void AddChild (ActionNode child, IEnumerable<ObjectChangeInfo> changes, DependencyCycleInfo info)
        {
        }

    public void Log ()
        {
        Log (string.Empty);
        }

    /// <summary>
    /// Only the instance lookup and the log call sit inside the try block; the EC class lookup
    /// before it is outside, so its failure is not caught here.
    /// </summary>
    public void Log (string startMessage)
        {
        IECClass ec = ObjectSpace.GetECClass (Rule.GetType ());
        try
            {
            string message = startMessage + "NODE [{0}/{1}/lv={2}]";
            string instanceId = ObjectSpace.GetHWInstance (ObjectSpace.GetObjectKey (Rule)).InstanceId;
            RuleManager.Logger.Log (message, ec.Name, instanceId, m_level);
            }
        catch
            {
            string message = "[" + ec.Name + "] The rule is not in the ObjectSpace. It was possibly deleted since the last wave.";
            RuleManager.Logger.Log (message);
            }
        }

    /// <summary>
    /// Lazily yields each change, followed directly by the change infos of its parents. Nothing is
    /// deduplicated, so a parent shared by two changes is yielded twice. Each enumeration calls
    /// GetParentsChangeInfos again.
    /// </summary>
    private IEnumerable<ObjectChangeInfo> GetChangesWithParents (IEnumerable<ObjectChangeInfo> inputList)
        {
        foreach (ObjectChangeInfo chg in inputList)
            {
            yield return chg;
            foreach (ObjectChangeInfo parentChg in ObjectSpace.GetParentsChangeInfos (chg))
                {
                yield return parentChg;
                }
            }
        }

    private void AddNode (IRule impactedRule, IEnumerable<ObjectChangeInfo> changes, DependencyCycleInfo transactionInfo)
        {
        }

    /// <summary>
    /// Only this node is changed; children keep their old levels until PropagateLevelChange runs.
    /// </summary>
    public void ResetLevel ()
        {
        m_level = 1;
        }
    // Clear all the children of this node.
    public void ClearChildren ()
        {
        // Each child is handed back to the action list with this node as the parent that releases
        // it, before the list is emptied.
        foreach (ActionNode child in m_children)
            {
            m_actionList.DisposeActionNode (child, this);
            }
        m_children.Clear ();
        }

    /// <summary>
    /// The default value has all flags false, so HasImpact is false and IsCandidate is false.
    /// </summary>
    public struct CandidateStatus
        {
        public bool IsDeffered;
        public bool MaxLevel;
        public bool IsUnresolved;
        public bool HasImpact;

        public bool IsCandidate
            {
            get
                {
                return (!IsDeffered && !MaxLevel && !IsUnresolved && HasImpact);
                }
            }
        }

    /// <summary>
    /// The impact scan is skipped for unresolved rules and stops at the first change the rule
    /// reports impact for; an empty change list leaves HasImpact false.
    /// </summary>
    public CandidateStatus IsCandidateForEvaluation (IEnumerable<ObjectChangeInfo> changes, DependencyCycleInfo.ProcessingMode mode)
        {
        CandidateStatus cs = new CandidateStatus ();
        cs.IsDeffered = IsDeferred;
        cs.MaxLevel = (m_level > GetMaxLevel (mode));
        cs.HasImpact = false;
        cs.IsUnresolved = false;

        cs.IsUnresolved = ObjectSpace.IsObjectUnresolved (this.Rule);

        if (!cs.IsUnresolved)
            {
            foreach (ObjectChangeInfo change in changes)
                {
                if (Rule.HasImpact (change))
                    {
                    cs.HasImpact = true;
                    break;
                    }
                }
            }

        return cs;
        }

    /// <summary>
    /// The reason starts as Node and stays Node when the result is false. A filter returning true
    /// gives Filtered. Otherwise a NoTransients rule in Mode1 gives EvaluationMode, which is why
    /// every GraphicRule is deferred in Mode1.
    /// </summary>
    public bool SetDeferredSatus (DependencyCycleInfo.ProcessingMode mode, RuleEvaluatorFilter ruleFilter)
        {
        m_deferredReason = DeferredReason.Node;
        m_isDeferred = ruleFilter != null ? ruleFilter.Invoke (this.Rule) : false;
        if (m_isDeferred)
            {
            m_deferredReason = DeferredReason.Filtered;
            }

        if (!m_isDeferred)
            {
            m_isDeferred = ((Rule.EvaluationMode == EvaluationMode.NoTransients) && (mode == DependencyCycleInfo.ProcessingMode.Mode1));
            if (m_isDeferred)
                {
                m_deferredReason = DeferredReason.EvaluationMode;
                }
            }
        return m_isDeferred;
        }

    // Children are the rules to evaluate after the current one.
    public void GenerateChildren (DependencyCycleInfo transactionInfo, IEnumerable<ObjectChangeInfo> changes, RuleEvaluatorFilter ruleFilter)
        {
        // A node reached from a second parent keeps the subtree built from the first call's
        // changes. A node whose first call produced no children is processed again.
        if (m_children.Count > 0)
            return; // this sub graph was already processed!
        IEnumerable <ObjectChangeInfo> outputChanges = m_actionList.Manager.GetImpactOnTargets (Rule, changes);
        if (outputChanges == null)
            return;

        // The finally block undoes the Indent taken in debug mode, even if building the subtree
        // throws.
        try
            {
            if (RuleManager.Logger.IsDebugEnabled)
                {
                RuleManager.Logger.Indent ();
                RuleManager.Logger.Log ("GENERATE CHILDREN FOR:");
                Log ();
                foreach (ObjectChangeInfo chg in changes)
                    {
                    RuleManager.Logger.Log ("  IN:" + chg.ToString ());
                    }
                foreach (ObjectChangeInfo chg in this.GetChangesWithParents (outputChanges))
                    {
                    RuleManager.Logger.Log ("  OUT:" + chg.ToString ());
                    }
                }
            // Maps a rule key to every change that reaches that rule. For example, a change to
            // rule R itself and a change R is linked to both end up in R's list.
            Dictionary<ObjectKey, List<ObjectChangeInfo>> candidates = new Dictionary<ObjectKey, List<ObjectChangeInfo>> ();

            foreach (ObjectChangeInfo outputChange in this.GetChangesWithParents (outputChanges))
                {
                // An output change on an object that is itself a rule makes that rule a candidate,
                // with the change as its input.
                if (outputChange.CLRObject is IRule)
                    {
                    List<ObjectChangeInfo> chgList;
                    if (!candidates.TryGetValue (outputChange.ObjectKey, out chgList))
                        {
                        chgList = new List<ObjectChangeInfo> ();
                        candidates.Add (outputChange.ObjectKey, chgList);
                        }
                    chgList.Add (outputChange);
                    }
                // Rules linked as interested in the change also become candidates; references with
                // no rule are skipped.
                foreach (RuleReference reference in m_actionList.Manager.GetInterstedLinksNoSubstitute (outputChange))
                    {
                    IRule childRule = reference.Rule;
                    if (childRule != null)
                        {
                        ObjectKey childRuleKey = ObjectSpace.GetObjectKey (childRule);
                        List<ObjectChangeInfo> chgList;

                        if (!candidates.TryGetValue (childRuleKey, out chgList))
                            {
                            chgList = new List<ObjectChangeInfo> ();
                            candidates.Add (childRuleKey, chgList);
                            }
                        chgList.Add (outputChange);
                        }
                    }
                }

            foreach (KeyValuePair<ObjectKey, List<ObjectChangeInfo>> kvp in candidates)
                {
                IRule childRule = ObjectSpace.GetObject (kvp.Key) as IRule;
                ActionNode child = m_actionList.GetOrCreateActionNode (this, ObjectSpace, childRule, transactionInfo);

                // This must run before the candidacy check, because IsCandidate reads the deferred
                // flag it sets.
                child.SetDeferredSatus (transactionInfo.Mode, ruleFilter);

                bool createBranch = true;

                if (!child.IsCandidateForEvaluation (kvp.Value, transactionInfo.Mode).IsCandidate)
                    {
                    createBranch = false;
                    if (RuleManager.Logger.IsTraceEnabled)
                        RuleManager.Logger.Log ("  => NO IMPACT OR NOT EVALUABLE");
                    }
                if (createBranch && child == this)
                    {
                    createBranch = false;
                    if (RuleManager.Logger.IsTraceEnabled)
                        RuleManager.Logger.Log ("  => SAME NODE THAN CURRENT");
                    }
                // Refusing ancestors keeps the tree acyclic, which PropagateLevelChange and
                // IsParent depend on.
                if (createBranch && IsParent (child))
                    {
                    createBranch = false;
                    if (RuleManager.Logger.IsDebugEnabled)
                        {
                        RuleManager.Logger.Log ("ATTEMPT TO ADD CHILD:");
                        child.Log ();
                        RuleManager.Logger.Log ("  => NODE IS A PARENT OF CURRENT");
                        }
                    }
                if (createBranch)
                    {
                    // The child's subtree is built before the child is added to m_children, using
                    // only the changes grouped under its key.
                    child.GenerateChildren (transactionInfo, kvp.Value, ruleFilter);
                    m_children.Add (child);
                    }
                else
                    {
                    m_actionList.DisposeActionNode (child, this);
                    }
                }
            }
        finally
            {
            if (RuleManager.Logger.IsDebugEnabled)
                {
                RuleManager.Logger.Unindent ();
                }
            }
        }


    public IRule Rule
        {
        get {return m_rule; }
        }

    }
}
