using System;

namespace Bentley.RalmeNo.Objects
{
  /// <summary>
  /// Delegate for handling ObjectChange event.
  /// </summary>
  /// <param name="sender">The sender.</param>
  /// <param name="e">The event arguments.</param>
  public delegate void ObjectChangeEventHandler(object sender, ObjectChangeEventArgs e);
}
