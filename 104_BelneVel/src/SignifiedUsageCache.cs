namespace BelneVel
{
    /// <summary>
    /// Keeps a value alive while at least one usage signal is open, and can drop it when the last
    /// signal closes. The count is not thread-safe.
    /// </summary>
    public class SignifiedUsageCache<CacheType> where CacheType : class
    {

        // PROPERTIES (PROP) VARIABLE(S)

        public bool IsUsageSignified { get => UsageSignalCount > 0; }

        // VALUE (VAL) VARIABLE(S)

        public CacheType? Value;

        // INFORMATION (INFO) VARIABLE(S)

        private int UsageSignalCount = 0;

        /// <summary>
        /// When true, the value is set to null each time the open signal count returns to zero.
        /// </summary>
        public bool NullifyOnUsageSignalEnd;

        public SignifiedUsageCache(CacheType? value, bool nullifyOnUsageSignalEnd)
        {
            Value = value;
            NullifyOnUsageSignalEnd = nullifyOnUsageSignalEnd;
        }

        /// <summary>
        /// Increments the usage signal count.
        /// </summary>
        private void IncrementUsageSignalCount()
        {
            UsageSignalCount += 1;
        }

        /// <summary>
        /// Decrements the count to keep track of the number of usage signals.
        /// </summary>
        private void DecrementUsageSignalCount()
        {
            // Clamping at zero means an extra stop cannot drive the count negative, so the next
            // start still counts from one.
            if ((UsageSignalCount -= 1) <= 0)
            {
                // Reset the usage signal count to 0 from a negative integer.
                UsageSignalCount = 0;

                // Clearing only happens when the count reaches zero, so nested usage blocks keep
                // the value until the outermost block ends.
                if (NullifyOnUsageSignalEnd)
                {
                    // Clear the cache.
                    Value = null;
                }
            }
        }

        /// <summary>
        /// Gets a special "disposable" object that you can use in a using() block.
        /// 
        /// When the using() block ends, the disposable object will be disposed, which 
        /// will in turn signal to this cache instance that usage
        /// has finished and caches can potentially be cleared.
        /// Essentially, this method gives this class some
        /// way of knowing when usage of the cache begins and ends so that the cache can
        /// be appropriately cleared when usage is complete.
        /// </summary>
        /// <returns>A disposable object, see method notes.</returns>
        public ExplicitLifeCycle GetDisposableUsageSignal()
        {
            // Each call returns a new signal. Two nested using blocks raise the count to 2, and
            // the value survives until both have been disposed.
            return new ExplicitLifeCycle(
                onConstruction: () =>
                {
                    IncrementUsageSignalCount();
                },
                onDisposal: () =>
                {
                    DecrementUsageSignalCount();
                });
        }

    }
}
