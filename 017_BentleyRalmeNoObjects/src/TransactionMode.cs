namespace Bentley.RalmeNo.Objects
{
  /// <summary>
  /// Defines the options for transaction mode.
  /// </summary>
  public enum TransactionMode
  {
    /// <summary>
    /// Commit directly to DB without queuing the commit for notifications.
    /// </summary>
    DirectCommit = 0,
    /// <summary>
    /// Commit synchronously, queuing the notifications.
    /// </summary>
    Synchrone = 1,
    /// <summary>
    /// Transient processing, nothing committed.
    /// </summary>
    Transient    = 2,
    /// <summary>
    /// Queue all the commits and send them back to AO to commit after all processing is done.
    /// </summary>
    Dynamics     = 3,
    Dynamic      = Dynamics,
    /// <summary>
    /// Objects copied with everything they own into another model (the geometry model's long section space copies itself only in it).
    /// </summary>
    DeepCopy     = 4
  }
}
