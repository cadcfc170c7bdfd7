using System;

namespace Bentley.RalmeNo.Objects
    {
    #region BoolEntry
    /// <summary>
    /// A value provider with a bool value.
    /// </summary>
    [ValueProvider (typeof (bool))]
    public class BoolEntry : IValueProvider<bool>, IValueProvider, IComparable, IAssignable, IDeepCopyable

        {
        /// <summary>
        /// Holds the only state; equality, hashing, ordering and copying all derive from this one
        /// bool.
        /// </summary>
        private bool m_value;

        /// <summary>
        /// Initializes a new instance of the BoolEntry class.
        /// </summary>
        public BoolEntry ()
            : this (false)

            {
            }

        /// <summary>
        /// Initializes a new instance of the BoolEntry class.
        /// </summary>
        /// <param name="orginalValue">The value that the BoolEntry will be initialized to</param>
        public BoolEntry (bool orginalValue)
            {
            m_value = orginalValue;
            }

 
        /// <summary>
        /// Initializes a new instance of the BoolEntry class.
        /// </summary>
        /// <param name="orginalValue">The value that the BoolEntry will be initialized to</param>
        /// <param name="isFrozen">If true, the BoolEntry will be created frozen</param>
        public BoolEntry (bool orginalValue, bool isFrozen)
            : this (orginalValue)
            {
            }

        /// <summary>
        /// Gets or sets the bool value this provider provides.
        /// </summary>
        public bool Value
            {
            get
                {
                return m_value;
                }
            set
                {
                m_value = value;
                }
            }

        /// <summary>
        /// Assign new values to this instance from the value of another instance.
        /// </summary>
        /// <param name="assignFrom">The other instance to obtain values from.</param>
        /// <exception cref="ArgumentOutOfRangeException">"assignFrom is null or not an instance of BoolEntry"</exception>
        public virtual void Assign (object assignFrom)
            {
            // Any object that is not a BoolEntry, including null, becomes null here and reaches
            // the throw below.
            BoolEntry other = assignFrom as BoolEntry;
            if (null != other)
                {
                this.Value = other.Value;
                return;
                }

            // Reached for null and for any other type alike, so callers cannot tell the two cases
            // apart by exception type.
            throw new ArgumentOutOfRangeException ("assignFrom");
            }


        #region Equality
        /// <summary>
        /// Determines whether two instances of this class have the same value.
        /// </summary>
        /// <param name="obj">The other instance to compare to this instance</param>
        /// <returns>if true the instances have the same value</returns>
        public override bool Equals (object obj)
            {
            // Non-BoolEntry objects become null and so compare unequal rather than throwing.
            BoolEntry comp = obj as BoolEntry;
            return Equals (comp);
            }

        /// <summary>
        /// Determines whether two instances of this class have the same value.
        /// </summary>
        /// <param name="obj">The other instance to compare to this instance</param>
        /// <returns>if true the instances have the same value</returns>
        public bool Equals (BoolEntry obj)
            {
            if (null == obj)
                {
                return false;
                }

            // Short-cut for self comparison; the value comparison below would give the same
            // result.
            if (object.ReferenceEquals (this, obj))
                {
                return true;
                }

            return (obj.m_value.Equals (this.m_value));
            }

        /// <summary>
        /// Gets a hash code for this instance 
        /// </summary>
        /// <returns>A hash code for this instance based on the value of this instance</returns>
        public override int GetHashCode ()
            {
            // Multiplication binds tighter than XOR, and bool hashes to 1 or 0, so true gives 397
            // and false gives 0, which keeps equal values on equal hashes.
            return m_value.GetHashCode () * 397 ^ false.GetHashCode ();
            }
        #endregion

        /// <summary>
        /// A method to get a deep copy of this entry.
        /// </summary>
        /// <returns>A new BoolEntry holding the same value</returns>
        object IDeepCopyable.GetDeepCopy ()
            {
            // The copy shares no state with this instance, so later changes to either leave the
            // other unchanged.
            return new BoolEntry (this.Value, false);
            }

        #region IComparable

        int IComparable.CompareTo (object obj)
            {
            BoolEntry comp = obj as BoolEntry;
            // Null or another type sorts before this entry instead of throwing.
            if (null == comp)
                return -1;

            // Follows bool ordering, so false sorts before true.
            return m_value.CompareTo (comp.Value);
            }
        #endregion

        #region IValueProvider
        Type IValueProvider.ValueClrType
            {
            get
                {
                return typeof (bool);
                }
            }

        object IValueProvider.ValueAsObject
            {
            get
                {
                return this.Value;
                }
            set
                {
                // Unboxing throws for null or for a boxed value that is not a bool; no conversion
                // from other types is attempted.
                this.Value = (bool) value;
                }
            }
        #endregion
        }

    #endregion
    }
