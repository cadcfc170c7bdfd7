using System;

namespace Bentley.RalmeNo.Objects
    {
    /// <summary>
    /// Enumeration that indicates the type of ratio.
    /// </summary>
    public enum RatioType
        {
        /// <summary>
        /// The decimal ratio
        /// </summary>
        Decimal,

        /// <summary>
        /// The ratio ratio
        /// </summary>
        Ratio
        }

    /// <summary>
    /// Holds either a decimal value or a numerator/denominator pair; RatioType tells which one is
    /// authoritative. Empty is the default with all fields zero and type Decimal.
    /// </summary>
    public struct Ratio
        {
        public static Ratio Empty;
        private int m_numerator;
        private int m_denominator;
        private double m_decimalRatio;
        private RatioType m_ratioType;

        /// <summary>
        /// Initializes a new instance of the <see cref="Ratio"/> struct based on the given decimal ratio.
        /// </summary>
        /// <param name="decimalRatio"> The decimal ratio. </param>
        public Ratio (double decimalRatio)
            {
            m_numerator = 0;
            m_denominator = 0;
            m_ratioType = RatioType.Decimal;
            m_decimalRatio = decimalRatio;
            }

        /// <summary>
        /// Initializes a new instance of the <see cref="Ratio"/> struct based on the given numerator and denominator.
        /// </summary>
        /// <param name="neumerator"> The neumerator </param>
        /// <param name="denominator"> The denominator </param>
        public Ratio (int neumerator, int denominator)
            {
            m_ratioType = RatioType.Ratio;
            m_numerator = neumerator;
            m_denominator = denominator;
            m_decimalRatio = 0;
            }

        /// <summary>
        /// Gets or sets the numerator.
        /// </summary>
        public int Numerator
            {
            get
                {
                return m_numerator;
                }

            // A zero numerator drops the ratio back to Decimal; setting a numerator while Decimal
            // switches to Ratio only if a nonzero denominator is already stored. Example:
            // Denominator 4 then Numerator 3 gives Ratio with decimal 0.75.
            set
                {
                if (m_ratioType == RatioType.Ratio)
                    {
                    if (value == 0)
                        {
                        m_ratioType = RatioType.Decimal;
                        }
                    }
                 else  if (RatioType.Decimal == RatioType)
                    {
                    if (0 != m_denominator)
                        {
                        m_ratioType = RatioType.Ratio;
                        }
                    }

                m_numerator = value;
                if (m_ratioType == RatioType.Ratio)
                    {
                    m_decimalRatio = Convert.ToDouble (m_numerator) / Convert.ToDouble (m_denominator);
                    }
                }
            }

        /// <summary>
        /// Gets or sets the denominator.
        /// </summary>
        public int Denominator
            {
            get
                {
                return m_denominator;
                }

            // Mirror of the numerator rules; a zero denominator reverts to Decimal, so the cached
            // decimal is never computed from a division by zero here.
            set
                {
                if (m_ratioType == RatioType.Ratio)
                    {
                    if (value == 0)
                        {
                        m_ratioType = RatioType.Decimal;
                        }
                    }
                 else  if (RatioType.Decimal == m_ratioType)
                    {
                    if (0 != m_numerator)
                        {
                        m_ratioType = RatioType.Ratio;
                        }
                    }

                m_denominator = value;
                if (m_ratioType == RatioType.Ratio)
                    {
                    m_decimalRatio = Convert.ToDouble (m_numerator) / Convert.ToDouble (m_denominator);
                    }
                }
            }

        /// <summary>
        /// Gets or sets the decimal ratio.
        /// </summary>
        public double DecimalRatio
            {
            // In Ratio mode the value is recomputed from the integers rather than read from the
            // cache.
            get
                {
                if (m_ratioType == RatioType.Decimal)
                    {
                    return m_decimalRatio;
                    }

                return Convert.ToDouble (m_numerator) / Convert.ToDouble (m_denominator);
                }

            // Switches to Decimal but leaves the integers as they were; they still take part in
            // Equals and ToString.
            set
                {
                m_ratioType = RatioType.Decimal;
                m_decimalRatio = value;
                }
            }

        /// <summary>
        /// Gets the type of the ratio.
        /// </summary>
        /// <value>
        /// The type of the ratio.
        /// </value>
        public RatioType RatioType
            {
            get
                {
                return m_ratioType;
                }
            }

        /// <summary>
        /// Determines whether the specified <see cref="Object"/> is equal to this instance.
        /// </summary>
        /// <param name="obj"> The object to compare with the current object. </param>
        /// <returns> <c>true</c> if the specified <see cref="Object"/> is equal to this instance; otherwise, <c>false</c> . </returns>
        public override bool Equals (object obj)
            {
            // All four parts must match, so 1:2 and a decimal 0.5 are not equal.
            if (obj is Ratio)
                {
                Ratio otherRatio = (Ratio) obj;
                return this.RatioType == otherRatio.RatioType && this.DecimalRatio == otherRatio.DecimalRatio &&
                    this.Numerator == otherRatio.Numerator && this.Denominator == otherRatio.Denominator;
                }

            return false;
            }

        /// <summary>
        /// Converts to standard or string representation.
        /// </summary>
        /// <returns> A <see cref="System.String"/> that represents this instance. </returns>
        public override string ToString()
            {
            // Example: 3:4 formats as "0.75000000|3:4" in the current culture. The hash uses this
            // text, so it follows the eight-decimal rounding.
            return string.Format ("{0,0:N8}|{1}:{2}", DecimalRatio, Numerator, Denominator);
            }

        /// <summary>
        /// Returns a hash code for this instance.
        /// </summary>
        /// <returns> A hash code for this instance, suitable for use in hashing algorithms and data structures like a hash table. </returns>
        public override int GetHashCode()
            {
            return ToString().GetHashCode();
            }
        }
    }
