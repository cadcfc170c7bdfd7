using System;

namespace Bentley.RalmeNo.Objects
{
  /// <summary>
  /// Delegate for handling ObjectsChanged event.
  /// </summary>
  /// <param name="sender">The sender.</param>
  /// <param name="e">The event arguments.</param>
  public delegate void ObjectsChangedEventHandler(object sender, ObjectsChangedEventArgs e);
}
