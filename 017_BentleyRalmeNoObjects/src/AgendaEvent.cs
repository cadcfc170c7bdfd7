namespace Bentley.RalmeNo.Objects
{
  /// <summary>
  /// Valid values to record the current event applied to the ObjectSet.
  /// <seealso cref="IObjectSet"/>
  /// </summary>
  public enum AgendaEvent
  {
    /// <summary>
    /// Any Insert/Invalidate applied to the ObjectSet should go through OnModifyAgendaEntries callback.
    /// </summary>
    ModifyEntries = 1,
    /// <summary>
    /// Any Insert/Invalidate applied to the ObjectSet are no longer go through OnModifyAgendaEntries callback but are processed by OnPreModifyAgendaEntries right away.
    /// </summary>
    PreModify = 2,
    /// <summary>
    /// Any Insert/Invalidate applied to the ObjectSet are no longer go through OnModifyAgendaEntries callback but are processed by OnPreModifyAgendaEntries right away . 
    /// When the actions done by the CIF infrastructure are completed, this event is trigerred for the default listener to do additional work.
    /// </summary>
    PostModify = 3
  }
}
