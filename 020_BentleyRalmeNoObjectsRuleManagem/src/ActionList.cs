/*
 * Queues and orders rule evaluations for waves of object changes. ProcessWave passes a wave to
 * ProcessChanges, which purges queued roots hit by deletions (Refresh) and turns each change into
 * ActionNodeRoot entries for the changed rule and the rules interested in it (AddChange,
 * CheckAndAdd). It then selects which queued roots may run: first those with no pending upstream
 * rule, then those not referenced in another candidate's graph, then a fallback. Selected roots
 * are evaluated and removed, stay in the selection into the next wave to block immediate
 * re-queuing, and then join a processed set. Rules evaluated successfully are gathered for
 * SynchronizeRules.
 */
using System;
using System.Collections.Generic;
using System.Collections;
using Bentley.Logging;
using Bentley.ECObjects.Instance;

namespace Bentley.RalmeNo.Objects.RuleManagement
{
    //==================================================================================================
    // ActionList
    //==================================================================================================
    internal class ActionList
    {
        /// <summary>
        /// Queued roots keyed by the rule's object key. A root leaves it when processed, purged or
        /// released, and the holder's own Remove disposes the root's node on the way out.
        /// </summary>
        private ActionListHolder m_actionList;
        /// <summary>
        /// Roots picked for evaluation in the current wave. Unless released, they stay here until
        /// RefreshPreviouslyProcessedActionNodes runs in the next wave. During that wave's
        /// AddChange, WasOneOfLastActions still sees them and skips re-queuing those rules.
        /// </summary>
        private Dictionary<ObjectKey, ActionNodeRoot> m_lastActionNode;
        /// <summary>
        /// Roots selected in earlier waves of this run. HasRootInList treats a rule found here as
        /// settled (NotFound) instead of as a pending upstream rule. Cleared by
        /// ReleaseDynamicChanges, Release and HandleReleaseDeferred.
        /// </summary>
        private Dictionary<ObjectKey, ActionNodeRoot> m_previouslyProcessedActionNode;
        /// <summary>
        /// Owner that supplies the object space, interest links, rule impacts and
        /// circular-dependency checks used throughout.
        /// </summary>
        private RuleManager m_manager;
        /// <summary>
        /// Progress callback invoked once per processed root with a percentage. It may be null,
        /// which is checked before each call.
        /// </summary>
        private ProgressRuleProcessDelegate m_progressRuleProcess;

        //--------------------------------------------------------------------------------------------------
        //
        //--------------------------------------------------------------------------------------------------
        private IObjectTracker ObjectSpace
        {
            // Read on each access, so it follows whatever object space the manager currently
            // exposes.
            get { return m_manager.ObjectSpace; }
        }

        /// <summary>
        /// Synchronizable rules whose evaluation reported ToSynchronize. SynchronizeRules stamps
        /// and persists them, then sets this field to null.
        /// </summary>
        private HashSet<ISynchronizableRule> m_ruleToSynchronize = new HashSet<ISynchronizableRule>(); // Used in synchronous mode

        //--------------------------------------------------------------------------------------------------
        //
        //--------------------------------------------------------------------------------------------------
        private Dictionary<ObjectKey, ActionNode> m_actionNodes = new Dictionary<ObjectKey, ActionNode>();

        //--------------------------------------------------------------------------------------------------
        //
        //--------------------------------------------------------------------------------------------------
        public ActionList(RuleManager manager)
        {
            // The holder and the selection collections start empty. Every ActionNodeRoot created
            // later keeps a reference back to this list for shared node management.
            m_actionList = new ActionListHolder(manager);
            m_lastActionNode = new Dictionary<ObjectKey, ActionNodeRoot>();
            m_previouslyProcessedActionNode = new Dictionary<ObjectKey, ActionNodeRoot>();
            m_ruleToSynchronize = new HashSet<ISynchronizableRule>();
            m_manager = manager;
        }

        //--------------------------------------------------------------------------------------------------
        //
        //--------------------------------------------------------------------------------------------------
        private bool AddChange(ObjectChangeInfo chgDescr, DependencyCycleInfo info, RuleEvaluatorFilter ruleFilter,
                               CheckStopProcessingRule checkStop, int waveCount,
                               HashSet<ObjectKey> newCreatedRules, bool noDependencyProcessing)
        {
            // Turns one change into queued roots. It returns false only when one of the
            // circular-dependency checks here or in CheckAndAdd fires, and ProcessChanges then
            // stops the wave with CheckStopped. A deletion queues nothing here, because Refresh
            // has already purged the roots it affects.
            if (chgDescr.Action == Bentley.EC.Persistence.ChangeSetElementState.Delete)
                return true;

            #region Check for some circular dependency
            // In synchronous mode with no stop callback, an added rule is checked for a dependency
            // cycle before anything is queued. The same test is repeated for Modify below.
            if (chgDescr.Action == Bentley.EC.Persistence.ChangeSetElementState.Add)
            {
                IRule rule = chgDescr.CLRObject as IRule;
                if (ObjectSpace.CurrentTransactionState.Mode == TransactionMode.Synchrone
                    && rule != null
                    && checkStop == null
                    && m_manager.CheckCircularDependency(ObjectSpace, rule))
                {
                    return false;
                }

                // Added objects that are not rules trigger nothing. Newly created rules whose
                // EvaluateOnNew is false are not evaluated on creation. Both cases are accepted
                // without queuing.
                if (rule == null || newCreatedRules.Contains(chgDescr.ObjectKey))
                    return true;
            }

            if (chgDescr.Action == Bentley.EC.Persistence.ChangeSetElementState.Modify)
            {
                IRule rule = chgDescr.CLRObject as IRule;
                if (ObjectSpace.CurrentTransactionState.Mode == TransactionMode.Synchrone
                    && rule != null
                    && checkStop == null
                    && m_manager.CheckCircularDependency(ObjectSpace, rule))
                {
                    return false;
                }
            }
            #endregion

            // A change on an object already deleted in the object space queues nothing.
            if (ObjectSpace.IsObjectDeleted(chgDescr.ObjectKey))
                return true;

            // Rules to try queuing for this change. Entries that are not rules are ignored later
            // by ProcessInterested.
            IList interesteds = new ArrayList();
            // Only the first wave of deferred resolution uses the timestamp path. Substitute
            // changes and later waves go through the regular path below.
            if (info.Mode == DependencyCycleInfo.ProcessingMode.ResolveDeferred && waveCount == 1 && !chgDescr.IsSubstituteChange)
            {
                // We want to compute only the rules that are effectively invalidated by the substitute's changes - and
                // ignore those that were dirtied by the previous session, because we're currently in deferred migration mode.
                // However, we still want to dirty the rules that depend on the substitute, but we do not want to 
                // actually evaluate them.
                var links = m_manager.GetInterstedLinksNoSubstituteForResolvedMode (chgDescr);
                // The value -1 marks the change timestamp as not yet computed. GetLastModified
                // therefore runs at most once, and only if some related rule is synchronizable.
                double changeLastModified = -1;
                foreach (var relatedRule in links)
                {
                    // Only related rules that are synchronizable carry a LastModified to compare,
                    // so other rules are not collected in this branch.
                    var synchronizable = relatedRule.Rule.AsSynchronizable;
                    if (synchronizable != null)
                    {
                        if (changeLastModified == -1) // lazily get the change's timestamp
                            changeLastModified = GetLastModified(chgDescr);

                        // Only rules older than the change are collected. With a change timestamp
                        // of 7.5, a rule stamped 3.0 is added and one stamped 8.0 is not.
                        if (synchronizable.LastModified < changeLastModified)
                            interesteds.Add(relatedRule.Rule);
                    }
                }
            }
            else
            {
                // This change is one of mine
                if (!ProcessThisRule(chgDescr, info, ruleFilter, checkStop, waveCount))
                {
                    // A rejection while queuing the changed rule itself ends processing of this
                    // change before its interested rules are looked at.
                    return false;
                }

                // Compute objects of interest for this change and select related rules
                IEnumerable<RuleReference> links = m_manager.GetInterstedLinksNoSubstitute(chgDescr);

                // Each linked rule is filtered before being collected. The newly-created-rule
                // filter applies only when dependency processing is on.
                foreach (RuleReference link in links)
                {
                    // Without dependency processing, only rules that react to presentation changes
                    // are kept.
                    if (noDependencyProcessing)
                    {
                        if (!link.Rule.IsInterestedByChangeForPresentation)
                            continue;
                    }
                    else
                    {
                        // A change that differs only for presentation synchronization is passed
                        // only to rules interested in presentation changes.
                        if (chgDescr.IsDifferentForPresentationSynchronization &&
                        !link.Rule.IsInterestedByChangeForPresentation)
                            continue;

                        // Rules created in this change set with EvaluateOnNew false are not queued
                        // as dependents either.
                        var key = ObjectSpace.GetObjectKey (link.Rule);
                        if (newCreatedRules.Contains (key))
                            continue;
                    }

                    interesteds.Add(link.Rule);
                }
            }

            // Each collected rule goes through CheckAndAdd, and the first rejection makes this
            // change fail.
            if (!ProcessInterested(chgDescr, interesteds, info, ruleFilter, checkStop, waveCount))
            {
                return false;
            }

            // At this point we have the candidates for the given change in the list
            return true;
        }

