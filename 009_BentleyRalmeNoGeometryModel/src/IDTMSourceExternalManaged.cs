namespace Bentley.RalmeNo.GeometryModel
{
    /// <summary>
    /// managed by another provider such as corridor
    /// </summary>
    public interface IDTMSourceExternalManaged
    {
        /// <summary>
        /// This reports whether the given user tag belongs to this externally managed source.
        /// </summary>
        bool ContainsFeature(long userTag);

        /// <summary>
        /// This call is paired with EndTransaction.
        /// </summary>
        void StartTransaction();

        void EndTransaction();
    }
}
