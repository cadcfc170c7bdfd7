// Stand-in for the host's EC change set (Bentley.EC.Persistence.ChangeSet): the instances and relationship instances to
// persist, each with its state (new, modified, deleted), in the order they were added.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using Bentley.ECObjects.Instance;

namespace Bentley.EC.Persistence
{
    public class ChangeSet : IEnumerable<IECInstance>, IDisposable
    {
        private readonly List<IECInstance> order = new List<IECInstance>();
        private readonly Dictionary<IECInstance, ChangeSetElementState> states = new Dictionary<IECInstance, ChangeSetElementState>();

        public ChangeSet()
        {
        }

        /// <summary>A change set; the flag (the host's choice of tracking) changes nothing here.</summary>
        public ChangeSet(bool trackChanges)
        {
        }

        public int Count
        {
            get { return order.Count; }
        }

        public void Add(IECInstance instance)
        {
            Add(instance, ChangeSetElementState.Modified);
        }

        public void Add(IECInstance instance, ChangeSetElementState state)
        {
            Add(instance, state, true);
        }

        /// <summary>Adds the instance in that state (an instance already there takes the new state).</summary>
        public void Add(IECInstance instance, ChangeSetElementState state, bool includeRelated)
        {
            if (!states.ContainsKey(instance))
                order.Add(instance);
            states[instance] = state;
        }

        public bool InChangeSet(IECInstance instance)
        {
            return instance != null && states.ContainsKey(instance);
        }

        /// <summary>The instance's state; Unknown when it is not in the set.</summary>
        public ChangeSetElementState GetState(IECInstance instance)
        {
            ChangeSetElementState state;
            return instance != null && states.TryGetValue(instance, out state) ? state : ChangeSetElementState.Unknown;
        }

        public void MarkNew(IECInstance instance)
        {
            Add(instance, ChangeSetElementState.New);
        }

        public void MarkModified(IECInstance instance)
        {
            Add(instance, ChangeSetElementState.Modified);
        }

        public void MarkDeleted(IECInstance instance)
        {
            Add(instance, ChangeSetElementState.Deleted);
        }

        public bool IsMarkedForDeletion(IECInstance instance)
        {
            return GetState(instance) == ChangeSetElementState.Deleted;
        }

        public bool Remove(IECInstance instance)
        {
            order.Remove(instance);
            return states.Remove(instance);
        }

        public void Clear()
        {
            order.Clear();
            states.Clear();
        }

        public IEnumerator<IECInstance> GetEnumerator()
        {
            return order.ToList().GetEnumerator();
        }

        /// <summary>The instances in the set, relationship instances marked for deletion first or left out as the flags say.</summary>
        public IEnumerator GetEnumerator(ChangeSetEnumeratorFlags flags)
        {
            IEnumerable<IECInstance> all = order.ToList();
            Func<IECInstance, bool> deletedRelationship = i => i is IECRelationshipInstance && states[i] == ChangeSetElementState.Deleted;
            if ((flags & ChangeSetEnumeratorFlags.ExcludeRelationshipInstancesMarkedForDeletion) != 0)
                all = all.Where(i => !deletedRelationship(i));
            if ((flags & ChangeSetEnumeratorFlags.IncludeOnlyRelationshipInstancesMarkedForDeletion) != 0)
                all = all.Where(deletedRelationship);
            return all.GetEnumerator();
        }

        IEnumerator IEnumerable.GetEnumerator()
        {
            return GetEnumerator();
        }

        public void Dispose()
        {
            Clear();
        }
    }
}
