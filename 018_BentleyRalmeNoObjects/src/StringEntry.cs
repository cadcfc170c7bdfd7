using System;

namespace Bentley.RalmeNo.Objects
    {
    /// <summary>
    /// StringEntry objects
    /// </summary>
    [ValueProvider (typeof (String) )]
    public class StringEntry : IValueProvider<System.String>, IComparable
        {
        /// <summary>
        /// May be null when constructed or set with null; CompareTo then throws.
        /// </summary>
        private string m_value;

        /// <summary>
        /// Initializes a new instance of the <see cref="StringEntry"/> class with String.Empty value
        /// </summary>
        public StringEntry() :
            this (String.Empty)
            {
            }

        /// <summary>
        /// Initializes a new instance of the <see cref="StringEntry"/> class with specified value.
        /// </summary>
        /// <param name="orginalValue">The orginal value.</param>
        public StringEntry (string orginalValue)
            {
            m_value = orginalValue;
            }

        /// <summary>
        /// Initializes a new instance of the <see cref="StringEntry"/> class with specified value and isFrozen
        /// </summary>
        /// <param name="orginalValue">The orginal value.</param>
        /// <param name="isFrozen">if set to <c>true</c> [is frozen].</param>
        public StringEntry (string orginalValue, bool isFrozen) :
            this (orginalValue)
            {
            }

        /// <summary>
        /// Gets or sets string value of this object
        /// </summary>
        /// <value>
        /// The <see cref="System.String"/>.
        /// </value>
        public string Value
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
        /// Compares the object to <see cref="StringEntry" /> or <see cref="System.String" />
        /// </summary>
        /// <param name="obj">Comparing object</param>
        /// <returns>
        ///   <c>0</c> if equals; &lt;0 if less; &gt;0 if greater; or <c> <see cref="int.MinValue" /></c> if not comparable.
        /// </returns>
        int IComparable.CompareTo (object obj)
            {
            StringEntry other = obj as StringEntry;
            if (null != other)
                {
                return m_value.CompareTo (other.Value);
                }
            else
                {
                string otherAsString = obj as string;
                if (null != otherAsString)
                    {
                    return m_value.CompareTo (otherAsString);
                    }
                }

            return Int32.MinValue;
            }

        Type IValueProvider.ValueClrType
            {
            get
                {
                return typeof (String);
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
                this.Value = (String) value;
                }
            }
        }
    }
