using System;

namespace Bentley.RalmeNo.CadSystem
    {
    /// <summary>
    /// class for transparency filter
    /// </summary>
    public class TransparencyFilterItem
        {
        /// <summary>
        /// comparision between A and B.
        /// </summary>
        public enum ComparisionType
            {
            EQ,                 // =
            NE,                 // <>
            GE,                 // >=
            LE,                 // <=
            GT,                 // >
            LT,                 // <
            }

        /// <summary>
        /// Order must match ComparisionType, because FromString casts the matched index to the enum
        /// and ToString indexes this array by the enum value. "&gt;=" and "&lt;=" come before
        /// "&gt;" and "&lt;" so the two-character prefix is tried first. Otherwise "&gt;=50" would
        /// match "&gt;" and leave "=50" to parse.
        /// </summary>
        private static string[] s_comparisionString =
            {
            "=",
            "≠",
            ">=",
            "<=",
            ">",
            "<",
            };

        /// <summary>
        /// Held as a fraction; the string form carries it as a whole percent.
        /// </summary>
        private double m_value;
        private ComparisionType m_comparision;

        /// <summary>
        ///  TransparencyFilterItem constructor
        /// </summary>
        public TransparencyFilterItem ()
            {
            // The default item matches any value at or above zero.
            m_comparision = ComparisionType.GE;
            m_value = 0;
            }

        /// <summary>
        /// TransparencyFilterItem constructor
        /// </summary>
        /// <param name="operation"></param>
        /// <param name="value"></param>
        public TransparencyFilterItem (ComparisionType operation, double value)
            {
            m_comparision = operation;
            m_value = value;
            }

        /// <summary>
        /// TransparencyFilterItem constructor
        /// </summary>
        /// <param name="value"></param>
        public TransparencyFilterItem (string value)
            {
            this.FromString (value);
            }

        private void FromString (string value)
            {
            for ( int i = 0; i < s_comparisionString.Length; ++i )
                {
                if ( value.StartsWith (s_comparisionString[i]) )
                    {
                    // Replace removes every occurrence of the prefix, not only the leading one.
                    m_value = Convert.ToDouble (value.Replace (s_comparisionString[i], "")) / 100;
                    m_comparision = (ComparisionType)i;
                    break;
                    }
                }
            }

        /// <summary>
        /// test if the input value match the comparision 
        /// </summary>
        /// <param name="value"> value to be test</param>
        /// <returns>return true if comparision(A,B) = true </returns>
        public bool TestValue (int value)
            {
            // The int argument is a whole percent, taken to a fraction and compared with Value as stored.
            double fraction = value / 100.0;
            switch ( this.Comparision )
                {
                case ComparisionType.EQ:
                    return fraction == m_value;
                case ComparisionType.NE:
                    return fraction != m_value;
                case ComparisionType.GE:
                    return fraction >= m_value;
                case ComparisionType.LE:
                    return fraction <= m_value;
                case ComparisionType.GT:
                    return fraction > m_value;
                case ComparisionType.LT:
                    return fraction < m_value;
                default:
                    return false;
                }
            }

        /// <summary>
        /// Returns a string that represents the current object.
        /// </summary>
        /// <returns></returns>
        public override string ToString ()
            {
            // The value is rounded to the nearest whole percent.
            int percent = (int)Math.Round (this.Value * 100);
            return s_comparisionString[(int)m_comparision] + percent.ToString ();
            }

        /// <summary>
        /// Determines whether the specified object is equal to the current object.
        /// </summary>
        /// <param name="obj"></param>
        /// <returns></returns>
        public override bool Equals (object obj)
            {
            TransparencyFilterItem item = obj as TransparencyFilterItem;
            if ( null == item )
                {
                return false;
                }

            if ( item.Comparision != this.Comparision )
                {
                return false;
                }

            return item.Value == this.Value;
            }

        /// <summary>
        /// Serves as a hash function for a particular type.
        /// </summary>
        /// <returns></returns>
        public override int GetHashCode ()
            {
            // The comparison index goes in the bits above 8 and the percent in the low byte. GE
            // with 0.5 gives (2 << 8) | 50 = 562.
            return ( (int) m_comparision << 8 ) | (int) ( m_value * 100 );
            }

        /// <summary>
        /// comparision Mode
        /// </summary>
        public ComparisionType Comparision
            {
            get
                {
                return m_comparision;
                }
            set
                {
                m_comparision = value;
                }
            }

        /// <summary>
        /// transparency value between 0.0 - 1.0
        /// </summary>
        public double Value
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
        }
    }
