/*
 * A mutable two-value pair that compares equal when both members are equal, and caches its hash
 * code until either member is reassigned.
 */
using System;
using System.Diagnostics;


namespace Bentley.RalmeNo.Objects
    {
    [DebuggerDisplay ("[{First}, {Second}]")]
    public class GenericPair<TFirst, TSecond>
        {
        private TFirst m_first;
        public TFirst First
            {
            get
                {
                return this.m_first;
                }
            set
                {
                this.m_first = value;
                // Reassigning a member clears the cached hash, so the next GetHashCode call
                // recomputes it.
                this.m_hashCode = int.MinValue;
                }
            }

        private TSecond m_second;
        public TSecond Second
            {
            get
                {
                return this.m_second;
                }
            set
                {
                this.m_second = value;
                this.m_hashCode = int.MinValue;
                }
            }

        public GenericPair ()
            {
            }
        public GenericPair (TFirst first, TSecond second)
            {
            m_first = first;
            m_second = second;
            }

        public override bool Equals(object obj)
            {
            // The check uses is, so a subclass of this pair type with equal members also compares
            // equal.
            if (!(obj is GenericPair<TFirst, TSecond>))
                return false;

            GenericPair<TFirst, TSecond> pair = (GenericPair<TFirst, TSecond>) obj;
            // object.Equals treats two nulls as equal and a null against a non-null as unequal.
            if (!object.Equals(pair.First, this.First))
                return false;
            if (!object.Equals(pair.Second, this.Second))
                return false;

            return true;
            }

        /// <summary>
        /// int.MinValue marks the hash as not yet computed. Once set, it is returned on later
        /// calls until First or Second is changed.
        /// </summary>
        private int m_hashCode = int.MinValue;
        public override int GetHashCode()
            {
            if (m_hashCode == int.MinValue)
                {
                int hashCode1 = this.First == null ? 0 : this.First.GetHashCode();
                int hashCode2 = this.Second == null ? 0 : this.Second.GetHashCode();

                // The shifts sign-extend the low byte and bits 16–23 of each hash, so each sum
                // lies in -256..254. For 0x00010203 the sum is 3 + 1 = 4. The second sum is moved
                // up 16 bits, so the total can never reach int.MinValue and the sentinel stays
                // unambiguous.
                int part1 = (hashCode1 << 24 >> 24) + (hashCode1 << 8 >> 24);
                int part2 = ((hashCode2 << 24 >> 24) + (hashCode2 << 8 >> 24))<<16;

                this.m_hashCode = part1 + part2;
                }

            return this.m_hashCode;
            }
        }
    }
