using System.Collections;
using System.Collections.Generic;

namespace Bentley.RalmeNo.Model
{
    /// <summary>
    /// The rule's not-mandatory references: rule interests (each a tag and a referenced entity) the rule keeps in two
    /// lists, one unordered and one ordered (a complex rule's entries, in the order of the complex). A rule reaches a
    /// list through an accessor that makes its own interest kind in Create.
    /// </summary>
    public abstract partial class EnhancedRule
    {
        private readonly List<RuleInterest> m_notMandatoryReferences = new List<RuleInterest>();
        private readonly List<RuleInterest> m_orderedNotMandatoryReferences = new List<RuleInterest>();

        /// <summary>The entities the not-mandatory references point at.</summary>
        private IEnumerable<Entity> NotMandatoryReferencedEntities
        {
            get
            {
                foreach (RuleInterest interest in m_notMandatoryReferences)
                    if (interest.ReferencedObject != null)
                        yield return interest.ReferencedObject;
                foreach (RuleInterest interest in m_orderedNotMandatoryReferences)
                    if (interest.ReferencedObject != null)
                        yield return interest.ReferencedObject;
            }
        }

        /// <summary>One of the rule's lists of not-mandatory references, read by position.</summary>
        public abstract class ComplexListAccessor
        {
            protected readonly EnhancedRule m_rule;
            private readonly List<RuleInterest> m_list;
            private readonly bool m_ordered;

            internal ComplexListAccessor(EnhancedRule rule, bool ordered)
            {
                m_rule = rule;
                m_ordered = ordered;
                m_list = ordered ? rule.m_orderedNotMandatoryReferences : rule.m_notMandatoryReferences;
            }

            internal List<RuleInterest> List { get { return m_list; } }

            public int Count { get { return m_list.Count; } }

            public BaseRuleInterest this[int index] { get { return m_list[index]; } }

            public IEnumerable<BaseRuleInterest> Members
            {
                get
                {
                    foreach (RuleInterest interest in m_list.ToArray())
                        yield return interest;
                }
            }

            public int IndexOf(BaseRuleInterest interest)
            {
                return m_list.IndexOf(interest as RuleInterest);
            }

            public void RemoveAt(int index)
            {
                Holder(m_list[index]).ObjectReference = null;
                m_list.RemoveAt(index);
            }

            public void Clear()
            {
                for (int index = m_list.Count - 1; index >= 0; index--)
                    RemoveAt(index);
            }

            internal void Insert(int index, RuleInterest interest)
            {
                Holder(interest).ObjectReference = m_rule;
                m_list.Insert(index, interest);
            }

            private Bentley.RalmeNo.Objects.IObjectHolder Holder(RuleInterest interest)
            {
                return m_ordered ? interest.RuleOrderedNotMandatoryReferenceForExternalHolder : interest.RuleNotMandatoryReferenceForExternalHolder;
            }
        }

        /// <summary>A list of not-mandatory references whose interests are of one kind, made by the accessor's Create.</summary>
        public abstract class RuleInterestAccessor<T> : ComplexListAccessor, IEnumerable<T> where T : RuleInterest
        {
            internal RuleInterestAccessor(EnhancedRule rule, bool ordered)
                : base(rule, ordered)
            {
            }

            /// <summary>Makes a new interest for AddNew and InsertNew.</summary>
            protected abstract T Create();

            public new T this[int index] { get { return (T)List[index]; } }

            /// <summary>Appends an interest made by Create, tagged and referencing the entity.</summary>
            protected T AddNew(uint tag, Entity entity)
            {
                return InsertNew(Count, tag, entity);
            }

            /// <summary>Inserts an interest made by Create at the index, tagged and referencing the entity.</summary>
            protected T InsertNew(int index, uint tag, Entity entity)
            {
                T interest = Create();
                interest.SetTag((int)tag);
                if (entity != null)
                    interest.ReferencedObject = entity;
                Insert(index, interest);
                return interest;
            }

            public IEnumerator<T> GetEnumerator()
            {
                foreach (RuleInterest interest in List.ToArray())
                    yield return (T)interest;
            }

            IEnumerator IEnumerable.GetEnumerator()
            {
                return GetEnumerator();
            }
        }

        /// <summary>The rule's unordered not-mandatory references.</summary>
        public abstract class NotMandatoryReferencesAccessor<T> : RuleInterestAccessor<T> where T : RuleInterest
        {
            protected NotMandatoryReferencesAccessor(EnhancedRule rule)
                : base(rule, false)
            {
            }
        }

        /// <summary>The rule's ordered not-mandatory references.</summary>
        public abstract class OrderedNotMandatoryReferencesAccessor<T> : RuleInterestAccessor<T> where T : RuleInterest
        {
            protected OrderedNotMandatoryReferencesAccessor(EnhancedRule rule)
                : base(rule, true)
            {
            }
        }
    }
}
