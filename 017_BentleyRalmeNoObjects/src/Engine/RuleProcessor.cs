/*
 * Gathers instance-change event arguments that share one change classification and presents their
 * combined instance and relationship changes, deduplicated through hash sets. Events enter through
 * the constructors, AddEvent and AddEvents, and each derived collection is built from all of them
 * on first read and then cached. Because those caches are never cleared, every event must be added
 * before the first read of InstanceChanges, RelationshipChanges or GetChangeList. A separate small
 * descriptor pairs a RuleProcessor with a queue-empty flag.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Bentley.EC.Persistence;
using Bentley.EC.Persistence.Query;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Schema;
using Bentley.ECObjects.Persistence.Db;
using Bentley.ECObjects;
using Bentley.ECObjects.Persistence;
using Bentley.Exceptions;
using Bentley.Logging;


namespace Bentley.RalmeNo.Objects.Engine
    {
    internal class TransactionChangeHandlerDescriptor
        {
        RuleProcessor m_handler;
        /// <summary>
        /// Starts false, the bool default, until the setter is called.
        /// </summary>
        bool m_queueEmpty;

        public TransactionChangeHandlerDescriptor (RuleProcessor handler)
            {
            m_handler = handler;
            }

        public RuleProcessor Handler {get {return m_handler;}}
        public bool QueueEmpty {get {return m_queueEmpty;} set {m_queueEmpty = value;}}
        }

    internal class InstanceChangeEventAggregation
        {
        /// <summary>
        /// Every derived collection below is rebuilt from this list, in the order the events were
        /// added.
        /// </summary>
        List<InstanceChangeEventArguments> m_aggreg = new List<InstanceChangeEventArguments>();
        ChangeClassification            m_changeClassification;

        HashSet<ObjectChangeInfo>       m_onlyCreatedAndModifiedChanges;    // (not including deleted instances and related instances)
        /// <summary>
        /// Stays null until GetChangeList first runs, so null means the two change-info sets have
        /// not been built yet.
        /// </summary>
        HashSet<ObjectChangeInfo>       m_allChanges;
        /// <summary>
        /// Null until first read; after that this holds the deduplicated set returned from then on.
        /// </summary>
        IEnumerable<RelationshipChange> m_relationshipChanges;
        IEnumerable<InstanceChange>     m_instanceChanges;

        public InstanceChangeEventAggregation(ChangeClassification classification)
            {
            m_changeClassification = classification;
            }

        /// <summary>
        /// The aggregation adopts this event's classification, so events added later are labeled to
        /// match it.
        /// </summary>
        public InstanceChangeEventAggregation(InstanceChangeEventArguments ev)
            {
            m_changeClassification = ev.ChangeClassification;
            m_aggreg.Add(ev);
            }

        public void AddEvent(IEnumerable<InstanceChange> records, IEnumerable<RelationshipChange> relRecords)
            {
            // Each event built here takes the aggregation's classification rather than a per-call
            // one, and passes null as its first argument.
            InstanceChangeEventArguments ev = new InstanceChangeEventArguments(null, m_changeClassification, records, relRecords);
            m_aggreg.Add(ev);
            }

        public void AddEvent(RelationshipChange relRecord)
            {
            List<RelationshipChange>    relChange = new List<RelationshipChange>();
            relChange.Add(relRecord);

            // The empty instance list means this event adds only one relationship record and
            // nothing to InstanceChanges.
            InstanceChangeEventArguments ev = new InstanceChangeEventArguments(null, m_changeClassification, new List<InstanceChange>(), relChange);
            m_aggreg.Add(ev);
            }

        public void AddEvents(InstanceChangeEventArguments arg)
            {
            m_aggreg.Add(arg);
            }

        public ChangeClassification ChangeClassification { get { return m_changeClassification; } }

        /// <summary>
        /// Filters lazily over InstanceChanges, so enumerating this the first time also builds and
        /// caches that set.
        /// </summary>
        public IEnumerable<InstanceChange> DeletedInstances
            {
            get
                {
                foreach (InstanceChange ic in InstanceChanges)
                    {
                    if (ic.InstanceChangeType == ChangeSetElementState.Deleted)
                        yield return ic;
                    }
                }
            }

        public IEnumerable<InstanceChange> CreatedInstances
            {
            get
                {
                foreach (InstanceChange ic in InstanceChanges)
                    {
                    if (ic.InstanceChangeType == ChangeSetElementState.Created)
                        yield return ic;
                    }
                }
            }

        public IEnumerable<InstanceChange> ModifiedInstances
            {
            get
                {
                foreach (InstanceChange ic in InstanceChanges)
                    {
                    if (ic.InstanceChangeType == ChangeSetElementState.Modified)
                        yield return ic;
                    }
                }
            }

        public IEnumerable<InstanceChange> InstanceChanges
            {
            get
                {
                if (null == m_instanceChanges)
                    {
                    // Deduplication relies on InstanceChange equality, so a change reported by two
                    // events is yielded once.
                    HashSet<InstanceChange> hash = new HashSet<InstanceChange>();

                    foreach (InstanceChangeEventArguments ev in m_aggreg)
                        {
                        foreach (InstanceChange ic in ev.InstanceChanges)
                            {
                            if (!hash.Contains(ic))
                                hash.Add(ic);
                            }
                        }

                    // Cached here, so events added after this point never appear in this property
                    // or in the filters built on it.
                    m_instanceChanges = hash;
                    }

                return m_instanceChanges;
                }
            }

        public IEnumerable<RelationshipChange> RelationshipChanges
            {
            get
                {
                if (null == m_relationshipChanges)
                    {
                    HashSet<RelationshipChange> hash = new HashSet<RelationshipChange>();

                    foreach (InstanceChangeEventArguments ev in m_aggreg)
                        {
                        foreach (RelationshipChange ic in ev.RelationshipChanges)
                            {
                            if (!hash.Contains(ic))
                                hash.Add(ic);
                            }
                        }

                    m_relationshipChanges = hash;
                    }

                return m_relationshipChanges;
                }
            }

        /// <summary>
        /// Builds both change-info sets in one pass over all events, caches them, and returns one
        /// of them depending on onlyCreatedAndModified.
        /// </summary>
        internal IEnumerable<ObjectChangeInfo> GetChangeList(ObjectSpace objectSpace, int transactionNumber, bool onlyCreatedAndModified)
            {
            if (null == m_allChanges)
                {
                m_allChanges = new HashSet<ObjectChangeInfo>();
                m_onlyCreatedAndModifiedChanges = new HashSet<ObjectChangeInfo>();

                // These string sets are shared across every event, so relationship state recorded
                // by one event is seen when the others are processed.
                HashSet<string>             createdOrModifiedRels = new HashSet<string>();
                HashSet<string>             deletedRels = new HashSet<string>();

                foreach (InstanceChangeEventArguments args in m_aggreg)
                    {
                    args.GetInstanceChangeList(m_onlyCreatedAndModifiedChanges, m_allChanges, createdOrModifiedRels, deletedRels, objectSpace, transactionNumber);
                    }

                //  Must process all instances added so the relationship condition is right.
                foreach (InstanceChangeEventArguments args in m_aggreg)
                    {
                    // Only m_allChanges is passed here, so relationship entries never reach the
                    // created-and-modified set.
                    args.GetRelationshipChangeList(m_allChanges, createdOrModifiedRels, deletedRels, objectSpace, transactionNumber, true);
                    }
                }

            // Later calls skip the build and ignore objectSpace and transactionNumber. For
            // example, a first call with transaction 5 and a second with transaction 7 both return
            // the sets built for 5.
            return onlyCreatedAndModified ? m_onlyCreatedAndModifiedChanges : m_allChanges;
            }
        }
    }