        /// <summary>
        /// Walks the change and its chain of embedded object changes. It returns the largest
        /// LastModified among the objects that are time-stamped, or 0.0 when none is. For an outer
        /// object at 5.0 with an embedded one at 7.5, the result is 7.5.
        /// </summary>
        private static double GetLastModified (ObjectChangeInfo chgDescr)
        {
            double lastModified = 0.0;
            for (; chgDescr != null; chgDescr = chgDescr.EmbeddedObjectChange)
            {
                var timeStamped = chgDescr.CLRObject as ITimeStampedEntity;
                if (timeStamped != null)
                {
                    lastModified = Math.Max (lastModified, timeStamped.LastModified);
                }
            }

            return lastModified;
        }

        //--------------------------------------------------------------------------------------------------
        //
        //--------------------------------------------------------------------------------------------------
        private void Refresh (DependencyCycleInfo info, IEnumerable<ObjectChangeInfo> changes, RuleEvaluatorFilter ruleFilter)
        {
            // With nothing queued, there is nothing to purge or re-initialize.
            if (m_actionList.Count == 0)
                return;

            if (RuleManager.Logger.IsDebugEnabled)
            {
                RuleManager.Logger.Indent();
                RuleManager.Logger.Log("==> START Refresh actionlist");
                Log();
            }

            foreach (ObjectChangeInfo chgDescr in changes)
            {
                // A deleted object that is itself a queued rule loses its root directly, and
                // Remove disposes that root's node.
                if (chgDescr.Action == Bentley.EC.Persistence.ChangeSetElementState.Delete &&
                    m_actionList.ContainsKey(chgDescr.ObjectKey))
                    m_actionList.Remove(chgDescr.ObjectKey);
            }

            // Keys are collected first because the holder's dictionary cannot be modified while it
            // is being enumerated.
            var toRemove = new List<ObjectKey>();
            foreach (var kv in m_actionList)
            {
                ActionNodeRoot actionNode = kv.Value;
                // A root is dropped when its rule is no longer tracked, or when every recorded
                // change referred to a deleted object. A root with changes on objects A and B
                // keeps B when only A is deleted.
                if (actionNode.PurgeChangesOnDeletedObjects (changes))
                {
                    toRemove.Add (kv.Key);
                }
            }

            // Removal happens after enumeration, and each Remove disposes the root's node.
            foreach (var key in toRemove)
                m_actionList.Remove (key);

            // Child graphs of every root are dropped. SelectEvaluableCandidatesForward rebuilds
            // them through GenerateChildren when it is reached.
            foreach (ActionNodeRoot actionNode in m_actionList.Values)
            {
                actionNode.ClearChildren();
            }

            // Deferred status is recomputed for the current mode and filter before Initialize
            // re-evaluates candidacy. The candidate status returned here is not used.
            foreach (ActionNodeRoot actionNode in m_actionList.Values)
            {
                actionNode.SetDeferredSatus(info.Mode, ruleFilter);
                actionNode.Initialize(info, ruleFilter);
            }

            if (RuleManager.Logger.IsDebugEnabled)
            {
                RuleManager.Logger.Log("==> END Refresh actionlist");
                Log();
                RuleManager.Logger.Unindent();
            }
        }

        //--------------------------------------------------------------------------------------------------
        //
        //--------------------------------------------------------------------------------------------------
        public void ReleaseDynamicChanges()
        {
            // Drops every change recorded while the transaction mode was Dynamic. Roots left with
            // no changes, or whose rule is no longer tracked, are removed. Keys are gathered first
            // because the holder cannot change during enumeration.
            List<ObjectKey> toRemove = new List<ObjectKey>();

            foreach (var kv in m_actionList)
            {
                ActionNodeRoot actionNode = kv.Value;
                if (actionNode.PurgeDynamicChanges ())
                    toRemove.Add (kv.Key);
            }

            foreach (var key in toRemove)
                m_actionList.Remove (key);

            // Forgetting the processed set means rules processed earlier are no longer answered
            // NotFound by backward scans.
            m_previouslyProcessedActionNode.Clear();
        }

        //--------------------------------------------------------------------------------------------------
        //
        //--------------------------------------------------------------------------------------------------
        private class RuleVisitReport
        {
            /// <summary>
            /// Outcome memoized for a visited rule. While the rule is still being explored, this
            /// field holds its default, Found (value 0), so a path that cycles back to it reports
            /// Found.
            /// </summary>
            public RootScanningResult.ScanningStatus Status;
            /// <summary>
            /// Depth at which the rule was reached. A NotDeepEnough result is reused only when the
            /// rule is met again at that depth or deeper.
            /// </summary>
            public int Deepness;
        }

        //--------------------------------------------------------------------------------------------------
        //
        //--------------------------------------------------------------------------------------------------
        private RootScanningResult HasRootInList (IRule rule, bool isCheckedRule, IDictionary<ObjectKey, RuleVisitReport> visited,
            int maxDeepness, int currentDeepness)
        {
            // Depth-limited backward search from a rule, through the rules that can impact its
            // objects of interest, for one still queued in the action list. Found means such a
            // pending upstream rule exists, so the starting rule must wait. NotFound means none
            // was reached, Unresolved stops at rules with many interests, and NotDeepEnough means
            // the depth budget ran out. The starting rule (isCheckedRule) is neither tested
            // against the list nor recorded in visited.
            try
            {
                ObjectKey ruleKey = ObjectSpace.GetObjectKey (rule);

                if (RuleManager.Logger.IsDebugEnabled)
                {
                    RuleManager.Logger.Indent();
                    RuleManager.Logger.Log("HasRootInList [{0}, {1}]", new Object[] { rule.GetType().ToString(), ruleKey.ToString() });
                    RuleManager.Logger.Indent();
                }

                RuleVisitReport visitReport;
                // Reuses a memoized result. A NotDeepEnough report from depth 3 is reused when the
                // rule is now met at depth 3 or 4, because the remaining budget is no larger. When
                // the rule is met at depth 1, the entry is removed and the rule is scanned again
                // with more budget.
                if (!isCheckedRule && visited.TryGetValue (ruleKey, out visitReport))
                {
                    if (RuleManager.Logger.IsDebugEnabled)
                        RuleManager.Logger.Log("Already visited: {0}, {1}", visitReport.Status, visitReport.Deepness);

                    switch (visitReport.Status)
                    {
                        case RootScanningResult.ScanningStatus.Found:
                            return new RootScanningResult (ruleKey);
                        case RootScanningResult.ScanningStatus.NotDeepEnough:
                            if (visitReport.Deepness <= currentDeepness)
                            {
                                return new RootScanningResult (RootScanningResult.ScanningStatus.NotDeepEnough);
                            }
                            visited.Remove (ruleKey);
                            break;
                        case RootScanningResult.ScanningStatus.NotFound:
                            return new RootScanningResult (RootScanningResult.ScanningStatus.NotFound);
                        case RootScanningResult.ScanningStatus.Unresolved:
                            return new RootScanningResult (RootScanningResult.ScanningStatus.Unresolved);
                    }
                }

                // Past the budget the rule is not recorded, so a later pass with a larger
                // maxDeepness explores it.
                if (currentDeepness > maxDeepness)
                {
                    if (RuleManager.Logger.IsDebugEnabled)
                        RuleManager.Logger.Log("NotDeepEnough");

                    return new RootScanningResult (RootScanningResult.ScanningStatus.NotDeepEnough);
                }

                // A report is created for the checked rule too, but it is stored in visited only
                // for other rules.
                visitReport = new RuleVisitReport();
                visitReport.Deepness = currentDeepness;

                if (!isCheckedRule)
                {
                    // The rule is recorded before its interests are explored, so a cycle that
                    // returns here hits the memo instead of recursing without end.
                    visited.Add (ruleKey, visitReport);

                    RootScanningResult result = null;

                    // The checks run in order: a rule queued in the action list gives Found, one
                    // processed in an earlier wave gives NotFound, and one with many interests
                    // gives Unresolved. Any of these ends the scan of this rule without looking
                    // upstream.
                    if (m_actionList.ContainsKey (ruleKey))
                    {
                        if (RuleManager.Logger.IsDebugEnabled)
                            RuleManager.Logger.Log("==> FOUND in ActionList");

                        visitReport.Status = RootScanningResult.ScanningStatus.Found;
                        result = new RootScanningResult (ruleKey);
                    }
                    else if (m_previouslyProcessedActionNode.ContainsKey (ruleKey))
                    {
                        if (RuleManager.Logger.IsDebugEnabled)
                            RuleManager.Logger.Log("==> NotFound because already processed");

                        visitReport.Status = RootScanningResult.ScanningStatus.NotFound;
                        result = new RootScanningResult (RootScanningResult.ScanningStatus.NotFound);
                    }
                    // CAUTION: - might want to re-evaluate this rule often.
                    //          - feature def takes into account complex children interactions and rules can no longer
                    //            "sit" on the dependencies.
                    else if (rule.CanHaveManyInterests)
                    {
                        if (RuleManager.Logger.IsDebugEnabled)
                            RuleManager.Logger.Log("==> IS a MANY INTEREST Rule");

                        visitReport.Status = RootScanningResult.ScanningStatus.Unresolved;
                        result = new RootScanningResult (RootScanningResult.ScanningStatus.Unresolved);
                    }

                    if (result != null)
                        return result;
                }

                // Upstream step: for each object the rule is interested in, each rule impacting
                // that object is scanned one level deeper.
                foreach (object o in RuleManager.GetObjectsOfInterest(rule))
                {
                    if (RuleManager.Logger.IsDebugEnabled)
                    {
                        ObjectKey key = ObjectSpace.GetObjectKey (o);
                        RuleManager.Logger.Log("ReferencedObject [{0}, {1}]", o.GetType().ToString(), key.ToString());
                    }

                    // Read-only objects of interest are not followed upstream.
                    if (ObjectSpace.IsReadOnly (o))
                    {
                        if (RuleManager.Logger.IsDebugEnabled)
                        {
                            RuleManager.Logger.Log("    => ReadOnly Reference.");
                        }
                        continue;
                    }

                    foreach (RuleImpactOnObject impact in m_manager.GetRuleImpactsOnObject(o))
                    {
                        if (RuleManager.Logger.IsTraceEnabled)
                        {

                            RuleManager.Logger.LogObject("    Impacting Rule", impact.Rule);
                            RuleManager.Logger.Log("    with change {0}", impact.Change);
                        }

                        // An impacting rule is followed only when HasImpact says its change
                        // matters to this rule.
                        if (!rule.HasImpact (impact.Change))
                        {
                            if (RuleManager.Logger.IsDebugEnabled)
                                RuleManager.Logger.Log("    => NO IMPACT");
                            continue;
                        }

                        // The first answer other than NotFound (Found, Unresolved or
                        // NotDeepEnough) is memoized for this rule and returned at once, and the
                        // remaining impacts are not scanned.
                        RootScanningResult currentResult = this.HasRootInList (impact.Rule, false, visited, maxDeepness, currentDeepness + 1);
                        if (currentResult.Status != RootScanningResult.ScanningStatus.NotFound)
                        {
                            visitReport.Status = currentResult.Status;
                            return currentResult;
                        }
                    }
                }

                // Every upstream path ended in NotFound, which is memoized.
                visitReport.Status = RootScanningResult.ScanningStatus.NotFound;
                return new RootScanningResult (RootScanningResult.ScanningStatus.NotFound);
            }
            finally
            {
                // Balances the two Indent calls made at entry when debug logging is on, whatever
                // return path was taken.
                if (RuleManager.Logger.IsDebugEnabled)
                {
                    RuleManager.Logger.Unindent();
                    RuleManager.Logger.Unindent();
                }
            }
        }

