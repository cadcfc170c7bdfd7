/*
 * Abstract double-valued entry that pairs its Value with a validity flag. Assign copies through
 * the base class, then marks the source invalid and this entry valid. Equals and CompareTo both
 * read that flag, so an invalid entry never matches a valid one that holds the same value. The
 * value is also exposed untyped through IValueProvider.
 */
using Bentley.RalmeNo.Objects;
using System;
using System.Xml.Serialization;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Schema;

namespace Bentley.RalmeNo.Model
{
    /// <summary>
    /// Represents a Double entry with validity
    /// </summary>
    [Serializable]
    [ValueProvider(typeof(double))]
    public abstract class BaseDoubleEntry : Entry, IValueProvider<double>, IComparable
    {
        internal static void Register(ECObjects.Schema.IECSchema schema)
        {
            ModelRelationshipInfoInstance.AddClass<BaseDoubleEntry>(schema, null);
        }

        /// <summary>
        /// Starts true and is cleared only on the source side of Assign.
        /// </summary>
        bool m_valid = true;

        protected BaseDoubleEntry(Entity referencedObject, bool holdEntity)
            : base(referencedObject, holdEntity)
        {
        }

        protected BaseDoubleEntry() { }

        protected override void Assign(object assignFrom)
        {
            base.Assign(assignFrom);
            (assignFrom as BaseDoubleEntry).m_valid = false;
            this.m_valid = true;
        }

        public override bool Equals(object obj)
        {
            var other = obj as BaseDoubleEntry;
            if (other != null)
            {
                // Equal only when the values match and both sides are valid: two entries holding
                // 2.5, one of them invalid, are unequal.
                return ((other.Value == this.Value) && other.m_valid && this.m_valid);
            }
            return base.Equals(obj);
        }

        /// <summary>
        /// Hashes the value only, so any two entries that Equals accepts share a hash.
        /// </summary>
        public override int GetHashCode()
        {
            return this.Value.GetHashCode(); // If it is an object, the hashing should be based on it's attributes...
        }

        public int CompareTo(object obj)
        {
            var other = obj as BaseDoubleEntry;

            if (other != null)
            {
                // For equal values, two valid entries tie; otherwise the invalid side sorts after,
                // so a valid 3.0 compared with an invalid 3.0 gives -1.
                if (other.Value == this.Value)
                {
                    if (other.m_valid && this.m_valid)
                        return 0;

                    if (!other.m_valid)
                        return -1;

                    return 1;
                }


                return this.Value.CompareTo(other.Value);
            }

            // Any object that is not a BaseDoubleEntry, null included, compares as int.MinValue.
            return int.MinValue;
        }

        #region IValueProvider<double> Members

        public abstract double Value
        {
            get;
            set;
        }

        #endregion

        #region IValueProvider Members

        Type IValueProvider.ValueClrType
        {
            get { return typeof(double); }
        }

        object IValueProvider.ValueAsObject
        {
            get
            {
                return this.Value;
            }
            set
            {
                // Unboxes directly, so a boxed value of another numeric type such as int throws
                // InvalidCastException.
                this.Value = (double) value;
            }
        }

        #endregion
    }
}
