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
    /// No member has the value 1, so casting 1 to this enum yields an undefined value.
    /// </summary>
    Transient    = 2,
    /// <summary>
    /// Queue all the commits and send them back to AO to commit after all processing is done.
    /// </summary>
    Dynamics     = 3
  }
}
