// Stand-in for the host's relationships of an instance (Bentley.ECObjects.Instance.IECRelationshipInstanceCollection),
// for 019: the relationship instances its owner takes part in, added by class, direction and related instance, and the
// instances related along a relationship class and direction.
using System.Collections;
using System.Collections.Generic;
using Bentley.ECObjects.Schema;

namespace Bentley.ECObjects.Instance
{
    public interface IECRelationshipInstanceCollection : ICollection<IECRelationshipInstance>, ICollection
    {
        new int Count { get; }

        IECInstance Owner { get; }

        /// <summary>Relates the owner to relatedInstance (owner the source when direction is Forward).</summary>
        void Add(IECRelationshipClass relClass, RelatedInstanceDirection direction, IECInstance relatedInstance, string relationshipInstanceID);

        /// <summary>The instances related to the owner by relClass (or a class derived from it) in direction, of toClass or a class derived from it.</summary>
        IEnumerable<IECInstance> GetRelatedInstances(IECRelationshipClass relClass, RelatedInstanceDirection direction, IECClass toClass);

        event ECRelationshipInstanceEventHandler RelationshipAdded;
        event ECRelationshipInstanceEventHandler RelationshipRemoved;
    }
}
