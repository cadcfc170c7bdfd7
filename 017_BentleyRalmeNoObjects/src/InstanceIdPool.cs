/*
 * Pools instance-id strings so that equal ids map to one shared string instance, while holding
 * each one only through a weak reference so unused ids can still be collected. GetInstanceId looks
 * up a wrapper for the given string, adds it when missing, and returns the pooled string. Dead
 * entries are pruned once more than RefreshThreshold ids have been added since the last prune, or
 * when the matching entry's string has already been collected.
 */
namespace Bentley.RalmeNo.Objects
{
    using System;
    using System.Collections.Generic;

    public static class InstanceIdPool
    {
        private class InstanceIdWrapper
        {
            private WeakReference<string> m_str;
            private int m_hashCode;

            public InstanceIdWrapper(string str)
            {
                m_str = new WeakReference<string>(str, false);
                // The hash is fixed here because once the target is collected Str returns null and
                // cannot be hashed again, yet the dictionary still needs the same hash to find the
                // entry.
                m_hashCode = str.GetHashCode();
            }

            public string Str
            {
                get
                {
                    string s;
                    m_str.TryGetTarget(out s);
                    return s;
                }
                set { m_str.SetTarget(value); }
            }

            public override bool Equals(object obj)
            {
                if (obj == this)
                    return true;

                if (Str == null) // null won't be equal to anything, not even itself
                    return false;

                var other = obj as InstanceIdWrapper;
                if (other == null)
                    return false;

                var otherStr = other.Str;
                return otherStr == Str;
            }

            public override int GetHashCode()
            {
                return m_hashCode;
            }
        }

        private class InstanceIdWrapperEqualityComparer : IEqualityComparer<InstanceIdWrapper>
        {
            public bool Equals(InstanceIdWrapper x, InstanceIdWrapper y)
            {
                if (object.ReferenceEquals(x, y)) return true;
                if (x.Str == null) return false; // called with something that is not in the ids collection
                return x.Str == y.Str; // compare strings, case sensitive
            }

            public int GetHashCode(InstanceIdWrapper obj)
            {
                return obj.GetHashCode();
            }
        }

        /// <summary>
        /// Each wrapper is both key and value, so TryGetValue returns the stored wrapper, whose
        /// string is the shared instance.
        /// </summary>
        private static ChunkyDictionary<InstanceIdWrapper, InstanceIdWrapper> s_ids = new ChunkyDictionary<InstanceIdWrapper, InstanceIdWrapper>(new InstanceIdWrapperEqualityComparer());
        private static int s_addCount = 0;
        /// <summary>
        /// For example, the call that adds the 10001st new id since the last prune triggers a
        /// prune, which resets the counter to zero.
        /// </summary>
        private static readonly int RefreshThreshold = 10000;

        public static void CollectUnreferencedInstanceIds()
        {
            var toRemove = new List<InstanceIdWrapper>();
            // Dead keys are collected into a list first and removed afterwards, not during the
            // enumeration of Keys.
            foreach (var key in s_ids.Keys)
            {
                if (key.Str == null)
                    toRemove.Add(key);
            }

            foreach (var t in toRemove)
                s_ids.Remove(t);

            s_addCount = 0;
        }

        public static string GetInstanceId(string instanceId)
        {
            // The caller's argument keeps the probe's weakly held string alive for the length of
            // the lookup.
            var instanceIdWrapper = new InstanceIdWrapper(instanceId);
            InstanceIdWrapper found;
            if (!s_ids.TryGetValue(instanceIdWrapper, out found))
            {
                ++s_addCount;

                s_ids.Add(instanceIdWrapper, instanceIdWrapper);
                found = instanceIdWrapper;
            }

            var result = found.Str;
            if (s_addCount > RefreshThreshold || result == null)
            {
                // The pooled string was collected, so the caller's string becomes the entry's
                // target and is returned.
                if (result == null)
                {
                    // re-add a strong reference
                    result = found.Str = instanceId;
                }
                // remove collected ids
                CollectUnreferencedInstanceIds();
            }
            // For example, two calls with equal but separate "abc" strings both return the first
            // caller's instance, as long as it has not been collected.
            return result;
        }
    }
}
