namespace Bentley.RalmeNo.Objects
{
  /// <summary>
  /// The valid types for an ObjectAgendaAction.
  /// <seealso cref="IObjectSet"/>
  /// </summary>
  public enum ObjectAgendaActionType : int
  {
    /// <summary>
    /// Nothing will be done for an object : This is the default.
    /// </summary>
    None   =  0,
    /// <summary>
    /// The object will be included in the Agenda just like a natural dependent.
    /// </summary>
    Insert =  1,
    /// <summary>
    /// The object will not be included in the Agenda, but will be invalidated in the set (see Insert/InvalidateEntry() methods) - added as a prethreating process by Ralmeno/RalmeNo.
    /// </summary>
    Invalidate = 2,
    Include = Insert,
  }
}
