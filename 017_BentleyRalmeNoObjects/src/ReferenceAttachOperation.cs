namespace Bentley.RalmeNo.Objects
{
  /// <summary>
  /// Valid values to record the ECReferences attachment state.
  /// </summary>
  public enum ReferenceAttachOperation
  {
    /// <summary>
    /// No attachment operation is reccorded.
    /// </summary>
    None   = 0,
    /// <summary>
    /// Attach references.
    /// </summary>
    Attach = 1,
    /// <summary>
    /// Detach references.
    /// </summary>
    Detach = 2
  }
}