        //--------------------------------------------------------------------------------------------------
        //
        //--------------------------------------------------------------------------------------------------
        private RootScanningResult HasRootInList (IRule rule, int maxDeepness, IDictionary<ObjectKey, RuleVisitReport> visited)
        {
            // Entry point for one candidate. It starts at depth 0 with the candidate marked as the
            // checked rule, so the candidate's own presence in the action list does not count as
            // Found. The visited memo is shared by every candidate of the same pass.
            if (RuleManager.Logger.IsDebugEnabled)
            {
                ObjectKey ruleKey = ObjectSpace.GetObjectKey (rule);
                RuleManager.Logger.Log("START HasRootInList for [{0}, {1}]", rule.GetType().ToString(), ruleKey.ToString());
            }

            return HasRootInList (rule, true, visited, maxDeepness, 0);
        }

        //--------------------------------------------------------------------------------------------------
        //
        //--------------------------------------------------------------------------------------------------
        private void Log()
        {
            // Writes each queued root's node to the debug log.
            foreach (var kv in m_actionList)
                kv.Value.Log();
        }

        //--------------------------------------------------------------------------------------------------
        //
        //--------------------------------------------------------------------------------------------------
        private void RefreshPreviouslyProcessedActionNodes()
        {
            // Moves the roots selected in the previous wave into the processed set, keeping the
            // existing entry for a key already present. It then empties the selection for the new
            // wave. It runs after AddChange, so WasOneOfLastActions still sees the last wave's
            // selections while new changes are queued.
            foreach (var kv in m_lastActionNode)
            {
                if (!m_previouslyProcessedActionNode.ContainsKey (kv.Key))
                    m_previouslyProcessedActionNode.Add (kv.Key, kv.Value);
            }

            m_lastActionNode.Clear();
        }

        //--------------------------------------------------------------------------------------------------
        //
        //--------------------------------------------------------------------------------------------------
        private List<KeyValuePair<ObjectKey, ActionNodeRoot>> GetCurrentActionList(DependencyCycleInfo info, RuleEvaluatorFilter ruleFilter)
        {
            // Candidates are the queued roots for which SetDeferredSatus returns false. The call
            // is made on every root, so each one has its status set for this mode and filter even
            // when it is not selected. The order follows the holder's enumeration.
            List<KeyValuePair<ObjectKey, ActionNodeRoot>> candidateActionsList = new List<KeyValuePair<ObjectKey, ActionNodeRoot>>();

            foreach (KeyValuePair<ObjectKey, ActionNodeRoot> kv in m_actionList)
            {
                if (!(kv.Value.SetDeferredSatus(info.Mode, ruleFilter)))
                    candidateActionsList.Add(kv);
            }

            return candidateActionsList;
        }

        /// <summary>
        /// Returns the index of the single IModelRule candidate, or -1 when there are none or more
        /// than one. For [graphic, model, graphic] it returns 1. For [model, graphic, model], the
        /// second model rule resets the index to -1 and the scan stops.
        /// </summary>
        private int FindUniqueNonGraphic (List<KeyValuePair<ObjectKey, ActionNodeRoot>> candidateActionsList)
        {
            int nonGraphicCandidateIndex = -1;
            for (int i = 0; i < candidateActionsList.Count; i++)
            {
                if (candidateActionsList[i].Value.Rule is IModelRule)
                {
                    if (nonGraphicCandidateIndex == -1)
                        nonGraphicCandidateIndex = i;
                    else
                    {
                        nonGraphicCandidateIndex = -1;
                        break;
                    }
                }
            }
            return nonGraphicCandidateIndex;
        }

        /// <summary>
        /// Picks roots that have no pending upstream rule. A lone model rule is taken directly,
        /// whatever graphic candidates exist. Otherwise, with two or more candidates, iterative
        /// deepening runs HasRootInList with depth limits 2 through 19 until some pass selects at
        /// least one root. With a single graphic candidate, nothing is selected here.
        /// </summary>
        private void SelectEvaluableCandidatesBackward (List<KeyValuePair<ObjectKey, ActionNodeRoot>> candidateActionsList)
        {
            int nonGraphicCandidateIndex = -1;
            if ((nonGraphicCandidateIndex = FindUniqueNonGraphic(candidateActionsList)) != -1)
            {
                if (RuleManager.Logger.IsDebugEnabled)
                    candidateActionsList[nonGraphicCandidateIndex].Value.Log("ADDED (Only One Candidate): ");

                m_lastActionNode.Add(candidateActionsList[nonGraphicCandidateIndex].Key, candidateActionsList[nonGraphicCandidateIndex].Value);
            }
            else if (candidateActionsList.Count > 1)
            {
                // The depth limit grows by one per pass: 2, 3, up to 19, giving at most 18 passes.
                int maxDeepness = 2;

                // The memo survives across passes, so Found, NotFound and Unresolved answers from
                // a shallow pass are reused in deeper ones.
                var visited = new Dictionary<ObjectKey, RuleVisitReport>();
                while (m_lastActionNode.Count == 0 && maxDeepness < 20)
                {
                    if (RuleManager.Logger.IsDebugEnabled)
                        RuleManager.Logger.Log("=== Deepness = {0} ==================================================", maxDeepness);

                    // NotDeepEnough answers are discarded before each pass so that those rules are
                    // rescanned with the larger limit.
                    IList<ObjectKey> toRemove = new List<ObjectKey>();
                    foreach (var rootReport in visited)
                    {
                        if (rootReport.Value.Status == RootScanningResult.ScanningStatus.NotDeepEnough)
                            toRemove.Add (rootReport.Key);
                    }

                    foreach (var key in toRemove)
                        visited.Remove (key);

                    foreach (KeyValuePair<ObjectKey, ActionNodeRoot> currentItem in candidateActionsList)
                    {
                        ActionNodeRoot currentActionNodeRoot = currentItem.Value;
                        RootScanningResult checkResult = null;

                        // A root whose earlier-found upstream rule is still queued is known to be
                        // blocked without rescanning. The key is stored on the root, so it carries
                        // over to later waves.
                        if (currentActionNodeRoot.LastFoundKey != null && m_actionList.ContainsKey (currentActionNodeRoot.LastFoundKey))
                        {
                            if (RuleManager.Logger.IsDebugEnabled)
                            {
                                RuleManager.Logger.Log("Candidate Found is still valid [{0}, {1}]", currentActionNodeRoot.Rule.GetType().ToString(), currentActionNodeRoot.ObjectKey);
                                object predecessor = ObjectSpace.GetObject (currentActionNodeRoot.LastFoundKey);
                                RuleManager.Logger.Log("     It has [{0}, {1}] as predecessor", predecessor.GetType().ToString(), currentActionNodeRoot.LastFoundKey);
                            }
                            checkResult = new RootScanningResult (currentActionNodeRoot.LastFoundKey);
                        }
                        else
                        {

                            long elapsed = 0;
                            if (RuleManager.Logger.IsDebugEnabled)
                            {
                                elapsed = Environment.TickCount;
                            }

                            // The stale key is cleared before scanning and set again only if a new
                            // upstream rule is found.
                            currentActionNodeRoot.LastFoundKey = null;
                            checkResult = HasRootInList (currentActionNodeRoot.Rule, maxDeepness, visited);

                            if (RuleManager.Logger.IsDebugEnabled)
                            {
                                long elapsed2 = Environment.TickCount;
                                RuleManager.Logger.Log("TIME FOR HasRootInList : {0}", elapsed2 - elapsed);
                            }

                            if (checkResult.Status == RootScanningResult.ScanningStatus.Found)
                                currentActionNodeRoot.LastFoundKey = checkResult.FoundKey;
                        }
                        // Only NotFound selects a root; Found, Unresolved and NotDeepEnough leave
                        // it waiting. Several roots can be selected in the same pass, and the
                        // while loop ends after that pass.
                        if (checkResult.Status == RootScanningResult.ScanningStatus.NotFound)
                        {
                            if (RuleManager.Logger.IsDebugEnabled)
                                currentActionNodeRoot.Log("ADDED: ");

                            m_lastActionNode.Add(currentItem.Key, currentItem.Value);
                        }
                    }

                    maxDeepness++;
                }
            }
        }

