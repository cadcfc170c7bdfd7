namespace Bentley.RalmeNo.Objects.Presentation
{
    /// <summary>
    /// Integrity of the instances a class node holds, in rising order of gravity (a status is only raised).
    /// </summary>
    public enum ClassNodeIntegrityStatus
    {
        Success,
        AtLeastOneHasWarning,
        AllHaveWarning,
        AtLeastOneIsObsolete,
        AllAreObsolete,
        AtLeastOneIsCorrupted,
        AllAreCorrupted,
    }
}
