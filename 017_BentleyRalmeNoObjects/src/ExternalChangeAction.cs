namespace Bentley.RalmeNo.Objects
{
  /// <summary>
  /// Valid values to record what action should be taken inside the ACtivePersistenceService upon an external change to an object.
  /// </summary>
  public enum ExternalChangeAction
  {
    /// <summary>
    /// No specific action should be taken.
    /// </summary>
    None   = 0,
    /// <summary>
    /// An external change was made and should be reject.
    /// </summary>
    Reject = 1
  }
}