        //--------------------------------------------------------------------------------------------------
        //
        //--------------------------------------------------------------------------------------------------
        private void SelectEvaluableCandidatesForward (List<KeyValuePair<ObjectKey, ActionNodeRoot>> candidateActionsList, DependencyCycleInfo info, RuleEvaluatorFilter ruleFilter)
        {
            // All child graphs are generated in a first pass and tested in a second, so every
            // candidate's graph exists before any candidate is tested.
            foreach (KeyValuePair<ObjectKey, ActionNodeRoot> pair in candidateActionsList)
            {
                ActionNodeRoot rootAction = pair.Value;
                rootAction.GenerateChildren(info, ruleFilter);
            }

            // A candidate whose node reports it is not referenced in another graph is selected,
            // and several may be selected together.
            foreach (KeyValuePair<ObjectKey, ActionNodeRoot> currentItem in candidateActionsList)
            {
                if (!currentItem.Value.IsReferencedInOtherGraph)
                {
                    if (RuleManager.Logger.IsDebugEnabled)
                        RuleManager.Logger.Log("ADDED");

                    m_lastActionNode.Add(currentItem.Key, currentItem.Value);
                }
            }
        }

        //--------------------------------------------------------------------------------------------------
        //
        //--------------------------------------------------------------------------------------------------
        private RuleProcessingStatus ProcessEvaluableCandidates(IRuleEvaluationLogger logger, DependencyCycleInfo info, CheckStopProcessingRule checkStop, int waveCount)
        {
            // Evaluates the selected roots in enumeration order. At the first status other than
            // Ok, it clears the whole action list, deferred roots included, and returns that
            // status. Exceptions from Process propagate to the caller.
            long elapsed = Environment.TickCount;
            if (RuleManager.Logger.IsDebugEnabled)
            {
                RuleManager.Logger.Log("RULE PROCESSING LOOP ===> ");
            }

            // Starting at -1 lets the first root report 0 percent. With 4 selected roots, the
            // callback sees 0, 25, 50 and 75.
            int processedItem = -1;
            foreach (KeyValuePair<ObjectKey, ActionNodeRoot> kv in m_lastActionNode)                       // Candidates for processing
            {
                processedItem++;

                if (m_progressRuleProcess != null)
                    m_progressRuleProcess(string.Format("Process rule ..."), (processedItem * 100) / (m_lastActionNode.Count));

                ActionNodeRoot actionNode = kv.Value;
                // The root is removed from the queue before evaluation, which releases its
                // reference to the shared node. The root keeps its own reference, so Process still
                // runs on it. Removing from m_actionList while iterating m_lastActionNode is
                // possible because they are separate dictionaries.
                m_actionList.Remove(kv.Key);                               // Remove from list. We now execute this

                if (RuleManager.Logger.IsDebugEnabled)
                    actionNode.Log("PROCESS => ");

                ActionNodeProcessResult result = actionNode.Process(logger, info, checkStop, waveCount);

                if (result.Status != RuleProcessingStatus.Ok)
                {
                    // Clear(false) drops deferred roots too, so nothing from a failed wave stays
                    // queued.
                    m_actionList.Clear(false);

                    if (RuleManager.Logger.IsDebugEnabled)
                        RuleManager.Logger.Log(result.Status.ToString());

                    return result.Status;
                }

                // Only synchronizable rules whose evaluation succeeded are queued for
                // SynchronizeRules, and the set holds one entry per rule.
                ISynchronizableRule synchronizableRule = actionNode.Rule.AsSynchronizable;
                if (synchronizableRule != null && result.ToSynchronize && !m_ruleToSynchronize.Contains(synchronizableRule))
                    m_ruleToSynchronize.Add(synchronizableRule);
            }

            if (RuleManager.Logger.IsDebugEnabled)
            {
                long elapsed2 = Environment.TickCount;
                RuleManager.Logger.Log("TIME FOR PROCESSING LOOP : {0}", elapsed2 - elapsed);
            }

            return RuleProcessingStatus.Ok;                                // SUCCESS
        }

        //--------------------------------------------------------------------------------------------------
        //
        //--------------------------------------------------------------------------------------------------
        private void SetDefaultCandidate()
        {
            // Fallback for when neither selection found anything. It selects the first queued root
            // whose IsDeferred is false, in the holder's enumeration order. If every root is
            // deferred, nothing is selected and ProcessEvaluableCandidates has nothing to run.
            ActionNodeRoot selectedCandidate = null;
            ObjectKey selectedCandidateKey = null;
            // There is no not-deferred Candidate so take the first deferred available

            foreach (KeyValuePair<ObjectKey, ActionNodeRoot> kv in m_actionList)
            {
                if (!kv.Value.IsDeferred)
                {
                    selectedCandidate = kv.Value;
                    selectedCandidateKey = kv.Key;
                    break;
                }
            }

            if (selectedCandidate != null)
                m_lastActionNode.Add(selectedCandidateKey, selectedCandidate);
        }

        //--------------------------------------------------------------------------------------------------
        //
        //--------------------------------------------------------------------------------------------------
        private delegate void ProgressRuleProcessDelegate (string message, int pourcent);

        //--------------------------------------------------------------------------------------------------
        //
        //--------------------------------------------------------------------------------------------------
        private void ProgressRuleDelegate(string message, int pourcent)
        {
        }

