/*
 * Reduces a wave's changes to a sorted set, so that two waves can be compared for repetition
 * however their changes were ordered. Each ObjectChangeInfo is wrapped in an adapter that passes
 * equality, hashing and ordering through to the change itself. Two descriptors are equal when they
 * hold the same number of changes and match pair by pair in sorted order. WaveSequence relies on
 * this equality, through List.IndexOf and direct Equals calls, to spot a wave that repeats earlier
 * ones.
 */
using System;
using System.Collections.Generic;

namespace Bentley.RalmeNo.Objects.RuleManagement
{
    /// <summary>
    /// A "summary" of a Wave, that only contains the info required to determine whether one Wave is a "replay" of another: we count on the repetition
    /// of the same objects being updated each processing cycle.
    /// </summary>
    class WaveDescriptor
    {
      /// <summary>
      /// Each adapter is both key and value, so this acts as a sorted set ordered by
      /// ObjectChangeInfo.CompareTo.
      /// </summary>
      private SortedDictionary<ObjectChangeInfoAdapter, ObjectChangeInfoAdapter> m_sortedObjectChangeInfo = new SortedDictionary<ObjectChangeInfoAdapter, ObjectChangeInfoAdapter>();

      class ObjectChangeInfoAdapter : IComparable<ObjectChangeInfoAdapter>
      {
        private ObjectChangeInfo m_inner;
        public ObjectChangeInfoAdapter (ObjectChangeInfo o)
        {
          m_inner = o;
        }
 
        public override bool Equals(object obj)
        {
          if (obj == null)
          {
            throw new ArgumentNullException("obj");
          }
          ObjectChangeInfoAdapter other = obj as ObjectChangeInfoAdapter;
          if (other == null)
          {
            return false;
          }
          return m_inner.Equals(other.m_inner);
        }

        public override int GetHashCode()
      {
          return m_inner.GetHashCode();
      }
        int System.IComparable<WaveDescriptor.ObjectChangeInfoAdapter>.CompareTo(ObjectChangeInfoAdapter o)
        {
          return m_inner.CompareTo(o.m_inner);
        }
      }

      internal WaveDescriptor (IEnumerable<ObjectChangeInfo> objectChangeInfos)
      {
        foreach (ObjectChangeInfo impactOnClass in objectChangeInfos)
        {
          ObjectChangeInfoAdapter impactOnClassAdapter = new ObjectChangeInfoAdapter (impactOnClass);
          // SortedDictionary.Add throws ArgumentException when a change compares equal to one
          // already added, so a wave holding such duplicates cannot be described.
          m_sortedObjectChangeInfo.Add(impactOnClassAdapter, impactOnClassAdapter);
        }
      }
      public override bool Equals(object obj)
      {
        if (obj == null)
        {
          throw new ArgumentNullException("obj");
        }
        WaveDescriptor other = obj as WaveDescriptor;
        if (other == null)
        {
          return false;
        }
        // Once the counts match, both key sequences have the same length, so the MoveNext on the
        // other enumerator always finds an element alongside this one.
        if (m_sortedObjectChangeInfo.Count !=  other.m_sortedObjectChangeInfo.Count)
        {
          return false;
        }
        IEnumerator<ObjectChangeInfoAdapter> thisEnum = m_sortedObjectChangeInfo.Keys.GetEnumerator();
        IEnumerator<ObjectChangeInfoAdapter> otherEnum = other.m_sortedObjectChangeInfo.Keys.GetEnumerator();
        while (thisEnum.MoveNext())
        {
          otherEnum.MoveNext();
          ObjectChangeInfoAdapter thisCurrent = thisEnum.Current;
          ObjectChangeInfoAdapter otherCurrent = otherEnum.Current;
          if (!thisCurrent.Equals(otherCurrent))
          {
            return false;
          }
        }
        return true;
      }
      public override int GetHashCode()
      {
        // Only the smallest key feeds the hash. Equal descriptors share that key and so hash
        // alike, and an empty descriptor hashes to 0.
        IEnumerator<ObjectChangeInfoAdapter> thisEnum = m_sortedObjectChangeInfo.Keys.GetEnumerator();
        if (thisEnum.MoveNext())
        {
          return thisEnum.Current.GetHashCode();
        }
        else
        {
          return 0;
        }
      }
      /// <summary>
      /// WaveSequence ignores a wave whose count is 0 rather than adding it to its sequence.
      /// </summary>
      public int Count
      {
        get
        {
          return m_sortedObjectChangeInfo.Count;
        }
      }

    }
}
