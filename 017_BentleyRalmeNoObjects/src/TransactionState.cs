namespace Bentley.RalmeNo.Objects
{
    /// <summary>
    /// Provides introspection regarding transaction state.
    /// </summary>
    public class TransactionState
    {
        private TransactionMode m_mode;
        private TransactionStatus m_status;

        /// <summary>
        /// Default constructor.
        /// </summary>
        internal TransactionState ()
        {
            // A new state starts as direct commit and processing until internal code changes it.
            m_mode = TransactionMode.DirectCommit;
            m_status = TransactionStatus.Processing;
        }

        /// <summary>
        /// Gets or sets the transactional mode this instance represents.
        /// </summary>
        public TransactionMode Mode
        {
            get
            {
                return m_mode;
            }
            internal set
            {
                m_mode = value;
            }
        }

        /// <summary>
        /// Gets or sets the status of this transaction.
        /// </summary>
        public TransactionStatus Status
        {
            get
            {
                return m_status;
            }
            internal set
            {
                m_status = value;
            }
        }
    }
}