        //--------------------------------------------------------------------------------------------------
        //
        //--------------------------------------------------------------------------------------------------
        private RuleProcessingStatus ProcessChanges
            (   IEnumerable<ObjectChangeInfo> changes,
                IRuleEvaluationLogger logger,
                DependencyCycleInfo info,
                CheckStopProcessingRule checkStop,
                int waveCount,
                RuleEvaluatorFilter ruleFilter,
                bool noDependencyProcessing)
        {
            //This contains the keys of the rules that are defined in the session data in feature creation mode.
            HashSet<ObjectKey> newCreatedRules = new HashSet<ObjectKey>();
            // Collects rules added on application data whose EvaluateOnNew is false. AddChange
            // then neither queues them for their own addition nor, when dependency processing is
            // on, as dependents of other changes.
            foreach (ObjectChangeInfo chgDescr in changes)
            {
                if (chgDescr.IsOnApplicationData &&
                    (chgDescr.Action == Bentley.EC.Persistence.ChangeSetElementState.Add) &&
                    chgDescr.CLRObject is IRule &&
                    (chgDescr.CLRObject as IRule).EvaluateOnNew == false
                    )
                {
                    newCreatedRules.Add (chgDescr.ObjectKey);
                }
            }

            // Tick counts are read only when debug logging is on, and they feed the per-phase
            // timing lines.
            long addChangeElapsed = 0;
            long scanForRootElapsed = 0;
            long selectCandidateElapsed = 0;
            long processElapsed = 0;
            long resetElapsed = 0;
            if (RuleManager.Logger.IsDebugEnabled)
            {
                addChangeElapsed = Environment.TickCount;
            }

            // Refresh runs before new changes are added, so roots built on deleted objects are
            // purged and the remaining roots re-initialized first. CheckAndAdd then merges new
            // changes into the surviving roots.
            Refresh (info, changes, ruleFilter);

            foreach (ObjectChangeInfo chgDescr in changes)
            {
                // A false from AddChange means a circular dependency was found, and the wave ends
                // at once without selecting or processing.
                if (!AddChange (chgDescr, info, ruleFilter, checkStop, waveCount, newCreatedRules, noDependencyProcessing))
                    return RuleProcessingStatus.CheckStopped;
            }

            if (RuleManager.Logger.IsDebugEnabled)
            {
                scanForRootElapsed = Environment.TickCount;
                RuleManager.Logger.Log("TIME FOR AddChange : {0}", scanForRootElapsed - addChangeElapsed);
            }

            // Order matters: the last wave's selections must move to the processed set and be
            // cleared before any selection step adds to m_lastActionNode.
            RefreshPreviouslyProcessedActionNodes();
            List<KeyValuePair<ObjectKey, ActionNodeRoot>> candidatesAction = GetCurrentActionList (info, ruleFilter);
            // Backward selection runs first. Forward selection and the fallback run only while
            // nothing has been selected.
            SelectEvaluableCandidatesBackward (candidatesAction);


            if (RuleManager.Logger.IsDebugEnabled)
            {
                selectCandidateElapsed = Environment.TickCount;
                RuleManager.Logger.Log("TIME FOR SelectEvaluableCandidatesBackward : {0}", selectCandidateElapsed - scanForRootElapsed);
            }

            // No candidate found through checking back the graphs't root.
            // Try checking back the candidates.
            if (m_lastActionNode.Count == 0)
            {
                SelectEvaluableCandidatesForward (candidatesAction, info, ruleFilter);
            }

            if (RuleManager.Logger.IsDebugEnabled)
            {
                resetElapsed = Environment.TickCount;
                RuleManager.Logger.Log("TIME FOR SelectEvaluableCandidatesForward : {0}", resetElapsed - selectCandidateElapsed);
            }

            // If there is no candidate after both tries, we select a candidate to break the potential cycle.
            if (m_lastActionNode.Count == 0 && m_actionList.Count != 0)
            {
                // This runs only when something is queued; with an empty list, nothing is selected
                // and the processing below does nothing.
                SetDefaultCandidate();
            }

            RuleProcessingStatus result = this.ProcessEvaluableCandidates (logger, info, checkStop, waveCount);

            if (RuleManager.Logger.IsDebugEnabled)
            {
                processElapsed = Environment.TickCount;
                RuleManager.Logger.Log("TIME FOR ProcessEvaluableCandidates : {0}", processElapsed - resetElapsed);
            }

            // When no non-deferred root remains, including when the list is empty, rules with both
            // EvaluateOnNew and EvaluateWhenReadOnly are removed from the selection. They are then
            // neither moved to the processed set nor blocked by WasOneOfLastActions in the next
            // wave.
            if (this.ContainsDeferredOnly)
                ReleaseFeatureDefRulesToAllowReevaluation();

            // On failure, all selection memory and every queued root are released.
            if (result != RuleProcessingStatus.Ok)
            {
                Release (false);
            }
            return result;
        }

        //--------------------------------------------------------------------------------------------------
        //
        //--------------------------------------------------------------------------------------------------
        public WaveProcessingStatus ProcessWave
            (   IEnumerable<ObjectChangeInfo> changes,
                IRuleEvaluationLogger logger,
                DependencyCycleInfo info,
                CheckStopProcessingRule checkStop,
                int waveCount,
                RuleEvaluatorFilter ruleFilter,
                bool noDependencyProcessing
            )
        {
            // Preset so that the log in finally shows ExceptionEncountered when ProcessChanges
            // throws.
            RuleProcessingStatus status = RuleProcessingStatus.ExceptionEncountered;
            try
            {
                if (RuleManager.Logger.IsDebugEnabled)
                {
                    RuleManager.Logger.Log(">>>>>> START PROCESSWAVE : {0}", ObjectSpace.CurrentTransactionState.Mode);
                    RuleManager.Logger.Indent();
                    foreach (ObjectChangeInfo chgDescr in changes)
                    {
                        RuleManager.Logger.Log("Change => {0}", chgDescr.ToString());
                    }
                }

                // In deferred resolution, a progress handler with an empty body is attached.
                if (info.Mode == DependencyCycleInfo.ProcessingMode.ResolveDeferred)
                    m_progressRuleProcess += new ProgressRuleProcessDelegate(ProgressRuleDelegate);
                else
                    m_progressRuleProcess += null;

                status = ProcessChanges (changes, logger, info, checkStop, waveCount, ruleFilter, noDependencyProcessing);
                
                // The second argument tells the caller whether the wave left the list empty or
                // holding only deferred roots. A new WaveException instance is passed with every
                // status.
                return new WaveProcessingStatus(status, this.IsEmpty || ContainsDeferredOnly, new WaveException());

            }
            finally
            {
                if (RuleManager.Logger.IsDebugEnabled)
                {
                    RuleManager.Logger.Unindent();
                    RuleManager.Logger.Log("<<<<<< END PROSSWAVE / Status = {0}", status);
                }
            }
        }

        //--------------------------------------------------------------------------------------------------
        //
        //--------------------------------------------------------------------------------------------------
        private void Release(bool keepDeferred)
        {
            // Clears the current and processed selections, then the queue. keepDeferred keeps
            // deferred roots queued for a later pass.
            m_lastActionNode.Clear();
            m_previouslyProcessedActionNode.Clear();
            m_actionList.Clear (keepDeferred);
        }

        //--------------------------------------------------------------------------------------------------
        //
        //--------------------------------------------------------------------------------------------------
        public void HandleEndRuleProcessing()
        {
            // End of processing keeps deferred roots so they can be resolved later.
            Release(true);
        }

        //--------------------------------------------------------------------------------------------------
        //
        //--------------------------------------------------------------------------------------------------
        public void HandleReleaseDeferred()
        {
            // Same effect as Release(false): every root, deferred or not, is disposed and removed.
            m_lastActionNode.Clear();
            m_previouslyProcessedActionNode.Clear();
            m_actionList.Clear(false);
        }

        //--------------------------------------------------------------------------------------------------
        //
        //--------------------------------------------------------------------------------------------------
        private void ReleaseFeatureDefRulesToAllowReevaluation()
        {
            // Keys are copied because entries are removed from the dictionary during the loop.
            foreach (ObjectKey key in new List<ObjectKey>(m_lastActionNode.Keys))
            {
                ActionNodeRoot root = m_lastActionNode[key];
                // Only rules with both flags set are released for re-evaluation.
                if (root.Rule.EvaluateOnNew && root.Rule.EvaluateWhenReadOnly)
                {
                    m_lastActionNode.Remove (key);
                }
            }
        }

        //--------------------------------------------------------------------------------------------------
        //
        //--------------------------------------------------------------------------------------------------
        public void HandleReleaseDeferredForKey(ObjectKey key)
        {
            // Guarded because the holder's Remove indexes the key before removing it and would
            // throw for an absent key.
            if (m_actionList.ContainsKey(key))
                m_actionList.Remove(key);
        }

        //--------------------------------------------------------------------------------------------------
        //
        //--------------------------------------------------------------------------------------------------
        public void SynchronizeRules()
        {
            // The field is set to null at the end, so a second call does nothing.
            if (m_ruleToSynchronize != null)
            {
                foreach (ISynchronizableRule rule in m_ruleToSynchronize)
                {
                    // Rules deleted or no longer tracked since their evaluation are skipped.
                    if (ObjectSpace.IsTracked(rule) && !ObjectSpace.IsObjectDeleted(ObjectSpace.GetObjectKey(rule)))
                    {
                        if (RuleManager.Logger.IsDebugEnabled)
                        {
                            var ecClass = ObjectSpace.GetECClass (rule.GetType());
                            string myId = ObjectSpace.GetHWInstance (ObjectSpace.GetObjectKey(rule)).InstanceId;
                            RuleManager.Logger.Log("Rule Synchronized [{0}/{1}]", ecClass.Name, myId);
                        }

                        // The stamp is set first and then persisted, so the persisted state
                        // includes the new evaluation timestamp.
                        rule.UpdateEvaluationTimestamp();
                        ObjectSpace.PersistChanges(rule);
                    }
                }
                m_ruleToSynchronize.Clear();
                m_ruleToSynchronize = null;
            }
        }

        //--------------------------------------------------------------------------------------------------
        //
        //--------------------------------------------------------------------------------------------------
        internal RuleManager Manager
        {
            // Exposes the owner to ActionNodeRoot and to the node code.
            get { return this.m_manager; }
        }

        //--------------------------------------------------------------------------------------------------
        //
        //--------------------------------------------------------------------------------------------------
        private bool IsEmpty
        {
            get
            {
                // True when no root is queued, deferred or not.
                return m_actionList.Count == 0;
            }
        }

        //--------------------------------------------------------------------------------------------------
        //
        //--------------------------------------------------------------------------------------------------
        private bool ContainsDeferredOnly
        {
            get
            {
                // True when every queued root is deferred. An empty list also yields true, because
                // the loop finds no root that is not deferred.
                foreach (var kv in m_actionList)
                {
                    if (!kv.Value.IsDeferred)
                        return false;
                }

                return true;
            }
        }

        //--------------------------------------------------------------------------------------------------
        //
        //--------------------------------------------------------------------------------------------------
        internal ActionNode GetOrCreateActionNode
        (
            ActionNode parent,
            IObjectTracker objectSpace,
            IRule rule,
            DependencyCycleInfo info
        )
        {
            // Keeps one ActionNode per rule key, shared by every root and parent that reaches the
            // rule. A second request adds the caller as another parent instead of creating a new
            // node. Roots make their request with a null parent.
            ActionNode retValue = null;
            ObjectKey ruleKey = ObjectSpace.GetObjectKey(rule);
            if (!m_actionNodes.TryGetValue(ruleKey, out retValue))
            {
                retValue = new ActionNode(parent, rule, this);
                m_actionNodes.Add(ruleKey, retValue);
            }
            else
                retValue.AddParent(parent);

            return retValue;
        }

