// Stand-in for the host's helper of ordered EC relationships (Bentley.ECObjects.Instance.OrderedECRelationshipHelper): a
// relationship end whose constraint is marked ordered keeps, on each relationship instance, an order id and the next
// relationship instance at that end (kept with the instance while it lives).
using System.Collections.Generic;
using System.Runtime.CompilerServices;
using Bentley.ECObjects.Schema;

namespace Bentley.ECObjects.Instance
{
    public static class OrderedECRelationshipHelper
    {
        public enum OrderEnd
        {
            Source = 0,
            Target = 1,
            First = Source,
            Second = Target,
            SourceOrderIDIsOnInstance = 2,
            TargetOrderIDIsOnInstance = 3,
        }

        private sealed class OrderData
        {
            public readonly Dictionary<OrderEnd, long> OrderIds = new Dictionary<OrderEnd, long>();
            public readonly Dictionary<OrderEnd, IECRelationshipInstance> Next = new Dictionary<OrderEnd, IECRelationshipInstance>();
        }

        private static readonly ConditionalWeakTable<IECInstance, OrderData> data = new ConditionalWeakTable<IECInstance, OrderData>();
        private static readonly ConditionalWeakTable<IECRelationshipConstraint, object> orderedConstraints = new ConditionalWeakTable<IECRelationshipConstraint, object>();

        private static OrderData Of(IECInstance instance)
        {
            return data.GetValue(instance, i => new OrderData());
        }

        /// <summary>Marks the relationship end as ordered (true) or not.</summary>
        public static void SetOrderedRelationshipAttributes(IECRelationshipConstraint constraint, bool orderIdOnInstance)
        {
            orderedConstraints.Remove(constraint);
            orderedConstraints.Add(constraint, orderIdOnInstance);
        }

        public static bool SupportsOrderedRelationships(IECRelationshipConstraint constraint)
        {
            object marked;
            return constraint != null && orderedConstraints.TryGetValue(constraint, out marked);
        }

        public static bool SupportsOrderedRelationshipsOnSource(IECRelationshipClass relationshipClass)
        {
            return relationshipClass != null && SupportsOrderedRelationships(relationshipClass.Source);
        }

        public static bool SupportsOrderedRelationshipsOnTarget(IECRelationshipClass relationshipClass)
        {
            return relationshipClass != null && SupportsOrderedRelationships(relationshipClass.Target);
        }

        public static void SetRelationshipOrderId(IECInstance relationshipInstance, long orderId, OrderEnd end)
        {
            Of(relationshipInstance).OrderIds[end] = orderId;
        }

        public static bool TryGetRelationshipOrderId(IECInstance relationshipInstance, OrderEnd end, out long orderId)
        {
            orderId = 0;
            OrderData found;
            return relationshipInstance != null && data.TryGetValue(relationshipInstance, out found) && found.OrderIds.TryGetValue(end, out orderId);
        }

        public static void RemoveRelationshipOrderId(IECInstance relationshipInstance, OrderEnd end)
        {
            OrderData found;
            if (relationshipInstance != null && data.TryGetValue(relationshipInstance, out found))
                found.OrderIds.Remove(end);
        }

        public static void SetNextRelationshipInstance(IECInstance relationshipInstance, IECRelationshipInstance next, OrderEnd end)
        {
            if (next == null)
                RemoveNextRelationshipInstance(relationshipInstance, end);
            else
                Of(relationshipInstance).Next[end] = next;
        }

        /// <summary>The next relationship instance at that end; null at the last.</summary>
        public static IECRelationshipInstance GetNextRelationshipInstance(IECInstance relationshipInstance, OrderEnd end)
        {
            OrderData found;
            IECRelationshipInstance next;
            return relationshipInstance != null && data.TryGetValue(relationshipInstance, out found) && found.Next.TryGetValue(end, out next) ? next : null;
        }

        public static void RemoveNextRelationshipInstance(IECInstance relationshipInstance, OrderEnd end)
        {
            OrderData found;
            if (relationshipInstance != null && data.TryGetValue(relationshipInstance, out found))
                found.Next.Remove(end);
        }
    }
}
