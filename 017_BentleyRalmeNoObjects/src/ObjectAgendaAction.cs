namespace Bentley.RalmeNo.Objects
{
  /// <summary>
  /// Under a AgendaEvent.ModifyEntries event, when the ObjectSet is being updated with new entries, you may want to get more control over the way the CIF infrastructure is updating the object set. 
  /// To do that you can do a SetEntry operation on the set via this struct. This operation will be in effect during the dependency processing and lost just after.
  /// <seealso cref="IObjectSet"/>
  /// <seealso cref="ObjectAgendaActionType"/>
  /// <seealso cref="AgendaEvent"/>
  /// <example>
  /// <code source="..\..\..\Cif\Framework\Objects\Samples\Sample.cs" lang="cs" title="ObjectAgendaAction" />
  /// </example>
  /// </summary>
  public struct ObjectAgendaAction
  {
    /// <summary>
    /// Various agenda actions that can be done via a SetEntry call.
    /// </summary>
    public ObjectAgendaActionType ActionType;
    /// <summary>
    /// Index in the set of the object to process..
    /// </summary>
    public int AgendaIndex;
  }
}