        //--------------------------------------------------------------------------------------------------
        //
        //--------------------------------------------------------------------------------------------------
        internal void DisposeActionNode(ActionNode actionNode, ActionNode parent)
        {
            // Counterpart of GetOrCreateActionNode: the parent link is removed, and once nothing
            // references the node it leaves the shared map. The next request for that rule then
            // builds a fresh node.
            actionNode.RemoveParent(parent);
            if (!actionNode.IsReferenced)
            {
                ObjectKey key = ObjectSpace.GetObjectKey(actionNode.Rule);
                m_actionNodes.Remove(key);
            }
        }

        //--------------------------------------------------------------------------------------------------
        //
        //--------------------------------------------------------------------------------------------------
        private bool WasOneOfLastActions(IRule rule)
        {
            // Linear scan comparing rules by reference through IsSame. During AddChange, the
            // selection still holds the previous wave's roots.
            bool retValue = false;
            foreach (KeyValuePair<ObjectKey, ActionNodeRoot> kv in m_lastActionNode)
            {
                if (kv.Value.IsSame(rule))
                {
                    retValue = true;
                    break;
                }
            }
            return retValue;
        }

        //--------------------------------------------------------------------------------------------------
        //
        //--------------------------------------------------------------------------------------------------
        private bool ProcessThisRule(ObjectChangeInfo chgDescr, DependencyCycleInfo info, RuleEvaluatorFilter ruleFilter,
            CheckStopProcessingRule checkStop, int waveCount)
        {
            // When the changed object is itself a rule, that rule is offered to CheckAndAdd,
            // unless the change differs only for presentation and the rule ignores such changes. A
            // change on an object that is not a rule returns true without queuing.
            IRule thisRule = chgDescr.CLRObject as IRule;
            if (thisRule != null)
            {
                if (RuleManager.Logger.IsTraceEnabled)
                {
                    RuleManager.Logger.Log("ATTEMPT TO ADD THE RULE ITSELF");
                }
                if (!chgDescr.IsDifferentForPresentationSynchronization || thisRule.IsInterestedByChangeForPresentation)
                {
                    if (!CheckAndAdd(thisRule, chgDescr, info, ruleFilter, checkStop, waveCount))
                    {
                        return false;
                    }
                }
            }
            return true;
        }

        //--------------------------------------------------------------------------------------------------
        //
        //--------------------------------------------------------------------------------------------------
        private bool ProcessInterested(ObjectChangeInfo chgDescr, ICollection interested, DependencyCycleInfo info,
            RuleEvaluatorFilter ruleFilter, CheckStopProcessingRule checkStop, int waveCount)
        {
            // This Indent is matched by the Unindent in finally under the same flag.
            if (RuleManager.Logger.IsDebugEnabled)
                RuleManager.Logger.Indent();

            try
            {
                // Stops at the first rejection, so rules after it in the list are not offered.
                foreach (object interestedObj in interested)
                {
                    // Entries that are not rules are skipped silently.
                    IRule interestedRule = interestedObj as IRule;
                    if (interestedRule != null)
                    {
                        if (RuleManager.Logger.IsDebugEnabled)
                        {
                            RuleManager.Logger.LogObject("   ATTEMPT TO ADD THE RULE", interestedRule);
                            RuleManager.Logger.Log("      AS INTERESTED BY {0}", chgDescr.ToString());
                        }
                        if (!CheckAndAdd(interestedRule, chgDescr, info, ruleFilter, checkStop, waveCount))
                        {
                            if (RuleManager.Logger.IsDebugEnabled)
                            {
                                RuleManager.Logger.Log("=> REJECTED !!");
                            }

                            return false;
                        }
                    }
                }

                if (RuleManager.Logger.IsTraceEnabled)
                {
                    RuleManager.Logger.Log("=> ACCEPTED");
                }

                return true;
            }
            finally
            {
                if (RuleManager.Logger.IsDebugEnabled)
                    RuleManager.Logger.Unindent();
            }
        }

        //--------------------------------------------------------------------------------------------------
        //
        //--------------------------------------------------------------------------------------------------
        private bool NeedsUpdate(ISynchronizableRule rule)
        {
            // A synchronizable rule is dirty when any time-stamped input was modified after the
            // rule. With the rule at 10 and inputs at 8 and 12, the input at 12 makes it dirty.
            // With no inputs, it is clean.
            foreach (var input in rule.GetTimeStampedInterests())
            {
                if (input.LastModified > rule.LastModified)
                    return true;
            }

            return false;
        }

        //--------------------------------------------------------------------------------------------------
        // Manual
        //--------------------------------------------------------------------------------------------------
        private bool CheckAndAdd(IRule impactedRule, ObjectChangeInfo chgDescr, DependencyCycleInfo info,
            RuleEvaluatorFilter ruleFilter, CheckStopProcessingRule checkStop, int waveCount)
        {
            // Decides whether a rule impacted by a change gets queued. It returns false only for
            // the circular-dependency test; every skip returns true so the caller goes on with
            // other rules. A rule already queued absorbs the change into its existing root instead
            // of gaining a second one.
            try
            {
                if (RuleManager.Logger.IsDebugEnabled)
                {
                    RuleManager.Logger.Indent();
                    RuleManager.Logger.LogObject(">>> START CHECKING RULE: ", impactedRule);
                }

                bool checkRule = true;

                // The cycle check applies only to a rule that is itself the changed object, for
                // changes on relationships (embedded ones included), in synchronous mode without a
                // stop callback.
                if (ObjectSpace.CurrentTransactionState.Mode == TransactionMode.Synchrone
                    && impactedRule == chgDescr.CLRObject
                    && chgDescr.IsOnRelationshipEvenEmbedded
                    && checkStop == null
                    && m_manager.CheckCircularDependency(ObjectSpace, impactedRule))
                {
                    return false;
                }

                // The skip checks below only clear checkRule. All of them run, including the state
                // change for Resolve, before the decision is taken.
                if (impactedRule.RuleState == RuleState.Deactivate)
                {
                    RuleManager.Logger.debug("THE RULE IS DEACTIVATED");
                    checkRule = false;
                }

                if (!impactedRule.EvaluateWhenReadOnly && ObjectSpace.IsReadOnly(impactedRule))
                {
                    RuleManager.Logger.debug("[SKIP] THE RULE IS READONLY");
                    checkRule = false;
                }

                // A rule in Resolve state, or any rule in the first wave of deferred resolution,
                // is subject to the dirtiness test.
                if ((impactedRule.RuleState == RuleState.Resolve) ||
                    ((info.Mode == DependencyCycleInfo.ProcessingMode.ResolveDeferred) && (waveCount == 1)))
                {
                    // Side effect: a Resolve rule becomes Activate even when it ends up skipped.
                    if (impactedRule.RuleState == RuleState.Resolve)
                        impactedRule.RuleState = RuleState.Activate;

                    // Synchronizable rules with no input newer than their last modification are
                    // skipped. Rules that are not synchronizable pass this test.
                    if (impactedRule.AsSynchronizable != null && !NeedsUpdate(impactedRule.AsSynchronizable))
                    {
                        RuleManager.Logger.debug("[SKIP] THE RULE IS NOT DIRTY", impactedRule);
                        checkRule = false;
                    }
                }

                // A rule still in the selection from the previous wave is not queued by this
                // wave's changes.
                if (WasOneOfLastActions(impactedRule))
                {
                    RuleManager.Logger.debug("[SKIP] THE RULE WAS ONE OF THE LAST ACTIONS");
                    checkRule = false;
                }

                if (!checkRule)
                {
                    return true;                                                 // On reste dans l'espoir de trouver une regle concernée
                }

                // The constructor reuses or creates the shared node for this rule, so comparing
                // ActionNode references below identifies an existing root for the same rule.
                ActionNodeRoot actionNode = new ActionNodeRoot(chgDescr, impactedRule, this, info);

                bool alreadyPresent = false;
                // Loop on all nodes of the actionList
                foreach (ActionNodeRoot item in m_actionList.Values)
                {
                    //  Already a node pertaining to the same actionNodeRoot
                    if (item.ActionNode == actionNode.ActionNode)
                    {
                        alreadyPresent = true;
                        // The change joins the existing root, and a change already recorded there
                        // is ignored.
                        item.AddChange(chgDescr, info, ruleFilter);
                        break;
                    }
                }

                if (alreadyPresent)
                {
                    RuleManager.Logger.debug("[SKIP] THE SAME ACTION IS ALREADY IN THE LIST OF ACTIONS");
                    return true;
                }

                // Deferred status is set first, then candidacy for the recorded change is
                // computed.
                actionNode.SetDeferredSatus(info.Mode, ruleFilter);

                ActionNode.CandidateStatus status = actionNode.Initialize(info, ruleFilter);

                // Only a root whose candidate status reports an impact is queued, keyed by its
                // rule's object key.
                if (status.HasImpact)
                {
                    RuleManager.Logger.debug("ADD THE ACTION WITH ITS GRAPH FOR CHANGE => {0}", chgDescr);
                    if (RuleManager.Logger.IsDebugEnabled)
                        actionNode.Log();

                    this.m_actionList.Add(actionNode);
                }
                else
                {
                    // Releases the null-parent link taken by the constructor, which drops the node
                    // from the shared map unless other parents still reference it.
                    actionNode.Dispose();
                    RuleManager.Logger.debug("[SKIP] NO CHILDREN");
                }
            }
            finally
            {
                RuleManager.Logger.debug("<<< END CHECKING RULE");
                RuleManager.Logger.Unindent();
            }

            return true;
        }

