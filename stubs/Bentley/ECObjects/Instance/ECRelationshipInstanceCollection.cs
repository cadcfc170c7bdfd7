// Stand-in for the host's in-memory relationships of an instance (Bentley.ECObjects.Instance.ECRelationshipInstanceCollection):
// the list of relationship instances the owner takes part in; what LightweightInstance.GetRelationshipInstances and
// IECInstance.GetRelationshipInstances() give when nothing else keeps them (019).
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using Bentley.ECObjects.Schema;

namespace Bentley.ECObjects.Instance
{
    public class ECRelationshipInstanceCollection : IECRelationshipInstanceCollection
    {
        private readonly List<IECRelationshipInstance> items = new List<IECRelationshipInstance>();

        public ECRelationshipInstanceCollection(IECInstance owner)
        {
            Owner = owner;
        }

        public IECInstance Owner { get; }

        public int Count => items.Count;

        public bool IsReadOnly => false;

        public bool IsSynchronized => false;

        public object SyncRoot => items;

        public event ECRelationshipInstanceEventHandler RelationshipAdded;

        public event ECRelationshipInstanceEventHandler RelationshipRemoved;

        public void Add(IECRelationshipInstance item)
        {
            if (item == null)
                throw new ArgumentNullException(nameof(item));
            items.Add(item);
            RelationshipAdded?.Invoke(this, new EventArgs(item));
        }

        public void Add(IECRelationshipClass relClass, RelatedInstanceDirection direction, IECInstance relatedInstance, string relationshipInstanceID)
        {
            ECRelationshipInstance relationship = new ECRelationshipInstance(relClass);
            relationship.Source = direction == RelatedInstanceDirection.Forward ? Owner : relatedInstance;
            relationship.Target = direction == RelatedInstanceDirection.Forward ? relatedInstance : Owner;
            Add(relationship);
        }

        public IEnumerable<IECInstance> GetRelatedInstances(IECRelationshipClass relClass, RelatedInstanceDirection direction, IECClass toClass)
        {
            foreach (IECRelationshipInstance relationship in items.ToArray())
            {
                if (relClass != null && !relationship.ClassDefinition.Is(relClass))
                    continue;
                IECInstance from = direction == RelatedInstanceDirection.Forward ? relationship.Source : relationship.Target;
                IECInstance to = direction == RelatedInstanceDirection.Forward ? relationship.Target : relationship.Source;
                if (from != Owner || to == null)
                    continue;
                if (toClass == null || to.ClassDefinition.Is(toClass))
                    yield return to;
            }
        }

        public bool Remove(IECRelationshipInstance item)
        {
            if (!items.Remove(item))
                return false;
            RelationshipRemoved?.Invoke(this, new EventArgs(item));
            return true;
        }

        public void Clear()
        {
            foreach (IECRelationshipInstance item in items.ToArray())
                Remove(item);
        }

        public bool Contains(IECRelationshipInstance item) => items.Contains(item);

        public void CopyTo(IECRelationshipInstance[] array, int arrayIndex) => items.CopyTo(array, arrayIndex);

        public void CopyTo(Array array, int index) => ((ICollection)items).CopyTo(array, index);

        public IEnumerator<IECRelationshipInstance> GetEnumerator() => items.GetEnumerator();

        IEnumerator IEnumerable.GetEnumerator() => items.GetEnumerator();

        private sealed class EventArgs : IECRelationshipInstanceEventArgs
        {
            public EventArgs(IECRelationshipInstance instance)
            {
                Instance = instance;
            }

            public IECRelationshipInstance Instance { get; }
        }
    }
}
