/*
 * A singleton rule processor that finds the rules linked to an object by walking its relationships
 * with a recursive gatherer, where each TypeIndex value selects which kinds of relationship the
 * walk may follow. On top of that walk it answers queries about which rules target or reference an
 * object. It also checks a rule for circular dependency, first by tracing upstream from the rule's
 * inputs with HasTargetInDependent and, when that gives no definite answer, by tracing downstream
 * from its outputs with ImpactRule. For wave processing, PreProcessDependencyCycle stores the
 * cycle info and filter and starts a fresh WaveSequence, so it must run before ProcessWave.
 * ProcessWave records each wave and hands it to an ActionList that is created lazily, and
 * PostProcessCommit persists new rules and drops that ActionList. The tracked object space and the
 * action list are shared state, and switching to another object space discards the action list.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using Bentley.Logging;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Schema;
using Bentley.EC.Persistence;
using Bentley.Exceptions;

namespace Bentley.RalmeNo.Objects.RuleManagement
{
	/// <summary>
	/// Concrete processor of Rules in RalmeNo.Objects DataModel.
	/// </summary>
	public class RuleManager : RuleProcessor
		{
		#region Private Data

		/// <summary>
		/// Built lazily by ProcessWave; set back to null when the object space changes, when that
		/// object space is disposed, and at the end of every PostProcessCommit, so each commit
		/// starts from a new plan.
		/// </summary>
		private ActionList			m_actionList;
        /// <summary>
        /// Tracker handed to the last ProcessWave; GetRuleImpactsOnObject, HasTargetInDependent and
        /// PostProcessCommit read it, so they need a wave to have been processed first.
        /// </summary>
        private IObjectTracker      m_objectSpace;
        /// <summary>
        /// Passed through to ActionList.ProcessWave on every wave; stays null until SetLogger is
        /// called.
        /// </summary>
        private IRuleEvaluationLogger m_logger;
        /// <summary>
        /// Set together with m_ruleFilter and m_waveSequence by PreProcessDependencyCycle;
        /// ProcessWave dereferences m_waveSequence, so it fails if no cycle has been prepared.
        /// </summary>
        private DependencyCycleInfo m_info;
        private WaveSequence        m_waveSequence;
        private RuleEvaluatorFilter m_ruleFilter;

        #endregion

        #region Properties
		/// <summary>
		/// One logger shared by every instance and by the static query helpers, which log through
		/// the Logger property.
		/// </summary>
		private static Bentley.RalmeNo.Logger s_logger = new Bentley.RalmeNo.Logger("Objects.RuleManagement");
        public static Bentley.RalmeNo.Logger Logger
            {
            get { return s_logger; }
            }
        #endregion

		#region Constructors

		/// <summary>
		/// Private, so the only instance comes from the Instance property.
		/// </summary>
		private RuleManager ()
			{
			}

        private static RuleManager s_instance;
        /// <summary>
        /// Created on the first read and reused afterwards, so all wave state lives in this single
        /// object.
        /// </summary>
        static public RuleManager Instance
            {
            get
                {
                if (s_instance == null)
                    s_instance = new RuleManager();
                return s_instance;
                }
            }
		#endregion

		#region Private methods and types

        /// <summary>
        /// Rules tied to the changed object through direct reference relationships; substitutes are
        /// not followed and read-only related objects are not excluded.
        /// </summary>
        internal IEnumerable<RuleReference> GetInterstedLinksNoSubstitute(ObjectChangeInfo change)
            {
            return GetInterstedLinksInternalNoSubstitute(change, false).Result;
            }
            
        /// <summary>
        /// Same walk as above, but the gatherer reports true from IsNotInterestByReadOnlyRelated.
        /// </summary>
        internal IEnumerable<RuleReference> GetInterstedLinksNoSubstituteForResolvedMode(ObjectChangeInfo change)
        {
            return GetInterstedLinksInternalNoSubstitute(change, true).Result;
        }

        /// <summary>
        /// Query entry used by the public GetRules methods: no root change, no presentation
        /// filtering, and allowSubstitute set to true, which makes the gatherer skip inverse
        /// change-substitute relations.
        /// </summary>
        private static RuleReferencesGatherer GetInterstedLinksInternal(Object obj, TypeIndex typeIndex)
            {
            return GetInterstedLinksInternal (obj, null, false, false, typeIndex, true, false);
			}

        private static RuleReferencesGatherer GetInterstedLinksInternalNoSubstitute(ObjectChangeInfo change, bool notInterestedByReadOnlyRelated)
            {
            // A change on a presentation or on a representation relationship counts as a surface
            // change; the gatherer then keeps only rules that declare interest in presentation
            // changes.
            bool isSurfaceChange = change.IsOnPresentation || change.IsOnRepresentationRelationshipEvenEmbedded;
            bool isDifferentForPresentationSynchronization = change.IsDifferentForPresentationSynchronization;
            return GetInterstedLinksInternal(change.CLRObject, change, isSurfaceChange, isDifferentForPresentationSynchronization, TypeIndex.ReferenceDirect, false, notInterestedByReadOnlyRelated);
            }

        private static RuleReferencesGatherer GetInterstedLinksInternal(Object obj, ObjectChangeInfo rootChange, 
            bool isRepresentationChange, bool isDifferentForPresentationSynchronization, Object substitute, bool isTarget, TypeIndex typeIndex, 
            DirectedRelationship sourceRelation, bool isPresentation, bool allowSubstitute, bool notInteresredByReadOnlyRelated)
            {
			// When the start object is itself a rule other than the changed object, only forwarder
			// relationships are followed from it, just as the gatherer does below every rule it
			// reaches.
			IRule r = obj as IRule;
			if (r != null)
				{
				if (rootChange == null || (rootChange.CLRObject != r))
					typeIndex = TypeIndex.ForwarderOnly;
				}

            // The walk runs inside the gatherer's constructor, so Result is complete as soon as
            // this returns.
            return new RuleReferencesGatherer(new MyDependentObjectsFilter(), obj, rootChange, 
                isRepresentationChange, isDifferentForPresentationSynchronization, substitute, isTarget, typeIndex, sourceRelation, isPresentation, allowSubstitute, notInteresredByReadOnlyRelated);
            }

        private static RuleReferencesGatherer GetInterstedLinksInternal(Object obj, ObjectChangeInfo rootChange, 
            bool isRepresentationChange, bool isDifferentForPresentationSynchronization, TypeIndex typeIndex, bool allowSubstitute, bool notInterestedByReadOnlyRelated)
            {
            // Starts a walk from the root with no substitute, not yet on a target path, with no
            // incoming relation and outside any presentation branch.
            return GetInterstedLinksInternal(obj, rootChange, isRepresentationChange, isDifferentForPresentationSynchronization, null, false, typeIndex, null, false, allowSubstitute, notInterestedByReadOnlyRelated);
            }

        // retrieves all ECInstances that may contain a reference to the specified object.
        // some of the returned ECInstances may be doing more than a reference, but if they are referencing the object,
        // they appear in the results.
        // The result could be used to detect if changed an ECInstance impacts a Rule, or
        // if more than one Rule depends on the ECInstance.

        internal IEnumerable<RuleImpactOnObject> GetRuleImpactsOnObject (Object obj)
			{
            // Being an iterator, nothing here runs, including this trace, until the caller
            // enumerates. For each rule that targets obj, it lists that rule's non-read-only
            // targets plus their parent changes and yields those that land on obj or on the
            // substitute found during the walk.
            if (Logger.IsTraceEnabled)
                Logger.LogObject ("GetRuleImpactsOnObject START: ", obj);

            foreach (RuleReference rule in GetRuleReferencesAffectingObject(obj))
				{
                if (Logger.IsDebugEnabled)
                    {
                    Logger.LogObject("    RuleAffectingObject", rule.Rule);
                    Logger.LogObject("    Substitute", rule.Substitute);
                    }
                foreach (ChangeImpact impact in GetImpactOnTargetsWithParent(m_objectSpace, rule.Rule, false))
					{
					ObjectChangeInfo change = impact.CHG;
                    if (Logger.IsTraceEnabled)
                        Logger.LogObject ("        ImpactOnTargets", change.CLRObject);

                    // Matching the substitute as well lets a rule that writes to a change
                    // substitute of obj count as impacting obj.
                    if (change.CLRObject == obj || change.CLRObject == rule.Substitute)
						{
                        if (Logger.IsTraceEnabled)
                            Logger.Log ("            TARGET FOUND");
						RuleImpactOnObject r = new RuleImpactOnObject ();
						r.Rule = rule.Rule;
						r.Change = change; 
						yield return r;
						}
					}
				}
			}

        private static IEnumerable<RuleReference> GetRuleReferencesAffectingObject (Object obj)
            {
            // A Target walk with allowSubstitute false makes the gatherer's isSource true, so
            // inverse change-substitute relations are followed and the object reached through them
            // is recorded as RuleReference.Substitute.
            IEnumerable<RuleReference> dependencies = GetInterstedLinksInternal(obj, null, false, false, TypeIndex.Target, false, false).Result;
            foreach (RuleReference r in dependencies)
                {
                if (r.IsTarget)
                    yield return r;
                }
            }

        public static IEnumerable<IRule> GetRulesAffectingObject (Object obj)
			{
			// Goes through the allowSubstitute=true helper, so unlike
			// GetRuleReferencesAffectingObject, inverse change-substitute relations are not
			// crossed; only references flagged as targets are yielded.
			IEnumerable<RuleReference> dependencies = GetInterstedLinksInternal(obj, TypeIndex.Target).Result;
			foreach (RuleReference r in dependencies)
				{
				if (r.IsTarget)
					yield return r.Rule;
				}
			}

        public static IEnumerable<IRule> GetRulesReferencingObject (Object obj)
			{
			// Reference is the widest relation set and both target and non-target references are
			// yielded; the gatherer's list is not deduplicated, so a rule found along two paths
			// appears twice.
			IEnumerable<RuleReference> dependencies = GetInterstedLinksInternal(obj, TypeIndex.Reference).Result;
			foreach (RuleReference r in dependencies)
					yield return r.Rule;
			}

        public static IEnumerable<IRule> GetRulesReferencingObjectStrict(Object obj)
            {
            IEnumerable<RuleReference> dependencies = GetInterstedLinksInternal(obj, TypeIndex.Reference).Result;
            foreach (RuleReference r in dependencies)
                {
                // Same walk as GetRulesReferencingObject, keeping only references that are not
                // targets.
                if (!r.IsTarget)
                    yield return r.Rule;
                }
            }

        public static IEnumerable<IRule> GetRulesReferencingObjectDirect(Object obj)
			{
            // ReferenceDirect follows the same relations as Reference except hierarchy
            // relationships.
            IEnumerable<RuleReference> dependencies = GetInterstedLinksInternal(obj, TypeIndex.ReferenceDirect).Result;
			foreach (RuleReference r in dependencies)
					yield return r.Rule;
			}

        public static IEnumerable<IRule> GetRulesReferencingObjectMandatoryReference(Object obj)
            {
            // Follows forwarders plus mandatory dependency relations that are not dependency
            // targets.
            IEnumerable<RuleReference> dependencies = GetInterstedLinksInternal(obj, TypeIndex.ReferenceMandatory).Result;
            foreach (RuleReference r in dependencies)
                yield return r.Rule;
            }

        /// <summary>
        /// Yields every rule that references the changed object and has an impact from chg. It then
        /// goes through each parent change: a parent that is itself a rule is yielded with no
        /// HasImpact check, followed by the rules referencing that parent that have an impact from
        /// the parent change. The same rule can be yielded more than once.
        /// </summary>
        private static IEnumerable<IRule> GetRulesInterestedByChange (IObjectTracker objectSpace, ObjectChangeInfo chg)
			{
            if (Logger.IsTraceEnabled)
                {
                Logger.Indent();
                Logger.Log ("GetRulesInterestedByChange : {0}", chg.ToString());
                }

			foreach (IRule r in GetRulesReferencingObject (chg.CLRObject))
				{
                if (Logger.IsTraceEnabled)
                    {
                    // These lookups only feed the trace message and run only when tracing is on.
                    IECClass cls = objectSpace.GetECClass (r.GetType());
                    String instanceId = objectSpace.GetHWInstance(objectSpace.GetObjectKey(r)).InstanceId;
                    Logger.Log ("   GetRulesReferencingObject [{0}/{1}]", cls.Name, instanceId);
                    }
				if (r.HasImpact (chg))
					yield return r;
				}

            if (Logger.IsTraceEnabled)
                Logger.Log("Start GetParentsChangeInfos");

			foreach (ObjectChangeInfo chgInfo in objectSpace.GetParentsChangeInfos (chg))
				{
                if (chgInfo.CLRObject is IRule)
                    {
                    if (Logger.IsTraceEnabled)
                        {
                        IECClass cls = objectSpace.GetECClass(chgInfo.CLRObject.GetType());
                        String instanceId = objectSpace.GetHWInstance(objectSpace.GetObjectKey(chgInfo.CLRObject)).InstanceId;
                        Logger.Log("   ParentsChangeInfos [{0}/{1}]", cls.Name, instanceId);
                        }
					yield return chgInfo.CLRObject as IRule;
                    }
                
                // The Indent here and the Unindent below are both guarded by the same flag, so
                // they stay balanced for each parent change.
                if (Logger.IsTraceEnabled)
                    Logger.Indent();

                foreach (IRule r in GetRulesReferencingObject(chgInfo.CLRObject))
					{
					if (Logger.IsTraceEnabled)
						{
						IECClass cls = objectSpace.GetECClass (r.GetType());
						String instanceId = objectSpace.GetHWInstance (objectSpace.GetObjectKey (r)).InstanceId;
						Logger.Log ("   GetRulesReferencingObject [{0}/{1}]", cls.Name, instanceId);
						}
					if (r.HasImpact (chgInfo))
						yield return r;
					}
                
                if (Logger.IsTraceEnabled)
                    Logger.Unindent ();
				}

            if (Logger.IsTraceEnabled)
                {
				Logger.Log ("End of GetRulesInterestedByChange");
				Logger.Unindent ();
				}
			}

		/// <summary>
		/// Each value is the index of one relation category in
		/// MyDependentObjectsFilter.CheckRelation; Max is not a category but the count reported as
		/// RelationTypeCount.
		/// </summary>
		private enum TypeIndex
			{
			Reference,
			Target,
			ForwarderOnly,
            ReferenceDirect,
            ReferenceMandatory,
            Max
			}
			
		// ECHelpers.ChildRelationships. contains only relationship that typically associates a Child typically under the represent relationship.
		// This is dependency calculation for rules, forwards MUST have the rel on this list for evaluation (at least to propagate homomorphic relationship).
		private class MyDependentObjectsFilter : DependentObjectsFilter
			{
			public MyDependentObjectsFilter ()
				{
				}

            public override int RelationTypeCount
				{
                // Max is 5, so indices 0 through 4 are valid categories.
                get { return (int)TypeIndex.Max; }
				}

			/// <summary>
			/// Returns true only if the relation belongs to the category; an index with no case,
			/// such as Max, always gives false.
			/// </summary>
			public override bool CheckRelation (DirectedRelationship relation, int relationTypeIndex)
				{
				switch ((TypeIndex)relationTypeIndex)
					{
					case TypeIndex.Target:
						if (relation.IsDependencyTarget() || relation.IsSelectedPropagationDependencyTarget() || relation.IsSelectedDependencyTarget())
							return true;
						break;
					case TypeIndex.Reference:
						// Change-substitute relations are accepted in both directions; the inverse
						// is checked by building it with ConstructInverse.
						if (relation.IsChangeSubstitute() || relation.ConstructInverse().IsChangeSubstitute() || relation.IsDependencyTarget() || 
                            relation.IsSelectedPropagationDependencyTarget() || relation.IsSelectedDependencyTarget() || relation.IsDependency() || 
                            relation.IsDependencyForwarder() || relation.IsDependencyHierarchy() || relation.IsDependencyPresentation())
							return true;
						break;

                    case TypeIndex.ReferenceDirect:
                        if (relation.IsChangeSubstitute() || relation.ConstructInverse().IsChangeSubstitute() || relation.IsDependencyTarget() || 
                            relation.IsSelectedPropagationDependencyTarget() || relation.IsSelectedDependencyTarget() || relation.IsDependency() || 
                            relation.IsDependencyForwarder() || relation.IsDependencyPresentation())
                            return true;
                        break;

                    case TypeIndex.ForwarderOnly:
						if (relation.IsDependencyForwarder())
							return true;
						break;

                    case TypeIndex.ReferenceMandatory:
                        if (relation.IsDependencyForwarder())
                            return true;
                        // A dependency counts here only when it is mandatory and not also a
                        // dependency target.
                        if (!relation.IsDependencyTarget() && relation.IsDependency() && relation.IsMandatory())
                            return true;
                        break;
                    }
				return false;
				}
			}

        /// <summary>
        /// Walks outward from one object; for each related object it accepts, it may record a
        /// RuleReference and then builds a child gatherer rooted at that object, appending the
        /// child's results to its own.
        /// </summary>
        private class RuleReferencesGatherer : DependentObjectsGatherer
            {
			/// <summary>
			/// Filled during construction and through the OnRelatedObject override; child results
			/// are appended after each object's own entry, so the order is depth-first.
			/// </summary>
			private List<RuleReference> m_result = new List<RuleReference> ();
            private Object m_currentObject;
			private ObjectChangeInfo m_rootChange;
            private DependentObjectsFilter m_filter;
            /// <summary>
            /// True once the path from the root has crossed a dependency-target relation; inherited
            /// by every child gatherer.
            /// </summary>
            private bool m_isTarget;
			private TypeIndex m_relationTypeIndex;
			private bool m_isPresentation;
            private bool m_allowSubstitute;
			private bool m_repChange;
			private bool m_forPresentationSynchronizationChange;
			/// <summary>
			/// Inherited from the parent and replaced when an inverse change-substitute relation is
			/// crossed; because the field itself changes, later related objects handled by this
			/// same gatherer carry the new substitute too.
			/// </summary>
			private Object m_substitute;
			/// <summary>
			/// Relation through which this gatherer's object was reached; null for the root
			/// gatherer.
			/// </summary>
			private DirectedRelationship m_sourceRelation;
            private bool m_notInterestedByReadOnlyRelated;

            public RuleReferencesGatherer (DependentObjectsFilter filter, Object obj, ObjectChangeInfo rootChange, 
                bool repChange, bool forPresentationSynchronizationChange, Object substitute, bool isTarget, TypeIndex typeIndex, 
                DirectedRelationship sourceRelation, bool isPresentation, bool allowSubstitute, bool notIntrestedByReadOnlyRelated)
                {
                m_rootChange = rootChange;
                m_currentObject = obj;
                m_filter = filter;
                m_isTarget = isTarget;
				m_isPresentation = isPresentation;
                m_allowSubstitute = allowSubstitute;
				m_repChange = repChange;
				m_relationTypeIndex = typeIndex;
				m_substitute = substitute;
				m_sourceRelation = sourceRelation;
                m_notInterestedByReadOnlyRelated = notIntrestedByReadOnlyRelated;
				m_forPresentationSynchronizationChange = forPresentationSynchronizationChange;
				// Every field is assigned before this call because it is handed this gatherer,
				// whose overrides read those fields.
				RuleManager.Instance.GetDependentDelegate (obj, this);
                }

            public override DependentObjectsFilter Filter
				{
				get {return m_filter;}
				}

            public override bool IsNotInterestByReadOnlyRelated
                {
                get { return m_notInterestedByReadOnlyRelated; }
                }

            public override int RelationTypeIndex
                {
                get { return (int)m_relationTypeIndex; }
                }

            /// <summary>
            /// Applies the checks in order and returns early on the first one that fails; only an
            /// object that passes all of them is considered as a rule and recursed into.
            /// </summary>
            public override void OnRelatedObject(DirectedRelationship relation, ObjectAccessor objectKey)
                {
                bool isTarget = m_isTarget;

                // to make the target search work.
                if (m_sourceRelation != null && m_sourceRelation.IsSelectedPropagationDependencyTarget())
                    {
                    IEnumerable<DirectedRelationship> selectorRelationships;
                    if (!relation.IsSelectedDependencyTarget(out selectorRelationships))
                        return;

                    bool match = false;
					foreach (DirectedRelationship selRel in selectorRelationships)
						{
						if ((selRel.RelationshipClass == m_sourceRelation.RelationshipClass) &&
							selRel.RelatedDirection == m_sourceRelation.RelatedDirection)
							{
							match = true;
							break;
							}
						}

                    if (!match)
                        return;
                    
                    isTarget = true;
                    }

                // Once a path is a target path it stays one; otherwise a dependency-target
                // relation makes it one.
                if (!isTarget)
                    isTarget = relation.IsDependencyTarget();

                // Outside a Target walk, a target relation must also be a dependency to be kept;
                // for example, a Reference walk stops at a plain dependency-target relation.
                if (isTarget && (m_relationTypeIndex != TypeIndex.Target) && !relation.IsDependency())
                    return;
                    
                Boolean isPresentation = relation.IsDependencyPresentation();

                // Once the walk is inside a presentation branch, only further presentation
                // relations are followed.
                if (m_isPresentation && !isPresentation)
                    return;

				// Off a target path, forward change-substitute relations are crossed only when
				// substitutes are allowed.
				if (!isTarget && relation.IsChangeSubstitute() && !m_allowSubstitute)
                    return;

                Object obj = objectKey.CLRObject;

                // Inverse change-substitute relations are crossed only in Target walks with
                // substitutes disallowed, and the object reached becomes the substitute.
                bool isSource = !m_allowSubstitute && m_relationTypeIndex == TypeIndex.Target;
                if (relation.ConstructInverse().IsChangeSubstitute() && !isSource)
                    {
                    return;
                    }

				if (relation.ConstructInverse().IsChangeSubstitute())
					m_substitute = obj;

                IRule r = obj as IRule;
				if (r != null)
					{
					// A rule is recorded only if it accepts the kind of change being traced and,
					// when a root change exists, has an impact from it; the empty branch is the
					// skip case.
					if ((! m_repChange || r.IsInterestedByPresentationChanges) &&
						(! m_forPresentationSynchronizationChange || r.IsInterestedByChangeForPresentation))
						{
						if (m_rootChange != null && ! r.HasImpact (m_rootChange))
							{
							}
						else
							m_result.Add (new RuleReference (r, isTarget, m_substitute));
						}
					}

				// Below a rule, the walk continues only along forwarder relationships.
				TypeIndex relationTypeIndex = (r != null) ? TypeIndex.ForwarderOnly : m_relationTypeIndex;

                RuleReferencesGatherer refsGatherer = new RuleReferencesGatherer(m_filter, obj, m_rootChange, 
                    m_repChange, m_forPresentationSynchronizationChange, m_substitute, isTarget, relationTypeIndex, relation, isPresentation, m_allowSubstitute, m_notInterestedByReadOnlyRelated);
                m_result.AddRange (refsGatherer.Result);
            }

            public IEnumerable<RuleReference> Result
                {
                get {return m_result;}
                }
            }

		/// <summary>
		/// One change that a rule produces; CanBeReference comes from the rule's impact target and
		/// is false for parent changes.
		/// </summary>
		internal class ChangeImpact
			{
			public ObjectChangeInfo CHG;
            public Boolean CanBeReference;
			}

		/// <summary>
		/// HasTargetInDependent returns Yes or No when it reaches a definite answer and Undefined
		/// when it meets a rule with many interests.
		/// </summary>
		private enum DependentResult
			{
			No,
			Yes,
			Undefined,
			NotDeepEnough
			}

		/// <summary>
		/// Each impact target is yielded unless it is read-only and allowReadonly is false; the
		/// parent changes of every target are yielded whether or not the target itself was skipped.
		/// </summary>
		internal static IEnumerable<ChangeImpact> GetImpactOnTargetsWithParent (IObjectTracker objectTracker, IRule rule, Boolean allowReadonly)
			{
			foreach (RuleImpactOnTarget impactTarget in rule.GetImpactOnTargets())
				{
                if (allowReadonly || ! objectTracker.IsReadOnly(impactTarget.CLRObject))
                    {
    				ChangeImpact r = new ChangeImpact();
    				r.CHG = impactTarget.GetChangeInfo(objectTracker);
    				r.CanBeReference = impactTarget.CanBeReference;
    				yield return r;
                    }

				foreach (ObjectChangeInfo parentChange in objectTracker.GetParentsChangeInfos(impactTarget.GetChangeInfo(objectTracker)))
					{
					ChangeImpact parentImpact = new ChangeImpact();
					parentImpact.CHG = parentChange;
					parentImpact.CanBeReference = false;
					yield return parentImpact;
					}
				}
			}

		/// <summary>
		/// Traces downstream from chg. Phase one gathers the not-yet-visited rules impacted by chg
		/// and marks them visited. Phase two recurses into every target of each gathered rule,
		/// read-only ones included, and returns true once the origin rule is reached again. Because
		/// visitedRules is shared across the recursion, each rule is expanded at most once per
		/// check.
		/// </summary>
		private static Boolean ImpactRule (IObjectTracker objectSpace, ObjectChangeInfo chg, IRule rule, Boolean initialCall, ICollection<IRule> visitedRules)
			{
			Boolean found = false;

            if (Logger.IsTraceEnabled)
                {
                Logger.Indent ();
                Logger.Log ("ImpactRule : {0}", chg.ToString());
                }

            IEnumerable<IRule> rules = GetRulesInterestedByChange (objectSpace, chg);

            // Circular dependency is only detected AFTER gathering of all rules that can be impacted;
            // Gathering is complex because of Deterministic/Non Deterministic operations;
            // Doing an optimisation (looping inside while another loop is still working) results in a CRASH, because the object being dependent is deleted.
            // because the Dependency is done on the final, and not on the source...
            List<IRule> dependentRules = new List<IRule>();
            foreach (IRule r in rules)
                {
				if (r == null)
					continue;							// the object may have been deleted while the rule was matched.

                if (Logger.IsTraceEnabled)
                    {
                    IECClass cls = objectSpace.GetECClass(r.GetType());
                    String instanceId = objectSpace.GetHWInstance(objectSpace.GetObjectKey(r)).InstanceId;
                    Logger.Log("   Loop 1: Interested RULE [{0}/{1}]", cls.Name, instanceId);
                    }

                if (!r.HasImpact(chg))
                    continue;

				if (visitedRules.Contains(r))
					continue;

				visitedRules.Add (r);

                if (! initialCall && rule == r)					// the rule is the origin rule. We have found a circular dependency
                    {
                    if (Logger.IsTraceEnabled)
                        Logger.Log("   CIRCULAR DEPENDENCY");

                    found = true;
                    dependentRules.Clear();
                    break;
                    }

                dependentRules.Add(r);
                }
            // Runs only after phase one has finished collecting, so no rule is expanded while the
            // enumeration above is still live.
            foreach (IRule r in dependentRules)
                {
                if (Logger.IsTraceEnabled)
                    {
                    IECClass cls = objectSpace.GetECClass(r.GetType());
                    String instanceId = objectSpace.GetHWInstance(objectSpace.GetObjectKey(r)).InstanceId;
                    Logger.Log("   Loop 2: Interested RULE [{0}/{1}]", cls.Name, instanceId);
                    }

                IEnumerable<ObjectChangeInfo> impactTargets = GetImpactOnTargets(objectSpace, r, true);
                foreach (ObjectChangeInfo impact in impactTargets)
                    {
                    if (Object.ReferenceEquals (chg.CLRObject, impact.CLRObject))				// sic : reference/target must not be from same rule !!!, but be very carefull on isSubstitute ...
						continue;

                    if (ImpactRule(objectSpace, impact, rule, false, visitedRules))
                        {
                        found = true;
                        break;
                        }
                    }

                // Stops at the first cycle found; the remaining dependent rules are not explored.
                if (found)                  
                    break;
                }

            if (Logger.IsTraceEnabled)
                {
                Logger.Log ("Impact = [{0}]", found);
                Logger.Unindent ();
                }
			return found;
			}

		/// <summary>
		/// Only direct targets, with no parent changes, unlike GetImpactOnTargetsWithParent.
		/// </summary>
		internal static IEnumerable<ObjectChangeInfo> GetImpactOnTargets (IObjectTracker objectTracker, IRule rule, Boolean allowReadonly)
			{
			foreach (RuleImpactOnTarget impactTarget in rule.GetImpactOnTargets())
				{
                if (allowReadonly || !objectTracker.IsReadOnly(impactTarget.CLRObject))
                    yield return impactTarget.GetChangeInfo(objectTracker);
				}
			}

		/// <summary>
		/// Targets are computed by the rule from the given change events, and no read-only
		/// filtering is applied.
		/// </summary>
		internal static IEnumerable<ObjectChangeInfo> GetDynamicImpactOnTargets (IObjectTracker objectTracker, IDynamicRule rule, IEnumerable<ObjectChangeInfo> changeEvents)
			{
			foreach (RuleImpactOnTarget impactTarget in rule.GetDynamicImpactOnTargets (objectTracker, changeEvents))
				{
				yield return impactTarget.GetChangeInfo (objectTracker);
				}
			}

		internal static IEnumerable<ObjectChangeInfo> GetImpactOnTargets (IObjectTracker objectTracker, IRule rule)
			{
			return GetImpactOnTargets (objectTracker, rule, false);
			}

		/// <summary>
		/// A rule implementing IDynamicRule gets its targets from changeEvents; any other rule uses
		/// its static targets with read-only ones excluded.
		/// </summary>
		internal IEnumerable<ObjectChangeInfo> GetImpactOnTargets (IRule rule, IEnumerable<ObjectChangeInfo> changeEvents)
			{
			IDynamicRule dynamicRule = rule as IDynamicRule;
			if (dynamicRule != null)
				return GetDynamicImpactOnTargets (m_objectSpace, dynamicRule, changeEvents);

			return GetImpactOnTargets (m_objectSpace, rule);
			}

		/// <summary>
		/// Interests with a null referenced object are skipped.
		/// </summary>
		internal static IEnumerable<Object> GetObjectsOfInterest (IRule rule)
			{
			foreach (RuleInterestReference r in rule.GetInterests())
				{
				if (r.ReferencedObject != null)
					yield return r.ReferencedObject;
				}
			}

        /// <summary>
        /// Traces upstream from a rule's inputs, looking for one that depends on something the
        /// checked rule writes. Example: rule A writes X and reads O, and rule R reads X and writes
        /// O. For A's interest O, R writes O and A is impacted, so R is visited; R's interest X is
        /// in A's targets, so the result is Yes. When a definite answer is found it is returned at
        /// once.
        /// </summary>
        private DependentResult HasTargetInDependent (IRule rule, Boolean isCheckedRule, ICollection<IRule> visited, IDictionary<ObjectKey, List<ChangeImpact>> targets)
            {
            try
                {
                if (Logger.IsDebugEnabled)
                    {
                    Logger.Indent ();
                    ObjectKey key = m_objectSpace.GetObjectKey (rule);
                    Logger.Log ("HasTargetInDependent Rule [{0}, {1}]", rule.GetType().ToString(), key.ToString());
                    }

                visited.Add(rule);

                // The checked rule itself is always examined; only rules reached later return
                // Undefined when they can have many interests.
                if (!isCheckedRule)
                    {
                    if (rule.CanHaveManyInterests)
                        {
                        Logger.Log ("==> IS a MANY INTEREST Rule");
                        return DependentResult.Undefined;
                        }
                    }

                foreach (Object obj in GetObjectsOfInterest(rule))
                    {
                    ObjectKey targetKey = m_objectSpace.GetObjectKey (obj);
                    if (Logger.IsDebugEnabled)
                        Logger.Log ("ObjectOfInterest: [{0}, {1}]", obj.GetType().ToString(), targetKey.ToString());

                    if (targets.ContainsKey(targetKey))
                        {
                        if (Logger.IsDebugEnabled)
                            Logger.Log ("==> FOUND in ActionList [{0}, {1}]", obj.GetType().ToString(), targetKey.ToString());

						bool targetLeftToRight = false;				// References doesn't impacts on targets
						foreach (ChangeImpact impact in targets[targetKey])
							{
							// Only a non-reference write that this rule is impacted by counts as a
							// dependency.
							if (rule.HasImpact (impact.CHG) && !impact.CanBeReference)
								{
								targetLeftToRight = true;			// targets impacts these objects.
								break;
								}
							}

						if (targetLeftToRight)
                        {
                            if (Logger.IsDebugEnabled)
                                Logger.Log ("==> Dependency FOUND");

                            return DependentResult.Yes;				// return dependent only if this has an impact ...
                        }
                    }
                  
                    // Each rule whose write lands on this input and impacts the current rule is
                    // searched in turn, and the first result other than No is passed back up.
                    foreach (RuleImpactOnObject relObject in GetRuleImpactsOnObject(obj))
                        {
                        if (visited.Contains(relObject.Rule))
                            continue;

						var isTheReferenceRule = rule.HasImpact (relObject.Change);
						if (isTheReferenceRule)
							{
							DependentResult result = HasTargetInDependent (relObject.Rule, false, visited, targets);
							if (result != DependentResult.No)
								{
								if (Logger.IsDebugEnabled)
									{
									ObjectKey key = m_objectSpace.GetObjectKey (relObject.Rule);
									Logger.Log ("==> Return Dependent from [{0}, {1}]", relObject.Rule.GetType().ToString(), key.ToString());
									}
								return result;
								}
							}
                        }
                    }

                return DependentResult.No;
                }
            finally
                {
                // Unindent is guarded by the same flag as the Indent above, so tracing stays
                // balanced on every return path.
                if (Logger.IsDebugEnabled)
                    Logger.Unindent ();
                }
            }

        /// <summary>
        /// Groups all of the rule's impacts, read-only targets and parent changes included, by
        /// object key. It then runs the upstream search; Yes or No is final. On Undefined it runs
        /// the downstream ImpactRule search from each impact, reusing the visited set, so rules
        /// already seen upstream are not expanded again.
        /// </summary>
        internal Boolean CheckCircularDependency (IObjectTracker objectSpace, IRule rule)
            {
            if (Logger.IsDebugEnabled)
                {
                IECClass cls = objectSpace.GetECClass (rule.GetType());
                String instanceId = objectSpace.GetHWInstance (objectSpace.GetObjectKey(rule)).InstanceId;
                Logger.Log ("Start Checking Circular Dependency of RULE [{0}/{1}]", cls.Name, instanceId);
                }
    
			Dictionary<ObjectKey, List<ChangeImpact>> targets = new Dictionary<ObjectKey, List<ChangeImpact>> ();
            foreach (ChangeImpact change in GetImpactOnTargetsWithParent (m_objectSpace, rule, true))
				{
            	List<ChangeImpact> l;
            	if (! targets.TryGetValue (change.CHG.ObjectKey, out l))
            		{
            		l = new List<ChangeImpact>();
            		targets.Add (change.CHG.ObjectKey, l);
            		}
            	l.Add (change);
            	}

            // One visited set shared by both searches below.
            ICollection<IRule> visited = new KeyedCollection<IRule>();
    		DependentResult res = HasTargetInDependent (rule, true, visited, targets);
			if (res != DependentResult.Undefined)
				return res == DependentResult.Yes;

            foreach (List<ChangeImpact> l in targets.Values)
                {
                foreach (ChangeImpact change in l) 
                    {
                    if (ImpactRule(objectSpace, change.CHG, rule, true, visited))
                        {
                        if (Logger.IsDebugEnabled)
                            Logger.Log ("Circular Dependency found");
                        return true;
                        }
                    }
                }

            if (Logger.IsDebugEnabled)
                Logger.Log ("End Checking Circular dependency");

            return false;
            }

		#endregion

		/// <summary>
		/// The logger is kept for the following ProcessWave calls; null is accepted and passed on
		/// as is.
		/// </summary>
		public void SetLogger (IRuleEvaluationLogger logger)
			{
			m_logger = logger;
			}

		#region Processing Waves

        /// <summary>
        /// Prepares the Rule to be processed. Will be overridden by instances that requires some evaluation before handling this.
        /// Will be called before the first wave is sent.
        /// </summary>
		/// <param name="info">Specify info on how to process the dependency and detect weather we are within dependency cycle or only its the first pass.</param>
		/// <param name="ruleFilter">A filter that will be called before processing each rule</param>
        public override void PreProcessDependencyCycle(DependencyCycleInfo info, RuleEvaluatorFilter ruleFilter)
            {
            if (Logger.IsDebugEnabled)
                Logger.Log("PreProcessDependencyCycle in {0} mode.", info.Mode);

			// Replacing the WaveSequence resets the wave count and loop detection for the new
			// cycle.
			m_info = info;
			m_ruleFilter = ruleFilter;
			m_waveSequence = new WaveSequence ();
            }

        /// <summary>
        /// Post process the dependency cycle. The method is called kind of the opposite of prepare and it's called after all waves are processed.
        /// </summary>
        public override void PostProcessDependencyCycle()
            {
            if (Logger.IsDebugEnabled)
                Logger.Log("PostProcessDependencyCycle");

            // Nothing happens if no wave has created an action list yet.
            if (m_actionList != null)
                m_actionList.HandleEndRuleProcessing ();
            }

        /// <summary>
        /// Call to that method release all dynamic changes
        /// </summary>
		public override void ReleaseDynamicChanges( )
			{
			if (m_actionList != null)
				m_actionList.ReleaseDynamicChanges();
			}

        /// <summary>
        /// Call to that method release deferred rules
        /// </summary>
        public override void ReleaseDeferredRules()
            {
            if (m_actionList != null)
                m_actionList.HandleReleaseDeferred();
            }
            
        /// <summary>
        /// Call to that method release deferred rules for a specific key 
        /// </summary>
        public override void ReleaseDeferredRulesForKey(ObjectKey key)
            {
            if (m_actionList != null)
                m_actionList.HandleReleaseDeferredForKey(key);
            }

		/// <summary>
		/// A null changes collection raises the exception returned by ThrowingPolicy.Apply. If
		/// AddWave returns true, the wave is not processed and a LoopSequence status carrying a
		/// WaveException is returned. Otherwise the wave goes to the action list along with the
		/// current wave count.
		/// </summary>
		public override WaveProcessingStatus ProcessWave (IObjectTracker objectSpace, IEnumerable<ObjectChangeInfo> changes, CheckStopProcessingRule checkStop,
                Boolean noDependencyProcessing)
			{
            if (changes == null) 
                {
                throw ThrowingPolicy.Apply(new ArgumentNullException("changes"));
                }
            // Changed ObjectStack: Delete the ActionList. 
            // The analysis data must be the same as the last time
            // but the actions will not have to be the same.
            // For example if a relationship has been deleted the previous 
            // actions may not be available any more. We are making the assumption here,
            // that the ObjectSpace that is used for the resulting waves is the same as the 
            // one that was used for the initial modeling.
            if (m_objectSpace != objectSpace)
            {
                m_objectSpace = objectSpace;
                m_actionList = null;
            }

			// The wave is added to the sequence before any processing, so the loop check also sees
			// this wave.
			if (m_waveSequence.AddWave (changes))
			{
				return new WaveProcessingStatus (RuleProcessingStatus.LoopSequence, false, 
                    new WaveException(true, "!!!! LOOP SEQUENCE DETECTED !!!!"));
			}

            // Generate the "process plan" - The RuleEvaluationReport
            if (m_actionList == null)
                m_actionList = new ActionList (this);

			return m_actionList.ProcessWave (changes, m_logger, m_info, checkStop, m_waveSequence.WaveCount, m_ruleFilter, noDependencyProcessing);
		}
		#endregion

        /// <summary>
        /// Clears the state only when the disposed space is the one being tracked; another space
        /// leaves it untouched.
        /// </summary>
        public override void OnObjectSpaceDisposed(IObjectSpace objectSpace)
            {
            if (m_objectSpace == objectSpace)
                {
                m_objectSpace = null;
                m_actionList = null;
                }
            }

		/// <summary>
		/// Called after all waves are processed but before the initial changes are committed
		/// </summary>
		public override void PostProcessCommit (IEnumerable<ObjectChangeInfo> changes)
			{
			// Only new rules are handled: each has its evaluation timestamp updated when it is
			// synchronizable and is then persisted through the tracked object space. After that
			// the action list synchronizes its rules and is discarded.
			foreach (ObjectChangeInfo changeInfo in changes)
				{
				if (changeInfo.Action != ChangeSetElementState.New)
					continue;
                IRule r = changeInfo.CLRObject as IRule;

                if (r != null)
					{
					if (Logger.IsDebugEnabled)
						{
						IECClass cls = m_objectSpace.GetECClass (r.GetType());
						String instanceId = m_objectSpace.GetHWInstance (m_objectSpace.GetObjectKey (r)).InstanceId;
						Logger.Log ("Rule Synchronized [{0}/{1}]", cls.Name, instanceId);
						}

                    // Update the last evaluation timestamp
                    if (r.AsSynchronizable != null)
                        {
                        r.AsSynchronizable.UpdateEvaluationTimestamp();
                        }
                    m_objectSpace.PersistChanges(r);
					}
				}
            if (m_actionList != null)
                {
                m_actionList.SynchronizeRules();
                }
			m_actionList = null;
			}

		/// <summary>
		/// Null before the first ProcessWave and after the tracked space has been disposed.
		/// </summary>
		internal IObjectTracker ObjectSpace
			{
			get {return m_objectSpace;}
			}

		internal RuleEvaluationReport EvaluateGraphicRule (Object obj)
			{
			GetRootChangesDelegate (obj);
			return default(RuleEvaluationReport);
			}
		}
}