        //==================================================================================================
        // ActionList::ActionNodeRoot
        //==================================================================================================
        private class ActionNodeRoot
        {
            /// <summary>
            /// Changes that queued this root, each with the transaction mode current when it was
            /// recorded. PurgeDynamicChanges relies on that mode.
            /// </summary>
            private Dictionary<ObjectChangeInfo, TransactionMode> m_changes;
            /// <summary>
            /// Shared node for the rule, obtained from GetOrCreateActionNode with a null parent.
            /// </summary>
            private ActionNode m_actionNode;
            private ActionList m_actionList;
            /// <summary>
            /// Upstream queued rule found by the last backward scan, reused while that rule stays
            /// queued.
            /// </summary>
            private ObjectKey m_lastFoundKey;

            //--------------------------------------------------------------------------------------------------
            //
            //--------------------------------------------------------------------------------------------------
            private IObjectTracker ObjectSpace
            {
                get { return m_actionList.Manager.ObjectSpace; }
            }

            //--------------------------------------------------------------------------------------------------
            //
            //--------------------------------------------------------------------------------------------------
            public bool IsSame(IRule rule)
            {
                // Compares by reference, not by object key.
                return this.Rule == rule;
            }

            //--------------------------------------------------------------------------------------------------
            //
            //--------------------------------------------------------------------------------------------------
            public ObjectKey ObjectKey
            {
                get
                {
                    // Computed on each access from the object space, not cached.
                    return ObjectSpace.GetObjectKey(m_actionNode.Rule);
                }
            }

            //--------------------------------------------------------------------------------------------------
            //
            //--------------------------------------------------------------------------------------------------
            public ObjectKey LastFoundKey
            {
                get { return m_lastFoundKey; }
                set { m_lastFoundKey = value; }
            }

            //--------------------------------------------------------------------------------------------------
            //
            //--------------------------------------------------------------------------------------------------
            public ActionNodeRoot(ObjectChangeInfo change, IRule rule, ActionList manager, DependencyCycleInfo info)
            {
                m_actionList = manager;
                m_changes = new Dictionary<ObjectChangeInfo, TransactionMode>();
                // The first change is recorded with the mode of the transaction current at
                // construction.
                m_changes.Add (change, manager.ObjectSpace.CurrentTransactionState.Mode);
                m_actionNode = manager.GetOrCreateActionNode (null, manager.ObjectSpace, rule, info);
            }

            //--------------------------------------------------------------------------------------------------
            //
            //--------------------------------------------------------------------------------------------------
            public void AddChange(ObjectChangeInfo change, DependencyCycleInfo info, RuleEvaluatorFilter ruleFilter)
            {
                // A change already recorded keeps its original mode.
                if (!m_changes.ContainsKey(change))
                    m_changes.Add(change, ObjectSpace.CurrentTransactionState.Mode);
            }

            //--------------------------------------------------------------------------------------------------
            //
            //--------------------------------------------------------------------------------------------------
            public bool PurgeChangesOnDeletedObjects (IEnumerable<ObjectChangeInfo> changes)
            {
                // Object is already deleted
                if (!ObjectSpace.IsTracked (m_actionNode.Rule))
                    return true;

                // Returns true when the root should be discarded: either its rule is no longer
                // tracked, or removing every change on the same instance as a deleted object
                // leaves none.
                List<ObjectChangeInfo> toRemove = new List<ObjectChangeInfo>();
                foreach (var delChange in changes)
                {
                    if (delChange.Action != Bentley.EC.Persistence.ChangeSetElementState.Delete)
                        continue;

                    // We check for relationship reference inside object. So the action node rules 
                    // are already delete. So we can remove all processed changes
                    foreach (var chgDescr in m_changes.Keys)
                    {
                        // Matched by object reference, comparing the CLR instances of the deleted
                        // object and the recorded change.
                        if (delChange.CLRObject == chgDescr.CLRObject)
                            toRemove.Add(chgDescr);
                    }
                }

                foreach (var change in toRemove)
                    m_changes.Remove(change);
                
                return m_changes.Count == 0;
            }

            //--------------------------------------------------------------------------------------------------
            //
            //--------------------------------------------------------------------------------------------------
            public bool PurgeDynamicChanges ()
            {
                // Object is already deleted
                if (!ObjectSpace.IsTracked (m_actionNode.Rule))
                    return true;

                List<ObjectChangeInfo> toRemove = new List<ObjectChangeInfo>();
                // Then we purge all dynamic changes
                foreach (var kv in m_changes)
                {
                    // Only changes recorded in Dynamic mode are dropped; the others stay.
                    if (kv.Value == TransactionMode.Dynamic)
                    {
                        toRemove.Add(kv.Key);
                    }
                }

                foreach (var change in toRemove)
                    m_changes.Remove (change);

                // An empty change set tells the caller to remove the root.
                return m_changes.Count == 0;
            }

            //--------------------------------------------------------------------------------------------------
            //
            //--------------------------------------------------------------------------------------------------
            public ActionNode.CandidateStatus GenerateChildren(DependencyCycleInfo info, RuleEvaluatorFilter ruleFilter)
            {
                // Levels are reset before candidacy is recomputed. Children are generated only for
                // a candidate, but the status is returned either way.
                m_actionNode.ResetLevel();
                ActionNode.CandidateStatus candidateStatus = m_actionNode.IsCandidateForEvaluation(m_changes.Keys, info.Mode);
                if (candidateStatus.IsCandidate)
                    m_actionNode.GenerateChildren(info, m_changes.Keys, ruleFilter);

                return candidateStatus;
            }

            //--------------------------------------------------------------------------------------------------
            //
            //--------------------------------------------------------------------------------------------------
            public ActionNode.CandidateStatus Initialize(DependencyCycleInfo info, RuleEvaluatorFilter ruleFilter)
            {
                // Computes candidacy from the recorded changes and the processing mode, without
                // building children.
                ActionNode.CandidateStatus candidateStatus = m_actionNode.IsCandidateForEvaluation(this.m_changes.Keys, info.Mode);

                return candidateStatus;
            }

            //--------------------------------------------------------------------------------------------------
            //
            //--------------------------------------------------------------------------------------------------
            public void ClearChildren()
            {
                // Drops the node's child graph, which GenerateChildren rebuilds.
                m_actionNode.ClearChildren();
            }

            //--------------------------------------------------------------------------------------------------
            //
            //--------------------------------------------------------------------------------------------------
            public bool SetDeferredSatus(DependencyCycleInfo.ProcessingMode mode, RuleEvaluatorFilter ruleFilter)
            {
                // Delegates to the node. GetCurrentActionList uses the return value to exclude a
                // root.
                return m_actionNode.SetDeferredSatus(mode, ruleFilter);
            }

            //--------------------------------------------------------------------------------------------------
            //
            //--------------------------------------------------------------------------------------------------
            public ActionNodeProcessResult Process(IRuleEvaluationLogger logger, DependencyCycleInfo transactionInfo,
                CheckStopProcessingRule checkStop, int waveCount)
            {
                // These defaults apply when the rule is deactivated: status Ok and nothing to
                // synchronize.
                RuleProcessingStatus status = RuleProcessingStatus.Ok;
                bool synchronized = false;

                IRule rule = this.Rule;
                ActionNodeProcessResult retValue = new ActionNodeProcessResult();
                if (rule.RuleState != RuleState.Deactivate)
                {
                    try
                    {
                        // Model rules are evaluated with all recorded changes. Other rules are
                        // cast to GraphicRule and evaluated by the manager.
                        IModelRule modelRule = rule as IModelRule;
                        if (modelRule != null)
                        {
                            RuleEvaluationReport report = modelRule.Evaluate(ObjectSpace,
                                this.m_changes.Keys, transactionInfo);

                            // Synchronization depends on the evaluation report alone, even if
                            // checkStop later turns the status into CheckStopped.
                            if (report.RuleProcessingStatus == RuleProcessingStatus.Ok)
                                synchronized = true;

                            // The stop callback receives the rule, its impact on targets for these
                            // changes, the changes and the wave number. Returning true overrides
                            // the report status.
                            if (checkStop != null &&
                                checkStop(rule, m_actionList.Manager.GetImpactOnTargets(rule, m_changes.Keys),
                                            m_changes.Keys, waveCount))
                            {
                                status = RuleProcessingStatus.CheckStopped;
                            }
                            else
                            {
                                status = report.RuleProcessingStatus;
                            }
                        }
                        else
                        {
                            // For rules that are not model rules, the returned status stays Ok;
                            // only the synchronization flag depends on the result.
                            GraphicRule gRule = rule as GraphicRule;
                            if (m_actionList.Manager.EvaluateGraphicRule (gRule).RuleProcessingStatus == RuleProcessingStatus.Ok)
                                synchronized = true;
                        }
                    }
                    catch (Exception x)
                    {
                        // The exception is wrapped with the original as its inner exception and
                        // rethrown, so the caller gets no status from this call.
                        status = RuleProcessingStatus.ExceptionEncountered;
                        throw new Exception("Error in Rule Evaluation", x);
                    }
                }

                retValue.Status = status;
                retValue.ToSynchronize = synchronized;

                return retValue;
            }

