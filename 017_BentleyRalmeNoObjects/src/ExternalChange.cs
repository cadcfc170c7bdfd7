namespace Bentley.RalmeNo.Objects
{
  /// <summary>
  /// Valid values to record what has changed on an object.
  /// </summary>
  public enum ExternalChange
  {
    /// <summary>
    /// Unknown change.
    /// </summary>
    Unknown = 0,

    /// <summary>
    /// Element was deleted externaly.
    /// </summary>
    Deletion = 1,

    /// <summary>
    /// Element was modified externaly.
    /// </summary>
    Modification = 2,
        
    /// <summary>
    /// Element was created externaly.
    /// </summary>
    Creation = 3,
  }
}
