namespace Bentley.RalmeNo.Objects
{
    using System;

    /// <summary>
    /// Provides callers the ability to hold the object id as an orderId.
    /// Interesting part is that this is done for non persisted Model Objects.
    /// </summary>
    public class OrderIdHolder
    {
        private long m_orderId;

        /// <summary>
        /// Constructor
        /// </summary>
        /// <param name="objectId">objectId for the OrderIdHolder class.</param>
        public OrderIdHolder(long objectId)
        {
            this.m_orderId = objectId;
        }

        /// <summary>
        /// Retrieves the object Id.
        /// </summary>
        public long OrderId
        {
            get { return this.m_orderId; }
        }

        /// <summary>
        /// Equals method
        /// </summary>
        /// <param name="obj">compares orderId</param>
        /// <returns>true if obj is an OrderIdHolder holding the same order id, else false.</returns>
        public override bool Equals(object obj)
        {
            var val = obj as OrderIdHolder;
            if (val == null)
            {
                return false;
            }
            // Equality depends only on the id, so two holders of 5 are equal and hash alike.
            return this.m_orderId == val.m_orderId;
        }

        /// <summary>
        /// Hash Code
        /// </summary>
        /// <returns>Returns HashCode for objectID</returns>
        public override int GetHashCode()
        {
            return this.m_orderId.GetHashCode();
        }
    }
}
