namespace Bentley.RalmeNo.Objects.Engine
{
  /// <summary>
  /// Event handler for relationship modification events.  
  /// </summary>
  /// <param name="sender">Sender of the relationship modified event.</param>
  /// <param name="e">Status of the relationship modified event.</param>
  internal delegate void ListModifiedEventHandler(object sender, ListModifedEventArgs e);
}
