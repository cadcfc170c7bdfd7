/*
 * Wraps a 64-bit feature number as a value type. Equality, hashing and both operators compare only
 * that number, so two identifiers with the same number are interchangeable, also as dictionary
 * keys.
 */
namespace Bentley.TerrainModelNET
{
    using System;

    /// <summary>
    /// Identifier of a feature in a DTM.
    /// </summary>
    public struct DTMFeatureId : IEquatable<DTMFeatureId>
    {
        private readonly Int64 m_id;

        public DTMFeatureId(Int64 id)
        {
            m_id = id;
        }

        public Int64 Id
        {
            get { return m_id; }
        }

        /// <summary>
        /// The identifier with that number.
        /// </summary>
        public static DTMFeatureId FromId(Int64 id)
        {
            return new DTMFeatureId(id);
        }

        /// <summary>
        /// The identifier ToString wrote.
        /// </summary>
        public static DTMFeatureId FromString(string value)
        {
            // Trim allows surrounding whitespace. A null value throws from Trim, text that is not
            // a number throws FormatException, and a number beyond Int64 throws OverflowException.
            return new DTMFeatureId(Int64.Parse(value.Trim(), System.Globalization.CultureInfo.InvariantCulture));
        }

        public bool Equals(DTMFeatureId other)
        {
            return m_id == other.m_id;
        }

        public override bool Equals(object obj)
        {
            // A boxed DTMFeatureId with the same number is equal; null or any other type gives
            // false.
            return obj is DTMFeatureId && Equals((DTMFeatureId)obj);
        }

        public override int GetHashCode()
        {
            return m_id.GetHashCode();
        }

        public static bool operator ==(DTMFeatureId a, DTMFeatureId b)
        {
            return a.m_id == b.m_id;
        }

        public static bool operator !=(DTMFeatureId a, DTMFeatureId b)
        {
            return a.m_id != b.m_id;
        }

        public override string ToString()
        {
            // Formats with the current culture, while FromString parses with the invariant one.
            return m_id.ToString();
        }
    }
}
