namespace Bentley.TerrainModelNET
{
    using System;
    using Bentley.Exceptions;

    /// <summary>
    /// A failure status of the terrain engine.
    /// </summary>
    [Serializable]
    public class DTMException : Exception
    {
        public DTMException(int status)
            : base("The terrain model operation failed (status " + status + ").")
        {
            Status = status;
        }

        public int Status { get; }

        /// <summary>
        /// Throws a DTMException for any status other than success (0).
        /// </summary>
        public static void CheckForErrorStatus(int status)
        {
            if (status != 0)
                throw ThrowingPolicy.Apply(new DTMException(status));
        }
    }
}