            //--------------------------------------------------------------------------------------------------
            //
            //--------------------------------------------------------------------------------------------------
            public bool IsDeferred
            {
                get
                {
                    // Delegated to the shared node, so every root on the same node reports the
                    // same value.
                    return this.m_actionNode.IsDeferred;
                }
            }

            //--------------------------------------------------------------------------------------------------
            //
            //--------------------------------------------------------------------------------------------------
            public IRule Rule
            {
                get { return this.m_actionNode.Rule; }
            }

            //--------------------------------------------------------------------------------------------------
            //
            //--------------------------------------------------------------------------------------------------
            public ActionNode ActionNode
            {
                get { return m_actionNode; }
            }

            //--------------------------------------------------------------------------------------------------
            //
            //--------------------------------------------------------------------------------------------------
            public void Log()
            {
                m_actionNode.Log();
            }

            public void Log(string message)
            {
                m_actionNode.Log(message);
            }

            //--------------------------------------------------------------------------------------------------
            //
            //--------------------------------------------------------------------------------------------------
            public bool IsReferencedInOtherGraph
            {
                get
                {
                    return this.m_actionNode.IsReferencedInOtherGraph;
                }
            }

            //--------------------------------------------------------------------------------------------------
            //
            //--------------------------------------------------------------------------------------------------
            public void Dispose()
            {
                // Detaches the null-parent link this root created. The node leaves the shared map
                // once no parent remains.
                m_actionList.DisposeActionNode(m_actionNode, null);
            }
        }

        //==================================================================================================
        // ActionList::ActionListHolder
        //==================================================================================================
        private class ActionListHolder : IDictionary<ObjectKey, ActionNodeRoot>
        {
            private RuleManager m_manager;
            /// <summary>
            /// Queued roots by rule object key. The holder's own Add, Remove and Clear keep node
            /// disposal in step with removal. The explicit IDictionary and ICollection members act
            /// on this dictionary directly, without disposing.
            /// </summary>
            private IDictionary<ObjectKey, ActionNodeRoot> m_innerList = new Dictionary<ObjectKey, ActionNodeRoot>();
            private IDictionary<ObjectKey, ActionNodeRoot> m_innerGraphicNodeList = new Dictionary<ObjectKey, ActionNodeRoot>();
            public ActionListHolder(RuleManager manager)
            {
                m_manager = manager;
            }

            /// <summary>
            /// Disposes the root's node before removing the entry. The key must be present, since
            /// the indexer throws KeyNotFoundException otherwise.
            /// </summary>
            public void Remove(ObjectKey key)
            {
                m_innerList[key].Dispose();
                m_innerList.Remove(key);
            }

            public bool ContainsKey(ObjectKey key)
            {
                return m_innerList.ContainsKey(key);
            }

            public IEnumerable<ActionNodeRoot> Values
            {
                get { return m_innerList.Values; }
            }

            public int Count
            {
                get { return m_innerList.Count; }
            }

            /// <summary>
            /// keepDeferred leaves deferred roots in place. Keys are copied first because Remove
            /// changes the dictionary.
            /// </summary>
            public void Clear(bool keepDeferred)
            {
                foreach (ObjectKey key in new List<ObjectKey>(m_innerList.Keys))
                {
                    ActionNodeRoot node = m_innerList[key];
                    if (keepDeferred && node.ActionNode.IsDeferred)
                        continue;

                    Remove(key);
                }
            }

            /// <summary>
            /// Keyed by the node's rule key. Dictionary.Add throws if a root for that rule is
            /// already queued, which CheckAndAdd avoids by merging the change into the existing
            /// root.
            /// </summary>
            public void Add(ActionNodeRoot node)
            {
                m_innerList.Add(node.ObjectKey, node);
            }

            public void Log(String indent, ILogger log)
            {
                foreach (KeyValuePair<ObjectKey, ActionNodeRoot> item in m_innerList)
                {
                    item.Value.Log();
                }
            }

            /// <summary>
            /// foreach over the holder in ActionList uses this enumerator, so the inner dictionary
            /// must not change during such loops.
            /// </summary>
            IEnumerator<KeyValuePair<ObjectKey, ActionNodeRoot>> IEnumerable<KeyValuePair<ObjectKey, ActionNodeRoot>>.GetEnumerator()
            {
                return m_innerList.GetEnumerator();
            }

            IEnumerator IEnumerable.GetEnumerator()
            {
                return m_innerList.GetEnumerator();
            }

            void IDictionary<ObjectKey, ActionNodeRoot>.Add(ObjectKey key, ActionNodeRoot value)
            {
                m_innerList.Add(key, value);
            }

            bool IDictionary<ObjectKey, ActionNodeRoot>.ContainsKey(ObjectKey key)
            {
                return m_innerList.ContainsKey(key);
            }

            ICollection<ObjectKey> IDictionary<ObjectKey, ActionNodeRoot>.Keys
            {
                get { return m_innerList.Keys; }
            }

            /// <summary>
            /// This explicit Remove does not dispose the node, unlike the public Remove.
            /// </summary>
            bool IDictionary<ObjectKey, ActionNodeRoot>.Remove(ObjectKey key)
            {
                return m_innerList.Remove(key);
            }

            bool IDictionary<ObjectKey, ActionNodeRoot>.TryGetValue(ObjectKey key, out ActionNodeRoot value)
            {
                return m_innerList.TryGetValue(key, out value);
            }

            ICollection<ActionNodeRoot> IDictionary<ObjectKey, ActionNodeRoot>.Values
            {
                get { return m_innerList.Values; }
            }

            ActionNodeRoot IDictionary<ObjectKey, ActionNodeRoot>.this[ObjectKey key]
            {
                get
                {
                    return m_innerList[key];
                }
                set
                {
                    m_innerList[key] = value;
                }
            }

            void ICollection<KeyValuePair<ObjectKey, ActionNodeRoot>>.Add(KeyValuePair<ObjectKey, ActionNodeRoot> item)
            {
                m_innerList.Add(item);
            }

            void ICollection<KeyValuePair<ObjectKey, ActionNodeRoot>>.Clear()
            {
                m_innerList.Clear();
            }

            bool ICollection<KeyValuePair<ObjectKey, ActionNodeRoot>>.Contains(KeyValuePair<ObjectKey, ActionNodeRoot> item)
            {
                return m_innerList.Contains(item);
            }

            void ICollection<KeyValuePair<ObjectKey, ActionNodeRoot>>.CopyTo(KeyValuePair<ObjectKey, ActionNodeRoot>[] array, int arrayIndex)
            {
                m_innerList.CopyTo(array, arrayIndex);
            }

            int ICollection<KeyValuePair<ObjectKey, ActionNodeRoot>>.Count
            {
                get { return m_innerList.Count; }
            }

            bool ICollection<KeyValuePair<ObjectKey, ActionNodeRoot>>.IsReadOnly
            {
                get { return m_innerList.IsReadOnly; }
            }

            bool ICollection<KeyValuePair<ObjectKey, ActionNodeRoot>>.Remove(KeyValuePair<ObjectKey, ActionNodeRoot> item)
            {
                return m_innerList.Remove(item);
            }
        }

        //==================================================================================================
        // ActionList::RootScanningResult
        //==================================================================================================
        private class RootScanningResult
        {
            /// <summary>
            /// Outcomes of a backward scan. Found is 0, which is also the value of an unset
            /// RuleVisitReport status.
            /// </summary>
            public enum ScanningStatus
            {
                Found = 0,
                NotFound = 1,
                Unresolved = 2,
                NotDeepEnough = 3
            }

            ScanningStatus m_status;
            /// <summary>
            /// Set only by the Found constructor, and null for the other statuses.
            /// </summary>
            ObjectKey m_foundKey;

            //--------------------------------------------------------------------------------------------------
            //
            //--------------------------------------------------------------------------------------------------
            public RootScanningResult(ScanningStatus status)
            {
                m_status = status;
            }

            //--------------------------------------------------------------------------------------------------
            //
            //--------------------------------------------------------------------------------------------------
            public RootScanningResult(ObjectKey foundKey)
            {
                m_status = ScanningStatus.Found;
                m_foundKey = foundKey;
            }

            //--------------------------------------------------------------------------------------------------
            //
            //--------------------------------------------------------------------------------------------------
            public ScanningStatus Status
            {
                get { return m_status; }
            }

            //--------------------------------------------------------------------------------------------------
            //
            //--------------------------------------------------------------------------------------------------
            public ObjectKey FoundKey
            {
                get { return m_foundKey; }
            }
        }
    }
}
