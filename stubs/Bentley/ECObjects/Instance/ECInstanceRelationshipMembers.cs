// Stand-in for the host's IECInstance.GetRelationshipInstances() (Bentley.ECObjects.Instance), for 019: a lightweight
// instance answers its own (overridable) collection; any other instance gets one kept beside it for its lifetime.
using System.Runtime.CompilerServices;
using Bentley.ECObjects.Lightweight;

namespace Bentley.ECObjects.Instance
{
    public static class ECInstanceRelationshipMembers
    {
        private static readonly ConditionalWeakTable<IECInstance, IECRelationshipInstanceCollection> collections =
            new ConditionalWeakTable<IECInstance, IECRelationshipInstanceCollection>();

        public static IECRelationshipInstanceCollection GetRelationshipInstances(this IECInstance instance)
        {
            LightweightInstance lightweight = instance as LightweightInstance;
            if (lightweight != null)
                return lightweight.GetRelationshipInstances();
            return collections.GetValue(instance, i => new ECRelationshipInstanceCollection(i));
        }

        internal static IECRelationshipInstanceCollection GetOwnRelationshipInstances(IECInstance instance)
        {
            return collections.GetValue(instance, i => new ECRelationshipInstanceCollection(i));
        }
    }
}
